''' <summary>
''' Collects punch records in memory and writes them to a new timestamped text file under the
''' application's Recebidos folder, one fixed-layout line per record. Callers add records with
''' InsereRegistro, write them with Salvar, and empty the list with Limpar. Salvar leaves the
''' records in place, so a second call without Limpar writes them again.
''' </summary>
Class ArquivoBatidas
    Private Structure sRegistro
        Public cracha As String
        Public data As Date
        Public hora As String
        Public equipamento As Integer
        Public saida As Boolean
        Public funcao As Integer
    End Structure
    Private lstRegistros As List(Of sRegistro)

    Public Sub New()
        lstRegistros = New List(Of sRegistro)
    End Sub

    Public Sub InsereRegistro(ByVal cracha As String, ByVal data As Date, _
                              ByVal hora As String, ByVal equipamento As Integer, _
                              ByVal saida As Boolean, ByVal funcao As Integer)
        Dim reg As New sRegistro

        reg.cracha = cracha
        reg.data = data
        reg.hora = hora
        reg.equipamento = equipamento
        reg.saida = saida
        reg.funcao = funcao

        lstRegistros.Add(reg)
    End Sub

    Public Sub Limpar()
        lstRegistros.Clear()
    End Sub

    Public Sub Salvar()
        ' Locking on the type object serializes saves from every instance, so two threads never
        ' create the folder or write a same-named file at the same time.
        SyncLock GetType(ArquivoBatidas)
            If Not IO.Directory.Exists(Online.CaminhoAplicacao & "Recebidos\") Then
                IO.Directory.CreateDirectory(Online.CaminhoAplicacao & "Recebidos\")
            End If
            Dim linha As New Text.StringBuilder
            ' The name is precise only to the second and the writer appends, so two saves within
            ' one second go into the same file, encoded as Windows-1252.
            Using ar As New IO.StreamWriter(Online.CaminhoAplicacao & _
                "Recebidos\" & Now.ToString("dd-MM-yyyy HH-mm-ss") & ".txt", True, _
                Text.Encoding.GetEncoding(1252))

                For Each r As sRegistro In lstRegistros
                    linha.Length = 0
                    ' Numeric badges are zero-padded to 20 digits, so "123" becomes 17 zeros then
                    ' 123. Other badges are right-aligned in 20 columns with leading spaces.
                    If IsNumeric(r.cracha) Then
                        linha.Append(ULong.Parse(r.cracha).ToString(StrDup(20, "0"c)))
                    Else
                        linha.Append(StrDup(20 - r.cracha.Length, " "c))
                        linha.Append(r.cracha)
                    End If
                    linha.Append(" "c)
                    ' The slash in this custom format is replaced by the current culture's date
                    ' separator.
                    linha.Append(r.data.ToString("dd/MM/yyyy"))
                    linha.Append(" "c)
                    linha.Append(r.hora)
                    linha.Append(" "c)
                    linha.Append(r.equipamento.ToString("00"))
                    linha.Append(" "c)
                    If r.saida Then
                        linha.Append("S ")
                    Else
                        linha.Append("E ")
                    End If
                    linha.Append(r.funcao.ToString("00"))
                    ar.WriteLine(linha.ToString)
                Next
                ar.Close()
            End Using
        End SyncLock
    End Sub

End Class
