' Holds the protocol constants, connection state and settings for one access-control device. It
' also converts between TiposDirecoes values and the one-letter direction codes the device uses,
' captures fingerprints through the Suprema scanner library and sends an erase-all-fingerprints
' command. The direction code for Ambos and Pergunta depends on the shared ModeloEquipamento
' field, so the encoding and decoding functions must both see the same model. The same model also
' decides which directions BuscarTiposDirecaoLeitorasModelo offers. Fingerprint capture keeps its
' scanner, manager and matcher objects only for the length of one call. It reports every problem
' through the returned TemplateScanner rather than by throwing.
Imports System.Drawing
Imports System.IO
Imports System.Media
Imports System.Net
Imports System.Net.Sockets
Imports Suprema
Imports System.ComponentModel
Imports System.Threading
Imports System.Collections.Generic

Partial Public Class HenryPrimmeAcesso

#Region "Campos"

    'Constantes Genéricas Específicas Protocolo
    Private Const PC_STARTER_BYTE As Byte = 2
    Private Const PC_ENDER_BYTE As Byte = 3
    Private Const PC_INDICE_MSG_SECULLUM As String = "66"
    Private Const PC_SEPARADOR_BYTE As Byte = 43    'byte 43 = "+" (simbolo de mais)

    'Constantes Comandos (chaves) de Envio de Informações para Equipamento (Biometria, Config, ...)
    Private Const PC_CMD_ENVIAR_CONFIG As String = "EC"
    ''' <summary>
    ''' Keys in this group begin with E and their counterparts in the next group begin with R, for
    ''' example EC/RC for configuration and ED/RD for biometry; ApagarDigitaisTodas also uses ED.
    ''' </summary>
    Private Const PC_CMD_ENVIAR_EMPREGADOR As String = "EE"
    Private Const PC_CMD_ENVIAR_USUARIO As String = "EU"
    Private Const PC_CMD_ENVIAR_CARTAO As String = "ECAR"
    Private Const PC_CMD_ENVIAR_HORARIO As String = "EHOR"
    Private Const PC_CMD_ENVIAR_PERIODO As String = "EPER"
    Private Const PC_CMD_ENVIAR_MENSAGEM As String = "EMSG"
    Private Const PC_CMD_ENVIAR_DATA_HORA As String = "EH"
    Private Const PC_CMD_ENVIAR_REGISTROS_COLETADOS As String = "ER"
    Private Const PC_CMD_ENVIAR_BIOMETRIA As String = "ED"

    'Constantes Comandos (chaves) de Coleta de Informações do Equipamento
    Private Const PC_CMD_RECEBER_CONFIG As String = "RC"
    Private Const PC_CMD_RECEBER_EMPREGADOR As String = "RE"
    Private Const PC_CMD_RECEBER_CARTAO As String = "RCAR"
    Private Const PC_CMD_RECEBER_USUARIO As String = "RU"
    Private Const PC_CMD_RECEBER_STATUS As String = "RQ"
    Private Const PC_CMD_RECEBER_DATA_HORA As String = "RH"
    Private Const PC_CMD_RECEBER_REGISTROS As String = "RR"
    Private Const PC_CMD_RECEBER_MENSAGEM As String = "RMSG"
    Private Const PC_CMD_RECEBER_BIOMETRIA As String = "RD"

    'Evento de Online do Equipamento
    Private Const PC_CMD_EVENTO_ONLINE As String = "REON"

    'Constantes Configuração de Equipamento
    Private Const PC_CONFIG_NR_EQUIP As String = "NR_EQUIP"
    Private Const PC_CONFIG_MSG_DISPLAY As String = "MSG_DISPLAY"
    Private Const PC_CONFIG_BEEP_TECLADO As String = "BEEP_TECLADO"
    Private Const PC_CONFIG_VOLUME As String = "VOLUME"
    Private Const PC_CONFIG_GER_INTELIGENTE As String = "GER_INTELIGENTE"
    Private Const PC_CONFIG_SENHA_MENU As String = "SENHA_MENU"
    Private Const PC_CONFIG_LAYOUT_TECLADO_USB As String = "LAYOUT_TECLADO_USB"
    Private Const PC_CONFIG_LEITOR_VER_DIG As String = "LEITOR_VER_DIG"
    Private Const PC_CONFIG_MODELO As String = "MODELO"
    Private Const PC_CONFIG_LEITOR_CARTAO As String = "LEITOR_CARTAO"
    Private Const PC_CONFIG_VERSAO_PRODUTO As String = "VERSAO_PRODUTO"
    Private Const PC_CONFIG_VERSAO_PROTOCOLO As String = "VERSAO_PROTOCOLO"
    Private Const PC_CONFIG_MODO_CADASTRO As String = "MODO_CADASTRO"
    Private Const PC_CONFIG_TIPO_VALIDA As String = "TIPO_VALIDA"
    Private Const PC_CONFIG_ARMAZENA_REGISTRO As String = "ARMAZENA_REGISTRO"
    Private Const PC_CONFIG_VALIDACAO_OFF As String = "VALIDACAO_OFF"
    Private Const PC_CONFIG_TIMEOUT_ON As String = "TIMEOUT_ON"
    ''' <summary>
    ''' The constant name and its key text differ here (LATENCIA versus ESPERA_OFF), as they do for
    ''' PC_CONFIG_DSP_MODO_RAPIDO; the string value, not the constant name, is the key text.
    ''' </summary>
    Private Const PC_CONFIG_LATENCIA_OFF As String = "ESPERA_OFF"
    Private Const PC_CONFIG_TEMPO_PASSBACK As String = "TEMPO_PASSBACK"
    Private Const PC_CONFIG_DIRECAO_PASSBACK As String = "DIRECAO_PASSBACK"
    Private Const PC_CONFIG_VERIF_VALIDADE As String = "VERIF_VALIDADE"
    Private Const PC_CONFIG_VERIF_HORARIO As String = "VERIF_HORARIO"
    Private Const PC_CONFIG_GRAVACAO_CICLICA As String = "GRAVACAO_CICLICA"
    Private Const PC_CONFIG_ACESSO_USUARIO As String = "ACESSO_USUARIO"
    Private Const PC_CONFIG_ATIVA_MASTER As String = "ATIVA_MASTER"
    Private Const PC_CONFIG_IP As String = "IP"
    Private Const PC_CONFIG_MASC_SUBREDE As String = "MASC_SUBREDE"
    Private Const PC_CONFIG_DNS As String = "DNS"
    Private Const PC_CONFIG_GATEWAY As String = "GATEWAY"
    Private Const PC_CONFIG_MAC As String = "MAC"
    Private Const PC_CONFIG_PORTA_TCP As String = "PORTA_TCP"
    Private Const PC_CONFIG_VEL_SERIAL As String = "VEL_SERIAL"
    Private Const PC_CONFIG_TIPO_COM As String = "TIPO_COM"
    Private Const PC_CONFIG_CON_SEGURA As String = "CON_SEGURA"
    Private Const PC_CONFIG_IP_CON_SEGURA As String = "IP_CON_SEGURA"
    Private Const PC_CONFIG_CRIPTO_EN As String = "CRIPTO_EN"
    Private Const PC_CONFIG_CRIPTO_KEY As String = "CRIPTO_KEY"
    Private Const PC_CONFIG_DHCP As String = "DHCP"
    Private Const PC_CONFIG_DSP_SENSIBILIDADE As String = "DSP_SENSIBILIDADE"
    Private Const PC_CONFIG_DSP_SEGURANCA As String = "DSP_SEGURANCA"
    Private Const PC_CONFIG_DSP_QLDE_IMG As String = "DSP_QLDE_IMG"
    Private Const PC_CONFIG_DSP_MODO_RAPIDO As String = "MODO_RAPIDO"
    Private Const PC_CONFIG_MIN_BIO_QUALITY As String = "MIN_BIO_QUALITY"
    Private Const PC_CONFIG_AUTO_ON As String = "AUTO_ON"
    Private Const PC_CONFIG_1N As String = "1:N"
    Private Const PC_CONFIG_LUMINOSIDADE As String = "LUMINOSIDADE"
    Private Const PC_CONFIG_LEITOR_1 As String = "LEITOR_1"
    Private Const PC_CONFIG_LEITOR_2 As String = "LEITOR_2"
    Private Const PC_CONFIG_LEITOR_3 As String = "LEITOR_3"
    Private Const PC_CONFIG_LEITOR_4 As String = "LEITOR_4"
    Private Const PC_CONFIG_LEITOR_5 As String = "LEITOR_5"
    Private Const PC_CONFIG_TECLADO As String = "TECLADO"
    Private Const PC_CONFIG_ENTRADA_DIGITAL1 As String = "ENTRADA_DIGITAL1"
    Private Const PC_CONFIG_ENTRADA_DIGITAL2 As String = "ENTRADA_DIGITAL2"
    Private Const PC_CONFIG_ENTRADA_DIGITAL3 As String = "ENTRADA_DIGITAL3"
    Private Const PC_CONFIG_ENTRADA_DIGITAL4 As String = "ENTRADA_DIGITAL4"
    Private Const PC_CONFIG_RELE1 As String = "RELE1"
    Private Const PC_CONFIG_RELE2 As String = "RELE2"
    Private Const PC_CONFIG_RELE3 As String = "RELE3"
    Private Const PC_CONFIG_TAMPER_EXTERNO As String = "TAMPER_EXTERNO"

    'Constantes Setores de Status 
    Private Const PC_STATUS_DIGITAIS As String = "D"
    Private Const PC_STATUS_USUARIOS As String = "U"
    Private Const PC_STATUS_REGISTROS As String = "R"
    Private Const PC_STATUS_CARTOES As String = "C"
    ''' <summary>
    ''' Unlike the one-letter sector codes above it, the blocked-status key has two characters.
    ''' </summary>
    Private Const PC_STATUS_BLOQUEADO As String = "TP"

    'Constantes Campos Vazios
    Private Const PC_ERRO_VAZIO As String = "00"

    'Constante de Quantidade de Registros Coletados Por Pacote
    Private Const QTDE_REGISTROS_PACOTE As Byte = 50
    Private Const QTDE_REGISTROS_PACOTE_ARGOS As Byte = 20
    ''' <summary>
    ''' Same value as UF_TEMPLATE_SIZE below, but the capture code sizes its buffer from
    ''' UF_TEMPLATE_SIZE, not from this constant.
    ''' </summary>
    Private Const TAMANHO_TEMPLATE As Int32 = 384

    'Constante da divisão de pacotes no envio
    Private Const DIVISAO_PACOTE_ENVIO_PRIMME As Integer = 50
    Private Const DIVISAO_PACOTE_ENVIO_ARGOS As Integer = 10
    Private Const DIVISAO_PACOTE_ENVIO_PRIMMESF As Integer = 5
    Private Const DIVISAO_PACOTE_ENVIO_3G_GPRS As Integer = 5

    'Constantes para ping
    Private Const PING_N_VEZES As Integer = 3
    Private Const PING_TIMEOUT As Integer = 1000
    Private Const PING_INTERVALO_ONLINE As Integer = 3

    Private Const QUANTIDADE_REFERENCIA As Integer = 1

    'Constantes Referentes ao InnerProtocol (Campos Fixos)
    Public Const N_TENTATIVAS As Integer = 3

    'Campo Membro
    Private myREMOTE_IP As String
    ''' <summary>
    ''' Port 3000 and timeout 20 are the values in effect until PortaRemota or TimeoutConexao is
    ''' set; myREMOTE_IP has no default and stays Nothing until IPRemoto is set.
    ''' </summary>
    Private myREMOTE_PORT As UShort = 3000
    Private myTIMEOUT As Double = 20
    Private myUltimoCodigoErro As String
    Private myLISTENER As TcpListener
    Private myCLIENT As TcpClient
    Private mySTREAM As NetworkStream
    Private myWRITER As StreamWriter
    Private IsConnected As Boolean
    ''' <summary>
    ''' Created as an empty list, so it is never Nothing when first used.
    ''' </summary>
    Private _registrosOffline As New List(Of stuDADOSOFFLINE)
    Private _op_cancelada As Boolean
    ''' <summary>
    ''' Both messages are built once, in the constructor, from translated words.
    ''' </summary>
    Private MSG_LIBERADO As String
    Private MSG_NEGADO As String
    Private _salvarEmArquivo As Boolean
    Private _caminhoArquivo As String
    ''' <summary>
    ''' Shared, so there is one value for every instance of the class. Both direction-mapping
    ''' functions read it, so it must hold the model of the device in use before they are called,
    ''' and a change made for one device applies to all instances.
    ''' </summary>
    Private Shared ModeloEquipamento As TiposModelo

    ''' <summary>
    ''' These three library objects live only during CapturaScannerSuprema: they are created at its
    ''' start when Nothing and set back to Nothing before it returns.
    ''' </summary>
    Private mHamSuprema As Suprema.UFScanner
    Private manSuprema As Suprema.UFScannerManager = Nothing

    Private mMatcher As UFMatcher
    ''' <summary>
    ''' CapturaScannerSuprema uses this value to size the template buffer, with indexes 0 to 383.
    ''' </summary>
    Public Const UF_TEMPLATE_SIZE As Int32 = 384

    Private _quantidadeRegistrosJaRecebidos As Integer

#End Region

#Region "Eventos"

    Public Event Mensagem As MensagemEventHandler
    Public Event ExistemRegistrosOffline As ExistemRegistrosOfflineEventHandler
    Public Event GerouException As GerouExceptionEventHandler
    Public Event FuncionarioNaoEncontrado As FuncionarioNaoEncontradoEventHandler

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Porta Remota - Informa em qual porta será feita a conexão com o equipamento
    ''' pode localizado em Janela de Configurações de Acesso - Monitoração
    ''' </summary>
    ''' <value>Porta Remota</value>
    Public Property PortaRemota() As UShort
        Get
            PortaRemota = myREMOTE_PORT
        End Get
        Set(ByVal value As UShort)
            myREMOTE_PORT = value
        End Set
    End Property

    ''' <summary>
    ''' Propriedade de Timeout
    ''' Local: Janela de Configuração de Acesso - Monitoração
    ''' </summary>
    ''' <value>Valor do Timeout</value>
    Public Property TimeoutConexao() As Double
        Get
            TimeoutConexao = myTIMEOUT
        End Get
        Set(ByVal value As Double)
            myTIMEOUT = value
        End Set
    End Property

    ''' <summary>
    ''' Propriedade IPRemoto que representa o ponto de conexão com o equipamento
    ''' Os dados podem ser obtidos pela Janela de Configuração de Acesso - Monitoração
    ''' </summary>
    ''' <value>Endereçamento IP</value>
    Public Property IPRemoto() As String
        Get
            IPRemoto = myREMOTE_IP
        End Get
        Set(ByVal value As String)
            myREMOTE_IP = value
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que representa o caminho onde será salvo as linhas do protocolo Primme.
    ''' Esta propriedade é util na análise de erros provenientes da comunicação
    ''' </summary>
    ''' <value>caminho do Arquivo</value>
    Public Property CaminhoArquivo() As String
        Get
            CaminhoArquivo = _caminhoArquivo
        End Get
        Set(ByVal value As String)
            _caminhoArquivo = value
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que representa uma flag da ativação da característica de gerar um arquivo com
    ''' as linhas do protocolo Primme. True para Ativar e False para desativar. A pasta onde deve
    ''' ser gerado o arquivo está localizado na propriedade CaminhoArquivo
    ''' Esta propriedade é util na análise de erros provenientes da comunicação
    ''' </summary>
    ''' <value>Flag ativando</value>
    Public Property SalvarEmArquivo() As Boolean
        Get
            SalvarEmArquivo = _salvarEmArquivo
        End Get
        Set(ByVal value As Boolean)
            _salvarEmArquivo = value
        End Set
    End Property

