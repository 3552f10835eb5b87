' Runs the online time-clock service. At start it reads the equipamentos table and registers each
' online-capable device with the driver that matches its tipo column: oKernel, oInner, or an
' EquipamentoOnline implementation. It then opens a TCP listener for ON/OFF commands and a WCF
' net.tcp host that exposes IServidorComunicacao. Punches arrive through driver events and pass
' through ProcessaAcesso or InsereRegistro into the shared clsREGS_OFFLINE buffer, which
' tmrImportar flushes to the database five seconds after the last punch. The equipamentos list is
' the shared registry that every handler searches by code, thread index or ID. Client requests for
' kernel devices run on a worker thread through ComunicacaoGenerica and report back through the
' caller's callback channel, while the other device families are called directly through
' per-device dictionaries that Iniciar fills.
Imports Ponto4DLL
Imports Ponto4Online.HenryPrismaPrimme
Imports Galnelia.Com8x.Comunicacao8x
Imports Galnelia.WatchComm.Comunicacao
Imports System.IO
Imports System.ServiceModel
Imports System.Text
Imports System.Threading
Imports System.Timers

''' <summary>
''' One Online instance serves every client, and calls may run on it at the same time. Instance
''' fields such as _contexto, _cancelouComu, _tentativasGprs, _ultimoErroKernel and the AFD
''' collection flags are therefore shared by all requests in flight. IncludeExceptionDetailInFaults
''' sends server exception details back to the client in faults.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
Public Class Online
    Implements IServidorComunicacao

    ''' <summary>
    ''' Set by the constructor and always ends in a backslash. Every file path in the class is built
    ''' by concatenating onto it: the .c7x configs, the AFD files, and the Recebidos and Rej-Seg
    ''' folders.
    ''' </summary>
    Public Shared CaminhoAplicacao As String
    ''' <summary>
    ''' Decides whether a person may pass (ConsultaAcessoFuncionario), and owns the database
    ''' connection that TestaConexaoBanco opens and ReconectarBancoDeDados restores.
    ''' </summary>
    Private WithEvents oPonto4 As clsP4_PRINCIPAL
    ''' <summary>
    ''' Buffer of punches waiting to be imported. The same object is the lock shared by
    ''' InsereRegistro and ImportarRegistros, and ImportarRegistros swaps in a fresh instance after
    ''' every import, so each batch is imported once.
    ''' </summary>
    Private oREGS As clsREGS_OFFLINE
    ''' <summary>
    ''' Collects denied accesses only when gravar_negados is set. tmrImportar_Elapsed flushes them
    ''' through SalvarAcessos.
    ''' </summary>
    Private oNEGADOS As New AcessosNegados
    ''' <summary>
    ''' Signature of the jobs that ComunicacaoGenerica runs. The ByRef table lets a job hand back
    ''' rows for streaming to the client. Jobs written as parameterless lambdas match through
    ''' relaxed delegate conversion and leave the table Nothing, so no rows are sent for them.
    ''' </summary>
    Private Delegate Function dlgComunicacaoGenerica(ByRef dados As DataTable) As RespostaComunicacao
    ''' <summary>
    ''' Created on the first InsereCard7x call and left Nothing when no such device is configured.
    ''' usar_biometria is only set inside InsereCard7x, after the object exists, so the biometric
    ''' setup in Iniciar always finds it created.
    ''' </summary>
    Private WithEvents oKernel As Kernel7x.Alternativo
    ''' <summary>
    ''' Created on the first InsereInner call. One object drives every Inner device, and devices are
    ''' told apart by their code string.
    ''' </summary>
    Private WithEvents oInner As Inner
    ''' <summary>
    ''' Registry of every running device. Handlers locate entries by Codigo, ThreadIndex or ID.
    ''' Background threads keep integer positions into this list, and while the service runs entries
    ''' are only appended or replaced in place. The list is cleared only at the end of Finalizar.
    ''' </summary>
    Private equipamentos As New List(Of sEquipamento)
    ''' <summary>
    ''' Import timer. ProcessaAcesso and InsereRegistro stop and restart it on each punch, so it
    ''' fires 5 s after the last punch. For example, punches at 0 s and 3 s trigger one import at 8
    ''' s.
    ''' </summary>
    Private WithEvents tmrImportar As New System.Timers.Timer(5000) With {.Enabled = False}
    ''' <summary>
    ''' Runs CarregaDigitais every 10 s. It is started only when a kernel card config enables
    ''' biometrics.
    ''' </summary>
    Private WithEvents tmrDigitais As New System.Timers.Timer(10000) With {.Enabled = False}
    ''' <summary>
    ''' Set to True when any .c7x config read by InsereCard7x has its biometric flag line equal to
    ''' 1.
    ''' </summary>
    Private usar_biometria As Boolean = False
    ''' <summary>
    ''' Highest funcionarios_digitais.id already loaded into the kernel. CarregaDigitais asks only
    ''' for rows above it.
    ''' </summary>
    Private digi_id As Integer = 0
    ''' <summary>
    ''' Number of templates loaded so far. A change in the database count triggers a full reload.
    ''' </summary>
    Private digi_total As Integer = 0
    ''' <summary>
    ''' When False, ProcessaAcesso ignores the time reported by the device and stamps the access
    ''' with the server's Date.Now.
    ''' </summary>
    Private usar_datahora_equips As Boolean
    Private Const CONFIG_USAR_DATAHORA_EQUIPS As String = "OnlineUsarDataEquip"
    ''' <summary>
    ''' Read once in the constructor. True only when the config value is "TRUE" in any letter case.
    ''' </summary>
    Private gravar_negados As Boolean
    Private Const CONFIG_GRAVAR_NEGADOS As String = "OnlineGravarNegados"
    Public Const CONFIG_ServidorOnline_Ativo As String = "ServidorOnline_Ativo"
    ''' <summary>
    ''' Listener for plain-text commands "OFF&lt;code&gt;" and "ON&lt;code&gt;", handled in
    ''' oTCP_ChegouDados.
    ''' </summary>
    Private WithEvents oTCP As New EsListener
    ''' <summary>
    ''' Listening port used when the stored server address has no numeric ":port" suffix.
    ''' </summary>
    Public Const NUMERO_PORTA_TCP_REC As Integer = 4951
    Private Const CONFIG_IP_SERVIDOR_MANUAL As String = "IPServidorManual"
    Public Const CONFIG_IP_SERVIDOR As String = "IPServidor"
    Public Const RODANDO_SERVICO As String = "RodandoOnline"
    ''' <summary>
    ''' Enables the disconnection e-mail watch. It is set only when the timeout config is present.
    ''' </summary>
    Private aviso_ativar As Boolean = False
    ''' <summary>
    ''' Seconds TestaComunicacao sleeps between checks.
    ''' </summary>
    Private aviso_timeout As Integer = 0
    ''' <summary>
    ''' Maximum number of e-mails sent for one disconnection. With 0, TestaComunicacao's loop never
    ''' runs.
    ''' </summary>
    Private aviso_vezes As Integer = 0
    Private Const CONFIG_AVISO_TIMEOUT As String = "OnlineAvisoTimeout"
    Private Const CONFIG_AVISO_VEZES As String = "OnlineAvisoVezes"
    ''' <summary>
    ''' Polled by every long loop and wait in the class, so that Finalizar can make them exit before
    ''' it joins the threads.
    ''' </summary>
    Private fechando_servico As Boolean
    ''' <summary>
    ''' Helper threads that Finalizar joins. thrCOMUNICACAO holds only the most recently started
    ''' client job.
    ''' </summary>
    Private thrTOPDATA As Thread
    Private thrCARREGA_DIGITAIS As Thread
    Private thrIMPORTAR_REGS As Thread
    Private thrIMPORTAR_NEGADOS As Thread
    Private thrTESTA_COM As Thread
    Private thrRECONECTAR_BANCO As Thread
    Private thrCOMUNICACAO As Thread
    ''' <summary>
    ''' The WCF host opened by Iniciar and closed by Finalizar.
    ''' </summary>
    Private mSERVICE_HOST As ServiceHost

    ''' <summary>
    ''' Tells Finalizar and the ON/OFF handling which driver owns an entry. Henry7x entries are
    ''' reached through oKernel by ThreadIndex, Inner entries through oInner by code, and
    ''' EquipamentoGenerico entries through their ComunicacaoEquipamento.
    ''' </summary>
    Private Enum TEquipamento
        Henry7x = 0
        Inner = 1
        EquipamentoGenerico = 2
        BiometriaSecullum = 25
    End Enum

