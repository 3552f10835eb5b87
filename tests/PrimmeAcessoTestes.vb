' Testes do ComunicacaoPrimmeAcesso (parte 001) contra o simulador do terminal Henry, em processo.
Imports System.Drawing
Imports System.IO
Imports System.Net.Sockets
Imports ComunicacaoPrimmeAcesso
Imports SimuladorHenry
Imports Xunit

Public Class PrimmeAcessoTestes
    Implements IDisposable

    Private ReadOnly _pasta As String = CriarPasta()
    ''' <summary>
    ''' Ends with the separator, so file names are appended by plain concatenation.
    ''' </summary>
    Private ReadOnly _pasta001 As String = Path.Combine(_pasta, "ComunicacaoPrimmeAcesso") & Path.DirectorySeparatorChar
    Private ReadOnly _porta As Integer
    Private ReadOnly _ouvinte As TcpListener
    Private ReadOnly _sim As Terminal
    Private ReadOnly _primme As New HenryPrimmeAcesso

    ''' <summary>Pasta de produto com o exe do 001 numa subpasta, seu .cfg apontando para o simulador, e o simulador escutando.</summary>
    Public Sub New()
        Directory.CreateDirectory(_pasta001)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ComunicacaoPrimmeAcesso.exe"), _pasta001 & "ComunicacaoPrimmeAcesso.exe")
        Dim livre As New TcpListener(Net.IPAddress.Loopback, 0)
        ' Binding port 0 lets the system pick a free port. The listener is stopped so the
        ' simulator can bind it.
        livre.Start() : _porta = CType(livre.LocalEndpoint, Net.IPEndPoint).Port : livre.Stop()
        ' The simulator keeps its punches in batidas.txt inside the same folder.
        _sim = New Terminal("127.0.0.1", _porta, "PRIMMEACESSO", "1", _pasta001 & "batidas.txt")
        _ouvinte = Programa.Escutar(_sim, "127.0.0.1", _porta)
        File.WriteAllText(_pasta001 & "00001.cfg", _primme.RetornaStringConfigArquivo(New HenryPrimmeAcesso.sDadosConfigs With {.PortaTCP = CUShort(_porta), .DesativarICMP = True, .NumeroEquipamento = 1}))
        ' Configs is shared static state. xUnit builds a new instance per test, so this
        ' constructor resets it each time, including after SemIPNaoConecta blanks the IP.
        Configs.AppPath = _pasta001 : Configs.Numero = "1" : Configs.IP = "127.0.0.1" : Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.TCPIP
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test and frees the simulator's port.
        _ouvinte.Stop()
    End Sub

    ''' <summary>Roda o exe do 001 como o outro programa o chama (com o display do xvfb-run) e espera ele terminar.</summary>
    Private Function Executar(ParamArray args As String()) As Integer
        Dim inicio As New ProcessStartInfo("mono", """" & _pasta001 & "ComunicacaoPrimmeAcesso.exe"" " & String.Join(" ", args)) With {.UseShellExecute = False, .WorkingDirectory = _pasta001}
        inicio.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
        inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        inicio.EnvironmentVariables("LANG") = "pt_BR.UTF-8"
        Using p As Process = Process.Start(inicio)
            Assert.True(p.WaitForExit(120000))
            Return p.ExitCode
        End Using
    End Function

    Private Shared Function LinhaFuncionario(nome As String, pis As String, identificador As String) As String
        ' Fixed-width line: name in 50 characters, PIS in 20, identifier in 20, then "IN" and 20
        ' blanks, for 112 characters in all.
        Return nome.PadRight(50) & pis.PadRight(20) & identificador.PadRight(20) & "IN" & "".PadRight(20)
    End Function

    <Fact>
    Public Sub ConfigRecebeEnviaStatusEMensagens()
        Dim equip As New HenryPrimmeAcesso.stuEQUIPAMENTO With {.Config = CarregaConfig()}
        Assert.False(_primme.RecebeConfiguracoes(equip).ErroComunicacao)
        Dim cfg As HenryPrimmeAcesso.sDadosConfigs = _primme.RetornaConfigArquivo(equip.Config)
        ' The simulator starts with "SIMULADOR" on the display.
        Assert.Equal("SIMULADOR", cfg.MensagemDisplay)
        cfg.MensagemDisplay = "PORTARIA 1"
        cfg.MensagemEntradaLinha1 = HenryPrimmeAcesso.TipoMensagensPadrao.Personalizada
        cfg.MensagemEntradaLinha1Personalizada = "BEM VINDO"
        cfg.Leitor1 = New HenryPrimmeAcesso.sConfigLeitor With {.Configuracao = HenryPrimmeAcesso.ConfiguracoesLeitores.BarrasMifare}
        equip.Config = _primme.RetornaStringConfigArquivo(cfg)
        Assert.False(_primme.EnviaConfiguracoes(equip).ErroComunicacao)
        Assert.False(_primme.EnviaMensagensPadrao(equip).ErroComunicacao)
        Assert.Equal("PORTARIA 1", _sim.Configuracao("MSG_DISPLAY"))
        Assert.Equal("D", _sim.Configuracao("CRIPTO_EN"))
        ' Reloads the file config before reading, so the checked values come back from the
        ' terminal and not from the edited cfg.
        equip.Config = CarregaConfig()
        Assert.False(_primme.RecebeConfiguracoes(equip).ErroComunicacao)
        Assert.False(_primme.RecebeMensagensPadrao(equip).ErroComunicacao)
        cfg = _primme.RetornaConfigArquivo(equip.Config)
        Assert.Equal("PORTARIA 1", cfg.MensagemDisplay)
        Assert.Equal("BEM VINDO", cfg.MensagemEntradaLinha1Personalizada)
        Assert.Equal(HenryPrimmeAcesso.ConfiguracoesLeitores.BarrasMifare, cfg.Leitor1.Configuracao)
        ' One punch is written for the simulator, so the uncollected count must be 1.
        File.WriteAllText(_pasta001 & "batidas.txt", "15/12/2026 08:00:00;123;E" & vbCrLf)
        Dim valor As String = ""
        Assert.False(_primme.RecebeStatus(equip, HenryPrimmeAcesso.TiposStatus.QtdeRegistrosNaoColetados, valor).ErroComunicacao)
        Assert.Equal("1", valor)
    End Sub

    <Fact>
    Public Sub EnvAutomaticoEnviaDataFuncionariosEHorarios()
        ' The middle employee has no identifier and is expected to be left out. envio_ok.txt then
        ' lists the other two PIS values zero-padded to 12 digits, for example "333" becomes
        ' "000000000333".
        File.WriteAllLines(_pasta001 & "fun_sai.txt", {LinhaFuncionario("JOSE DA SILVA", "12345678901", "123"), LinhaFuncionario("SEM IDENTIFICADOR", "222", ""), LinhaFuncionario("ANA LIMA", "333", "456")})
        File.WriteAllLines(_pasta001 & "per_sai.txt", {"0800 090 0111110", "1300 240 0111110", "2300 060 0000001"})
        File.WriteAllLines(_pasta001 & "lst_sai.txt", {"001001002", "002003"})
        File.AppendAllText(_pasta001 & "00001.cfg", vbCrLf & "HabilitaHorarioVerao=True" & vbCrLf & "HorarioVeraoInicio=18/10/2026" & vbCrLf & "HorarioVeraoFim=21/02/2027")
        ' The simulator clock is moved 3 days back. After "data" it must be within one minute of
        ' now.
        _sim.DiferencaRelogio = TimeSpan.FromDays(-3)
        Assert.Equal(0, Executar("env", "2", "1", "127.0.0.1", "data", "funcionarios", "horarios"))
        Assert.True(Math.Abs((_sim.Relogio - Date.Now).TotalMinutes) < 1)
        Assert.Equal("18/10/26]21/02/27", _sim.HorarioVerao)
        Assert.Equal({"JOSE DA SILVA", "ANA LIMA"}, _sim.Usuarios.Values.Select(Function(u) u.Nome).ToArray())
        Assert.Equal({"123", "456"}, _sim.Cartoes.Keys.ToArray())
        ' A leading U+FEFF is trimmed in case the file starts with a byte order mark.
        Assert.Equal({"012345678901", "000000000333"}, File.ReadAllLines(_pasta001 & "envio_ok.txt").Select(Function(l) l.Trim(ChrW(&HFEFF))).ToArray())
        Assert.Equal(3, _sim.Periodos.Count)
        ' "0800 090 0111110" becomes start 08:00 plus 90 minutes, ending 09:30, on days 2 to 6.
        ' "2300 060 0000001" becomes 23:00 to 00:00 on day 7.
        Assert.Equal("1[08:00:00[09:30:00[23456", _sim.Periodos("1"))
        Assert.Equal("3[23:00:00[00:00:00[7", _sim.Periodos("3"))
        Assert.Equal("1[[2[1}2", _sim.Horarios("1"))
    End Sub

    <Fact>
    Public Sub RecColetaBatidasUmaVez()
        ' Three punches are collected twice. The second run must add nothing, leaving only the two
        ' lines for 123 in registros.
        File.WriteAllLines(_pasta001 & "batidas.txt", {"15/12/2026 08:00:00;123;E", "15/12/2026 08:05:10;456;E;30", "15/12/2026 12:00:00;123;S"})
        Assert.Equal(0, Executar("rec", "2", "1", "127.0.0.1"))
        Assert.Equal(0, Executar("rec", "2", "1", "127.0.0.1"))
        Assert.Equal({"00000000000000000123 15/12/2026 08:00 001 E", "00000000000000000123 15/12/2026 12:00 001 S"}, File.ReadAllLines(_pasta001 & "registros.txt"))
        Assert.True(_sim.Batidas.All(Function(b) b.Coletada))
        ' The stored index after three punches is expected to be 4.
        Assert.Equal("4", RetornaValorConfig("UltimoIndiceBatidas"))
    End Sub

    <Fact>
    Public Sub PessoaRecusadaPeloTerminalApareceNaMensagem()
        ' Identifiers 12A, 4X and 5Y are expected to be refused. The log lists them as "identifier
        ' - name", comma-separated, in file order, and only 456 is kept.
        File.WriteAllLines(_pasta001 & "fun_sai.txt", {LinhaFuncionario("ANA LIMA", "333", "456"), LinhaFuncionario("PEDRO ALVES", "444", "12A"), LinhaFuncionario("JOAO", "555", "4X"), LinhaFuncionario("LIA", "666", "5Y")})
        Assert.Equal(0, Executar("env", "2", "1", "127.0.0.1", "funcionarios"))
        Assert.Contains(": 12A - PEDRO ALVES, 4X - JOAO, 5Y - LIA", File.ReadAllText(_pasta001 & "Log-Prisma.txt"))
        Assert.Equal({"456"}, _sim.Usuarios.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub SemIPNaoConecta()
        Configs.IP = ""
        Dim equip As New HenryPrimmeAcesso.stuEQUIPAMENTO With {.Config = CarregaConfig()}
        Assert.Equal("IP não informado", _primme.EnviaDataHora(equip).MensagemErro)
    End Sub

    ''' <summary>Funcionário 1 (identificador 123) com dois dedos no banco; o template do dedo 0 passa por todos os valores de byte.</summary>
    Private Function CadastrarDigitais() As Byte()
        Dim template(383) As Byte
        ' 384 bytes running 0 to 255 and then 0 to 127, so the template covers every byte value.
        ' Finger 1 gets the same bytes reversed.
        For i As Integer = 0 To 383 : template(i) = CByte(i Mod 256) : Next
        Consultar(_pasta, "insert into funcionarios (id, n_identificador, nome) values (1, '123', 'JOSE DA SILVA'), (2, '456', 'ANA LIMA')")
        Consultar(_pasta, "insert into funcionarios_digitais (funcionario_id, dedo, template) values (1, 0, @p0), (1, 1, @p1)", template, template.Reverse().ToArray())
        Return template
    End Function

    <Fact>
    Public Sub EnvDigEDelDigLevamEApagamAsDigitaisNoTerminal()
        Dim template As Byte() = CadastrarDigitais()
        Assert.Equal(0, Executar("env_dig", "2", "1", "127.0.0.1", "1", "batidas"))
        Assert.Equal({0, 1}, _sim.Digitais("123").Keys.ToArray())
        ' Latin-1 maps each byte 0 to 255 to one character, so GetBytes returns exactly the stored
        ' template.
        Assert.Equal(template, Programa.Latin1.GetBytes(_sim.Digitais("123")(0)))
        Assert.Equal(0, Executar("del_dig", "2", "1", "127.0.0.1", "1", "batidas"))
        Assert.False(_sim.Digitais.ContainsKey("123"))
        ' Employee 2 has no digitals. The run still exits 0 and logs the message.
        Assert.Equal(0, Executar("env_dig", "2", "1", "127.0.0.1", "2", "batidas"))
        Assert.Contains("Não há digitais cadastradas para este funcionário", File.ReadAllText(_pasta001 & "Log-Prisma.txt"))
    End Sub

    <Fact>
    Public Sub DigListaAsDigitaisDoTerminalEmPaginasAteOErro26()
        ' 60 identifiers, each holding one 384-character template, are expected to come back in
        ' order across several pages.
        For i As Integer = 1 To 60
            _sim.Digitais(i.ToString()) = New SortedDictionary(Of Integer, String) From {{0, New String("x"c, 384)}}
        Next
        Dim equip As New HenryPrimmeAcesso.stuEQUIPAMENTO With {.Config = CarregaConfig()}
        Assert.Equal(HenryPrimmeAcesso.ResultadoConectar.OK, _primme.Conectar(equip))
        Dim lista As String() = Nothing
        Assert.Equal(HenryPrimmeAcesso.ResultadosComunicacao.OK, _primme.ReceberListaDigitais(lista))
        Assert.Equal(Enumerable.Range(1, 60).Select(Function(i) i.ToString()), lista)
        ' The delete runs on the connection left open by Conectar.
        Assert.Equal(HenryPrimmeAcesso.ResultadosComunicacao.OK, _primme.ApagarDigitais({"7"}))
        Assert.False(_sim.Digitais.ContainsKey("7"))
    End Sub

    <Fact>
    Public Sub CadDigRecusaAmostraFracaEDedoDiferente()
        Dim amostras As String = _pasta001 & "scanner" & Path.DirectorySeparatorChar
        Directory.CreateDirectory(amostras)
        Environment.SetEnvironmentVariable("SUPREMA_AMOSTRAS", amostras)
        Dim tpl(383) As Byte
        ' Samples 1 and 3 use full-contrast stripes, and sample 2 uses low-contrast ones. Samples
        ' 1 and 2 share a template of bytes 1, while sample 3's is bytes 2.
        For Each amostra In {Tuple.Create("1", 0, 255, CByte(1)), Tuple.Create("2", 120, 136, CByte(1)), Tuple.Create("3", 0, 255, CByte(2))}
            Using bmp As New Bitmap(40, 40)
                For x As Integer = 0 To 39 : For y As Integer = 0 To 39
                        ' Stripes 4 pixels wide alternate by the parity of x \ 4.
                        Dim v As Integer = If((x \ 4) Mod 2 = 0, amostra.Item2, amostra.Item3)
                        bmp.SetPixel(x, y, Color.FromArgb(v, v, v))
                    Next : Next
                bmp.Save(amostras & amostra.Item1 & ".bmp", Imaging.ImageFormat.Bmp)
            End Using
            File.WriteAllBytes(amostras & amostra.Item1 & ".tpl", Enumerable.Repeat(amostra.Item4, 384).ToArray())
        Next
        Try
            ' The four calls are expected to meet samples 1, 2 and 3 in turn and then find none.
            ' That gives a good capture, poor quality, a template unlike the first, and finally a
            ' capture error.
            Dim primeira = _primme.CapturaScannerSuprema(40, False)
            Assert.False(primeira.Falha)
            Assert.Equal(100, primeira.Qualidade)
            Assert.Equal("A imagem capturada não é de boa qualidade. Por favor, tente posicionar o dedo no centro do scanner", _primme.CapturaScannerSuprema(40, False, primeira.Template).MensagemFalha)
            Assert.Equal("Digital não é semelhante à última informada", _primme.CapturaScannerSuprema(40, False, primeira.Template).MensagemFalha)
            Assert.Equal("Houve um erro ao capturar a digital", _primme.CapturaScannerSuprema(40, False).MensagemFalha)
        Finally
            ' Cleared so other tests do not read the sample folder.
            Environment.SetEnvironmentVariable("SUPREMA_AMOSTRAS", Nothing)
        End Try
    End Sub

End Class
