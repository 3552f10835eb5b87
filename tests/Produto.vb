' Ajudantes dos testes: uma pasta de produto com psec.dat criado do esquema, consultas ao banco e o servidor.
Imports System.Data
Imports Mono.Data.Sqlite
Imports Ponto4Online

Public Module Produto

    ''' <summary>Pasta nova com psec.dat feito de psec.sql (e o valor de registro que o servidor lê no Mono).</summary>
    Public Function CriarPasta() As String
        Dim pasta As String = IO.Path.Combine(IO.Path.GetTempPath(), "produto-" & Guid.NewGuid().ToString("N").Substring(0, 8)) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(pasta)
        Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
        Using conexao As New SqliteConnection("Data Source=" & pasta & "psec.dat;Version=3;Enlist=N;")
            Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
                conexao.Open()
            End Using
            Using cmd As New SqliteCommand(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "psec.sql")), conexao)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        End Using
        Microsoft.Win32.Registry.SetValue("HKEY_USERS\.DEFAULT\Control Panel\International", "sShortDate", "dd/MM/yyyy")
        Return pasta
    End Function

    ''' <summary>Executa SQL no psec.dat da pasta; os valores vão como parâmetros @p0, @p1, ...</summary>
    Public Function Consultar(ByVal pasta As String, ByVal sql As String, ParamArray valores() As Object) As DataTable
        Using conexao As New SqliteConnection("Data Source=" & pasta & "psec.dat;Version=3;Enlist=N;")
            Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
                conexao.Open()
            End Using
            Using cmd As New SqliteCommand(sql, conexao)
                For i As Integer = 0 To valores.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, valores(i))
                Next
                Dim tabela As New DataTable
                Using leitor = cmd.ExecuteReader()
                    tabela.Load(leitor)
                End Using
                Return tabela
            End Using
        End Using
    End Function

    ''' <summary>Cria o Online na pasta e chama Iniciar, como o início do servidor (Programa.Main).</summary>
    Public Function IniciarServidor(ByVal pasta As String) As Online
        Dim servidor As New Online(pasta)
        servidor.Iniciar()
        Return servidor
    End Function

    ''' <summary>Canal WCF para o servidor desta máquina (configs.IPServidor).</summary>
    Public Function Cliente(ByVal wcf As ClienteWcfOnline) As IServidorComunicacao
        Return wcf.CriarCanalComunicacaoOnline("127.0.0.1", TimeSpan.FromSeconds(20))
    End Function

    ''' <summary>Espera até a condição valer (ou o tempo acabar) e devolve o último valor.</summary>
    Public Function Esperar(ByVal condicao As Func(Of Boolean), Optional ByVal segundos As Integer = 20) As Boolean
        Dim fim As Date = Date.Now.AddSeconds(segundos)
        While Date.Now < fim
            If condicao() Then Return True
            Threading.Thread.Sleep(200)
        End While
        Return condicao()
    End Function

End Module