#Region "Estruturas"
    ''' <summary>
    ''' A class rather than a structure, so statements such as equipamentos(i).Conectado = False
    ''' change the stored entry in place instead of a copy.
    ''' </summary>
    Private Class sEquipamento
        Public ID As Integer
        Public Codigo As String
        ''' <summary>
        ''' The oKernel thread handle for Henry7x entries. Generic entries get -1, and Inner entries
        ''' keep the default 0.
        ''' </summary>
        Public ThreadIndex As Integer
        ''' <summary>
        ''' Updated by the status and connection events. Read by TestaComunicacao, AguardaSincronia
        ''' and RetornaStatusComunicacao.
        ''' </summary>
        Public Conectado As Boolean
        Public Tipo As TEquipamento
        ''' <summary>
        ''' When both Catraca and ControleGiro are True, an allowed punch is held in
        ''' RegistroPendente and saved only when the turn event arrives.
        ''' </summary>
        Public Catraca As Boolean
        Public ControleGiro As Boolean
        ''' <summary>
        ''' The allowed punch waiting for its turn event. An empty Matricula means nothing is
        ''' pending.
        ''' </summary>
        Public RegistroPendente As sRegistro
        ''' <summary>
        ''' Number of e-mails sent in the current disconnection episode. AvisoComunicacao resets it
        ''' to zero.
        ''' </summary>
        Public VezesAviso As Integer
        ''' <summary>
        ''' True for GPRS cards. It makes AguardaSincronia wait for the device to connect before a
        ''' client job runs.
        ''' </summary>
        Public ManterSincronizado As Boolean
        ''' <summary>
        ''' Set by an OFF command and cleared by ON. While True, AvisoComunicacao sends no alerts
        ''' for the device.
        ''' </summary>
        Public DesconectadoTemp As Boolean
        ''' <summary>
        ''' Driver object for generic devices. It is Nothing for Henry7x and Inner entries.
        ''' </summary>
        Public ComunicacaoEquipamento As EquipamentoOnline
    End Class

    ''' <summary>
    ''' A value type. Assigning Nothing resets every field, which leaves Matricula Nothing, and
    ''' GravaGiro treats that as "no pending punch".
    ''' </summary>
    Private Structure sRegistro
        Dim Data As Date
        Dim Hora As String
        Dim Matricula As String
        Dim Saida As Boolean
        Dim Funcao As String
        Dim Mensagem As String
    End Structure

    ''' <summary>
    ''' Mensagem is the text returned to the device display. Negado tells the device to refuse the
    ''' pass.
    ''' </summary>
    Private Structure sResposta
        Dim Mensagem As String
        Dim Negado As Boolean
    End Structure
#End Region

    ''' <summary>
    ''' Normalizes the machine's short-date setting, stores the application path, waits for the
    ''' database, then reads the alert and punch-handling options. Every step shares one Try, so an
    ''' exception at any point is only logged and the later settings keep their defaults.
    ''' </summary>
    Public Sub New(ByVal CaminhoDaAplicacao As String)

        Try
            ' Replaces every lowercase m in the default user's short-date pattern with uppercase
            ' M, for example dd/mm/yyyy becomes dd/MM/yyyy. The registry is written only when a
            ' change is needed.
            Dim config As String = My.Computer.Registry.GetValue("HKEY_USERS\.DEFAULT\Control Panel\International", "sShortDate", Nothing).ToString()
            If config.IndexOf("m"c) <> -1 Then
                config = config.Replace("m"c, "M"c)
                My.Computer.Registry.SetValue("HKEY_USERS\.DEFAULT\Control Panel\International", "sShortDate", config)
            End If
            ' Adds a trailing backslash so the path can be concatenated directly: "App" becomes
            ' "App\".
            CaminhoAplicacao = CaminhoDaAplicacao
            If CaminhoAplicacao.EndsWith("\") = False Then
                CaminhoAplicacao &= "\"
            End If

            ' log_comu is shared and is created here, before any device is registered, so event
            ' handlers can log from the first event.
            log_comu = New LogComunicacao
            oPonto4 = New clsP4_PRINCIPAL
            oREGS = New clsREGS_OFFLINE
            oPonto4.CaminhoAplicacao = CaminhoAplicacao

            ' Blocks through up to ten connection attempts. If the last attempt throws, control
            ' jumps to the Catch and the alert and flag options below are not read.
            TestaConexaoBanco()

            Dim oDados As New Dados
            Dim config_aviso As String
            ' A non-empty timeout turns the e-mail alerts on. Integer.Parse throws on a
            ' non-numeric value.
            config_aviso = oDados.LerConfig(CONFIG_AVISO_TIMEOUT)
            If String.IsNullOrEmpty(config_aviso) = False Then
                aviso_ativar = True
                aviso_timeout = Integer.Parse(config_aviso)
            End If
            config_aviso = oDados.LerConfig(CONFIG_AVISO_VEZES)
            If String.IsNullOrEmpty(config_aviso) = False Then
                aviso_vezes = Integer.Parse(config_aviso)
            End If

            ' Only the text "TRUE", in any case, enables the option. Any other value, including an
            ' empty one, disables it.
            Dim config_negados As String = oDados.LerConfig(CONFIG_GRAVAR_NEGADOS)
            If config_negados.ToUpper = "TRUE" Then
                gravar_negados = True
            Else
                gravar_negados = False
            End If

            Dim config_datahora_equips As String = oDados.LerConfig(CONFIG_USAR_DATAHORA_EQUIPS)
            If config_datahora_equips.ToUpper = "TRUE" Then
                usar_datahora_equips = True
            Else
                usar_datahora_equips = False
            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    Private Shared s_listaContexto As New Dictionary(Of String, IComunicacaoCallback)
    Private _contexto As OperationContext
    Public Sub AdicionarClienteContexto() Implements IServidorComunicacao.AdicionarClienteContexto
        _contexto = OperationContext.Current
        s_listaContexto.Add(_contexto.SessionId, _contexto.GetCallbackChannel(Of IComunicacaoCallback)())
    End Sub

    ''' <summary>
    ''' Registers every online-flagged device and starts biometrics and the Inner thread. It then
    ''' opens the command listener and the WCF host. Requests can only arrive after the host opens,
    ''' so device registration always comes first.
    ''' </summary>
    Public Sub Iniciar()

        Try

            Dim oDados As New Dados
            Dim oEquipamento As clsEQUIPAMENTO = New clsEQUIPAMENTO
            ' Cleared so loops started after this point do not see a leftover shutdown request.
            fechando_servico = False

            ' Received lines go to one file per service start, named by the start time. Rejected
            ' punches go to one file per day of the start.
            nomeArquivoRecebidos = Now.ToString("dd-MM-yyyy HH-mm-ss") & ".txt"
            nomeArquivoRejeitados = "Rej-Seg - " & Now.ToString("dd-MM-yyyy") & ".txt"

            ' Loads only the rows flagged on_line. BooleanSQL renders True in the database's own
            ' syntax.
            Using dtEquipamentos As DataTable = oDados.RetornaTabela("select * from equipamentos where on_line = " & oDados.BooleanSQL(True), 0)
                For Each dr As DataRow In dtEquipamentos.Rows
                    ' The one oEquipamento object is reset with each row's model, version and
                    ' communication type. Its ManterSincronizado and ReportarEventosOnline flags
                    ' then describe that row. A null versao_epron counts as 0.
                    oEquipamento.InformaModelo(dr.Item("tipo"))
                    oEquipamento.InformaVersao(CType(If(dr.Item("versao_epron") Is DBNull.Value, 0, dr.Item("versao_epron")), Short))
                    oEquipamento.InformaComunicacao(dr.Item("tipo_com"))
                    ' A device that needs neither synchronization nor online events is skipped,
                    ' unless the LegislacaoSistema setting is "1".
                    If oEquipamento.ManterSincronizado = False AndAlso oEquipamento.ReportarEventosOnline = False _
                    AndAlso oDados.LerConfig("LegislacaoSistema") <> "1" Then
                        Continue For
                    End If
                    log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, "Inicia - Equipamento: " & dr.Item("codigo").ToString)
                    ' Dispatch by tipo. Tipo 1 is registered only when versao_epron is 7. Tipos 3
                    ' and 15 always go to the kernel, and 10 goes to Inner. Tipos 18 and 19 use
                    ' HenryPrismaPrimmeOnline without encryption and 26 with it. Tipo 25 is the
                    ' biometric reader. Tipos from 100 up are routed by brand, and 0 and 2
                    ' register nothing.
                    Select Case CInt(dr.Item("tipo"))
                        Case 0
                            ' Henry 6x
                        Case 1
                            If dr.Item("versao_epron") IsNot DBNull.Value Then
                                If CInt(dr.Item("versao_epron")) = 7 Then
                                    InsereCard7x(dr)
                                End If
                            End If
                        Case 2
                            ' Iris
                        Case 3
                            InsereCard7x(dr)
                        Case 10
                            InsereInner(dr)
                        Case 15
                            InsereCard7x(dr)
                        Case 18 To 19
                            InsereEquipamentoHenryOnline(dr, False)
                        Case 25
                            InsereEquipamentoSecbio(dr)
                        Case 26
                            InsereEquipamentoHenryOnline(dr, True)
                        Case Is >= 100
                            ' The brand comes from equipamentos_modelos through the model id set
                            ' by InformaModelo. One brand string creates the WatchComm driver with
                            ' ehDimep True, another with False, and any other brand registers
                            ' nothing.
                            Using dt As DataTable = oDados.RetornaTabela(String.Format("SELECT marca FROM equipamentos_modelos WHERE id = {0}", oEquipamento.modelo), 0)
                                If dt.Rows.Count > 0 Then
                                    If dt.Rows(0).Item(0).ToString.ToUpper = "DIMEP" Then
                                        InserirEquipamentoWatchCommOnline(dr, True)
                                    ElseIf dt.Rows(0).Item(0).ToString.ToUpper = "MADIS RODBEL" Then
                                        InserirEquipamentoWatchCommOnline(dr, False)
                                    End If
                                End If
                            End Using

                    End Select

                Next
            End Using

            ' Starts the shared biometric reader again after all rows are registered.
            ' InsereEquipamentoSecbio has already called IniciarOnline once for each row.
            If Not _biometriaSecullum Is Nothing Then
                _biometriaSecullum.IniciarOnline()
            End If

            ' The kernel security level comes from config and is clamped to 1..7. An empty value
            ' gives 5, 0 becomes 1, and 9 becomes 7. A value above 255 makes Byte.Parse throw.
            If usar_biometria Then
                Dim Nivel_Henry7x As String = oDados.LerConfig("Henry7xNivelSeguranca")
                Dim nivel As Byte
                If String.IsNullOrEmpty(Nivel_Henry7x) = False Then
                    nivel = Byte.Parse(Nivel_Henry7x)
                Else
                    nivel = 5
                End If
                If nivel < 1 Then
                    nivel = 1
                ElseIf nivel > 7 Then
                    nivel = 7
                End If
                oKernel.SetSecurityLevel(nivel)
                ' Loads all templates once, synchronously, before the 10 s refresh timer starts.
                CarregaDigitais()
                tmrDigitais.Start()
            End If

            ' Inner devices are polled on their own thread, which Finalizar joins after
            ' oInner.Parar.
            If Not oInner Is Nothing Then
                If oInner.TotalInners > 0 Then
                    thrTOPDATA = New Thread(AddressOf oInner.Iniciar)
                    thrTOPDATA.Start()
                End If
            End If

            ' Builds the WCF base address from the stored IPServidor value. "host:5000" gives
            ' address "host:5000" and port 5000. "host:abc" gives "host" and port 0. A bare "host"
            ' gives port 0. An empty setting leaves "localhost". A value starting with ":" is used
            ' whole.
            Dim ipManual As String = "localhost"
            Dim ipAutomatico As String = oDados.LerConfig(CONFIG_IP_SERVIDOR)
            Dim porta As Integer
            If ipAutomatico.Length <> 0 Then
                If ipAutomatico.IndexOf(":") > 0 Then
                    ipManual = ipAutomatico.Substring(0, ipAutomatico.IndexOf(":"))
                    If Integer.TryParse(ipAutomatico.Substring(ipAutomatico.IndexOf(":") + 1), porta) Then
                        ipManual &= ":" & porta
                    End If
                Else
                    ipManual = ipAutomatico
                End If
            End If

            ' Unless the address is set manually, the detected local IP overwrites the stored one.
            ' The address for this run was already read above, so the new value takes effect on
            ' the next start.
            If oDados.LerConfig(CONFIG_IP_SERVIDOR_MANUAL).ToUpper <> "TRUE" Then
                oDados.SalvarConfig(CONFIG_IP_SERVIDOR, TCP.RetornaIPLocal)
            End If

            ' Port 0, meaning no parsable port, falls back to NUMERO_PORTA_TCP_REC.
            oTCP.LocalPort = If(porta = 0, NUMERO_PORTA_TCP_REC, porta)
            oTCP.Listen()
            oDados.SalvarConfig(RODANDO_SERVICO, "True")

            ' The host is given the existing instance, as single-instance mode requires, so WCF
            ' calls reach the same object that handles device events.
            mSERVICE_HOST = New ServiceHost(Me, New Uri(String.Format("net.tcp://{0}", ipManual)))

            ' No transport security. Send and receive timeouts of 30 minutes allow long transfers.
            ' The buffer limit is 50 times the default, so with the standard 65,536 bytes both
            ' limits become 3,276,800.
            Dim binding As New NetTcpBinding(SecurityMode.None)
            binding.SendTimeout = New TimeSpan(0, 30, 0)
            binding.ReceiveTimeout = binding.SendTimeout
            binding.MaxBufferSize = binding.MaxBufferSize * 50
            binding.MaxReceivedMessageSize = binding.MaxBufferSize

            ' An empty relative address puts the endpoint at the base address itself.
            mSERVICE_HOST.AddServiceEndpoint(GetType(IServidorComunicacao), binding, "")

            mSERVICE_HOST.Open()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Restarts one device after an "ON" command. The row is re-read by ID so that changed settings
    ''' take effect, and the same skip rule as the full start applies. Henry7x cards are re-added
    ''' and replace their list entry, generic devices resume IniciarOnline, and Inner entries are
    ''' not restarted here.
    ''' </summary>
    Public Sub Iniciar(ByVal IndiceEquipamento As Integer)

        Try

            Dim oDados As New Dados
            Dim oEquipamento As clsEQUIPAMENTO = New clsEQUIPAMENTO

            Using dt As DataTable = oDados.RetornaTabela("select * from equipamentos where id = " & equipamentos(IndiceEquipamento).ID.ToString, 0)
                If dt.Rows.Count = 0 Then Exit Sub
                oEquipamento.InformaModelo(dt.Rows(0).Item("tipo"))
                oEquipamento.InformaVersao(CType(If(dt.Rows(0).Item("versao_epron") Is DBNull.Value, 0, dt.Rows(0).Item("versao_epron")), Short))
                oEquipamento.InformaComunicacao(dt.Rows(0).Item("tipo_com"))
                If oEquipamento.ManterSincronizado = False AndAlso oEquipamento.ReportarEventosOnline = False _
                AndAlso oDados.LerConfig("LegislacaoSistema") <> "1" Then
                    Exit Sub
                End If
                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, "Inicia - Equipamento: " & equipamentos(IndiceEquipamento).Codigo)
                If equipamentos(IndiceEquipamento).Tipo = TEquipamento.Henry7x Then
                    InsereCard7x(dt.Rows(0), True)
                ElseIf equipamentos(IndiceEquipamento).Tipo = TEquipamento.EquipamentoGenerico Then
                    equipamentos(IndiceEquipamento).ComunicacaoEquipamento.IniciarOnline()
                End If
            End Using

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Shuts the service down in dependency order. It signals shutdown, gives the running client
    ''' job 3 s, flushes pending punches and stops every device. It then closes the network
    ''' endpoints, joins the helper threads, and disposes the timers.
    ''' </summary>
    Public Sub Finalizar()

        Try

            fechando_servico = True

            ' Join waits up to 3,000 ms. If the client job is still running after that, it is
            ' aborted.
            If Not thrCOMUNICACAO Is Nothing Then
                If Not thrCOMUNICACAO.Join(3000) Then
                    thrCOMUNICACAO.Abort()
                End If
            End If

            Dim oDados As New Dados
            ' Records in the database that the service is no longer running.
            oDados.SalvarConfig(RODANDO_SERVICO, "False")

            ' Imports whatever is still buffered, so punches taken during shutdown are not lost.
            ImportarRegistros()

            For Each ItemLista In equipamentos
                Dim removeu As Boolean
                If ItemLista.Tipo = TEquipamento.Henry7x Then
                    removeu = oKernel.RemoveCard(ItemLista.ThreadIndex)
                ElseIf ItemLista.Tipo = TEquipamento.Inner Then
                    ' oInner.Parar is called once for every Inner entry, not once in total.
                    oInner.Parar()
                ElseIf ItemLista.Tipo = TEquipamento.EquipamentoGenerico Then
                    ItemLista.ComunicacaoEquipamento.PararOnline()
                ElseIf ItemLista.Tipo = TEquipamento.BiometriaSecullum Then
                    _biometriaSecullum.PararOnline()
                End If
                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, "Finaliza - Equipamento: " & ItemLista.Codigo)
            Next

            ' The listener and the host close before the joins, so no new command or request can
            ' start work while threads are being waited on.
            oTCP.Close()
            mSERVICE_HOST.Close()

            If Not IsNothing(thrTOPDATA) Then
                thrTOPDATA.Join()
            End If

            If Not IsNothing(thrCARREGA_DIGITAIS) Then
                thrCARREGA_DIGITAIS.Join()
            End If

            If Not IsNothing(thrIMPORTAR_NEGADOS) Then
                thrIMPORTAR_NEGADOS.Join()
            End If

            If Not IsNothing(thrIMPORTAR_REGS) Then
                thrIMPORTAR_REGS.Join()
            End If

            If Not IsNothing(thrTESTA_COM) Then
                thrTESTA_COM.Join()
            End If

            If Not IsNothing(thrRECONECTAR_BANCO) Then
                thrRECONECTAR_BANCO.Join()
            End If

            ' Stopped before Dispose, so no Elapsed handler starts a new import or template load
            ' afterwards.
            tmrImportar.Stop()
            tmrDigitais.Stop()

            tmrImportar.Dispose()
            tmrDigitais.Dispose()

            equipamentos.Clear()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Takes one device offline after an "OFF" command. Henry7x cards are marked disconnected and
    ''' removed from the kernel, and generic devices stop their online session. Other types are only
    ''' logged.
    ''' </summary>
    Private Sub Finalizar(ByVal IndiceEquipamento As Integer)

        Try

            If equipamentos(IndiceEquipamento).Tipo = TEquipamento.Henry7x Then
                oKernel.SetConectado(equipamentos(IndiceEquipamento).ThreadIndex, False)
                Dim removeu As Boolean = oKernel.RemoveCard(equipamentos(IndiceEquipamento).ThreadIndex)
                equipamentos(IndiceEquipamento).Conectado = False
            ElseIf equipamentos(IndiceEquipamento).Tipo = TEquipamento.EquipamentoGenerico Then
                equipamentos(IndiceEquipamento).ComunicacaoEquipamento.PararOnline()
            End If

            log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, "Finaliza - Equipamento: " & equipamentos(IndiceEquipamento).Codigo)

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

#Region "Cartoes Henry7x"
    ''' <summary>
    ''' Decides one access and records its result. A decision that needs a turnstile turn is parked
    ''' in RegistroPendente, any other allowed punch is buffered at once, and a denial is kept only
    ''' when gravar_negados is on. Connected clients are notified immediately unless the punch is
    ''' parked.
    ''' </summary>
    Private Function ProcessaAcesso(ByVal matricula As String, _
                                    ByVal saida As Boolean, _
                                    ByVal master As Boolean, _
                                    ByVal equipamento As String, _
                                    ByVal funcao As Byte, _
                                    ByVal teclado As Boolean, _
                                    ByVal datahora As Date, _
                                    Optional ByVal acessoVisualizador As Boolean = False) As sResposta

        Dim oDados As New DadosAcessoOnline
        Dim RegistroPendente As Boolean
        Dim resposta As sResposta
        resposta = New sResposta
        ' For a visualizer release the equipamento argument holds an ID, not a code, so this index
        ' may be -1. It is only used when acessoVisualizador is False.
        Dim indiceEquipamento As Integer = RetornaIndiceEquipamento(equipamento)

        If usar_datahora_equips = False Then
            datahora = Date.Now
        End If

        Dim equipId As Integer

        ' Visualizer calls (LiberarAcesso) pass the equipment ID as text, which is parsed
        ' directly. Device events map their code to the ID through the list.
        If acessoVisualizador Then
            equipId = Convert.ToInt32(equipamento)
        Else
            equipId = equipamentos(indiceEquipamento).ID
        End If

        ' The deciding call fills resposta.Mensagem through its ByRef parameter and returns True
        ' when access is allowed.
        resposta.Negado = Not oPonto4.ConsultaAcessoFuncionario(matricula, saida, master, equipId, funcao, teclado, resposta.Mensagem, datahora)

        oDados.NIdentificador = matricula
        oDados.Data = datahora
        oDados.Hora = datahora.ToString("HH:mm")
        oDados.Mensagem = resposta.Mensagem
        oDados.Negado = resposta.Negado
        oDados.EquipamentoId = equipId

        ' An exact match with this denial text starts a background attempt to reconnect to the
        ' database. Any other denial does not.
        If resposta.Negado And resposta.Mensagem = " Falha processo    do servidor  " Then
            thrRECONECTAR_BANCO = New Thread(AddressOf ReconectarBancoDeDados)
            thrRECONECTAR_BANCO.Start()
        End If

        ' Turnstiles with turn control save the punch only when a turn is reported, so a refused
        ' pass without a turn leaves no record.
        If Not resposta.Negado Then
            If Not acessoVisualizador AndAlso equipamentos(indiceEquipamento).Catraca AndAlso equipamentos(indiceEquipamento).ControleGiro Then
                equipamentos(indiceEquipamento).RegistroPendente = New sRegistro With {.Data = datahora.Date, .Hora = datahora.ToString("HH:mm"), _
                                                                    .Matricula = matricula, .Mensagem = resposta.Mensagem, _
                                                                    .Saida = saida, .Funcao = funcao.ToString}
                RegistroPendente = True
            Else
                ' Date and "HH:mm" are split because the buffer stores them separately. The Byte
                ' function becomes text here.
                InsereRegistro(datahora.Date, datahora.ToString("HH:mm"), matricula, equipId, saida, funcao.ToString)
            End If
        Else
            If gravar_negados Then
                ' Stores characters 16 to 31 of the message, so the message must be at least 32
                ' characters long. The failure text checked above is exactly 32 characters.
                oNEGADOS.InserirAcesso(matricula, datahora.Date, datahora.ToString("HH:mm"), resposta.Mensagem.Substring(16, 16), equipId, saida)
            End If
        End If

        ' Parked punches are announced by GravaGiro when the turn arrives, so they are not
        ' announced twice.
        If acessoVisualizador OrElse Not RegistroPendente Then
            InformarAcessoOnline(oDados)
        End If

        ' Restarting the timer pushes the next import 5 s past this access.
        tmrImportar.Stop()
        tmrImportar.Start()

        Return resposta

    End Function

    ''' <summary>
    ''' Used when the turn event carries no direction, as from Inner devices. The direction is taken
    ''' from the parked punch.
    ''' </summary>
    Private Sub GravaGiro(ByVal EquipamentoCodigo As String)
        GravaGiro(EquipamentoCodigo, equipamentos(RetornaIndiceEquipamento(EquipamentoCodigo)).RegistroPendente.Saida)
    End Sub

    ''' <summary>
    ''' Saves the parked punch of a device once its turn is reported, using the direction the event
    ''' supplies. It then clears the slot, so a second turn event with nothing parked only clears it
    ''' again.
    ''' </summary>
    Private Sub GravaGiro(ByVal EquipamentoCodigo As String, ByVal Saida As Boolean)

        Dim oDados As New DadosAcessoOnline
        Dim indexEquip As Integer = RetornaIndiceEquipamento(EquipamentoCodigo)

        ' Nothing is parked when Matricula is empty, so the turn produces no record and no
        ' notification.
        If String.IsNullOrEmpty(equipamentos(indexEquip).RegistroPendente.Matricula) = False Then
            oDados.NIdentificador = equipamentos(indexEquip).RegistroPendente.Matricula
            oDados.Mensagem = equipamentos(indexEquip).RegistroPendente.Mensagem
            oDados.Data = equipamentos(indexEquip).RegistroPendente.Data
            oDados.Hora = equipamentos(indexEquip).RegistroPendente.Hora
            oDados.EquipamentoId = equipamentos(indexEquip).ID
            oDados.Negado = False
            InformarAcessoOnline(oDados)
            InsereRegistro(equipamentos(indexEquip).RegistroPendente.Data, equipamentos(indexEquip).RegistroPendente.Hora, equipamentos(indexEquip).RegistroPendente.Matricula, equipamentos(indexEquip).ID, Saida, equipamentos(indexEquip).RegistroPendente.Funcao)
        End If

        ' Resets the whole structure, so the next turn finds no parked punch.
        equipamentos(indexEquip).RegistroPendente = Nothing

    End Sub

    ''' <summary>
    ''' Drains the punches a kernel card stored while offline, one packet at a time. Each packet's
    ''' records are buffered and written to an ArquivoBatidas file, then the packet is deleted on
    ''' the device before the next one is requested.
    ''' </summary>
    Private Sub oKernel_OnExistOff(ByVal pThreadIndex As Integer, ByVal pCount As Integer, ByVal pNumRel As Byte) Handles oKernel.OnExistOff

        Dim ECodigo As Byte
        Dim EFuncao As Byte
        Dim MCracha As String = ""
        Dim MData As Date
        Dim MFlag As Kernel7x.SFlagRegistro
        Dim MSaida As Boolean
        Dim MMaster As Boolean
        Dim MRelogio As Boolean
        Dim MTeste As Boolean
        Dim MFonte As Kernel7x.SFonteEntrada
        Dim MTipoNegado As Kernel7x.STipoNegado
        Dim ArquivoOnline As New ArquivoBatidas

        ' May be -1 for an unknown thread, in which case the first list access throws and the
        ' Catch logs it.
        Dim indexEquip As Integer = RetornaIndiceEquipamento(pThreadIndex)

        Try

            log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, "Existem Registros Offline - Equipamento: " & equipamentos(indexEquip).Codigo)

            ' Used as a condition, any nonzero count converts to True.
            If oKernel.RecebeQtRegistros(pThreadIndex) Then

                Dim i As Integer
                Dim j As Integer

                ' RecebePacote returns False when no packet remains, which ends the drain.
                While oKernel.RecebePacote(pThreadIndex)

                    i = 0
                    j = oKernel.QuantRegsColetados(pThreadIndex)

                    While i < j

                        oKernel.RegistroOff(pThreadIndex, ECodigo, EFuncao, MCracha, MData, MFlag, MSaida, MMaster, MRelogio _
                                            , MTeste, MFonte, MTipoNegado)

                        ' Test punches are skipped.
                        If MTeste = False Then
                            ' The device numbers functions from 0 with 255 meaning none. The
                            ' stored form uses 0 for none and adds 1 otherwise, so device 0
                            ' becomes 1 and 255 becomes 0.
                            If EFuncao = 255 Then
                                EFuncao = 0
                            Else
                                EFuncao += 1
                            End If

                            InsereRegistro(MData.Date, MData.ToString("HH:mm"), MCracha, equipamentos(indexEquip).ID, _
                                           MSaida, EFuncao)

                            ArquivoOnline.InsereRegistro(MCracha, MData.Date, MData.ToString("HH:mm"), _
                                                         equipamentos(indexEquip).Codigo, MSaida, EFuncao)
                        End If

                        i += 1
                    End While

                    ' The packet is deleted only after all its records are buffered. If an
                    ' exception occurs before this line, the packet stays on the device and is
                    ' read again next time.
                    Dim ApagaPac As Boolean = oKernel.ApagaUltimoPacote(pThreadIndex)

                End While

            End If

            ' The ArquivoBatidas file is written once, after every packet has been read.
            ArquivoOnline.Salvar()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles a live punch from a kernel card. A turn event on a turnstile completes the parked
    ''' punch. Any other punch is decided by ProcessaAcesso and answered to the device, and the
    ''' answer is logged.
    ''' </summary>
    Private Sub oKernel_OnRegistro(ByVal pThreadIndex As Integer) Handles oKernel.OnRegistro

        Dim ECodigo As Byte
        Dim EFuncao As Byte
        Dim ECracha As String = ""
        Dim EData As Date
        Dim EFlag As Kernel7x.SFlagRegistro
        Dim ESaida As Boolean
        Dim EMaster As Boolean
        Dim ERelogio As Boolean
        Dim ETeste As Boolean
        Dim EFonte As Kernel7x.SFonteEntrada
        Dim EtipoNegado As Kernel7x.STipoNegado

        Try

            Dim indexEquip As Integer = RetornaIndiceEquipamento(pThreadIndex)

            oKernel.RegistroOn(pThreadIndex, ECodigo, EFuncao, ECracha, EData, EFlag, ESaida, EMaster, ERelogio, ETeste _
                               , EFonte, EtipoNegado)

            ' CByte requires the device code to be a number from 0 to 255. The last argument is
            ' True when the device has no turnstile or the event is a turn.
            log_comu.SalvarLinha(ECracha, EData.Date, EData.ToString("HH:mm:ss"), CByte(equipamentos(indexEquip).Codigo), _
                                 EMaster, EFuncao, ETeste, ESaida, (equipamentos(indexEquip).Catraca = False _
                                                                        OrElse EFlag = Kernel7x.SFlagRegistro.sfrGirou))

            ' Turn events on turnstiles carry their own direction (ESaida), which GravaGiro uses
            ' instead of the parked one.
            If EFlag = Kernel7x.SFlagRegistro.sfrGirou And equipamentos(RetornaIndiceEquipamento(pThreadIndex)).Catraca Then
                GravaGiro(equipamentos(RetornaIndiceEquipamento(pThreadIndex)).Codigo, ESaida)
            Else
                ' Same mapping as for offline records: 255 becomes 0, and any other value n
                ' becomes n + 1.
                If EFuncao = 255 Then
                    EFuncao = 0
                Else
                    EFuncao += 1
                End If

                ' Punches typed on the keyboard are flagged so the access rules can treat them
                ' differently.
                Dim Resposta As sResposta = ProcessaAcesso(ECracha, ESaida, EMaster, equipamentos(indexEquip).Codigo, _
                                                           EFuncao, EFonte = Kernel7x.SFonteEntrada.cfeTeclado, EData)

                Dim Acesso As Kernel7x.SAcessoOnline
                If Resposta.Negado Then
                    Acesso = Kernel7x.SAcessoOnline.canNegado
                Else
                    Acesso = Kernel7x.SAcessoOnline.canAmbosLados
                End If

                ' Allowed accesses are released on both sides, denied ones refused. The message is
                ' shown on the device.
                oKernel.RespostaOn(pThreadIndex, Acesso, Resposta.Mensagem, 3)
                ' The code is formatted to three digits, so code 7 is logged as "007".
                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Enviados, CInt(equipamentos(indexEquip).Codigo).ToString("000") & " " & Resposta.Mensagem & " " & Acesso)
            End If
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps Conectado in step with kernel status. Status 0 means connected. Status 1 means
    ''' disconnected and starts the e-mail watch. Other values are only logged.
    ''' </summary>
    Private Sub oKernel_OnStatus(ByVal pThreadIndex As Integer, ByVal pDeviceID As Integer, ByVal pStatus As Integer) Handles oKernel.OnStatus

        Try

            Dim indexEquip As Integer = RetornaIndiceEquipamento(pThreadIndex)

            ' Status from a thread not in the list is ignored.
            If indexEquip = -1 Then
                Exit Sub
            End If

            log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, equipamentos(indexEquip).Codigo.PadLeft(5) & " - Status " & pStatus.ToString)

            If pStatus = 0 Then
                equipamentos(indexEquip).Conectado = True
            ElseIf pStatus = 1 Then
                equipamentos(indexEquip).Conectado = False
            End If

            If pStatus = 1 Then
                AvisoComunicacao(indexEquip)
            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    Private Sub InsereCard7x(ByVal dr As DataRow)
        InsereCard7x(dr, False)
    End Sub

    ''' <summary>
    ''' Reads the card's optional .c7x file, registers the card with oKernel by communication type
    ''' and builds its list entry. The entry is appended, or, when JaExisteNaLista is True, replaces
    ''' the entry with the same code. The e-mail watch is then started for it.
    ''' </summary>
    Private Sub InsereCard7x(ByVal dr As DataRow, ByVal JaExisteNaLista As Boolean)

        Dim threadIndice As Integer = 0
        Dim velocidade As Integer = 0
        Dim ip7x As Boolean = False
        Dim ModoComunicacao As Integer = 0
        Dim Serial485 As Boolean = False
        Dim Porta As Integer = 3000
        Dim PortaSerial As Integer
        Dim ManterSincronizado As Boolean = False
        Dim IndiceEquip As String

        If oKernel Is Nothing Then
            oKernel = New Kernel7x.Alternativo
        End If

        ' The file name uses the code padded to three digits, so code 5 reads h7x\config005.c7x.
        ' Without the file, the defaults above apply, including TCP port 3000.
        If IO.File.Exists(CaminhoAplicacao & "h7x\config" & CInt(dr.Item("codigo")).ToString("000") & ".c7x") Then

            Using Sr As New StreamReader(CaminhoAplicacao & "h7x\config" & CInt(dr.Item("codigo")).ToString("000") & ".c7x")

                Sr.ReadLine()

                ModoComunicacao = Integer.Parse(Sr.ReadLine())

                For i As Integer = 3 To 14
                    Sr.ReadLine()
                Next

                velocidade = Integer.Parse(Sr.ReadLine())

                For i As Integer = 16 To 19
                    Sr.ReadLine()
                Next

                ip7x = CBool(Sr.ReadLine())

                PortaSerial = Integer.Parse(Sr.ReadLine())

                For i As Integer = 1 To PortaSerial
                    Sr.ReadLine()
                Next

                For i As Integer = 1 To 4
                    Sr.ReadLine()
                Next

                If Sr.ReadLine() <> "0" Then
                    Serial485 = True
                End If

                For i As Integer = 6 To 39
                    Sr.ReadLine()
                Next

                Porta = Integer.Parse(Sr.ReadLine())

                Sr.ReadLine()

                ' A value of 1 on any card turns biometric loading on for the whole service.
                If Integer.Parse(Sr.ReadLine()) = 1 Then
                    usar_biometria = True
                End If

                Sr.Close()

            End Using

        End If

        ' tipo_com 0 is serial, choosing the 485 call when the config flag is nonzero, 1 is TCP/IP
        ' and 4 is GPRS. Any other value leaves threadIndice at 0.
        Select Case CInt(dr.Item("tipo_com"))
            Case 0 ' Serial
                If Not Serial485 Then
                    threadIndice = oKernel.AdicionaCardSerial(CByte(dr.Item("codigo")), "COM" & dr.Item("porta_com").ToString, _
                                           velocidade, ip7x, ModoComunicacao)
                Else
                    threadIndice = oKernel.AdicionaCardSerial485(CByte(dr.Item("codigo")), "COM" & dr.Item("porta_com").ToString, velocidade, ip7x, ModoComunicacao)
                End If
            Case 1 ' TCP_IP
                threadIndice = oKernel.AdicionaCardTcpIp(dr.Item("ip").ToString, "", Porta, ip7x, ModoComunicacao)
            Case 4 '  GPRS
                threadIndice = oKernel.AdicionaCardGPRS(ip7x, Porta, Kernel7x.SModoComunicacao.cmcOffline)
                ' GPRS cards connect on their own, so client jobs must wait for them through
                ' AguardaSincronia.
                ManterSincronizado = True
        End Select

        oKernel.SetConectado(threadIndice, True)

        ' Conectado starts False and becomes True only when the kernel reports status 0.
        Dim NEquip As New sEquipamento
        NEquip.ID = Integer.Parse(dr.Item("id").ToString)
        NEquip.Codigo = dr.Item("codigo").ToString
        NEquip.ThreadIndex = threadIndice
        NEquip.Tipo = TEquipamento.Henry7x
        NEquip.Catraca = CBool(dr.Item("catraca"))
        NEquip.ControleGiro = CBool(dr.Item("controlar_giro"))
        NEquip.Conectado = False
        NEquip.RegistroPendente = Nothing
        NEquip.ManterSincronizado = ManterSincronizado

        ' On a restart the existing entry is replaced, so its position, which may be held by a
        ' watch thread, stays valid.
        If JaExisteNaLista Then
            Dim indice As Integer = RetornaIndiceEquipamento(dr.Item("codigo").ToString)
            equipamentos(indice) = NEquip
            IndiceEquip = indice
        Else
            equipamentos.Add(NEquip)
            IndiceEquip = (equipamentos.Count - 1)
        End If

        ' Starts the watch at once, so an e-mail is sent if the card never reports a connection.
        AvisoComunicacao(CInt(IndiceEquip))

    End Sub

    ''' <summary>
    ''' Keeps the kernel's template set in step with funcionarios_digitais. Rows newer than digi_id
    ''' are added. If none are newer but the total differs, the kernel set is dropped and everything
    ''' reloads. The count check runs only on passes where no newer rows exist.
    ''' </summary>
    Private Sub CarregaDigitais()

        Dim oDados As New Dados
        Dim Recarregar As Boolean = False

        If oDados.TemRegistros("select id from funcionarios_digitais where id > " & digi_id.ToString) Then
            Recarregar = True
        Else
            ' Counts only templates whose employee still exists, matching the join used for
            ' loading.
            Using dt As DataTable = oDados.RetornaTabela("select count(fd.id) as c from funcionarios_digitais fd, funcionarios f where f.id = fd.funcionario_id", 0)
                If CInt(dt.Rows(0).Item("c")) <> digi_total Then
                    ' Assumed removals: the kernel set is emptied and the counters reset, so the
                    ' query below reloads every row.
                    oKernel.Bio_DropTemplates()
                    Recarregar = True
                    digi_id = 0
                    digi_total = 0
                End If
            End Using
        End If

        If Recarregar Then

            ' Ordered by id, so digi_id ends at the highest id actually loaded.
            Using dt As DataTable = oDados.RetornaTabela("select f.n_identificador, fd.template, fd.master, fd.id from funcionarios_digitais fd, funcionarios f where f.id = fd.funcionario_id and fd.id > " & digi_id.ToString & " order by fd.id", 0)

                Dim objHAMSTER As Kernel7x.Hamster = New Kernel7x.Hamster
                Dim tmp As New StringBuilder
                Dim binario() As Byte

                For Each dr As DataRow In dt.Rows
                    ' Stops mid-load on shutdown. The rows loaded so far stay counted, and the
                    ' next start reloads anyway.
                    If fechando_servico Then
                        Exit For
                    End If
                    binario = dr.Item("template")
                    tmp.Length = 0
                    ' Each byte becomes one character of the template string that the Hamster item
                    ' expects.
                    For cont As Integer = 0 To binario.GetUpperBound(0)
                        tmp.Append(Chr(binario(cont)))
                    Next
                    ' Loading stops at the first template the kernel refuses. digi_id has not
                    ' moved past that row, so the next timer pass tries it again.
                    If oKernel.Bio_CarregaTemplate(objHAMSTER.Item(tmp.ToString, dr.Item("n_identificador").ToString, CBool(dr.Item("master")))) = False Then
                        Throw New Exception("Chave de biometria excedeu o limite")
                    End If
                    digi_id = CInt(dr.Item("id"))
                    digi_total += 1
                Next

                objHAMSTER = Nothing

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Runs the template load on a thread and waits for it, so passes never overlap. The timer
    ''' restarts in Finally even when loading throws.
    ''' </summary>
    Private Sub tmrDigitais_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrDigitais.Elapsed

        Try
            tmrDigitais.Stop()
            thrCARREGA_DIGITAIS = New Thread(AddressOf CarregaDigitais)
            thrCARREGA_DIGITAIS.Start()
            thrCARREGA_DIGITAIS.Join()
            thrCARREGA_DIGITAIS = Nothing
        Catch ex As Exception
            Log.GravaLog(ex)
        Finally
            tmrDigitais.Start()
        End Try

    End Sub