#End Region

#Region "Metodos Privados"


    ''' <summary>
    ''' Maps a direction to its one-letter device code. With PRIMMELITE, Ambos gives "L" and
    ''' Pergunta gives "A"; with any other model, Ambos gives "A" and Pergunta gives "P". A value
    ''' outside the listed cases yields an empty string.
    ''' </summary>
    Private Shared Function RetornarSentidoLeitora(ByVal direcao As TiposDirecoes) As String
        Dim resultado As String = ""

        Select Case direcao
            Case TiposDirecoes.Entrada
                resultado &= "E"
            Case TiposDirecoes.Saida
                resultado &= "S"
            Case TiposDirecoes.Bloqueado
                resultado &= "B"
            Case TiposDirecoes.Ambos
                ' "A" means Pergunta on PRIMMELITE but Ambos elsewhere, so text built here must be
                ' read back under the same ModeloEquipamento.
                If ModeloEquipamento = TiposModelo.PRIMMELITE Then
                    resultado &= "L"
                Else
                    resultado &= "A"
                End If
            Case TiposDirecoes.Automatico
                resultado &= "U"
            Case TiposDirecoes.Pergunta
                If ModeloEquipamento = TiposModelo.PRIMMELITE Then
                    resultado &= "A"
                Else
                    resultado &= "P"
                End If

            Case TiposDirecoes.EntradaSaida
                resultado &= "N"
            Case TiposDirecoes.SaidaEntrada
                resultado &= "I"
        End Select

        Return resultado
    End Function

    ''' <summary>
    ''' Inverse of RetornarSentidoLeitora under the same model rule, so a round trip gives back the
    ''' original direction. For example, with PRIMMELITE, Pergunta becomes "A" and comes back as
    ''' Pergunta, and Ambos becomes "L" and comes back as Ambos. "L" and "P" are decoded the same
    ''' way for every model. A letter with no case reaches End Function without a Return and yields
    ''' the default value of TiposDirecoes.
    ''' </summary>
    Private Shared Function RetornarSentidoRespostaEquipamento(ByVal sentido As String) As TiposDirecoes

        Select Case sentido
            Case "E"
                Return TiposDirecoes.Entrada
            Case "S"
                Return TiposDirecoes.Saida
            Case "B"
                Return TiposDirecoes.Bloqueado
            Case "A"
                If ModeloEquipamento = TiposModelo.PRIMMELITE Then
                    Return TiposDirecoes.Pergunta
                Else
                    Return TiposDirecoes.Ambos
                End If
            Case "L"
                Return TiposDirecoes.Ambos
            Case "P"
                Return TiposDirecoes.Pergunta
            Case "U"
                Return TiposDirecoes.Automatico
            Case "N"
                Return TiposDirecoes.EntradaSaida
            Case "I"
                Return TiposDirecoes.SaidaEntrada
        End Select

    End Function

    ''' <summary>
    ''' Starts from the full list and removes the directions the given model does not offer.
    ''' PRIMMESF loses only Pergunta. PRIMMELITE keeps Pergunta but loses EntradaSaida and
    ''' SaidaEntrada. ARGOS loses Pergunta, Automatico, EntradaSaida and SaidaEntrada.
    ''' Dictionary.Remove returns False for a missing key, so these removals never throw.
    ''' </summary>
    Public Function BuscarTiposDirecaoLeitorasModelo(ByVal modelo As TiposModelo) As Dictionary(Of TiposDirecoes, String)
        ' A fresh dictionary is built on every call, so the removals below do not affect other
        ' callers.
        Dim lista As Dictionary(Of TiposDirecoes, String) = BuscarTiposDirecaoLeitoras()

        If modelo <> TiposModelo.PRIMMELITE Then
            lista.Remove(TiposDirecoes.Pergunta)
        End If

        If modelo = TiposModelo.ARGOS Then
            lista.Remove(TiposDirecoes.Automatico)
        End If

        If modelo <> TiposModelo.PRIMMESF Then
            lista.Remove(TiposDirecoes.EntradaSaida)
            lista.Remove(TiposDirecoes.SaidaEntrada)
        End If

        Return lista

    End Function

    ''' <summary>
    ''' Adds one entry per TiposDirecoes member, in Enum.GetValues order. A member that
    ''' BuscarDescricaoTipoDirecao does not cover still gets an entry, with an empty-string
    ''' description.
    ''' </summary>
    Public Function BuscarTiposDirecaoLeitoras() As Dictionary(Of TiposDirecoes, String)
        Dim lista As New Dictionary(Of TiposDirecoes, String)

        For Each tipo As TiposDirecoes In System.Enum.GetValues(GetType(TiposDirecoes))
            lista.Add(tipo, BuscarDescricaoTipoDirecao(tipo))
        Next

        Return lista

    End Function

    Private Function BuscarDescricaoTipoDirecao(ByVal tipoDirecao As TiposDirecoes) As String
        Dim resultado As String = String.Empty

        Select Case tipoDirecao
            Case TiposDirecoes.Ambos
                resultado = Traducao.TraduzPalavra("Ambos os lados", False, False)
            Case TiposDirecoes.Automatico
                resultado = Traducao.TraduzPalavra("Automático", False, False)
            Case TiposDirecoes.Bloqueado
                resultado = Traducao.TraduzPalavra("Bloqueado", False, False)
            Case TiposDirecoes.Entrada
                resultado = Traducao.TraduzPalavra("Entrada", False, False)
            Case TiposDirecoes.Saida
                resultado = Traducao.TraduzPalavra("Saída", False, False)
            Case TiposDirecoes.Pergunta
                resultado = Traducao.TraduzPalavra("Pergunta E/S", False, False)
            Case TiposDirecoes.EntradaSaida
                ' The combined directions reuse the single-word translations joined by "/", in the
                ' same order as the member name, so SaidaEntrada shows the translated "Saída",
                ' then "/", then the translated "Entrada".
                resultado = Traducao.TraduzPalavra("Entrada", False, False) & "/" & Traducao.TraduzPalavra("Saída", False, False)
            Case TiposDirecoes.SaidaEntrada
                resultado = Traducao.TraduzPalavra("Saída", False, False) & "/" & Traducao.TraduzPalavra("Entrada", False, False)
        End Select

        Return resultado
    End Function
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Construtor 
    ''' </summary>
    Public Sub New()
        ' Uppercasing happens after translation, so translated text is uppercased too. Both texts
        ' are passed with width 16 to CentralizaTexto and translated only once, so a language
        ' change after construction does not reach them.
        MSG_NEGADO = CentralizaTexto(Traducao.TraduzPalavra("ACESSO", False, False).ToUpper() & "  " & Traducao.TraduzPalavra("NEGADO", False, False).ToUpper(), 16)
        MSG_LIBERADO = CentralizaTexto("** " & Traducao.TraduzPalavra("LIBERADO", False, False).ToUpper() & " **", 16)
    End Sub
