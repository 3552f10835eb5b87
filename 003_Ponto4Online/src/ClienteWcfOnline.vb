Imports System.ServiceModel
Imports Galnelia.Com8x
Public Class ClienteWcfOnline
   
    ''' <summary>
    ''' Factory created by the latest call to CriarCanalComunicacaoOnline;
    ''' FecharCanalComunicacaoOnline closes it, so it must be called only after a channel has been
    ''' created.
    ''' </summary>
    Private m_canalFactory As DuplexChannelFactory(Of IServidorComunicacao)

    ''' <summary>
    ''' Builds an unsecured TCP duplex channel to the server; without a timeout, opening is limited
    ''' to 3 seconds while sending and receiving never time out, and a given timeout applies to all
    ''' three.
    ''' </summary>
    Public Function CriarCanalComunicacaoOnline(ipServidor As String, Optional timeout As TimeSpan? = Nothing) As IServidorComunicacao
        Dim binding As NetTcpBinding = New NetTcpBinding()
        binding.Security.Mode = SecurityMode.None
        If Not timeout.HasValue Then
            binding.OpenTimeout = New TimeSpan(0, 0, 3)
            binding.SendTimeout = TimeSpan.MaxValue
            binding.ReceiveTimeout = TimeSpan.MaxValue
        Else
            binding.OpenTimeout = timeout.Value
            binding.SendTimeout = timeout.Value
            binding.ReceiveTimeout = timeout.Value
        End If

        ' An empty or Nothing address falls back to localhost; the callback instance gets a
        ' reference back to this client so that server calls can be raised as its events.
        m_canalFactory = New DuplexChannelFactory(Of IServidorComunicacao)(New ComunicacaoCallback(Me), binding, "net.tcp://" & If(ipServidor <> "", ipServidor, "localhost"))

        Return m_canalFactory.CreateChannel()
    End Function
    
    Public Sub FecharCanalComunicacaoOnline()
        Try
            ' Close throws when the factory is faulted, and Abort then shuts it down without the
            ' graceful close.
            m_canalFactory.Close()
        Catch ex As Exception
            m_canalFactory.Abort()
        End Try
    End Sub
    
    ''' <summary>
    ''' With UseSynchronizationContext off, server callbacks run on WCF worker threads, so handlers
    ''' of this client's events must move to the UI thread themselves.
    ''' </summary>
    <CallbackBehavior(UseSynchronizationContext:=False)>
    Private Class ComunicacaoCallback
        Implements IComunicacaoCallback

        Private m_clienteOnline As ClienteWcfOnline

        Public Sub New(clienteWcfOnline As ClienteWcfOnline)
            m_clienteOnline = clienteWcfOnline
        End Sub
        
        ''' <summary>
        ''' Each filled-in callback only passes its arguments on to the matching Disparar method of
        ''' the owning client.
        ''' </summary>
        Public Sub Sincronizou() Implements IComunicacaoCallback.Sincronizou
            m_clienteOnline.DispararMensagemSincronizouHenry()
        End Sub

        Public Sub FuncionarioNaoEncontrado(matricula As String) Implements IComunicacaoCallback.FuncionarioNaoEncontrado
            m_clienteOnline.DispararMensagemFuncionarioNaoEncontradoHenry(matricula)
        End Sub
       
     
        Private Sub AcessoOnline(dadosAcesso As DadosAcessoOnline) Implements IComunicacaoCallback.AcessoOnline
            m_clienteOnline.DispararAcessoOnline(dadosAcesso)
        End Sub
        
        Private Sub FimComunicacao(Resultado As RespostaComunicacao) Implements IComunicacaoCallback.FimComunicacao
            
        End Sub
        
        Private Sub LinhaDadosRetorno(Linha As DadosCelula()) Implements IComunicacaoCallback.LinhaDadosRetorno
            
        End Sub
        
        Private Sub Mensagem(mensagem As String) Implements IComunicacaoCallback.Mensagem
            m_clienteOnline.DispararMensagemHenry(mensagem)
        End Sub
        
        Private Sub Progresso(Mensagem As String, Atual As Integer, Total As Integer) Implements IComunicacaoCallback.Progresso
            
        End Sub

    End Class

    ''' <summary>
    ''' These events are raised on the callback thread whenever the server pushes the matching
    ''' notification.
    ''' </summary>
    Public Event AcessoOnlineVisualizador(dadosAcesso As DadosAcessoOnline)
    Public Event Mensagem(mensagem As String)
    Public Event FuncionarioNaoEncontrado(matricula As String)
    Public Event Sincronizou()

    Public Sub DispararAcessoOnline(dadosAcesso As DadosAcessoOnline)
        RaiseEvent AcessoOnlineVisualizador(dadosAcesso)
    End Sub

    Public Sub DispararMensagemHenry(mensagem As String)
        RaiseEvent Mensagem(mensagem)
    End Sub

    Public Sub DispararMensagemFuncionarioNaoEncontradoHenry(matricula As String)
        RaiseEvent FuncionarioNaoEncontrado(matricula)
    End Sub

    Public Sub DispararMensagemSincronizouHenry()
        RaiseEvent Sincronizou()
    End Sub

End Class
