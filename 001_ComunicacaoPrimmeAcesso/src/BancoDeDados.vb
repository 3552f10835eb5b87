' Builds a database connection from settings in a bc_config.ini file one folder above the startup
' folder, and passes SQL queries and value formatting through to that connection. RetornaConexao
' is called again by every wrapper and by CarregaConfig, so each call rereads the file and creates
' a new connection object. Only the folder path is kept between calls. Without the file, or with
' an Access or unrecognised database type, the Access file psec.dat in that same folder is used.
' CarregaConfig reads one value from a configs table, matching its name without regard to case.
Imports Galnelia.DBA

Public Class BancoDeDados
    ''' <summary>
    ''' Folder that holds bc_config.ini and psec.dat. It is set once in the constructor and always
    ''' ends with a backslash.
    ''' </summary>
    Private AppPath As String

    Public Sub New()
        AppPath = Application.StartupPath
        ' The trailing backslash is added first, so that appending "..\" gives a valid path one
        ' directory above the startup folder.
        If Not AppPath.EndsWith("\") Then AppPath &= "\"
        AppPath &= "..\"
    End Sub

    Public Function RetornaTabela(ByVal ComandoSQL As String) As DataTable
        ' Each wrapper creates a fresh connection through RetornaConexao and uses it for one call
        ' only.
        Return Me.RetornaConexao.RetornaTabela(ComandoSQL, 0)
    End Function

    Public Function DataSQL(ByVal Data As Date) As String
        Return Me.RetornaConexao.DataSQL(Data)
    End Function

    Public Function BooleanSQL(ByVal Valor As Boolean) As String
        Return Me.RetornaConexao.BooleanSQL(Valor)
    End Function

    Public Function ValorSQL(ByVal Valor As String) As String
        Return Me.RetornaConexao.ValorSQL(Valor)
    End Function

    Public Function AntiSQLIn(ByVal Texto As String) As Boolean
        Return Me.RetornaConexao.AntiSQLIn(Texto)
    End Function

    Public Function RetornaConexao() As IDBConnection
        Dim Conexao As IDBConnection = Nothing

        If IO.File.Exists(AppPath & "bc_config.ini") Then
            Dim Servidor As String, TipoBanco As Byte, StringAdicional As String, NomeBancos As String, Provedor As Boolean

            TipoBanco = 0
            Servidor = ""
            StringAdicional = ""
            ' Defaults for any key the file leaves out. Database type 0 means Access.
            NomeBancos = "PontoSecullum4"

            Using Arq As New IO.StreamReader(AppPath & "bc_config.ini")
                While Arq.EndOfStream = False
                    Dim Linha As String = Arq.ReadLine()

                    ' Blank lines and lines starting with # are skipped. A value is the text after
                    ' the first colon, trimmed; for example "tipo_banco: sql server" gives type 1.
                    If Linha.Trim <> "" AndAlso Linha.Substring(0, 1) <> "#" Then
                        If Linha.ToUpper.StartsWith("TIPO_BANCO") Then
                            If Linha.Substring(Linha.IndexOf(":"c) + 1).ToUpper.Trim = "ACCESS" Then
                                TipoBanco = 0
                            ElseIf Linha.Substring(Linha.IndexOf(":"c) + 1).ToUpper.Trim = "SQL SERVER" Then
                                TipoBanco = 1
                            ElseIf Linha.Substring(Linha.IndexOf(":"c) + 1).ToUpper.Trim = "ORACLE" Then
                                TipoBanco = 2
                            End If
                        ElseIf Linha.ToUpper.StartsWith("SERVIDOR-X") Then
                            Servidor = Descodifica_BCConfig(Linha.Substring(Linha.IndexOf(":"c) + 1).Trim)
                        ElseIf Linha.ToUpper.StartsWith("SERVIDOR") Then
                            Servidor = Linha.Substring(Linha.IndexOf(":"c) + 1).Trim
                        ElseIf Linha.ToUpper.StartsWith("CONEXAO-X") Then
                            StringAdicional = Descodifica_BCConfig(Linha.Substring(Linha.IndexOf(":"c) + 1).Trim)
                        ElseIf Linha.ToUpper.StartsWith("CONEXAO") Then
                            StringAdicional = Linha.Substring(Linha.IndexOf(":"c) + 1).Trim
                        ElseIf Linha.ToUpper.StartsWith("NOME_BANCOS") Then
                            NomeBancos = Linha.Substring(Linha.IndexOf(":"c) + 1).Trim
                        ElseIf Linha.ToUpper.StartsWith("PROVEDOR") Then
                            ' Provedor can only become True and is never reset, so one MICROSOFT
                            ' line is enough.
                            If Linha.Substring(Linha.IndexOf(":"c) + 1).ToUpper.Trim = "MICROSOFT" Then Provedor = True
                        End If
                    End If
                End While

                If TipoBanco = 0 Then
                    Conexao = New clsACCESS("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppPath & "psec.dat;")
                ElseIf TipoBanco = 1 Then
                    Conexao = New clsSQLSERVER("Data Source=" & Servidor & ";Initial Catalog=" & NomeBancos & ";" & StringAdicional)
                ElseIf TipoBanco = 2 And Provedor = True Then
                    Conexao = New clsMS_ORACLE("Data Source=" & Servidor & ";Unicode=True;" & StringAdicional)
                Else
                    ' Reached only for Oracle without the MICROSOFT provider, since type 0 and
                    ' type 1 are handled above.
                    Conexao = New clsORACLE("Data Source=" & Servidor & ";" & StringAdicional)
                End If

                Arq.Close()
            End Using
        Else
            Conexao = New clsACCESS("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppPath & "psec.dat;")
        End If

        Return Conexao
    End Function

    Public Function Descodifica_BCConfig(ByVal xTEXTO As String) As String
        ' descodificar as informacoes do arquivo BC_Config.ini
        Dim xCARACTER, RESULTADO As String

        RESULTADO = ""
        ' Each group of three characters is read as an integer, reduced by 43 and taken as a
        ' character code. A shorter leftover group is dropped, and a non-numeric group makes CInt
        ' throw.
        While Len(xTEXTO) >= 3
            xCARACTER = Mid(xTEXTO, 1, 3)
            xCARACTER = CStr(CInt(xCARACTER) - 43)
            RESULTADO = RESULTADO & Chr(CInt(xCARACTER))
            xTEXTO = Mid(xTEXTO, 4)
        End While

        Descodifica_BCConfig = RESULTADO
    End Function

    Public Function CarregaConfig(ByVal nome As String) As String
        Dim Tabela As New DataTable
        Dim Resultado As String = ""

        Dim Conexao As IDBConnection = RetornaConexao()
        Dim FuncaoMaiuscula As String = "upper"
        ' Access SQL uppercases with UCASE, while the other databases use UPPER.
        If TypeOf Conexao Is clsACCESS Then FuncaoMaiuscula = "ucase"
        ' The name is uppercased to match the uppercased column, and its single quotes are doubled
        ' so they stay inside the SQL literal.
        Tabela = Conexao.RetornaTabela("select valor from configs where " & FuncaoMaiuscula & "(nome) = '" & nome.ToUpper.Replace("'", "''") & "'", 0)

        ' Only the first row is read. No row or a null value leaves the empty string as the
        ' result.
        If Tabela.Rows.Count > 0 AndAlso IsDBNull(Tabela.Rows(0).Item(0)) = False Then
            Resultado = Tabela.Rows(0).Item(0).ToString
        End If

        Tabela.Dispose()

        Return Resultado
    End Function
End Class
