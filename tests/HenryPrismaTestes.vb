' Testes dos relógios Henry Prisma/Primme no servidor (tipo 18 aberto, o servidor liga; tipo 26 cifrado, o relógio liga), com o simulador.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Galnelia.Com8x.Comunicacao8x
Imports Ponto4Online
Imports Xunit

''' <summary>Pasta do produto com os dois relógios em equipamentos, seus Prisma\NNNNN.cfg de exemplo, os simuladores e o servidor.</summary>
Public Class HenryPrismaAmbiente
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body, so the product
    ''' folder and both clock folders exist before rows are inserted and simulators start.
    ''' </summary>
    Public ReadOnly Pasta As String = CriarPasta()
    ''' <summary>
    ''' Each clock gets its own folder holding terminal.txt settings and an afd.txt that already has
    ''' one stored record, which BatidasGuardadasVemPorNsrENovasComoEvento expects to arrive through
    ''' RR.
    ''' </summary>
    Public ReadOnly Relogio18 As String = NovoRelogio("Porta=3018", "0000000013150120260800012345678901")
    ''' <summary>
    ''' Only this clock runs in TCP mode with a user and password. Sessao sends "admin" and the
    ''' password it is given, so "1234" logs in and any other value is refused.
    ''' </summary>
    Public ReadOnly Relogio26 As String = NovoRelogio("Porta=3026" & vbLf & "ModoTcp=1" & vbLf & "Usuario=admin" & vbLf & "Senha=1234", "0000000013150120260801012345678901")
    ''' <summary>
    ''' Set on a separate thread in the constructor. Tests read it to query the link status per
    ''' equipment id.
    ''' </summary>
    Public Servidor As Online
    Public ReadOnly Cliente As New ClienteWcfOnline
    ''' <summary>Um canal só para a classe: no Mono, abrir outro logo depois de fechar um às vezes fica esperando o servidor.</summary>
    Public Canal As IServidorComunicacao

    Public Sub New()
        ' Ids 1 and 2 hold codes 18 and 26. Sessao maps code "18" to id 1 and any other code to id
        ' 2 when it checks status.
        Consultar(Pasta, "insert into equipamentos (id, codigo, tipo) values (1, 18, 18), (2, 26, 26)")
        ' The afd lines the tests write are expected to resolve to this employee, funcionario_id
        ' 1.
        Consultar(Pasta, "insert into funcionarios (id, n_identificador, nome, pis) values (1, '7', 'Ana', '12345678901')")
        Directory.CreateDirectory(Pasta & "Prisma")
        For Each cfg As String In {"00018.cfg", "00026.cfg"}
            ' Copied from the test output folder. BatidasGuardadasVemPorNsrENovasComoEvento later
            ' expects 00018.cfg to have been rewritten with the last NSR seen.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Prisma", cfg), Pasta & "Prisma/" & cfg)
        Next
        ' In VB each For Each iteration gets a fresh relogio, so each thread's lambda runs its own
        ' clock folder. Background threads keep the simulators from holding the test process open.
        For Each relogio As String In {Relogio18, Relogio26}
            Dim t As New Threading.Thread(Sub() SimuladorHenry.TerminalPrisma.Executar(relogio)) With {.IsBackground = True}
            t.Start()
        Next
        ' numa thread à parte: no Mono o ServiceHost.Open deixa uma transação ambiente na thread que o abre
        Dim inicio As New Threading.Thread(Sub() Servidor = IniciarServidor(Pasta))
        inicio.Start()
        ' Join makes Servidor assigned before the channel opens and before any test reads it.
        inicio.Join()
        Canal = Produto.Cliente(Cliente)
    End Sub

    Private Shared Function NovoRelogio(ByVal terminal As String, ByVal afd As String) As String
        ' The first 8 hex digits of a new GUID give each clock a separate folder per run.
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "relogio-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(pasta)
        File.WriteAllText(Path.Combine(pasta, "terminal.txt"), terminal & vbLf)
        File.WriteAllText(Path.Combine(pasta, "afd.txt"), afd & vbCrLf)
        Return pasta
    End Function

    ''' <summary>
    ''' The client channel is closed before the server stops.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Cliente.FecharCanalComunicacaoOnline()
        Servidor.Finalizar()
    End Sub

End Class

Public Class HenryPrismaTestes
    Implements IClassFixture(Of HenryPrismaAmbiente)

    Private ReadOnly amb As HenryPrismaAmbiente

    Public Sub New(ByVal ambiente As HenryPrismaAmbiente)
        amb = ambiente
    End Sub

    ''' <summary>
    ''' Returns "" when the file is missing, so an emptied file and a deleted file both pass the
    ''' Trim() = "" checks.
    ''' </summary>
    Private Function Arquivo(ByVal relogio As String, ByVal nome As String) As String
        Dim caminho As String = Path.Combine(relogio, nome)
        Return If(File.Exists(caminho), File.ReadAllText(caminho), "")
    End Function

    ''' <summary>Abre uma sessão Com8x pelo WCF no relógio (espera o online conectar), roda a ação e desconecta.</summary>
    Private Function Sessao(ByVal codigo As String, ByVal senha As String, ByVal acao As Action(Of IServidorComunicacao)) As ResultadoConectar
        ' Waits up to the given limit for the server's online link to the clock, since the command
        ' session goes through it.
        Assert.True(Esperar(Function() amb.Servidor.RetornaStatusComunicacao(If(codigo = "18", 1, 2)), 30))
        Dim porta As String = If(codigo = "18", "3018\1\0\\\0", "3026\1\0\admin\" & senha & "\1")
        Dim resultado As ResultadoConectar = amb.Canal.Conectar(codigo & "\127.0.0.1\" & porta & "\127.0.0.1\2\0\1")
        Try
            If resultado = ResultadoConectar.Conectado Then acao(amb.Canal)
        Finally
            amb.Canal.Desconectar(codigo)
        End Try
        Return resultado
    End Function

    <Fact>
    Public Sub BatidasGuardadasVemPorNsrENovasComoEvento()
        ' as linhas que já estavam em afd.txt antes de o servidor conectar vêm pelo RR
        Assert.True(Esperar(Function() Consultar(amb.Pasta, "select * from batidas where hora in ('08:00', '08:01')").Rows.Count = 2, 30))
        ' Records appended while the link is up are expected to arrive as events, each stored with
        ' nsr '000000002'.
        File.AppendAllText(Path.Combine(amb.Relogio18, "afd.txt"), "0000000023150120261200012345678901" & vbCrLf)
        File.AppendAllText(Path.Combine(amb.Relogio26, "afd.txt"), "0000000023150120261201012345678901" & vbCrLf)
        Assert.True(Esperar(Function() Consultar(amb.Pasta, "select * from batidas where nsr = '000000002' and funcionario_id = 1").Rows.Count = 2, 30))
        ' Only the first file in Recebidos is read here. Later the test concatenates all of them.
        Dim recebidos As String = File.ReadAllText(Directory.GetFiles(amb.Pasta & "Recebidos")(0))
        Assert.Contains("0000000023150120261201012345678901", recebidos)
        ' The code-18 clock's cfg is expected to record the last NSR it received.
        Assert.Contains("UltimoNSR=2", File.ReadAllText(amb.Pasta & "Prisma/00018.cfg"))
        ' uma batida feita durante uma sessão de comandos chega depois dela, uma vez só, e a seguinte também
        For Each codigo As String In {"18", "26"}
            ' The time part is "13" or "14" followed by the code, so clock 18 yields '13:18' and
            ' '14:18', and clock 26 yields '13:26' and '14:26'. The hours therefore tell the
            ' clocks apart.
            Dim afd As String = Path.Combine(If(codigo = "18", amb.Relogio18, amb.Relogio26), "afd.txt")
            Dim status As String = Nothing
            Sessao(codigo, "1234", Sub(c)
                                       ' The record is written while the session is open. The
                                       ' one-second pause and the ReceberStatus exchange make it
                                       ' pending during a command.
                                       File.AppendAllText(afd, "00000001031501202613" & codigo & "012345678901" & vbCrLf)
                                       Threading.Thread.Sleep(1000)
                                       Assert.Equal(ResultadoComunicacao.Ok, c.ReceberStatus(codigo, TipoStatus.QtdeUsuarios, status))
                                   End Sub)
            ' A second record written after the session ends must also arrive.
            File.AppendAllText(afd, "00000001131501202614" & codigo & "012345678901" & vbCrLf)
        Next
        Assert.True(Esperar(Function() Consultar(amb.Pasta, "select * from batidas where hora in ('13:18', '13:26', '14:18', '14:26')").Rows.Count = 4, 30))
        ' The extra second lets any duplicate delivery land before counting.
        Threading.Thread.Sleep(1000)
        recebidos = String.Concat(Directory.GetFiles(amb.Pasta & "Recebidos").Select(Function(f) File.ReadAllText(f)))
        For Each linha As String In {"1318", "1326", "1418", "1426"}
            ' Assert.Single fails if a line appears twice, which would mean the record was
            ' delivered both during and after the session.
            Assert.Single(recebidos.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.Contains("15012026" & linha)))
        Next
    End Sub

    <Fact>
    Public Sub DataHoraEnviadaERecebida()
        ' VeraoInicio is sent together with the date-time and must be read back unchanged and
        ' stored in terminal.txt.
        Dim enviada As New sDadosDataHora With {.DataHora = New Date(2026, 3, 4, 5, 6, 7), .VeraoInicio = New Date(2026, 10, 18)}
        Dim recebida As New sDadosDataHora
        Assert.Equal(ResultadoConectar.Conectado, Sessao("18", "", Sub(c)
                                                                       Assert.Equal(ResultadoComunicacao.Ok, c.EnviarDataHora("18", enviada))
                                                                       Assert.Equal(ResultadoComunicacao.Ok, c.ReceberDataHora("18", recebida))
                                                                   End Sub))
        Assert.Equal(enviada.DataHora, recebida.DataHora)
        Assert.Equal(enviada.VeraoInicio, recebida.VeraoInicio)
        Assert.Contains("VeraoInicio=18/10/2026", Arquivo(amb.Relogio18, "terminal.txt"))
    End Sub

    <Fact>
    Public Sub FuncionariosEnviadosContadosListadosNoAfdEExcluidos()
        Dim erros As New List(Of String)
        Dim status As String = Nothing, registros As String = Nothing, fim As Boolean
        Sessao("26", "1234", Sub(c)
                                 Dim lista = {New sDadosUsuario With {.Pis = "12345678901", .Nome = "Ana", .Matricula = "7"},
                                              New sDadosUsuario With {.Pis = "123", .Nome = "Sem PIS", .Matricula = "8"}}
                                 Assert.Equal(ResultadoComunicacao.Ok, c.EnviarListaFuncionarios("26", lista, erros))
                                 Assert.Equal(ResultadoComunicacao.Ok, c.ReceberStatus("26", TipoStatus.QtdeUsuarios, status))
                                 ' The records read by NSR are expected to include one with "5"
                                 ' followed by today's date, and fim is expected to end up True.
                                 Assert.Equal(ResultadoComunicacao.Ok, c.ReceberRegistros("26", 50, 1, TipoRecebimento.Nsr, False, registros, fim))
                                 Assert.Equal(ResultadoComunicacao.Ok, c.ExcluirUsuario("26", New DadosUsuarioHexa With {.Pis = "12345678901"}))
                                 ' Deleting the same PIS a second time must report
                                 ' UsuarioNaoEncontrado.
                                 Assert.Equal(ResultadoComunicacao.UsuarioNaoEncontrado, c.ExcluirUsuario("26", New DadosUsuarioHexa With {.Pis = "12345678901"}))
                             End Sub)
        Assert.Equal({"8"}, erros.ToArray())
        ' Only the accepted user is counted.
        Assert.Equal("1", status)
        Assert.True(fim)
        Assert.Contains("5" & Date.Now.ToString("ddMMyyyy"), registros)
        Assert.Equal("", Arquivo(amb.Relogio26, "usuarios.txt").Trim())
    End Sub

    <Fact>
    Public Sub EmpregadorComDocumentoValidoFicaNoRelogio()
        Sessao("26", "1234", Sub(c)
                                 ' A type-1 document of 3 digits is refused with ErroEquipamento.
                                 ' The full document is accepted and stored with fields joined by
                                 ' "]", with an empty field between document and name.
                                 Assert.Equal(ResultadoComunicacao.ErroEquipamento, c.EnviarEmpregador("26", New sDadosEmpregador With {.TipoDocumento = 1, .Documento = "123"}))
                                 Assert.Equal(ResultadoComunicacao.Ok, c.EnviarEmpregador("26", New sDadosEmpregador With {.TipoDocumento = 1, .Documento = "12345678000199", .RazaoSocial = "Firma", .Local = "Centro"}))
                             End Sub)
        Assert.Contains("Empregador=1]12345678000199]]Firma]Centro", Arquivo(amb.Relogio26, "terminal.txt"))
    End Sub

    <Fact>
    Public Sub DigitaisVaoAoRelogioVoltamAoBancoESaoApagadas()
        ' Clears digitals left by other tests, because the fixture's database is shared.
        Consultar(amb.Pasta, "delete from funcionarios_digitais")
        ' Bytes 1, 2, 3, 200 are expected on the clock in Base64 as "AQIDyA==" under finger 3.
        Consultar(amb.Pasta, "insert into funcionarios_digitais (funcionario_id, dedo, template, tipo_biometria) values (1, 3, @p0, 6)", New Byte() {1, 2, 3, 200})
        Dim lista() As String = Nothing
        Sessao("26", "1234", Sub(c)
                                 Assert.Equal(ResultadoComunicacao.Ok, c.EnviaDigitais("26", {"7"}))
                                 Assert.Contains("7;3;AQIDyA==", Arquivo(amb.Relogio26, "digitais.txt"))
                                 ' Adds finger 4 on the clock side. "BAUG" is the Base64 of 4, 5,
                                 ' 6, which RecebeDigitais must store in the database, giving two
                                 ' rows ordered by dedo.
                                 File.AppendAllText(Path.Combine(amb.Relogio26, "digitais.txt"), "7;4;BAUG" & vbLf)
                                 Assert.Equal(ResultadoComunicacao.Ok, c.ReceberListaDigitais("26", lista))
                                 Assert.Equal(ResultadoComunicacao.Ok, c.RecebeDigitais("26", {"7"}))
                                 Assert.Equal(ResultadoComunicacao.Ok, c.ApagarDigitais("26", {"7"}))
                             End Sub)
        ' Only identifier 7 has digitals on the clock.
        Assert.Equal({"7"}, lista)
        Dim dedos As DataTable = Consultar(amb.Pasta, "select dedo, template from funcionarios_digitais order by dedo")
        Assert.Equal(2, dedos.Rows.Count)
        Assert.Equal(New Byte() {4, 5, 6}, CType(dedos.Rows(1)("template"), Byte()))
        Assert.Equal("", Arquivo(amb.Relogio26, "digitais.txt").Trim())
    End Sub

    <Fact>
    Public Sub ConfiguracoesEnviadasVoltamDoRelogio()
        Dim dados As New sDadosConfigs
        Sessao("26", "1234", Sub(c)
                                 Assert.Equal(ResultadoComunicacao.Ok, c.RecebeConfiguracoes("26", dados))
                                 ' The first read returns the port from the clock's terminal.txt.
                                 Assert.Equal(CUShort(3026), dados.PortaTCP)
                                 dados.MensagemDisplay = "BOM DIA"
                                 dados.Volume = 9
                                 Assert.Equal(ResultadoComunicacao.Ok, c.EnviaConfiguracoes("26", dados))
                                 ' A fresh structure ensures the values checked afterwards come
                                 ' from the clock and not from what was just sent.
                                 dados = New sDadosConfigs
                                 Assert.Equal(ResultadoComunicacao.Ok, c.RecebeConfiguracoes("26", dados))
                             End Sub)
        Assert.Equal("BOM DIA", dados.MensagemDisplay)
        Assert.Equal(9, dados.Volume)
    End Sub

    <Fact>
    Public Sub CancelarEncerraAsOperacoesDaSessao()
        Dim status As String = Nothing
        Sessao("26", "1234", Sub(c)
                                 ' After cancelling, the next command returns Cancelado and never
                                 ' fills status.
                                 c.CancelarComunicacao("26")
                                 Assert.Equal(ResultadoComunicacao.Cancelado, c.ReceberStatus("26", TipoStatus.QtdeRegistrosTotais, status))
                             End Sub)
        Assert.Null(status)
    End Sub

    ''' <summary>
    ''' Opens a TCP connection to the server's receive port, writes the text and closes. ASCII gives
    ''' one byte per character, so texto.Length is the byte count. The 2 s pause gives the server
    ''' time to act.
    ''' </summary>
    Private Shared Sub EnviarAoServidor(ByVal texto As String)
        Using tcp As New TcpClient("127.0.0.1", Online.NUMERO_PORTA_TCP_REC)
            tcp.GetStream().Write(Text.Encoding.ASCII.GetBytes(texto), 0, texto.Length)
        End Using
        Threading.Thread.Sleep(2000)
    End Sub

    <Fact>
    Public Sub SessaoComOOnlineDesligadoPeloOffNaoFicaEsperando()
        ' OFF18 stops the online link to clock 18. The Finally sends ON18 so later tests sharing
        ' the fixture find it back.
        EnviarAoServidor("OFF18")
        Try
            ' Run on a Task, so a hang shows up as the 15 s Wait expiring instead of blocking the
            ' test.
            Dim conectar As Threading.Tasks.Task(Of ResultadoConectar) = Threading.Tasks.Task.Run(Function() amb.Canal.Conectar("18\127.0.0.1\3018\1\0\\\0\127.0.0.1\2\0\1"))
            ' o online parado soltou a ligação com o relógio: a sessão volta sem conectar
            Assert.True(conectar.Wait(15000))
            Assert.Equal(ResultadoConectar.NaoConectado, conectar.Result)
            ' Disconnects even after NaoConectado, to leave the shared channel without a session.
            amb.Canal.Desconectar("18")
        Finally
            EnviarAoServidor("ON18")
        End Try
        Assert.True(Esperar(Function() amb.Servidor.RetornaStatusComunicacao(1), 30))
    End Sub

    <Fact>
    Public Sub LoginComSenhaErradaERecusadoEOOnlineContinua()
        ' With Nothing as the action, only the login result is checked. The 19:00 record then
        ' shows the online link still receives events.
        Assert.Equal(ResultadoConectar.FalhaAutenticacao, Sessao("26", "errada", Nothing))
        File.AppendAllText(Path.Combine(amb.Relogio26, "afd.txt"), "0000000093150120261900012345678901" & vbCrLf)
        Assert.True(Esperar(Function() Consultar(amb.Pasta, "select * from batidas where hora = '19:00'").Rows.Count = 1, 30))
    End Sub

End Class

''' <summary>
''' Runs on its own, with a temporary folder and a listener on 3099 that plays the clock, and no
''' server or fixture.
''' </summary>
Public Class HenryPrismaProtocoloTestes

    ''' <summary>Um EV que chega antes da resposta de um comando é levantado uma vez só (o eco do comando é conferido inteiro).</summary>
    <Fact>
    Public Sub EventoNoMeioDeUmComandoChegaUmaVez()
        Dim pasta As String = Path.Combine(Path.GetTempPath(), "prisma-" & Guid.NewGuid().ToString("N").Substring(0, 8)) & "/"
        Directory.CreateDirectory(pasta & "Prisma")
        ' Points the online at loopback port 3099 with UltimoNSR=0 and ModoTcp=0.
        File.WriteAllText(pasta & "Prisma/00099.cfg", "IPEquipamento=127.0.0.1" & vbLf & "PortaTCP=3099" & vbLf & "DesativarICMP=True" & vbLf & "UltimoNSR=0" & vbLf & "TipoComunicacao=2" & vbLf & "ModoTcp=0" & vbLf)
        Dim ouvinte As New TcpListener(IPAddress.Loopback, 3099)
        ouvinte.Start()
        Dim terminal As New Threading.Thread(
            Sub()
                Using cliente As TcpClient = ouvinte.AcceptTcpClient()
                    Dim fluxo = cliente.GetStream()
                    Dim ansi = Text.Encoding.GetEncoding(1252)
                    Dim buffer(1023) As Byte
                    Dim primeiro As Boolean = True
                    ' Each read from the online is answered with an RR frame. On the first read
                    ' only, an EV frame is written ahead of it, so the event arrives before the
                    ' command's reply.
                    While fluxo.Read(buffer, 0, buffer.Length) > 0
                        If primeiro Then
                            Dim ev = HenryPrismaPrimme.HenryPrismaPrimmeProtocolo.MontaQuadro(ansi.GetBytes("01+EV+000+EV]0000000053150120260900012345678901"))
                            fluxo.Write(ev, 0, ev.Length)
                            primeiro = False
                        End If
                        Dim rr = HenryPrismaPrimme.HenryPrismaPrimmeProtocolo.MontaQuadro(ansi.GetBytes("01+RR+000+0]"))
                        fluxo.Write(rr, 0, rr.Length)
                    End While
                End Using
            End Sub) With {.IsBackground = True}
        terminal.Start()
        Dim eventos As New Concurrent.ConcurrentBag(Of String)
        Dim online As New HenryPrismaPrimme.HenryPrismaPrimmeOnline("99", pasta, False)
        ' A ConcurrentBag is used because the handler runs on the online's thread while the test
        ' thread reads Count.
        AddHandler online.RecebeuEvento, Sub(codigo, linha) eventos.Add(linha)
        online.IniciarOnline()
        Try
            Assert.True(Esperar(Function() eventos.Count > 0, 10))
            ' After the first event, a further 1.5 s must pass with the count still at 1. A second
            ' raise would mean the EV was handled twice.
            Threading.Thread.Sleep(1500)
            Assert.Equal(1, eventos.Count)
        Finally
            ' Stopping the online and the listener in Finally frees port 3099 even when an
            ' assertion fails.
            online.PararOnline()
            ouvinte.Stop()
        End Try
    End Sub

End Class
