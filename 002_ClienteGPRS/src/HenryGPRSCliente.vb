Imports Ponto4Online

''' <summary>
''' Acts as the client side of a duplex WCF net.tcp conversation with a communication server. Each
''' Iniciar method sets _esperandoResposta, opens a new channel factory with its own callback
''' object, sends one request and starts a watchdog thread. The server then calls back into
''' ComunicacaoCallback, which forwards progress to the Progresso event and builds a DataTable from
''' the returned rows. The final callback, a cancellation, a connection error or 15 minutes without
''' activity all go through OnFimComunicacao, which closes the factory and uses the locked flag so
''' that only the first of them raises FimComunicacao. The progress callbacks and the watchdog share
''' _ultimaAtividade.
''' </summary>
Public Class HenryGPRSCliente

    Public Delegate Sub ProgressoEventHandler(ByVal Mensagem As String, ByVal Atual As Integer, ByVal Total As Integer)
    Public Event Progresso As ProgressoEventHandler

    Public Delegate Sub FimComunicacaoEventHandler(ByVal Resultado As RespostaComunicacao, ByVal Dados As DataTable)
    Public Event FimComunicacao As FimComunicacaoEventHandler

    ''' <summary>
    ''' Factory of the most recently opened channel. Each AbrirCanal call replaces it without
    ''' closing the previous one, so FecharCanal and Cancelar act on whichever call opened a channel
    ''' last.
    ''' </summary>
    Private _scf As System.ServiceModel.DuplexChannelFactory(Of IServidorComunicacao)
    ''' <summary>
    ''' Set to True at the start of every request and cleared only under _lockFimComu in
    ''' OnFimComunicacao. The watchdog loop polls it to know when to stop.
    ''' </summary>
    Private _esperandoResposta As Boolean
    ''' <summary>
    ''' Refreshed when the watchdog starts and on every progress callback; the 15-minute timeout is
    ''' measured from this value.
    ''' </summary>
    Private _ultimaAtividade As Date
    ''' <summary>
    ''' Makes the test-and-clear of _esperandoResposta atomic across the callback, watchdog and
    ''' caller threads.
    ''' </summary>
    Private _lockFimComu As New Object()

    ''' <summary>
    ''' One instance is created per channel factory, so tabela only collects rows belonging to a
    ''' single request.
    ''' </summary>
    Private Class ComunicacaoCallback
        Implements IComunicacaoCallback

        Private cliente As HenryGPRSCliente
        ''' <summary>
        ''' Stays Nothing until the first row arrives, so a request that returns no rows ends with
        ''' Dados = Nothing rather than an empty table.
        ''' </summary>
        Private tabela As DataTable

        Public Sub New(ByVal cliente As HenryGPRSCliente)
            Me.cliente = cliente
            tabela = Nothing
        End Sub

        Public Sub Progresso(ByVal Mensagem As String, ByVal Atual As Integer, ByVal Total As Integer) Implements IComunicacaoCallback.Progresso
            cliente.OnProgresso(Mensagem, Atual, Total)
        End Sub

        Public Sub LinhaDadosRetorno(ByVal Linha() As DadosCelula) Implements IComunicacaoCallback.LinhaDadosRetorno
            ' The schema comes from the first row only: column names from NomeColuna and types
            ' from the runtime type of each ValorColuna. For example, cells ("Matricula", 123) and
            ' ("Nome", "Ana") create an Int32 column and a String column. Every first-row value
            ' must therefore be non-Nothing, and later rows must use the same column names.
            If tabela Is Nothing Then
                tabela = New DataTable("dados")
                For Each celula As DadosCelula In Linha
                    tabela.Columns.Add(celula.NomeColuna, celula.ValorColuna.GetType)
                Next
            End If
            Dim dr As DataRow = tabela.NewRow()
            ' Values are assigned by column name, so cells in later rows may arrive in any order.
            For Each celula As DadosCelula In Linha
                dr(celula.NomeColuna) = celula.ValorColuna
            Next
            tabela.Rows.Add(dr)
        End Sub

        Public Sub FimComunicacao(ByVal Resultado As RespostaComunicacao) Implements IComunicacaoCallback.FimComunicacao
            ' Hands over whatever rows were collected, which may be Nothing when no row arrived.
            cliente.OnFimComunicacao(Resultado, tabela)
        End Sub

        ''' <summary>
        ''' These notifications are accepted from the server but ignored by this client; only
        ''' progress, data rows and the end of communication are used.
        ''' </summary>
        Public Sub Mensagem(ByVal mensagem As String) Implements IComunicacaoCallback.Mensagem
        End Sub

        Public Sub AcessoOnline(ByVal dadosAcesso As DadosAcessoOnline) Implements IComunicacaoCallback.AcessoOnline
        End Sub

        Public Sub Sincronizou() Implements IComunicacaoCallback.Sincronizou
        End Sub

        Public Sub FuncionarioNaoEncontrado(ByVal matricula As String) Implements IComunicacaoCallback.FuncionarioNaoEncontrado
        End Sub

    End Class

    Private Function AbrirCanal() As IServidorComunicacao
        Dim config As New Dados()

        Dim servidor As String = config.LerConfig(Online.CONFIG_IP_SERVIDOR)
        If servidor = "" Then servidor = "localhost"

        ' Uses no transport security, and the open, send and receive timeouts are all 5 seconds.
        Dim nb As New System.ServiceModel.NetTcpBinding(System.ServiceModel.SecurityMode.None)
        nb.OpenTimeout = New System.TimeSpan(0, 0, 5)
        nb.SendTimeout = nb.OpenTimeout
        nb.ReceiveTimeout = nb.OpenTimeout
        ' Sets the buffer to 50 times the binding default and makes the maximum message size equal
        ' to it, because buffered transfer requires the two to match. This lets large DataTables
        ' fit in a single message.
        nb.MaxBufferSize = nb.MaxBufferSize * 50
        nb.MaxReceivedMessageSize = nb.MaxBufferSize

        ' Every call creates a new factory with a fresh callback, which starts a fresh tabela, and
        ' overwrites _scf.
        _scf = New System.ServiceModel.DuplexChannelFactory(Of IServidorComunicacao)( _
            New ComunicacaoCallback(Me),
            nb, "net.tcp://" & servidor)

        Return _scf.CreateChannel()
    End Function

    ''' <summary>
    ''' Any error while closing is swallowed, including when _scf was never assigned. This lets
    ''' OnFimComunicacao always go on to the flag check.
    ''' </summary>
    Private Sub FecharCanal()
        Try
            _scf.Close()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Can run on the callback thread, the watchdog thread or the caller's thread in an error path.
    ''' The factory is closed first; the flag is then tested and cleared under the lock, so a second
    ''' caller finds it False and raises nothing. The event is raised outside the lock so handlers
    ''' do not hold _lockFimComu.
    ''' </summary>
    Private Sub OnFimComunicacao(ByVal Resultado As RespostaComunicacao, ByVal Dados As DataTable)
        Dim devechamar As Boolean = False

        FecharCanal()

        SyncLock _lockFimComu
            If _esperandoResposta Then
                _esperandoResposta = False
                devechamar = True
            End If
        End SyncLock

        If devechamar Then
            RaiseEvent FimComunicacao(Resultado, Dados)
        End If
    End Sub

    Private Sub OnProgresso(ByVal Mensagem As String, ByVal Atual As Integer, ByVal Total As Integer)
        ' Each progress message pushes the timeout forward, so a long transfer that keeps
        ' reporting progress is never cut off.
        _ultimaAtividade = Now

        RaiseEvent Progresso(Mensagem, Atual, Total)
    End Sub

    Private Sub MonitorarComunicacao()
        ' Uses a new plain thread, which is a foreground thread by default, for each request; it
        ' keeps running until the flag clears or the timeout fires.
        Dim t As New Threading.Thread(AddressOf ThreadMonitorarResposta)
        t.Start()
    End Sub

    Public ReadOnly Property EsperandoResposta() As Boolean
        Get
            Return _esperandoResposta
        End Get
    End Property

    ''' <summary>
    ''' Keeps the current factory, then opens a new channel so the cancel request travels over a
    ''' separate connection. OnFimComunicacao then closes that new factory. A FimComunicacao event
    ''' is raised only if a request was still waiting; otherwise the flag is False and nothing is
    ''' reported.
    ''' </summary>
    Public Sub Cancelar()
        Dim scfAnterior As System.ServiceModel.DuplexChannelFactory(Of IServidorComunicacao) = _scf
        Try
            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.Cancelar()

            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Comunicação cancelada", .Erro = True}, Nothing)

        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        Finally
            ' Aborting the old factory on every path drops the original request's connection, so
            ' its late callbacks no longer reach this client.
            If scfAnterior IsNot Nothing Then scfAnterior.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' This sequence is shared by every Iniciar method. The flag is set before the channel is
    ''' opened so that the catch blocks can end the wait with an error event. The watchdog starts
    ''' only after the server call has returned without an exception; on failure, no watchdog is
    ''' started.
    ''' </summary>
    Public Sub IniciarEnviarDataHora(ByVal CodigoEquipamento As String)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarDataHora(CodigoEquipamento)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as IniciarEnviarDataHora; the three tables are passed unchanged in
    ''' a single server call.
    ''' </summary>
    Public Sub IniciarEnviarListaAcesso(ByVal CodigoEquipamento As String, ByVal Pessoas As DataTable, ByVal Horarios As DataTable, ByVal Periodos As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarListaAcesso(CodigoEquipamento, Pessoas, Horarios, Periodos)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence; the sirens table is the only payload.
    ''' </summary>
    Public Sub IniciarEnviarSirenes(ByVal CodigoEquipamento As String, ByVal Sirenes As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarSirenes(CodigoEquipamento, Sirenes)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarEnviarFeriados(ByVal CodigoEquipamento As String, ByVal Feriados As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarFeriados(CodigoEquipamento, Feriados)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarEnviarMensagensEspecificas(ByVal CodigoEquipamento As String, ByVal Mensagens As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarMensagensEspecificas(CodigoEquipamento, Mensagens)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarEnviarFuncoes(ByVal CodigoEquipamento As String, ByVal Funcoes As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarFuncoes(CodigoEquipamento, Funcoes)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Records that come back arrive through LinhaDadosRetorno and reach the caller as Dados in
    ''' FimComunicacao.
    ''' </summary>
    Public Sub IniciarReceberRegistros(ByVal CodigoEquipamento As String)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarReceberRegistros(CodigoEquipamento)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The list returned by the server reaches the caller as Dados in FimComunicacao, built from
    ''' the first row's columns.
    ''' </summary>
    Public Sub IniciarListarDigitais(ByVal CodigoEquipamento As String)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarListarDigitais(CodigoEquipamento)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarApagarTodasDigitais(ByVal CodigoEquipamento As String)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarApagarTodasDigitais(CodigoEquipamento)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Lista is passed to the server unchanged; the shape it needs is defined by the server
    ''' contract.
    ''' </summary>
    Public Sub IniciarApagarDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarApagarDigitais(CodigoEquipamento, Lista)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Like the other requests, any rows sent back are collected into a table and delivered when
    ''' the communication ends.
    ''' </summary>
    Public Sub IniciarReceberDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarReceberDigitais(CodigoEquipamento, Lista)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarEnviarDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarDigitais(CodigoEquipamento, Lista)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence with the Empregador table as its payload.
    ''' </summary>
    Public Sub IniciarEnviarEmpregadorOrion6(ByVal CodigoEquipamento As String, ByVal Empregador As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarEmpregadorOrion6(CodigoEquipamento, Empregador)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    Public Sub IniciarEnviarFuncionariosOrion6(ByVal CodigoEquipamento As String, ByVal Funcionarios As DataTable)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarEnviarFuncionariosOrion6(CodigoEquipamento, Funcionarios)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Data is forwarded to the server together with the equipment code; the returned rows come
    ''' back through the callback table.
    ''' </summary>
    Public Sub IniciarReceberRegistrosOrion6(ByVal CodigoEquipamento As String, ByVal Data As Date)
        Try
            _esperandoResposta = True

            Dim comunicacao As IServidorComunicacao = AbrirCanal()
            comunicacao.IniciarReceberRegistrosOrion6(CodigoEquipamento, Data)

            MonitorarComunicacao()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Não foi possível conectar com o servidor", .Erro = True}, Nothing)
        Catch ex As Exception
            OnFimComunicacao(New RespostaComunicacao() With {.Mensagem = "Houve um erro ao comunicar com o servidor: " & ex.Message, .Erro = True}, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Polls every 50 ms. Example: if the last progress arrived at 10:00 and nothing follows, the
    ''' first check after 10:15 ends the request with a timeout error.
    ''' </summary>
    Private Sub ThreadMonitorarResposta()
        _ultimaAtividade = Now

        ' Reads the flag without the lock, so the loop stops within one sleep interval after
        ' another path clears it.
        Do While EsperandoResposta
            If (Now - _ultimaAtividade).TotalMinutes > 15 Then
                ' If the server's own end arrives at the same moment, the lock in OnFimComunicacao
                ' still lets only one of the two raise FimComunicacao.
                OnFimComunicacao(New RespostaComunicacao() With {.Erro = True, .Mensagem = "Não foi possível receber a resposta do servidor"}, Nothing)
                Exit Do
            End If
            Threading.Thread.Sleep(50)
        Loop
    End Sub

End Class
