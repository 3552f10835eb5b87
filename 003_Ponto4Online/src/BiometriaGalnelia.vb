Imports GriauleFingerprintLibrary
Imports GriauleFingerprintLibrary.Events
Imports GriauleFingerprintLibrary.DataTypes
Imports GriauleFingerprintLibrary.Exceptions
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Threading
Imports WatchComm
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Galnelia.DBA

''' <summary>
''' Matches fingerprints against templates cached in memory, captures single fingerprints from
''' locally attached scanners, and relays capture, cancel, check and configuration requests to a
''' server over a WCF duplex channel when the service flag is set.
''' </summary>
Public Class BiometriaGalnelia
    Implements EquipamentoOnline

    Private Delegate Sub AcaoGriaule()

#Region "Fields"

    ''' <summary>
    ''' The stored value is a pipe-separated text whose fields are parsed by position in
    ''' RetornaConfiguracaoGeral.
    ''' </summary>
    Private Const CONFIG_GERAL_BIO_GALNELIA As String = "GERAL_BIO_GALNELIA"
    ''' <summary>
    ''' WithEvents wires onImage and onStatus as soon as an instance is assigned. CriaGriauleCore
    ''' creates it once, and the same core then serves the online monitoring, single captures,
    ''' scanner listing and Match.
    ''' </summary>
    Private WithEvents m_griauleCore As FingerprintCore
    Private m_consultas As New Dados
    Private m_traducao As New Galnelia.Traducao.Traducao
    ''' <summary>
    ''' Result of the capture in progress: CapturarUmaDigital creates it, and onImage fills its
    ''' image, quality and template.
    ''' </summary>
    Private m_dadosTemplate As TemplateScanner
    ''' <summary>
    ''' True while CapturarUmaDigital waits for an image. onImage reads it to choose between filling
    ''' the capture result and handling an online access, and it clears the flag after every image,
    ''' which ends the wait loop.
    ''' </summary>
    Private m_capturandoTemplate As Boolean
    ''' <summary>
    ''' Set by CancelarCapturaUmaDigital and polled every 50 ms by the wait loop in
    ''' CapturarUmaDigital, which resets it when a capture starts.
    ''' </summary>
    Private m_cancelaCapturaTemplate As Boolean
    Private m_pessoaId As Integer
    ''' <summary>
    ''' Loaded in the constructor and reloaded by ConferirDigital. IniciarComponentesGriaule passes
    ''' whatever Tolerancia and RotacaoMaxima it holds at that moment to the identify and verify
    ''' parameters.
    ''' </summary>
    Private m_configsGriaule As ConfiguracaoGeral
    ''' <summary>
    ''' Scanner names added and removed by onStatus. RetornarListaScanners hands out this same
    ''' instance, and CapturarUmaDigital fails at once when it is empty.
    ''' </summary>
    Private m_listaScanners As New List(Of String)
    ''' <summary>
    ''' While True, onStatus only records plugged and unplugged scanners; it neither raises
    ''' MudouEstadoConexao nor starts or stops capture.
    ''' </summary>
    Private m_listandoScanners As Boolean
    ''' <summary>
    ''' Holds the start-up thread. IniciarOnline does nothing while it is set, and only PararOnline
    ''' resets it to Nothing.
    ''' </summary>
    Private m_threadOnline As Thread
    ''' <summary>
    ''' Fires every 10 seconds, first after 10 seconds, to pull new or removed templates from the
    ''' database into the cache.
    ''' </summary>
    Private m_timerRecarregarDigitais As System.Threading.Timer
    ''' <summary>
    ''' Row count seen by the last load. The timer compares it with the current count to decide
    ''' between a full reload and an incremental one.
    ''' </summary>
    Private m_ultQuantidadeDigitais As Integer
    ''' <summary>
    ''' Highest row id loaded so far. The incremental reload asks only for rows above it.
    ''' </summary>
    Private m_ultIdDigitais As Integer
    ''' <summary>
    ''' Template cache used by Match. Every read and write locks on this list object itself, and
    ''' Match works on a copy.
    ''' </summary>
    Private m_listaTemplates As New List(Of DadosTemplateOnline)
    ''' <summary>
    ''' Chooses Enroll or Extract in onImage, and is also sent to the server by
    ''' CapturaDigitalSecBio.
    ''' </summary>
    Private m_fazerCadastramentoDigital As Boolean
    ''' <summary>
    ''' Name of the column that holds the template, chosen in the constructor from TipoBanco and
    ''' used in every template query.
    ''' </summary>
    Private m_campoDigital As String
    ''' <summary>
    ''' Replaced on each CriaCanalComunicacaoOnline call and closed by FecharCanalComunicacaoOnline,
    ''' so each remote request must create, use and close its channel in sequence.
    ''' </summary>
    Private m_canalFactory As ChannelFactory(Of IServidorComunicacao)

    ''' <summary>
    ''' Pairs one cached template with the id of its funcionarios_digitais row and the funcionario
    ''' it belongs to. Match uses DigitalId to skip one row and returns PessoaId on a hit.
    ''' </summary>
    Private Class DadosTemplateOnline

#Region " Propriedades "

        Sub New(ByVal digitalId As Integer, ByVal pessoaId As Integer, ByVal template As FingerprintTemplate)
            Me.DigitalId = digitalId
            Me.PessoaId = pessoaId
            Me.Template = template
        End Sub

        Public Property DigitalId As Integer

        Public Property PessoaId As Integer

        Public Property Template As FingerprintTemplate

#End Region

    End Class

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Raised on a worker thread with the n_identificador of the matched person, or "0" when there
    ''' is no match or the column is null.
    ''' </summary>
    Public Event AcessoOnline(ByVal matricula As String)

    ''' <summary>
    ''' Raised from a new thread in onStatus with RetornarCodigoEquipamentoSecBio and True for a
    ''' sensor plug, False for any other status.
    ''' </summary>
    Public Event MudouEstadoConexao As EquipamentoOnline.MudouEstadoConexaoEventHandler Implements EquipamentoOnline.MudouEstadoConexao

    Public Event GerouException As EquipamentoOnline.GerouExceptionEventHandler Implements EquipamentoOnline.GerouException

    Public Event RecebeuEvento As EquipamentoOnline.RecebeuEventoEventHandler Implements EquipamentoOnline.RecebeuEvento

#End Region

#Region " Enumerações "

    ''' <summary>
    ''' Values 0 to 4. QualidadeMinima is stored as the first config field, and
    ''' TextoQualidadeBiometria turns a value into translated text.
    ''' </summary>
    Public Enum QualidadeBiometria As Byte
        Insuficiente = 0
        Baixa = 1
        Media = 2
        Alta = 3
        LimiteMaximoAtingido = 4
    End Enum

    ''' <summary>
    ''' These numbers are compared with the tipo_biometria column; the template queries here select
    ''' only Galnelia, value 7.
    ''' </summary>
    Public Enum TiposBiometrias As Short
        NaoInformado = -1
        Henry7x = 0
        Topdata = 1
        HandKey = 2
        DigiconSagem = 3
        TecnibraIhm = 4
        TrixXTM = 5
        PrimmeArgos = 6
        Galnelia = 7
        Anviz = 8
        ZK = 9
        Virdi = 10
        Vetronic = 11
        DimepSagem = 12
    End Enum

#End Region

#Region " Classes Públicas "

    ''' <summary>
    ''' The properties follow the same order as the pipe-separated fields read by
    ''' RetornaConfiguracaoGeral, positions 0 to 5.
    ''' </summary>
    Public Class ConfiguracaoGeral

#Region " Propriedades "

        Public Property QualidadeMinima As QualidadeBiometria

        Public Property MinimoCapturaDigitais As Byte

        Public Property DesativarConferencia As Boolean

        Public Property Tolerancia As Byte

        Public Property RotacaoMaxima As Byte

        Public Property ChaveLicenca As String

#End Region

    End Class

    ''' <summary>
    ''' Classe para retornar os dados de resultado da leitura do Scanner
    ''' </summary>
    ''' <remarks></remarks>
    <DataContract(Name:="DadosDeTemplateScanner")> _
    Public Class TemplateScanner


#Region " Propriedades "

        ''' <summary>
        ''' DataMember names set the element names used when this result crosses the WCF channel.
        ''' </summary>
        <DataMember(Name:="TemplateScanner.Falha")> _
        Public Property Falha As Boolean

        <DataMember(Name:="TemplateScanner.MensagemFalha")> _
        Public Property MensagemFalha As String

        <DataMember(Name:="TemplateScanner.Template()")> _
        Public Property Template() As Byte()

        ''' <summary>
        ''' Set from the raw image on a local capture. After a remote capture it is rebuilt from
        ''' BytesImagem by CapturaDigitalSecBio.
        ''' </summary>
        <DataMember(Name:="TemplateScanner.Imagem")> _
        Public Property Imagem() As System.Drawing.Image

        ''' <summary>
        ''' Filled from the enroll state value cast to Integer in onImage.
        ''' </summary>
        <DataMember(Name:="TemplateScanner.Qualidade")> _
        Public Property Qualidade() As Integer

        <DataMember(Name:="TemplateScanner.OcorreuTimeout")> _
        Public Property OcorreuTimeout() As Boolean

        ''' <summary>
        ''' Encoded image bytes; when present, CapturaDigitalSecBio decodes them into Imagem.
        ''' </summary>
        <DataMember(Name:="TemplateScanner.BytesImagem()")> _
        Public Property BytesImagem() As Byte()