#End Region

#Region "TOPDATA Inner"
    ''' <summary>
    ''' Buffers the offline punches that an Inner device uploads, with function "0", and writes them
    ''' to an ArquivoBatidas file. The code must parse as an Integer for the file entry.
    ''' </summary>
    Private Sub oInner_RegistrosOff(ByVal Codigo As String, ByVal Registros As List(Of Inner.sRegistro)) Handles oInner.RegistrosOff

        Try

            Dim ArquivoOnline As New ArquivoBatidas

            For Each Reg As Inner.sRegistro In Registros
                InsereRegistro(Reg.data, Reg.hora, Reg.cracha, equipamentos(RetornaIndiceEquipamento(Codigo)).ID, Reg.saida, "0")
                ArquivoOnline.InsereRegistro(Reg.cracha, Reg.data, Reg.hora, Integer.Parse(Codigo), Reg.saida, 0)
            Next

            ArquivoOnline.Salvar()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles a live Inner event. A turn completes the parked punch. Any other punch is logged
    ''' with the server time, decided by ProcessaAcesso and answered through oInner.
    ''' </summary>
    Private Sub oInner_RegistroOn(ByVal Codigo As String, ByVal Cracha As String, ByVal Tipo As Inner.TipoRegistroOnline, ByVal Master As Boolean, ByVal Funcao As Byte, ByVal Teclado As Boolean) Handles oInner.RegistroOn

        Try

            If Tipo = Inner.TipoRegistroOnline.Giro Then
                Dim tipoC As Char = " "c
                If Tipo <> Inner.TipoRegistroOnline.Indefinido Then
                    If Tipo = Inner.TipoRegistroOnline.Saida Then
                        tipoC = "S"c
                    Else
                        tipoC = "E"c
                    End If
                End If
                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Recebidos, Codigo.PadLeft(5) & " GIRO " & tipoC)
                ' The direction comes from the parked punch, because the event carries only the
                ' turn.
                GravaGiro(Codigo)
            Else
                ' Inner events carry no timestamp, so the current server time is used for the log
                ' and for the decision.
                log_comu.SalvarLinha(Cracha, Now.Date, Now.ToString("HH:mm:ss"), CByte(Codigo), Master, Funcao, False, (Tipo = Inner.TipoRegistroOnline.Saida), True)
                If Funcao = 255 Then
                    Funcao = 0
                Else
                    Funcao += CByte(1)
                End If
                Dim resp As sResposta = ProcessaAcesso(Cracha, Tipo = Inner.TipoRegistroOnline.Saida, _
                                                       Master, Codigo, Funcao, Teclado, Now)
                ' The last argument is True unless the device reported function 255. For example,
                ' device function 0 becomes 1 here and gives True.
                oInner.Responder(Codigo, resp.Mensagem, Tipo = Inner.TipoRegistroOnline.Saida, resp.Negado, (Funcao <> 0))
                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Enviados, Integer.Parse(Codigo).ToString("000") & " " & resp.Mensagem)
            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Logs selected Inner state changes and maps two of them to the connection flag. The Conectar
    ''' state marks the device offline and starts the e-mail watch, and ConfigurarOff marks it
    ''' online.
    ''' </summary>
    Private Sub oInner_MudouEstado(ByVal Codigo As String, ByVal Estado As Inner.EstadoOnline) Handles oInner.MudouEstado

        Try

            Dim I As Integer = RetornaIndiceEquipamento(Codigo)

            If Estado = Inner.EstadoOnline.ColetarOff _
            Or Estado = Inner.EstadoOnline.Conectar _
            Or Estado = Inner.EstadoOnline.ConfigurarReconectar _
            Or Estado = Inner.EstadoOnline.ConfigurarOn Then

                log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, Codigo.PadLeft(5) & " - Status " & Estado.ToString)

            End If

            If Estado = Inner.EstadoOnline.Conectar Then
                equipamentos(I).Conectado = False
                AvisoComunicacao(I)
            ElseIf Estado = Inner.EstadoOnline.ConfigurarOff Then
                equipamentos(I).Conectado = True
            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Registers one Inner device with the shared oInner object and adds its list entry. tipo_com 0
    ''' uses the serial port from porta_com, and 2 uses TCP/IP. Any other value adds the entry
    ''' without registering the device.
    ''' </summary>
    Private Sub InsereInner(ByVal dr As DataRow)

        If oInner Is Nothing Then
            oInner = New Inner
        End If

        If CInt(dr.Item("tipo_com")) = 0 Then
            oInner.InsereInner(dr.Item("codigo").ToString, Inner.TipoComunicacao.Serial, CInt(dr.Item("porta_com")))
        ElseIf CInt(dr.Item("tipo_com")) = 2 Then
            oInner.InsereInner(dr.Item("codigo").ToString, Inner.TipoComunicacao.TCP_IP, 0)
        End If

        equipamentos.Add(New sEquipamento With {.ID = Integer.Parse(dr.Item("id").ToString), _
                                                .Codigo = dr.Item("codigo").ToString, _
                                                .Tipo = TEquipamento.Inner, _
                                                .Catraca = CBool(dr.Item("catraca")), _
                                                .ControleGiro = CBool(dr.Item("controlar_giro")), _
                                                .Conectado = False, _
                                                .RegistroPendente = Nothing})

    End Sub
