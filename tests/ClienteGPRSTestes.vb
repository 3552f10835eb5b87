' Testes do ClienteGPRS (002): cada operação roda o ClienteGPRS.exe na pasta do produto, contra o servidor e terminais Henry 7x simulados.
Imports System.IO
Imports System.Text
Imports Ponto4Online
Imports Xunit

''' <summary>Pasta do produto com terminais Henry 7x (h7x\configNNN.c7x, equipamentos tipo 1 / epron 7) e o servidor iniciado.</summary>
Public Class ProdutoHenry7x
    Implements IDisposable

    ''' <summary>
    ''' Pasta is joined directly to file names such as "h7x" and "resultadogprs.txt", so it must end
    ''' with a directory separator.
    ''' </summary>
    Public Pasta As String
    Public Servidor As Online
    ''' <summary>
    ''' Files passed to and from ClienteGPRS.exe are written and read in code page 1252, so accented
    ''' text like "JOSÉ" and "êxito" survives the round trip.
    ''' </summary>
    Public Shared ReadOnly Cp1252 As Encoding = Encoding.GetEncoding(1252)

    ''' <summary>terminais: (codigo, tipo_com, modo do .c7x, biometria, catraca)</summary>
    Public Sub New(ByVal ParamArray terminais()() As Integer)
        ' NaThread joins the worker thread, so the constructor returns only after the folder,
        ' database and server are ready.
        NaThread(Sub() Criar(terminais))
    End Sub

    ''' <summary>
    ''' Each terminal array is (codigo, tipo_com, .c7x mode, biometria, catraca); for example
    ''' {7,0,0,0,0} gives config007.c7x and equipment row 7.
    ''' </summary>
    Private Sub Criar(ByVal terminais()() As Integer)
        Pasta = CriarPasta()
        ' The variable is set process-wide, so the ClienteGPRS.exe started by Rodar inherits it
        ' along with Pasta.
        Environment.SetEnvironmentVariable("KERNEL7X_PASTA", Pasta)
        Directory.CreateDirectory(Pasta & "h7x")
        For Each t() As Integer In terminais
            Dim c7x(62) As String
            For i As Integer = 0 To 62 : c7x(i) = "0" : Next
            c7x(1) = t(2).ToString : c7x(60) = "3000" : c7x(62) = t(3).ToString
            File.WriteAllLines(Pasta & "h7x/config" & t(0).ToString("000") & ".c7x", c7x)
            ' @p0 fills both id and codigo, and @p2 fills both catraca and controlar_giro, so each
            ' terminal's code is also its database id.
            Consultar(Pasta, "insert into equipamentos (id, codigo, tipo, versao_epron, tipo_com, porta_com, ip, catraca, controlar_giro) values (@p0, @p0, 1, 7, @p1, 1, '127.0.0.1', @p2, @p2)", t(0), t(1), t(4))
        Next
        ' The single employee, badge 123, is the one the punches and AFD tests refer to.
        Consultar(Pasta, "insert into funcionarios (id, n_identificador, nome, pis) values (1, '123', 'JOSE DA SILVA', '12345678901')")
        Consultar(Pasta, "insert into configs (nome, valor) values ('OnlineGravarNegados', 'TRUE')")
        ' Every .dll and .exe from the test output is copied so ClienteGPRS.exe can run with Pasta
        ' as its working directory; the folder is new, so copying without overwrite is enough.
        For Each arquivo As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If arquivo.EndsWith(".dll") OrElse arquivo.EndsWith(".exe") Then File.Copy(arquivo, Pasta & Path.GetFileName(arquivo))
        Next
        ' The server starts last, after the database rows and .c7x files it reads are in place.
        Servidor = IniciarServidor(Pasta)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Shutdown runs on its own thread for the same ambient-transaction reason as startup.
        NaThread(AddressOf Servidor.Finalizar)
    End Sub

    ''' <summary>Numa thread própria: no Mono o ServiceHost deixa uma transação ambiente na thread que o abre.</summary>
    Public Shared Sub NaThread(ByVal acao As Threading.ThreadStart)
        Dim t As New Threading.Thread(acao)
        t.Start()
        t.Join()
    End Sub

    ''' <summary>Roda "ClienteGPRS.exe args" na pasta e devolve as linhas de resultadogprs.txt.</summary>
    Public Function Rodar(ByVal ParamArray args() As String) As String()
        ' The old result is removed first so a run that writes nothing cannot pass on a stale
        ' file; ReadAllLines then throws and the test fails.
        File.Delete(Pasta & "resultadogprs.txt")
        ' Each argument is quoted, so Rodar("Sirenes", "3", "10") runs mono ClienteGPRS.exe
        ' "Sirenes" "3" "10".
        Using p As Process = Process.Start(New ProcessStartInfo("mono", "ClienteGPRS.exe """ & String.Join(""" """, args) & """") With {.WorkingDirectory = Pasta, .UseShellExecute = False})
            ' Waits at most 90 seconds; the return value is ignored, and a timeout shows up as a
            ' missing or incomplete result file.
            p.WaitForExit(90000)
        End Using
        Return File.ReadAllLines(Pasta & "resultadogprs.txt", Cp1252)
    End Function

    Public Sub Escrever(ByVal arquivo As String, ByVal ParamArray linhas() As String)
        File.WriteAllLines(Pasta & arquivo, linhas, Cp1252)
    End Sub

    Public Function Ler(ByVal arquivo As String) As String
        Return File.ReadAllText(Pasta & arquivo, Cp1252)
    End Function

    ''' <summary>Linhas que acontecem no terminal (h7x\terminalNNN.txt); espera o terminal lê-las.</summary>
    Public Sub NoTerminal(ByVal nome As String, ByVal ParamArray linhas() As String)
        Escrever("h7x/" & nome & ".txt", linhas)
        ' Waits until the simulated terminal has emptied the file, which is how it shows it has
        ' consumed the lines.
        Assert.True(Esperar(Function() New FileInfo(Pasta & "h7x/" & nome & ".txt").Length = 0))
    End Sub

    Public Function Memoria(ByVal nome As String) As String
        Return Ler("h7x/" & nome & "_memoria.txt")
    End Function

    ''' <summary>Linha de fun_sai.txt (largura fixa) como o programa que chama o ClienteGPRS a escreve.</summary>
    Public Shared Function Funcionario(ByVal matricula As String, ByVal horario As String, ByVal pis As String, ByVal nome As String, ByVal operacao As String) As String
        ' Layout: matricula padded to 20, horario (3), "0", twelve zeros and "00" make 38 chars,
        ' padded to 46; then the PIS right-aligned in 12, the name in 100 and the operation at
        ' column 158, for 159 chars in all.
        Return (matricula.PadRight(20) & horario & "0" & "000000000000" & "00").PadRight(46) & pis.PadLeft(12) & nome.PadRight(100) & operacao
    End Function
End Class

Public Class ClienteGPRSTestes
    Implements IClassFixture(Of ClienteGPRSTestes.Produto002)

    Public Class Produto002
        Inherits ProdutoHenry7x
        Public Sub New()
            ' Fifteen terminals, codes 1 to 15 with every option 0; each test uses its own code so
            ' the shared fixture's terminal memories do not collide.
            MyBase.New(Enumerable.Range(1, 15).Select(Function(c) New Integer() {c, 0, 0, 0, 0}).ToArray())
        End Sub
    End Class

    Private ReadOnly p As Produto002
    Private Shared ReadOnly OK() As String = {"False", "Comunicação concluída com êxito"}
    Private Shared ReadOnly NL As String = Environment.NewLine

    Public Sub New(ByVal produto As Produto002)
        p = produto
    End Sub

    <Fact>
    Public Sub DataHora()
        Assert.Equal(OK, p.Rodar("DataHora", "001"))
        ' The clock command must leave today's date under [datahora] in terminal 001's memory.
        Assert.Contains("[datahora]" & NL & Date.Now.ToString("dd/MM/yyyy"), p.Memoria("terminal001"))
    End Sub

    <Fact>
    Public Sub ListaAcesso()
        p.Escrever("fun_sai.txt", ProdutoHenry7x.Funcionario("123", "999", "", "", "I"), ProdutoHenry7x.Funcionario("456", "001", "", "", "I"))
        p.Escrever("per_sai.txt", "0800 010 01111100")
        p.Escrever("lst_sai.txt", "00101")
        Assert.Equal(OK, p.Rodar("1", "2"))
        ' Horario "999" is expected to become cafLiberado and "001" cafHorario, in the order of
        ' fun_sai.txt.
        Assert.Contains("123;0;cafLiberado;;;0;0;0" & NL & "456;1;cafHorario;", p.Memoria("terminal002"))
        Assert.Contains("[periodos]" & NL & "08:00;10;0;1;1;1;1;1;0;0" & NL & "[horarios]" & NL & "1;01", p.Memoria("terminal002"))
    End Sub

    <Fact>
    Public Sub Sirenes()
        p.Escrever("sir_sai.txt", "08:0001000000", "12:0000000010")
        ' Sirenes takes a third argument here; without it the call fails, as the last test checks.
        Assert.Equal(OK, p.Rodar("Sirenes", "3", "10"))
        Assert.Contains("08:00;10;0;1;0;0;0;0;0;0" & NL & "12:00;10;0;0;0;0;0;0;1;0", p.Memoria("terminal003"))
    End Sub

    <Fact>
    Public Sub Feriados()
        p.Escrever("fer_sai.txt", "25/12/2026")
        Assert.Equal(OK, p.Rodar("Feriados", "4"))
        Assert.Contains("[feriados]" & NL & "25/12/2026", p.Memoria("terminal004"))
    End Sub

    <Fact>
    Public Sub MensagensEspecificas()
        p.Escrever("msge_sai.txt", "BOM DIA;JOSE;5;20/12/26;True;123")
        Assert.Equal(OK, p.Rodar("MensagensEspecificas", "5"))
        ' The two-digit year 26 is expected back as 2026 and "True" as 1.
        Assert.Contains("cmePersonalizada;5;BOM DIA;JOSE;123;20/12/2026;1", p.Memoria("terminal005"))
    End Sub

    <Fact>
    Public Sub Funcoes()
        p.Escrever("fnc_sai.txt", "True;ALMOCO;False;3")
        Assert.Equal(OK, p.Rodar("Funcoes", "6"))
        Assert.Contains("[funcoes]" & NL & "1;0;ALMOCO;3", p.Memoria("terminal006"))
    End Sub

    <Fact>
    Public Sub ReceberRegistros()
        p.NoTerminal("terminal007", "batida;14/12/2026 08:01:02;123;E;2", "batida;14/12/2026 12:00:00;123;S")
        Assert.Equal(OK, p.Rodar("ReceberRegistros", "7", "0", "255"))
        ' The second punch has no fourth field and is expected with -1 there; the terminal code
        ' appears as "07".
        Assert.Contains("14/12/2026 08:01:02 E 123 07 02 L" & NL & "14/12/2026 12:00:00 S 123 07 -1 L", p.Ler("registros.txt"))
        ' An empty [registros] section right before [afd] shows the terminal's punches were
        ' cleared after being received.
        Assert.Contains("[registros]" & NL & "[afd]", p.Memoria("terminal007"))
    End Sub

    <Fact>
    Public Sub ListarDigitais()
        p.NoTerminal("terminal008", "digital;789;1;1;0102")
        Assert.Equal(OK, p.Rodar("ListarDigitais", "8"))
        Assert.Equal("789;789;1;True" & NL, p.Ler("listadig.txt"))
    End Sub

    <Fact>
    Public Sub ApagarDigitaisTodas()
        p.NoTerminal("terminal009", "digital;789;1;0;0102")
        Assert.Equal(OK, p.Rodar("ApagarDigitaisTodas", "9"))
        Assert.Contains("[digitais]" & NL & "[digitais_servidor]", p.Memoria("terminal009"))
    End Sub

    <Fact>
    Public Sub ApagarDigitais()
        p.NoTerminal("terminal010", "digital;789;1;0;0102", "digital;790;1;0;0304")
        ' Only badge 789 is listed, so 790's fingerprint must stay in the terminal.
        p.Escrever("apagdig.txt", "789")
        Assert.Equal(OK, p.Rodar("ApagarDigitais", "10"))
        Assert.Contains("[digitais]" & NL & "790;1;0;0304" & NL & "[digitais_servidor]", p.Memoria("terminal010"))
    End Sub

    <Fact>
    Public Sub ReceberDigitais()
        p.NoTerminal("terminal011", "digital;123;1;0;0A0B41")
        ' recdig.txt carries the requested badge in and is overwritten with "badge;template" on
        ' the way out.
        p.Escrever("recdig.txt", "123")
        Assert.Equal(OK, p.Rodar("ReceberDigitais", "11"))
        Assert.Equal("123;0A0B41" & NL, p.Ler("recdig.txt"))
    End Sub

    <Fact>
    Public Sub EnviarDigitais()
        p.Escrever("envdig.txt", "123;123;0A0B0C;1")
        Assert.Equal(OK, p.Rodar("EnviarDigitais", "12"))
        Assert.Contains("[digitais]" & NL & "123;1;1;0A0B0C", p.Memoria("terminal012"))
    End Sub

    <Fact>
    Public Sub EmpregadorOrion6()
        ' Fixed width: type "0", CNPJ in 70, address in 200, 15 blanks, then the name from column
        ' 286, padded to 436.
        p.Escrever("emp_sai.txt", ("0" & "12345678000199".PadRight(70) & "RUA A, 100".PadRight(200) & "".PadRight(15) & "EMPRESA EXEMPLO LTDA").PadRight(436))
        Assert.Equal(OK, p.Rodar("EmpregadorOrion6", "13"))
        Assert.Contains("[empregador]" & NL & "cieCNPJ;12345678000199;;EMPRESA EXEMPLO LTDA;RUA A, 100", p.Memoria("terminal013"))
    End Sub

    <Fact>
    Public Sub FuncionariosOrion6()
        p.NoTerminal("terminal014", "usuario;55555555555;999;ANTIGO")
        p.Escrever("fun_sai.txt", ProdutoHenry7x.Funcionario("123", "999", "12345678901", "JOSÉ DA SILVA", "I"), ProdutoHenry7x.Funcionario("999", "999", "55555555555", "ANTIGO", "E"))
        Assert.Equal(OK, p.Rodar("FuncionariosOrion6", "14"))
        Assert.Equal("12345678901" & NL & "55555555555" & NL, p.Ler("envio_ok.txt"))
        ' The included PIS is stored zero-padded to 12 digits, and the excluded 55555555555 no
        ' longer appears before [registros].
        Assert.Contains("[usuarios_rep]" & NL & "012345678901;123;JOSÉ DA SILVA;0" & NL & "[registros]", p.Memoria("terminal014"))
    End Sub

    <Fact>
    Public Sub ReceberAFD()
        p.NoTerminal("terminal015", "usuario;12345678901;123;JOSE", "batida;14/12/2026 08:00;123", "batida;15/12/2026 08:00;123")
        ' The start date leaves out the 14/12 punch, so the AFD holds a header and one record
        ' carrying 15122026, 0800 and the 12-digit PIS.
        Assert.Equal(OK, p.Rodar("ReceberAFD", "15", "0", "255", "15/12/2026"))
        Dim afd() As String = File.ReadAllLines(p.Pasta & "AFD.txt")
        Assert.Equal(2, afd.Length)
        Assert.Equal("0000000023151220260800012345678901", afd(1))
    End Sub

    <Fact>
    Public Sub CodigoDesconhecidoTerminaComErro()
        ' Code 99 is not among the fifteen equipment rows, so the error flag is "True".
        Assert.Equal("True", p.Rodar("DataHora", "99")(0))
    End Sub

    <Fact>
    Public Sub ArquivoDeEntradaAusenteTerminaComErro()
        ' The fixture is shared, so this removes any fer_sai.txt left by the Feriados test; the
        ' message must name the missing file.
        File.Delete(p.Pasta & "fer_sai.txt")
        Dim resultado() As String = p.Rodar("Feriados", "4")
        Assert.Equal("True", resultado(0))
        Assert.Contains("fer_sai.txt", resultado(1))
    End Sub

    <Fact>
    Public Sub QuantidadeErradaDeParametrosTerminaComErro()
        Assert.Equal({"True", "Parametros invalidos: Sirenes 3 (Operacao ou quantidade de parametros invalida)"}, p.Rodar("Sirenes", "3"))
    End Sub

End Class
