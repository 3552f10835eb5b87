' Stand-in for the Galnelia.DBA database access library: IDBConnection over ADO.NET. The Access file
' (psec.dat) is an SQLite file here (Mono.Data.Sqlite); SQL Server and Oracle go to their .NET providers.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Enum TiposCampos
    Texto
    Int
    Blob
    [Boolean]
    Data
End Enum

Public Interface IDBConnection
    Property TimeOutResposta As Integer
    Function RetornaTabela(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) As DataTable
    Function TemRegistros(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) As Boolean
    Function BooleanSQL(ByVal valor As Boolean) As String
    Function DataSQL(ByVal valor As Date) As String
    Function ValorSQL(ByVal valor As String) As String
    Function AntiSQLIn(ByVal texto As String) As Boolean
    Sub Inicia_Insert(ByVal tabela As String)
    Sub Inicia_Update(ByVal tabela As String)
    Sub Inicia_Delete(ByVal tabela As String)
    Sub Insere_Campo(ByVal campo As String, ByVal valor As Object, ByVal tipo As TiposCampos)
    Sub Insere_Where(ByVal campo As String, ByVal valor As Object, ByVal tipo As TiposCampos, Optional ByVal operador As String = "=")
    Function Atualiza() As Integer
    Sub PreparaSelectComando(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0)
    Sub Insere_Parametro(ByVal nome As String, ByVal valor As Object, ByVal tipo As TiposCampos)
    Function RetornaSelectComando() As DataTable
End Interface

