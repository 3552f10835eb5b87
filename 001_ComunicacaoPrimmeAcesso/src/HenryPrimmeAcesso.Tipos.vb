' Declares the nested enums and structures that the rest of the partial class uses to carry data:
' stored access records and the result of processing them, registered equipment settings, a single
' access event, the device configuration block, date and daylight-saving ranges, schedules with
' their periods, and users with their cards. All of them are plain field containers with no
' behaviour, so every rule about valid values lives in the code that fills or reads them. The
' structures are value types, so assigning one to another variable or passing it ByVal copies
' every field, including nested structures such as a user's card.
Imports System.Net.Sockets
Imports Galnelia.DBA

Partial Public Class HenryPrimmeAcesso

    ''' <summary>
    ''' Byte-backed so each kind of access fits in one byte; Registro is 0, which is also the value
    ''' an unset field of this type holds.
    ''' </summary>
    Public Enum TiposRegistroAcesso As Byte
        Registro = 0
        Entrada = 1
        Saida = 2
    End Enum

    Public Enum TiposPerifericos As Byte
        NaoInformado = 0
        Teclado = 1
        Barras = 2
        Proximidade = 3
        Mifare = 4
        Biometria = 5
        Outros = 6
        Todos = 255
    End Enum

    ''' <summary>
    ''' One access record kept for later processing. Date and time are split: Data is a Date while
    ''' Hora is text, so the time format is whatever string the filling code writes.
    ''' </summary>
    Public Structure stuDADOSOFFLINE

        Public Matricula As String
        Public Data As Date
        Public Hora As String
        Public EquipamentoID As Integer
        Public EquipamentoCodigo As String
        Public TipoRegistro As TiposRegistroAcesso
        Public Funcao As Integer
        ''' <summary>
        ''' Both flags start as False in a new instance, so a record reads as allowed and
        ''' unconfirmed until they are set.
        ''' </summary>
        Public Negado As Boolean
        Public Confirmado As Boolean
        Public TipoPeriferico As TiposPerifericos

    End Structure

    ''' <summary>
    ''' Numeric fields default to 0 and String fields to Nothing, so a partly filled instance has
    ''' Nothing rather than empty text in Codigo, IP or Config.
    ''' </summary>
    Public Structure stuEQUIPAMENTO
        Public ID As Integer
        Public Codigo As String
        Public Descricao As String
        Public Tipo As Byte
        Public Online As Boolean
        Public Velocidade As Integer
        Public PortaCOM As Short
        Public TipoComunicacao As TiposComunicacao
        Public IP As String
        Public TempoAcionamento As Integer
        Public Catraca As Boolean
        Public LadoAutomatico As Boolean
        Public ControlarGiro As Boolean
        Public SolicitarSenha As Boolean
        Public Config As String
        Public ControlarUrna As Boolean
        Public DesativarVisitantes As Boolean
        Public UsarDescriptografia As Boolean
        Public ControlarEstacionamento As Boolean
        Public ControlarClaviculario As Boolean
        Public VersaoEpron As Integer
        Public TempoMsg As Integer
        Public RevistaAcessos As Integer
        Public AmbienteID As Integer
        Public ControladorID As Integer
        Public ControlarRefeitorio As Boolean
    End Structure

    Public Structure sDadosEmpregador

        Public Nome As String
        Public Documento As String
        Public Local As String

    End Structure


    ''' <summary>
    ''' When ErroComunicacao is True, MensagemErro carries the text; RegistrosProcessados counts the
    ''' records handled.
    ''' </summary>
    Public Structure stuRESPOSTA_OFFLINE
        Public ErroComunicacao As Boolean
        Public MensagemErro As String
        Public RegistrosProcessados As Integer
    End Structure


    ''' <summary>
    ''' Exit versus entry is a Boolean here rather than a TiposRegistroAcesso value.
    ''' </summary>
    Public Structure sAcessoOnline
        Public Matricula As String
        Public DataHora As Date
        Public EhSaida As Boolean
        Public EhMaster As Boolean
        Public Periferico As TiposPerifericos
        Public EquipamentoID As Integer
    End Structure

    Public Enum TiposValidacoes As Byte
        Offline = 0
        Online = 1
        OnOff = 2
        ModoAcessoProx = 3
    End Enum


    Public Enum TiposStatus As Byte
        QtdeDigitais = 0
        QtdeUsuarios = 1
        QtdeRegistrosTotais = 2
        QtdeRegistrosNaoColetados = 3
        QtdeCartoesCadastrados = 4
        EquipamentoBloqueado = 5
        EntradasSaidas = 6
    End Enum

    ''' <summary>
    ''' Full device configuration. LatenciaOff and PortaTCP are UInt16 (0 to 65535) and
    ''' TempoPassBack is UInt32, so assigning a negative or too large value raises an
    ''' OverflowException during conversion.
    ''' </summary>
    Public Structure sDadosConfigs
        Public NumeroEquipamento As Byte
        Public MensagemDisplay As String
        Public BeepTeclado As Boolean
        Public Volume As Byte
        Public GerenciamentoInteligente As Boolean
        Public SenhaMenu As String
        Public LayoutTeclado As ConfiguracoesLayoutTeclado
        Public LeitorVerificaBiometria As Boolean
        Public Modelo As TiposModelo
        Public LeitorCartao As ConfiguracoesLeitores
        Public VersaoProduto As String
        Public VersaoProtocolo As String
        Public CadastroAutomatico As Boolean
        Public TipoValida As TiposValidacoes
        Public RegistrosGravados As TiposGravacaoRegistro
        Public ValidacaoOff As Boolean
        Public TimeoutOn As Integer
        Public LatenciaOff As UInt16
        Public TempoPassBack As UInt32
        Public DirecaoPassBack As Boolean
        Public VerificaValidade As Boolean
        Public VerificaHorarios As Boolean
        Public GravacaoCiclica As Boolean
        Public AcessoUsuario As TipoAcessoUsuario
        Public AtivaMaster As Boolean
        Public IP As String
        Public MascaraSubRede As String
        Public DNS As String
        Public GateWay As String
        Public MAC As String
        Public PortaTCP As UInt16
        Public VelocidadeSerial As Integer
        Public TipoComunicacao As TiposComunicacao
        Public ConexaoSegura As Boolean
        Public IPConexaoSegura As String
        Public CriptografiaAtivida As Boolean
        Public CriptografiaChave As String
        Public DHCP As Boolean
        Public DesativarICMP As Boolean
        Public DSPSensibilidade As Byte
        Public DSPSeguranca As Byte
        Public DSPQualidadeImagem As Byte
        Public DSPModoRapido As Byte
        Public QualidadeMinimaCadastro As Byte
        Public AutoOn As Boolean
        Public Bio1N As Boolean
        Public Luminosidade As TiposLuminosidade
        Public Leitor1 As sConfigLeitor
        Public Leitor2 As sConfigLeitor
        Public LeitorBiometria As sConfigLeitorBio
        Public LeitorExterno As sConfigLeitor
        Public Leitor5 As sConfigLeitor
        Public DirecaoTeclado As sConfigDirecaoTeclado
        Public ConfigEntradaDigital1 As sConfigEntradaDig
        Public ConfigEntradaDigital2 As sConfigEntradaDig
        Public ConfigEntradaDigital3 As sConfigEntradaDig
        Public ConfigEntradaDigital4 As sConfigEntradaDig
        Public Rele1 As sConfigRele
        Public Rele2 As sConfigRele
        Public Rele3 As sConfigRele
        Public TamperExterno As ConfiguracoesTamper
        Public HorariosVerao As sDadosDataHora
        Public MensagemEntradaLinha1 As TipoMensagensPadrao
        Public MensagemEntradaLinha1Personalizada As String
        Public MensagemEntradaLinha2 As TipoMensagensPadrao
        Public MensagemEntradaLinha2Personalizada As String
        Public MensagemSaidaLinha1 As TipoMensagensPadrao
        Public MensagemSaidaLinha1Personalizada As String
        Public MensagemSaidaLinha2 As TipoMensagensPadrao
        Public MensagemSaidaLinha2Personalizada As String
        ''' <summary>
        ''' Long, so the last record index can exceed the Integer range.
        ''' </summary>
        Public UltimoIndiceBatidas As Long
        Public EnvioArquivo As Boolean
    End Structure

    Public Structure sDadosDataHora
        Public DataHora As Date
        Public VeraoInicio As Date
        Public VeraoFim As Date
    End Structure

    ''' <summary>
    ''' QtdePeriodos is stored separately from Periodos and is not tied to its Count here. Periodos
    ''' defaults to Nothing, so the list must be created before any period is added.
    ''' </summary>
    Public Structure sDadosHorario
        Public ID_Interno As Integer
        Public Acao As TipoAcao
        Public Indice As UInt32
        Public Titulo As String
        Public QtdePeriodos As Integer
        Public Periodos As List(Of sDadosPeriodo)
    End Structure

    ''' <summary>
    ''' Private, so only code inside the class can use it: a read result with an error flag and the
    ''' raw bytes, where BufferComu stays Nothing until assigned.
    ''' </summary>
    Private Structure sDadosLeitura
        Public Erro As Boolean
        Public BufferComu() As Byte
    End Structure

    ''' <summary>
    ''' Indice and Referencias are text, while QuantReferencias is an Integer count kept beside
    ''' Referencias.
    ''' </summary>
    Public Structure sDadosUsuario

        Public Acao As TiposAcaoUsuario
        Public Indice As String
        Public Nome As String
        Public QuantReferencias As Integer
        Public Referencias As String
        ''' <summary>
        ''' Cartao is a nested structure, so changing the fields of a copied user's card leaves the
        ''' original user unchanged.
        ''' </summary>
        Public Cartao As sCartao
        Public Pis As String
        Public Cracha As String
        Public Notificacao As String

    End Structure

    Public Structure sDadosPeriodo

        Public Acao As TipoAcao
        Public Indice As UInt32
        Public HoraInicial As DateTime
        Public HoraFinal As DateTime
        Public Dias As Dias

    End Structure

    ''' <summary>
    ''' Both validity dates default to Date.MinValue when not set, and the schedule and scale
    ''' quantities and references are held as Strings.
    ''' </summary>
    Public Structure sCartao

        Public Acao As TipoAcao
        Public Indice As String
        Public NumeroCartao As String
        Public ValidadeInicio As Date
        Public ValidadeFim As Date
        Public Estado As TipoEstadoCartao
        Public Tipo As TipoCartao

        Public VerificaDigital As Boolean
        Public Senha As String
        Public SenhaPanico As String
        Public Rele1 As Boolean
        Public Rele2 As Boolean
        Public Rele3 As Boolean

        Public SequenciaDeAcesso As String
        Public Posicao As PosicaoCartao

        Public QuantidadesDeHorariosExistentesNoCartao As String
        Public ReferenciasDeHorarios As String
        Public QuantidadesDeEscalasExistentesNoCartao As String
        Public ReferenciasDeEscalas As String

        Public SenhaSegura As Boolean

    End Structure

End Class