#End Region

    End Class

#End Region

#Region " Propriedades "

    Public ReadOnly Property Stream As System.IO.Stream Implements EquipamentoOnline.Stream
        Get
            ' No stream exists for this equipment, so callers get Nothing.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Conectado As Boolean Implements EquipamentoOnline.Conectado
        Get
            ' Reports False whatever the scanner state; plug and unplug changes are signalled only
            ' through MudouEstadoConexao.
            Return False
        End Get
    End Property

#End Region

#Region " Métodos Públicos "

    Public Sub New(ByVal CaminhoDaAplicacao As String)

        ' The language file must be read before any TraduzPalavra call, including the ones made
        ' while loading the config.
        m_traducao.CaminhoApp = CaminhoDaAplicacao
        m_traducao.LerArquivoIdioma()

        'carrega config biometria online
        m_configsGriaule = RetornaConfiguracaoGeral()

        ' TipoBanco 0 stores templates as Base64 text in template_memo, which
        ' CorrigirRetornoTemplate decodes. Any other value reads raw bytes from template.
        If m_consultas.TipoBanco = 0 Then
            m_campoDigital = "template_memo"
        Else
            m_campoDigital = "template"
        End If

    End Sub

    ''' <summary>
    ''' For TipoBanco 0 the text is Base64-decoded; for example "AQID" becomes the three bytes 1, 2,
    ''' 3. For any other value the object is returned as the byte array the column holds, and a
    ''' value of another type fails the conversion at run time.
    ''' </summary>
    Public Function CorrigirRetornoTemplate(ByVal template As Object) As Byte()
        If m_consultas.TipoBanco = 0 Then
            Return Convert.FromBase64String(template.ToString)
        Else
            Return template
        End If
    End Function

    ''' <summary>
    ''' Retorna um texto com as configurações da Biometria Galnelia
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RetornarConfiguracao() As String

        Dim texto As New StringBuilder

        Try
            Dim scanners As String = String.Empty
            ' The scanners text is filled even on error, but it is shown only when resultado.Erro
            ' is False; otherwise the error message takes its place.
            Dim resultado As RespostaComunicacao = RetornaScannersAtivos(scanners)
            If Not resultado.Erro Then
                Dim configs As ConfiguracaoGeral = RetornaConfiguracaoGeral()
                texto.Append(Environment.NewLine)
                texto.Append(m_traducao.TraduzPalavra("Informações sobre Biometria Galnelia"))
                texto.Append(Environment.NewLine)
                texto.Append(Environment.NewLine)
                texto.Append(m_traducao.TraduzPalavra("Scanners conectados"))
                texto.Append(": ")
                texto.Append(scanners)
                texto.Append(Environment.NewLine)
                texto.Append(Environment.NewLine)
                texto.Append(m_traducao.TraduzPalavra("Qualidade Mínima de Cadastro"))
                texto.Append(": ")
                texto.Append(Me.TextoQualidadeBiometria(configs.QualidadeMinima))
                texto.Append(Environment.NewLine)
                texto.Append(Environment.NewLine)
                texto.Append(m_traducao.TraduzPalavra("Tolerância para Verificação"))
                texto.Append(": ")
                texto.Append(configs.Tolerancia.ToString)
                texto.Append(Environment.NewLine)
                texto.Append(Environment.NewLine)
                texto.Append(m_traducao.TraduzPalavra("Chave de Licença"))
                texto.Append(": ")
                texto.Append(configs.ChaveLicenca)
            Else
                texto.AppendLine(m_traducao.TraduzPalavra("ATENÇÃO"))
                texto.AppendLine(m_traducao.TraduzPalavra("Houve um erro ao iniciar a Biometria Galnelia"))
                texto.AppendLine(resultado.Mensagem)
            End If

        Catch ex As Exception
            texto.AppendLine(m_traducao.TraduzPalavra("ATENÇÃO"))
            texto.AppendLine(Environment.NewLine)
            texto.AppendLine(m_traducao.TraduzPalavra("Houve um erro ao iniciar a Biometria Galnelia"))
            texto.AppendLine(ex.Message)
            Log.GravaLog(ex)
        End Try

        Return texto.ToString

    End Function

    ''' <summary>
    ''' Retorna as configurações gerais da Biometria Galnelia
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RetornaConfiguracaoGeral() As ConfiguracaoGeral

        Dim configs As New ConfiguracaoGeral With
                           {
                               .QualidadeMinima = QualidadeBiometria.Media,
                               .MinimoCapturaDigitais = 3,
                               .DesativarConferencia = False,
                               .Tolerancia = 70,
                               .RotacaoMaxima = 90,
                               .ChaveLicenca = String.Empty
                           }

        Dim config As String = m_consultas.LerConfig(CONFIG_GERAL_BIO_GALNELIA)
        If Not String.IsNullOrEmpty(config) Then
            Dim propriedades() As String = config.Split("|"c)
            ' The enum is converted from its numeric text, so "2" becomes Media; the text "Media"
            ' would fail.
            configs.QualidadeMinima = CType(propriedades(0), QualidadeBiometria)
            configs.MinimoCapturaDigitais = CType(propriedades(1), Byte)
            configs.DesativarConferencia = CType(propriedades(2), Boolean)
            configs.Tolerancia = CType(propriedades(3), Byte)
            configs.RotacaoMaxima = CType(propriedades(4), Byte)
            ' The licence key is optional so that five-field values keep working.
            If propriedades.Length > 5 Then
                configs.ChaveLicenca = propriedades(5)
            End If
        End If

        Return configs

    End Function

    ''' <summary>
    ''' Templates are loaded before the timer starts and before the core is initialized, so the
    ''' cache is full when the first image can reach Match. An exception is logged and ends the
    ''' thread, and a timer that was already created keeps running.
    ''' </summary>
    Public Sub IniciarOnline() Implements EquipamentoOnline.IniciarOnline

        ' Calls made while a start-up thread is recorded are ignored, even if that thread has
        ' already finished.
        If m_threadOnline IsNot Nothing Then Return

        m_threadOnline = New Thread(Sub()
                                        Try
                                            'carrega templates
                                            CarregarTemplates()

                                            'inicia timer
                                            m_timerRecarregarDigitais = New System.Threading.Timer(AddressOf _timerRecarregarDigitais_Tick, Nothing, 10000, 10000)

                                            ' A one-second pause and a pump of pending Windows
                                            ' messages come before the core is started.
                                            Thread.Sleep(1000)
                                            Application.DoEvents()
                                            Me.IniciarComponentesGriaule()

                                        Catch ex As Exception
                                            Log.GravaLog(ex)
                                        End Try
                                    End Sub)
        m_threadOnline.Start()

    End Sub

    ''' <summary>
    ''' The timer is disposed and capture and core are finalized before the join. The join only
    ''' waits if the start-up thread is still running; afterwards IniciarOnline can start again.
    ''' </summary>
    Public Sub PararOnline() Implements EquipamentoOnline.PararOnline
        Me.FinalizarComponentesGriaule()
        If Me.m_threadOnline IsNot Nothing Then
            Me.m_threadOnline.Join()
            Me.m_threadOnline = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds four scanner entries, each with translated labels and the supported system bitness;
    ''' only the first lists both 32 and 64 bits.
    ''' </summary>
    Public Function RetornarTextoLeitoresCompativeis() As String

        Dim texto As New StringBuilder

        texto.Append(m_traducao.TraduzPalavra("Fabricante"))
        texto.AppendLine(": Suprema")
        texto.Append(m_traducao.TraduzPalavra("Modelo"))
        texto.AppendLine(": Biomini")
        texto.Append(m_traducao.TraduzPalavra("Disponível em sistemas"))
        texto.Append(" 32 ")
        texto.Append(m_traducao.TraduzPalavra("e").ToLower)
        texto.AppendLine(" 64 bits.")
        texto.AppendLine()

        texto.Append(m_traducao.TraduzPalavra("Fabricante"))
        texto.AppendLine(": Nitgen")
        texto.Append(m_traducao.TraduzPalavra("Modelo"))
        texto.Append(": Hamster 1 ")
        texto.Append(m_traducao.TraduzPalavra("e").ToLower)
        texto.AppendLine(" 2")
        texto.Append(m_traducao.TraduzPalavra("Disponível em sistemas"))
        texto.AppendLine(" 32 bits.")
        texto.AppendLine()

        texto.Append(m_traducao.TraduzPalavra("Fabricante"))
        texto.AppendLine(": Microsoft")
        texto.Append(m_traducao.TraduzPalavra("Modelo"))
        texto.AppendLine(": Microsoft Fingerprint Reader")
        texto.Append(m_traducao.TraduzPalavra("Disponível em sistemas"))
        texto.AppendLine(" 32 bits.")
        texto.AppendLine()

        texto.Append(m_traducao.TraduzPalavra("Fabricante"))
        texto.AppendLine(": Digital Persona")
        texto.Append(m_traducao.TraduzPalavra("Modelo"))
        texto.AppendLine(": U.are.U")
        texto.Append(m_traducao.TraduzPalavra("Disponível em sistemas"))
        texto.AppendLine(" 32 bits.")

        Return texto.ToString

    End Function

    ''' <summary>
    ''' Retorna o Id da pessoa correspondente ao template passado
    ''' Caso a pessoa não seja encontrada, retorna 0
    ''' </summary>
    ''' <param name="template"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Match(ByVal template As FingerprintTemplate, ByVal digitalIdIgnorar As Integer) As Integer

        ' One thread per processor searches a slice of a snapshot of the cache, and every thread
        ' stops once any of them has stored a person id.
        Dim tarefas As New List(Of Thread)
        Dim quantosProcessadores As Integer = 1
        Dim pessoaId As Integer
        Dim listaTemplates As List(Of DadosTemplateOnline)
        ' The copy is taken under the lock so that timer reloads can change the cache while the
        ' verify threads run.
        SyncLock m_listaTemplates
            listaTemplates = New List(Of DadosTemplateOnline)(m_listaTemplates)
        End SyncLock
        ' Up to 200 templates use a single thread; above that, one thread per logical processor.
        If listaTemplates.Count > 200 Then
            quantosProcessadores = Environment.ProcessorCount
        End If

        For cont As Integer = 1 To quantosProcessadores
            Dim auxCont As Integer = cont - 1
            Dim t As New Thread(Sub()
                                    'define qual o intervalo de digitais cada thread vai ler
                                    Dim qtdePorThread As Integer = Math.Ceiling(listaTemplates.Count / quantosProcessadores)
                                    Dim digitalInicial As Integer = (qtdePorThread * auxCont)
                                    ' With many processors the late slices can start beyond the
                                    ' list. For 201 templates and 64 threads each slice holds 4,
                                    ' so thread 51 starts at 204 with its end cut to 200, and its
                                    ' loop does not run.
                                    Dim digitalFinal As Integer = If(digitalInicial + qtdePorThread >= listaTemplates.Count, listaTemplates.Count - 1, digitalInicial + qtdePorThread - 1)
                                    For cont2 As Integer = digitalInicial To digitalFinal
                                        'já achou
                                        If pessoaId > 0 Then Return
                                        'confere o ID
                                        If listaTemplates(cont2).DigitalId = digitalIdIgnorar Then Continue For
                                        Dim score As Integer
                                        Try
                                            ' A result of 1 counts as a match, and that template's
                                            ' PessoaId is stored.
                                            Dim resultado As Integer = m_griauleCore.Verify(listaTemplates(cont2).Template, template, score)
                                            If resultado = 1 Then
                                                pessoaId = listaTemplates(cont2).PessoaId
                                            End If
                                        Catch ex As Exception
                                            Log.GravaLog(ex)
                                        End Try
                                    Next
                                End Sub)
            tarefas.Add(t)
        Next

        ' Every thread is started before any join, so the slices are searched in parallel.
        For Each t As Thread In tarefas
            t.Start()
        Next

        For Each t As Thread In tarefas
            If t IsNot Nothing Then
                t.Join()
            End If
        Next

        Return pessoaId

    End Function

    ''' <summary>
    ''' Retorna o n_identificador da pessoa correspondente ao template passado
    ''' </summary>
    ''' <param name="DadosTemplate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Match(ByVal DadosTemplate As TemplateScanner) As String

        Dim template As New FingerprintTemplate
        template.Buffer = DadosTemplate.Template
        template.Size = DadosTemplate.Template.Length
        Dim idPessoa As Integer = Match(template, 0)

        Dim dt As DataTable = m_consultas.RetornaTabela("select n_identificador from pessoas where ID = " & idPessoa)
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)("n_identificador").ToString
        Else
            Return "0"
        End If

    End Function

    ''' <summary>
    ''' Captura um template de um scanner conectado no computador servidor
    ''' </summary>
    ''' <param name="fazerCadastramento">True para fazer cadastramento ou False para somente captura</param>
    ''' <param name="templateComparar">Se não for Nothing, não inicia o cadastramento</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CapturarUmaDigital(ByVal templateComparar As Byte(), ByVal fazerCadastramento As Boolean) As TemplateScanner

        Try

            'cria core para usar nesta captura
            CriaGriauleCore()

            m_fazerCadastramentoDigital = fazerCadastramento
            m_dadosTemplate = New TemplateScanner

            'se não há scanners conectados então retorna
            If m_listaScanners.Count = 0 Then
                m_dadosTemplate.Falha = True
                m_dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Não foi possível inicializar comunicação com o scanner")
                Return m_dadosTemplate
            End If

            'inicia processo de cadastramento
            If templateComparar Is Nothing And m_fazerCadastramentoDigital Then m_griauleCore.StartEnroll()

            'espera leitura do template
            'quando o leitor ler o template, o evento onImage será disparado, configurando o DadosTemplate
            m_capturandoTemplate = True
            m_cancelaCapturaTemplate = False

            Dim dataInicio As DateTime = Now
            ' Each pass sleeps 50 ms and pumps messages. The timeout is checked before
            ' cancellation, so when both are due at once the timeout message wins.
            While m_capturandoTemplate
                Thread.Sleep(50)
                Application.DoEvents()

                'verifica se já passou o limite de espera/timeout
                If (Now - dataInicio).TotalSeconds >= 30 Then
                    m_dadosTemplate.Falha = True
                    m_dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Tempo limite excedido")
                    Exit While
                End If

                If m_cancelaCapturaTemplate Then
                    m_dadosTemplate.Falha = True
                    m_dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Processo cancelado")
                    Exit While
                End If
            End While

            'se falhou, então sai
            If m_dadosTemplate.Falha Then
                m_capturandoTemplate = False
                Return m_dadosTemplate
            End If

        Catch ex As Exception
            Log.GravaLog(ex)
            m_dadosTemplate.Falha = True
            m_dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Houve um erro inesperado") & " " & m_traducao.TraduzPalavra("ao comunicar com o scanner")
        End Try

        ' On success Falha stays False and the object holds whatever onImage stored.
        Return m_dadosTemplate

    End Function

    ''' <summary>
    ''' Cancela a captura uma digital realizada por este processo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CancelarCapturaUmaDigital()
        m_cancelaCapturaTemplate = True
    End Sub

    ''' <summary>
    ''' Reloads the configuration on every call and updates m_configsGriaule. When
    ''' DesativarConferencia is set it returns False without matching; otherwise it returns True if
    ''' the template matches any cached template except row digitalId.
    ''' </summary>
    Public Function ConferirDigital(ByVal template As Byte(), ByVal digitalId As Integer) As Boolean

        m_configsGriaule = RetornaConfiguracaoGeral()
        If m_configsGriaule.DesativarConferencia Then
            Return False
        End If

        Dim template2 As New FingerprintTemplate
        template2.Buffer = template
        template2.Size = template.Length
        Dim idPessoa As Integer = Match(template2, digitalId)

        Return idPessoa <> 0

    End Function

    ''' <summary>
    ''' Values outside the enum give an empty string.
    ''' </summary>
    Public Function TextoQualidadeBiometria(ByVal qualidade As QualidadeBiometria) As String
        Select Case qualidade
            Case QualidadeBiometria.Insuficiente
                Return m_traducao.TraduzPalavra("Insuficiente")
            Case QualidadeBiometria.Baixa
                Return m_traducao.TraduzPalavra("Baixa")
            Case QualidadeBiometria.Media
                Return m_traducao.TraduzPalavra("Média")
            Case QualidadeBiometria.Alta
                Return m_traducao.TraduzPalavra("Alta")
            Case QualidadeBiometria.LimiteMaximoAtingido
                Return m_traducao.TraduzPalavra("Limite Máximo Atingido")
            Case Else
                Return String.Empty
        End Select
    End Function