''' <summary>Common work of every connection: each call opens, runs and closes its own connection.</summary>
Public MustInherit Class ConexaoBase
    Implements IDBConnection

    Protected ReadOnly StringConexao As String
    Private _comando As String, _tabela As String, _top As Integer
    Private ReadOnly _campos As New List(Of KeyValuePair(Of String, Object))
    Private ReadOnly _wheres As New List(Of Tuple(Of String, Object, String))
    Private ReadOnly _parametros As New List(Of KeyValuePair(Of String, Object))

    Public Property TimeOutResposta As Integer = 30 Implements IDBConnection.TimeOutResposta

    Protected Sub New(ByVal conexao As String)
        StringConexao = conexao
    End Sub

    Protected MustOverride Function CriarConexao() As DbConnection
    Protected MustOverride Function CriarAdaptador(ByVal comando As DbCommand) As DbDataAdapter
    Protected Overridable ReadOnly Property Marcador As String = "@"

    Private Function CriarComando(ByVal conexao As DbConnection, ByVal sql As String, ByVal parametros As IEnumerable(Of KeyValuePair(Of String, Object))) As DbCommand
        Dim cmd As DbCommand = conexao.CreateCommand()
        cmd.CommandText = sql
        cmd.CommandTimeout = TimeOutResposta
        For Each p In parametros
            Dim par As DbParameter = cmd.CreateParameter()
            par.ParameterName = p.Key
            par.Value = If(p.Value Is Nothing, DBNull.Value, p.Value)
            cmd.Parameters.Add(par)
        Next
        Return cmd
    End Function

    ''' <summary>Opens outside any ambient transaction (on Mono, ServiceHost.Open leaves one on its thread).</summary>
    Private Shared Sub Abrir(ByVal conexao As DbConnection)
        Using New Transactions.TransactionScope(Transactions.TransactionScopeOption.Suppress)
            conexao.Open()
        End Using
    End Sub

    Private Function Consultar(ByVal sql As String, ByVal topRegs As Integer, ByVal parametros As IEnumerable(Of KeyValuePair(Of String, Object))) As DataTable
        Using conexao As DbConnection = CriarConexao()
            Abrir(conexao)
            Using cmd As DbCommand = CriarComando(conexao, sql, parametros), adaptador As DbDataAdapter = CriarAdaptador(cmd)
                Dim tabela As New DataTable("Tabela")
                If topRegs > 0 Then adaptador.Fill(0, topRegs, tabela) Else adaptador.Fill(tabela)
                Return tabela
            End Using
        End Using
    End Function

    Public Function RetornaTabela(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) As DataTable Implements IDBConnection.RetornaTabela
        Return Consultar(comandoSQL, topRegs, New KeyValuePair(Of String, Object)() {})
    End Function

    Public Function TemRegistros(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) As Boolean Implements IDBConnection.TemRegistros
        Return RetornaTabela(comandoSQL, 1).Rows.Count > 0
    End Function

    Public Overridable Function BooleanSQL(ByVal valor As Boolean) As String Implements IDBConnection.BooleanSQL
        Return If(valor, "1", "0")
    End Function

    Public Overridable Function DataSQL(ByVal valor As Date) As String Implements IDBConnection.DataSQL
        Return "'" & valor.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

    Public Function ValorSQL(ByVal valor As String) As String Implements IDBConnection.ValorSQL
        Return If(String.IsNullOrEmpty(valor), "0", valor.Replace(".", "").Replace(",", "."))
    End Function

    ''' <summary>True when the text carries what could end a literal or a command (quote, comment, separator).</summary>
    Public Function AntiSQLIn(ByVal texto As String) As Boolean Implements IDBConnection.AntiSQLIn
        Return Regex.IsMatch(If(texto, ""), "'|--|;|/\*|\b(drop|delete|insert|update|exec)\b", RegexOptions.IgnoreCase)
    End Function

    Private Sub Iniciar(ByVal comando As String, ByVal tabela As String)
        _comando = comando : _tabela = tabela
        _campos.Clear() : _wheres.Clear()
    End Sub

    Public Sub Inicia_Insert(ByVal tabela As String) Implements IDBConnection.Inicia_Insert
        Iniciar("INSERT", tabela)
    End Sub

    Public Sub Inicia_Update(ByVal tabela As String) Implements IDBConnection.Inicia_Update
        Iniciar("UPDATE", tabela)
    End Sub

    Public Sub Inicia_Delete(ByVal tabela As String) Implements IDBConnection.Inicia_Delete
        Iniciar("DELETE", tabela)
    End Sub

    Public Sub Insere_Campo(ByVal campo As String, ByVal valor As Object, ByVal tipo As TiposCampos) Implements IDBConnection.Insere_Campo
        _campos.Add(New KeyValuePair(Of String, Object)(campo, valor))
    End Sub

    Public Sub Insere_Where(ByVal campo As String, ByVal valor As Object, ByVal tipo As TiposCampos, Optional ByVal operador As String = "=") Implements IDBConnection.Insere_Where
        _wheres.Add(Tuple.Create(campo, valor, operador))
    End Sub

    ''' <summary>Runs the command built with Inicia_*/Insere_*, with every value as a parameter; returns the rows affected.</summary>
    Public Function Atualiza() As Integer Implements IDBConnection.Atualiza
        Dim parametros As New List(Of KeyValuePair(Of String, Object))
        Dim nomes As New List(Of String)
        For Each c In _campos
            nomes.Add(Marcador & "c" & parametros.Count)
            parametros.Add(New KeyValuePair(Of String, Object)(nomes.Last, c.Value))
        Next
        Dim sql As String
        Select Case _comando
            Case "INSERT"
                sql = "INSERT INTO " & _tabela & " (" & String.Join(", ", _campos.Select(Function(c) c.Key)) & ") VALUES (" & String.Join(", ", nomes) & ")"
            Case "UPDATE"
                sql = "UPDATE " & _tabela & " SET " & String.Join(", ", _campos.Select(Function(c, i) c.Key & " = " & nomes(i)))
            Case Else
                sql = "DELETE FROM " & _tabela
        End Select
        Dim condicoes As New List(Of String)
        For Each w In _wheres
            If w.Item2 Is Nothing OrElse TypeOf w.Item2 Is DBNull Then
                condicoes.Add(w.Item1 & If(w.Item3.Trim = "=", " IS NULL", " IS NOT NULL"))
            Else
                condicoes.Add(w.Item1 & " " & w.Item3 & " " & Marcador & "w" & parametros.Count)
                parametros.Add(New KeyValuePair(Of String, Object)(Marcador & "w" & parametros.Count, w.Item2))
            End If
        Next
        If condicoes.Count > 0 AndAlso _comando <> "INSERT" Then sql &= " WHERE " & String.Join(" AND ", condicoes)
        Using conexao As DbConnection = CriarConexao()
            Abrir(conexao)
            Using cmd As DbCommand = CriarComando(conexao, sql, parametros)
                Iniciar(Nothing, Nothing)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    Public Sub PreparaSelectComando(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) Implements IDBConnection.PreparaSelectComando
        _comando = comandoSQL : _top = topRegs
        _parametros.Clear()
    End Sub

    Public Sub Insere_Parametro(ByVal nome As String, ByVal valor As Object, ByVal tipo As TiposCampos) Implements IDBConnection.Insere_Parametro
        _parametros.Add(New KeyValuePair(Of String, Object)(nome, valor))
    End Sub

    Public Function RetornaSelectComando() As DataTable Implements IDBConnection.RetornaSelectComando
        Return Consultar(_comando, _top, _parametros.ToList())
    End Function