#End Region

    ''' <summary>
    ''' Linear search by code that returns the first match, or -1 when the code is absent.
    ''' </summary>
    Private Function RetornaIndiceEquipamento(ByVal Codigo As String) As Integer

        For i As Integer = 0 To equipamentos.Count - 1
            If equipamentos(i).Codigo = Codigo Then
                Return i
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Linear search by kernel thread index that returns the first match, or -1.
    ''' </summary>
    Private Function RetornaIndiceEquipamento(ByVal ThreadIndex As Integer) As Integer

        For i As Integer = 0 To equipamentos.Count - 1
            If equipamentos(i).ThreadIndex = ThreadIndex Then
                Return i
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Flushes the punch buffer on a thread. When enabled, denied accesses are saved on another
    ''' thread at the same time, and both are joined before the handler returns. The timer stays
    ''' stopped until the next punch restarts it.
    ''' </summary>
    Private Sub tmrImportar_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrImportar.Elapsed

        tmrImportar.Stop()

        thrIMPORTAR_REGS = New Thread(AddressOf ImportarRegistros)
        thrIMPORTAR_REGS.Start()

        ' The denied accesses are saved only while gravar_negados is on. The method waits for this
        ' thread before it waits for the import thread.
        If gravar_negados Then
            Dim salvarNegados As New Thread(AddressOf oNEGADOS.SalvarAcessos)
            salvarNegados.Start()
            salvarNegados.Join()
        End If

        thrIMPORTAR_REGS.Join()

        thrIMPORTAR_REGS = Nothing
        thrIMPORTAR_NEGADOS = Nothing

    End Sub

    ''' <summary>
    ''' Adds one punch to the buffer under its lock and pushes the import timer 5 s forward. porPis
    ''' selects whether cracha holds a PIS or an employee code. nsr carries the sequence field from
    ''' AFD lines and is empty for other sources.
    ''' </summary>
    Private Sub InsereRegistro(ByVal data As Date, ByVal hora As String, ByVal cracha As String, ByVal equipamento_id As Integer, ByVal saida As Boolean, ByVal funcao As String, Optional ByVal nsr As String = "", Optional ByVal porPis As Boolean = False)

        Try

            SyncLock oREGS
                tmrImportar.Stop()
                tmrImportar.Start()
                oREGS.IncluirRegistro(data, hora, cracha, equipamento_id, saida, funcao, nsr, If(porPis, TipoCampoImportacao.cimPIS, TipoCampoImportacao.cimCodigoFuncionario), -1, Nothing, Nothing, Nothing)
            End SyncLock

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Imports the whole buffer, writes its rejects to the daily Rej-Seg file, and replaces the
    ''' buffer with an empty one, all under the buffer's lock. InsereRegistro uses the same lock, so
    ''' no punch is added to a batch while it is being imported.
    ''' </summary>
    Private Sub ImportarRegistros()

        Try

            If oREGS Is Nothing Then
                Exit Sub
            End If

            SyncLock oREGS

                oREGS.ImportaBatidas(True)

                ' Must run before the buffer is replaced, because the rejects are read from the
                ' batch just imported.
                SalvarRejeitados()

                oREGS = Nothing
                oREGS = New clsREGS_OFFLINE

            End SyncLock

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Starts a background watch that e-mails while the device stays disconnected. Nothing happens
    ''' when alerts are off or an OFF command paused the device. The counter resets, so every new
    ''' disconnection gets the full aviso_vezes allowance.
    ''' </summary>
    Private Sub AvisoComunicacao(ByVal IndiceEquipamento As Integer)

        If aviso_ativar = False Then
            Exit Sub
        End If

        If equipamentos(IndiceEquipamento).DesconectadoTemp Then
            Exit Sub
        End If

        equipamentos(IndiceEquipamento).VezesAviso = 0

        thrTESTA_COM = New Thread(AddressOf TestaComunicacao)
        thrTESTA_COM.Start(IndiceEquipamento)

    End Sub

    ''' <summary>
    ''' Sleeps aviso_timeout seconds, then sends one e-mail if the device is still disconnected, up
    ''' to aviso_vezes times. The loop stops as soon as the device is connected or the service is
    ''' closing. With a 60 s timeout and 3 allowed e-mails, the e-mails go out after 60, 120 and 180
    ''' s.
    ''' </summary>
    Private Sub TestaComunicacao(ByVal index As Object)

        Try

            While equipamentos(CInt(index)).VezesAviso < aviso_vezes
                If fechando_servico Then
                    Exit While
                End If

                Thread.Sleep(aviso_timeout * 1000)

                If fechando_servico Then
                    Exit While
                End If

                If equipamentos(CInt(index)).Conectado = False Then
                    Dim envia As New Emails
                    envia.Enviar("Erro Comunicação", "O equipamento " & equipamentos(CInt(index)).Codigo & " não está comunicando.", Nothing)
                Else
                    Exit While
                End If

                equipamentos(CInt(index)).VezesAviso += 1

            End While

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Parses listener commands. The prefix check ignores case, and the rest is the device code as
    ''' sent. "OFF12" pauses device 12, and "ON12" restarts it. Unknown codes are ignored.
    ''' </summary>
    Private Sub oTCP_ChegouDados(ByVal ESData As String) Handles oTCP.DataArrival

        Try

            Dim indiceEquipamento As Integer

            If ESData.ToUpper.StartsWith("OFF") Then

                indiceEquipamento = RetornaIndiceEquipamento(ESData.Substring(3))

                If indiceEquipamento <> -1 Then
                    ' The pause flag is set before stopping the device, so the disconnection this
                    ' causes sends no e-mail.
                    equipamentos(indiceEquipamento).DesconectadoTemp = True
                    Finalizar(indiceEquipamento)
                End If

            ElseIf ESData.ToUpper.StartsWith("ON") Then

                indiceEquipamento = RetornaIndiceEquipamento(ESData.Substring(2))

                If indiceEquipamento <> -1 Then
                    ' Cleared before restarting, so disconnections after the restart alert again.
                    equipamentos(indiceEquipamento).DesconectadoTemp = False
                    Iniciar(indiceEquipamento)
                End If

            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

#Region "Log"

    Private Shared log_comu As LogComunicacao

    ''' <summary>
    ''' Lets other classes write to the same communication log. It assumes an Online constructor has
    ''' already created log_comu.
    ''' </summary>
    Public Shared Sub SalvarLog(ByVal Tipo As LogComunicacao.TipoRegistro, ByVal Linha As String)
        log_comu.SalvarLinha(Tipo, Linha)
    End Sub

    ''' <summary>
    ''' Retries the database reconnection until it succeeds, waiting 10 s between attempts. The wait
    ''' is split into 1 s sleeps so a shutdown is noticed within a second. An empty or Nothing error
    ''' string means success.
    ''' </summary>
    Public Sub ReconectarBancoDeDados()

        Dim erro As String = ""

        Try

            Do
                erro = oPonto4.ReconectarBancoDeDados()

                If Not erro Is Nothing AndAlso erro.Length > 0 Then
                    Dim erroReconexao As Exception = New Exception("Tentativa de reconexão - " + erro)
                    Log.GravaLog(erroReconexao)
                Else
                    Exit Do
                End If

                For i As Integer = 1 To 10
                    Thread.Sleep(1000)
                    If fechando_servico Then
                        ' Sai rapidamente.
                        Exit Do
                    End If
                Next
            Loop

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Tries to initialize the database up to 10 times, sleeping 5 s after each failure, about 50 s
    ''' at worst. An exception on the last attempt is rethrown to the constructor. Ten plain False
    ''' results end silently.
    ''' </summary>
    Private Sub TestaConexaoBanco()

        Dim MaximoTentativas As Integer = 10

        For Tentativas As Integer = 1 To MaximoTentativas
            Try
                If oPonto4.Inicializar(True) Then
                    Exit For
                Else
                    Thread.Sleep(5000)
                    If fechando_servico Then
                        Exit For
                    End If
                End If
            Catch ex As Exception
                If Tentativas = MaximoTentativas Then
                    Throw
                Else
                    Thread.Sleep(5000)
                End If
            End Try
        Next

    End Sub

    Public Event AcessoOnlineVisualizador(ByVal dadosAcesso As DadosAcessoOnline)

    ''' <summary>
    ''' Pushes one access to every registered client callback. Clients whose callback throws are
    ''' collected and removed after the loop, because the dictionary cannot change while it is being
    ''' enumerated.
    ''' </summary>
    Public Sub InformarAcessoOnline(ByVal dadosAcesso As DadosAcessoOnline)

        Dim listaErroContexto As New List(Of String)
        For Each contexto As KeyValuePair(Of String, IComunicacaoCallback) In s_listaContexto
            Try
                contexto.Value.AcessoOnline(dadosAcesso)
            Catch ex As Exception
                listaErroContexto.Add(contexto.Key)
            End Try
        Next

        For Each chaveContexto As String In listaErroContexto
            s_listaContexto.Remove(chaveContexto)
        Next

    End Sub

    ''' <summary>
    ''' Releases access from a viewer client. The equipment ID is passed as text with
    ''' acessoVisualizador True, as an entry typed on the keyboard, with function 0 and the current
    ''' time.
    ''' </summary>
    Public Sub LiberarAcesso(ByVal nIdentificador As String, ByVal equipamentoId As Integer) Implements IServidorComunicacao.LiberarAcesso
        ProcessaAcesso(nIdentificador, False, False, equipamentoId.ToString, 0, True, Date.Now, True)
    End Sub

#End Region

#Region "WatchComm Dimep"

    ''' <summary>
    ''' Returns an error result when no WatchComm driver is registered under this numeric code. The
    ''' dictionary is keyed by device code, not by ID.
    ''' </summary>
    Private Function ConsistirDadosMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao

        Dim retorno As New RetornoComunicacao

        If Not m_gerenciadorWatchComm.Keys.Contains(equipamentoCodigo) Then
            retorno.Erro = True
            retorno.MensagemErro = "Equipamento não encontrado"
        End If

        Return retorno

    End Function

#End Region

