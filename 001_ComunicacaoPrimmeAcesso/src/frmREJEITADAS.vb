' Collects rejected entries (identifier, name and reason) in an in-memory table, shows them in a
' grid and can save them to a text file. Other code fills the table with AdicionaRejeitado,
' empties it with LimpaTabela and asks TemRejeitados whether any rows exist. The grid binds to
' that same table, and its headers are translated when the form loads and again when it is shown.
' Closing the form disposes the table.
Imports System.IO

Public Class frmREJEITADAS

    Private dtREJEITADOS As DataTable

    Public Sub New()

        InitializeComponent()

        dtREJEITADOS = New DataTable
        ' Column order matters because AjustaTela sets widths and headers by index: 0 is the
        ' identifier, 1 the name and 2 the reason.
        dtREJEITADOS.Columns.Add("n_identificador", GetType(String))
        dtREJEITADOS.Columns.Add("nome", GetType(String))
        dtREJEITADOS.Columns.Add("motivo", GetType(String))

    End Sub

    Public Function TemRejeitados() As Boolean

        ' True once at least one row has been added since construction or since the last
        ' LimpaTabela.
        Return dtREJEITADOS.Rows.Count <> 0

    End Function

    Public Sub LimpaTabela()

        dtREJEITADOS.Clear()

    End Sub

    Public Sub AdicionaRejeitado(ByVal n_identificador As String, ByVal nome As String, ByVal motivo As String)

        ' Values fill the three columns by position, in the order the constructor created them.
        dtREJEITADOS.Rows.Add(New Object() {n_identificador, nome, motivo})

    End Sub

    Private Sub AjustaTela()

        modPRINCIPAL.Traducao.TraduzTela(Me, Nothing, False, False)
        With dgvGRADE
            ' The grid is bound to the live table, so its rows are the same ones that
            ' AdicionaRejeitado adds.
            .DataSource = dtREJEITADOS
            .Columns(0).Width = 160
            .Columns(0).HeaderText = modPRINCIPAL.Traducao.TraduzPalavra("N. Identificador", False, False)
            .Columns(1).Width = 250
            .Columns(1).HeaderText = modPRINCIPAL.Traducao.TraduzPalavra("Nome", False, False)
            .Columns(2).Width = 180
            .Columns(2).HeaderText = modPRINCIPAL.Traducao.TraduzPalavra("Motivo", False, False)
        End With
    End Sub

    Private Sub btnFECHAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR.Click

        dtREJEITADOS.Dispose()

        Me.Close()

    End Sub

    Private Sub btnSALVAR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSALVAR.Click

        Dim fileDialog As New SaveFileDialog()
        ' The timestamp uses hyphens because slashes and colons are not allowed in file names.
        fileDialog.FileName = String.Format("ListaRejeitados {0}.txt", Now.ToString("dd-MM-yy HH-mm-ss"))
        fileDialog.Filter = "Arquivos Texto (*.txt)|*.txt|Todos os arquivos (*.*)|*.*" ' Filtra a lista de arquivos pela extensão txt

        If (fileDialog.ShowDialog() = DialogResult.OK) Then

            Me.btnSALVAR.Enabled = False
            Cursor = Cursors.WaitCursor

            Dim linha As Integer
            Dim linhas As Integer

            Try
                Using arquivo As New StreamWriter(fileDialog.FileName)

                With dtREJEITADOS
                    ' An empty table gives a bound of -1, so the loop is skipped and an empty file
                    ' is written.
                    linhas = .Rows.Count - 1
                    For linha = 0 To linhas Step 1

                        ' Each line is fixed width: the identifier is padded to 20 characters and
                        ' the name to 100. PadRight never truncates, so longer values push later
                        ' fields to the right.
                        arquivo.Write(.Rows(linha).Item("n_identificador").ToString().PadRight(20))
                        arquivo.Write(" ")
                        arquivo.Write(.Rows(linha).Item("nome").ToString().PadRight(100))
                        arquivo.Write(" ")
                        arquivo.Write(.Rows(linha).Item("motivo"))
                        arquivo.WriteLine()

                    Next
                End With
                arquivo.Close()
                arquivo.Dispose()
                End Using

            Catch ex As Exception

                ' Any failure while opening or writing the file is shown to the user, not thrown
                ' further. The cursor and the button are restored below either way.
                MsgBox(ex.Message, MsgBoxStyle.Critical)

            End Try

            fileDialog.Dispose()

            Cursor = Cursors.Default
            Me.btnSALVAR.Enabled = True

        End If

    End Sub

    Private Sub frmREJEITADAS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        AjustaTela()

    End Sub

    Private Sub frmREJEITADAS_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Runs the same layout step again once the form is visible.
        AjustaTela()
    End Sub
End Class
