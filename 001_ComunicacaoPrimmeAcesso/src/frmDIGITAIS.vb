''' <summary>
''' Copies, lists and deletes fingerprint records between a local database, shown in dgvLOCAIS, and
''' a device reached over TCP through objPRISMA, shown in dgvEQUIP. Each device action builds a
''' closure and passes it to ExecutaComunicacao, which connects, runs the closure on a worker thread
''' and keeps the UI thread in a DoEvents loop until the thread ends. Worker results reach the grids
''' through Me.Invoke. HabilitarBotoes brackets every operation, and pnlCOMUNICANDO stays visible
''' while one runs, which also blocks closing the form. The apagandoLocal and cancelou flags send
''' the cancel button either to the local delete loop or to the device abort call.
''' </summary>
Public Class frmDIGITAIS
    Dim dadosEquipamento As HenryPrimmeAcesso.stuEQUIPAMENTO
    Private WithEvents objPRISMA As New HenryPrimmeAcesso
    Dim porta As UInt16
    Dim desativarIcmp As Boolean
    Dim apagandoLocal As Boolean

    Dim cancelou As Boolean

    Private Sub objPRISMA_Mensagem(ByVal mensagem As String) Handles objPRISMA.Mensagem
        ' Device messages can arrive on the worker thread, so the label is set through Invoke on
        ' the UI thread. The call completes because ExecutaComunicacao keeps pumping messages
        ' while the worker runs.
        Me.Invoke(Sub() lblINFO.Text = mensagem)
    End Sub

    Private Sub frmDIGITAIS_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The panel is visible between HabilitarBotoes(False) and HabilitarBotoes(True), so the
        ' form cannot close in the middle of an exchange.
        If pnlCOMUNICANDO.Visible Then e.Cancel = True
    End Sub

    Private Sub frmDIGITAIS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Traducao.TraduzTela(Me, ToolTip)

        ' Without a saved configuration there is nothing to connect with, so End stops the whole
        ' application, not just this form.
        If Not IO.File.Exists(RetornaNomeArquivoConfigs) Then
            Mensagem(Traducao.TraduzPalavra("Arquivo de configurações não encontrado. Antes de comunicar, é necessário configurar o equipamento."), MsgBoxStyle.Critical)
            End
        End If

        dadosEquipamento.Config = CarregaConfig()
        ' If the stored value is not a valid UInt16, for example "70000" or empty, TryParse leaves
        ' porta at 0.
        UInt16.TryParse(RetornaValorConfig("PortaTCP"), porta)
        ' Equals is an ordinal, case-sensitive compare, so only the exact text "True" sets the
        ' flag; "true" gives False.
        desativarIcmp = (RetornaValorConfig("DesativarICMP").Equals("True"))

        AtualizaGridSistema()

    End Sub

    Private Sub frmDIGITAIS_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        CentralizaObjeto(pnlCOMUNICANDO, Me)
    End Sub

    Private Sub btnCANCELAR_COMU_Click(sender As Object, e As EventArgs) Handles btnCANCELAR_COMU.Click
        ' During a local delete, the cancel is a flag that the delete loop checks after each row.
        ' Otherwise the device object is asked to abort its current operation.
        If apagandoLocal Then
            cancelou = True
        Else
            objPRISMA.AbortaOperacaoCorrente()
        End If

        ' Blocks repeated clicks. HabilitarBotoes(False) turns the button back on at the start of
        ' the next operation.
        btnCANCELAR_COMU.Enabled = False
    End Sub

    Private Sub btnLISTAR_Click(sender As Object, e As EventArgs) Handles btnLISTAR.Click
        'digitais contidas no equipamento

        Dim lista As String()

        ' Runs inside ExecutaComunicacao, only after a successful connect. lista is read only when
        ' the call returns OK.
        Dim tarefa As Threading.ThreadStart = Sub()
                                                   Dim resultado = objPRISMA.ReceberListaDigitais(lista)

                                                   If resultado <> HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                       Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                   Else
                                                       ' Grid controls must be touched on the UI thread, so
                                                       ' filling the table is marshalled there.
                                                       Me.Invoke(Sub() PreencheTabelaEquipamento(lista))
                                                   End If
                                               End Sub

        ExecutaComunicacao(tarefa)
    End Sub

    Private Sub PreencheTabelaEquipamento(lista As String())
        Dim dt As New DataTable
        Dim bd As New BancoDeDados

        dt.Columns.Add("n_identificador", GetType(String))
        dt.Columns.Add("nome", GetType(String))

        ' Each identifier reported by the device gets one row. The name comes from the local
        ' employees table and is left empty when no employee has that identifier.
        For Each n_identificador In lista
            Dim nome As String

            ' Doubling single quotes keeps the value inside the SQL literal; for example, A'1
            ' becomes 'A''1'.
            Using dtFunc = bd.RetornaTabela("select nome from funcionarios where n_identificador = '" & Replace(n_identificador, "'", "''") & "'")
                If dtFunc.Rows.Count > 0 Then
                    nome = dtFunc.Rows(0)("nome").ToString
                Else
                    nome = ""
                End If
            End Using

            dt.Rows.Add(n_identificador, nome)
            ' The table is filled on the UI thread, so pumping messages here keeps the window
            ' responsive during long lists.
            Application.DoEvents()
        Next

        ' The sort is applied to the view the grid binds to. The column is String, so "10" sorts
        ' before "9".
        dt.DefaultView.Sort = "n_identificador asc"

        dgvEQUIP.DataSource = dt

        dgvEQUIP.Columns("n_identificador").HeaderText = Traducao.TraduzPalavra("Nº Identificador")
        dgvEQUIP.Columns("n_identificador").Width = 120

        dgvEQUIP.Columns("nome").HeaderText = Traducao.TraduzPalavra("Nome")
        dgvEQUIP.Columns("nome").Width = 260

        lblT_EQUIP.Text = dt.Rows.Count.ToString
    End Sub

    Private Sub btnENVIAR_Click(sender As Object, e As EventArgs) Handles btnENVIAR.Click
        'envia selecionadas, depois solicita as digitais

        'pega um array de string com os ids dos funcionarios marcados na grid
        Dim marcados As New List(Of String)

        ' With no selection there is nothing to send, and no connection is opened.
        If dgvLOCAIS.SelectedRows.Count = 0 Then Exit Sub

        For Each row As DataGridViewRow In dgvLOCAIS.SelectedRows
            marcados.Add(row.Cells("n_identificador").Value.ToString())
        Next

        'envia digitais
        Dim recebidas As String()
        ' Gates the re-listing, so the device grid is refreshed only after the send returned OK.
        Dim enviadas As Boolean

        Dim tarefa As Threading.ThreadStart = Sub()
                                                   ' Sends the identifiers selected in the local grid,
                                                   ' together with the loaded equipment configuration.
                                                   Dim resultado = objPRISMA.EnviaDigitais(marcados.ToArray, dadosEquipamento)

                                                   If resultado = HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                       enviadas = True
                                                   Else
                                                       Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                   End If

                                                   If enviadas Then
                                                       'solicita digitais novamente
                                                       resultado = objPRISMA.ReceberListaDigitais(recebidas)

                                                       If resultado <> HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                           Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                       Else
                                                           Me.Invoke(Sub() PreencheTabelaEquipamento(recebidas))
                                                       End If
                                                   End If
                                               End Sub

        ExecutaComunicacao(tarefa)
    End Sub

    Private Sub btnRECEBER_Click(sender As Object, e As EventArgs) Handles btnRECEBER.Click
        'recebe digitais
        Dim marcados As New List(Of String)

        If dgvEQUIP.SelectedRows.Count = 0 Then Exit Sub

        For Each row As DataGridViewRow In dgvEQUIP.SelectedRows
            marcados.Add(row.Cells("n_identificador").Value.ToString)
        Next

        Dim tarefa As Threading.ThreadStart = Sub()
                                                   ' Requests the identifiers selected in the device
                                                   ' grid, passing the same equipment configuration.
                                                   Dim resultado = objPRISMA.RecebeDigitais(marcados.ToArray, dadosEquipamento)

                                                   If resultado <> HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                       Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                   End If
                                               End Sub

        ExecutaComunicacao(tarefa)

        ' ExecutaComunicacao returns only after the worker thread has ended, so this refresh sees
        ' whatever the receive wrote. It also runs when the receive failed.
        AtualizaGridSistema()
    End Sub

    Private Sub btnAPAGAR_EQUIP_Click(sender As Object, e As EventArgs) Handles btnAPAGAR_EQUIP.Click
        Dim marcados As New List(Of String)

        If dgvEQUIP.SelectedRows.Count = 0 Then Exit Sub

        For Each row As DataGridViewRow In dgvEQUIP.SelectedRows
            marcados.Add(row.Cells("n_identificador").Value.ToString)
        Next

        ' Identifiers are passed in ascending string order, not in the order the rows were
        ' selected.
        marcados.Sort()

        Dim lista As String()
        Dim apagado As Boolean

        Dim tarefa As Threading.ThreadStart = Sub()
                                                   Dim resultado = objPRISMA.ApagarDigitais(marcados.ToArray)

                                                   If resultado <> HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                       Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                   Else
                                                       apagado = True
                                                   End If

                                                   ' The device list is requested again only after a
                                                   ' successful delete, so the grid shows what remains
                                                   ' on the device.
                                                   If apagado Then
                                                       'solicita digitais novamente
                                                       resultado = objPRISMA.ReceberListaDigitais(lista)

                                                       If resultado <> HenryPrimmeAcesso.ResultadosComunicacao.OK Then
                                                           Mensagem(RetornaMensagemResultadoComunicacao(resultado), MsgBoxStyle.Critical)
                                                       Else
                                                           Me.Invoke(Sub() PreencheTabelaEquipamento(lista))
                                                       End If
                                                   End If
                                               End Sub

        ExecutaComunicacao(tarefa)
    End Sub

    Private Sub btnAPAGAR_LOCAL_Click(sender As Object, e As EventArgs) Handles btnAPAGAR_LOCAL.Click
        If dgvLOCAIS.SelectedRows.Count = 0 Then Exit Sub

        If MsgBox(Traducao.TraduzPalavra("Deseja apagar as digitais selecionadas?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' HabilitarBotoes(False) resets apagandoLocal, so the flag must be set after this
            ' call, not before it.
            HabilitarBotoes(False)
            lblINFO.Text = Traducao.TraduzPalavra("Apagando...")
            apagandoLocal = True
            cancelou = False

            ' One connection is reused for every selected row.
            Dim banco = New BancoDeDados().RetornaConexao()

            For Each row As DataGridViewRow In dgvLOCAIS.SelectedRows
                banco.Inicia_Delete("funcionarios_digitais")
                ' The hidden funcionario_id column supplies the key. Each pass deletes every
                ' fingerprint row of one employee and commits it with Atualiza.
                banco.Insere_Where("funcionario_id", CInt(row.Cells("funcionario_id").Value), Galnelia.DBA.TiposCampos.Int, "=")
                banco.Atualiza()
                ' Pumping here is what lets a click on cancel run. Cancel is checked only after
                ' the current employee's delete has been committed.
                Application.DoEvents()

                If cancelou Then Exit For
            Next

            ' The grid is refreshed whether the loop finished or was cancelled, so it shows which
            ' employees are left.
            AtualizaGridSistema()

            HabilitarBotoes(True)
        End If
    End Sub

    Private Sub btnMARCAR_LOCAL_Click(sender As Object, e As EventArgs) Handles btnMARCAR_LOCAL.Click
        For Each row As DataGridViewRow In dgvLOCAIS.Rows
            row.Selected = True
        Next
    End Sub

    Private Sub btnDESMARCAR_LOCAL_Click(sender As Object, e As EventArgs) Handles btnDESMARCAR_LOCAL.Click
        For Each row As DataGridViewRow In dgvLOCAIS.Rows
            row.Selected = False
        Next
    End Sub

    Private Sub btnMARCAR_EQUIP_Click(sender As Object, e As EventArgs) Handles btnMARCAR_EQUIP.Click
        For Each row As DataGridViewRow In dgvEQUIP.Rows
            row.Selected = True
        Next
    End Sub

    Private Sub btnDESMARCAR_EQUIP_Click(sender As Object, e As EventArgs) Handles btnDESMARCAR_EQUIP.Click
        For Each row As DataGridViewRow In dgvEQUIP.Rows
            row.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Runs tarefa on a worker thread, but only after Conectar returns OK. The UI thread
    ''' polls every 50 ms with DoEvents until the thread ends, so the caller resumes only after the
    ''' whole exchange. That pumping is also what lets the worker's Me.Invoke calls complete.
    ''' </summary>
    Private Sub ExecutaComunicacao(tarefa As Threading.ThreadStart)
        ' Connection setup and the task share one try block. Any exception, whether from
        ' connecting or from the task, is reported as a message and ends the thread normally.
        Dim tarComu As Threading.ThreadStart = Sub()
                                                    Try
                                                        objPRISMA.IPRemoto = Configs.IP
                                                        objPRISMA.PortaRemota = porta

                                                        ' The task runs only when Conectar returns OK; any
                                                        ' other result is shown as its mapped message.
                                                        Dim resConectar = objPRISMA.Conectar(dadosEquipamento)
                                                        If resConectar <> HenryPrimmeAcesso.ResultadoConectar.OK Then
                                                            Mensagem(RetornaMensagemResultadoConectar(resConectar), MsgBoxStyle.Critical)
                                                        Else
                                                            tarefa()
                                                        End If

                                                    Catch ex As Exception
                                                        Mensagem(ex.Message, MsgBoxStyle.Critical)

                                                    End Try
                                                End Sub

        HabilitarBotoes(False)

        ' Lets the disabled buttons and the panel repaint before the blocking loop begins.
        Application.DoEvents()

        Dim t As New Threading.Thread(tarComu)
        t.Start()

        ' The worker cannot run on the UI thread, yet the caller expects its results on return, so
        ' the UI thread waits here while still pumping messages for Invoke and for the cancel
        ' button.
        While t.IsAlive
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        End While

        HabilitarBotoes(True)
    End Sub

    Private Sub HabilitarBotoes(habilitar As Boolean)
        btnAPAGAR_LOCAL.Enabled = habilitar
        btnENVIAR.Enabled = habilitar
        btnAPAGAR_EQUIP.Enabled = habilitar
        btnLISTAR.Enabled = habilitar
        btnRECEBER.Enabled = habilitar

        If habilitar Then
            pnlCOMUNICANDO.Visible = False
        Else
            ' Re-enabled at the start of each operation because a cancel click disables it.
            btnCANCELAR_COMU.Enabled = True
            pnlCOMUNICANDO.Visible = True
            lblINFO.Text = ""
        End If

        btnMARCAR_LOCAL.Enabled = habilitar
        btnDESMARCAR_LOCAL.Enabled = habilitar
        btnMARCAR_EQUIP.Enabled = habilitar
        btnDESMARCAR_EQUIP.Enabled = habilitar

        ' Cleared on both enable and disable, so a flag left from a finished local delete cannot
        ' redirect a later cancel.
        apagandoLocal = False
    End Sub

    Private Sub AtualizaGridSistema()
        'funcionarios com digitais
        Dim dtLocais = New BancoDeDados().RetornaConexao.RetornaTabela("select fd.funcionario_id, f.n_identificador, f.nome, fd.dedos from (select funcionario_id, COUNT(dedo) as dedos from funcionarios_digitais where tipo_biometria is null group by funcionario_id) fd inner join funcionarios f on f.id = fd.funcionario_id order by f.n_identificador", 0)
        dgvLOCAIS.DataSource = dtLocais

        ' Hidden but kept, because the local delete reads this column to build its WHERE clause.
        dgvLOCAIS.Columns("funcionario_id").Visible = False

        dgvLOCAIS.Columns("n_identificador").HeaderText = Traducao.TraduzPalavra("Nº Identificador")
        dgvLOCAIS.Columns("n_identificador").Width = 120

        dgvLOCAIS.Columns("nome").HeaderText = Traducao.TraduzPalavra("Nome")
        dgvLOCAIS.Columns("nome").Width = 280

        dgvLOCAIS.Columns("dedos").HeaderText = Traducao.TraduzPalavra("Dedos")
        dgvLOCAIS.Columns("dedos").Width = 60

        lblT_LOCAL.Text = dtLocais.Rows.Count.ToString

    End Sub
End Class