#Region "Colecao AFD - Comuns"

    ''' <summary>
    ''' Kernel callback that ends an AFD collection. On success each non-blank line of the
    ''' downloaded file becomes a row of a one-column table, read as code page 1252. Setting
    ''' _terminouColeta releases the wait loop in IniciarReceberRegistrosOrion6.
    ''' </summary>
    Private Sub oKernel_OnColetaEventos(ByVal pThreadIndex As Integer, ByVal pResultado As Boolean, ByVal pQtdeRegColetados As Integer, ByVal pPathAFD As String) Handles oKernel.OnColetaEventos

        If pResultado Then

            _dadosAFD = New DataTable("AFD")

            _dadosAFD.Columns.Add("linha", GetType(String))

            Dim strLinha As String

            Using SR As New StreamReader(pPathAFD, Encoding.GetEncoding(1252))

                Do While SR.EndOfStream = False

                    strLinha = SR.ReadLine()

                    If String.IsNullOrEmpty(strLinha) = False Then
                        _dadosAFD.Rows.Add(strLinha)
                    End If

                Loop

            End Using

            _erroColeta = False

        Else

            _dadosAFD = Nothing
            _erroColeta = True

        End If

        _terminouColeta = True

    End Sub

    ''' <summary>
    ''' Temporary download path for the collection, for example code "7" gives AFD7.txt in the
    ''' application folder.
    ''' </summary>
    Private Function RetornaCaminhoAFD(ByVal CodigoEquipamento As String) As String
        Return CaminhoAplicacao & "AFD" & CodigoEquipamento & ".txt"
    End Function

    ''' <summary>
    ''' Last kernel error seen by the current job. Jobs reset it to 0 before every kernel call.
    ''' </summary>
    Private _ultimoErroKernel As Integer

    ''' <summary>
    ''' Returns the cached error. While the cache is 0 it asks the kernel thread for its last error
    ''' and keeps any nonzero answer, so an error persists until the job resets the cache before its
    ''' next call.
    ''' </summary>
    Public Function RetornaUltimoErro(ByVal IndiceEquipamento As Integer) As Integer

        If _ultimoErroKernel = 0 Then
            Dim erro As Integer = oKernel.ThreadLastError(equipamentos(IndiceEquipamento).ThreadIndex)
            If erro <> 0 Then
                _ultimoErroKernel = erro
            End If
        End If

        Return _ultimoErroKernel

    End Function

    ''' <summary>
    ''' Turns a kernel error code into the Portuguese text sent to clients. Some codes share a text,
    ''' such as 3 and 8, 14 and 401, and 402 to 404. Unlisted codes, including 10, get the generic
    ''' message.
    ''' </summary>
    Private Function RetornaErroHenry7x(ByVal codigoErro As Integer) As String

        Select Case codigoErro
            Case 0
                Return "Houve um erro desconhecido"
            Case 1
                Return "Ultrapassado tempo máximo de espera"
            Case 2
                Return "Firmware não suporta comando"
            Case 3
                Return "Cabeçalho do pacote inválido"
            Case 4
                Return "Dados do pacote inválido"
            Case 5
                Return "Operação abortada por solicitação online"
            Case 6
                Return "Não foi possível conectar com o equipamento"
            Case 7
                Return "Não foi possível receber todos os dados esperados"
            Case 8
                Return "Cabeçalho do pacote inválido"
            Case 9
                Return "Particionamento não suporta quantidade de dados"
            Case 11
                Return "Tipo de comunicação não suporta comando"
            Case 12
                Return "Sem registros"
            Case 13
                Return "Quantidade de itens limite atingida"
            Case 14
                Return "Número/ID do equipamento inválido"
            Case 15
                Return "Item solicitado não existe"
            Case 16
                Return "Existem itens duplicados na lista"
            Case 17
                Return "Ping não foi realizado com sucesso"
            Case 18
                Return "Detectada lentidão na conexão podendo causar perda de dados"
            Case 19
                Return "Registro não existe na lista"
            Case 20
                Return "Registro existe na lista"
            Case 21
                Return "Lista de registros está cheia"
            Case 22
                Return "Evento não existe"
            Case 23
                Return "Parâmetros inválidos"
            Case 24
                Return "Coleta cancelada"
            Case 101
                Return "Não foi possível enviar os dados corretamente"
            Case 102
                Return "Não foi possível receber os dados corretamente"
            Case 201
                Return "Módulo biométrico não aceitou o comando"
            Case 202
                Return "Módulo biométrico sem usuários"
            Case 203
                Return "Capacidade do buffer para módulo biométrico ultrapassada"
            Case 301
                Return "Porta serial inválida"
            Case 302
                Return "Comando inválido para a configuração atual"
            Case 303
                Return "Particionamento não é válido"
            Case 304
                Return "Thread não foi encontrada"
            Case 305
                Return "Erro de template inválida"
            Case 306
                Return "Facility code inválido"
            Case 307
                Return "ID do controlador inválido"
            Case 308
                Return "Quantidade de períodos no horário inválida"
            Case 309
                Return "A porta definida já está em uso por outro equipamento"
            Case 310
                Return "A porta de comunicação está sendo utilizada por outro processo"
            Case 401
                Return "Número/ID do equipamento inválido"
            Case 402
                Return "Dados do Cartucho USB inconsistentes"
            Case 403
                Return "Dados do Cartucho USB inconsistentes"
            Case 404
                Return "Dados do Cartucho USB inconsistentes"
            Case 405
                Return "Arquivo USB inválido para capacidade do cartucho"
            Case 406
                Return "Número de chips inválido"
            Case 407
                Return "Falha na montagem do protocolo USB"
            Case 500
                Return "Resposta inválida recebida"
            Case 501
                Return "Comando inválido recebido pelo relógio"
            Case 502
                Return "Versão incompatível com o Relógio"
            Case 503
                Return "Status errado foi recebido pelo relógio"
            Case 504
                Return "Tamanho dos Reg. diferentes foi recebido pelo relógio"
            Case 505
                Return "Número dos Reg. inválido foi recebido pelo relógio"
            Case 506
                Return "Relógio recebeu cabeçalho com erro de check sum"
            Case 601
                Return "Chave de biometria excedeu o limite"
            Case 602
                Return "Formato da template inválido"
            Case 603
                Return "Kernel7x não está licenciado para este serviço"
            Case 700
                Return "Colete registros antes de executar essa operação"
            Case Else
                Return "Houve um erro inesperado na comunicação"
        End Select

    End Function

    ''' <summary>
    ''' Retry counter for one kernel call. Each job resets it before each retry loop.
    ''' </summary>
    Private _tentativasGprs As Integer
    Private Const N_TENTATIVAS As Integer = 5
    ''' <summary>
    ''' Set by Cancelar and cleared when a job starts. Jobs check it between steps and before each
    ''' retry.
    ''' </summary>
    Private _cancelouComu As Boolean
    ''' <summary>
    ''' Template formatter kept between IniciarEnviarDigitais calls and created on first use.
    ''' </summary>
    Private objHAMSTER As Kernel7x.Hamster

    ''' <summary>
    ''' Decides whether a failed kernel call is repeated. It returns False when there is no error or
    ''' after 5 retries. Otherwise it counts, pauses 1 s and returns True. Each Do loop therefore
    ''' makes at most 6 calls: the first plus 5 retries.
    ''' </summary>
    Private Function ContinuarTentando(ByVal IndiceEquipamento As Integer) As Boolean

        If RetornaUltimoErro(IndiceEquipamento) = 0 Then
            Return False
        End If

        If _tentativasGprs >= N_TENTATIVAS Then
            Return False
        End If

        _tentativasGprs += 1
        Thread.Sleep(1000)
        System.Windows.Forms.Application.DoEvents()

        Return True

    End Function

    ''' <summary>
    ''' Minutes AguardaSincronia waits for a GPRS device to connect.
    ''' </summary>
    Private Const TIMEOUT_SINCRONIZAR As Integer = 10

    ''' <summary>
    ''' Only for devices with ManterSincronizado. It polls Conectado every 100 ms for up to 10
    ''' minutes and returns whether the device connected. It returns True on cancel or shutdown so
    ''' the caller's own checks can end the job.
    ''' </summary>
    Private Function AguardaSincronia(ByVal IndiceEquipamento As Integer) As Boolean

        If Not equipamentos(IndiceEquipamento).ManterSincronizado Then
            Return True
        End If

        Dim inicioEspera As DateTime = Now
        Dim minutos As Double

        While Not equipamentos(IndiceEquipamento).Conectado

            If _cancelouComu Then
                Return True
            End If

            minutos = (Now - inicioEspera).TotalMinutes

            If minutos >= TIMEOUT_SINCRONIZAR Then
                Exit While
            End If

            If fechando_servico Then
                Return True
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)

        End While

        Return equipamentos(IndiceEquipamento).Conectado

    End Function

    ''' <summary>
    ''' Sends progress to the callback of the context ComunicacaoGenerica captured most recently.
    ''' </summary>
    Private Sub InformaProgresso(ByVal Mensagem As String, ByVal Atual As Integer, ByVal Total As Integer)

        Dim callback As IComunicacaoCallback = _contexto.GetCallbackChannel(Of IComunicacaoCallback)()
        callback.Progresso(Mensagem, Atual, Total)

    End Sub

    ''' <summary>
    ''' Raises the cancel flag, then waits 1 s so the running job can observe it before the client
    ''' call returns.
    ''' </summary>
    Public Sub Cancelar() Implements IServidorComunicacao.Cancelar
        _cancelouComu = True
        System.Threading.Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Runs a client job on a background thread so the WCF call returns at once. It captures the
    ''' caller's OperationContext first, because OperationContext.Current is only set on the request
    ''' thread. The worker waits for a GPRS device if needed, runs the job, then streams any
    ''' returned rows and the final result through the callback.
    ''' </summary>
    Private Sub ComunicacaoGenerica(ByVal index As Integer, ByVal Comu As dlgComunicacaoGenerica)

        _contexto = OperationContext.Current

        thrCOMUNICACAO = New Thread(Sub()
                                        Dim retorno As New RespostaComunicacao
                                        Dim dados As DataTable = Nothing
                                        Dim comunicacao As IComunicacaoCallback = Nothing
                                        Try
                                            ' Clears a cancel left over from an earlier job.
                                            _cancelouComu = False

                                            comunicacao = _contexto.GetCallbackChannel(Of IComunicacaoCallback)()

                                            If Not AguardaSincronia(index) Then
                                                retorno.Erro = True
                                                retorno.Mensagem = "Não foi possível sincronizar comunicação GPRS"
                                                ' Exit Sub still runs the Finally block, so the
                                                ' client receives this error result.
                                                Exit Sub
                                            End If

                                            If fechando_servico Then
                                                retorno.Erro = True
                                                retorno.Mensagem = "Finalizou serviço online"
                                                Exit Sub
                                            End If

                                            ' A job cancelled before it starts sends nothing,
                                            ' because the Finally block also skips FimComunicacao
                                            ' when cancelled.
                                            If Not _cancelouComu Then
                                                retorno = Comu(dados)
                                            End If
                                        Catch ex As Exception
                                            Log.GravaLog(ex)
                                            retorno.Erro = True
                                            retorno.Mensagem = "Houve um erro na comunicação: " + ex.Message
                                        Finally
                                            ' Each returned row is sent as an array of column name
                                            ' and value cells, one callback per row. Cancelling
                                            ' stops both the rows and the final result.
                                            Try
                                                If Not comunicacao Is Nothing Then

                                                    If Not dados Is Nothing Then
                                                        For Each linhaDados As DataRow In dados.Rows
                                                            If _cancelouComu Then
                                                                Exit For
                                                            End If

                                                            Dim celulas As New List(Of DadosCelula)
                                                            For Each coluna As DataColumn In dados.Columns
                                                                celulas.Add(New DadosCelula With {.NomeColuna = coluna.ColumnName, _
                                                                                                  .ValorColuna = linhaDados(coluna.ColumnName)})
                                                            Next
                                                            comunicacao.LinhaDadosRetorno(celulas.ToArray())
                                                        Next
                                                    End If

                                                    If Not _cancelouComu Then
                                                        comunicacao.FimComunicacao(retorno)
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                Log.GravaLog(ex)
                                            End Try
                                        End Try
                                    End Sub)

        thrCOMUNICACAO.Start()

    End Sub

#End Region

