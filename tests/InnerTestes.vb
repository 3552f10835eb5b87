' Testes do Topdata Inner (tipo 10) no servidor, com as unidades simuladas do EasyInner (stubs/EasyInner).
Imports System.Data
Imports System.IO
Imports Ponto4Online
Imports Xunit

Public Class InnerTestes

    ''' <summary>Pasta do produto com o Inner 001 (serial COM1), o funcionário 1234 e o que acontece na unidade.</summary>
    Private Function Preparar(catraca As Integer, ParamArray unidade() As String) As String
        Dim pasta As String = CriarPasta()
        Consultar(pasta, "insert into equipamentos (id, codigo, descricao, tipo, tipo_com, porta_com, catraca, controlar_giro) values (1, 1, 'Inner', 10, 0, 1, @p0, @p0)", catraca)
        Consultar(pasta, "insert into funcionarios (id, n_identificador, nome) values (1, '0000000000001234', 'Joao da Silva')")
        Consultar(pasta, "insert into configs (nome, valor) values ('OnlineGravarNegados', 'True')")
        Directory.CreateDirectory(pasta & "InnerCom")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InnerCom", "config001.ini"), pasta & "InnerCom/config001.ini")
        File.WriteAllLines(pasta & "InnerCom/unidade001.txt", unidade)
        Environment.SetEnvironmentVariable("EASYINNER_PASTA", pasta & "InnerCom")
        Return pasta
    End Function

    Private Function Enviado(pasta As String) As String
        ' Returns "" until the server has written servidor001.txt.
        Dim arq As String = pasta & "InnerCom/servidor001.txt"
        Return If(File.Exists(arq), File.ReadAllText(arq), "")
    End Function

    ''' <summary>
    ''' Waits for "PORTA FECHADA", so the port is closed before the database is read or the next
    ''' test starts a server.
    ''' </summary>
    Private Sub Finalizar(servidor As Online, pasta As String)
        servidor.Finalizar()
        Assert.True(Esperar(Function() Enviado(pasta).Contains("PORTA FECHADA")))
    End Sub

    <Fact>
    Public Sub ConectaConfiguraEColetaBatidasOffline()
        ' Two records for 1234 and one for 777. The 17:30 one is expected to be stored as an exit.
        ' 777 reaches only Recebidos, not batidas.
        Dim pasta As String = Preparar(0, "BATIDA;14/12/26;08:00;10;1234", "BATIDA;14/12/26;17:30;11;1234", "BATIDA;14/12/26;09:00;10;777")
        Dim servidor As Online = IniciarServidor(pasta)
        Try
            Assert.True(Esperar(Function() Enviado(pasta).Contains("FORMAS DE ENTRADA digitos=16 eco=1 forma=4")))
            Assert.Contains("CONFIGURACAO OFF-LINE padrao_cartao=0 teclado=1 rele1=1/5s", Enviado(pasta))
            Assert.Contains("CONFIGURACAO ON-LINE", Enviado(pasta))
            ' The unit file is expected to be emptied once its records are collected.
            Assert.Equal("", File.ReadAllText(pasta & "InnerCom/unidade001.txt"))
        Finally
            Finalizar(servidor, pasta)
        End Try
        ' Queried after Finalizar, so the server is no longer writing.
        Dim batidas As DataTable = Consultar(pasta, "select hora, saida, equipamento_id from batidas where funcionario_id = 1 order by hora")
        Assert.Equal(2, batidas.Rows.Count)
        Assert.Equal("08:00", batidas.Rows(0)("hora"))
        Assert.True(CBool(batidas.Rows(1)("saida")))
        Dim recebidos As String = File.ReadAllText(Directory.GetFiles(pasta & "Recebidos")(0))
        ' The identifier is left-padded with zeros to 20 digits, so "1234" becomes
        ' "00000000000000001234".
        Assert.Contains("00000000000000001234 14/12/2026 08:00 01 E 00", recebidos)
        Assert.Contains("00000000000000000777 14/12/2026 09:00 01 E 00", recebidos)
        Assert.EndsWith("PORTA FECHADA", Enviado(pasta).TrimEnd())
    End Sub

    <Fact>
    Public Sub CrachaOnlineConhecidoLiberaEDesconhecidoNega()
        ' A known card at entry, an unknown card at exit, and function 7 typed at entry.
        Dim pasta As String = Preparar(0, "CARTAO;E;1234", "CARTAO;S;5555", "FUNCAO;E;7")
        Dim servidor As Online = IniciarServidor(pasta)
        Try
            Assert.True(Esperar(Function() Enviado(pasta).Contains("Nao cadastrado")))
            Dim txt As String = Enviado(pasta)
            ' The reply to the known card is the text between its LEITURA line and the unknown
            ' card's LEITURA line. negado > liberado ensures that order before Substring.
            Dim liberado As Integer = txt.IndexOf("LEITURA origem=2 complemento=1 cartao=0000000000001234")
            Dim negado As Integer = txt.IndexOf("LEITURA origem=2 complemento=0 cartao=0000000000005555")
            Assert.True(liberado > 0 AndAlso negado > liberado)
            Dim resposta As String = txt.Substring(liberado, negado - liberado)
            Assert.Contains("BIP CURTO", resposta)
            Assert.Contains("CATRACA LIBERADA ENTRADA", resposta)
            Assert.Contains("MENSAGEM ""Joao da Silva   Entrada liberada"" por 3s", resposta)
            Assert.Contains("BIP LONGO", txt.Substring(negado))
            ' For an unknown card, the message starts with the card number followed by the padded
            ' "Nao cadastrado  ".
            Assert.Contains("MENSAGEM ""0000000000005555Nao cadastrado  "" por 3s", txt.Substring(negado))
            ' o número de função digitado no teclado é aceito
            Assert.True(Esperar(Function() Enviado(pasta).Contains("MENSAGEM ""   Funcao  07    Identifique-se "" por 3s")))
            Assert.True(Esperar(Function() Consultar(pasta, "select n_identificador from acessos_negados").Rows.Count = 1))
        Finally
            Finalizar(servidor, pasta)
        End Try
        ' Only the entry of employee 1 becomes a punch. The function key and the denied card add
        ' none.
        Assert.Equal(1L, CLng(Consultar(pasta, "select count(*) from batidas where funcionario_id = 1 and saida = 0").Rows(0)(0)))
        Assert.Equal("0000000000005555", Consultar(pasta, "select n_identificador from acessos_negados").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub ComControleDeGiroABatidaSoEntraQuandoACatracaGira()
        ' 1 turns on both the turnstile and rotation control.
        Dim pasta As String = Preparar(1, "CARTAO;E;1234")
        Dim servidor As Online = IniciarServidor(pasta)
        Try
            Assert.True(Esperar(Function() Enviado(pasta).Contains("CATRACA LIBERADA ENTRADA")))
            ' The fixed pause gives the server time to record too early. A count of 0 shows the
            ' punch waits for GIRO.
            Threading.Thread.Sleep(6000)
            Assert.Equal(0L, CLng(Consultar(pasta, "select count(*) from batidas").Rows(0)(0)))
            ' GIRO written to the unit file is expected to produce a LEITURA with origem=6 for the
            ' same card.
            File.AppendAllText(pasta & "InnerCom/unidade001.txt", "GIRO" & vbLf)
            Assert.True(Esperar(Function() Enviado(pasta).Contains("LEITURA origem=6 complemento=1 cartao=0000000000001234")))
            Assert.True(Esperar(Function() CLng(Consultar(pasta, "select count(*) from batidas where funcionario_id = 1").Rows(0)(0)) = 1))
        Finally
            Finalizar(servidor, pasta)
        End Try
    End Sub

End Class