#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Only sets _op_cancelada; nothing here closes the connection or interrupts a call already in
    ''' progress.
    ''' </summary>
    Public Sub AbortaOperacaoCorrente()
        Me._op_cancelada = True
    End Sub

    ''' <summary>
    ''' Passes minimum quality 0 and no core detection. The quality check then cannot fail for a
    ''' non-negative quality, so only a failed capture, a failed extraction or a template mismatch
    ''' marks a failure.
    ''' </summary>
    Public Function CapturaScannerSuprema(Optional ByVal templateComparar() As Byte = Nothing) As TemplateScanner
        Return CapturaScannerSuprema(0, False, templateComparar)
    End Function

    ''' <summary>
    ''' Captures one image from the first scanner found and extracts a template and its quality. It
    ''' then applies the checks in a fixed order: the -351 code, a missing template, quality below
    ''' qualidadeMinima, then a match against templateComparar. The first check that applies sets
    ''' Falha and a translated message. Failures are never thrown, so callers must read Falha.
    ''' </summary>
    Public Function CapturaScannerSuprema(ByVal qualidadeMinima As Integer, ByVal detectarCentro As Boolean, Optional ByVal templateComparar() As Byte = Nothing) As TemplateScanner
        Dim template As New TemplateScanner
        Dim ImageBuffer As Bitmap = Nothing
        Dim bufferLen As Integer

        Try
            ' The fields are cleared at the end of every call, so in practice a new manager and
            ' matcher are created each time. The manager is given no synchronizing object.
            If manSuprema Is Nothing Then manSuprema = New UFScannerManager(CType(Nothing, ISynchronizeInvoke))
            If mMatcher Is Nothing Then mMatcher = New UFMatcher

            ' Init returning 0 counts as success. Only scanner index 0 is used even when several
            ' are attached, and with none attached the Else branch reports an initialization
            ' failure.
            If manSuprema.Init() = 0 And manSuprema.Scanners.Count <> 0 Then
                mHamSuprema = manSuprema.Scanners(0)

                mHamSuprema.ClearCaptureImageBuffer()
                mHamSuprema.nTemplateType = 2001
                ' Core detection comes from the caller; when it is on, the capture can return
                ' -351, which is handled below.
                mHamSuprema.DetectCore = detectarCentro

                ' retornoScan first holds the capture result; after a successful capture it is
                ' overwritten by the extraction result, so the checks below see whichever step ran
                ' last.
                Dim retornoScan As Integer = mHamSuprema.CaptureSingleImage()

                If retornoScan = 0 Then
                    ' The 384-byte buffer is allocated only after a successful capture. Extract
                    ' fills it and also writes bufferLen and template.Qualidade.
                    ReDim template.Template(UF_TEMPLATE_SIZE - 1)
                    retornoScan = mHamSuprema.Extract(template.Template, bufferLen, template.Qualidade)

                    If retornoScan = 0 Then
                        ' Runs only when both capture and extraction returned 0; bufferLen is
                        ' reused here for the image call.
                        mHamSuprema.GetCaptureImageBuffer(ImageBuffer, bufferLen)
                        template.Imagem = ImageBuffer
                    Else
                        ' Clearing the template makes the second check below report the extraction
                        ' failure.
                        template.Template = Nothing
                    End If
                End If

                ' This test comes first, so the specific finger-centre message takes precedence
                ' over the generic capture error. A -351 from either capture or extraction lands
                ' here, even though a failed extraction has also cleared the template.
                If retornoScan = -351 Then
                    template.Falha = True
                    template.MensagemFalha = Traducao.TraduzPalavra("O centro do dedo não foi detectado na imagem. Por favor, tente posicionar o dedo no centro do scanner", False, False)
                ElseIf template.Template Is Nothing Then
                    template.Falha = True
                    template.MensagemFalha = Traducao.TraduzPalavra("Houve um erro ao capturar a digital", False, False)
                ElseIf template.Qualidade < qualidadeMinima Then
                    template.Falha = True
                    template.MensagemFalha = Traducao.TraduzPalavra("A imagem capturada não é de boa qualidade. Por favor, tente posicionar o dedo no centro do scanner", False, False)
                ElseIf Not IsNothing(templateComparar) Then
                    Dim digitaisConferem As Boolean
                    ' digitaisConferem stays False when the two templates do not match, and that
                    ' becomes a failure.
                    mMatcher.Verify(templateComparar, templateComparar.Length, template.Template, template.Template.Length, digitaisConferem)

                    If digitaisConferem = False Then
                        template.Falha = True
                        template.MensagemFalha = Traducao.TraduzPalavra("Digital não é semelhante à última informada", False, False)
                    End If
                End If

                ' Runs whichever check failed, as long as Init succeeded; when Init fails, the
                ' Else branch does not call Uninit.
                mHamSuprema.ClearCaptureImageBuffer()
                manSuprema.Uninit()
            Else
                template.Falha = True
                template.MensagemFalha = Traducao.TraduzPalavra("Não foi possível inicializar comunicação com o scanner", False, False)
            End If
        Catch ex As Exception
            template.Falha = True
            template.MensagemFalha = Traducao.TraduzPalavra("Houve um erro inesperado", False, False) & " " & Traducao.TraduzPalavra("ao comunicar com o scanner", False, False)

            ' Wrapped in its own Try so that a second error, including manSuprema still being
            ' Nothing, does not escape and the failure result is still returned.
            Try : manSuprema.Uninit() : Catch exUninit As Exception : End Try
        End Try

        Try
            ' Clearing these fields leaves no library object alive between calls and forces their
            ' re-creation at the start of the next call.
            mMatcher = Nothing
            manSuprema = Nothing
            mHamSuprema = Nothing
        Catch ex As Exception

        End Try

        ' Forces a full collection before returning; the template is returned on every path, with
        ' Falha telling success from failure.
        GC.Collect()
        Return template
    End Function

    ''' <summary>
    ''' Sends the biometry key ED through EnviaComandoPadrao with the argument "C", an empty
    ''' sDadosLeitura, True and PC_ERRO_VAZIO. The response returned is exactly the one that method
    ''' produces.
    ''' </summary>
    Public Function ApagarDigitaisTodas(ByRef DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE
        Dim DadosLeitura As New sDadosLeitura
        Return EnviaComandoPadrao(DadosEquip, "C", PC_CMD_ENVIAR_BIOMETRIA, DadosLeitura, True, PC_ERRO_VAZIO)
    End Function


#End Region

End Class