#Region "Datahora - Comum"

    ''' <summary>
    ''' Sends the server's current date and time to a kernel card, retrying through
    ''' ContinuarTentando. On failure the message comes from the kernel thread's last error.
    ''' </summary>
    Public Sub IniciarEnviarDataHora(ByVal CodigoEquipamento As String) Implements IServidorComunicacao.IniciarEnviarDataHora
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            InformaProgresso("Enviando data e hora", 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaDataHora(equipamentos(index).ThreadIndex, Date.Now)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub

#End Region

#Region "Listas de Acesso - Comum"

    ''' <summary>
    ''' Uploads the access list in three stages. All people, periods and schedules are queued first,
    ''' then sent as the access list, the periods and the schedules. Each stage runs only if the
    ''' previous one succeeded. The queueing and sending happen inside one large transfer that every
    ''' exit path closes.
    ''' </summary>
    Public Sub IniciarEnviarListaAcesso(ByVal CodigoEquipamento As String, ByVal Pessoas As DataTable, ByVal Horarios As DataTable, _
                                        ByVal Periodos As DataTable) Implements IServidorComunicacao.IniciarEnviarListaAcesso
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim matricula As String
            Dim periodo As Integer
            Dim verificar_digital As Boolean
            Dim validade_inicio As DateTime
            Dim validade_fim As DateTime
            Dim ValidadeUsar As Boolean
            Dim master As Boolean
            Dim visitante As Boolean

            Dim verificacao As Kernel7x.SAcessoOffline

            Dim totalPessoas As Integer = 0
            Dim totalPeriodo As Integer = 0
            Dim totalHorarios As Integer = 0
            Dim HorariosConf As Integer = 0

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            For Each dr As DataRow In Pessoas.Rows

                matricula = dr.Item("matricula").ToString
                periodo = CInt(dr.Item("horario"))
                verificar_digital = CBool(dr.Item("verificar_digital"))
                validade_inicio = CDate(dr.Item("validade_inicio"))
                validade_fim = CDate(dr.Item("validade_fim"))
                master = CBool(dr.Item("master"))
                visitante = CBool(dr.Item("visitante"))

                ' Schedule 999 always allows and 998 always denies. Both are sent with period 0,
                ' and any other value is a schedule number checked by time.
                If periodo = 999 Then
                    verificacao = Kernel7x.SAcessoOffline.cafLiberado
                    periodo = 0
                ElseIf periodo = 998 Then
                    verificacao = Kernel7x.SAcessoOffline.cafNegado
                    periodo = 0
                Else
                    verificacao = Kernel7x.SAcessoOffline.cafHorario
                End If

                ' Validity is used only when both dates are set. A Nothing Date is the minimum
                ' date value, so a date left at that value turns validity off.
                ValidadeUsar = (validade_inicio <> Nothing And validade_fim <> Nothing)

                oKernel.Add_ItemAcesso(equipamentos(index).ThreadIndex, matricula, periodo, verificacao, _
                                       validade_inicio, validade_fim, ValidadeUsar, False, False, False, _
                                       verificar_digital, master, visitante)

                If _cancelouComu Then
                    oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                    Return retorno
                End If

                totalPessoas += 1
            Next

            For Each dr As DataRow In Periodos.Rows

                oKernel.Add_Periodo(equipamentos(index).ThreadIndex, CDate(dr.Item("horario")), CByte(dr.Item("tolerancia")), CBool(dr.Item("domingo")), CBool(dr.Item("segunda")), _
                    CBool(dr.Item("terca")), CBool(dr.Item("quarta")), CBool(dr.Item("quinta")), CBool(dr.Item("sexta")), CBool(dr.Item("sabado")), CBool(dr.Item("feriado")))

                If _cancelouComu Then
                    oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                    Return retorno
                End If

                totalPeriodo += 1
            Next

            For Each dr As DataRow In Horarios.Rows

                oKernel.Add_Horario(equipamentos(index).ThreadIndex, dr.Item("periodos").ToString(), HorariosConf)

                If _cancelouComu Then
                    oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                    Return retorno
                End If

                totalHorarios += 1
            Next

            InformaProgresso(String.Format("Enviando {0} funcionário(s)", totalPessoas), 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaListaAcesso(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            ' Periods are sent only after the access list succeeds, and schedules only after the
            ' periods succeed. The first failure supplies the message.
            If retorno.Erro Then

                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))

            Else

                InformaProgresso(String.Format("Enviando {0} período(s)", totalPeriodo), 0, 0)

                _tentativasGprs = 0

                Do

                    If _cancelouComu Then
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If

                    _ultimoErroKernel = 0
                    retorno.Erro = Not oKernel.EnviaPeriodos(equipamentos(index).ThreadIndex)

                    If Not ContinuarTentando(index) Then
                        Exit Do
                    End If

                Loop

                If retorno.Erro Then

                    retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))

                Else

                    InformaProgresso(String.Format("Enviando {0} horário(s)", totalHorarios), 0, 0)

                    _tentativasGprs = 0

                    Do

                        If _cancelouComu Then
                            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                            Return retorno
                        End If

                        _ultimoErroKernel = 0
                        retorno.Erro = Not oKernel.EnviaHorarios(equipamentos(index).ThreadIndex)

                        If Not ContinuarTentando(index) Then
                            Exit Do
                        End If

                    Loop

                    If retorno.Erro Then

                        retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))

                    End If

                End If

            End If

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Sirenes - Comum"
    ''' <summary>
    ''' Queues each siren row (time, duration, weekdays and holiday flag) and sends them in one call
    ''' with retries. A cancel during queueing returns the default success result.
    ''' </summary>
    Public Sub IniciarEnviarSirenes(ByVal CodigoEquipamento As String, ByVal Sirenes As DataTable) Implements IServidorComunicacao.IniciarEnviarSirenes
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim totalSirene As Integer = 0

            For Each dr As DataRow In Sirenes.Rows

                oKernel.Add_Acionamento(equipamentos(index).ThreadIndex, CDate(dr.Item("horario")), CByte(dr.Item("tempo")), CBool(dr.Item("domingo")), CBool(dr.Item("segunda")), _
                    CBool(dr.Item("terca")), CBool(dr.Item("quarta")), CBool(dr.Item("quinta")), CBool(dr.Item("sexta")), CBool(dr.Item("sabado")), CBool(dr.Item("feriado")))

                If _cancelouComu Then
                    Return retorno
                End If

                totalSirene += 1
            Next

            InformaProgresso(String.Format("Enviando {0} sirene(s)", totalSirene), 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaAcionamentos(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Feriados - Comum"
    ''' <summary>
    ''' Queues each holiday date and sends them all in one call with retries.
    ''' </summary>
    Public Sub IniciarEnviarFeriados(ByVal CodigoEquipamento As String, ByVal Feriados As DataTable) Implements IServidorComunicacao.IniciarEnviarFeriados
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim TotalFeriado As Integer = 0

            For Each dr As DataRow In Feriados.Rows

                oKernel.Add_Feriado(equipamentos(index).ThreadIndex, CDate(dr.Item("data")))

                If _cancelouComu Then
                    Return retorno
                End If

                TotalFeriado += 1
            Next

            InformaProgresso(String.Format("Enviando {0} feriado(s)", TotalFeriado), 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaFeriados(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Mensagens Especificas - Comum"
    ''' <summary>
    ''' Queues each message row with the custom style, two text lines, a list of matriculas, a date
    ''' and an every-day flag, then sends them all in one call with retries.
    ''' </summary>
    Public Sub IniciarEnviarMensagensEspecificas(ByVal CodigoEquipamento As String, ByVal Mensagens As DataTable) Implements IServidorComunicacao.IniciarEnviarMensagensEspecificas
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim TotalMensagem As Integer = 0

            For Each dr As DataRow In Mensagens.Rows

                oKernel.Add_MsgEspec(equipamentos(index).ThreadIndex, _
                                     Kernel7x.SMsgEstilo.cmePersonalizada, _
                                     CByte(dr.Item("tempo")), _
                                     dr.Item("linha1").ToString, _
                                     dr.Item("linha2").ToString, _
                                     dr.Item("matriculas").ToString, _
                                     CDate(dr.Item("data")), _
                                     CBool(dr.Item("todos_dias")))

                If _cancelouComu Then
                    Return retorno
                End If

                TotalMensagem += 1
            Next

            InformaProgresso(String.Format("Enviando {0} mensagens", TotalMensagem), 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaMsgsEspecificas(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Funcoes - Comum"
    ''' <summary>
    ''' Queues each function row (active, releases access, message, time) and sends them all in one
    ''' call with retries.
    ''' </summary>
    Public Sub IniciarEnviarFuncoes(ByVal CodigoEquipamento As String, ByVal Funcoes As DataTable) Implements IServidorComunicacao.IniciarEnviarFuncoes
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim TotalFuncao As Integer = 0

            For Each dr As DataRow In Funcoes.Rows

                oKernel.Add_Funcao(equipamentos(index).ThreadIndex, CBool(dr.Item("ativar")), CBool(dr.Item("liberar_acesso")), _
                    dr.Item("mensagem").ToString, CByte(dr.Item("tempo")))

                If _cancelouComu Then
                    Return retorno
                End If

                TotalFuncao += 1
            Next

            InformaProgresso(String.Format("Enviando {0} funções", TotalFuncao), 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaFuncoes(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Receber Registros - Comum"
    Private _terminouColeta As Boolean
    Private _erroColeta As Boolean
    Private _dadosAFD As DataTable

    ''' <summary>
    ''' Downloads stored punches from a kernel card into a table that is streamed to the client. It
    ''' reads the count, then loops packet by packet: receive, copy the rows, delete the packet on
    ''' the device. Error 12 ("Sem registros") ends the loop normally, and any other error is
    ''' reported.
    ''' </summary>
    Public Sub IniciarReceberRegistros(ByVal CodigoEquipamento As String) Implements IServidorComunicacao.IniciarReceberRegistros
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function(ByRef dados As DataTable) As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            Dim Linhas As Integer
            Dim HRegistro As Byte = 0
            Dim ERegistro As Byte = 0
            Dim NRegistro As String = ""
            Dim MRegistro As DateTime = Nothing
            Dim FRegistro As Kernel7x.SFlagRegistro = Kernel7x.SFlagRegistro.sfrNaoGirou
            Dim SRegistro As Boolean = False
            Dim MRegistroT As Boolean = False
            Dim NTeste As Boolean = False
            Dim NMaster As Boolean = False
            Dim FonteEntr As Kernel7x.SFonteEntrada = Kernel7x.SFonteEntrada.cfeTeclado
            Dim TipoNegado As Kernel7x.STipoNegado = Kernel7x.STipoNegado.ctnNenhum
            Dim RecebeuPacote As Boolean
            Dim TotalPacotes As Integer = 0
            Dim PacoteAtual As Integer = 0

            dados = New DataTable("registros")
            dados.Columns.Add("datahora", GetType(DateTime))
            dados.Columns.Add("saida", GetType(Boolean))
            dados.Columns.Add("matricula", GetType(String))
            dados.Columns.Add("equipamento_numero", GetType(Byte))
            dados.Columns.Add("funcao", GetType(Byte))
            dados.Columns.Add("negado", GetType(Boolean))
            dados.Columns.Add("flag", GetType(Integer))

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                    Return retorno
                End If

                _ultimoErroKernel = 0
                ' Retried while the count is 0, since the card may not be ready. A negative count
                ' means the card could not be reached.
                Linhas = oKernel.RecebeQtRegistros(equipamentos(index).ThreadIndex)

                If Linhas > 0 Then
                    Exit Do
                End If

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If _cancelouComu Then
                oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                Return retorno
            End If

            If Linhas < 0 Then
                retorno.Erro = True
                retorno.Mensagem = "Não foi possível conectar ao equipamento"
            ElseIf Linhas > 0 Then

                ' Used only for the progress text: the count divided by 100 and rounded up, so 250
                ' gives 3.
                Dim Contagem As Integer = CInt(Math.Ceiling(Linhas / 100.0))

                Do

                    If _cancelouComu Then
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If

                    InformaProgresso(String.Format("Recebido(s) {0} de {1} pacote(s)", PacoteAtual, Contagem), PacoteAtual, Contagem)

                    PacoteAtual += 1

                    _tentativasGprs = 0

                    Do

                        If _cancelouComu Then
                            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                            Return retorno
                        End If

                        _ultimoErroKernel = 0
                        RecebeuPacote = oKernel.RecebePacote(equipamentos(index).ThreadIndex)

                        ' Error 12 means no packet is left, so retrying would not help.
                        If RetornaUltimoErro(index) = 12 Then
                            Exit Do
                        End If

                        If Not ContinuarTentando(index) Then
                            Exit Do
                        End If

                    Loop

                    If Not RecebeuPacote Then Exit Do

                    System.Windows.Forms.Application.DoEvents()

                    ' The record count now comes from the packet itself and replaces the total
                    ' read earlier.
                    Linhas = oKernel.QuantRegsColetados(equipamentos(index).ThreadIndex)

                    For i As Integer = 1 To Linhas

                        oKernel.RegistroOff(equipamentos(index).ThreadIndex, HRegistro, ERegistro, NRegistro, MRegistro, FRegistro, _
                            SRegistro, MRegistroT, NMaster, NTeste, FonteEntr, TipoNegado)

                        dados.Rows.Add(New Object() {MRegistro, SRegistro, NRegistro, HRegistro, ERegistro, NTeste, FRegistro})

                    Next

                    _tentativasGprs = 0

                    Do

                        If _cancelouComu Then
                            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                            Return retorno
                        End If

                        _ultimoErroKernel = 0
                        ' The packet is deleted only after its rows are copied. If deletion keeps
                        ' failing, the loop stops, so the same rows are not copied twice.
                        RecebeuPacote = oKernel.ApagaUltimoPacote(equipamentos(index).ThreadIndex)

                        If Not ContinuarTentando(index) Then
                            Exit Do
                        End If

                    Loop

                    If RetornaUltimoErro(index) <> 0 Then
                        Exit Do
                    End If

                Loop

            End If

            ' Error 12 is the normal end of data and is not reported.
            If RetornaUltimoErro(index) <> 0 And RetornaUltimoErro(index) <> 12 Then
                retorno.Erro = True
                retorno.Mensagem = RetornaErroHenry7x(RetornaUltimoErro(index))
            End If

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Listar Digitais - Comum"
    ''' <summary>
    ''' Lists the biometric users on a kernel card. The list request is tried up to 5 times, and
    ''' records are read until the first returned field comes back empty. With zero users the job
    ''' succeeds with an empty table.
    ''' </summary>
    Public Sub IniciarListarDigitais(ByVal CodigoEquipamento As String) Implements IServidorComunicacao.IniciarListarDigitais
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function(ByRef dados As DataTable) As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            Dim Total As Integer
            Dim tentativa As Integer = 1
            Dim NC As String = ""
            Dim NI As String = ""

            dados = New DataTable("lista")
            dados.Columns.Add("id", GetType(String))
            dados.Columns.Add("matricula", GetType(String))
            dados.Columns.Add("dedo", GetType(Byte))
            dados.Columns.Add("master", GetType(Boolean))

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            InformaProgresso("Listando digitais", 0, 0)

            Total = oKernel.Bio_UsuariosQuant(equipamentos(index).ThreadIndex)

            If Total <> 0 Then

                Dim TipoDedo As Byte
                Dim isMaster As Boolean

                While tentativa <= 5
                    If _cancelouComu Then
                        Exit While
                    End If
                    If oKernel.Bio_RecListaUsuarios(equipamentos(index).ThreadIndex) Then
                        Do
                            If _cancelouComu Then
                                Exit Do
                            End If
                            oKernel.Bio_GetUsuario(equipamentos(index).ThreadIndex, NC, NI, TipoDedo, isMaster)
                            If NC = "" Then
                                Exit Do
                            End If
                            dados.Rows.Add(New Object() {NI, NC, TipoDedo, isMaster})

                        Loop

                        Exit While

                    End If

                    If tentativa = 5 Then
                        retorno.Erro = True
                        retorno.Mensagem = "Não foi possível conectar ao equipamento"
                        Exit While
                    End If

                    tentativa += 1

                End While

            End If

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Apagar Digitais"
    ''' <summary>
    ''' Deletes every template on a kernel card in one call with retries.
    ''' </summary>
    Public Sub IniciarApagarTodasDigitais(ByVal CodigoEquipamento As String) Implements IServidorComunicacao.IniciarApagarTodasDigitais
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            InformaProgresso("Apagando todas digitais", 0, 0)

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.Bio_DelTemplateTodas(equipamentos(index).ThreadIndex)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub

    ''' <summary>
    ''' Deletes the listed templates one by one with retries and reports progress per row. The first
    ''' failure stops the job with the kernel's error text.
    ''' </summary>
    Public Sub IniciarApagarDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable) Implements IServidorComunicacao.IniciarApagarDigitais
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            Dim cont As Integer = 0

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            For Each dr As DataRow In Lista.Rows

                cont += 1

                InformaProgresso(String.Format("Apagando digital {0} de {1}", cont, Lista.Rows.Count), cont, Lista.Rows.Count)

                Do

                    If _cancelouComu Then
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If

                    _ultimoErroKernel = 0
                    retorno.Erro = Not oKernel.Bio_DelTemplate(equipamentos(index).ThreadIndex, dr.Item("template_codigo").ToString, True)

                    If Not ContinuarTentando(index) Then
                        Exit Do
                    End If

                Loop

                If retorno.Erro Then
                    retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
                    Exit For
                End If

            Next

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Receber Digitais"
    ''' <summary>
    ''' Downloads the listed templates, trying each up to 5 times with 1 s pauses. The first 4
    ''' characters of the returned string are dropped and the rest become bytes, so a 10-character
    ''' answer gives 6 bytes. The first empty answer ends the job with an error.
    ''' </summary>
    Public Sub IniciarReceberDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable) Implements IServidorComunicacao.IniciarReceberDigitais
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function(ByRef dados As DataTable) As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            Dim cont As Integer = 0
            Dim StrDigitais As String = ""

            dados = New DataTable("digitais")
            dados.Columns.Add("template_codigo", GetType(String))
            dados.Columns.Add("template", GetType(Byte()))

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            For Each dr As DataRow In Lista.Rows

                If _cancelouComu Then
                    Exit For
                End If

                cont += 1

                InformaProgresso(String.Format("Recebendo digital {0} de {1}", cont, Lista.Rows.Count), cont, Lista.Rows.Count)

                Dim tentativas As Integer = 1

                Do

                    StrDigitais = oKernel.Bio_RecTemplate(equipamentos(index).ThreadIndex, dr.Item("template_codigo").ToString)

                    If String.IsNullOrEmpty(StrDigitais) Then
                        Thread.Sleep(1000)
                    Else
                        Exit Do
                    End If

                    tentativas += 1

                    If tentativas > 5 Then
                        Exit Do
                    End If

                Loop

                If String.IsNullOrEmpty(StrDigitais) Then
                    retorno.Erro = True
                    retorno.Mensagem = "Houve um erro ao receber a digital '" & dr.Item("template_codigo").ToString & "'."
                    Exit For
                Else
                    Dim Template(StrDigitais.Length - 5) As Byte

                    For i As Integer = 0 To Template.Length - 1
                        Template(i) = CByte(Asc(StrDigitais.Chars(i + 4)))
                    Next

                    dados.Rows.Add(New Object() {dr.Item("template_codigo").ToString, Template})
                End If

            Next

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Enviar Digitais"
    ''' <summary>
    ''' Uploads templates. Rows for the same n_identificador must be adjacent, because the existing
    ''' templates are deleted each time the identifier changes. Each template needs free capacity on
    ''' the card, and each upload is tried up to 5 times.
    ''' </summary>
    Public Sub IniciarEnviarDigitais(ByVal CodigoEquipamento As String, ByVal Lista As DataTable) Implements IServidorComunicacao.IniciarEnviarDigitais
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"
            Dim cont As Integer = 0
            Dim Template() As Byte
            Dim Digital As New Text.StringBuilder
            Dim Nid As String = ""
            Dim StrTemplate As String = ""
            Dim DigitaisQuant As Integer = 0

            oKernel.BeginLargeTransfer(equipamentos(index).ThreadIndex)

            For Each dr As DataRow In Lista.Rows

                If _cancelouComu Then
                    Exit For
                End If

                cont += 1

                InformaProgresso(String.Format("Enviando digital {0} de {1}", cont, Lista.Rows.Count), cont, Lista.Rows.Count)

                Template = dr.Item("template")
                Digital.Length = 0

                For C As Integer = 0 To Template.Length - 1
                    Digital.Append(Chr(Template(C)))
                Next

                ' Existence check and deletion run once per person, on the first row with a new
                ' identifier.
                If Nid <> dr.Item("n_identificador").ToString Then
                    Nid = dr.Item("n_identificador")
                    Dim DigitalExiste As Boolean = False

                    _tentativasGprs = 0

                    Do

                        If _cancelouComu Then
                            Return retorno
                        End If

                        _ultimoErroKernel = 0
                        DigitalExiste = oKernel.Bio_UsuarioExiste(equipamentos(index).ThreadIndex, dr.Item("template_codigo"))

                        If Not ContinuarTentando(index) Then
                            Exit Do
                        End If

                    Loop

                    If RetornaUltimoErro(index) <> 0 Then
                        retorno.Mensagem = RetornaErroHenry7x(RetornaUltimoErro(index))
                        retorno.Erro = True
                        Exit For
                    End If

                    If DigitalExiste Then
                        For b As Integer = 1 To 5
                            If _cancelouComu Then
                                oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                                Return retorno
                            End If
                            ' The deletion is retried up to 5 times with 3 s pauses. After the
                            ' fifth failure the job ends with an error.
                            If oKernel.Bio_DelTemplate(equipamentos(index).ThreadIndex, dr.Item("template_codigo"), False) Then
                                Exit For
                            End If
                            If b = 5 Then
                                retorno.Erro = True
                                retorno.Mensagem = "Houve um erro ao apagar as digitais da pessoa '" & dr.Item("n_identificador") & "'."
                                oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                                Return retorno
                            End If

                            Thread.Sleep(3000)

                        Next
                    End If
                End If

                If objHAMSTER Is Nothing Then
                    objHAMSTER = New Kernel7x.Hamster
                End If

                StrTemplate = objHAMSTER.Item(Digital.ToString, dr.Item("n_identificador").ToString, CBool(dr.Item("master")))

                DigitaisQuant = 0

                ' Free capacity is read up to 5 times, 1 s apart. Only an answer of 0 is retried.
                For a As Integer = 1 To 5
                    If _cancelouComu Then
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If
                    DigitaisQuant = oKernel.Bio_UsuariosQuantLivre(equipamentos(index).ThreadIndex)
                    If DigitaisQuant = 0 Then
                        Thread.Sleep(1000)
                        Continue For
                    End If
                    Exit For
                Next

                If DigitaisQuant = 0 Then
                    retorno.Erro = True
                    retorno.Mensagem = "Não há mais espaço no equipamento para enviar a digital '" & dr.Item("n_identificador").ToString & "'."
                    Exit For
                End If

                For b As Integer = 1 To 5
                    If _cancelouComu Then
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If
                    If oKernel.Bio_EnvTemplate(equipamentos(index).ThreadIndex, StrTemplate) Then
                        Exit For
                    End If
                    If b = 5 Then
                        retorno.Erro = True
                        retorno.Mensagem = "Houve um erro ao enviar a digital '" & dr.Item("n_identificador").ToString & "'."
                        oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If

                    Thread.Sleep(1000)

                Next

            Next

            oKernel.EndLargeTransfer(equipamentos(index).ThreadIndex)

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Empregador - OrionComum"
    ''' <summary>
    ''' Sends the employer from the first row of the table. Tipo 0 sends it as cieCNPJ, and any
    ''' other value as cieCPF. An empty table throws, and ComunicacaoGenerica reports that as an
    ''' error result.
    ''' </summary>
    Public Sub IniciarEnviarEmpregadorOrion6(ByVal CodigoEquipamento As String, ByVal Empregador As DataTable) Implements IServidorComunicacao.IniciarEnviarEmpregadorOrion6
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function() As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim razaoSocial As String = Empregador.Rows(0).Item("razao_social").ToString
            Dim emp_local As String = Empregador.Rows(0).Item("local").ToString
            Dim emp_document As String = Empregador.Rows(0).Item("documento").ToString
            Dim emp_cei As String = Empregador.Rows(0).Item("cei").ToString
            Dim tipoEMP As Kernel7x.SIdEmpregador

            If CByte(Empregador.Rows(0).Item("tipo")) = 0 Then
                tipoEMP = Kernel7x.SIdEmpregador.cieCNPJ
            Else
                tipoEMP = Kernel7x.SIdEmpregador.cieCPF
            End If

            InformaProgresso("Enviando empregador", 0, 0)

            _tentativasGprs = 0

            Do

                If _cancelouComu Then
                    Return retorno
                End If

                _ultimoErroKernel = 0
                retorno.Erro = Not oKernel.EnviaDadosEmpregador(equipamentos(index).ThreadIndex, razaoSocial, emp_local, emp_document, emp_cei, tipoEMP)

                If Not ContinuarTentando(index) Then
                    Exit Do
                End If

            Loop

            If retorno.Erro Then
                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Funcionario - OrionComum"
    ''' <summary>
    ''' Syncs employees with a PIS-based device. Inserts and changes are sent at once, and
    ''' exclusions are gathered and applied afterwards against the device's current user list. Error
    ''' 19 ("Registro não existe na lista") counts as success. Each PIS handled is returned in the
    ''' envio_ok table.
    ''' </summary>
    Public Sub IniciarEnviarFuncionariosOrion6(ByVal CodigoEquipamento As String, ByVal Funcionarios As DataTable) Implements IServidorComunicacao.IniciarEnviarFuncionariosOrion6
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function(ByRef dados As DataTable) As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            Dim listaExcluir As New List(Of String)
            Dim n_identificador As String = ""
            Dim pis As String = ""
            Dim nome As String = ""
            Dim verificar_digital As Boolean = False
            Dim cont As Integer = 0
            Dim objOperacao As Kernel7x.SOperacaoUsuarioEquipamento
            Dim Funcionario As Boolean = False
            Dim dtFuncOrion6 As New DataTable

            dtFuncOrion6.Columns.Add("pis", GetType(String))
            dtFuncOrion6.Columns.Add("matriculas", GetType(String))

            dtFuncOrion6.PrimaryKey = New DataColumn() {dtFuncOrion6.Columns("pis")}

            Dim drOrion6 As DataRow

            dados = New DataTable("envio_ok")
            dados.Columns.Add("pis", GetType(String))

            For Each dr As DataRow In Funcionarios.Rows

                If _cancelouComu Then
                    Return retorno
                End If

                n_identificador = dr.Item("matriculas").ToString
                nome = dr.Item("nome").ToString
                pis = dr.Item("pis").ToString
                verificar_digital = CBool(dr.Item("verificar_digital"))

                ' "I", "A" and "E" choose insert, change or exclusion. Any other letter keeps the
                ' operation of the previous row, or the enum's zero value for the first row.
                Select Case dr.Item("operacao").ToString.ToUpper
                    Case "I"
                        objOperacao = Kernel7x.SOperacaoUsuarioEquipamento.couAdicao
                    Case "A"
                        objOperacao = Kernel7x.SOperacaoUsuarioEquipamento.couAlteracao
                    Case "E"
                        objOperacao = Kernel7x.SOperacaoUsuarioEquipamento.couExclusao
                End Select

                If objOperacao = Kernel7x.SOperacaoUsuarioEquipamento.couExclusao Then
                    listaExcluir.Add(pis)
                Else
                    cont += 1

                    InformaProgresso(String.Format("Enviando funcionário {0} de {1} (PIS: {2})", cont, Funcionarios.Rows.Count, pis), cont, Funcionarios.Rows.Count)

                    _tentativasGprs = 0

                    Do

                        If _cancelouComu Then
                            Return retorno
                        End If

                        _ultimoErroKernel = 0
                        retorno.Erro = Not oKernel.EnviaUsuarioEquipamento(equipamentos(index).ThreadIndex, n_identificador, pis, nome, verificar_digital, objOperacao)

                        ' Or evaluates both sides, so ContinuarTentando still counts and pauses
                        ' once before error 19 ends the loop.
                        If Not ContinuarTentando(index) Or RetornaUltimoErro(index) = 19 Then
                            Exit Do
                        End If

                    Loop

                    If RetornaUltimoErro(index) = 19 Then
                        retorno.Erro = False
                    End If

                    If retorno.Erro Then
                        retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
                        Return retorno
                    End If


                    dados.Rows.Add(New Object() {pis})

                End If

            Next

            ' Before deleting, the device's current users are read into a table keyed by PIS. This
            ' gives the matricula string the exclusion call needs. A PIS reported twice would
            ' break the key and end the job through the catch.
            If listaExcluir.Count > 0 Then

                InformaProgresso("Recebendo lista de usuários existentes no equipamento", 0, 0)

                _tentativasGprs = 0

                Do

                    If _cancelouComu Then
                        Return retorno
                    End If

                    _ultimoErroKernel = 0
                    retorno.Erro = Not oKernel.RecebeListaUsuarioEquipamento(equipamentos(index).ThreadIndex)

                    If Not ContinuarTentando(index) Then
                        Exit Do
                    End If

                Loop

                If retorno.Erro Then
                    retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
                    Return retorno
                End If

                Do

                    If _cancelouComu Then
                        Return retorno
                    End If

                    oKernel.Rec_UsuarioEquipamento(equipamentos(index).ThreadIndex, n_identificador, pis, nome, verificar_digital, objOperacao, Funcionario)

                    ' An empty identifier marks the end of the device's user list.
                    If n_identificador = "" Then
                        Exit Do
                    End If

                    drOrion6 = dtFuncOrion6.NewRow()

                    drOrion6("pis") = pis
                    drOrion6("matriculas") = n_identificador

                    dtFuncOrion6.Rows.Add(drOrion6)

                Loop

                cont = 0

                For Each pisExcluir As String In listaExcluir

                    cont += 1

                    InformaProgresso(String.Format("Apagando funcionário {0} de {1} (PIS: {2})", cont, listaExcluir.Count, pisExcluir), cont, listaExcluir.Count)

                    If _cancelouComu Then
                        Return retorno
                    End If

                    ' A PIS the device does not have is not sent, but it is still returned as
                    ' handled.
                    drOrion6 = dtFuncOrion6.Rows.Find(pisExcluir)

                    Dim objOper As Kernel7x.SOperacaoUsuarioEquipamento
                    If Not drOrion6 Is Nothing Then
                        objOper = Kernel7x.SOperacaoUsuarioEquipamento.couExclusao

                        _tentativasGprs = 0

                        Do

                            If _cancelouComu Then
                                Return retorno
                            End If

                            _ultimoErroKernel = 0
                            retorno.Erro = Not oKernel.EnviaUsuarioEquipamento(equipamentos(index).ThreadIndex, drOrion6("matriculas").ToString, pisExcluir, "", False, objOper)

                            If Not ContinuarTentando(index) Or RetornaUltimoErro(index) = 19 Then
                                Exit Do
                            End If

                        Loop

                        If RetornaUltimoErro(index) = 19 Then
                            retorno.Erro = False
                        End If

                        If retorno.Erro Then
                            retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))
                            Exit For
                        End If
                    End If

                    dados.Rows.Add(New Object() {pisExcluir})

                Next

            End If

            Return retorno
        End Function)
    End Sub
