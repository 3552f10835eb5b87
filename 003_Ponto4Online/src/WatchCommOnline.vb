' Connects one time-clock device to the EquipamentoOnline interface. A background thread keeps a
' WatchComm connection open, tracks whether the device is reachable, and turns each marking-point
' record it polls into an event string. Every other device operation is forwarded to the
' Comunicacao object between PausarOnline and ContinuarOnline, which park the polling thread while
' that operation runs. The two threads coordinate only through the m_pararOnline, m_pausarOnline
' and m_onlinePausado flags. A pause waits for the thread only after IniciarOnline has started it,
' and PararOnline stops the thread and closes the connection.
Imports System.Threading
Imports Galnelia.WatchComm
Imports System.Net.Sockets
Imports org.cesar.dmplight.watchComm.business
Imports System.Text
Imports Galnelia.DBA

Public Class WatchCommOnline
    Implements EquipamentoOnline

    Private m_threadOnline As Thread
    ''' <summary>
    ''' Set by PararOnline. The polling loop exits at its next check.
    ''' </summary>
    Private m_pararOnline As Boolean
    ''' <summary>
    ''' Pause request raised by PausarOnline. m_onlinePausado is the polling thread's
    ''' acknowledgement, and ContinuarOnline clears both.
    ''' </summary>
    Private m_pausarOnline As Boolean
    Private m_onlinePausado As Boolean

    Private m_comunicacao As Galnelia.WatchComm.Comunicacao
    ''' <summary>
    ''' Obtained from m_comunicacao in the constructor. The background thread polls it, and
    ''' PararOnline and loop errors close it.
    ''' </summary>
    Private m_watchComm As org.cesar.dmplight.watchComm.impl.WatchComm
    Private m_ehDimep As Boolean
    Private m_modelo As org.cesar.dmplight.watchComm.api.WatchProtocolType
    ''' <summary>
    ''' A TCP link to the same IP and port, used only to test reachability every few seconds.
    ''' </summary>
    Private m_interfaceComunicacao As Comunicacao.InterfaceComunicacao

    Private m_numeroEquipamento As Integer
    Private m_caminhoAplicacao As String
    Private m_geral As Galnelia.WatchComm.Geral

    Public Sub New(ByVal codigoEquipamento As String, ByVal ehDimep As Boolean, ByVal caminho As String)
        Dim ip As String = String.Empty
        Dim porta As Integer
        Dim Versao As String = String.Empty

        m_ehDimep = ehDimep
        ' Device data lives in a Dimep\ or Madis\ subfolder of the given path, chosen by ehDimep.
        m_caminhoAplicacao = If(ehDimep, String.Format("{0}Dimep\", caminho),
                                         String.Format("{0}Madis\", caminho))

        ' Throws if the code is not a valid Int32, so no instance is built for a bad code.
        m_numeroEquipamento = Convert.ToInt32(codigoEquipamento)

        m_geral = New Galnelia.WatchComm.Geral(m_numeroEquipamento, m_caminhoAplicacao)

        ' Construction fails when no IP is configured for this equipment number.
        If Not m_geral.ObterIp(ip) Then Throw New Exception("IP do equipamento não foi configurado")

        Versao = m_geral.ObterVersaoFirmware(0)

        porta = m_geral.ObterPorta

        m_comunicacao = New Galnelia.WatchComm.Comunicacao(m_numeroEquipamento, m_caminhoAplicacao, ip)
        m_interfaceComunicacao = New Ponto4Online.Comunicacao.ComunicacaoTcpIp(ip, porta, False)
        m_watchComm = m_comunicacao.InstanciarWatchComm
    End Sub

    Public ReadOnly Property Stream() As IO.Stream Implements EquipamentoOnline.Stream
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property Conectado() As Boolean Implements EquipamentoOnline.Conectado
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Event RecebeuEvento As EquipamentoOnline.RecebeuEventoEventHandler Implements EquipamentoOnline.RecebeuEvento

    Public Event MudouEstadoConexao As EquipamentoOnline.MudouEstadoConexaoEventHandler Implements EquipamentoOnline.MudouEstadoConexao

    Public Event GerouException As EquipamentoOnline.GerouExceptionEventHandler Implements EquipamentoOnline.GerouException

    Public Sub IniciarOnline() Implements EquipamentoOnline.IniciarOnline
        ' A second call while the thread exists does nothing.
        If m_threadOnline Is Nothing Then
            m_pararOnline = False
            m_threadOnline = New Thread(AddressOf MonitorarReceberRegistros)
            m_threadOnline.Start()
        End If
    End Sub

    Public Sub PararOnline() Implements EquipamentoOnline.PararOnline
        If Not m_threadOnline Is Nothing Then
            m_pararOnline = True

            Try
                ' Gives the loop ten seconds to notice the flag and then aborts it. A failure here
                ' is reported through GerouException instead of being thrown.
                If Not m_threadOnline.Join(TimeSpan.FromSeconds(10)) Then
                    m_threadOnline.Abort()
                End If
            Catch ex As Exception
                RaiseEvent GerouException(m_numeroEquipamento.ToString, ex)
            End Try

            If Not m_comunicacao Is Nothing Then
                ' Closes the WatchComm connection that the polling loop opened.
                m_watchComm.CloseConnection()
            End If

            ' Clearing the reference lets IniciarOnline start a fresh thread, and it makes
            ' PausarOnline stop waiting for an acknowledgement.
            m_threadOnline = Nothing
        End If
    End Sub

    Public Function EnviarDataHora() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        ' Every operation below follows this pattern. It parks the polling thread so that two
        ' threads never use the device at once, calls the matching Comunicacao method, and resumes
        ' polling in Finally even when the call throws.
        PausarOnline()
        Try
            EnviarDataHora = m_comunicacao.EnviarDataHora()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function EnviarEmpresa() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            EnviarEmpresa = m_comunicacao.EnviarEmpresa
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function EnviarFuncionarios() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            EnviarFuncionarios = m_comunicacao.EnviarFuncionarios()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ReceberRegistros(ByRef lista As System.Collections.Generic.List(Of Galnelia.WatchComm.Comunicacao.Batida)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ReceberRegistros = m_comunicacao.ReceberRegistros(lista)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function EnviarConfiguracoesParciais(ByVal config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            EnviarConfiguracoesParciais = m_comunicacao.EnviarConfiguracoesParciais(config)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function EnviarConfiguracoes(ByVal config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            EnviarConfiguracoes = m_comunicacao.EnviarConfiguracoes(config)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ReceberConfiguracoes(ByVal config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ReceberConfiguracoes = m_comunicacao.ReceberConfiguracoes(config)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ObterStatus(ByRef status As Galnelia.WatchComm.Comunicacao.EstruturaStatus) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ObterStatus = m_comunicacao.ObterStatus(status)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ObterStatusBobina() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ObterStatusBobina = m_comunicacao.ObterStatusBobina()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ReposicionarPonteiroMRP(ByVal data As Date) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ReposicionarPonteiroMRP = m_comunicacao.ReposicionarPonteiroMRP(data)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ReposicionarPonteiroMRP(ByVal nsr As String) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ReposicionarPonteiroMRP = m_comunicacao.ReposicionarPonteiroMRP(nsr)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ReposicionarPonteiroMRP() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ReposicionarPonteiroMRP = m_comunicacao.ReposicionarPonteiroMRP()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ObterCredenciais(ByRef lista As System.Collections.Generic.List(Of Galnelia.WatchComm.Comunicacao.Credencial)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ObterCredenciais = m_comunicacao.ObterCredenciais(lista)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ApagarCadastroDeFuncionarios(ByVal credenciais As System.Collections.Generic.List(Of Galnelia.WatchComm.Comunicacao.Credencial)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ApagarCadastroDeFuncionarios = m_comunicacao.ApagarCadastroDeFuncionarios(credenciais)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ApagarCadastroDeFuncionarios() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ApagarCadastroDeFuncionarios = m_comunicacao.ApagarCadastroDeFuncionarios()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ListarBiometrias(ByRef listaBiometrias As System.Collections.Generic.List(Of Galnelia.WatchComm.Comunicacao.Biometria)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ListarBiometrias = m_comunicacao.ListarBiometrias(listaBiometrias)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function EnviarDigitais(ByRef listaBiometrias As System.Collections.Generic.List(Of Galnelia.WatchComm.Comunicacao.Biometria)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            EnviarDigitais = m_comunicacao.EnviarDigitais(listaBiometrias)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ApagarDigitais(ByVal lista As System.Collections.Generic.IEnumerable(Of String)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ApagarDigitais = m_comunicacao.ApagarDigitais(lista)
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Function ApagarDigitais() As Galnelia.WatchComm.Comunicacao.RetornoComunicacao
        PausarOnline()
        Try
            ApagarDigitais = m_comunicacao.ApagarDigitais()
        Finally
            ContinuarOnline()
        End Try
    End Function

    Public Sub CancelarComunicacao()
        ' Called directly without pausing the polling thread, unlike the operations above.
        m_comunicacao.CancelarComunicacao()
    End Sub

    Private Sub MonitorarReceberRegistros()
        Dim tempoGetMRP As Integer
        Dim configTempoGetMRP As String
        Dim ultConexao As Boolean
        Dim conexao As Boolean
        Dim ultTesteConexao As DateTime = DateTime.MinValue
        Dim ultStatus As DateTime = DateTime.MinValue
        Dim ultGetMRP As DateTime = DateTime.MinValue
        Dim mrpRecords() As MRPRecord = Nothing

        configTempoGetMRP = m_geral.RetornarLinhaArquivoConfiguracoes(Galnelia.WatchComm.Utils.LinhaArquivoConfiguracao.TempoGetMRP, m_numeroEquipamento)

        ' TryParse leaves 0 when the setting is missing or unparseable, so the next line covers
        ' those cases too.
        Integer.TryParse(configTempoGetMRP, tempoGetMRP)

        ' A missing, unparseable, zero or negative TempoGetMRP falls back to fetching records
        ' every 10 seconds.
        If tempoGetMRP <= 0 Then tempoGetMRP = 10

        While Not m_pararOnline
            Try
                ' The short sleep keeps the loop from spinning. While paused, a pass only sets the
                ' acknowledgement and loops again without touching the device.
                Thread.Sleep(10)

                If m_pausarOnline Then
                    m_onlinePausado = True
                    Continue While
                End If

                Try

                    ' Reopens the connection whenever it is down. A NullReferenceException from
                    ' the Connected check is answered by opening the connection anyway.
                    If Not m_watchComm.Connected Then
                        m_watchComm.OpenConnection()
                    End If

                Catch ex As NullReferenceException
                    m_watchComm.OpenConnection()
                End Try

                ' conexao and ultConexao both start False, so the first event fires only after a
                ' check finds the device reachable. The state reported here comes from the
                ' previous pass's checks.
                If ultConexao <> conexao Then
                    RaiseEvent MudouEstadoConexao(m_numeroEquipamento.ToString, conexao)
                    ultConexao = conexao
                End If

                If DateTime.Now.Subtract(ultStatus).TotalSeconds > 60 Then
                    ' Every 60 seconds a status request also serves as a connection test, and no
                    ' status counts as disconnected.
                    Dim s As org.cesar.dmplight.watchComm.impl.printpoint.PrintPointStatusMessage = m_watchComm.GetPrintPointStatus

                    conexao = Not IsNothing(s)

                    ultStatus = DateTime.Now
                End If

                If DateTime.Now.Subtract(ultTesteConexao).TotalSeconds > 3 Then

                    ' Runs every 3 seconds. Because it comes after the status check, its result
                    ' overrides that check when both fall due in the same pass.
                    conexao = m_interfaceComunicacao.TestarConexao()

                    ultTesteConexao = DateTime.Now
                End If

                If DateTime.Now.Subtract(ultGetMRP).TotalSeconds > tempoGetMRP Then
                    ' Fetches pending records at most once per tempoGetMRP seconds. Between
                    ' fetches, mrpRecords keeps whatever the last call assigned to it.
                    mrpRecords = m_watchComm.InquiryMRPRecords(False, False, True, False)
                    ultGetMRP = DateTime.Now
                End If

                If mrpRecords Is Nothing Then Continue While

                For Each mrpRecord As MRPRecord In mrpRecords

                    Dim evento As New StringBuilder

                    ' The event text is the NSR as 9 digits ("42" gives 000000042), the literal 3,
                    ' the date and time as ddMMyyyyHHmm, and then the PIS. That makes 22 fixed
                    ' characters before the PIS.
                    evento.Append(Convert.ToInt32(mrpRecord.NSR).ToString("000000000"))
                    evento.Append("3")
                    ' Each record is cast to the marking-point type. Any other record type throws,
                    ' and the rest of the pass goes to the Catch below.
                    evento.Append(DirectCast(mrpRecord, MRPRecord_RegistrationMarkingPoint).DateTimeMarkingPoint.ToString("ddMMyyyyHHmm"))
                    evento.Append(DirectCast(mrpRecord, MRPRecord_RegistrationMarkingPoint).Pis)

                    RaiseEvent RecebeuEvento(m_numeroEquipamento.ToString, evento.ToString)
                Next

                ' The confirmation's return value replaces mrpRecords. On later passes before the
                ' next fetch the loop iterates that result, and it skips the loop when the result
                ' is Nothing.
                mrpRecords = m_watchComm.ConfirmationReceiptMRPRecords()

            Catch ex As Exception
                ' Any failure reports a disconnection at once and closes the connection, so the
                ' next pass reopens it.
                conexao = False

                RaiseEvent MudouEstadoConexao(m_numeroEquipamento.ToString, conexao)

                m_watchComm.CloseConnection()
            End Try
        End While
    End Sub

    Private Sub PausarOnline() Implements EquipamentoOnline.PausarOnline
        ' The polling thread checks this only at the top of each pass, so a pass already underway
        ' finishes before the acknowledgement arrives.
        m_pausarOnline = True

        ' Blocks until the polling thread acknowledges. Only that thread sets m_onlinePausado; with
        ' no thread running (before IniciarOnline or after PararOnline) there is nothing to wait for.
        While Not m_onlinePausado AndAlso m_threadOnline IsNot Nothing
            Thread.Sleep(100)
        End While
    End Sub

    Private Sub ContinuarOnline() Implements EquipamentoOnline.ContinuarOnline
        ' Clears both flags, and the polling thread resumes on its next 10 ms pass.
        m_pausarOnline = False
        m_onlinePausado = False
    End Sub
End Class
