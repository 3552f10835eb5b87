Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.Threading.Tasks
Imports Ponto4Online
Imports Xunit

''' <summary>Servidor: scanner de digitais (tipo 25), clientes (AcessoOnline, LiberarAcesso, status), canal ON/OFF, aviso por e-mail e reconexão ao banco.</summary>
Public Class ServidorTestes

    Private m_pasta As String
    Private m_servidor As Online
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this client and the handler that Iniciar
    ''' attaches to it belong to one test only.
    ''' </summary>
    Private m_cliente As New ClienteWcfOnline
    Private m_canal As IServidorComunicacao
    ''' <summary>
    ''' Filled by the AcessoOnlineVisualizador callback, which runs off the test thread, so
    ''' additions are locked and the tests poll its count through Esperar.
    ''' </summary>
    Private ReadOnly m_acessos As New List(Of DadosAcessoOnline)

    ''' <summary>Pasta do produto com Ana (123), Bruno (456) e o scanner código 5 (pasta griaule\Leitor1); servidor iniciado e cliente registrado.</summary>
    Private Sub Iniciar(ParamArray configs() As String)
        m_pasta = CriarPasta()
        ' Employee ids 1 and 2 hold the identifiers 123 and 456, which LiberarAcesso and the
        ' access assertions use later.
        Consultar(m_pasta, "insert into funcionarios (id, n_identificador, nome, pis) values (1, '123', 'Ana Souza', '12345678901'), (2, '456', 'Bruno Lima', '10987654321')")
        ' Equipment id 1 has code 5: Batidas filters on id 1, while the OFF5/ON5 commands and the
        ' e-mail text use the code.
        Consultar(m_pasta, "insert into equipamentos (id, codigo, descricao, tipo, tipo_com, on_line) values (1, 5, 'Scanner', 25, 0, 1)")
        ' Extra configs arrive as name/value pairs, so an odd count makes configs(i + 1) run out
        ' of range.
        For i As Integer = 0 To configs.Length - 1 Step 2
            Consultar(m_pasta, "insert into configs (nome, valor) values (@p0, @p1)", configs(i), configs(i + 1))
        Next
        ' Both the reader folder and GRIAULE_SCANNERS must be in place before IniciarServidor,
        ' because the scanner list is expected to show Leitor1 as connected.
        Directory.CreateDirectory(Leitor)
        Environment.SetEnvironmentVariable("GRIAULE_SCANNERS", Path.Combine(m_pasta, "griaule"))
        m_servidor = IniciarServidor(m_pasta)
        ' The handler is attached before the channel is created, so no callback for this client
        ' can arrive before m_acessos is being filled.
        AddHandler m_cliente.AcessoOnlineVisualizador, Sub(d)
                                                           SyncLock m_acessos
                                                               m_acessos.Add(d)
                                                           End SyncLock
                                                       End Sub
        m_canal = Cliente(m_cliente)
        ' Registering the client context comes first, then up to 20 s of polling until equipment 1
        ' reports communicating; every test starts from that state.
        m_canal.AdicionarClienteContexto()
        Assert.True(Esperar(Function() m_canal.RetornaStatusComunicacao(1)))
    End Sub

    ''' <summary>
    ''' The channel is closed before Finalizar.
    ''' </summary>
    Private Sub Parar()
        m_cliente.FecharCanalComunicacaoOnline()
        m_servidor.Finalizar()
    End Sub

    Private ReadOnly Property Leitor As String
        Get
            Return Path.Combine(m_pasta, "griaule", "Leitor1")
        End Get
    End Property

    ''' <summary>Põe um dedo no scanner: minúcias sorteadas pela semente, giradas e deslocadas como numa outra posição.</summary>
    Private Sub PorDedo(ByVal nome As String, ByVal semente As Integer, Optional ByVal giro As Integer = 0, Optional ByVal dx As Integer = 0, Optional ByVal dy As Integer = 0, Optional ByVal quantas As Integer = 16)
        ' The Random with a fixed seed gives the same minutiae every time, so equal seeds mean the
        ' same finger and different seeds mean a different finger.
        Dim r As New Random(semente), rad As Double = giro * Math.PI / 180, linhas As New List(Of String)
        For i As Integer = 1 To quantas
            ' x falls in -78..77 and y in -100..99 around the centre (128, 160); Next excludes its
            ' upper bound.
            Dim x As Integer = r.Next(50, 206) - 128, y As Integer = r.Next(60, 260) - 160, a As Integer = r.Next(0, 360)
            ' Each point is rotated by giro degrees about the centre and then shifted by dx, dy;
            ' with giro 0 and no shift a raw draw of (0, 0) is written as 128 160. The added 360
            ' keeps the angle in 0..359 for giro down to -360.
            linhas.Add(String.Format("{0} {1} {2}", CInt(128 + x * Math.Cos(rad) + y * Math.Sin(rad) + dx), CInt(160 - x * Math.Sin(rad) + y * Math.Cos(rad) + dy), (a + giro + 360) Mod 360))
        Next
        ' The file is written as .tmp and then renamed, so the .txt name only appears once the
        ' content is complete.
        File.WriteAllLines(Path.Combine(Leitor, nome & ".tmp"), linhas)
        File.Move(Path.Combine(Leitor, nome & ".tmp"), Path.Combine(Leitor, nome & ".txt"))
    End Sub

    ''' <summary>
    ''' Counts only punches on equipment id 1, the scanner row.
    ''' </summary>
    Private Function Batidas(ByVal funcionarioId As Integer) As Integer
        Return Consultar(m_pasta, "select id from batidas where funcionario_id = @p0 and equipamento_id = 1", funcionarioId).Rows.Count
    End Function

    <Fact>
    Public Sub ScannerCadastraConfereEIdentificaDigital()
        Iniciar()
        Try
            Assert.Contains("Scanners conectados: Leitor1", m_canal.RetornarConfiguracaoSecBio())
            ' The capture runs in the background and the test sleeps 3 s so the server is already
            ' waiting when the finger file appears.
            Dim captura As Task(Of BiometriaGalnelia.TemplateScanner) = Task.Run(Function() m_canal.CapturarUmaDigital(Nothing, True))
            Thread.Sleep(3000)
            PorDedo("ana1", 1)
            Dim dedo As BiometriaGalnelia.TemplateScanner = captura.Result
            Assert.False(dedo.Falha)
            Assert.Equal(CInt(BiometriaGalnelia.QualidadeBiometria.Alta), dedo.Qualidade)
            ' The returned image is a JPEG: it begins with the FF D8 marker.
            Assert.Equal("FF-D8", BitConverter.ToString(dedo.BytesImagem, 0, 2))
            Consultar(m_pasta, "insert into funcionarios_digitais (funcionario_id, dedo, template_memo, template_qualidade, tipo_biometria) values (1, 1, @p0, 3, 7)", Convert.ToBase64String(dedo.Template))
            ' As digitais são recarregadas a cada 10 s; a conferência ignora a própria digital (id 1).
            Assert.True(Esperar(Function() m_canal.ConferirDigital(dedo.Template, 0), 25))
            Assert.False(m_canal.ConferirDigital(dedo.Template, 1))
            ' Same seed, but only the first 13 of the 16 points, rotated 12 degrees and shifted.
            ' Identification must still pick employee 1 and record exactly one punch.
            PorDedo("ana2", 1, 12, 6, -4, 13)
            Assert.True(Esperar(Function() Batidas(1) = 1))
            ' Seed 7 stored nowhere: access is denied with identifier 0. The two accesses are ana2
            ' and this one, because the enrollment capture creates no access.
            PorDedo("outro", 7)
            Assert.True(Esperar(Function() m_acessos.Count = 2))
            Assert.Equal({"123", "0"}, m_acessos.Select(Function(a) a.NIdentificador))
            Assert.Equal({False, True}, m_acessos.Select(Function(a) a.Negado))
        Finally
            Parar()
        End Try
    End Sub

    <Fact>
    Public Sub CapturaPeloClienteCadastraComparaEFalhaQuandoOServidorPara()
        Iniciar()
        Dim bio As New BiometriaGalnelia(m_pasta)
        Try
            Dim cadastro As Task(Of BiometriaGalnelia.TemplateScanner) = Task.Run(Function() bio.CapturaUma())
            Thread.Sleep(3000)
            PorDedo("ana1", 1)
            Assert.Equal(CInt(BiometriaGalnelia.QualidadeBiometria.Alta), cadastro.Result.Qualidade)
            ' a comparação depois de um cadastramento só lê o dedo, sem estado de cadastramento
            Dim comparacao As Task(Of BiometriaGalnelia.TemplateScanner) = Task.Run(Function() bio.CapturaUma(cadastro.Result.Template))
            Thread.Sleep(3000)
            PorDedo("ana2", 1)
            Assert.Equal(0, comparacao.Result.Qualidade)
            ' o servidor para durante a captura: a falha da chamada volta como falha da captura
            Dim semServidor As Task(Of BiometriaGalnelia.TemplateScanner) = Task.Run(Function() bio.CapturaUma())
            Thread.Sleep(3000)
            ' The server stops while this capture is still waiting for a finger.
            m_servidor.Finalizar()
            ' a resposta não vem, e a chamada falha no tempo limite do canal (1 min)
            Assert.True(semServidor.Wait(90000))
            Assert.True(semServidor.Result.Falha)
            Assert.Equal("Houve um erro ao comunicar com o servidor", semServidor.Result.MensagemFalha)
        Finally
            Parar()
        End Try
    End Sub

    <Fact>
    Public Sub LiberarAcessoCancelarCapturaEControleOffOn()
        Iniciar()
        Try
            ' 456 is employee 2, who is granted and gets one punch; 999 matches no employee and is
            ' denied. The accesses arrive in call order.
            m_canal.LiberarAcesso("456", 1)
            m_canal.LiberarAcesso("999", 1)
            Assert.True(Esperar(Function() m_acessos.Count = 2 AndAlso Batidas(2) = 1))
            Assert.StartsWith("Bruno Lima", m_acessos(0).Mensagem)
            Assert.Equal({False, True}, m_acessos.Select(Function(a) a.Negado))

            Dim espera As IAsyncResult = m_canal.BeginCapturarUmaDigital(Nothing, False, Nothing, Nothing)
            Thread.Sleep(3000)
            Dim outro As New ClienteWcfOnline
            ' The cancel goes through a second channel, because the first one is busy with the
            ' pending capture.
            Cliente(outro).CancelarCapturarUmaDigital()
            outro.FecharCanalComunicacaoOnline()
            Dim resultado As BiometriaGalnelia.TemplateScanner = m_canal.EndCapturarUmaDigital(espera)
            Assert.True(resultado.Falha)
            Assert.Equal("Processo cancelado", resultado.MensagemFalha)

            ' OFF5 solta o scanner (a amostra fica na pasta); ON5 o retoma (a amostra é lida e o acesso decidido).
            Enviar("OFF5")
            ' The pauses let OFF5 take effect before the finger is placed, and then show that the
            ' file is left untouched while the scanner is released.
            Thread.Sleep(1000)
            PorDedo("espera", 7)
            Thread.Sleep(2000)
            Assert.True(File.Exists(Path.Combine(Leitor, "espera.txt")))
            Enviar("ON5")
            Assert.True(Esperar(Function() m_acessos.Count = 3))
            Assert.False(File.Exists(Path.Combine(Leitor, "espera.txt")))

            ' Removing the reader folder disconnects the scanner, so status 1 must become False.
            Directory.Delete(Leitor, True)
            Assert.True(Esperar(Function() Not m_canal.RetornaStatusComunicacao(1)))
        Finally
            Parar()
        End Try
    End Sub

    ''' <summary>
    ''' Sends raw ASCII to the control port with no terminator; the command ends when the connection
    ''' closes.
    ''' </summary>
    Private Shared Sub Enviar(ByVal texto As String)
        Using tcp As New TcpClient("127.0.0.1", Online.NUMERO_PORTA_TCP_REC)
            Dim dados As Byte() = Text.Encoding.ASCII.GetBytes(texto)
            tcp.GetStream().Write(dados, 0, dados.Length)
        End Using
    End Sub

    <Fact>
    Public Sub AvisoPorEmailEnquantoTerminalDesconectado()
        Dim caixa As String = Path.Combine(Path.GetTempPath(), "emails-" & Guid.NewGuid().ToString("N"))
        ' A local SMTP server is run under mono on port 25 and stores each message it receives as
        ' a file in the unique mailbox folder.
        Dim smtp As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" 25 ""{1}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServidorSmtp.exe"), caixa)) With {.UseShellExecute = False})
        Try
            ' A one-unit timeout and a limit of two warnings mean exactly two messages are
            ' expected.
            Iniciar("OnlineAvisoTimeout", "1", "OnlineAvisoVezes", "2", "Email_Endereco_Origem", "ponto@empresa.exemplo",
                    "Email_Endereco_Destino", "ti@empresa.exemplo", "Email_Servidor_SMTP", "127.0.0.1")
            Directory.Delete(Leitor, True)
            Assert.True(Esperar(Function() Directory.Exists(caixa) AndAlso Directory.GetFiles(caixa).Length = 2))
            ' The extra pause checks that no third warning arrives after the limit.
            Thread.Sleep(2500)
            Dim emails As String() = Directory.GetFiles(caixa)
            Assert.Equal(2, emails.Length)
            Dim texto As String = File.ReadAllText(emails(0))
            Assert.Contains("To: ti@empresa.exemplo", texto)
            ' The body is the last line of the stored message, base64-encoded UTF-8.
            Dim corpo As String = texto.Trim().Split(CChar(vbLf)).Last().Trim()
            Assert.Equal("O equipamento 5 não está comunicando.", Text.Encoding.UTF8.GetString(Convert.FromBase64String(corpo)))
        Finally
            Parar()
            smtp.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ReconectaAoBancoQuandoEleVolta()
        Iniciar("OnlineGravarNegados", "TRUE")
        Dim banco As String = m_pasta & "psec.dat", log As String = m_pasta & "Log-Erros.txt"
        ' Counts occurrences by splitting on the marker: a log containing it twice splits into 3
        ' parts, giving 2. A missing log gives 0.
        Dim tentativas As Func(Of Integer) = Function() If(File.Exists(log), File.ReadAllText(log).Split({"Tentativa de reconex"}, StringSplitOptions.None).Length - 1, 0)
        Try
            ' Renaming the file takes the database away while the server keeps running.
            File.Move(banco, banco & ".fora")
            ' Um dedo posto sem banco não derruba o servidor (o erro vai para Log-Erros.txt).
            PorDedo("semBanco", 1)
            Assert.True(Esperar(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("Banco de dados n")))
            m_canal.LiberarAcesso("123", 1)
            Assert.True(Esperar(Function() m_acessos.Count = 1))
            Assert.Equal(" Falha processo    do servidor  ", m_acessos(0).Mensagem)
            Assert.True(Esperar(Function() tentativas() >= 2, 15))
            File.Move(banco & ".fora", banco)
            ' With the database back, at most one more attempt may appear in 11 s, which shows the
            ' reconnect loop stops once it succeeds.
            Dim antes As Integer = tentativas()
            Thread.Sleep(11000)
            Assert.InRange(tentativas(), antes, antes + 1)
            m_canal.LiberarAcesso("123", 1)
            Assert.True(Esperar(Function() Batidas(1) = 1))
            ' Index 1 is the second release, granted now that the database answers.
            Assert.False(m_acessos(1).Negado)
            ' o acesso negado durante a falta do banco fica guardado e é gravado uma vez quando ele volta
            Assert.True(Esperar(Function() Consultar(m_pasta, "select id from acessos_negados where n_identificador = '123'").Rows.Count = 1))
        Finally
            Parar()
        End Try
    End Sub

End Class