#End Region

#Region "Receber dadosColeta AFD - OrionComum"
    ''' <summary>
    ''' Collects the AFD file from a kernel card, either in full or, when Data is set, through the
    ''' extended call from that date. It then waits for OnColetaEventos to signal the end, returns
    ''' the file's lines as rows, and deletes the file.
    ''' </summary>
    Public Sub IniciarReceberRegistrosOrion6(ByVal CodigoEquipamento As String, ByVal Data As DateTime) Implements IServidorComunicacao.IniciarReceberRegistrosOrion6
        Dim index As Integer = RetornaIndiceEquipamento(CodigoEquipamento)
        ComunicacaoGenerica(index,
        Function(ByRef dados As DataTable) As RespostaComunicacao
            Dim retorno As New RespostaComunicacao
            retorno.Erro = False
            retorno.Mensagem = "Comunicação concluída com êxito"

            _tentativasGprs = 0

            ' Reset before starting, so the wait below only ends on this collection's own
            ' callback.
            _terminouColeta = False

            InformaProgresso("Iniciando coleta", 0, 0)

            If Data = Nothing Then

                Do

                    If _cancelouComu Then
                        Return retorno
                    End If

                    _ultimoErroKernel = 0
                    retorno.Erro = Not oKernel.ColetaEventos(equipamentos(index).ThreadIndex, RetornaCaminhoAFD(CodigoEquipamento))

                    If Not ContinuarTentando(index) Then
                        Exit Do
                    End If

                Loop

            Else

                Do

                    If _cancelouComu Then
                        Return retorno
                    End If

                    _ultimoErroKernel = 0
                    retorno.Erro = Not oKernel.ColetaEventosEx(equipamentos(index).ThreadIndex, RetornaCaminhoAFD(CodigoEquipamento), Data, _
                                                               "", "", "", "", Kernel7x.SIdEmpregador.cieCNPJ)

                    If Not ContinuarTentando(index) Then
                        Exit Do
                    End If

                Loop

            End If

            If retorno.Erro Then

                retorno.Mensagem = RetornaErroHenry7x(oKernel.ThreadLastError(equipamentos(index).ThreadIndex))

            Else

                ' Polls every 50 ms and sends a progress message on every pass. A cancel asks the
                ' kernel to stop collecting.
                Do While _terminouColeta = False
                    InformaProgresso("Coletando registros", 0, 0)
                    If _cancelouComu Then
                        oKernel.PararColetaEventos(equipamentos(index).ThreadIndex)
                        Return retorno
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(50)
                Loop

                If _cancelouComu Then
                    Return retorno
                End If

                ' The table filled by OnColetaEventos. On a collection error it is Nothing, so no
                ' rows are streamed.
                dados = _dadosAFD

                If IO.File.Exists(RetornaCaminhoAFD(CodigoEquipamento)) Then
                    IO.File.Delete(RetornaCaminhoAFD(CodigoEquipamento))
                End If

                If _erroColeta Then
                    retorno.Erro = True
                    retorno.Mensagem = "Houve um erro ao coletar"
                End If

            End If

            Return retorno
        End Function)

    End Sub

#End Region

    ''' <summary>
    ''' Returns False for an ID that is not in the list.
    ''' </summary>
    Public Function RetornaStatusComunicacao(ByVal EquipamentoId As Integer) As Boolean Implements IServidorComunicacao.RetornaStatusComunicacao
        Dim status As Boolean = False
        For Each itemEquipamento As sEquipamento In equipamentos
            If itemEquipamento.ID = EquipamentoId Then
                status = itemEquipamento.Conectado
                Exit For
            End If
        Next
        Return status
    End Function

#Region "Henry Online"
    ''' <summary>
    ''' Keyed by equipment ID. The Com8x pass-through methods below resolve a code to its ID and
    ''' call into this dictionary.
    ''' </summary>
    Private m_gerenciadorHenry As New Dictionary(Of Integer, HenryPrismaPrimmeOnline)

    ''' <summary>
    ''' Registers one device through HenryPrismaPrimmeOnline, connects its events to the shared
    ''' handlers and starts its online session and e-mail watch. A duplicate ID makes the dictionary
    ''' Add throw before the list entry is added, and the error is only logged.
    ''' </summary>
    Public Sub InsereEquipamentoHenryOnline(ByVal dr As DataRow, ByVal usaCriptografia As Boolean)
        Try

            Dim novoEquipamento As New sEquipamento With {.ID = CInt(dr.Item("id")), _
                                                          .Codigo = dr.Item("codigo").ToString, _
                                                          .Tipo = TEquipamento.EquipamentoGenerico, _
                                                          .ThreadIndex = -1, _
                                                          .Catraca = CBool(dr.Item("catraca")), _
                                                          .ControleGiro = CBool(dr.Item("controlar_giro")), _
                                                          .Conectado = False}

            Dim novoComunicacao As New HenryPrismaPrimmeOnline(dr.Item("codigo").ToString, _
                                                               CaminhoAplicacao, _
                                                               usaCriptografia)
            m_gerenciadorHenry.Add(novoEquipamento.ID, novoComunicacao)

            novoEquipamento.ComunicacaoEquipamento = novoComunicacao
            'Adicionando as ações do equipamento Online a solução
            AddHandler novoEquipamento.ComunicacaoEquipamento.RecebeuEvento, AddressOf RecebeuEvento
            AddHandler novoEquipamento.ComunicacaoEquipamento.MudouEstadoConexao, AddressOf MudouEstadoConexao
            AddHandler novoEquipamento.ComunicacaoEquipamento.GerouException, AddressOf GerouException

            equipamentos.Add(novoEquipamento)

            m_gerenciadorHenry(novoEquipamento.ID).IniciarOnline()
            AvisoComunicacao(equipamentos.Count - 1)

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub
#End Region

#Region "Biometria ZK Secullum"

    ''' <summary>
    ''' One reader object shared by every type-25 row. It also raises AcessoOnline, handled at the
    ''' end of the class.
    ''' </summary>
    Private WithEvents _biometriaSecullum As BiometriaGalnelia

    ''' <summary>
    ''' Adds a list entry for a biometric reader row and attaches it to the shared reader, which is
    ''' created on first use. Event handlers are attached and IniciarOnline is called on each call.
    ''' </summary>
    Public Sub InsereEquipamentoSecbio(ByVal dr As DataRow)
        Try

            Dim novoEquipamento As New sEquipamento With {.ID = CInt(dr.Item("id")), _
                                                          .Codigo = dr.Item("codigo").ToString, _
                                                          .Tipo = TEquipamento.EquipamentoGenerico, _
                                                          .ThreadIndex = -1, _
                                                          .Catraca = CBool(dr.Item("catraca")), _
                                                          .ControleGiro = CBool(dr.Item("controlar_giro")), _
                                                          .Conectado = False}

            If _biometriaSecullum Is Nothing Then
                _biometriaSecullum = New BiometriaGalnelia(Online.CaminhoAplicacao)
            End If

            novoEquipamento.ComunicacaoEquipamento = _biometriaSecullum
            'Adicionando as ações do equipamento Online a solução
            If Not novoEquipamento.ComunicacaoEquipamento Is Nothing Then
                AddHandler novoEquipamento.ComunicacaoEquipamento.RecebeuEvento, AddressOf RecebeuEvento
                AddHandler novoEquipamento.ComunicacaoEquipamento.MudouEstadoConexao, AddressOf MudouEstadoConexao
                AddHandler novoEquipamento.ComunicacaoEquipamento.GerouException, AddressOf GerouException
                novoEquipamento.ComunicacaoEquipamento.IniciarOnline()
            End If

            equipamentos.Add(novoEquipamento)

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub

#End Region

#Region "WatchComm Dimep"

    ''' <summary>
    ''' Keyed by the device code parsed as an Integer, which is also the key the *MadisDimep methods
    ''' receive.
    ''' </summary>
    Private m_gerenciadorWatchComm As New Dictionary(Of Integer, WatchCommOnline)

    ''' <summary>
    ''' Registers one WatchComm device, with ehDimep choosing its protocol variant, connects the
    ''' shared event handlers and starts its online session. A non-numeric code makes CInt throw
    ''' before the entry is added.
    ''' </summary>
    Private Sub InserirEquipamentoWatchCommOnline(ByVal dr As DataRow, ByVal ehDimep As Boolean)
        Try

            Dim novoEquipamento As New sEquipamento With {.ID = CInt(dr.Item("id")), _
                                                          .Codigo = dr.Item("codigo").ToString, _
                                                          .Tipo = TEquipamento.EquipamentoGenerico, _
                                                          .ThreadIndex = -1, _
                                                          .Catraca = CBool(dr.Item("catraca")), _
                                                          .ControleGiro = CBool(dr.Item("controlar_giro")), _
                                                          .Conectado = False}

            Dim novoComunicacao As New WatchCommOnline(dr.Item("codigo").ToString, ehDimep, Online.CaminhoAplicacao)
            m_gerenciadorWatchComm.Add(CInt(novoEquipamento.Codigo), novoComunicacao)

            novoEquipamento.ComunicacaoEquipamento = novoComunicacao
            'Adicionando as ações do equipamento Online a solução
            AddHandler novoEquipamento.ComunicacaoEquipamento.RecebeuEvento, AddressOf RecebeuEvento
            AddHandler novoEquipamento.ComunicacaoEquipamento.MudouEstadoConexao, AddressOf MudouEstadoConexao
            AddHandler novoEquipamento.ComunicacaoEquipamento.GerouException, AddressOf GerouException

            equipamentos.Add(novoEquipamento)

            m_gerenciadorWatchComm(CInt(novoEquipamento.Codigo)).IniciarOnline()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub
#End Region

#Region "Eventos Comuns"

    ''' <summary>
    ''' Handles an AFD punch line from a generic device. The line is appended to the Recebidos file,
    ''' its fixed-position fields are parsed, clients are notified by PIS, and the punch is buffered
    ''' by PIS with the first 9 characters as its sequence.
    ''' </summary>
    Public Sub RecebeuEvento(ByVal codigoEquipamento As String, ByVal linhaAfd As String)
        Try
            Dim dados As New DadosAcessoOnline
            Dim equipamentoIndex As Integer = RetornaIndiceEquipamento(codigoEquipamento)
            If equipamentoIndex = -1 Then Exit Sub
            ' Gravando a batida no arquivo de recebidos.
            SalvarRecebidos(linhaAfd)

            ' Pegando os dados da batida.
            Dim flag As String = linhaAfd.Substring(0, 9)
            ' Characters 10-11 are the day, 12-13 the month and 14-17 the year. Hour and minute
            ' follow at 18-19 and 20-21, and the 12-character PIS at 22-33. A shorter line throws
            ' and is logged.
            Dim datahora As New Date(CType(linhaAfd.Substring(14, 4), Integer), CType(linhaAfd.Substring(12, 2), Integer), CType(linhaAfd.Substring(10, 2), Integer))
            Dim hora As String = linhaAfd.Substring(18, 2) + ":" + linhaAfd.Substring(20, 2)
            Dim pis As String = linhaAfd.Substring(22, 12)

            dados.PIS = pis
            dados.Data = datahora
            dados.Hora = hora
            dados.EquipamentoId = equipamentos(equipamentoIndex).ID
            InformarAcessoOnline(dados)


            ' Gravando a batida nas regs_off
            InsereRegistro(datahora, hora, pis, equipamentos(equipamentoIndex).ID, False, "0", flag, True)
            log_comu.SalvarLinha(pis, datahora, hora, CByte(equipamentos(equipamentoIndex).Codigo), False, 0, False, False, True)
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared connection handler for generic devices. It updates Conectado, logs the change, and
    ''' starts the e-mail watch on a disconnection. Unknown codes are ignored.
    ''' </summary>
    Public Sub MudouEstadoConexao(ByVal codigoEquipamento As String, ByVal conectado As Boolean)
        Try
            Dim indexEquipamento As Integer = RetornaIndiceEquipamento(codigoEquipamento)
            If indexEquipamento = -1 Then Exit Sub
            equipamentos(indexEquipamento).Conectado = conectado
            log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, equipamentos(indexEquipamento).Codigo.PadLeft(5) & " - " & If(conectado, "Conectado", "Desconectado"))
            If conectado = False Then
                AvisoComunicacao(indexEquipamento)
            End If
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The exception is always logged. Only known codes also get a line in the communication log.
    ''' </summary>
    Public Sub GerouException(ByVal codigoEquipamento As String, ByVal excecao As Exception)
        Try
            Log.GravaLog(excecao)
            Dim indexEquipamento As Integer = RetornaIndiceEquipamento(codigoEquipamento)
            If indexEquipamento = -1 Then Exit Sub
            log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Evento, equipamentos(indexEquipamento).Codigo.PadLeft(5) & " - Houve um erro na comunicação")
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub

