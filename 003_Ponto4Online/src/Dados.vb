' Chooses and opens the application's database connection from an optional bc_config.ini in the
' application folder, then wraps that one connection behind thin pass-through methods. Writes
' follow a fixed order on the shared connection: an Iniciar call, then InserirCampo and
' InserirWhere calls, then Atualizar, as SalvarConfig does to insert or update a row of the
' configs table. LerConfig and SalvarConfig keep name/value pairs in that table, and BooleanSQL
' gives the literal to use for booleans in hand-written SQL for the chosen database type.
Imports System.IO
Imports Galnelia.DBA

' Classe de Acesso a Dados
Public Class Dados

    Private oCONN As IDBConnection
    Public TiposCampos As TiposCampos
    ''' <summary>
    ''' Holds 0, 1 or 2 as set from the TIPO_BANCO key; BooleanSQL also reads it.
    ''' </summary>
    Public TipoBanco As Byte = 0

    Public Sub New()
        ' Each Dados instance opens its own connection object, so callers that create one per
        ' call, such as Emails.Enviar, share no pending statement.
        oCONN = RetornaConexao(Online.CaminhoAplicacao)
    End Sub


    ''' <summary>
    ''' sCaminhoAplicacao is joined directly to file names, so it must already end with a path
    ''' separator. Without the ini file, or with TIPO_BANCO 0, the result uses the local psec.dat
    ''' data file.
    ''' </summary>
    Public Function RetornaConexao(ByVal sCaminhoAplicacao As String) As IDBConnection

        Dim Conexao As String
        Dim SERVIDOR As String
        Dim NOME_BANCO As String
        Dim DBMS_MICROSOFT As Boolean

        Dim conn As IDBConnection = Nothing

        If System.IO.File.Exists(sCaminhoAplicacao & "bc_config.ini") Then

            SERVIDOR = ""
            Conexao = ""
            ' Used as the catalog unless a NOME_BANCOS line overrides it.
            NOME_BANCO = "PontoGalnelia4"

            Using objS As New StreamReader(sCaminhoAplicacao & "bc_config.ini")

                Dim sCadeia As String = ""

                While objS.EndOfStream = False

                    sCadeia = objS.ReadLine()
                    If sCadeia.Trim() <> "" Then
                        ' A line counts as a comment only when '#' is its very first character;
                        ' with leading spaces it is treated as an ordinary key line.
                        If sCadeia.Substring(0, 1) <> "#" Then
                            If sCadeia.ToUpper.StartsWith("TIPO_BANCO") Then
                                ' Keys match by case-insensitive prefix, and the value is
                                ' everything after the first ':' with spaces trimmed, so
                                ' 'SERVIDOR: host1' yields 'host1'. A line with no ':' gives
                                ' IndexOf -1, so the whole line becomes the value. An unrecognised
                                ' TIPO_BANCO value keeps the earlier setting.
                                If sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).ToUpper.Trim = "ACCESS" Then
                                    TipoBanco = 0
                                ElseIf sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).ToUpper.Trim = "SQL SERVER" Then
                                    TipoBanco = 1
                                ElseIf sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).ToUpper.Trim = "ORACLE" Then
                                    TipoBanco = 2
                                End If
                            ElseIf sCadeia.ToUpper.StartsWith("SERVIDOR-X") Then
                                SERVIDOR = Me.Descodifica_BCConfig(sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).Trim)
                            ElseIf sCadeia.ToUpper.StartsWith("SERVIDOR") Then
                                SERVIDOR = sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).Trim
                            ElseIf sCadeia.ToUpper.StartsWith("CONEXAO-X") Then
                                Conexao = Me.Descodifica_BCConfig(sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).Trim)
                            ElseIf sCadeia.ToUpper.StartsWith("CONEXAO") Then
                                Conexao = sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).Trim
                            ElseIf sCadeia.ToUpper.StartsWith("NOME_BANCOS") Then
                                NOME_BANCO = sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).Trim
                            ElseIf sCadeia.ToUpper.StartsWith("PROVEDOR") Then
                                If sCadeia.Substring(sCadeia.IndexOf(":"c) + 1).ToUpper.Trim = "MICROSOFT" Then
                                    DBMS_MICROSOFT = True
                                End If
                            End If
                        End If
                    End If

                End While

                objS.Close()

            End Using

            If TipoBanco = 0 Then
                conn = New clsACCESS("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sCaminhoAplicacao & "psec.dat;")
            ElseIf TipoBanco = 1 Then
                conn = New clsSQLSERVER("Data Source=" & SERVIDOR & ";Initial Catalog=" & NOME_BANCO & ";" & Conexao)
            ElseIf TipoBanco = 2 And DBMS_MICROSOFT = True Then
                conn = New clsMS_ORACLE("Data Source=" & SERVIDOR & ";" & Conexao)
            ElseIf TipoBanco = 2 And DBMS_MICROSOFT = False Then
                conn = New clsORACLE("Data Source=" & SERVIDOR & ";" & Conexao)
            End If

        Else
            conn = New clsACCESS("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sCaminhoAplicacao & "psec.dat;")
        End If

        ' conn stays Nothing only when TipoBanco holds a value outside 0 to 2, and Nothing is then
        ' returned.
        If Not IsNothing(conn) Then
            conn.TimeOutResposta = 3
        End If

        Return conn

    End Function


    Public Function Atualizar() As Integer
        Return oCONN.Atualiza()
    End Function

    Public Sub IniciarInsert(ByVal nomeTabela As String)
        oCONN.Inicia_Insert(nomeTabela)
    End Sub

    Public Sub IniciarUpdate(ByVal nomeTabela As String)
        oCONN.Inicia_Update(nomeTabela)
    End Sub

    Public Sub IniciarDelete(ByVal nomeTabela As String)
        oCONN.Inicia_Delete(nomeTabela)
    End Sub

    Public Sub InserirCampo(ByVal nomeCampo As String, ByVal valor As Object, ByVal tipoCampo As TiposCampos)
        oCONN.Insere_Campo(nomeCampo, valor, tipoCampo)
    End Sub

    Public Sub InserirWhere(ByVal nomeCampo As String, ByVal valor As Object, ByVal tipoCampo As TiposCampos, Optional ByVal operador As String = "=")
        oCONN.Insere_Where(nomeCampo, valor, tipoCampo, operador)
    End Sub

    Public Function AntiSQLInjection(ByVal comandoSQL As String) As Boolean
        Return oCONN.AntiSQLIn(comandoSQL)
    End Function

    Public Sub PrepararSelectComando(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0)
        oCONN.PreparaSelectComando(comandoSQL, topRegs)
    End Sub

    Public Sub InserirParametro(ByVal nomeCampo As String, ByVal valor As Object, ByVal tipoCampo As TiposCampos)
        oCONN.Insere_Parametro(nomeCampo, valor, tipoCampo)
    End Sub

    Public Function RetornarSelectComando() As DataTable
        Return oCONN.RetornaSelectComando()
    End Function

    Public Function RetornaTabela(ByVal comandoSQL As String, Optional ByVal topRegs As Integer = 0) As DataTable
        Return oCONN.RetornaTabela(comandoSQL, topRegs)
    End Function

    Public Function LerConfig(ByVal Config As String) As String
        ' Single quotes in the name are doubled before it goes into the SQL literal, and a Nothing
        ' name is treated as empty. A missing row, a null value or an empty value all return the
        ' empty string.
        Using tabela As DataTable = RetornaTabela("select valor from configs where nome = '" & If(Config, "").Replace("'", "''") & "'", 0)
            If tabela.Rows.Count > 0 Then
                If Not String.IsNullOrEmpty(tabela.Rows(0)(0).ToString) Then
                    Return tabela.Rows(0)(0).ToString
                End If
            End If
        End Using
        Return ""
    End Function

    Public Sub SalvarConfig(ByVal Config As String, ByVal Valor As String)
        ' An existing row is updated by name, otherwise a new one is inserted. In both branches
        ' the value field is added last and Atualiza runs the statement built up on the shared
        ' connection.
        Using tabela As DataTable = RetornaTabela("select valor from configs where nome = '" & If(Config, "").Replace("'", "''") & "'", 0)
            If tabela.Rows.Count > 0 Then
                oCONN.Inicia_Update("configs")
                oCONN.Insere_Where("nome", Config, TiposCampos.Texto, "=")
            Else
                oCONN.Inicia_Insert("configs")
                oCONN.Insere_Campo("nome", Config, TiposCampos.Texto)
            End If
            oCONN.Insere_Campo("valor", Valor, TiposCampos.Texto)
            oCONN.Atualiza()
        End Using
    End Sub

    Public Function TemRegistros(ByVal SQL As String) As Boolean
        Return oCONN.TemRegistros(SQL, 0)
    End Function

    Public Function BooleanSQL(ByVal xBOOL As Boolean) As String
        ' For type 2, True is written as -1; every other case is left to the connection class.
        If TipoBanco = 2 And xBOOL = True Then
            Return "-1"
        Else
            Return oCONN.BooleanSQL(xBOOL)
        End If
    End Function

    ''' <summary>
    ''' Reads the text three characters at a time, takes each group as a decimal number, subtracts
    ''' 43 and appends the character with that code. A trailing one or two characters are ignored,
    ''' and a group that is not numeric makes CInt throw, which aborts RetornaConexao.
    ''' </summary>
    Public Function Descodifica_BCConfig(ByVal xTEXTO As String) As String

        Dim xNUM As String
        Dim xSTR As String = ""

        Do While Len(xTEXTO) >= 3

            xNUM = Mid(xTEXTO, 1, 3)
            xNUM = (CInt(xNUM) - 43).ToString
            xSTR = xSTR & Chr(CInt(xNUM))
            xTEXTO = Mid(xTEXTO, 4)

        Loop

        Return xSTR

    End Function

End Class
