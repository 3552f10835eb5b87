' Testes do servidor com terminais Henry 7x (Kernel7x simulado): acesso online, batidas offline, catraca, digitais e estado.
Imports System.IO
Imports Ponto4Online
Imports Xunit

''' <summary>
''' One Produto003 is shared by every test in this class, so database rows and terminal memory pile
''' up across tests whose order is not fixed. Each check is worded to hold whatever ran before it.
''' </summary>
Public Class Henry7xTestes
    Implements IClassFixture(Of Henry7xTestes.Produto003)

    ''' <summary>Terminal 1: TCP/IP, online, com biometria. Terminal 2: serial, online, catraca com controle de giro.</summary>
    Public Class Produto003
        Inherits ProdutoHenry7x
        Public Sub New()
            MyBase.New({1, 1, 1, 1, 0}, {2, 0, 1, 0, 1})
        End Sub
    End Class

    ''' <summary>
    ''' Key of terminal 1's memory, built from its address and port. The serial terminal 2 is keyed
    ''' as "terminal002".
    ''' </summary>
    Private Const TCP As String = "terminal_127.0.0.1_3000"
    Private ReadOnly p As Produto003

    Public Sub New(ByVal produto As Produto003)
        p = produto
    End Sub

    ''' <summary>
    ''' Runs a count query and returns the first cell of the first row as Long, so comparisons use
    ''' Long literals such as 0L.
    ''' </summary>
    Private Function Conta(ByVal sql As String, ByVal ParamArray valores() As Object) As Long
        Return CLng(Consultar(p.Pasta, sql, valores).Rows(0)(0))
    End Function

    <Fact>
    Public Sub CrachaConhecidoLiberadoEGravado()
        p.NoTerminal(TCP, "cracha;123")
        Assert.True(Esperar(Function() p.Memoria(TCP).Contains(";123;canAmbosLados;JOSE DA SILVA   Entrada liberada;3")))
        ' The test expects badge 123 to resolve to funcionario_id 1, and the TCP terminal to
        ' resolve to equipamento_id 1.
        Assert.True(Esperar(Function() Conta("select count(*) from batidas where funcionario_id = 1 and equipamento_id = 1") = 1))
    End Sub

    <Fact>
    Public Sub CrachaDesconhecidoNegadoEGravadoComoNegado()
        ' The trailing S marks an exit, so the denied row is expected with saida = 1.
        p.NoTerminal(TCP, "cracha;999;S")
        Assert.True(Esperar(Function() p.Memoria(TCP).Contains(";999;canNegado;999             Nao cadastrado  ;3")))
        Assert.True(Esperar(Function() Conta("select count(*) from acessos_negados where n_identificador = '999' and equipamento_id = 1 and saida = 1") = 1))
    End Sub

    <Fact>
    Public Sub BatidasOfflineVaoParaBatidasRecebidosERejeitadas()
        ' Two offline records on terminal 2: the known badge 123 goes to batidas and Recebidos,
        ' and the unknown 777 goes to the Rej-Seg folder.
        p.NoTerminal("terminal002", "batida;01/12/2026 07:58;123;E", "batida;01/12/2026 07:59;777;S")
        Assert.True(Esperar(Function() Conta("select count(*) from batidas where funcionario_id = 1 and equipamento_id = 2 and hora = '07:58'") = 1))
        Assert.Contains("01/12/2026 07:58", File.ReadAllText(Directory.GetFiles(p.Pasta & "Recebidos")(0)))
        Assert.True(Esperar(Function() Directory.Exists(p.Pasta & "Rej-Seg") AndAlso File.ReadAllText(Directory.GetFiles(p.Pasta & "Rej-Seg")(0)).Contains("777")))
        ' After collection the [registros] section is expected to be empty, with [afd] directly
        ' after it.
        Assert.Contains("[registros]" & Environment.NewLine & "[afd]", p.Memoria("terminal002"))
    End Sub

    <Fact>
    Public Sub CatracaGravaSoDepoisDoGiro()
        p.NoTerminal("terminal002", "cracha;123")
        Assert.True(Esperar(Function() p.Memoria("terminal002").Contains(";123;canAmbosLados;")))
        ' The fixed pause gives the server time to record the punch too early. A count of 0
        ' afterwards shows the punch waits for the rotation.
        Threading.Thread.Sleep(6000)
        ' hora <> '07:58' leaves out the offline punch that
        ' BatidasOfflineVaoParaBatidasRecebidosERejeitadas may already have written on equipment
        ' 2.
        Dim sql As String = "select count(*) from batidas where equipamento_id = 2 and hora <> '07:58'"
        Assert.Equal(0L, Conta(sql))
        p.NoTerminal("terminal002", "giro")
        Assert.True(Esperar(Function() Conta(sql) = 1))
    End Sub

    <Fact>
    Public Sub DigitalDoBancoCarregadaNoModuloEReconhecida()
        ' The template bytes are expected to reach terminal 1 as uppercase hex (10, 11, 12, 13
        ' become 0A0B0C0D) under [digitais_servidor], paired with identifier 123.
        Consultar(p.Pasta, "insert into funcionarios_digitais (id, funcionario_id, dedo, template, master) values (1, 1, 1, @p0, 0)", New Byte() {10, 11, 12, 13})
        Assert.True(Esperar(Function() p.Memoria(TCP).Contains("[digitais_servidor]" & Environment.NewLine & "123;0;0A0B0C0D"), 25))
        ' Presenting the same hex template with S must identify 123 and release the exit.
        p.NoTerminal(TCP, "dedo;0A0B0C0D;S")
        Assert.True(Esperar(Function() p.Memoria(TCP).Contains(";123;canAmbosLados;JOSE DA SILVA   Saida liberada  ;3")))
    End Sub

    <Fact>
    Public Sub StatusDoTerminalNoServidor()
        Dim cliente As New ClienteWcfOnline
        Dim servidor As IServidorComunicacao = Nothing
        ' Every call on servidor goes through NaThread, the same helper that opens the channel.
        Dim conectado As Func(Of Boolean) = Function()
                                                Dim status As Boolean
                                                ProdutoHenry7x.NaThread(Sub() status = servidor.RetornaStatusComunicacao(1))
                                                Return status
                                            End Function
        ProdutoHenry7x.NaThread(Sub() servidor = Produto.Cliente(cliente))
        Assert.True(Esperar(conectado))
        ' conectado;0 must turn the status false. conectado;1 then restores it, so later tests
        ' sharing the fixture find the terminal online.
        p.NoTerminal(TCP, "conectado;0")
        Assert.True(Esperar(Function() Not conectado()))
        p.NoTerminal(TCP, "conectado;1")
        ProdutoHenry7x.NaThread(AddressOf cliente.FecharCanalComunicacaoOnline)
    End Sub

End Class