#End Region

#Region " Métodos Online "

    ''' <summary>
    ''' Runs on the thread started by onImage. The person id is looked up in funcionarios with a
    ''' parameter, and the event is raised on that same thread.
    ''' </summary>
    Private Sub ProcessarAcessoOnline(ByVal scanner As String, ByVal template As FingerprintTemplate)

        'confere matrícula
        Dim pessoaId As Integer = Match(template, 0)
        Dim matricula As String = "0"

        m_consultas.PrepararSelectComando("select n_identificador from funcionarios where id = @id")
        m_consultas.InserirParametro("@id", pessoaId, TiposCampos.Int)
        Using dt As DataTable = m_consultas.RetornarSelectComando
            If dt.Rows.Count > 0 Then
                If dt.Rows(0)("n_identificador") IsNot DBNull.Value Then
                    matricula = dt.Rows(0)("n_identificador").ToString
                End If
            End If
        End Using

        'dispara evento de acesso online
        RaiseEvent AcessoOnline(matricula)

    End Sub

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Cria o objeto GriauleCore definido como WithEvents
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CriaGriauleCore()
        ' Created once and kept; the WithEvents field attaches the image and status handlers when
        ' the object is assigned.
        If Me.m_griauleCore Is Nothing Then Me.m_griauleCore = New FingerprintCore
    End Sub

    Private Sub IniciarComponentesGriaule()

        'cria core para usar neste monitoramento
        CriaGriauleCore()
        ' The list is cleared before start-up because onStatus adds each sensor again as it
        ' reports a plug.
        m_listaScanners.Clear()

        'inicia core e captura
        Me.m_griauleCore.Initialize()
        Me.m_griauleCore.CaptureInitialize()
        Me.m_griauleCore.SetIdentifyParameters(m_configsGriaule.Tolerancia, m_configsGriaule.RotacaoMaxima)
        Me.m_griauleCore.SetVerifyParameters(m_configsGriaule.Tolerancia, m_configsGriaule.RotacaoMaxima)

    End Sub

    ''' <summary>
    ''' Tears down in reverse order of start-up: the timer first, so no reload runs during shutdown,
    ''' then capture, then the core.
    ''' </summary>
    Private Sub FinalizarComponentesGriaule()

        If Me.m_timerRecarregarDigitais IsNot Nothing Then m_timerRecarregarDigitais.Dispose()

        'desativa captura e core
        Me.m_griauleCore.CaptureFinalize()
        Me.m_griauleCore.Finalizer()

    End Sub

    ''' <summary>
    ''' Maps codes -1 to -9 of a FingerprintException to translated text. Any other code gives the
    ''' generic message with the code appended, for example " - Código: -12" after translation.
    ''' </summary>
    Private Function MensagemErro(ByVal codigoErro As Integer) As String

        Select Case codigoErro
            Case -1
                Return m_traducao.TraduzPalavra("Falha na inicialização")
            Case -2
                Return m_traducao.TraduzPalavra("Biblioteca não foi inicializada")
            Case -3
                Return m_traducao.TraduzPalavra("Licença não foi encontrada")
            Case -4
                Return m_traducao.TraduzPalavra("Licença inválida")
            Case -5
                Return m_traducao.TraduzPalavra("Parâmetro não foi informado")
            Case -6
                Return m_traducao.TraduzPalavra("Falha inesperada na biblioteca")
            Case -7
                Return m_traducao.TraduzPalavra("Falha ao alocar memória")
            Case -8
                Return m_traducao.TraduzPalavra("Parâmetros incorretos foram informados")
            Case -9
                Return m_traducao.TraduzPalavra("Licença de demonstração da biometria está vencida")
            Case Else
                Return m_traducao.TraduzPalavra("Houve um erro inesperado") & " - " & m_traducao.TraduzPalavra("Código") & ": " & codigoErro.ToString
        End Select

    End Function

    ''' <summary>
    ''' Rebuilds the whole cache under the lock, so a Match snapshot never sees a half-loaded list.
    ''' Rows are ordered by id, so the last row gives the highest id for the incremental reload. An
    ''' exception is logged, and the list keeps the rows added before it.
    ''' </summary>
    Private Sub CarregarTemplates()

        Try
            SyncLock m_listaTemplates
                m_listaTemplates.Clear()

                Dim sql As New StringBuilder
                sql.Append("select id, funcionario_id, ")
                sql.Append(m_campoDigital)
                sql.Append(", template_qualidade from funcionarios_digitais ")
                sql.Append("where ")
                sql.Append(m_campoDigital)
                sql.Append(" is not null and template_qualidade > 0 and tipo_biometria = ")
                sql.Append(CType(TiposBiometrias.Galnelia, Integer))
                sql.Append(" order by id")
                Using dt As DataTable = m_consultas.RetornaTabela(sql.ToString)
                    m_ultQuantidadeDigitais = dt.Rows.Count
                    If m_ultQuantidadeDigitais > 0 Then
                        m_ultIdDigitais = dt.Rows(dt.Rows.Count - 1)("id")
                    Else
                        m_ultIdDigitais = 0
                    End If
                    For Each dr As DataRow In dt.Rows
                        Dim current As New FingerprintTemplate
                        ' Size comes from the decoded buffer length, and quality from
                        ' template_qualidade; only rows with a quality above 0 are selected.
                        current.Buffer = Me.CorrigirRetornoTemplate(dr(m_campoDigital))
                        current.Size = current.Buffer.Length
                        current.Quality = dr("template_qualidade")
                        Dim templateInfos As New DadosTemplateOnline(dr("id"), dr("funcionario_id"), current)
                        m_listaTemplates.Add(templateInfos)
                    Next
                End Using
            End SyncLock

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a timer thread. A lower row count than the last one seen triggers a full reload;
    ''' otherwise only rows with an id above the last one are appended. Errors are logged and the
    ''' next tick tries again.
    ''' </summary>
    Private Sub _timerRecarregarDigitais_Tick(ByVal state As Object)

        Try
            'se a quantidade diminuiu, recarrega tudo
            Dim sql As New StringBuilder
            Using dt As DataTable = m_consultas.RetornaTabela(
                "select count(id) as c from funcionarios_digitais " &
                "where " & m_campoDigital & " is not null and template_qualidade > 0 and tipo_biometria = " & CType(TiposBiometrias.Galnelia, Integer))
                ' Example: 100 rows were loaded last time and there are now 99, so everything is
                ' reloaded. With 102, the incremental query runs.
                Dim quantidade As Integer = dt.Rows(0)("c")
                If quantidade < m_ultQuantidadeDigitais Then
                    CarregarTemplates()
                    Return
                End If
            End Using

            'carrega somente o que é novo
            sql.Append("select id, funcionario_id, ")
            sql.Append(m_campoDigital)
            sql.Append(", template_qualidade from funcionarios_digitais ")
            sql.Append("where ")
            sql.Append(m_campoDigital)
            sql.Append(" is not null and template_qualidade > 0 and tipo_biometria = ")
            sql.Append(CType(TiposBiometrias.Galnelia, Integer))
            sql.Append(" and id > ")
            sql.Append(m_ultIdDigitais)
            sql.Append(" order by id")
            Using dt As DataTable = m_consultas.RetornaTabela(sql.ToString)
                If dt.Rows.Count > 0 Then
                    m_ultQuantidadeDigitais += dt.Rows.Count
                    m_ultIdDigitais = dt.Rows(dt.Rows.Count - 1)("id")
                    ' Only the appends are locked; the queries run unlocked so Match is not
                    ' blocked while the database answers.
                    SyncLock m_listaTemplates
                        For Each dr As DataRow In dt.Rows
                            Dim current As New FingerprintTemplate
                            current.Buffer = Me.CorrigirRetornoTemplate(dr(m_campoDigital))
                            current.Size = current.Buffer.Length
                            current.Quality = dr("template_qualidade")
                            Dim templateInfos As New DadosTemplateOnline(dr("id"), dr("funcionario_id"), current)
                            m_listaTemplates.Add(templateInfos)
                        Next
                    End SyncLock
                End If
            End Using

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Gives "Nenhum" (translated) when no scanner reported, otherwise the names joined with ", ".
    ''' It also returns the listing result so callers can show its error.
    ''' </summary>
    Private Function RetornaScannersAtivos(ByRef lista As String) As RespostaComunicacao

        Dim scanners As New List(Of String)
        Dim resultado = Me.RetornarListaScanners(scanners)
        If scanners.Count = 0 Then
            lista = m_traducao.TraduzPalavra("Nenhum")
        Else
            lista = Join(scanners.ToArray, ", ")
        End If

        Return resultado

    End Function

    ''' <summary>
    ''' If the core was never created, it is started here just to list scanners and is finalized
    ''' again when no error occurred. The 3-second wait lets onStatus record each sensor that
    ''' reports.
    ''' </summary>
    Private Function RetornarListaScanners(ByRef lista As List(Of String)) As RespostaComunicacao

        Dim resultado As New RespostaComunicacao

        ' Defaults to True so that a core that is already running is left running.
        Dim jaEstavaIniciado As Boolean = True
        ' Keeps onStatus from raising connection events and from starting capture while listing.
        m_listandoScanners = True

        Try
            'se ainda não está iniciando então liga o core e a captura
            If Me.m_griauleCore Is Nothing Then
                'se chegou aqui, quer dizer que não iniciou o core
                'então inicia e depois fecha
                IniciarComponentesGriaule()
                jaEstavaIniciado = False
            End If

            'espera cada scanner se apresentar
            Dim quando As DateTime = Now
            ' Polls every 50 ms, pumping messages, until 3 seconds have passed.
            While (Now - quando).TotalSeconds < 3
                Thread.Sleep(50)
                Application.DoEvents()
            End While

        Catch ex As FingerprintException
            ' Library errors carry a code that MensagemErro turns into text; other exceptions get
            ' a generic message with their text.
            resultado.Erro = True
            resultado.Mensagem = MensagemErro(ex.ErrorCode)
            Log.GravaLog(ex)
        Catch ex As Exception
            resultado.Erro = True
            resultado.Mensagem = m_traducao.TraduzPalavra("Houve um erro inesperado") & vbNewLine & vbNewLine & m_traducao.TraduzPalavra("Mensagem") & ": " & ex.Message
            Log.GravaLog(ex)
        End Try

        If Not resultado.Erro Then
            If Not jaEstavaIniciado Then
                'fecha core e captura
                FinalizarComponentesGriaule()
            End If
        End If

        m_listandoScanners = False
        ' The ByRef argument is replaced by the shared m_listaScanners instance, not a copy of it.
        lista = m_listaScanners

        Return resultado
    End Function

#End Region

#Region " Eventos Griaule "

    ''' <summary>
    ''' Either completes a pending capture, with Enroll or Extract depending on
    ''' m_fazerCadastramentoDigital, or extracts the template and resolves an online access on a new
    ''' thread.
    ''' </summary>
    Private Sub _griauleCore_onImage(ByVal source As Object, ByVal ie As ImageEventArgs) Handles m_griauleCore.onImage

        Try

            Dim template As New FingerprintTemplate
            If m_capturandoTemplate Then
                Dim response As GrEnrollState
                If m_fazerCadastramentoDigital Then
                    ' In extract mode response is never assigned, so Qualidade gets the enum's
                    ' default value cast to Integer.
                    response = m_griauleCore.Enroll(ie.RawImage, template, GrTemplateFormat.GR_FORMAT_DEFAULT)
                Else
                    m_griauleCore.Extract(ie.RawImage, template)
                End If
                m_dadosTemplate.Imagem = ie.RawImage.Image
                m_dadosTemplate.Qualidade = CInt(response)
                m_dadosTemplate.Template = template.Buffer

            Else
                m_griauleCore.Extract(ie.RawImage, template)

                'apresenta mensagem sobre acesso online
                Dim threadDisplay As New Thread(Sub()
                                                    Try
                                                        ProcessarAcessoOnline(source.ToString, template)
                                                    Catch ex As Exception
                                                        Log.GravaLog(ex)
                                                    End Try
                                                End Sub)
                threadDisplay.Start()

            End If

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

        ' Cleared on every path, including after an exception, which releases the wait loop in
        ' CapturarUmaDigital.
        m_capturandoTemplate = False

    End Sub

    Private Sub _griauleCore_onStatus(ByVal source As Object, ByVal se As StatusEventArgs) Handles m_griauleCore.onStatus

        ' Status events whose source equals "File" are ignored completely.
        If source.Equals("File") Then Return

        If Not m_listandoScanners Then

            'inicia ou finaliza captura
            Dim threadEstadoConexao As New Thread(Sub() RaiseEvent MudouEstadoConexao(Me.RetornarCodigoEquipamentoSecBio, se.StatusEventType = StatusEventType.SENSOR_PLUG))
            threadEstadoConexao.Start()

            ' Capture is started for the sensor that was plugged and stopped for the one that
            ' reported any other status.
            If se.StatusEventType = StatusEventType.SENSOR_PLUG Then
                m_griauleCore.StartCapture(source)
            Else
                m_griauleCore.StopCapture(source)
            End If

        End If

        ' The scanner list is kept up to date even while listing, which is how
        ' RetornarListaScanners gets its names.
        If se.StatusEventType = StatusEventType.SENSOR_PLUG Then
            m_listaScanners.Add(source.ToString)
        Else
            ' Removing a name that was never added is skipped.
            If m_listaScanners.Contains(source.ToString) Then
                m_listaScanners.Remove(source.ToString)
            End If
        End If

    End Sub

