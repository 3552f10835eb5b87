' Handles the validation, send, receive and status screens of the access equipment configuration
' form, keeping the device settings as a text string in dadosEquipamento.Config. Send and receive
' buttons first run ConsisteDados, then save the port and ICMP options to the config file, then
' run the device call on a worker thread. While that runs, the UI thread pumps messages until the
' worker ends. Worker methods read and update the form's controls only through Me.Invoke. The
' alterou_dados flag tracks unsent edits, and btnCONCLUIR_Click uses it to offer a send before
' closing.
Imports System.IO
Imports ComunicacaoPrimmeAcesso.HenryPrimmeAcesso
Imports ComunicacaoPrimmeAcesso.modPRINCIPAL
Imports Galnelia.ControlsNet

Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

#Region "Consiste Dados"

    ''' <summary>
    ''' Returns False at the first rule that fails, after showing a message, switching to the tab
    ''' that holds the bad field and usually focusing it; True means every rule passed.
    ''' Model-specific rules run first, then the shared key, port, index and timeout checks.
    ''' </summary>
    Private Function ConsisteDados() As Boolean

        If cboMODELO.SelectedValue = TiposModelo.ARGOS Then
            ' For ARGOS the password length matters only when the menu option is checked, and any
            ' length of 9 or more is accepted.
            If chkMENU.Checked And txtSENHA.Text.Length < 9 Then
                MsgBox(Traducao.TraduzPalavra("A Senha de Acesso deve ter 9 dígitos"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabCOMUNICACAO

                Return False

            End If

        ElseIf cboMODELO.SelectedValue = TiposModelo.PRIMMESF Then

            ' For PRIMMESF the password must be exactly 6 characters whether or not the menu
            ' option is checked.
            If txtSENHA.Text.Length <> 6 Then
                MsgBox(Traducao.TraduzPalavra("A Senha de Acesso deve ter 6 dígitos"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabCOMUNICACAO

                txtSENHA.Focus()

                Return False

            End If

            Dim leit As ConfiguracoesLeitores = DirectCast(cboTIPO_LEITORA1.SelectedValue, ConfiguracoesLeitores)

            ' Reader 1 on this model accepts only no reader or a barcode reader, a narrower set
            ' than readers 2, external and 5 below.
            If leit <> ConfiguracoesLeitores.Nenhum AndAlso leit <> ConfiguracoesLeitores.CodigoDeBarras Then

                MsgBox(Traducao.TraduzPalavra("Leitora") & " 1 " & Traducao.TraduzPalavra("não suporta este tipo de leitora"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabPERIFERICOS

                cboTIPO_LEITORA1.Focus()

                Return False

            End If

            leit = DirectCast(cboTIPO_LEITORA2.SelectedValue, ConfiguracoesLeitores)

            If leit <> ConfiguracoesLeitores.Nenhum AndAlso leit <> ConfiguracoesLeitores.CodigoDeBarras AndAlso leit <> ConfiguracoesLeitores.Wiegand AndAlso leit <> ConfiguracoesLeitores.AbatrackII AndAlso leit <> ConfiguracoesLeitores.Mifare Then

                MsgBox(Traducao.TraduzPalavra("Leitora") & " 2 " & Traducao.TraduzPalavra("não suporta este tipo de leitora"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabPERIFERICOS

                cboTIPO_LEITORA2.Focus()

                Return False

            End If

            leit = DirectCast(cboLEITOR_EXTERNO.SelectedValue, ConfiguracoesLeitores)

            If leit <> ConfiguracoesLeitores.Nenhum AndAlso leit <> ConfiguracoesLeitores.CodigoDeBarras AndAlso leit <> ConfiguracoesLeitores.Wiegand AndAlso leit <> ConfiguracoesLeitores.AbatrackII AndAlso leit <> ConfiguracoesLeitores.Mifare Then

                MsgBox(lblLEITORA_4.Text & " " & Traducao.TraduzPalavra("não suporta este tipo de leitora"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabPERIFERICOS

                cboLEITOR_EXTERNO.Focus()

                Return False

            End If

            leit = DirectCast(cboTIPO_LEITORA5.SelectedValue, ConfiguracoesLeitores)

            If leit <> ConfiguracoesLeitores.Nenhum AndAlso leit <> ConfiguracoesLeitores.CodigoDeBarras AndAlso leit <> ConfiguracoesLeitores.Wiegand AndAlso leit <> ConfiguracoesLeitores.AbatrackII AndAlso leit <> ConfiguracoesLeitores.Mifare Then

                MsgBox(Traducao.TraduzPalavra("Leitora") & " 5 " & Traducao.TraduzPalavra("não suporta este tipo de leitora"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabPERIFERICOS

                cboTIPO_LEITORA5.Focus()

                Return False

            End If

        End If

        ' The pattern can match an empty string at position 0, so Match always starts there and
        ' takes the longest run of 0-9 and uppercase A-F. The text passes only when that run is
        ' the whole text: "1A2B" passes, "1a2b" stops at "1", and an empty key passes.
        Dim reex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("([0-9]|[A-F])*")

        If reex.Match(txtCHAVE_CRIPTOGRAFIA.Text).Value <> txtCHAVE_CRIPTOGRAFIA.Text Then

            MsgBox(Traducao.TraduzPalavra("Preencha a") & " " & Traducao.TraduzPalavra("chave criptografia").ToLower & " " & Traducao.TraduzPalavra("corretamente").ToLower, MsgBoxStyle.Exclamation)

            tcCONFIGS.SelectedTab = tabCOMUNICACAO

            txtCHAVE_CRIPTOGRAFIA.Focus()

            Return False

        Else
            Dim porta As UShort

            ' UShort.TryParse limits the port to 0..65535 and rejects empty text, so "70000" or ""
            ' fail. SalvarOpcoesDeComunicacao relies on this before its CUShort conversion.
            If Not UShort.TryParse(txtPORTA.Text, porta) Then

                MsgBox(Traducao.TraduzPalavra("Preencha a") & " " & Traducao.TraduzPalavra("porta").ToLower & " " & Traducao.TraduzPalavra("de").ToLower & " " & Traducao.TraduzPalavra("comunicação").ToLower & " " & Traducao.TraduzPalavra("corretamente").ToLower, MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabCOMUNICACAO

                txtPORTA.Focus()

                Return False

            End If
        End If

        ' An empty last index is allowed. Otherwise it must be numeric and between 0 and
        ' Long.MaxValue, compared as a Double, so "-1" is rejected.
        If txtULTIMOINDICE.Text <> String.Empty Then

            If Not IsNumeric(txtULTIMOINDICE.Text) OrElse CDbl(txtULTIMOINDICE.Text) < 0 OrElse CDbl(txtULTIMOINDICE.Text) > Long.MaxValue Then

                MsgBox(Traducao.TraduzPalavra("Último índice inválido"), MsgBoxStyle.Exclamation)

                tcCONFIGS.SelectedTab = tabINDICE

                txtULTIMOINDICE.Focus()

                Return False

            End If

        End If

        ' Mode value 2 with an online timeout under 2000 only asks for confirmation. Answering Yes
        ' lets validation pass, and No sends the user back to the timeout field.
        If CByte(cboMODO.SelectedValue) = 2 AndAlso nudTIMEOUT_ONLINE.Value < 2000 Then

            If MsgBox(Traducao.TraduzPalavra("Não é recomendado utilizar timeout online com valor menor que 2 segundos") & "." & vbCrLf & Traducao.TraduzPalavra("Tem certeza que deseja continuar?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then

                tcCONFIGS.SelectedTab = tabACESSO
                nudTIMEOUT_ONLINE.Focus()

                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Overwrites the config file with the whole dadosEquipamento.Config string, using the system
    ''' default ANSI encoding.
    ''' </summary>
    Private Sub SalvaDados()
        Dim indiceAtual As ULong

        ULong.TryParse(txtULTIMOINDICE.Text, indiceAtual)

        Using sw As New StreamWriter(RetornaNomeArquivoConfigs, False, System.Text.Encoding.Default)
            sw.Write(dadosEquipamento.Config)
            sw.Close()
        End Using

    End Sub

#End Region

#Region "Recebe"

    ''' <summary>
    ''' Runs on the worker thread started by btnRECEBER_Click. Error text is shown only while the
    ''' cancel button is still enabled, so an operation the user aborted ends without a warning.
    ''' </summary>
    Private Sub Receber()
        Dim res As stuRESPOSTA_OFFLINE = New stuRESPOSTA_OFFLINE

        res = primme.RecebeConfiguracoes(dadosEquipamento)

        If res.ErroComunicacao Then
            If btnCANCELAR_OP.Enabled Then
                Me.Invoke(Sub()
                              WarningBox(res.MensagemErro)
                          End Sub)
            End If

            Return

        End If

        ' The parse and form reload run through Invoke because CarregaDadosConfig writes to
        ' controls. They read dadosEquipamento.Config as it stands after the receive call.
        Me.Invoke(Sub()

                      configuracaoEquipamento = primme.RetornaConfigArquivo(dadosEquipamento.Config)
                      CarregaDadosConfig(configuracaoEquipamento)

                      MsgBox(Traducao.TraduzPalavra("As configurações foram recebidas com êxito"), MsgBoxStyle.Information)

                  End Sub)

    End Sub

    ''' <summary>
    ''' The worker uses Me.Invoke, which blocks until the UI thread handles it. Joining the thread
    ''' here would deadlock, so the loop below pumps messages with DoEvents every 50 ms until the
    ''' worker ends.
    ''' </summary>
    Private Sub btnRECEBER_Click(sender As System.Object, e As System.EventArgs) Handles btnRECEBER.Click
        If Not ConsisteDados() Then Return

        SalvarOpcoesDeComunicacao()

        pnlAVISO_PRIMEIRA_VEZ.Visible = False

        HabilitaCampos(False)

        'Utilizado thread porque a chamada da funcao primme.Recebe travava se o equipamento estivesse com tentativas invalidas e executasse ao mesmo tempo que o emMonitoramento.
        Dim thre As Threading.Thread = New Threading.Thread(AddressOf Receber)

        thre.Start()

        While thre.IsAlive
            Application.DoEvents()

            Threading.Thread.Sleep(50)

        End While

        ' After the received settings are loaded, the mode is reset to the first entry and the
        ' edit flag is cleared, so the freshly loaded values do not count as unsent changes.
        cboMODO.SelectedIndex = 0

        HabilitaCampos(True)

        alterou_dados = False

    End Sub

