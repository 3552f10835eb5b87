' Windows form that manages the stored fingerprint records of one employee, identified by
' FuncionarioIDBio. It shows the employee's fingers in a grid and opens a capture panel where
' several scans are taken through objPRISMA. The session's scans are kept in _templates, and the
' highest-quality one is tracked in _melhorTemplate. On confirmation, only that best template is
' written through PrimeAcessoDigitais, as an insert when _digitalID is 0 and an update otherwise.
' Finger letters and stored finger numbers convert with an offset of 65, so 'A' is 0.
Imports System.Text
Imports Galnelia.Traducao

Public Class frmFUNCIONARIO_DIGITAIS
    ''' <summary>
    ''' Filled in CarregaFuncionario from the n_identificador column, only when that value is not
    ''' DBNull.
    ''' </summary>
    Private _pessoaNIdentificador As String

    ''' <summary>
    ''' Best scan of the current session; when editing an existing record, CarregaDados first loads
    ''' it with the stored template and no image.
    ''' </summary>
    Private _melhorTemplate As HenryPrimmeAcesso.TemplateScanner
    ''' <summary>
    ''' Replaced with a new empty TemplateScanner by LimpaPrimeiraDigital each time an existing
    ''' record is loaded.
    ''' </summary>
    Private _tmpAntes As HenryPrimmeAcesso.TemplateScanner
    ''' <summary>
    ''' Scans of the current session in capture order; it drives the thumbnails and the
    ''' minimum-count check in cmdCAP_OK_Click.
    ''' </summary>
    Private _templates As New List(Of HenryPrimmeAcesso.TemplateScanner)()
    ''' <summary>
    ''' 0 means the next save inserts a new record; any other value is the ID of the record being
    ''' edited, which is updated instead.
    ''' </summary>
    Private _digitalID As Integer
    Private _dedo As Char
    ''' <summary>
    ''' Created on demand by FazCaptura at the first capture.
    ''' </summary>
    Private WithEvents objPRISMA As HenryPrimmeAcesso

    Private Sub btnINCLUIR_Click(sender As Object, e As EventArgs) Handles btnINCLUIR.Click
        ' Resetting to 0 makes SalvaDigital call IncluirDigital rather than AlterarDigital.
        _digitalID = 0
        _dedo = RetornaNomeDedo()
        LimparDigitais()
        IniciaCaptura()
    End Sub

    ''' <summary>
    ''' Shows the capture panel; both the new-finger path and the edit path reach the scanner
    ''' through here.
    ''' </summary>
    Private Sub IniciaCaptura()
        CentralizaObjeto(pnlCAPTURA, Me)
        ' For an existing record, the session list and best template are reset before the panel is
        ' shown.
        If _digitalID <> 0 Then
            LimparDigitais()
        End If
        pnlCAPTURA.Visible = True
        pnlCAPTURA.BringToFront()
    End Sub

    Private Sub cmdCAPTURAR_Click(sender As Object, e As EventArgs) Handles cmdCAPTURAR.Click
        ' Disabling the button stops a second click while the blocking capture runs.
        cmdCAPTURAR.Enabled = False

        Invoke(New VoidAction(Sub()
                                  FazCaptura()
                              End Sub))

        ' The button is re-enabled only when its Tag is Nothing, which LimparDigitais restores.
        If cmdCAPTURAR.Tag Is Nothing Then
            cmdCAPTURAR.Enabled = True
        End If
    End Sub

    Private Sub LimparDigitais()
        _templates.Clear()
        _melhorTemplate = New HenryPrimmeAcesso.TemplateScanner
        imgDIG_PRINC.Image = Nothing
        lblQUALIDADE.Text = "0"
        cmdCAPTURAR.Enabled = True
        cmdCAPTURAR.Tag = Nothing
        ListaDigitais()
    End Sub

    Private Sub FazCaptura()
        ' Stays Nothing when the best template has no data yet, as after LimparDigitais.
        Dim tmpAnter() As Byte = Nothing

        If IsNothing(objPRISMA) Then
            objPRISMA = New HenryPrimmeAcesso
        End If

        If Not IsNothing(_melhorTemplate) Then
            tmpAnter = _melhorTemplate.Template
        End If

        CentralizaObjeto(pnlAVISO, pnlCAPTURA)
        pnlAVISO.Visible = True
        pnlAVISO.BringToFront()
        ' Repaints the notice and thumbnails now, before the capture call blocks the UI thread.
        Me.pnlAVISO.Refresh()
        Me.pnlDIG_CAPS.Refresh()

        Dim tmp As New HenryPrimmeAcesso.TemplateScanner
        ' The empty instance created on the previous line is replaced by the scanner result.
        tmp = objPRISMA.CapturaScannerSuprema(ConfiguracaoCadastroDigitais.QualidadeMinima, ConfiguracaoCadastroDigitais.DetectarCentroDedo, tmpAnter)

        Application.DoEvents()

        ' A failed scan only shows its message, so _templates and the best template stay
        ' unchanged.
        If Not tmp.Falha Then
            imgDIG_PRINC.Image = tmp.Imagem
            lblQUALIDADE.Text = tmp.Qualidade.ToString

            AdicionaDigital(tmp)
        Else
            MsgBox(tmp.MensagemFalha, MsgBoxStyle.Critical)
        End If

        pnlAVISO.Visible = False
    End Sub

    Private Sub AdicionaDigital(ByVal tmp As HenryPrimmeAcesso.TemplateScanner)
        _templates.Add(tmp)

        ' The first scan always becomes best; after that, <= lets a newer scan win a tie, e.g.
        ' qualities 70, 80, 80 leave the third scan as best.
        If Not IsNothing(_melhorTemplate.Template) Then
            If _melhorTemplate.Qualidade <= tmp.Qualidade Then
                _melhorTemplate = tmp
            End If
        Else
            _melhorTemplate = tmp
        End If

        'lista as imagens das digitais capturadas

        ListaDigitais()
    End Sub

    ''' <summary>
    ''' Rebuilds the thumbnail panel from scratch, with each scan taking a 151-pixel band; for i = 2
    ''' the caption sits at y 308, the picture at y 324 and the quality row at y 427.
    ''' </summary>
    Private Sub ListaDigitais()
        pnlDIG_CAPS.Controls.Clear()
        For i As Integer = 0 To _templates.Count - 1
            Dim label As New Label
            label.AutoSize = True
            label.Location = New System.Drawing.Point(8, 6 + 151 * i)
            label.Text = "Biometria " + (i + 1).ToString()
            pnlDIG_CAPS.Controls.Add(label)

            Dim pictureBox As New PictureBox
            pictureBox.BorderStyle = BorderStyle.FixedSingle
            pictureBox.Size = New Size(87, 100)
            pictureBox.SizeMode = PictureBoxSizeMode.Zoom
            pictureBox.Location = New System.Drawing.Point(11, 22 + 151 * i)
            pictureBox.Image = _templates(i).Imagem
            pictureBox.Name = "PictureBoxDig" & i
            pnlDIG_CAPS.Controls.Add(pictureBox)

            ' The quality caption and value are left out for a scan whose quality is 0.
            If _templates(i).Qualidade <> 0 Then
                Dim labelQual As New Label
                labelQual.AutoSize = True
                labelQual.Location = New System.Drawing.Point(8, 125 + 151 * i)
                labelQual.Text = "Qualidade"
                pnlDIG_CAPS.Controls.Add(labelQual)

                Dim labelVal As New Label
                labelVal.AutoSize = False
                labelVal.Location = New System.Drawing.Point(67, 125 + 151 * i)
                labelVal.Size = New System.Drawing.Size(31, 23)
                labelVal.TextAlign = ContentAlignment.TopRight
                labelVal.Font = New System.Drawing.Font(labelVal.Font, FontStyle.Bold)
                labelVal.Text = _templates(i).Qualidade.ToString()
                pnlDIG_CAPS.Controls.Add(labelVal)
            End If
        Next
    End Sub

    Private Sub btnAPAGAR_ULTIMA_Click(sender As Object, e As EventArgs) Handles btnAPAGAR_ULTIMA.Click
        ' Removes the most recent scan; with an empty list there is nothing to remove.
        If _templates.Count <> 0 Then
            _templates.RemoveAt(_templates.Count - 1)
        End If

        ' Once the list is empty, everything is reset; otherwise the best scan is chosen again,
        ' with <= so the last scan of equal top quality wins.
        If _templates.Count = 0 Then
            LimparDigitais()
        Else
            _melhorTemplate = _templates(0)
            For Each t As HenryPrimmeAcesso.TemplateScanner In _templates
                If _melhorTemplate.Qualidade <= t.Qualidade Then
                    _melhorTemplate = t
                End If
            Next
            ListaDigitais()
        End If
    End Sub

    Private Sub btnAPAGAR_TODAS_Click(sender As Object, e As EventArgs) Handles btnAPAGAR_TODAS.Click
        LimparDigitais()
    End Sub

    Private Function RetornaNomeDedo() As Char
        ' Gives the next finger letter from the grid row count: 65 is 'A' for an empty grid, and
        ' two rows give 'C'.
        Return Convert.ToChar(dgvGRADE.Rows.Count + 65)
    End Function

    Private Sub cmdCAP_OK_Click(sender As Object, e As EventArgs) Handles cmdCAP_OK.Click
        ' Saving needs at least the configured number of scans in the session, even though only
        ' one template is stored.
        If _templates.Count < ConfiguracaoCadastroDigitais.MinimoDigitais Then
            MsgBox(Traducao.TraduzPalavra("É necessário capturar", False, False) & " " & ConfiguracaoCadastroDigitais.MinimoDigitais & " " & Traducao.TraduzPalavra("imagens para o cadastro", False, False), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        pnlCAPTURA.Visible = False

        SalvaDigital()
    End Sub

    Private Sub CarregaFuncionario()
        Dim bd As New BancoDeDados
        ' Rows(0) is read without a count check, so the query is expected to return the employee's
        ' row.
        Dim res As DataTable = bd.RetornaTabela("select nome, n_identificador from funcionarios where id = " & FuncionarioIDBio.ToString())

        If Not IsDBNull(res.Rows(0)(1)) Then
            _pessoaNIdentificador = res.Rows(0)(1).ToString()
        End If

        lblNOME.Text = res.Rows(0)(0).ToString()

        res.Dispose()
    End Sub

    Private Sub SalvaDigital()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim objPrime As New PrimeAcessoDigitais()
        Dim dig As PrimeAcessoDigitais.stDigital = New PrimeAcessoDigitais.stDigital()
        ' Reverses the letter mapping: 'C' minus 65 gives finger number 2.
        Dim itmp As Byte = CByte(Asc(_dedo) - 65)
        dig.Master = False
        dig.Dedo = CType(itmp, PrimeAcessoDigitais.TiposDeDedos)
        dig.FuncionarioID = FuncionarioIDBio
        ' Only the best template is saved; the other scans of the session are not stored.
        dig.Template = _melhorTemplate.Template

        Dim result As PrimeAcessoDigitais.ResultadoGravacaoDigital
        result = Nothing

        ' _digitalID was set by btnINCLUIR_Click (0) or by CarregaDados (the record ID).
        If _digitalID = 0 Then
            result = objPrime.IncluirDigital(dig)
        Else
            result = objPrime.AlterarDigital(_digitalID, dig)
        End If

        ' Only these three results show a message; any other result passes silently, and the grid
        ' is refreshed in every case.
        Select Case result
            Case PrimeAcessoDigitais.ResultadoGravacaoDigital.DigitalJaExiste
                MsgBox(Traducao.TraduzPalavra("Digital já existe", False, False), MsgBoxStyle.Exclamation)
            Case PrimeAcessoDigitais.ResultadoGravacaoDigital.RegistroNaoEncontrado
                MsgBox(Traducao.TraduzPalavra("Registro não encontrado", False, False), MsgBoxStyle.Exclamation)

            Case PrimeAcessoDigitais.ResultadoGravacaoDigital.TemplateCodigoCaracsInvalidos
                MsgBox(Traducao.TraduzPalavra("Código do Template contém caracteres inválidos", False, False), MsgBoxStyle.Exclamation)
        End Select

        Atualiza_Grade()
    End Sub

    Private Sub Atualiza_Grade()
        Dim bd As New BancoDeDados
        Dim sql As New StringBuilder
        sql.Append("SELECT ID, template_codigo, dedo ")
        sql.Append("FROM funcionarios_digitais ")
        sql.Append("WHERE funcionario_id = ")
        sql.Append(FuncionarioIDBio)
        sql.Append(" ORDER BY dedo")

        Dim res As DataTable = bd.RetornaTabela(sql.ToString)

        Dim idx As Integer

        With res
            ' Adds a computed letter column, so stored finger 0 shows as "A" and 3 as "D".
            .Columns.Add("dedo_nome", GetType(String))
            For idx = 0 To .Rows.Count - 1
                .Rows(idx)("dedo_nome") = Chr(CInt(.Rows(idx)("dedo")) + 65)
            Next
        End With

        With dgvGRADE
            ' Clearing first lets the columns regenerate in DataTable order, so index 3 is the
            ' added dedo_nome column and ID, template_codigo and dedo are hidden.
            .Columns.Clear()
            .DataSource = res
            .Columns(0).Visible = False
            .Columns(1).Visible = False
            .Columns(2).Visible = False
            .Columns(3).HeaderText = Traducao.TraduzPalavra("Dedo", False, False)
            .Columns(3).Visible = True
        End With

        If dgvGRADE.Rows.Count > 0 Then
            dgvGRADE.Select()
        End If
    End Sub

    ''' <summary>
    ''' Translation runs before data loading, so the grid header set in Atualiza_Grade is not
    ''' overwritten.
    ''' </summary>
    Private Sub frmPESSOA_DIGITAIS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AjustarTela()
        CarregaFuncionario()
        Atualiza_Grade()
    End Sub

    Private Sub btnALTERAR_Click(sender As Object, e As EventArgs) Handles btnALTERAR.Click
        ' Beeps and does nothing when no grid row is selected.
        If dgvGRADE.CurrentRow Is Nothing Then
            Beep()
            Exit Sub
        End If

        CarregaDados()
    End Sub

    Private Sub AjustarTela()
        Traducao.TraduzTela(Me, Me.ToolTip, False, False)
    End Sub

    Private Sub CarregaDados()
        Dim dig As New PrimeAcessoDigitais.stDigital
        Dim objPrime As New PrimeAcessoDigitais()

        Dim tmp As New HenryPrimmeAcesso.TemplateScanner

        If Not IsNothing(dgvGRADE.CurrentRow) Then
            LimpaPrimeiraDigital()

            Dim linha As DataGridViewRow = dgvGRADE.CurrentRow
            ' Keeps the selected row's finger letter, so a later save stores the same finger
            ' number.
            _dedo = linha.Cells("dedo_nome").Value.ToString()

            ' dig is passed to LocalizarDigital with the row ID, and its Template is used as the
            ' starting best template.
            objPrime.LocalizarDigital(CInt(linha.Cells("ID").Value), dig)

            _templates.Clear()
            tmp.Imagem = Nothing
            tmp.Template = dig.Template
            _melhorTemplate = tmp
            ' A nonzero ID sends the next save to AlterarDigital and makes IniciaCaptura reset the
            ' session.
            _digitalID = CInt(linha.Cells("ID").Value)

            linha = Nothing

            IniciaCaptura()
        End If
    End Sub

    Private Sub LimpaPrimeiraDigital()
        _tmpAntes = New HenryPrimmeAcesso.TemplateScanner
    End Sub

    Private Sub cmdCAP_FECHAR_Click(sender As Object, e As EventArgs) Handles cmdCAP_FECHAR.Click
        ' Hiding the panel keeps _templates, so reopening through IniciaCaptura for a new record
        ' starts from a reset made by btnINCLUIR_Click.
        pnlCAPTURA.Visible = False
        imgDIG_PRINC.Image = Nothing
    End Sub

    Private Sub dgvGRADE_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvGRADE.CellDoubleClick
        CarregaDados()
    End Sub

    Private Sub btnFECHAR_Click(sender As Object, e As EventArgs) Handles btnFECHAR.Click
        Me.Close()
    End Sub

    Private Sub btnEXCLUIR_Click(sender As Object, e As EventArgs) Handles btnEXCLUIR.Click
        If dgvGRADE.Rows.Count = 0 Then
            Beep()
            Exit Sub
        End If

        CentralizaObjeto(pnlEXCLUIR, Me)
        ' Deleting only the last record is the default choice each time the panel opens.
        optEXC_ULTIMO.Checked = True
        pnlEXCLUIR.Visible = True
    End Sub

    Private Sub btnEXC_FECHAR_Click(sender As Object, e As EventArgs) Handles btnEXC_FECHAR.Click
        pnlEXCLUIR.Visible = False
    End Sub

    Private Sub btnEXC_OK_Click(sender As Object, e As EventArgs) Handles btnEXC_OK.Click
        Dim objPrime As New PrimeAcessoDigitais()
        Dim i As Integer
        Dim idDig As Integer

        If optEXC_ULTIMO.Checked Then
            ' The last grid row has the highest finger number, because Atualiza_Grade orders by
            ' dedo.
            idDig = CInt(dgvGRADE.Rows(dgvGRADE.Rows.Count - 1).Cells("id").Value)
            objPrime.ExcluirDigital(idDig)
        Else
            ' Each row's ID is deleted in turn; the grid is reloaded only after the loop, so the
            ' row indexes stay valid during it.
            For i = 0 To dgvGRADE.Rows.Count - 1
                idDig = CInt(dgvGRADE.Rows(i).Cells("id").Value)
                objPrime.ExcluirDigital(idDig)
            Next
        End If

        pnlEXCLUIR.Visible = False
        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' Reloads the grid so the deleted records disappear and the next finger letter from
        ' RetornaNomeDedo follows the new row count.
        Atualiza_Grade()
    End Sub

End Class
