Imports Galnelia.WatchComm.Comunicacao
Imports Ponto4Online
Imports Xunit

' Relógios Dimep (código 1, id 10) e Madis Rodbel (código 2, id 11) servidos pelo Online, com os relógios simulados.
Public Class WatchCommTestes

    ''' <summary>
    ''' Builds a folder with two simulated clocks. Each clock has a subfolder holding a Config file
    ''' and a punch file named after its IP and port. CriarPasta runs under a suppressed scope, for
    ''' the reason given in the comment inside.
    ''' </summary>
    Private Shared Function Preparar(ByVal batidasDimep() As String, ByVal batidasMadis() As String) As String
        Dim pasta As String
        ' No Mono, o ServiceHost.Open de um teste anterior deixa uma transação ambiente concluída nesta thread.
        Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
            pasta = CriarPasta()
        End Using
        Consultar(pasta, "insert into equipamentos (id, codigo, tipo) values (10, 1, 100), (11, 2, 101)")
        Consultar(pasta, "insert into funcionarios (id, n_identificador, nome, pis) values (1, '100', 'Ana', '12345678901'), (2, '200', 'Bruno', '10987654321')")
        Consultar(pasta, "insert into empresas (razao_social, documento) values ('Empresa Teste', '12345678000199')")
        ' Each entry is split into name, code, port and TempoGetMRP: Dimep gives folder Dimep,
        ' Config1.txt, port 3001, VersaoFirmware=01 and TempoGetMRP=1; Madis gives Config2.txt,
        ' port 3002, 02 and 3600.
        For Each r In {"Dimep 1 3001 1", "Madis 2 3002 3600"}
            Dim p() As String = r.Split(" "c)
            IO.Directory.CreateDirectory(pasta & p(0))
            IO.File.WriteAllLines(Arquivo(pasta, p(0), "Config" & p(1) & ".txt"), {"Ip=127.0.0.1", "Porta=" & p(2), "VersaoFirmware=0" & p(1), "TempoGetMRP=" & p(3)})
            ' The punch list goes to the matching clock by folder name.
            IO.File.WriteAllLines(Arquivo(pasta, p(0), "127.0.0.1_" & p(2) & ".batidas.txt"), If(p(0) = "Dimep", batidasDimep, batidasMadis))
        Next
        Return pasta
    End Function

    Private Shared Function Arquivo(ByVal pasta As String, ByVal relogio As String, ByVal nome As String) As String
        Return IO.Path.Combine(pasta, relogio, nome)
    End Function

    <Fact>
    Public Sub BatidaDoRelogioViraEventoEBatidaEFicaConfirmada()
        ' Only the first PIS belongs to an employee, so one punch row is expected, but both
        ' records must reach Recebidos.
        Dim pasta As String = Preparar({"15/12/2026 08:00 12345678901", "15/12/2026 08:05 55555555555"}, {})
        Dim servidor As Online = IniciarServidor(pasta)
        Try
            Assert.True(Esperar(Function() Consultar(pasta, "select * from batidas").Rows.Count = 1))
            Dim batida As DataRow = Consultar(pasta, "select funcionario_id, hora, equipamento_id, nsr from batidas").Rows(0)
            ' SQLite integer columns come back as Long, hence 1L and 10L; the NSR is stored padded
            ' to nine digits.
            Assert.Equal({1L, "08:00", 10L, "000000001"}, batida.ItemArray)
            ' Gives the server time to write the Recebidos file.
            Threading.Thread.Sleep(2500)
            Dim recebidos() As String = IO.File.ReadAllLines(IO.Directory.GetFiles(IO.Path.Combine(pasta, "Recebidos"))(0))
            ' Each line holds the record's nine-digit NSR followed by the date and time digits and
            ' the PIS, including the record whose PIS matches no employee.
            Assert.Equal({"0000000013151220260800012345678901", "0000000023151220260805055555555555"}, recebidos)
            ' After two records the pointer stands at 3, one past the last record read.
            Assert.Contains("Ponteiro=3", IO.File.ReadAllLines(Arquivo(pasta, "Dimep", "127.0.0.1_3001.memoria.txt")))
        Finally
            servidor.Finalizar()
        End Try
    End Sub

    <Fact>
    Public Sub OperacoesMudamEDevolvemOEstadoDoRelogio()
        Dim pasta As String = Preparar({}, {})
        ' Puts the Madis clock 7200 s, or two hours, behind, which is why the first status reads
        ' 119 to 121 minutes old.
        IO.File.WriteAllText(Arquivo(pasta, "Madis", "127.0.0.1_3002.memoria.txt"), "AjusteSegundos=-7200")
        Dim servidor As Online = IniciarServidor(pasta)
        Dim wcf As New ClienteWcfOnline
        Try
            Dim c As IServidorComunicacao = Cliente(wcf)
            Dim status As EstruturaStatus = Nothing
            Assert.False(c.ObterStatusMadisDimep(2, status).Erro)
            Assert.InRange((Date.Now - status.DataHora).TotalMinutes, 119, 121)
            Assert.False(c.EnviarDataHoraMadisDimep(2).Erro)
            Assert.Equal("Empresa enviada: Empresa Teste", c.EnviarEmpresaMadisDimep(2).Mensagem)
            Assert.False(c.EnviarFuncionariosMadisDimep(2).Erro)
            c.ObterStatusMadisDimep(2, status)
            Assert.InRange((Date.Now - status.DataHora).TotalMinutes, -1, 1)
            ' The firmware version comes from Config2.txt, and the employee count of 2 comes from
            ' EnviarFuncionariosMadisDimep.
            Assert.Equal({"Empresa Teste", "02", "2"}, {status.Empresa, status.VersaoFirmware, status.TotalFuncionarios.ToString})

            Dim digitais As New List(Of Biometria) From {New Biometria With {.Pis = "12345678901", .Template = "AAEC"},
                                                         New Biometria With {.Pis = "10987654321", .Template = "AQID"}}
            Assert.False(c.EnviarDigitaisMadisDimep(2, digitais).Erro)
            ' Sending marks each Biometria as sent.
            Assert.True(digitais.All(Function(d) d.Enviada))
            Assert.False(c.ApagarDigitaisMadisDimep(2, {"10987654321"}).Erro)
            c.ListarBiometriasMadisDimep(2, digitais)
            Assert.Equal("12345678901 AAEC", digitais.Single.Pis & " " & digitais.Single.Template)
            ' Removing the employee's registration also removes their fingerprint, and the
            ' credential left is the other employee, whose badge is their identifier.
            Assert.False(c.ApagarCadastroDeFuncionariosMadisDimep(2, New List(Of Credencial) From {New Credencial With {.Pis = "12345678901"}}).Erro)
            c.ListarBiometriasMadisDimep(2, digitais)
            Assert.Empty(digitais)
            Dim credenciais As List(Of Credencial) = Nothing
            c.ObterCredenciaisMadisDimep(2, credenciais)
            Assert.Equal("10987654321 Bruno 200", credenciais.Single.Pis & " " & credenciais.Single.Nome & " " & credenciais.Single.Cracha)
            ' The overloads with no list clear everything.
            Assert.False(c.ApagarDigitaisMadisDimep(2).Erro)
            Assert.False(c.ApagarCadastroDeFuncionariosMadisDimep(2).Erro)
            c.ObterCredenciaisMadisDimep(2, credenciais)
            Assert.Empty(credenciais)

            Assert.False(c.EnviarConfiguracoesMadisDimep(2, New Configuracoes With {.Mensagem = "Bom dia", .IntervaloEntreBatidas = 5}).Erro)
            Assert.False(c.EnviarConfiguracoesParciaisMadisDimep(2, New Configuracoes With {.SenhaMenu = "1234"}).Erro)
            Dim config As New Configuracoes
            Assert.False(c.ReceberConfiguracoesMadisDimep(2, config).Erro)
            Assert.Equal({"Bom dia", "5", "1234"}, {config.Mensagem, config.IntervaloEntreBatidas.ToString, config.SenhaMenu})
            ' The full send replaces every setting, so Mensagem is gone afterwards. The partial
            ' send kept the earlier Mensagem and interval.
            c.EnviarConfiguracoesMadisDimep(2, New Configuracoes With {.SenhaMenu = "9"})
            c.ReceberConfiguracoesMadisDimep(2, config)
            Assert.Null(config.Mensagem)
            c.CancelarComunicacaoMadisDimep(2)
            Assert.False(c.ObterStatusMadisDimep(2, status).Erro)
            ' com o on-line parado pelo OFF2, a operação vai direto ao relógio
            Using tcp As New Net.Sockets.TcpClient("127.0.0.1", Online.NUMERO_PORTA_TCP_REC)
                ' OFF2 stops on-line handling of code 2; the next operation must still succeed by
                ' talking to the clock directly.
                tcp.GetStream().Write(Text.Encoding.ASCII.GetBytes("OFF2"), 0, 4)
            End Using
            Threading.Thread.Sleep(2000)
            Assert.False(c.EnviarDataHoraMadisDimep(2).Erro)
        Finally
            wcf.FecharCanalComunicacaoOnline()
            servidor.Finalizar()
        End Try
    End Sub

    <Fact>
    Public Sub PonteiroMRPBobinaEEquipamentoDesconhecido()
        Dim pasta As String = Preparar({"15/12/2026 08:00 12345678901"}, {"bobina 3", "15/12/2026 08:00 12345678901", "16/12/2026 09:00 10987654321"})
        Dim servidor As Online = IniciarServidor(pasta)
        Dim wcf As New ClienteWcfOnline
        Try
            Dim c As IServidorComunicacao = Cliente(wcf)
            Dim status As EstruturaStatus = Nothing
            ' Waits until on-line reading has moved the pointer past both records, so
            ' ReceberRegistros returns nothing at first.
            Assert.True(Esperar(Function() c.ObterStatusMadisDimep(2, status) IsNot Nothing AndAlso status.PonteiroMRP = 3))
            Dim lista As List(Of Batida) = Nothing
            c.ReceberRegistrosMadisDimep(2, lista)
            Assert.Empty(lista)
            ' Repositioning by date skips the first record, leaving NSR 2 with its PIS padded to
            ' 12 digits.
            Assert.False(c.ReposicionarPonteiroMRPMadisDimep(2, New Date(2026, 12, 16)).Erro)
            c.ReceberRegistrosMadisDimep(2, lista)
            Assert.Equal("2 010987654321", lista.Single.NSR & " " & lista.Single.Pis)
            Assert.False(c.ReposicionarPonteiroMRPMadisDimep(2, "1").Erro)
            c.ReceberRegistrosMadisDimep(2, lista)
            Assert.Equal(2, lista.Count)
            ' With no argument the pointer returns to 1.
            Assert.False(c.ReposicionarPonteiroMRPMadisDimep(2).Erro)
            c.ObterStatusMadisDimep(2, status)
            Assert.Equal(1, status.PonteiroMRP)

            Assert.Equal("Bobina com papel para 1 comprovantes", c.ObterStatusBobinaMadisDimep(2).Mensagem)
            ' The Dimep punch file has no bobina line, and its status reports no paper.
            Assert.Equal("Bobina sem papel", c.ObterStatusBobinaMadisDimep(1).MensagemErro)
            ' O relógio é achado pelo código: o id (10) não é um equipamento.
            Assert.Equal("Equipamento não encontrado", c.EnviarDataHoraMadisDimep(10).MensagemErro)
        Finally
            wcf.FecharCanalComunicacaoOnline()
            servidor.Finalizar()
        End Try
    End Sub

End Class