End Class

''' <summary>The Access database psec.dat, here an SQLite file, with the Access functions the SQL uses.</summary>
Public Class clsACCESS
    Inherits ConexaoBase

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(FuncaoUCase))
    End Sub

    Public Sub New(ByVal conexao As String)
        MyBase.New(conexao)
    End Sub

    Protected Overrides Function CriarConexao() As DbConnection
        Dim arquivo As String = Regex.Match(StringConexao, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        If Not IO.File.Exists(arquivo) Then Throw New IO.FileNotFoundException("Banco de dados não encontrado", arquivo)
        Return New SqliteConnection("Data Source=" & arquivo & ";Version=3;Enlist=N;")
    End Function

    Protected Overrides Function CriarAdaptador(ByVal comando As DbCommand) As DbDataAdapter
        Return New SqliteDataAdapter(CType(comando, SqliteCommand))
    End Function

    <SqliteFunction(Name:="ucase", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class FuncaoUCase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return If(TypeOf args(0) Is String, CStr(args(0)).ToUpper(), args(0))
        End Function
    End Class
End Class

Public Class clsSQLSERVER
    Inherits ConexaoBase

    Public Sub New(ByVal conexao As String)
        MyBase.New(conexao)
    End Sub

    Protected Overrides Function CriarConexao() As DbConnection
        Return New SqlClient.SqlConnection(StringConexao)
    End Function

    Protected Overrides Function CriarAdaptador(ByVal comando As DbCommand) As DbDataAdapter
        Return New SqlClient.SqlDataAdapter(CType(comando, SqlClient.SqlCommand))
    End Function
End Class

Public Class clsORACLE
    Inherits ConexaoBase

    Public Sub New(ByVal conexao As String)
        MyBase.New(conexao)
    End Sub

    Protected Overrides ReadOnly Property Marcador As String = ":"

    Public Overrides Function DataSQL(ByVal valor As Date) As String
        Return "to_date(" & MyBase.DataSQL(valor) & ", 'YYYY-MM-DD HH24:MI:SS')"
    End Function

    Protected Overrides Function CriarConexao() As DbConnection
        Return New OracleClient.OracleConnection(StringConexao)
    End Function

    Protected Overrides Function CriarAdaptador(ByVal comando As DbCommand) As DbDataAdapter
        Return New OracleClient.OracleDataAdapter(CType(comando, OracleClient.OracleCommand))
    End Function
End Class

Public Class clsMS_ORACLE
    Inherits clsORACLE

    Public Sub New(ByVal conexao As String)
        MyBase.New(conexao)
    End Sub
End Class