#End Region

#Region "AFD Recebidos e Rejeitados"
    Private nomeArquivoRecebidos As String
    Private nomeArquivoRejeitados As String

    ''' <summary>
    ''' Appends the line on a new thread so the device event is not slowed by disk I/O. The lock
    ''' serializes writers, but threads started close together may write in a different order than
    ''' the lines arrived.
    ''' </summary>
    Private Sub SalvarRecebidos(ByVal linhaArquivo As String)

        Dim thrSalvarRecebidos As New Thread(
        Sub()
            SyncLock lockArquivoRecebidos

                If Directory.Exists(Online.CaminhoAplicacao & "Recebidos\") = False Then
                    Directory.CreateDirectory(Online.CaminhoAplicacao & "Recebidos\")
                End If

                Using writerRecebidos As New StreamWriter(Online.CaminhoAplicacao & "Recebidos\" & nomeArquivoRecebidos, True, Encoding.GetEncoding(1252))
                    writerRecebidos.WriteLine(linhaArquivo)
                End Using

            End SyncLock
        End Sub)

        thrSalvarRecebidos.Start()

    End Sub

    ''' <summary>
    ''' Rewrites each rejected punch as fixed-width text. Fields split on ";" are taken as date,
    ''' time, identifier, equipment and function, then written as the identifier padded to 21, date
    ''' to 11, time to 6 and equipment to 6, followed by the function. For example, identifier "123"
    ''' takes 21 columns.
    ''' </summary>
    Private Sub SalvarRejeitados()

        If Directory.Exists(CaminhoAplicacao & "Rej-Seg") = False Then
            Directory.CreateDirectory(CaminhoAplicacao & "Rej-Seg")
        End If

        Dim novaLinha As String
        Dim NIdentificador As String
        Dim Data As String
        Dim Hora As String
        Dim strEquipamento As String
        Dim strFuncao As String

        Using writer As New StreamWriter(CaminhoAplicacao & "Rej-Seg\" & nomeArquivoRejeitados, True, Encoding.GetEncoding(1252))
            For i As Integer = 0 To oREGS.TotalRejeitados - 1
                ' CR and LF characters are removed so each rejected punch stays on one line.
                novaLinha = oREGS.Rejeitado(i).Replace(Chr(&HD), "").Replace(Chr(&HA), "")
                NIdentificador = novaLinha.Split(";")(2)
                Data = novaLinha.Split(";")(0)
                Hora = novaLinha.Split(";")(1)
                strEquipamento = novaLinha.Split(";")(3)
                strFuncao = novaLinha.Split(";")(4)
                novaLinha = NIdentificador.PadRight(21) + Data.PadRight(11) + Hora.PadRight(6) + strEquipamento.PadRight(6) + strFuncao
                writer.WriteLine(novaLinha)
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Guards only the Recebidos file. Rejected punches are already serialized by the lock on
    ''' oREGS.
    ''' </summary>
    Private lockArquivoRecebidos As New Object

#End Region

#Region "Biometria Online Comuns"

    ''' <summary>
    ''' Begin half of the async capture contract. Capture runs on a new thread, and the callback
    ''' receives a ResultadoCapturarDigitalAsync holding the result. The method returns Nothing, so
    ''' EndCapturarUmaDigital must be given the object passed to the callback.
    ''' </summary>
    Public Function BeginCapturarUmaDigital(ByVal templateComparar As Byte(), ByVal fazerCadastramento As Boolean, ByVal callback As AsyncCallback, ByVal estado As Object) As IAsyncResult Implements IServidorComunicacao.BeginCapturarUmaDigital

        Dim thrCapturarDigital As New Thread(
           Sub()
               Dim resultado As BiometriaGalnelia.TemplateScanner = CapturarUmaDigital(templateComparar, fazerCadastramento)

               'Cria a instância do resultado assíncrono
               Dim resultadoAssincrono As New ResultadoCapturarDigitalAsync

               resultadoAssincrono.ResultadoCaptura = resultado

               'Invoca o método de callback, que avisará que a captura acabou
               callback.Invoke(resultadoAssincrono)
           End Sub)
        thrCapturarDigital.Start()
        Return Nothing
    End Function

    ''' <summary>
    ''' Captures one fingerprint through the shared reader. When an image is returned, it is encoded
    ''' as JPEG into BytesImagem.
    ''' </summary>
    Public Function CapturarUmaDigital(ByVal templateComparar As Byte(), ByVal fazerCadastramento As Boolean) As BiometriaGalnelia.TemplateScanner Implements IServidorComunicacao.CapturarUmaDigital
        Dim resultado As New BiometriaGalnelia.TemplateScanner
        resultado = _biometriaSecullum.CapturarUmaDigital(templateComparar, fazerCadastramento)
        If Not resultado.Imagem Is Nothing Then
            'Passa a imagem para array de byte, para que possa ser enviada
            Using ms As New IO.MemoryStream()

                resultado.Imagem.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                resultado.BytesImagem = ms.ToArray()

            End Using
            ' Deixa a imagem nula, para que não seja serializada.
            resultado.Imagem = Nothing
        End If
        Return resultado
    End Function

    Public Sub CancelarCapturarUmaDigital() Implements IServidorComunicacao.CancelarCapturarUmaDigital
        _biometriaSecullum.CancelarCapturaUmaDigital()
    End Sub

    Public Function RetornarConfiguracaoSecBio() As String Implements IServidorComunicacao.RetornarConfiguracaoSecBio
        Return _biometriaSecullum.RetornarConfiguracao()
    End Function

    ''' <summary>
    ''' Expects the ResultadoCapturarDigitalAsync handed to the callback. Any other IAsyncResult
    ''' makes the cast throw.
    ''' </summary>
    Public Function EndCapturarUmaDigital(ByVal resultado As IAsyncResult) As BiometriaGalnelia.TemplateScanner Implements IServidorComunicacao.EndCapturarUmaDigital

        Return CType(resultado, ResultadoCapturarDigitalAsync).ResultadoCaptura

    End Function

    Public Function ConferirDigital(ByVal template As Byte(), ByVal digitalId As Integer) As Boolean Implements IServidorComunicacao.ConferirDigital
        Return _biometriaSecullum.ConferirDigital(template, digitalId)
    End Function

    ''' <summary>
    ''' Decides a fingerprint access from the shared reader as an entry with function 0 at the
    ''' server time. It logs the punch, with the denial result in the test column, and then the
    ''' message returned.
    ''' </summary>
    Private Sub AcessoOnline(ByVal matricula As String) Handles _biometriaSecullum.AcessoOnline
        Dim resposta As sResposta = ProcessaAcesso(matricula, False, False, _biometriaSecullum.RetornarCodigoEquipamentoSecBio(), 0, False, Date.Now, False)
        log_comu.SalvarLinha(matricula, Date.Now.Date, Date.Now.ToString("HH:mm:ss"), Convert.ToByte(_biometriaSecullum.RetornarCodigoEquipamentoSecBio()), False, 0, resposta.Negado, False, True)
        log_comu.SalvarLinha(LogComunicacao.TipoRegistro.Enviados, resposta.Mensagem)
    End Sub

#End Region

#Region "Bio Henry"
    ''' <summary>
    ''' The device code is the text before the first backslash of the configuration, so "12\..."
    ''' selects code 12. First throws when no entry has that code.
    ''' </summary>
    Public Function Conectar(ByVal configuracao As String) As Galnelia.Com8x.Comunicacao8x.ResultadoConectar Implements IServidorComunicacao.Conectar
        Dim codigoequipamento As String = configuracao.Split("\")(0)
        Dim equipamentoid As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = codigoequipamento).First.ID
        Return m_gerenciadorHenry(equipamentoid).Conectar(configuracao)
    End Function

    ''' <summary>
    ''' Resumes the online session of the device with this code. First throws when no such entry
    ''' exists.
    ''' </summary>
    Public Sub Desconectar(ByVal codigo As String) Implements IServidorComunicacao.Desconectar
        Dim equipamento As sEquipamento = (From item As sEquipamento In equipamentos Where item.Codigo = codigo).First
        If equipamento IsNot Nothing Then
            equipamento.ComunicacaoEquipamento.ContinuarOnline()
        Else
            m_gerenciadorHenry(equipamento.ID).Desconectar()
        End If
    End Sub

    ''' <summary>
    ''' Every Com8x pass-through below finds the first entry with the given code, takes its ID, and
    ''' calls the matching HenryPrismaPrimmeOnline method. An unknown code throws from First, and a
    ''' code that belongs to another driver family throws from the dictionary lookup.
    ''' </summary>
    Public Function EnviarDataHora(ByVal equipamentoCodigo As String, ByVal dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.EnviarDataHora
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).EnviarDataHora(dados)
    End Function

    Public Function EnviarListaFuncionarios(ByVal equipamentoCodigo As String, ByVal listaEnvio() As Galnelia.Com8x.Comunicacao8x.sDadosUsuario, ByRef listaErro As List(Of String)) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.EnviarListaFuncionarios
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).EnviarListaFuncionarios(listaEnvio, listaErro)
    End Function

    Public Function ReceberStatus(ByVal equipamentoCodigo As String, ByVal consulta As Galnelia.Com8x.Comunicacao8x.TipoStatus, ByRef status As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ReceberStatus
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberStatus(consulta, status)
    End Function

    Public Function ReceberRegistros(ByVal equipamentoCodigo As String, ByVal QuantReceber As Integer, ByVal valor As Integer, ByVal tipo As Galnelia.Com8x.Comunicacao8x.TipoRecebimento, ByVal SomenteRegistrosPonto As Boolean, ByRef Registros As String, ByRef Fim As Boolean) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ReceberRegistros
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberRegistros(QuantReceber, valor, tipo, SomenteRegistrosPonto, Registros, Fim)
    End Function

    Public Function EnviarEmpregador(ByVal equipamentoCodigo As String, ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosEmpregador) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.EnviarEmpregador
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).EnviarEmpregador(dados)
    End Function

    ''' <summary>
    ''' Always passes 0 packets per call to the driver, whatever the caller asks for.
    ''' </summary>
    Public Function ReceberListaDigitais(ByVal equipamentoCodigo As String, ByRef lista() As String, Optional ByVal quantidadeDePacotesPorVez As Integer = 0) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ReceberListaDigitais
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberListaDigitais(lista, 0)
    End Function

    Public Function EnviaDigitais(ByVal equipamentoCodigo As String, ByVal lista() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.EnviaDigitais
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).EnviarDigitais(lista)
    End Function

    Public Function RecebeDigitais(ByVal equipamentoCodigo As String, ByVal lista() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.RecebeDigitais
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberDigitais(lista)
    End Function

    Public Function ApagarDigitais(ByVal equipamentoCodigo As String, ByVal ArrayDigitais() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ApagarDigitais
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ApagarDigitais(ArrayDigitais)
    End Function

    Public Function ExcluirUsuario(ByVal equipamentoCodigo As String, ByVal usuario As Galnelia.Com8x.Comunicacao8x.DadosUsuarioHexa) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ExcluirUsuario
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ExcluirUsuario(usuario)
    End Function

    Public Function EnviaConfiguracoes(ByVal equipamentoCodigo As String, ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.EnviaConfiguracoes
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).EnviarConfiguracoes(dados)
    End Function

    Public Function RecebeConfiguracoes(ByVal equipamentoCodigo As String, ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.RecebeConfiguracoes
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberConfiguracoes(dados)
    End Function

    ''' <summary>
    ''' Forwards the cancel to the device's own driver. It does not touch _cancelouComu, which
    ''' governs the kernel jobs.
    ''' </summary>
    Public Sub CancelarComunicacao(ByVal equipamentoCodigo As String) Implements IServidorComunicacao.CancelarComunicacao
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        m_gerenciadorHenry(equipamentoId).CancelarComunicacao()
    End Sub

    Public Function ReceberDataHora(ByVal equipamentoCodigo As String, ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao Implements IServidorComunicacao.ReceberDataHora
        Dim equipamentoId As Integer = (From item As sEquipamento In equipamentos Where item.Codigo = equipamentoCodigo).First.ID
        Return m_gerenciadorHenry(equipamentoId).ReceberDataHora(dados)
    End Function

#End Region

#Region "Bio WatchComm - Madis Dimep"

    ''' <summary>
    ''' Every WatchComm method below first checks that the code is registered. An unknown code
    ''' returns the "Equipamento não encontrado" result instead of throwing, and otherwise the call
    ''' is forwarded to the driver.
    ''' </summary>
    Public Function EnviarDataHoraMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.EnviarDataHoraMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarDataHora()
    End Function

    Public Function EnviarEmpresaMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.EnviarEmpresaMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarEmpresa()
    End Function

    Public Function EnviarFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.EnviarFuncionariosMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarFuncionarios()
    End Function

    Public Function ReceberRegistrosMadisDimep(ByVal equipamentoCodigo As Integer, ByRef lista As List(Of Batida)) As RetornoComunicacao Implements IServidorComunicacao.ReceberRegistrosMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ReceberRegistros(lista)
    End Function

    Public Function EnviarConfiguracoesParciaisMadisDimep(ByVal equipamentoCodigo As Integer, ByVal config As Configuracoes) As RetornoComunicacao Implements IServidorComunicacao.EnviarConfiguracoesParciaisMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarConfiguracoesParciais(config)
    End Function

    Public Function EnviarConfiguracoesMadisDimep(ByVal equipamentoCodigo As Integer, ByVal config As Configuracoes) As RetornoComunicacao Implements IServidorComunicacao.EnviarConfiguracoesMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarConfiguracoes(config)
    End Function

    Public Function ReceberConfiguracoesMadisDimep(ByVal equipamentoCodigo As Integer, ByRef config As Configuracoes) As RetornoComunicacao Implements IServidorComunicacao.ReceberConfiguracoesMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ReceberConfiguracoes(config)
    End Function

    Public Function ObterStatusMadisDimep(ByVal equipamentoCodigo As Integer, ByRef status As EstruturaStatus) As RetornoComunicacao Implements IServidorComunicacao.ObterStatusMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ObterStatus(status)
    End Function

    Public Function ObterStatusBobinaMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.ObterStatusBobinaMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ObterStatusBobina()
    End Function

    ''' <summary>
    ''' Three overloads reposition the device pointer: by date, by sequence number, or with no
    ''' argument.
    ''' </summary>
    Public Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer, ByVal data As Date) As RetornoComunicacao Implements IServidorComunicacao.ReposicionarPonteiroMRPMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ReposicionarPonteiroMRP(data)
    End Function

    Public Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer, ByVal nsr As String) As RetornoComunicacao Implements IServidorComunicacao.ReposicionarPonteiroMRPMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ReposicionarPonteiroMRP(nsr)
    End Function

    Public Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.ReposicionarPonteiroMRPMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ReposicionarPonteiroMRP()
    End Function

    Public Function ObterCredenciaisMadisDimep(ByVal equipamentoCodigo As Integer, ByRef credenciais As List(Of Credencial)) As RetornoComunicacao Implements IServidorComunicacao.ObterCredenciaisMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ObterCredenciais(credenciais)
    End Function

    Public Function ApagarCadastroDeFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer, ByVal credenciais As List(Of Credencial)) As RetornoComunicacao Implements IServidorComunicacao.ApagarCadastroDeFuncionariosMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ApagarCadastroDeFuncionarios(credenciais)
    End Function

    Public Function ApagarCadastroDeFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.ApagarCadastroDeFuncionariosMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ApagarCadastroDeFuncionarios()
    End Function

    Public Function ListarBiometriasMadisDimep(ByVal equipamentoCodigo As Integer, ByRef listaBiometrias As List(Of Biometria)) As RetornoComunicacao Implements IServidorComunicacao.ListarBiometriasMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ListarBiometrias(listaBiometrias)
    End Function

    Public Function EnviarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer, ByRef listaBiometrias As List(Of Biometria)) As RetornoComunicacao Implements IServidorComunicacao.EnviarDigitaisMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).EnviarDigitais(listaBiometrias)
    End Function

    Public Function ApagarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer, ByVal lista As IEnumerable(Of String)) As RetornoComunicacao Implements IServidorComunicacao.ApagarDigitaisMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ApagarDigitais(lista)
    End Function

    Public Function ApagarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer) As RetornoComunicacao Implements IServidorComunicacao.ApagarDigitaisMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Return retorno
        End If
        Return m_gerenciadorWatchComm.Item(equipamentoCodigo).ApagarDigitais()
    End Function

    ''' <summary>
    ''' An unknown code makes the cancel a silent no-op.
    ''' </summary>
    Public Sub CancelarComunicacaoMadisDimep(ByVal equipamentoCodigo As Integer) Implements IServidorComunicacao.CancelarComunicacaoMadisDimep
        Dim retorno As RetornoComunicacao = ConsistirDadosMadisDimep(equipamentoCodigo)
        If retorno.Erro Then
            Exit Sub
        End If
        m_gerenciadorWatchComm.Item(equipamentoCodigo).CancelarComunicacao()
    End Sub

#End Region

End Class
