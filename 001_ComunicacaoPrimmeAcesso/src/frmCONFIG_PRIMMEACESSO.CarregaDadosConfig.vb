' Loads a Primme access device configuration into this form, then adjusts the form to the device
' model. It fills each group of controls in turn: identity, network, readers, keypad, relays,
' digital inputs, biometrics, access rules, passback and messages. Most combos are matched with
' Procura_Item_Combo against the enum value cast to Byte and turned into text. After loading, it
' enables, hides or removes controls and tab pages depending on whether the model is PRIMMESF or
' ARGOS. The relay checklists are rebuilt at the start, and removed tab pages are added back when
' the model allows them, so a later call with another model restores what an earlier call took
' away.
Imports Galnelia.ControlsNet.secFUNCOES
Imports Galnelia.DBA.FuncoesParaBanco

Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lists and combos must be filled before values are picked in them. The relay checklists are
    ''' rebuilt before SetItemChecked, and the direction and communication combos are filled before
    ''' their selections are set.
    ''' </summary>
    Private Sub CarregaDadosConfig(configuracao As HenryPrimmeAcesso.sDadosConfigs)

        ' True for every model except PRIMMESF. Only PRIMMESF shows digital inputs 3 and 4, and
        ' several other controls are disabled or hidden for it.
        Dim naoEhPrimmeSF As Boolean = configuracao.Modelo <> HenryPrimmeAcesso.TiposModelo.PRIMMESF

        'Argos não tem Aud
        Dim usaAud As Boolean =
            configuracao.Modelo <> HenryPrimmeAcesso.TiposModelo.ARGOS

        ' Translated once and reused for all six checklist entries.
        Dim textoRele As String = Traducao.TraduzPalavra("Relé", False, False)


        ' Cleared and refilled with three relay entries so indices 0 to 2 exist for SetItemChecked
        ' below. The ARGOS branch at the end removes two of them, so rebuilding here restores them
        ' when the method runs again.
        With clstSENSOR1.Items
            .Clear()
            .Add(textoRele & " 1")
            .Add(textoRele & " 2")
            .Add(textoRele & " 3")
        End With


        With clstSENSOR2.Items
            .Clear()
            .Add(textoRele & " 1")
            .Add(textoRele & " 2")
            .Add(textoRele & " 3")
        End With

        ' Detaching the handler keeps the programmatic model selection from running
        ' cboMODELO_SelectedIndexChanged. It is reattached right after.
        RemoveHandler cboMODELO.SelectedIndexChanged, AddressOf cboMODELO_SelectedIndexChanged
        Procura_Item_Combo(cboMODELO, configuracao.Modelo)
        AddHandler cboMODELO.SelectedIndexChanged, AddressOf cboMODELO_SelectedIndexChanged

        txtVERSAO_FIRMWARE.Text = configuracao.VersaoProduto
        txtMSG_DISPLAY.Text = configuracao.MensagemDisplay
        txtSENHA.Text = configuracao.SenhaMenu
        ' The menu checkbox follows whether a password is stored: an empty password leaves it
        ' unchecked.
        chkMENU.Checked = txtSENHA.Text <> ""

        ' Calls the handler directly with Nothing arguments so controls that depend on the menu
        ' checkbox follow the state just set. The handler must accept a null sender and null
        ' arguments.
        chkMENU_CheckedChanged(Nothing, Nothing)
        ' Only the lower bound is clamped. For example, if Volume is 0 and Minimum is 1, the
        ' control shows 1.
        If configuracao.Volume < nudVOLUME.Minimum Then
            nudVOLUME.Value = nudVOLUME.Minimum
        Else
            nudVOLUME.Value = configuracao.Volume
        End If
        ' An enum value of 2, for example, is looked up in the combo as the text "2".
        Procura_Item_Combo(cboLAYOUT_TECLADO, CByte(configuracao.LayoutTeclado).ToString)
        chkGER_INTELIGENTE.Checked = configuracao.GerenciamentoInteligente
        chkARMAZENAMENTO_CICLICO.Checked = configuracao.GravacaoCiclica
        txtPORTA.Text = configuracao.PortaTCP.ToString

        ' Configs here is the form-level object, not the parameter. Under GPRS these four controls
        ' are not touched and keep whatever they held before.
        If Configs.TipoComu <> HenryPrimmeAcesso.TiposComunicacao.GPRS Then
            txtMASCARA.Text = configuracao.MascaraSubRede
            txtGATEWAY.Text = configuracao.GateWay
            txtDNS.Text = configuracao.DNS
            chkDESATIVAR_ICMP.Checked = configuracao.DesativarICMP
        End If

        txtMAC.Text = configuracao.MAC
        chkCONEXAO_SEGURA.Checked = configuracao.ConexaoSegura
        txtIP_CONEXAO_SEGURA.Text = configuracao.IPConexaoSegura
        chkCRIPTOGRAFIA.Checked = configuracao.CriptografiaAtivida
        txtCHAVE_CRIPTOGRAFIA.Text = configuracao.CriptografiaChave
        chkENVIO_USB.Checked = configuracao.EnvioArquivo

        'Popula combo
        Dim dirPermitidas As Dictionary(Of HenryPrimmeAcesso.TiposDirecoes, String) = primme.BuscarTiposDirecaoLeitorasModelo(configuracao.Modelo)
        ' Loads the directions allowed for this model. This must come before the SelectedValue
        ' assignments below, which choose among the directions it loads.
        PreencherSentidoComboLeitoras(dirPermitidas)

        Procura_Item_Combo(cboTIPO_LEITORA1, CByte(configuracao.Leitor1.Configuracao).ToString)
        cboSENTIDO1.SelectedValue = configuracao.Leitor1.Direcao
        Procura_Item_Combo(cboTIPO_LEITORA2, CByte(configuracao.Leitor2.Configuracao).ToString)
        cboSENTIDO2.SelectedValue = configuracao.Leitor2.Direcao

        Procura_Item_Combo(cboMODULO_BIOMETRICO, CByte(configuracao.LeitorBiometria.ModuloBiometrico).ToString)
        cboSENTIDO_BIOMETRICO.SelectedValue = configuracao.LeitorBiometria.Direcao

        Procura_Item_Combo(cboLEITOR_EXTERNO, CByte(configuracao.LeitorExterno.Configuracao).ToString)
        cboSENTIDO_LEITOR_EXTERNO.SelectedValue = configuracao.LeitorExterno.Direcao

        Procura_Item_Combo(cboTIPO_LEITORA5, CByte(configuracao.Leitor5.Configuracao).ToString)
        cboSENTIDO5.SelectedValue = configuracao.Leitor5.Direcao

        ' Unlike the other combos, this one is matched by Habilitado's own ToString, with no Byte
        ' cast.
        Procura_Item_Combo(cboTIPO_TECLADO, configuracao.DirecaoTeclado.Habilitado.ToString)
        cboSENTIDO_TECLADO.SelectedValue = configuracao.DirecaoTeclado.Direcao
        chkBEEP_TECLADO.Checked = configuracao.BeepTeclado

        Procura_Item_Combo(cboRELE1, CByte(configuracao.Rele1.Configuracao).ToString)
        nudTEMPOR1.Value = configuracao.Rele1.Tempo

        Procura_Item_Combo(cboRELE2, CByte(configuracao.Rele2.Configuracao).ToString)
        nudTEMPOR2.Value = configuracao.Rele2.Tempo

        Procura_Item_Combo(cboRELE3, CByte(configuracao.Rele3.Configuracao).ToString)
        nudTEMPOR3.Value = configuracao.Rele3.Tempo

        ' Checklist indices 0, 1 and 2 are relays 1, 2 and 3, in the order they were added at the
        ' top.
        Procura_Item_Combo(cboSENSOR1, CByte(configuracao.ConfigEntradaDigital1.Configuracao).ToString)
        clstSENSOR1.SetItemChecked(0, configuracao.ConfigEntradaDigital1.Rele1)
        clstSENSOR1.SetItemChecked(1, configuracao.ConfigEntradaDigital1.Rele2)
        clstSENSOR1.SetItemChecked(2, configuracao.ConfigEntradaDigital1.Rele3)

        Procura_Item_Combo(cboSENSOR2, CByte(configuracao.ConfigEntradaDigital2.Configuracao).ToString)
        clstSENSOR2.SetItemChecked(0, configuracao.ConfigEntradaDigital2.Rele1)
        clstSENSOR2.SetItemChecked(1, configuracao.ConfigEntradaDigital2.Rele2)
        clstSENSOR2.SetItemChecked(2, configuracao.ConfigEntradaDigital2.Rele3)

        ' Tabs are added back only when missing, which avoids duplicate pages on repeated calls.
        ' The sensor 3 and 4 checklists are not rebuilt here, so their three items must already
        ' exist for the indices used below.
        If naoEhPrimmeSF Then
            tbcSENSORES.TabPages.Remove(tbpSENSOR3)
            tbcSENSORES.TabPages.Remove(tbpSENSOR4)
        Else
            If Not tbcSENSORES.TabPages.Contains(tbpSENSOR3) Then
                tbcSENSORES.TabPages.Add(tbpSENSOR3)
            End If

            If Not tbcSENSORES.TabPages.Contains(tbpSENSOR4) Then
                tbcSENSORES.TabPages.Add(tbpSENSOR4)
            End If

            Procura_Item_Combo(cboSENSOR3, CByte(configuracao.ConfigEntradaDigital3.Configuracao).ToString)
            clstSENSOR3.SetItemChecked(0, configuracao.ConfigEntradaDigital3.Rele1)
            clstSENSOR3.SetItemChecked(1, configuracao.ConfigEntradaDigital3.Rele2)
            clstSENSOR3.SetItemChecked(2, configuracao.ConfigEntradaDigital3.Rele3)

            Procura_Item_Combo(cboSENSOR4, CByte(configuracao.ConfigEntradaDigital4.Configuracao).ToString)
            clstSENSOR4.SetItemChecked(0, configuracao.ConfigEntradaDigital4.Rele1)
            clstSENSOR4.SetItemChecked(1, configuracao.ConfigEntradaDigital4.Rele2)
            clstSENSOR4.SetItemChecked(2, configuracao.ConfigEntradaDigital4.Rele3)
        End If

        ' Each trackbar takes its stored value. The scroll handlers are then called directly,
        ' because setting Value in code does not raise Scroll.
        trkBIO_SENSIBILIDADE.Value = configuracao.DSPSensibilidade
        trkBIO_SEGURANCA.Value = configuracao.DSPSeguranca
        trkBIO_MIN_QUALIDADE.Value = configuracao.QualidadeMinimaCadastro
        trkBIO_QUALIDADE.Value = configuracao.DSPQualidadeImagem

        Me.trkBIO_SENSIBILIDADE_Scroll(Nothing, Nothing)
        Me.trkBIO_SEGURANCA_Scroll(Nothing, Nothing)
        Me.trkBIO_MIN_QUALIDADE_Scroll(Nothing, Nothing)
        Me.trkBIO_QUALIDADE_Scroll(Nothing, Nothing)

        ' Only Externa selects the external option. Any other value selects internal.
        If configuracao.Luminosidade = HenryPrimmeAcesso.TiposLuminosidade.Externa Then
            radBIO_EXTERNO.Checked = True
            radBIO_INTERNO.Checked = False
        Else
            radBIO_EXTERNO.Checked = False
            radBIO_INTERNO.Checked = True
        End If

        chkBIO_AUTO_ON.Checked = configuracao.AutoOn
        chkBIO_1N.Checked = configuracao.Bio1N
        chkLEITORAS_DIGITAIS.Checked = configuracao.LeitorVerificaBiometria

        Procura_Item_Combo(cboGERENCIAMENTO_ACESSO, CByte(configuracao.AcessoUsuario).ToString)
        chkMASTER.Checked = configuracao.AtivaMaster
        chkCONTROLAR_HORARIOS.Checked = configuracao.VerificaHorarios
        chkCONTROLAR_VALIDADE.Checked = configuracao.VerificaValidade

        'Deve preencher combo antes
        EncherComboComunicacao(configuracao.Modelo)
        Procura_Item_Combo(cboMODO, CByte(configuracao.TipoValida).ToString)
        Procura_Item_Combo(cboTIPO_GRAVACAO, CByte(configuracao.RegistrosGravados).ToString)
        chkREPORTA_OFFLINE.Checked = configuracao.ValidacaoOff
        nudTIMEOUT_ONLINE.Value = configuracao.TimeoutOn
        nudLATENCIA.Value = configuracao.LatenciaOff
        nudTEMPO_PASS.Value = configuracao.TempoPassBack
        chkDIRECAO_PASS.Checked = configuracao.DirecaoPassBack

        ' Passback counts as enabled if either part is set. For example, time 0 with direction
        ' unchecked gives unchecked, while time 5 gives checked.
        If nudTEMPO_PASS.Value <> 0 _
            Or chkDIRECAO_PASS.Checked = True Then
            chkHABILITAR_PASS.Checked = True
        Else
            chkHABILITAR_PASS.Checked = False
        End If

        Procura_Item_Combo(cboTAMPER, CByte(configuracao.TamperExterno).ToString)
        chkDHCP.Checked = configuracao.DHCP
        chkCADASTRO_AUTOMATICO.Checked = configuracao.CadastroAutomatico

        Procura_Item_Combo(cboMEN_ENT_L1, CByte(configuracao.MensagemEntradaLinha1).ToString)
        txtMEN_ENT_L1.Text = configuracao.MensagemEntradaLinha1Personalizada
        Procura_Item_Combo(cboMEN_ENT_L2, CByte(configuracao.MensagemEntradaLinha2).ToString)
        txtMEN_ENT_L2.Text = configuracao.MensagemEntradaLinha2Personalizada
        Procura_Item_Combo(cboMEN_SAI_L1, CByte(configuracao.MensagemSaidaLinha1).ToString)
        txtMEN_SAI_L1.Text = configuracao.MensagemSaidaLinha1Personalizada
        Procura_Item_Combo(cboMEN_SAI_L2, CByte(configuracao.MensagemSaidaLinha2).ToString)
        txtMEN_SAI_L2.Text = configuracao.MensagemSaidaLinha2Personalizada

        txtULTIMOINDICE.Text = configuracao.UltimoIndiceBatidas

        ' First pass by the Aud flag only. Four of these controls are set again further down with
        ' the PRIMMESF condition added, so that later value is the one that stays.
        nudVOLUME.Enabled = usaAud
        chkBEEP_TECLADO.Enabled = usaAud
        txtMSG_DISPLAY.Enabled = usaAud
        cboLAYOUT_TECLADO.Enabled = usaAud
        chkCADASTRO_AUTOMATICO.Enabled = usaAud
        chkCONTROLAR_HORARIOS.Enabled = usaAud
        chkCRIPTOGRAFIA.Enabled = usaAud
        cboTIPO_TECLADO.Enabled = usaAud
        cboRELE2.Enabled = usaAud
        cboRELE3.Enabled = usaAud
        btnMSG_ENVIAR.Enabled = usaAud
        btnMSG_RECEBER.Enabled = usaAud
        chkMASTER.Enabled = usaAud
        chkCONTROLAR_VALIDADE.Enabled = usaAud


        If usaAud Then
            lblLEITORA_4.Text = Traducao.TraduzPalavra("Leitora 4", False, False)
        Else
            lblLEITORA_4.Text = Traducao.TraduzPalavra("Leitor Externo", False, False)
        End If

        ' Overrides the earlier usaAud-only values. For example, on PRIMMESF the volume ends up
        ' disabled even though usaAud is True.
        nudVOLUME.Enabled = usaAud AndAlso naoEhPrimmeSF
        chkBEEP_TECLADO.Enabled = usaAud AndAlso naoEhPrimmeSF
        cboLAYOUT_TECLADO.Enabled = usaAud AndAlso naoEhPrimmeSF
        chkCRIPTOGRAFIA.Enabled = usaAud AndAlso naoEhPrimmeSF
        chkCONTROLAR_HORARIOS.Visible = naoEhPrimmeSF
        chkCONTROLAR_VALIDADE.Visible = naoEhPrimmeSF
        chkCADASTRO_AUTOMATICO.Visible = naoEhPrimmeSF
        chkMENU.Enabled = (naoEhPrimmeSF)

        ' On PRIMMESF the menu checkbox is forced on and locked. This replaces the password-based
        ' value set earlier.
        If Not naoEhPrimmeSF Then
            chkMENU.Checked = True
        End If

        cboTAMPER.Enabled = naoEhPrimmeSF
        chkARMAZENAMENTO_CICLICO.Enabled = naoEhPrimmeSF
        trkBIO_MIN_QUALIDADE.Enabled = naoEhPrimmeSF

        ' The index tab, which shows UltimoIndiceBatidas, is removed only when the model is
        ' neither ARGOS nor PRIMMESF. Otherwise it is added back if an earlier call removed it.
        If usaAud And naoEhPrimmeSF Then
            tcCONFIGS.TabPages.Remove(tabINDICE)
        Else
            If Not tcCONFIGS.TabPages.Contains(tabINDICE) Then
                tcCONFIGS.TabPages.Add(tabINDICE)
            End If
        End If

        chkDIRECAO_PASS.Visible = usaAud
        cboRELE1.Enabled = usaAud

        ' Models with Aud get back the relay 2, relay 3 and messages tabs. The IndexOf check
        ' prevents duplicates, and re-added pages go to the end of their tab collections.
        If usaAud Then
            If tbcRELE.TabPages.IndexOf(tbpRELE2) = -1 Then
                tbcRELE.TabPages.Add(tbpRELE2)
            End If
            If tbcRELE.TabPages.IndexOf(tbpRELE3) = -1 Then
                tbcRELE.TabPages.Add(tbpRELE3)
            End If
            If tcCONFIGS.TabPages.IndexOf(tabMENSAGENS) = -1 Then
                tcCONFIGS.TabPages.Add(tabMENSAGENS)
            End If
        Else

            ' Here usaAud is False, so 1:N and auto-on are forced checked and locked. This
            ' replaces the values loaded from the configuration above.
            chkBIO_1N.Checked = Not usaAud
            chkBIO_1N.Enabled = usaAud
            chkBIO_AUTO_ON.Checked = Not usaAud
            chkBIO_AUTO_ON.Enabled = usaAud

            ' These remove by the page Name, while the Aud branch adds back by reference.
            ' RemoveByKey does nothing if the page is already gone.
            tbcRELE.TabPages.RemoveByKey("tbpRELE2")
            tbcRELE.TabPages.RemoveByKey("tbpRELE3")
            tcCONFIGS.TabPages.RemoveByKey("tabMENSAGENS")

            ' Removes index 2 before index 1 so that index 1 still refers to relay 2, leaving only
            ' relay 1. The checked states set earlier for relays 2 and 3 are discarded with their
            ' items.
            clstSENSOR1.Items.RemoveAt(2)
            clstSENSOR1.Items.RemoveAt(1)

            clstSENSOR2.Items.RemoveAt(2)
            clstSENSOR2.Items.RemoveAt(1)
        End If

    End Sub
End Class