#End Region

#Region "Envia"

    ''' <summary>
    ''' Runs on a worker thread. RetornaEstruturaConfig reads the controls, so it is called through
    ''' Invoke. Its result is serialized into dadosEquipamento.Config before EnviaConfiguracoes uses
    ''' that string.
    ''' </summary>
    Private Sub Enviar()
        Dim res As stuRESPOSTA_OFFLINE
        Dim dado As sDadosConfigs

        dado = Me.Invoke(Function()

                             Return RetornaEstruturaConfig()

                         End Function)

        dadosEquipamento.Config = primme.RetornaStringConfigArquivo(dado)

        res = primme.EnviaConfiguracoes(dadosEquipamento)

        ' A cancelled operation disables the cancel button, which suppresses the error box here.
        If res.ErroComunicacao Then
            If btnCANCELAR_OP.Enabled Then
                MsgBox(res.MensagemErro, MsgBoxStyle.Critical)
            End If

            Return

        End If

        MsgBox(Traducao.TraduzPalavra("As configurações foram enviadas com êxito"), MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Uses the same thread-plus-DoEvents pattern as btnRECEBER_Click. SalvaDados then writes the
    ''' config string built by Enviar to the file whether or not the device accepted it.
    ''' </summary>
    Private Sub btnENVIAR_Click(sender As System.Object, e As System.EventArgs) Handles btnENVIAR.Click

        If Not ConsisteDados() Then Return

        SalvarOpcoesDeComunicacao()

        HabilitaCampos(False)

        Dim thre As Threading.Thread = New Threading.Thread(AddressOf Enviar)

        thre.Start()

        While thre.IsAlive
            Application.DoEvents()

            Threading.Thread.Sleep(50)

        End While

        HabilitaCampos(True)
        alterou_dados = False

        SalvaDados()
    End Sub

#End Region

    ''' <summary>
    ''' The mode is reset to the first entry before validation. Unsent changes can then be pushed
    ''' through btnENVIAR_Click, which also saves. Otherwise the current controls are serialized
    ''' without contacting the device.
    ''' </summary>
    Private Sub btnCONCLUIR_Click(sender As System.Object, e As System.EventArgs) Handles btnCONCLUIR.Click
        cboMODO.SelectedIndex = 0

        If Not ConsisteDados() Then Return

        Dim dado As sDadosConfigs

        If alterou_dados AndAlso MsgBox(Traducao.TraduzPalavra("Algumas configurações foram alteradas. Deseja enviá-las agora ao equipamento?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            btnENVIAR_Click(sender, e)
        Else
            ' This runs on the UI thread, so Invoke here runs the function directly and returns
            ' the structure read from the controls.
            dado = Me.Invoke(Function()

                                 Return RetornaEstruturaConfig()

                             End Function)

            dadosEquipamento.Config = primme.RetornaStringConfigArquivo(dado)

        End If

        ' Writes the file in both branches before closing, so the form's current values persist
        ' even when the user declines to send.
        SalvaDados()

        Me.Close()

    End Sub

    Private Sub btnCANCELAR_Click(sender As System.Object, e As System.EventArgs) Handles btnCANCELAR.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Unchecking the menu option clears and locks the password, so ConsisteDados' ARGOS rule no
    ''' longer applies to it.
    ''' </summary>
    Private Sub chkMENU_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkMENU.CheckedChanged
        If chkMENU.Checked Then
            txtSENHA.Enabled = True
        Else
            txtSENHA.Text = ""
            txtSENHA.Enabled = False
        End If

        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Besides aborting the device call, disabling the button acts as a shared cancel flag. The
    ''' worker methods test it to skip remaining status queries and to suppress error messages.
    ''' </summary>
    Private Sub btnCANCELAR_OP_Click(sender As System.Object, e As System.EventArgs) Handles btnCANCELAR_OP.Click
        primme.AbortaOperacaoCorrente()

        btnCANCELAR_OP.Enabled = False
    End Sub

    Private Sub cboMEN_ENT_L1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboMEN_ENT_L1.SelectedIndexChanged
        ' The text box is editable only when the custom message type is chosen. For entry lines,
        ' leaving that type also clears the text.
        txtMEN_ENT_L1.Enabled = CByte(cboMEN_ENT_L1.SelectedValue) = CByte(HenryPrimmeAcesso.TipoMensagensPadrao.Personalizada)

        If Not txtMEN_ENT_L1.Enabled Then
            txtMEN_ENT_L1.Text = String.Empty
        End If

        alterou_dados = True

    End Sub

    Private Sub cboMEN_ENT_L2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboMEN_ENT_L2.SelectedIndexChanged
        txtMEN_ENT_L2.Enabled = CByte(cboMEN_ENT_L2.SelectedValue) = CByte(HenryPrimmeAcesso.TipoMensagensPadrao.Personalizada)

        If Not txtMEN_ENT_L2.Enabled Then
            txtMEN_ENT_L2.Text = String.Empty
        End If

        alterou_dados = True

    End Sub

    Private Sub cboMEN_SAI_L1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboMEN_SAI_L1.SelectedIndexChanged
        txtMEN_SAI_L1.Enabled = CByte(cboMEN_SAI_L1.SelectedValue) = CByte(HenryPrimmeAcesso.TipoMensagensPadrao.Personalizada)
        alterou_dados = True
    End Sub

    Private Sub cboMEN_SAI_L2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboMEN_SAI_L2.SelectedIndexChanged
        txtMEN_SAI_L2.Enabled = CByte(cboMEN_SAI_L2.SelectedValue) = CByte(HenryPrimmeAcesso.TipoMensagensPadrao.Personalizada)
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Sends the messages with the same thread-plus-DoEvents pattern used for configuration sends.
    ''' </summary>
    Private Sub btnMSG_ENVIAR_Click(sender As System.Object, e As System.EventArgs) Handles btnMSG_ENVIAR.Click
        HabilitaCampos(False)

        Dim thre As Threading.Thread = New Threading.Thread(AddressOf EnviarMSGPadrao)

        thre.Start()

        While thre.IsAlive
            Application.DoEvents()

            Threading.Thread.Sleep(50)

        End While

        HabilitaCampos(True)
    End Sub

    Private Sub btnMSG_RECEBER_Click(sender As System.Object, e As System.EventArgs) Handles btnMSG_RECEBER.Click
        HabilitaCampos(False)

        Dim thre As Threading.Thread = New Threading.Thread(AddressOf ReceberMSGPadrao)

        thre.Start()

        While thre.IsAlive
            Application.DoEvents()

            Threading.Thread.Sleep(50)

        End While

        HabilitaCampos(True)
    End Sub

    ''' <summary>
    ''' Serializes every form setting before calling EnviaMensagensPadrao, so
    ''' dadosEquipamento.Config also picks up any unsent edits to other fields.
    ''' </summary>
    Private Sub EnviarMSGPadrao()
        Dim res As stuRESPOSTA_OFFLINE
        Dim dado As sDadosConfigs

        dado = Me.Invoke(Function()

                             Return RetornaEstruturaConfig()

                         End Function)

        dadosEquipamento.Config = primme.RetornaStringConfigArquivo(dado)

        res = primme.EnviaMensagensPadrao(dadosEquipamento)

        If res.ErroComunicacao Then
            If btnCANCELAR_OP.Enabled Then
                MsgBox(res.MensagemErro, MsgBoxStyle.Critical)
            End If

            Return

        End If

        MsgBox(Traducao.TraduzPalavra("Comunicação concluída com êxito"), MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' On success the whole config string is parsed again and reloaded into the form, not just the
    ''' message fields.
    ''' </summary>
    Private Sub ReceberMSGPadrao()
        Dim res As stuRESPOSTA_OFFLINE = New stuRESPOSTA_OFFLINE

        res = primme.RecebeMensagensPadrao(dadosEquipamento)

        If res.ErroComunicacao Then
            If btnCANCELAR_OP.Enabled Then
                Me.Invoke(Sub()
                              WarningBox(res.MensagemErro)
                          End Sub)
            End If

            Return

        End If

        Me.Invoke(Sub()

                      configuracaoEquipamento = primme.RetornaConfigArquivo(dadosEquipamento.Config)
                      CarregaDadosConfig(configuracaoEquipamento)

                      MsgBox(Traducao.TraduzPalavra("Comunicação concluída com êxito"), MsgBoxStyle.Information)

                  End Sub)
    End Sub

#Region "Status"

    ''' <summary>
    ''' The grid is unbound before the worker starts, so dtStatus can be cleared and filled off the
    ''' UI thread without touching a bound grid. If the worker fails or is cancelled it never
    ''' rebinds, so the check below binds dtStatus anyway and any rows gathered before the failure
    ''' are still shown.
    ''' </summary>
    Private Sub btnRECEBER_STATUS_Click(sender As System.Object, e As System.EventArgs) Handles btnRECEBER_STATUS.Click
        HabilitaCampos(False)

        Dim thre As Threading.Thread = New Threading.Thread(AddressOf ReceberStatus)

        dgvGRADE.DataSource = Nothing

        thre.Start()

        While thre.IsAlive
            Application.DoEvents()

            Threading.Thread.Sleep(50)

        End While

        If dgvGRADE.DataSource Is Nothing Then AtualizaGradeStatus()

        HabilitaCampos(True)
    End Sub

    ''' <summary>
    ''' Issues up to six RecebeStatus queries in sequence, adding one label/value row per successful
    ''' query to dtStatus. Each query after the first runs only while the cancel button is enabled,
    ''' and some depend on the model read from the stored config.
    ''' </summary>
    Private Sub ReceberStatus()
        Dim res As stuRESPOSTA_OFFLINE = New stuRESPOSTA_OFFLINE
        Dim retorno As String = ""
        Dim dadosConfig As sDadosConfigs

        dadosConfig = primme.RetornaConfigArquivo(dadosEquipamento.Config)

        Dim ehArgos As Boolean = dadosConfig.Modelo = TiposModelo.ARGOS
        Dim ehPrimmeSF As Boolean = dadosConfig.Modelo = TiposModelo.PRIMMESF

        dtStatus.Rows.Clear()

        ' The first query always runs, even if cancel was already pressed. A failed query simply
        ' adds no row.
        res = primme.RecebeStatus(dadosEquipamento, TiposStatus.QtdeDigitais, retorno)

        If Not res.ErroComunicacao Then
            dtStatus.Rows.Add(Traducao.TraduzPalavra("Quantidade de Digitais"), retorno)
        End If

        If btnCANCELAR_OP.Enabled And Not ehArgos Then   'Para o ARGOS, nao é possivel verificar somente a quantidade de usuarios, pois na funcao de Conta Usuários,  também conta os Pis e Cpfs, e verificou-se que é possivel chegar na quantidade de digitais atraves destas informacoes.
            res = primme.RecebeStatus(dadosEquipamento, TiposStatus.QtdeUsuarios, retorno)

            If Not res.ErroComunicacao Then
                dtStatus.Rows.Add(Traducao.TraduzPalavra("Quantidade de Usuários"), retorno)
            End If

        End If

        If btnCANCELAR_OP.Enabled Then
            res = primme.RecebeStatus(dadosEquipamento, TiposStatus.QtdeRegistrosTotais, retorno)

            If Not res.ErroComunicacao Then
                dtStatus.Rows.Add(Traducao.TraduzPalavra("Quantidade de Registros"), retorno)
            End If
        End If

        If btnCANCELAR_OP.Enabled And Not ehArgos Then
            'Funcao incluida para a versao 5.2.0
            res = primme.RecebeStatus(dadosEquipamento, TiposStatus.QtdeRegistrosNaoColetados, retorno)

            If Not res.ErroComunicacao Then
                dtStatus.Rows.Add(Traducao.TraduzPalavra("Registros não coletados"), retorno)
            End If
        End If

        If btnCANCELAR_OP.Enabled Then
            res = primme.RecebeStatus(dadosEquipamento, TiposStatus.QtdeCartoesCadastrados, retorno)

            If Not res.ErroComunicacao Then
                dtStatus.Rows.Add(Traducao.TraduzPalavra("Quantidade de cartões"), retorno)
            End If
        End If

        ' Only PRIMMESF reports entry and exit totals, returned in one string split at '}'. For
        ' "120}98" the entry total is 120 and the exit total 98. A reply with no '}' adds only the
        ' entry row.
        If btnCANCELAR_OP.Enabled And ehPrimmeSF Then
            res = primme.RecebeStatus(dadosEquipamento, TiposStatus.EntradasSaidas, retorno)

            If Not res.ErroComunicacao Then
                Dim dados() As String = retorno.Split("}"c)

                dtStatus.Rows.Add(Traducao.TraduzPalavra("Total Eventos Entrada"), dados(0))
                If dados.Length > 1 Then
                    dtStatus.Rows.Add(Traducao.TraduzPalavra("Total Eventos Saída"), dados(1))
                End If
            End If
        End If

        ' res holds only the result of the last query that ran, so only that query's failure
        ' produces a warning. Earlier failures just leave their rows out.
        If res.ErroComunicacao Then
            If btnCANCELAR_OP.Enabled Then
                Me.Invoke(Sub()
                              WarningBox(res.MensagemErro)
                          End Sub)
            End If

            Return

        End If

        Me.Invoke(Sub()

                      AtualizaGradeStatus()

                      MsgBox(Traducao.TraduzPalavra("Comunicação concluída com êxito"), MsgBoxStyle.Information)

                  End Sub)
    End Sub

    ''' <summary>
    ''' Setting DataSource to Nothing and back to the same dtStatus forces the grid to rebuild its
    ''' columns and rows. Columns 0 and 1 are the two columns dtStatus is filled with.
    ''' </summary>
    Private Sub AtualizaGradeStatus()
        With dgvGRADE

            .DataSource = Nothing
            .DataSource = dtStatus

            .Columns(0).HeaderText = Traducao.TraduzPalavra("Informação")
            .Columns(1).HeaderText = Traducao.TraduzPalavra("Valor")

            .Columns(0).Width = 200
            .Columns(1).Width = 200

            .Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Handling this event keeps the grid from showing its default error dialog for cell data
    ''' errors.
    ''' </summary>
    Private Sub dgvGRADE_DataError(sender As System.Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvGRADE.DataError
        e.Cancel = False
    End Sub
#End Region

    Private Sub cboTAMPER_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboTAMPER.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub chkDESATIVAR_ICMP_CheckedChanged(sender As Object, e As EventArgs) Handles chkDESATIVAR_ICMP.CheckedChanged
        alterou_dados = True
    End Sub

    Private Sub txtULTIMOINDICE_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtULTIMOINDICE.KeyPress
        ' Liberando somente números e backspace
        If Not Char.IsDigit(e.KeyChar) And Not modPRINCIPAL.CharsPermitidos(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub txtULTIMOINDICE_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtULTIMOINDICE.TextChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Relabels the second row of the combo's DataTable as "Ambos" for ARGOS or "Pergunta E/S"
    ''' otherwise. Any exception, such as a data source that is not a DataTable or has fewer than
    ''' two rows, is swallowed and the combo is left unchanged.
    ''' </summary>
    Private Sub TrocaPerguntaES_Ambos(combo As secCOMBOBOX, EhArgos As Boolean)
        Try
            DirectCast(combo.DataSource, DataTable).Rows(1).Item(1) = If(EhArgos, Traducao.TraduzPalavra("Ambos"), Traducao.TraduzPalavra("Pergunta E/S"))
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Changes only the TCP port and the ICMP option inside the stored config string, leaving every
    ''' other setting as last saved. It then writes the file, so later device calls use the new port
    ''' even if the rest of the form is not sent.
    ''' </summary>
    Private Sub SalvarOpcoesDeComunicacao()
        Dim dado As sDadosConfigs

        dado = primme.RetornaConfigArquivo(dadosEquipamento.Config)

        dado.PortaTCP = CUShort(txtPORTA.Text)
        dado.DesativarICMP = chkDESATIVAR_ICMP.Checked

        dadosEquipamento.Config = primme.RetornaStringConfigArquivo(dado)

        SalvaDados()
    End Sub

    Private Sub cboTIPO_LEITORA5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTIPO_LEITORA5.SelectedIndexChanged
        ' A selected value of 0 locks the direction combo and resets it to its first entry. Any
        ' other reader value unlocks it.
        If CByte(cboTIPO_LEITORA5.SelectedValue) = 0 Then
            cboSENTIDO5.Enabled = False
            cboSENTIDO5.SelectedIndex = 0

        Else
            cboSENTIDO5.Enabled = True

        End If

        alterou_dados = True

    End Sub

    ''' <summary>
    ''' Opens the shared calendar on the typed start date, or today if the text is not a valid date.
    ''' The Tag marks the start field as the caller, and the calendar is placed next to that field.
    ''' </summary>
    Private Sub btnVERAO_INI_Click(sender As Object, e As EventArgs) Handles btnVERAO_INI.Click
        If IsDate(mskVERAO_INI.Text) Then
            Calendario.SetDate(CDate(mskVERAO_INI.Text))
        Else
            Calendario.SetDate(Now.Date)
        End If

        Calendario.Tag = "ini"

        Calendario.Location = New Drawing.Point(350, 234)

        Calendario.BringToFront()
        Calendario.Visible = True

    End Sub

    Private Sub btnVERAO_FIM_Click(sender As Object, e As EventArgs) Handles btnVERAO_FIM.Click
        If IsDate(mskVERAO_FIM.Text) Then
            Calendario.SetDate(CDate(mskVERAO_FIM.Text))
        Else
            Calendario.SetDate(Now.Date)
        End If

        ' Same as the start button, but the Tag marks the end field and the calendar sits 27
        ' pixels lower, next to that field.
        Calendario.Tag = "fim"

        Calendario.Location = New Drawing.Point(350, 261)

        Calendario.BringToFront()
        Calendario.Visible = True
    End Sub

    Private Sub cboLEITORA5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSENTIDO5.SelectedIndexChanged
        alterou_dados = True
    End Sub


    Private Sub cboSENTIDO1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSENTIDO1.SelectedIndexChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Unchecking daylight saving time clears both dates and locks the fields and their calendar
    ''' buttons, so no stale dates stay in the form.
    ''' </summary>
    Private Sub chkHORARIO_VERAO_CheckedChanged(sender As Object, e As EventArgs) Handles chkHORARIO_VERAO.CheckedChanged
        If chkHORARIO_VERAO.Checked Then

            mskVERAO_INI.Enabled = True
            mskVERAO_FIM.Enabled = True
            btnVERAO_INI.Enabled = True
            btnVERAO_FIM.Enabled = True

        Else
            mskVERAO_INI.Enabled = False
            mskVERAO_INI.Text = ""

            mskVERAO_FIM.Enabled = False
            mskVERAO_FIM.Text = ""

            btnVERAO_INI.Enabled = False
            btnVERAO_FIM.Enabled = False

        End If

        alterou_dados = True

    End Sub

End Class
