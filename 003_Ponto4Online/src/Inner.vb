' Drives a group of access-control terminals through the native EasyInner.dll. Each terminal is
' registered with InsereInner, which loads its settings from a per-terminal ini file; Iniciar then
' opens one communication port and polls every terminal in turn through a fixed sequence of
' states. For each terminal the sequence pings it, sends offline configuration, collects stored
' offline punches and raises them as one RegistrosOff batch, sets up automatic online/offline
' switching and online mode, then loops reading live card or keypad input, raising RegistroOn for
' accepted readings and MudouEstado on every state change. A live reading is answered by calling
' Responder, which beeps, drives relays or the turnstile and shows a message. The master and
' funcao fields, shared by all terminals, hold a pending master-card release or function number
' until tmrLIMPA or Responder clears them, and Parar ends the polling loop, after which the port
' is closed.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Timers

''' <summary>
''' Iniciar blocks the thread that calls it until Parar sets PararOnline, and tmrLIMPA raises
''' Elapsed on a thread-pool thread, so master and funcao can be written from two threads: the
''' polling thread in Iniciar and Responder, and the timer thread in tmrLIMPA_Elapsed.
''' </summary>
Friend Class Inner
    ''' <summary>
    ''' Registered terminals in insertion order. Index 0 supplies the connection type and port for
    ''' the whole session, and each entry's codigo, a numeric string, is parsed with Integer.Parse
    ''' into the terminal number on every native call.
    ''' </summary>
    Private lstInners As New List(Of sInner)
    ''' <summary>
    ''' Stop request set by Parar and cleared at the start of Iniciar; the loop checks it before
    ''' each terminal and at the top of each pass, so a stop takes effect within one terminal's
    ''' step.
    ''' </summary>
    Private PararOnline As Boolean = False
    ''' <summary>
    ''' True while a master-card release is pending. It is set when the configured master card is
    ''' read, it disables further master-card checks, and it is reported as the Master argument of
    ''' RegistroOn for later readings until tmrLIMPA_Elapsed clears it, either when the timer fires
    ''' after 8 seconds or when Responder runs.
    ''' </summary>
    Private master As Boolean = False
    ''' <summary>
    ''' Clears master and funcao after a master release or a function entry. It starts disabled and
    ''' its Interval is set to 8000 ms each time Iniciar starts it; AutoReset keeps its default, so
    ''' until Responder stops it the handler fires again every 8 seconds, each time writing the same
    ''' reset values.
    ''' </summary>
    Private WithEvents tmrLIMPA As New System.Timers.Timer With {
        .Enabled = False
    }
    ''' <summary>
    ''' Function number keyed before identification, 0 to 99; 255 means no function is pending and
    ''' is the value tmrLIMPA_Elapsed restores. It is a single field for the whole class, so a
    ''' function keyed on one terminal is passed with the next RegistroOn from any terminal until it
    ''' is cleared.
    ''' </summary>
    Private funcao As Byte = 255
    ''' <summary>
    ''' Passed straight to DefinirTipoConexao as a Byte, so the member order fixes the value sent:
    ''' Serial is 0 and TCP_IP is 1. Reordering the members would change the connection type
    ''' selected.
    ''' </summary>
    Public Enum TipoComunicacao
        Serial
        TCP_IP
    End Enum
    ''' <summary>
    ''' Direction of a live reading as reported in RegistroOn. Indefinido marks a complemento code
    ''' with no mapping, which Iniciar turns into a denial message instead of an event; Giro and
    ''' Funcao are never swapped by InverteSentido.
    ''' </summary>
    Public Enum TipoRegistroOnline As Byte
        Indefinido
        Entrada
        Saida
        Funcao
        Giro
    End Enum
    ''' <summary>
    ''' Per-terminal states of the polling loop in Iniciar, listed in the order a terminal normally
    ''' moves through them. After VerificarDados a terminal goes back to ConfigurarFormasEntrada
    ''' after each reading, or to Conectar when the keep-alive ping fails, so the full setup
    ''' sequence runs again after a lost terminal.
    ''' </summary>
    Public Enum EstadoOnline
        Conectar
        ConfigurarOff
        ColetarOff
        ConfigurarReconectar
        ConfigurarOn
        EnviarMensagem
        ConfigurarFormasEntrada
        VerificarDados
    End Enum

#Region "Declaracao Serial/TCP-IP"

    'retorno das funcoes
    '0 - tudo ok
    '1 - falha no comando
    '2 - a porta nao esta aberta
    '3 - a porta eh uma comunicacao tcp/ip e nao foi utilizada a funcao AbrirPorta
    '4 - nao encontrou a dll Inner2k.dll
    '5 - nao encontrou a dll InnerTcp.dll
    '6 - nao encontrou a dll InnerTcp2.dll

    Private Const RET_COMANDO_OK As Byte = 0
    ''' <summary>
    ''' Status codes returned by the native calls. Every success check in this class compares
    ''' against RET_COMANDO_OK and treats any other value as a failure, which in the polling loop
    ''' means the same step is tried again on the next pass.
    ''' </summary>
    Private Const RET_COMANDO_ERRO As Byte = 1
    Private Const RET_PORTA_NAOABERTA As Byte = 2
    Private Const RET_PORTA_JAABERTA As Byte = 3
    Private Const RET_DLL_INNER2K_NAO_ENCONTRADA As Byte = 4
    Private Const RET_DLL_INNERTCP_NAO_ENCONTRADA As Byte = 5
    Private Const RET_DLL_INNERTCP2_NAO_ENCONTRADA As Byte = 6
    Private Const RET_ERRO_GPF As Byte = 8
    Private Const RET_TIPO_CONEXAO_INVALIDA As Byte = 9

    ''' <summary>
    ''' Seconds Conectar keeps pinging the first terminal after opening the port before giving up;
    ''' the comparison is in whole seconds of wall-clock time measured with Now.
    ''' </summary>
    Private Const TIME_OUT As Integer = 20

    ''' <summary>
    ''' Every entry point below is bound by exact name to EasyInner.dll with ANSI string
    ''' marshalling, and the Byte results are status codes in the RET_ range above. Functions that
    ''' take no Inner argument carry no terminal number, while those with one address a single
    ''' terminal over the port opened by AbrirPortaComunicacao.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirTipoConexao(ByVal Tipo As Byte) As Byte
    End Function

    ''' <summary>
    ''' Opens the port number taken from the first registered terminal; Conectar always calls
    ''' FecharPortaComunicacao first, so a port left open by an earlier session is closed before
    ''' this call.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AbrirPortaComunicacao(ByVal Porta As Integer) As Byte
    End Function

    ''' <summary>
    ''' Called in two places: just before reopening in Conectar, and from Desconectar when the
    ''' polling loop in Iniciar ends after Parar.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Sub FecharPortaComunicacao()
    End Sub

    ''' <summary>
    ''' Configurar and ColetarOff both pass CByte(Not padrao_topdata). A True flag becomes False and
    ''' converts to 0; a False flag becomes True, which VB converts to 255 when narrowing a Boolean
    ''' to Byte, so only 0 and 255 are ever sent.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirPadraoCartao(ByVal Padrao As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AcionarRele1(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AcionarRele2(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarComandoAcessoNegado(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ManterRele1Acionado(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ManterRele2Acionado(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesabilitarRele1(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesabilitarRele2(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AcionarBipCurto(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AcionarBipLongo(ByVal Inner As Integer) As Byte
    End Function

    ''' <summary>
    ''' Used while connecting and in the Conectar state of the polling loop; terminals already
    ''' reading live data use PingOnLine instead as their keep-alive.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function Ping(ByVal Inner As Integer) As Byte
    End Function

    ''' <summary>
    ''' Keep-alive for terminals in VerificarDados, called at most once every 3 seconds per terminal
    ''' while no reading arrives; a non-OK result sends the terminal back to Conectar.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function PingOnLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResetarModoOnLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LigarBackLite(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesligarBackLite(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LigarBipIntermitente(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesligarBipIntermitente(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LiberarCatracaEntrada(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LiberarCatracaSaida(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LiberarCatracaEntradaInvertida(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LiberarCatracaSaidaInvertida(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LiberarCatracaDoisSentidos(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DevolverCartao(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EngolirCartao(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LevantarParaOnLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeHIDAbaTrack2() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeMotorolaAbaTrack2() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeWiegand() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeSmartCard() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeAcura() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeWiegandFacilityCode() As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitorProximidadeSmartCardAcura() As Byte
    End Function

    ''' <summary>
    ''' Chosen by the Online argument of Configurar: the first configuration pass in Iniciar selects
    ''' offline mode before ColetarOff runs, and the second selects online mode after
    ''' ConfigurarModoOnOff has staged the switching settings.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarInnerOffLine() As Byte
        'On-Off
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarInnerOnLine() As Byte
        'On-Off
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function HabilitarTeclado(ByVal Habilita As Byte,
                                                                                                         ByVal Ecoar As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarAcionamento1(ByVal Funcao As Byte, ByVal Tempo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarAcionamento2(ByVal Funcao As Byte, ByVal Tempo As Byte) As Byte
    End Function

    ''' <summary>
    ''' The leitor1 and leitor2 values Configurar sends through ConfigurarLeitor1 and
    ''' ConfigurarLeitor2 are the same values Iniciar tests for 4 when deciding whether to swap the
    ''' direction of a reading from that reader.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarTipoLeitor(ByVal Tipo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitor1(ByVal Operacao As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarLeitor2(ByVal Operacao As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirCodigoEmpresa(ByVal Codigo As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirNivelAcesso(ByVal Nivel As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function UtilizarSenhaAcesso(ByVal Utiliza As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirTipoListaAcesso(ByVal Tipo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirQuantidadeDigitosCartao(ByVal Quantidade As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function AvisarQuandoMemoriaCheia(ByVal Avisa As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirPorcentagemRevista(ByVal Porcentagem As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function RegistrarAcessoNegado(ByVal TipoRegistro As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function CartaoMasterLiberaAcesso(ByVal Libera As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirLogicaRele(ByVal Logica As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesabilitarBloqueioCatracaMicroSwitch(ByVal Desabilita As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirFuncaoDefaultLeitoresProximidade(ByVal Funcao As Byte) As Byte
    End Function

    ''' <summary>
    ''' VBByRefStr passes the VB string by reference as a writable ANSI buffer, as do the other
    ''' string parameters marked this way. Configurar passes the master card text exactly as read
    ''' from the ini file, without checking that it is numeric.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirNumeroCartaoMaster(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef Master As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirFormasPictogramasMillenium(ByVal Forma As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DesabilitarBipCatraca(ByVal Desabilita As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirEventoSensor(ByVal Sensor As Byte,
                                                                                                         ByVal Evento As Byte,
                                                                                                         ByVal Tempo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function PermitirCadastroInnerBioVerid(ByVal Permite As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberDataHoraDadosOnLine(ByVal Recebe As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function InserirQuantidadeDigitoVariavel(ByVal Digito As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarWiegandDoisLeitores(ByVal Habilita As Byte,
                                                                                                                     ByVal ExibirMensagem As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirFuncaoDefaultSensorBiometria(ByVal Funcao As Byte) As Byte
    End Function

    ''' <summary>
    ''' Its status alone decides whether Configurar reports success; the status codes of the setter
    ''' calls made before it are not checked.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarConfiguracoes(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarRelogio(ByVal Inner As Integer,
                                                                                         ByVal Dia As Byte,
                                                                                         ByVal Mes As Byte,
                                                                                         ByVal Ano As Byte,
                                                                                         ByVal Hora As Byte,
                                                                                         ByVal Minuto As Byte,
                                                                                         ByVal Segundo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberRelogio(ByVal Inner As Integer,
                                                                                          ByRef Dia As Byte,
                                                                                          ByRef Mes As Byte,
                                                                                          ByRef Ano As Byte,
                                                                                          ByRef Hora As Byte,
                                                                                          ByRef Minuto As Byte,
                                                                                          ByRef Segundo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarHorarioVerao(ByVal Inner As Integer,
                                                                                             ByVal DiaInicio As Byte,
                                                                                             ByVal MesInicio As Byte,
                                                                                             ByVal AnoInicio As Byte,
                                                                                             ByVal HoraInicio As Byte,
                                                                                             ByVal MinutoInicio As Byte,
                                                                                             ByVal DiaFim As Byte,
                                                                                             ByVal MesFim As Byte,
                                                                                             ByVal AnoFim As Byte,
                                                                                             ByVal HoraFim As Byte,
                                                                                             ByVal MinutoFim As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarHorariosAcesso(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function InserirHorarioAcesso(ByVal Horario As Byte,
                                                                                            ByVal DiaSemana As Byte,
                                                                                            ByVal FaixaDia As Byte,
                                                                                            ByVal Hora As Byte,
                                                                                            ByVal Minuto As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarHorariosAcesso(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarListaAcesso(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function InserirUsuarioListaAcesso(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String,
                                                                                                 ByVal Horario As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarListaAcesso(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarMensagemPadraoOnLine(ByVal Inner As Integer,
                                                                                               ByVal ExibirData As Byte,
                                                                                               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    ''' <summary>
    ''' Every call in this class passes ExibirData 0 and Tempo 3. The fixed texts built in Iniciar
    ''' are padded with spaces so that each phrase sits in its own 16-character half of a string of
    ''' about 32 characters.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarMensagemTemporariaOnLine(ByVal Inner As Integer,
                                                                                                       ByVal ExibirData As Byte,
                                                                                                       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String,
                                                                                                       ByVal Tempo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemEntradaOffLine(ByVal ExibirData As Byte,
                                                                                                         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemSaidaOffLine(ByVal ExibirData As Byte,
                                                                                                      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemPadraoOffLine(ByVal ExibirData As Byte,
                                                                                                       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemFuncaoOffLine(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String,
                                                                                                        ByVal Funcao As Byte,
                                                                                                        ByVal Habilitada As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function HabilitarScoreMensagemOffLine(ByVal Inner As Integer,
                                                                                                           ByVal Tipo As Byte,
                                                                                                           ByVal Habilitar As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarMensagensOffLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarMensagensOffLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarHorariosSirene(ByVal Inner As Integer) As Byte
    End Function


    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function InserirHorarioSirene(ByVal Hora As Byte,
                                                                                               ByVal Minuto As Byte,
                                                                                               ByVal Segunda As Byte,
                                                                                               ByVal Terca As Byte,
                                                                                               ByVal Quarta As Byte,
                                                                                               ByVal Quinta As Byte,
                                                                                               ByVal Sexta As Byte,
                                                                                               ByVal Sabado As Byte,
                                                                                               ByVal DomingoFeriado As Byte) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarHorariosSirene(ByVal Inner As Integer) As Byte
    End Function

    ''' <summary>
    ''' Called repeatedly by ColetarOff until the status is no longer OK. Tipo returns the record's
    ''' direction code, the date and time parts come back through the ByRef bytes, and Cartao is
    ''' filled through the StringBuilder buffer.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ColetarBilhete(ByVal Inner As Integer,
                                                                                             ByRef Tipo As Byte,
                                                                                             ByRef Dia As Byte,
                                                                                             ByRef Mes As Byte,
                                                                                             ByRef Ano As Byte,
                                                                                             ByRef Hora As Byte,
                                                                                             ByRef Minuto As Byte,
                                                                                             ByVal Cartao As StringBuilder) As Byte
    End Function

    ''' <summary>
    ''' Sent each time a terminal enters ConfigurarFormasEntrada, which happens after online
    ''' configuration and again after every live reading. Iniciar passes digitos, teclado as the
    ''' echo flag, RetornaFormasEntradas, 10 and 17, the same values ConfigurarModoOnOff gives
    ''' DefinirConfiguracaoTecladoOnLine.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarFormasEntradasOnLine(ByVal Inner As Integer,
                                                                                                   ByVal QtdeDigitosTeclado As Byte,
                                                                                                   ByVal EcoTeclado As Byte,
                                                                                                   ByVal FormaEntrada As Byte,
                                                                                                   ByVal TempoTeclado As Byte,
                                                                                                   ByVal PosicaoCursorTeclado As Byte) As Byte
    End Function

    ''' <summary>
    ''' Polled in VerificarDados. Origem and Complemento classify the reading and Cartao receives
    ''' the keyed or read number; Iniciar passes literal zeros for the date and time outputs, so VB
    ''' hands the native side temporaries and those values are discarded.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberDadosOnLine(ByVal Inner As Integer,
                                                                                         ByRef Origem As Byte,
                                                                                         ByRef Complemento As Byte,
                                                                                         ByVal Cartao As StringBuilder,
                                                                                         ByRef Dia As Byte,
                                                                                         ByRef Mes As Byte,
                                                                                         ByRef Ano As Byte,
                                                                                         ByRef Hora As Byte,
                                                                                         ByRef Minuto As Byte,
                                                                                         ByRef Segundo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LerSensoresInner(ByVal Inner As Integer,
                                                                                                  ByRef StatusSensor1 As Byte,
                                                                                                  ByRef StatusSensor2 As Byte,
                                                                                                  ByRef StatusSensor3 As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarMensagemImpressora00(ByVal Inner As Integer,
                                                                                                   <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarMensagemImpressoraFF(ByVal Inner As Integer,
                                                                                                   <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    ''' <summary>
    ''' ConfigurarModoOnOff passes the on_off byte from the ini file with a fixed Tempo of 15.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function HabilitarMudancaOnLineOffLine(ByVal Habilita As Byte,
                                                                                                            ByVal Tempo As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirEntradasMudancaOffLine(ByVal Teclado As Byte,
                                                                                                         ByVal Leitor1 As Byte,
                                                                                                         ByVal Leitor2 As Byte,
                                                                                                         ByVal Catraca As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirEntradasMudancaOffLineComBiometria(ByVal Teclado As Byte,
                                                                                                                           ByVal Leitor1 As Byte,
                                                                                                                           ByVal Leitor2 As Byte,
                                                                                                                           ByVal Verificacao As Byte,
                                                                                                                           ByVal identificacao As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemPadraoMudancaOffLine(ByVal ExibirData As Byte,
                                                                                                              <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirMensagemPadraoMudancaOnLine(ByVal ExibirData As Byte,
                                                                                                             <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Mensagem As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirEntradasMudancaOnLine(ByVal Entrada As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirConfiguracaoTecladoOnLine(ByVal Digitos As Byte,
                                                                                                          ByVal EcoDisplay As Byte,
                                                                                                          ByVal Tempo As Byte,
                                                                                                          ByVal PosicaoCursor As Byte) As Byte
    End Function

    ''' <summary>
    ''' Sends what ConfigurarModoOnOff staged with the four calls before it; its status alone
    ''' decides that method's result.
    ''' </summary>
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarConfiguracoesMudancaAutomaticaOnLineOffLine(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function HabilitarScoreFuncoes(ByVal Funcao As Byte,
                                                                                                  ByVal Score As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function DefinirConfiguracoesFuncoes(ByVal Funcao As Byte,
                                                                                                     ByVal Catraca As Byte,
                                                                                                     ByVal Rele1 As Byte,
                                                                                                     ByVal Rele2 As Byte,
                                                                                                     ByVal Lista As Byte,
                                                                                                     ByVal Biometria As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarConfiguracoesFuncoes(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarModeloBio(ByVal Inner As Integer) As Byte
    End Function


    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberModeloBio(ByVal Inner As Integer,
                                                                                         ByVal OnLine As Byte,
                                                                                         ByRef Modelo As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarVersaoBio(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberVersaoBio(ByVal Inner As Integer,
                                                                                         ByVal OnLine As Byte,
                                                                                         ByRef VersaoAlta As Integer,
                                                                                         ByRef VersaoBaixa As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarQuantidadeUsuariosBio(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberQuantidadeUsuariosBio(ByVal Inner As Integer,
                                                                                                             ByVal OnLine As Byte,
                                                                                                             ByRef Quantidade As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Sub InicializarColetaListaUsuariosBio()
    End Sub

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarListaUsuariosBio(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberPacoteListaUsuariosBio(ByVal Inner As Integer) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberUsuarioLista(ByVal Inner As Integer,
                                                                                        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function TemProximoUsuario() As Integer
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function TemProximoPacote() As Integer
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Sub SetarBioLight(ByVal Light As Integer)
    End Sub

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarUsuarioCadastradoBio(ByVal Inner As Integer,
                                                                                                    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberUsuarioCadastradoBio(ByVal Inner As Integer,
                                                                                        ByVal OnLine As Byte,
                                                                                        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarExclusaoUsuario(ByVal Inner As Integer,
                                                                                       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function UsuarioFoiExcluido(ByVal Inner As Integer,
                                                                                ByVal OnLine As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function InserirUsuarioLeitorBio(ByVal Inner As Integer,
                                                                                     ByVal Tipo As Byte,
                                                                                     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoInsercaoUsuarioLeitorBio(ByVal Inner As Integer,
                                                                                                 ByVal OnLine As Byte) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function FazerVerificacaoBiometricaBio(ByVal Inner As Integer,
                                                                                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoVerificacaoBiometrica(ByVal Inner As Integer,
                                                                                     ByVal OnLine As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function FazerIdentificacaoBiometricaBio(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoIdentificacaoBiometrica(ByVal Inner As Integer,
                                                                                         ByVal OnLine As Byte,
                                                                                         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Usuario As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarTemplateLeitor(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberTemplateLeitor(ByVal Inner As Integer,
                                                                                ByVal OnLine As Byte,
                                                                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarBio(ByVal Inner As Integer,
                                                                                           ByVal HabilitaIdentificacao As Byte,
                                                                                           ByVal HabilitaVerificacao As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoConfiguracaoBio(ByVal Inner As Integer,
                                                                                     ByVal OnLine As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarUsuarioBio(ByVal Inner As Integer,
                                                                               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function UsuarioFoiEnviado(ByVal Inner As Integer,
                                                                         ByVal OnLine As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function CompararDigitalLeitor(ByVal Inner As Integer,
                                                                               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoComparacaoDigitalLeitor(ByVal Inner As Integer,
                                                                                         ByVal OnLine As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function IncluirUsuarioSemDigitalBio(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarListaUsuariosSemDigitalBio(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarStringInicializacaoModem(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef Str As String) As Integer
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LerByteModem() As Integer
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConectarModem(ByVal Porta As Integer,
                                                                          <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Str As String,
                                                                          ByVal Tom As Integer,
                                                                          <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Telefone As String,
                                                                          ByVal Inner As Integer) As Integer

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberVersaoFirmware(ByVal Inner As Integer,
                                                                                    ByRef Linha As Byte,
                                                                                    ByRef Variacao As Integer,
                                                                                    ByRef VersaoAlta As Byte,
                                                                                    ByRef VersaoBaixa As Byte,
                                                                                    ByRef VersaoSufixo As Byte) As Byte

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SetarInnerOld(ByVal Inner As Integer,
                                                                          ByVal Old As Integer) As Object
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarAjustesSensibilidadeBio(ByVal Inner As Integer,
                                                                                                              ByVal Ganho As Byte,
                                                                                                              ByVal Brilho As Byte,
                                                                                                              ByVal Contraste As Byte) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarAjustesQualidadeBio(ByVal Inner As Integer,
                                                                                                          ByVal Registro As Byte,
                                                                                                          ByVal Verificacao As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarAjustesSegurancaBio(ByVal Inner As Integer,
                                                                                        ByVal Identificacao As Byte,
                                                                                        ByVal Verificacao As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarCapturaAdaptativaBio(ByVal Inner As Integer,
                                                                                                             ByVal Capturar As Byte,
                                                                                                             ByVal Total As Byte,
                                                                                                             ByVal Tempo As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarFiltroBio(ByVal Inner As Integer,
                                                                       ByVal Habilitar As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function EnviarAjustesBio(ByVal Inner As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoEnvioAjustesBio(ByVal Inner As Integer,
                                                                       ByVal OnLine As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function IncluirUsuarioVerid(ByVal Inner As Integer,
                                                                     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoInclusaoUsuarioVerid(ByVal Inner As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function CompararTemplateVerid(ByVal Inner As Integer,
                                                                    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoComparacaoTemplateVerid(ByVal Inner As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function CriarUsuarioLeitorVerid(ByVal Inner As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoInclusaoUsuarioLeitorVerid(ByVal Inner As Integer,
                                                                                  <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function SolicitarTotalUsuariosVerid(ByVal Inner As Integer,
                                                                                 ByVal Modo As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberTotalUsuariosVerid(ByVal Inner As Integer,
                                                                    ByRef Total As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LocalizarPrimeiroUsuarioVerid(ByVal Inner As Integer,
                                                                          ByVal Modo As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LocalizarProximoUsuarioVerid(ByVal Inner As Integer,
                                                                         ByVal Modo As Byte) As Byte

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function LocalizarUsuarioVerid(ByVal Inner As Integer,
                                                                  ByVal Modo As Byte,
                                                                  ByVal Digitos As Byte,
                                                                  <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String) As Byte
    End Function


    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ReceberUsuarioVerid(ByVal Inner As Integer,
                                                                ByVal Modo As Byte,
                                                                ByRef Digitos As Byte,
                                                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Template As String,
                                                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String) As Byte

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarUsuarioVerid(ByVal Inner As Integer,
                                                                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoExclusaoUsuarioVerid(ByVal Inner As Integer) As Byte
    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ApagarTodosUsuariosVerid(ByVal Inner As Integer,
                                                                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef SenhaAdm As String) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoExclusaoTodosUsuariosVerid(ByVal Inner As Integer) As Byte

    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function CompararPINVerid(ByVal Inner As Integer,
                                                                  <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Cartao As String) As Byte

    End Function

    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoComparacaoPINVerid(ByVal Inner As Integer) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ConfigurarRedeVerid(ByVal Inner As Integer,
                                                                                       ByVal Envia As Byte,
                                                                                       ByVal Recebe As Byte,
                                                                                       ByVal BroadCast As Byte) As Byte
    End Function
    <DllImport("EasyInner.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> Private Shared Function ResultadoConfiguracaoRedeVerid(ByVal Inner As Integer) As Byte
    End Function


#End Region

    ''' <summary>
    ''' One registered terminal. codigo is the terminal number as text and is parsed on every native
    ''' call; config is loaded once by RetornaConfig at registration, so a change to the ini file
    ''' takes effect only through a new InsereInner.
    ''' </summary>
    Private Structure sInner
        Dim codigo As String
        Dim tipo_comunicacao As TipoComunicacao
        Dim portacom As Integer
        Dim config As sConfig
    End Structure
    ''' <summary>
    ''' Settings read by position from the terminal's ini file. Byte fields go unchanged to the
    ''' native setters. rele1 and rele2 also steer Responder, where 1 acts in both directions, 2 on
    ''' entry only and 3 on exit only, and leitor1 or leitor2 equal to 4 makes Iniciar swap the
    ''' direction of readings from that reader.
    ''' </summary>
    Private Structure sConfig
        Dim teclado As Byte
        Dim rele1 As Byte
        Dim rele2 As Byte
        Dim tempo_rele1 As Byte
        Dim tempo_rele2 As Byte
        Dim tipo_leitor As Byte
        Dim leitor1 As Byte
        Dim leitor2 As Byte
        Dim tipo_lista As Byte
        Dim digitos As Byte
        Dim usar_master As Byte
        Dim on_off As Byte
        Dim usar_digitais As Boolean
        Dim padrao_topdata As Boolean
        Dim codigo_empresa As Integer
        Dim habilitar_sentido_offline As Boolean
        Dim registro_proximidade As Byte
        Dim dois_wiegand As Byte
        Dim exibir_msg_leitor2 As Byte
        Dim acionar_reles_online As Boolean
        Dim cracha_master As String
        Dim nao_acionar_reles_funcao As Boolean
    End Structure
    ''' <summary>
    ''' One offline punch built by ColetarOff: data from the day, month and two-digit year, hora as
    ''' HH:mm text, cracha at most 16 characters, and saida True only for direction code 11.
    ''' </summary>
    Public Structure sRegistro
        Dim data As Date
        Dim hora As String
        Dim cracha As String
        Dim saida As Boolean
    End Structure
    ''' <summary>
    ''' Raised for each terminal when Iniciar starts and at every state change, including the return
    ''' to ConfigurarFormasEntrada after each reading; RaiseEvent runs the handlers on the polling
    ''' thread before the loop continues.
    ''' </summary>
    Public Event MudouEstado(Codigo As String, Estado As EstadoOnline)
    ''' <summary>
    ''' Raised once per ColetarOff pass with every punch kept in that pass, and only when at least
    ''' one was kept.
    ''' </summary>
    Public Event RegistrosOff(Codigo As String, Registros As List(Of sRegistro))
    ''' <summary>
    ''' Raised for an accepted live reading. Master carries the pending master flag, Funcao the
    ''' pending function number or 255, Tipo the direction after any inversion, and Teclado whether
    ''' the complemento code marked keypad input.
    ''' </summary>
    Public Event RegistroOn(Codigo As String, Cracha As String, Tipo As TipoRegistroOnline, Master As Boolean, Funcao As Byte, Teclado As Boolean)
    ''' <summary>
    ''' Registers a terminal and loads its ini file at once. Any failure, such as a non-numeric
    ''' codigo, a missing file, a file with too few lines or an unparsable value, is logged and the
    ''' terminal is not added. A duplicate codigo is added again, and RetornaInner then returns the
    ''' first match.
    ''' </summary>
    Public Sub InsereInner(codigo As String, tipo_comunicacao As TipoComunicacao, portacom As Integer)
        Try
            'insere innner na lista
            lstInners.Add(New sInner With {.codigo = codigo, .tipo_comunicacao = tipo_comunicacao, .portacom = portacom, .config = RetornaConfig(codigo)})
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Number of successful registrations. With 0, Iniciar still starts but its read of
    ''' lstInners(0) throws into its outer Catch and nothing is polled.
    ''' </summary>
    Public Function TotalInners() As Integer
        Return lstInners.Count
    End Function
    ''' <summary>
    ''' Reads config NNN .ini from the InnerCom folder under Online.CaminhoAplicacao, the number
    ''' zero-padded to three digits: codigo "7" or "007" both read config007.ini. Values are taken
    ''' strictly by position; 27 lines are read, five are discarded, and anything after the 27th
    ''' line is ignored.
    ''' </summary>
    Private Function RetornaConfig(codigo As String) As sConfig
        'retorna a struct com config
        Dim ret As New sConfig
        Using arq As New StreamReader(Online.CaminhoAplicacao & "InnerCom\config" & Integer.Parse(codigo).ToString("000") & ".ini")
            ' The first, 10th, 14th, 15th and 24th lines are read only to keep the position;
            ' dropping any of these reads would shift every later field onto the wrong line.
            arq.ReadLine() ' esta linha contem o No. do modelo
            ' Byte.Parse throws on text outside 0 to 255 and on a missing line, since ReadLine
            ' returns Nothing at end of file; the exception leaves this method and reaches the
            ' Catch in InsereInner.
            ret.teclado = Byte.Parse(arq.ReadLine) 'linha3 tipo do teclado
            ret.rele1 = Byte.Parse(arq.ReadLine) 'linha4 Função do Relé 1
            ret.rele2 = Byte.Parse(arq.ReadLine) ' linha5 Função do Relé 2
            ret.tempo_rele1 = Byte.Parse(arq.ReadLine) ' linha6 segundos 1 a 99
            ret.tempo_rele2 = Byte.Parse(arq.ReadLine) ' linha6 segundos 1 a 99
            ret.tipo_leitor = Byte.Parse(arq.ReadLine) 'linha7 Modelo Leitor configuracao
            ret.leitor1 = Byte.Parse(arq.ReadLine) ' linha8 Função do Leitor 1
            ret.leitor2 = Byte.Parse(arq.ReadLine) ' linha9 Função do Leitor 2
            arq.ReadLine() ' linha10 nivel de acesso.
            ret.tipo_lista = Byte.Parse(arq.ReadLine) ' Linha11 Tipo de Lista
            ret.digitos = Byte.Parse(arq.ReadLine) ' Linha12 digitos
            ret.usar_master = Byte.Parse(arq.ReadLine) ' Linha13 usar master
            arq.ReadLine() ' Linha14 Avisar quando memoria Cheia
            arq.ReadLine() 'Linha 15 Porcentagem Revista
            ret.on_off = Byte.Parse(arq.ReadLine) ' Linha16 on - off
            ' Boolean fields are assigned from the raw text through VB's implicit conversion,
            ' which accepts True or False and numeric text such as 1 or 0 and throws on anything
            ' else; this value is the 17th line read.
            ret.usar_digitais = arq.ReadLine ' Linha18 usar cadastro por digitais
            ret.padrao_topdata = arq.ReadLine ' Linha19 usar padrao topdata
            ret.codigo_empresa = Integer.Parse(arq.ReadLine) ' Linha20 codigo empresa
            ret.habilitar_sentido_offline = arq.ReadLine ' Linha21 habilitar sentido entrada/saída off-line
            ret.registro_proximidade = Byte.Parse(arq.ReadLine) ' linha 22 registro por proximidade
            ret.dois_wiegand = Byte.Parse(arq.ReadLine) ' Linha23 dois leitores wiegand
            ret.exibir_msg_leitor2 = Byte.Parse(arq.ReadLine) ' Linha24 exibir mensagem leitor 2
            arq.ReadLine() ' linha25 pictogramas do millenium
            ret.acionar_reles_online = arq.ReadLine() ' linha26 acionar reles on-line
            ' Kept as text: Iniciar compares it numerically with a read card only when IsNumeric
            ' accepts it, and Configurar sends it unchanged to DefinirNumeroCartaoMaster.
            ret.cracha_master = arq.ReadLine() ' linha27 Numero do cracha master
            ret.nao_acionar_reles_funcao = arq.ReadLine() ' linha28 nao acionarreles na funcao
            arq.Close()
        End Using
        Return ret
    End Function
    ''' <summary>
    ''' Linear search by codigo; the first match wins. With no match, Return Nothing yields a
    ''' default sInner whose config is all zeros and False, so Responder then takes the turnstile
    ''' branch because acionar_reles_online is False.
    ''' </summary>
    Private Function RetornaInner(Codigo As String) As sInner
        'varre a lista retornando a struct do inner
        For i = 0 To lstInners.Count - 1
            If lstInners(i).codigo = Codigo Then
                Return lstInners(i)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Blocks until Parar sets PararOnline, so Parar has to be called from another thread or from a
    ''' handler of one of the events this loop raises; an exception outside the per-terminal Try is
    ''' logged and ends the method.
    ''' </summary>
    Public Sub Iniciar()
        'inicia o processo de comunicacao com todos inners registrados
        '0=reconectar
        '1=configurar modo offline
        '2=coletas offline
        '3=reconectar
        '4=configurar modo on
        '5=enviar menssagem padrao on
        '6=configuraras formas de entrada
        '7=verificar cartoes digitados
        Try
            ' Cleared here so Iniciar can run again after an earlier Parar.
            PararOnline = False
            ' Per-terminal state, indexed in step with lstInners; being local, every call of
            ' Iniciar starts every terminal from Conectar. With an empty list this declares an
            ' empty array and the failure comes from lstInners(0) below.
            Dim estado(lstInners.Count - 1) As EstadoOnline
            ' Time of each terminal's last keep-alive, used only in VerificarDados to space
            ' PingOnLine calls more than 3 seconds apart.
            Dim lastcheck(lstInners.Count - 1) As DateTime
            For i = 0 To lstInners.Count - 1 'muda para etapa 1
                RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.Conectar)
                estado(i) = EstadoOnline.Conectar
                lastcheck(i) = Date.Now
            Next
            ' Only the first terminal's tipo_comunicacao and portacom open the single port that
            ' every terminal is then polled through by number. If the first terminal does not
            ' answer within TIME_OUT the method returns without polling and without calling
            ' Desconectar.
            If Conectar(lstInners(0)) = True Then 'conecta linha
                ' Round-robin: each pass advances every terminal by at most one step, and a step
                ' whose call fails leaves the state unchanged, so it is retried on the next pass
                ' without holding up the other terminals.
                Do While Not PararOnline
                    For i = 0 To lstInners.Count - 1
                        If PararOnline Then
                            Exit For
                        End If
                        ' Per-terminal guard: an exception is logged and the loop moves on to the
                        ' next terminal, leaving this terminal's state where it was so the same
                        ' step runs again next pass.
                        Try
                        Select Case estado(i)
                            Case EstadoOnline.Conectar
                                ' Every later state needs the terminal to answer first; until Ping
                                ' returns OK the terminal stays in Conectar.
                                If Ping(Integer.Parse(lstInners(i).codigo)) = RET_COMANDO_OK Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ConfigurarOff)
                                    estado(i) = EstadoOnline.ConfigurarOff
                                End If
                            Case EstadoOnline.ConfigurarOff
                                ' Offline configuration goes out before ColetarOff, which only
                                ' reads records after this send has succeeded.
                                If Configurar(lstInners(i), False) = True Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ColetarOff)
                                    estado(i) = EstadoOnline.ColetarOff
                                End If
                            Case EstadoOnline.ColetarOff
                                ' ColetarOff always returns True unless it throws, so this step
                                ' advances after one collection pass whether or not any record was
                                ' read.
                                If ColetarOff(lstInners(i)) = True Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ConfigurarReconectar)
                                    estado(i) = EstadoOnline.ConfigurarReconectar
                                End If
                            Case EstadoOnline.ConfigurarReconectar
                                ' Automatic online/offline switching is staged and sent before the
                                ' terminal is put into online mode in the next state.
                                If ConfigurarModoOnOff(lstInners(i)) = True Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ConfigurarOn)
                                    estado(i) = EstadoOnline.ConfigurarOn
                                End If
                            Case EstadoOnline.ConfigurarOn
                                ' Same settings as the offline pass, with online mode selected
                                ' instead.
                                If Configurar(lstInners(i), True) = True Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.EnviarMensagem)
                                    estado(i) = EstadoOnline.EnviarMensagem
                                End If
                            Case EstadoOnline.EnviarMensagem
                                ' Sends an empty default message with ExibirData 1; the terminal
                                ' stays here until the call returns OK.
                                If EnviarMensagemPadraoOnLine(Integer.Parse(lstInners(i).codigo), 1, "") = RET_COMANDO_OK Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ConfigurarFormasEntrada)
                                    estado(i) = EstadoOnline.ConfigurarFormasEntrada
                                End If
                            Case EstadoOnline.ConfigurarFormasEntrada
                                If EnviarFormasEntradasOnLine(Integer.Parse(lstInners(i).codigo), lstInners(i).config.digitos, lstInners(i).config.teclado, RetornaFormasEntradas(lstInners(i).config), 10, 17) = RET_COMANDO_OK Then
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.VerificarDados)
                                    estado(i) = EstadoOnline.VerificarDados
                                End If
                            Case EstadoOnline.VerificarDados
                                ' A new buffer on every poll, so text from an earlier reading is
                                ' not reused.
                                Dim cartao As New StringBuilder
                                Dim Origem, complemento As Byte
                                If ReceberDadosOnLine(Integer.Parse(lstInners(i).codigo), Origem, complemento, cartao, 0, 0, 0, 0, 0, 0) = RET_COMANDO_OK Then
                                    Dim msg As String = ""
                                    Dim Rejeitar As Boolean = False
                                    ' These checks run in this order and the first match wins:
                                    ' Origem 5, Origem 7, complemento 65 with no number keyed,
                                    ' complemento 35, then an empty card. Each one shows its
                                    ' message with a long beep and raises nothing.
                                    If Origem = 5 Then
                                        msg = "     Tempo          esgotado    "
                                        Rejeitar = True
                                    ElseIf Origem = 7 Then
                                        msg = " ** LIBERADO **     Saida OK    "
                                        Rejeitar = True
                                    ElseIf complemento = 65 AndAlso cartao.ToString = "" Then
                                        msg = "Informe o numero    da funcao   "
                                        Rejeitar = True
                                    ElseIf complemento = 35 Then
                                        msg = " Escolher saida    ou entrada   "
                                        Rejeitar = True
                                    ElseIf cartao.ToString = "" Then
                                        msg = " Matricula nao   foi digitada   "
                                        Rejeitar = True
                                    Else
                                        ' Defaults for the accepted path: liberado marks a master
                                        ' release and abort marks a function entry, and either one
                                        ' suppresses RegistroOn because each branch has already
                                        ' shown its own message.
                                        Dim Sentido As TipoRegistroOnline = TipoRegistroOnline.Indefinido
                                        Dim liberado As Boolean = False
                                        Dim abort As Boolean = False
                                        Dim teclado As Boolean = False
                                        ' Origem 6 is reported as Giro whatever complemento holds;
                                        ' Giro is left alone by InverteSentido and skips the
                                        ' master-card check.
                                        If Origem = 6 Then
                                            'online
                                            Sentido = TipoRegistroOnline.Giro
                                        Else
                                            ' Complemento 0 and 1 give Saida and Entrada; 66, 67
                                            ' and 65 give Entrada, Saida and Funcao with teclado
                                            ' set. Any other code, such as 2, leaves Indefinido
                                            ' and ends in the denial message below.
                                            Select Case complemento
                                                Case 0
                                                    Sentido = TipoRegistroOnline.Saida
                                                Case 1
                                                    Sentido = TipoRegistroOnline.Entrada
                                                Case 67
                                                    Sentido = TipoRegistroOnline.Saida
                                                    teclado = True
                                                Case 66
                                                    Sentido = TipoRegistroOnline.Entrada
                                                    teclado = True
                                                Case 65
                                                    Sentido = TipoRegistroOnline.Funcao
                                                    teclado = True
                                            End Select
                                        End If
                                        ' A reader configured with function 4 swaps the direction:
                                        ' complemento 1 from Origem 2 with leitor1 = 4 becomes
                                        ' Saida. Readings from any other origin are never swapped,
                                        ' and Funcao is unaffected.
                                        If Origem = 2 Then
                                            'leitor 1
                                            If lstInners(i).config.leitor1 = 4 Then
                                                InverteSentido(Sentido)
                                            End If
                                        ElseIf Origem = 3 Then
                                            If lstInners(i).config.leitor2 = 4 Then
                                                InverteSentido(Sentido)
                                            End If
                                        End If
                                        ' A function entry never raises RegistroOn. The keyed
                                        ' number must be at most 99: "150" shows the error
                                        ' message, while "7" shows Funcao 07, stores funcao = 7
                                        ' and starts the 8-second clear. Non-numeric text throws
                                        ' into the per-terminal Catch before the state is reset,
                                        ' so the terminal keeps polling in VerificarDados.
                                        If Sentido = TipoRegistroOnline.Funcao Then
                                            abort = True
                                            If Convert.ToUInt64(cartao.ToString) > 99 Then
                                                AcionarBipLongo(Integer.Parse(lstInners(i).codigo))
                                                msg = "     Funcao        incorreta   "
                                                EnviarMensagemTemporariaOnLine(Integer.Parse(lstInners(i).codigo), 0, msg, 3)
                                            Else
                                                AcionarBipCurto(Integer.Parse(lstInners(i).codigo))
                                                msg = "   Funcao  " & Convert.ToInt32(cartao.ToString).ToString("00") & "   "
                                                msg = msg & " Identifique-se "
                                                EnviarMensagemTemporariaOnLine(Integer.Parse(lstInners(i).codigo), 0, msg, 3)
                                                funcao = Convert.ToByte(cartao.ToString())
                                                tmrLIMPA.Interval = 8000
                                                tmrLIMPA.Start()
                                            End If
                                        ElseIf Sentido <> TipoRegistroOnline.Giro And Sentido <> TipoRegistroOnline.Funcao And master = False And Origem <> 1 Then
                                            If IsNumeric((lstInners(i).config.cracha_master)) AndAlso UInt64.Parse(cartao.ToString) = UInt64.Parse(lstInners(i).config.cracha_master) And lstInners(i).config.usar_master = 1 Then
                                                AcionarBipCurto(Integer.Parse(lstInners(i).codigo))
                                                msg = "Cracha Master   Liberado 5 segs"
                                                EnviarMensagemTemporariaOnLine(Integer.Parse(lstInners(i).codigo), 0, msg, 3)
                                                ' With master set, the next accepted reading within
                                                ' the window is raised normally with Master True,
                                                ' and a second master-card read is no longer
                                                ' intercepted but reported as an ordinary reading.
                                                master = True
                                                liberado = True
                                                tmrLIMPA.Interval = 8000
                                                tmrLIMPA.Enabled = True
                                            End If
                                        End If
                                        ' Only an unmapped complemento reaches here as Indefinido;
                                        ' function entries and master releases have their own
                                        ' Sentido and are filtered by abort and liberado instead.
                                        If Sentido = TipoRegistroOnline.Indefinido Then
                                            msg = "  Comando negado pelo servidor  "
                                            Rejeitar = True
                                        Else
                                            ' Only a plain reading is reported; funcao is passed
                                            ' as it stands, 255 when no function is pending, and
                                            ' Master reflects a release started by an earlier
                                            ' reading.
                                            If Not liberado And Not abort Then
                                                RaiseEvent RegistroOn(lstInners(i).codigo, cartao.ToString, Sentido, master, funcao, teclado) 'Sucesso!! gravar esse registro.. 
                                            End If
                                        End If
                                    End If
                                    ' Rejections show the message before the long beep; the
                                    ' function and master branches above beep and show their
                                    ' messages themselves and do not set Rejeitar.
                                    If Rejeitar Then
                                        EnviarMensagemTemporariaOnLine(Integer.Parse(lstInners(i).codigo), 0, msg, 3)
                                        AcionarBipLongo(Integer.Parse(lstInners(i).codigo))
                                    End If
                                    ' After any reading, accepted or not, the terminal goes back
                                    ' to re-send its input modes before it reads again.
                                    RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.ConfigurarFormasEntrada)
                                    estado(i) = EstadoOnline.ConfigurarFormasEntrada
                                Else
                                    ' While no data arrives the keep-alive runs at most once every
                                    ' 3 seconds per terminal; lastcheck starts when Iniciar began,
                                    ' and a failed PingOnLine sends the terminal through the whole
                                    ' setup sequence again from Conectar.
                                    If (Now - lastcheck(i)).TotalSeconds > 3 Then
                                        lastcheck(i) = Date.Now
                                        If PingOnLine(Integer.Parse(lstInners(i).codigo)) <> RET_COMANDO_OK Then
                                            RaiseEvent MudouEstado(lstInners(i).codigo, EstadoOnline.Conectar)
                                            estado(i) = EstadoOnline.Conectar
                                        End If
                                    End If
                                End If
                        End Select
                        Catch ex As Exception
                            Log.GravaLog(ex)
                        End Try
                    Next
                Loop
                ' Closes the shared port once the loop has ended after Parar.
                Desconectar()
            End If
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Answers a live reading on terminal Codigo. A denial beeps long and shows Mensagem. Otherwise
    ''' it beeps short, pulses the relays configured for the direction when acionar_reles_online is
    ''' set or else releases the turnstile for that direction, then shows Mensagem. Afterwards, even
    ''' after a logged exception, master and funcao are cleared and tmrLIMPA is stopped.
    ''' </summary>
    Public Sub Responder(Codigo As String, Mensagem As String, Saida As Boolean, Negado As Boolean, ComFuncao As Boolean)
        'envia resposta para o inner
        Try

            If Negado Then
                AcionarBipLongo(Integer.Parse(Codigo))
                EnviarMensagemTemporariaOnLine(Integer.Parse(Codigo), 0, Mensagem, 3)
            Else
                AcionarBipCurto(Integer.Parse(Codigo))
                If Saida = False Then
                    ' Looked up by codigo; for an unregistered code this is the all-default
                    ' config, which leads to the turnstile release below.
                    Dim config As sConfig = RetornaInner(Codigo).config
                    If config.acionar_reles_online = True Then
                        ' Relays fire unless the reading came with a function and the
                        ' configuration says not to act on functions: ComFuncao True with
                        ' nao_acionar_reles_funcao True skips both relays and does not fall back
                        ' to the turnstile.
                        If ComFuncao = False OrElse config.nao_acionar_reles_funcao = False Then
                            ' Value 1 fires in both directions, 2 only on entry and 3 only on
                            ' exit: with rele1 = 2 and rele2 = 3 an entry pulses relay 1 and an
                            ' exit pulses relay 2, and with both at 1 either direction pulses
                            ' both.
                            If config.rele1 = 1 Or config.rele1 = 2 Then 'entra
                                AcionarRele1(Integer.Parse(Codigo))
                            End If
                            If config.rele2 = 1 Or config.rele2 = 2 Then ' entra
                                AcionarRele2(Integer.Parse(Codigo))
                            End If
                        End If
                    Else
                        ' Without online relays the turnstile is released for entry instead,
                        ' whatever rele1 and rele2 hold.
                        LiberarCatracaEntrada(Integer.Parse(Codigo))
                    End If
                    config = Nothing
                Else
                    Dim config As sConfig = RetornaInner(Codigo).config
                    If config.acionar_reles_online = True Then
                        If ComFuncao = False OrElse config.nao_acionar_reles_funcao = False Then
                            If config.rele1 = 1 Or config.rele1 = 3 Then 'saida
                                AcionarRele1(Integer.Parse(Codigo))
                            End If
                            If config.rele2 = 1 Or config.rele2 = 3 Then ' saida
                                AcionarRele2(Integer.Parse(Codigo))
                            End If
                        End If
                    Else
                        ' Exit counterpart of the entry release; used when online relays are off.
                        LiberarCatracaSaida(Integer.Parse(Codigo))
                    End If
                    config = Nothing
                End If
                ' Accepted answers show the message after the relay or turnstile command, where a
                ' denial shows it after the long beep.
                EnviarMensagemTemporariaOnLine(Integer.Parse(Codigo), 0, Mensagem, 3)
            End If
        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
        ' Runs the clear handler directly so a pending master release or function number does not
        ' carry over to the next reading, then stops the timer so it does not fire again later.
        tmrLIMPA_Elapsed(Nothing, Nothing)
        tmrLIMPA.Stop()
    End Sub
    ''' <summary>
    ''' Only requests the stop; Iniciar sees it before the next terminal, leaves its loop and closes
    ''' the port.
    ''' </summary>
    Public Sub Parar()
        PararOnline = True
    End Sub


    ''' <summary>
    ''' Runs on a thread-pool thread when the timer fires and directly from Responder; it only
    ''' resets the two shared fields, and the sender and arguments are not used.
    ''' </summary>
    Private Sub tmrLIMPA_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrLIMPA.Elapsed
        master = False
        funcao = 255
    End Sub
    ''' <summary>
    ''' Selects the connection type, closes any open port, opens portacom and then pings terminal
    ''' codigo in a tight loop, returning True on the first OK. A failure to set the type or open
    ''' the port returns False at once without pinging.
    ''' </summary>
    Private Function Conectar(equip As sInner) As Boolean
        'tenta conectar ao equipamento
        Dim ret As Byte = DefinirTipoConexao(equip.tipo_comunicacao)
        If ret <> RET_COMANDO_OK Then
            Return False
        End If
        FecharPortaComunicacao()
        ret = AbrirPortaComunicacao(equip.portacom)
        If ret <> RET_COMANDO_OK Then
            Return False
        End If
        Dim inicio As Date = Now
        Dim decorrido As TimeSpan
        Do
            ret = Ping(Integer.Parse(equip.codigo))
            decorrido = Now - inicio
        Loop While decorrido.TotalSeconds <= TIME_OUT And ret <> RET_COMANDO_OK
        Return (ret = RET_COMANDO_OK)
    End Function
    Private Sub Desconectar()
        FecharPortaComunicacao()
    End Sub
    ''' <summary>
    ''' Sends one terminal's full configuration. Every setting is staged through setters that take
    ''' no terminal number and then sent with EnviarConfiguracoes, whose status is the return value.
    ''' Online picks online or offline mode, and DefinirCodigoEmpresa is staged only when
    ''' padrao_topdata is True.
    ''' </summary>
    Private Function Configurar(equip As sInner, Online As Boolean) As Boolean
        'configura o inner 
        'true= rendondo
        DefinirPadraoCartao(CByte(Not equip.config.padrao_topdata)) ' Padrao de cartao definido ?
        If Online = True Then 'Define o modo do inner   Online:= True  Offline:= False
            ConfigurarInnerOnLine()
        Else
            ConfigurarInnerOffLine()
        End If
        ' Ecoar is fixed at 0 here; the echo setting used in online mode comes from teclado in
        ' EnviarFormasEntradasOnLine and DefinirConfiguracaoTecladoOnLine instead.
        HabilitarTeclado(equip.config.teclado, 0) ' habilita teclado ou prox para ler cracha. "Sensor no aguarde" 
        ConfigurarAcionamento1(equip.config.rele1, equip.config.tempo_rele1) ' função do rele 1
        ConfigurarAcionamento2(equip.config.rele2, equip.config.tempo_rele2) ' função do rele 2
        ConfigurarTipoLeitor(equip.config.tipo_leitor) ' tipo de leitor= 3  =Cartão de proximidade HID BOTÃO AZUL
        ConfigurarLeitor1(equip.config.leitor1) ' função leitor 1
        ConfigurarLeitor2(equip.config.leitor2) ' função leitor 2
        DefinirTipoListaAcesso(equip.config.tipo_lista)
        DefinirQuantidadeDigitosCartao(equip.config.digitos)
        CartaoMasterLiberaAcesso(equip.config.usar_master)
        If equip.config.padrao_topdata = True Then
            DefinirCodigoEmpresa(equip.config.codigo_empresa)
        End If
        DefinirFuncaoDefaultLeitoresProximidade(equip.config.registro_proximidade)
        ConfigurarWiegandDoisLeitores(equip.config.dois_wiegand, equip.config.exibir_msg_leitor2)
        ' The master card text is sent whether or not usar_master is set; usar_master is staged
        ' separately through CartaoMasterLiberaAcesso.
        DefinirNumeroCartaoMaster(equip.config.cracha_master)
        Return (EnviarConfiguracoes(Integer.Parse(equip.codigo)) = RET_COMANDO_OK)
    End Function
    ''' <summary>
    ''' Drains the terminal's stored punches by calling ColetarBilhete until it no longer returns
    ''' OK, converts the ones with a direction code in range into sRegistro values and raises them
    ''' as one batch. It returns True even when nothing was read, which is what moves Iniciar on.
    ''' </summary>
    Private Function ColetarOff(equip As sInner) As Boolean
        Dim ret As Byte
        Dim Dia, mes, ano, hora, minuto As Byte
        Dim sentido As Byte
        Dim cracha As New StringBuilder
        Dim reg As sRegistro
        Dim lst As New List(Of sRegistro)
        'coleta registros offline
        DefinirPadraoCartao(CByte(Not equip.config.padrao_topdata)) ' Padrao de cartao definido ?
        DefinirQuantidadeDigitosCartao(equip.config.digitos)
        Do
            ' The same cracha buffer is reused across iterations and filled by the native call on
            ' each record.
            ret = ColetarBilhete(Integer.Parse(equip.codigo), sentido, Dia, mes, ano, hora, minuto, cracha)
            If ret = RET_COMANDO_OK Then
                ' Codes above 99 have 100 subtracted, so 110 is kept as 10 and 111 as 11; only
                ' codes below 12 are kept, and 11 alone marks an exit.
                If sentido > 99 Then
                    sentido = sentido - 100
                End If
                If sentido < 12 Then
                    reg = New sRegistro
                    ' Date.Parse reads the dd/MM/yy text with the current culture's rules, so
                    ' day-month order and two-digit year handling follow the machine's settings. A
                    ' text it cannot parse throws into Iniciar's per-terminal Catch, the records
                    ' already read in this pass are not raised, and the state stays at ColetarOff.
                    reg.data = Date.Parse(Dia.ToString("00") & "/" & mes.ToString("00") & "/" & ano.ToString("00"))
                    reg.hora = hora.ToString("00") & ":" & minuto.ToString("00")
                    ' Only the first 16 characters are kept. Card text shorter than 16 characters
                    ' is kept whole.
                    reg.cracha = cracha.ToString.Substring(0, Math.Min(16, cracha.Length))
                    reg.saida = sentido = 11
                    lst.Add(reg)
                    reg = Nothing
                End If
            End If
        Loop While ret = RET_COMANDO_OK
        ' No event is raised for an empty pass, so handlers never receive an empty list.
        If lst.Count > 0 Then
            RaiseEvent RegistrosOff(equip.codigo, lst)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Stages automatic online/offline switching: on_off with a timeout of 15, the offline inputs
    ''' with or without biometrics, the online keypad settings and the online input mode;
    ''' EnviarConfiguracoesMudancaAutomaticaOnLineOffLine then sends them and its status is the
    ''' result.
    ''' </summary>
    Private Function ConfigurarModoOnOff(equip As sInner) As Boolean
        HabilitarMudancaOnLineOffLine(equip.config.on_off, 15)
        If equip.config.usar_digitais Then
            ' With usar_digitais the biometric variant is used with Verificacao 1 and
            ' identificacao 0; otherwise the plain variant gets 0 for the turnstile input.
            DefinirEntradasMudancaOffLineComBiometria(equip.config.teclado, equip.config.leitor1, equip.config.leitor2, 1, 0)
        Else
            DefinirEntradasMudancaOffLine(equip.config.teclado, equip.config.leitor1, equip.config.leitor2, 0)
        End If
        ' Digits, echo, 10 and 17 match what Iniciar sends with EnviarFormasEntradasOnLine, so the
        ' online keypad behaves the same after an automatic switch back.
        DefinirConfiguracaoTecladoOnLine(equip.config.digitos, equip.config.teclado, 10, 17)
        DefinirEntradasMudancaOnLine(RetornaFormasEntradas(equip.config))
        Return (EnviarConfiguracoesMudancaAutomaticaOnLineOffLine(Integer.Parse(equip.codigo)) = RET_COMANDO_OK)
    End Function
    ''' <summary>
    ''' Encodes which inputs are enabled: teclado is tested for exactly 0 or 1, and each reader only
    ''' for zero or non-zero. Without digitais the codes run 1 to 7; with digitais they run 10 to
    ''' 14, with no code for reader 2 alone or keypad plus reader 2. Any other combination returns
    ''' 0, for example teclado = 2 or every input off.
    ''' </summary>
    Private Function RetornaFormasEntradas(Config As sConfig) As Byte
        'se funcao teclado =1 else =0
        'se valor de leitor <>0, conta e acrescentar 1 a 5 sendo 1 ao acrescentar 1 existes valor de leitor1 == teclado >0 else 1 
        'se valor de leitor2 <>0 adiciona 2 else adiciona 1
        Dim ret As Byte = 0
        If Config.teclado = 1 And Config.leitor1 = 0 And Config.leitor2 = 0 And Config.usar_digitais = False Then
            ret = 1 ' teclado
        ElseIf Config.teclado = 0 And Config.leitor1 <> 0 And Config.leitor2 = 0 And Config.usar_digitais = False Then
            ret = 2 'leitor 1
        ElseIf Config.teclado = 0 And Config.leitor1 = 0 And Config.leitor2 <> 0 And Config.usar_digitais = False Then
            ret = 3 'leitor2
        ElseIf Config.teclado = 1 And Config.leitor1 <> 0 And Config.leitor2 = 0 And Config.usar_digitais = False Then
            ret = 4 'teclado + leitor1 = 4
        ElseIf Config.teclado = 1 And Config.leitor1 = 0 And Config.leitor2 <> 0 And Config.usar_digitais = False Then
            ret = 5 ' teclado + leitor2 = 5
        ElseIf Config.teclado = 0 And Config.leitor1 <> 0 And Config.leitor2 <> 0 And Config.usar_digitais = False Then
            ret = 6 ' leitor1 + leitor2 = 6 
        ElseIf Config.teclado = 1 And Config.leitor1 <> 0 And Config.leitor2 <> 0 And Config.usar_digitais = False Then
            ' For example teclado 1, leitor1 3 and leitor2 1 without digitais gives 7; the same
            ' values with digitais give 14.
            ret = 7 'teclado + {leitor1 + leitor2} = 7
        ElseIf Config.teclado = 1 And Config.leitor1 = 0 And Config.leitor2 = 0 And Config.usar_digitais = True Then
            ret = 10 ' teclado
        ElseIf Config.teclado = 0 And Config.leitor1 <> 0 And Config.leitor2 = 0 And Config.usar_digitais = True Then
            ret = 11 'leitor 1
        ElseIf Config.teclado = 1 And Config.leitor1 <> 0 And Config.leitor2 = 0 And Config.usar_digitais = True Then
            ret = 12 ' teclado + leitor1
        ElseIf Config.teclado = 0 And Config.leitor1 <> 0 And Config.leitor2 <> 0 And Config.usar_digitais = True Then
            ret = 13 ' leitor1 + leitor2
        ElseIf Config.teclado = 1 And Config.leitor1 <> 0 And Config.leitor2 <> 0 And Config.usar_digitais = True Then
            ret = 14 'teclado + {leitor1 + leitor2}
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Swaps Entrada and Saida in place through the ByRef argument; Funcao, Giro and Indefinido
    ''' pass through unchanged.
    ''' </summary>
    Private Sub InverteSentido(ByRef Sentido As TipoRegistroOnline)
        If Sentido = TipoRegistroOnline.Entrada Then
            Sentido = TipoRegistroOnline.Saida
        ElseIf Sentido = TipoRegistroOnline.Saida Then
            Sentido = TipoRegistroOnline.Entrada
        End If
    End Sub
End Class