#End Region

#Region " Métodos Serviço Secbio "

    ''' <summary>
    ''' The duplex factory requires a callback instance; every member is empty, so server callbacks
    ''' have no effect here.
    ''' </summary>
    Private Class ComunicacaoCallback
        Implements IComunicacaoCallback

        Public Sub Mensagem(ByVal mensagem As String) Implements IComunicacaoCallback.Mensagem
        End Sub

        Public Sub Progresso(ByVal Mensagem As String, ByVal Atual As Integer, ByVal Total As Integer) Implements IComunicacaoCallback.Progresso
        End Sub

        Public Sub LinhaDadosRetorno(ByVal Linha As DadosCelula()) Implements IComunicacaoCallback.LinhaDadosRetorno
        End Sub

        Public Sub FimComunicacao(ByVal Resultado As RespostaComunicacao) Implements IComunicacaoCallback.FimComunicacao
        End Sub

        Public Sub AcessoOnline(ByVal dadosAcesso As DadosAcessoOnline) Implements IComunicacaoCallback.AcessoOnline
        End Sub

        Public Sub Sincronizou() Implements IComunicacaoCallback.Sincronizou
        End Sub

        Public Sub FuncionarioNaoEncontrado(ByVal matricula As String) Implements IComunicacaoCallback.FuncionarioNaoEncontrado
        End Sub

    End Class

    Private Function CriaCanalComunicacaoOnline() As IServidorComunicacao

        Dim servidor As String = m_consultas.LerConfig(Online.CONFIG_IP_SERVIDOR)
        Dim bindingTcp As New System.ServiceModel.NetTcpBinding
        bindingTcp.Security.Mode = SecurityMode.None
        bindingTcp.OpenTimeout = New TimeSpan(0, 0, 2)
        bindingTcp.ReceiveTimeout = New TimeSpan(0, 1, 0)
        bindingTcp.SendTimeout = New TimeSpan(0, 1, 0)
        bindingTcp.MaxBufferSize = 1024 * 1024
        bindingTcp.MaxReceivedMessageSize = bindingTcp.MaxBufferSize
        bindingTcp.ReaderQuotas.MaxArrayLength = bindingTcp.MaxBufferSize
        ' Each call replaces the factory held in m_canalFactory, and this is the one
        ' FecharCanalComunicacaoOnline closes.
        m_canalFactory = New DuplexChannelFactory(Of IServidorComunicacao)(New ComunicacaoCallback, bindingTcp, "net.tcp://" & servidor)
        Return m_canalFactory.CreateChannel

    End Function

    ''' <summary>
    ''' A factory that fails to close gracefully is aborted instead.
    ''' </summary>
    Public Sub FecharCanalComunicacaoOnline()
        Try
            m_canalFactory.Close()
        Catch ex As Exception
            m_canalFactory.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server to capture through an asynchronous call and polls every 50 ms, pumping
    ''' messages, until the callback sets pronto. The enrollment flag sent is the one set by
    ''' CapturaUma.
    ''' </summary>
    Private Function CapturaDigitalSecBio(ByVal templateComparar As Byte()) As TemplateScanner

        Dim dadosTemplate = New TemplateScanner()
        Try
            If Not ServicoRodando() Then
                dadosTemplate.Falha = True
                dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("O serviço online deve estar ativo para a captura de biometrias")
                Return dadosTemplate
            End If
            Dim canal As IServidorComunicacao = CriaCanalComunicacaoOnline()
            Dim pronto As Boolean = False
            Dim erro As Exception = Nothing
            ' The callback replaces dadosTemplate with the server's result and stores any
            ' exception so it can be thrown again on this thread.
            canal.BeginCapturarUmaDigital(templateComparar, m_fazerCadastramentoDigital, Sub(e As IAsyncResult)
                                                                                             Try
                                                                                                 dadosTemplate = canal.EndCapturarUmaDigital(e)
                                                                                             Catch ex As Exception
                                                                                                 erro = ex
                                                                                             End Try
                                                                                             pronto = True
                                                                                         End Sub, Nothing)
            While Not pronto
                Thread.Sleep(50)
                Application.DoEvents()
            End While
            'a falha da chamada vai para os tratamentos abaixo
            If erro IsNot Nothing Then Throw erro

            ' Only the image bytes cross the channel, so the Image is rebuilt from them here.
            If dadosTemplate.BytesImagem IsNot Nothing Then
                dadosTemplate.Imagem = Drawing.Image.FromStream(New MemoryStream(dadosTemplate.BytesImagem))
            End If
            FecharCanalComunicacaoOnline()

        Catch enee As EndpointNotFoundException
            dadosTemplate.Falha = True
            dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Não foi possível conectar ao servidor")
        Catch ex As Exception
            Log.GravaLog(ex)
            dadosTemplate.Falha = True
            dadosTemplate.MensagemFalha = m_traducao.TraduzPalavra("Houve um erro ao comunicar com o servidor")
        End Try
        Return dadosTemplate

    End Function

    ''' <summary>
    ''' Returns False when the service flag is off or the call fails, with the failure logged;
    ''' otherwise it returns the server's answer.
    ''' </summary>
    Public Function ConferirDigitalSecbio(ByVal template As Byte(), ByVal digitalId As Integer) As Boolean

        If Not ServicoRodando() Then Return False

        Dim achou As Boolean = False
        Try
            Dim canal As IServidorComunicacao = CriaCanalComunicacaoOnline()
            achou = canal.ConferirDigital(template, digitalId)
            FecharCanalComunicacaoOnline()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
        Return achou

    End Function

    ''' <summary>
    ''' Sends the cancel on a new channel; nothing is sent when the service flag is off, and errors
    ''' are only logged.
    ''' </summary>
    Private Sub CancelarCapturaSecBio()

        Try
            If Not ServicoRodando() Then Return

            Dim canal As IServidorComunicacao = CriaCanalComunicacaoOnline()
            canal.CancelarCapturarUmaDigital()
            FecharCanalComunicacaoOnline()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Cancels the remote capture, not the local one, which CancelarCapturaUmaDigital handles.
    ''' </summary>
    Public Sub CancelarCapturaUma()
        CancelarCapturaSecBio()
    End Sub

#Region " Métodos para o Servidor de Acesso Online "

    ''' <summary>
    ''' Falls back to the local configuration text when the service flag is off. With the service
    ''' on, the server's text is returned, or an empty string when the call fails.
    ''' </summary>
    Private Function RetornarConfiguracaoSecBio() As String

        If Not ServicoRodando() Then
            Return RetornarConfiguracao()
        End If

        Dim resultado As String = ""
        Try
            Dim canal As IServidorComunicacao = CriaCanalComunicacaoOnline()
            resultado = canal.RetornarConfiguracaoSecBio
            FecharCanalComunicacaoOnline()

        Catch ex As Exception
            Log.GravaLog(ex)
        End Try
        Return resultado

    End Function

    Public Function CarregarConfig() As String
        Return RetornarConfiguracaoSecBio()
    End Function

    ''' <summary>
    ''' Takes the id of the first equipamentos row with tipo 25; it returns 0 when there is no such
    ''' row.
    ''' </summary>
    Public Function RetornaIdEquipamentoSecBio() As Integer

        Dim resultado As Integer
        Using dt As DataTable = m_consultas.RetornaTabela("select id from equipamentos where tipo = 25", 1)
            If dt.Rows.Count > 0 Then
                resultado = dt.Rows(0)("id")
            End If
        End Using

        Return resultado
    End Function

    ''' <summary>
    ''' Takes the codigo of the same kind of row, or an empty string when there is none; onStatus
    ''' sends it with MudouEstadoConexao.
    ''' </summary>
    Public Function RetornarCodigoEquipamentoSecBio() As String
        Dim resultado As String = String.Empty
        Using dt As DataTable = m_consultas.RetornaTabela("select codigo from equipamentos where tipo = 25", 1)
            If dt.Rows.Count > 0 Then
                resultado = dt.Rows(0)("codigo").ToString
            End If
        End Using
        Return resultado
    End Function

    Private Function ServicoRodando() As Boolean
        ' Only the exact text "True" counts as running; "true" or an empty value does not.
        Dim rodando As Boolean = m_consultas.LerConfig(Online.RODANDO_SERVICO).Equals("True")
        If rodando Then Return True
        Return False
    End Function

#End Region

    ''' <summary>
    ''' No template means an enrollment capture; a template to compare means a plain capture. The
    ''' work is then done by the server through CapturaDigitalSecBio.
    ''' </summary>
    Public Function CapturaUma(Optional ByVal TemplateComparar As Byte() = Nothing) As TemplateScanner

        Dim idEquipamento As Integer = RetornaIdEquipamentoSecBio()

        If TemplateComparar Is Nothing Then
            m_fazerCadastramentoDigital = True
        Else
            m_fazerCadastramentoDigital = False
        End If

        Return CapturaDigitalSecBio(TemplateComparar)

    End Function

    ''' <summary>
    ''' Does nothing: capture and the reload timer carry on running.
    ''' </summary>
    Public Sub PausarOnline() Implements EquipamentoOnline.PausarOnline
    End Sub

    ''' <summary>
    ''' Does nothing, matching PausarOnline.
    ''' </summary>
    Public Sub ContinuarOnline() Implements EquipamentoOnline.ContinuarOnline
    End Sub
End Class
