' Code-behind for the equipment configuration form: it turns the edit controls into a
' configuration structure and keeps dependent controls consistent while the user edits.
' RetornaEstruturaConfig starts from the configuration already stored for the equipment and
' overwrites it with what the controls hold, so fields it does not assign keep their stored
' values. Most event handlers set the form's alterou_dados flag to mark unsaved edits. Several
' handlers also disable a dependent control and reset it to a neutral value when its parent
' selection is 0, which is the value RetornaEstruturaConfig then copies. HabilitaCampos toggles
' the action buttons and the communicating panel around device operations.
Imports Galnelia.Comunicacao
Imports ComunicacaoPrimmeAcesso.HenryPrimmeAcesso
Imports CLASSES.WebService
Imports CLASSES.Utilitarios

Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the configuration to send by reading every edit control on top of the stored
    ''' configuration. SelectedValue results go into typed fields through implicit conversion, so
    ''' each combo's value source must hold values those fields accept.
    ''' </summary>
    Private Function RetornaEstruturaConfig() As sDadosConfigs

        Dim CfgReturn As New sDadosConfigs

        ' Starting from the stored configuration rather than an empty structure keeps any field
        ' that is not assigned below, such as values with no control on this form.
        CfgReturn = primme.RetornaConfigArquivo(dadosEquipamento.Config)

        'Configurações do Equipamento
        CfgReturn.Modelo = cboMODELO.SelectedValue

        'Configuracoes de operacao
        CfgReturn.MensagemDisplay = txtMSG_DISPLAY.Text
        CfgReturn.SenhaMenu = txtSENHA.Text
        CfgReturn.Volume = nudVOLUME.Value
        CfgReturn.LayoutTeclado = cboLAYOUT_TECLADO.SelectedValue
        CfgReturn.GerenciamentoInteligente = chkGER_INTELIGENTE.Checked
        CfgReturn.GravacaoCiclica = chkARMAZENAMENTO_CICLICO.Checked

        ' Integer.TryParse-style parsing leaves PortaTCP at 0 when the text is empty, non-numeric
        ' or outside 0 to 65535. For example, "70000" gives 0, not an error.
        UInt16.TryParse(txtPORTA.Text, CfgReturn.PortaTCP)
        CfgReturn.MascaraSubRede = txtMASCARA.Text
        CfgReturn.GateWay = txtGATEWAY.Text
        CfgReturn.DNS = txtDNS.Text
        CfgReturn.MAC = txtMAC.Text
        CfgReturn.ConexaoSegura = chkCONEXAO_SEGURA.Checked
        CfgReturn.IPConexaoSegura = txtIP_CONEXAO_SEGURA.Text
        ' The IP is taken from Configs rather than from an edit box on this form.
        CfgReturn.IP = Configs.IP

        CfgReturn.CriptografiaAtivida = chkCRIPTOGRAFIA.Checked
        CfgReturn.CriptografiaChave = txtCHAVE_CRIPTOGRAFIA.Text

        'Leitores dos pontos de acesso :
        'Tipo de leitor 1 : Tipos de leitoras 
        '"Sem leitora", "Proximidade", "Barras", "Leitora borboleta" 
        CfgReturn.Leitor1.Configuracao = cboTIPO_LEITORA1.SelectedValue
        ' When the reader type is 0, the type handler has already forced this direction combo back
        ' to index 0, so that index's value is what gets stored.
        CfgReturn.Leitor1.Direcao = cboSENTIDO1.SelectedValue

        'Tipo de leitor 2 : Tipos de leitoras 
        '"Sem leitora", "Proximidade", "Barras", "Leitora borboleta"
        CfgReturn.Leitor2.Configuracao = cboTIPO_LEITORA2.SelectedValue
        CfgReturn.Leitor2.Direcao = cboSENTIDO2.SelectedValue

        'Leitores externos :
        ' 0 - Sem leitora biométrica
        ' 1 - Leitora Proximidade
        ' 2 - Leitora Cód. de barras
        ' 4 - Leitora Galnelia 
        ' 5 - Leitora Henry
        ' 7 - Leitora Segmatic
        'Os modelos Eracli e Linear não possuem portas tcp para leitoras externas, logo enviam sempre 0
        CfgReturn.LeitorBiometria.ModuloBiometrico = cboMODULO_BIOMETRICO.SelectedValue
        ' Same pattern as the readers: module 0 leaves the direction at the combo's first entry.
        CfgReturn.LeitorBiometria.Direcao = cboSENTIDO_BIOMETRICO.SelectedValue

        'Teclado
        CfgReturn.DirecaoTeclado.Habilitado = cboTIPO_TECLADO.SelectedValue
        CfgReturn.DirecaoTeclado.Direcao = cboSENTIDO_TECLADO.SelectedValue

        'Leitores externos : 
        ' 0 - Sem leitora
        ' 1 - Proximidade
        ' 2 - Barras
        ' 4 - Galnelia 
        ' 5 - Henry
        ' 7 - Segmatic
        ' 11 - Abatrack
        ' 12 - RS232
        ' 13 - Clock
        ' 15 - Barras preto                        
        CfgReturn.LeitorExterno.Configuracao = cboLEITOR_EXTERNO.SelectedValue
        ' The external reader direction is reset to index 0 by
        ' cboLEITOR_EXTERNO_SelectedIndexChanged whenever the reader value is 0.
        CfgReturn.LeitorExterno.Direcao = cboSENTIDO_LEITOR_EXTERNO.SelectedValue

        'Leitora da tecnologia 2.0 
        'Acrescentado para dar o suporte da tecnologia 2.0 Henry onde permite a conexão de 5 leitoras 
        'Tipos de leitoras : (byte) TiposNovasDeLeitoras { SemLeitora = 0, Proximidade = 1, Barras = 2, GalneliaProx = 4, HenryProx = 5, SegmaticProx = 7}
        CfgReturn.Leitor5.Configuracao = cboTIPO_LEITORA5.SelectedValue
        CfgReturn.Leitor5.Direcao = cboSENTIDO5.SelectedValue

        'Beep ao pressionar tecla
        CfgReturn.BeepTeclado = chkBEEP_TECLADO.Checked

        'Rele 1
        CfgReturn.Rele1.Configuracao = cboRELE1.SelectedValue
        ' A relay whose configuration is 0 has its timer reset to 1 by its SelectedIndexChanged
        ' handler, so Tempo is sent as 1 in that case.
        CfgReturn.Rele1.Tempo = nudTEMPOR1.Value

        'Rele 2
        CfgReturn.Rele2.Configuracao = cboRELE2.SelectedValue
        CfgReturn.Rele2.Tempo = nudTEMPOR2.Value

        'Rele 3
        CfgReturn.Rele3.Configuracao = cboRELE3.SelectedValue
        CfgReturn.Rele3.Tempo = nudTEMPOR3.Value

        'Configuracoes entradas digitais
        '- Configuração sensor 1
        CfgReturn.ConfigEntradaDigital1.Configuracao = cboSENSOR1.SelectedValue
        ' Index 0 is read unconditionally, so each sensor checklist must hold at least one item;
        ' the relay 2 and 3 flags are read only when the list has more than one item and otherwise
        ' keep their stored values.
        CfgReturn.ConfigEntradaDigital1.Rele1 = clstSENSOR1.GetItemChecked(0)
        If clstSENSOR1.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital1.Rele2 = clstSENSOR1.GetItemChecked(1)
        End If
        If clstSENSOR1.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital1.Rele3 = clstSENSOR1.GetItemChecked(2)
        End If
        '- Configuração sensor 2
        CfgReturn.ConfigEntradaDigital2.Configuracao = cboSENSOR2.SelectedValue
        CfgReturn.ConfigEntradaDigital2.Rele1 = clstSENSOR2.GetItemChecked(0)
        If clstSENSOR2.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital2.Rele2 = clstSENSOR2.GetItemChecked(1)
        End If
        If clstSENSOR2.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital2.Rele3 = clstSENSOR2.GetItemChecked(2)
        End If
        '- Configuração sensor 3
        CfgReturn.ConfigEntradaDigital3.Configuracao = cboSENSOR3.SelectedValue
        CfgReturn.ConfigEntradaDigital3.Rele1 = clstSENSOR3.GetItemChecked(0)
        If clstSENSOR3.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital3.Rele2 = clstSENSOR3.GetItemChecked(1)
        End If
        If clstSENSOR3.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital3.Rele3 = clstSENSOR3.GetItemChecked(2)
        End If
        '- Configuração sensor 4
        CfgReturn.ConfigEntradaDigital4.Configuracao = cboSENSOR4.SelectedValue
        CfgReturn.ConfigEntradaDigital4.Rele1 = clstSENSOR4.GetItemChecked(0)
        If clstSENSOR4.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital4.Rele2 = clstSENSOR4.GetItemChecked(1)
        End If
        If clstSENSOR4.Items.Count > 1 Then
            CfgReturn.ConfigEntradaDigital4.Rele3 = clstSENSOR4.GetItemChecked(2)
        End If

        'Configurações da biometria
        '- Sensibilidade
        CfgReturn.DSPSensibilidade = trkBIO_SENSIBILIDADE.Value

        '- Segurança
        CfgReturn.DSPSeguranca = trkBIO_SEGURANCA.Value

        '- Qualidade da imagem
        CfgReturn.DSPQualidadeImagem = trkBIO_QUALIDADE.Value

        '- Qualidade minima na gravação da biometria
        CfgReturn.QualidadeMinimaCadastro = trkBIO_MIN_QUALIDADE.Value

        '- Luminosidade (Ambiente Externo/Interno)
        CfgReturn.Luminosidade = If(radBIO_EXTERNO.Checked = True, TiposLuminosidade.Externa, TiposLuminosidade.Interna)

        '- Led Incidente
        CfgReturn.AutoOn = chkBIO_AUTO_ON.Checked

        '- Leitura 1 / N (1xN)
        CfgReturn.Bio1N = chkBIO_1N.Checked
        'Verifica biometria no leitor
        CfgReturn.LeitorVerificaBiometria = chkLEITORAS_DIGITAIS.Checked

        'Cartões, Digitais, Pis e Senhas
        CfgReturn.AcessoUsuario = cboGERENCIAMENTO_ACESSO.SelectedValue
        'Master - Verifica se é master.
        CfgReturn.AtivaMaster = chkMASTER.Checked

        'Controle de horário - Verifica o horário, direção e tolerãncia do usuario.
        CfgReturn.VerificaHorarios = chkCONTROLAR_HORARIOS.Checked

        'Controle de Validade - Verifica se o usuário está com o cartão ou cadastro vencido.
        CfgReturn.VerificaValidade = chkCONTROLAR_VALIDADE.Checked

        'Modo de validação 
        CfgReturn.TipoValida = cboMODO.SelectedValue

        ' Modo de gravação de dados
        CfgReturn.RegistrosGravados = cboTIPO_GRAVACAO.SelectedValue

        'PASS BACK
        CfgReturn.ValidacaoOff = chkREPORTA_OFFLINE.Checked
        CfgReturn.LatenciaOff = nudLATENCIA.Value
        CfgReturn.TimeoutOn = nudTIMEOUT_ONLINE.Value
        CfgReturn.DirecaoPassBack = chkDIRECAO_PASS.Checked
        CfgReturn.TempoPassBack = nudTEMPO_PASS.Value

        'TAMPER
        CfgReturn.TamperExterno = cboTAMPER.SelectedValue

        'coloca as opções bit 6 do byte 34 - Desativado 0 (zero) e Ativado 1 (um)
        CfgReturn.DHCP = chkDHCP.Checked

        'Tecnologia 2.0
        CfgReturn.CadastroAutomatico = chkCADASTRO_AUTOMATICO.Checked

        'Le o valor campo último indice das batidas
        CfgReturn.UltimoIndiceBatidas = If(txtULTIMOINDICE.Text <> String.Empty, CLng(txtULTIMOINDICE.Text), 0L)

        'Mensagem linha 1 - Entrada
        CfgReturn.MensagemEntradaLinha1 = cboMEN_ENT_L1.SelectedValue
        ' The custom text is copied whatever entry is selected in the matching combo, and the same
        ' applies to the other three message lines.
        CfgReturn.MensagemEntradaLinha1Personalizada = txtMEN_ENT_L1.Text

        'Mensagem linha 2 - Entrada
        CfgReturn.MensagemEntradaLinha2 = cboMEN_ENT_L2.SelectedValue
        CfgReturn.MensagemEntradaLinha2Personalizada = txtMEN_ENT_L2.Text

        'Mensagem linha 1 - Saida
        CfgReturn.MensagemSaidaLinha1 = cboMEN_SAI_L1.SelectedValue
        CfgReturn.MensagemSaidaLinha1Personalizada = txtMEN_SAI_L1.Text

        'Mensagem linha 2 - Saida
        CfgReturn.MensagemSaidaLinha2 = cboMEN_SAI_L2.SelectedValue
        CfgReturn.MensagemSaidaLinha2Personalizada = txtMEN_SAI_L2.Text

        CfgReturn.DesativarICMP = chkDESATIVAR_ICMP.Checked

        'bit 0 da opção geral 14 - Envio de arquivo por USB ( adicionado na versão 1.13.0.0)
        CfgReturn.EnvioArquivo = chkENVIO_USB.Checked

        ' The structure is returned by value; callers decide whether to send or save it.
        Return CfgReturn

    End Function

    ''' <summary>
    ''' Sets the form-wide unsaved-changes flag; the other one-line handlers below do the same for
    ''' their own controls.
    ''' </summary>
    Private Sub txtMSG_DISPLAY_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMSG_DISPLAY.TextChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Blocks any keystroke that is neither a digit nor accepted by CharsPermitidos. Because the
    ''' test uses And instead of AndAlso, CharsPermitidos runs for digits too. For example, "7"
    ''' passes, while "a" is blocked unless CharsPermitidos returns True for it.
    ''' </summary>
    Private Sub txtSENHA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSENHA.KeyPress

        If Not Char.IsDigit(e.KeyChar) And Not CharsPermitidos(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub
    Private Sub txtSENHA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSENHA.TextChanged
        alterou_dados = True
    End Sub
    Private Sub nudVOLUME_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVOLUME.ValueChanged
        alterou_dados = True
    End Sub

    Private Sub cboLAYOUT_TECLADO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLAYOUT_TECLADO.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub chkGER_INTELIGENTE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGER_INTELIGENTE.CheckedChanged
        alterou_dados = True
    End Sub

    Private Sub chkARMAZENAMENTO_CICLICO_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkARMAZENAMENTO_CICLICO.CheckedChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Unchecking clears the secure-connection IP before disabling it, so RetornaEstruturaConfig
    ''' then stores an empty IPConexaoSegura alongside ConexaoSegura False.
    ''' </summary>
    Private Sub chkCONEXAO_SEGURA_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCONEXAO_SEGURA.CheckedChanged

        If chkCONEXAO_SEGURA.Checked Then
            txtIP_CONEXAO_SEGURA.Enabled = True
        Else
            txtIP_CONEXAO_SEGURA.Text = ""
            txtIP_CONEXAO_SEGURA.Enabled = False
        End If

        alterou_dados = True

    End Sub

    Private Sub txtIP_CONEXAO_SEGURA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIP_CONEXAO_SEGURA.TextChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Unchecking clears and disables the key box, so CriptografiaAtivida False always travels with
    ''' an empty CriptografiaChave.
    ''' </summary>
    Private Sub chkCRIPTOGRAFIA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCRIPTOGRAFIA.CheckedChanged

        If chkCRIPTOGRAFIA.Checked Then
            txtCHAVE_CRIPTOGRAFIA.Enabled = True
        Else
            txtCHAVE_CRIPTOGRAFIA.Text = ""
            txtCHAVE_CRIPTOGRAFIA.Enabled = False
        End If

        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Upper-cases the key when the box loses focus. When this changes the text, TextChanged fires
    ''' and marks the data as altered.
    ''' </summary>
    Private Sub txtCHAVE_CRIPTOGRAFIA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCHAVE_CRIPTOGRAFIA.LostFocus
        txtCHAVE_CRIPTOGRAFIA.Text = txtCHAVE_CRIPTOGRAFIA.Text.ToUpper
    End Sub

    Private Sub txtCHAVE_CRIPTOGRAFIA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCHAVE_CRIPTOGRAFIA.TextChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' CByte(Nothing) is 0 in Visual Basic, so a combo with no selected value is treated as "no
    ''' reader". Resetting the direction to index 0 raises that combo's own SelectedIndexChanged.
    ''' </summary>
    Private Sub cboTIPO_LEITORA1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTIPO_LEITORA1.SelectedIndexChanged

        If CByte(cboTIPO_LEITORA1.SelectedValue) = 0 Then
            cboSENTIDO1.Enabled = False
            cboSENTIDO1.SelectedIndex = 0
        Else
            cboSENTIDO1.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboTIPO_LEITORA2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTIPO_LEITORA2.SelectedIndexChanged

        If CByte(cboTIPO_LEITORA2.SelectedValue) = 0 Then
            cboSENTIDO2.Enabled = False
            cboSENTIDO2.SelectedIndex = 0
        Else
            cboSENTIDO2.Enabled = True
        End If

        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Same rule as the reader combos: module value 0 disables the direction and puts it back to
    ''' its first entry.
    ''' </summary>
    Private Sub cboMODULO_BIOMETRICO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMODULO_BIOMETRICO.SelectedIndexChanged

        If CByte(cboMODULO_BIOMETRICO.SelectedValue) = 0 Then
            cboSENTIDO_BIOMETRICO.Enabled = False
            cboSENTIDO_BIOMETRICO.SelectedIndex = 0
        Else
            cboSENTIDO_BIOMETRICO.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboLEITOR_EXTERNO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLEITOR_EXTERNO.SelectedIndexChanged

        If CByte(cboLEITOR_EXTERNO.SelectedValue) = 0 Then
            cboSENTIDO_LEITOR_EXTERNO.Enabled = False
            cboSENTIDO_LEITOR_EXTERNO.SelectedIndex = 0
        Else
            cboSENTIDO_LEITOR_EXTERNO.Enabled = True
        End If

        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Keyboard value 0 disables the keyboard direction and resets it to index 0, which fires
    ''' cboSENTIDO_TECLADO_SelectedIndexChanged.
    ''' </summary>
    Private Sub cboTIPO_TECLADO_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTIPO_TECLADO.SelectedIndexChanged

        If CByte(cboTIPO_TECLADO.SelectedValue) = 0 Then
            cboSENTIDO_TECLADO.Enabled = False
            cboSENTIDO_TECLADO.SelectedIndex = 0
        Else
            cboSENTIDO_TECLADO.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboSENTIDO_TECLADO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENTIDO_TECLADO.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub cboSENTIDO2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENTIDO2.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub cboSENTIDO_BIOMETRICO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENTIDO_BIOMETRICO.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub cboSENTIDO_LEITOR_EXTERNO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENTIDO_LEITOR_EXTERNO.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub chkBEEP_TECLADO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBEEP_TECLADO.CheckedChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Relay configuration 0 disables the timer and sets it to 1, so a relay that is switched off
    ''' keeps a fixed timer value. The assignment raises nudTEMPOR1.ValueChanged.
    ''' </summary>
    Private Sub cboRELE1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRELE1.SelectedIndexChanged

        If CByte(cboRELE1.SelectedValue) = 0 Then
            nudTEMPOR1.Enabled = False
            nudTEMPOR1.Value = 1
        Else
            nudTEMPOR1.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboRELE2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRELE2.SelectedIndexChanged

        If CByte(cboRELE2.SelectedValue) = 0 Then
            nudTEMPOR2.Enabled = False
            nudTEMPOR2.Value = 1
        Else
            nudTEMPOR2.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboRELE3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRELE3.SelectedIndexChanged

        If CByte(cboRELE3.SelectedValue) = 0 Then
            nudTEMPOR3.Enabled = False
            nudTEMPOR3.Value = 1
        Else
            nudTEMPOR3.Enabled = True
        End If

        alterou_dados = True
    End Sub

    ''' <summary>
    ''' ValueChanged also fires on assignments made from code, such as the reset to 1 in
    ''' cboRELE1_SelectedIndexChanged, so that reset also marks the data as altered.
    ''' </summary>
    Private Sub nudTEMPOR1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudTEMPOR1.ValueChanged
        alterou_dados = True
    End Sub

    Private Sub nudTEMPOR2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudTEMPOR2.ValueChanged
        alterou_dados = True
    End Sub

    Private Sub nudTEMPOR3_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudTEMPOR3.ValueChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Sensor configuration 0 disables the checklist and unchecks its relay items, so all Rele
    ''' flags read by RetornaEstruturaConfig come out False. A list with a single item only has
    ''' index 0 touched.
    ''' </summary>
    Private Sub cboSENSOR1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENSOR1.SelectedIndexChanged

        If CByte(cboSENSOR1.SelectedValue) = 0 Then
            clstSENSOR1.Enabled = False
            clstSENSOR1.SetItemChecked(0, False)
            If clstSENSOR1.Items.Count > 1 Then
                clstSENSOR1.SetItemChecked(1, False)
                clstSENSOR1.SetItemChecked(2, False)
            End If
        Else
            clstSENSOR1.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboSENSOR2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENSOR2.SelectedIndexChanged

        If CByte(cboSENSOR2.SelectedValue) = 0 Then
            clstSENSOR2.Enabled = False
            clstSENSOR2.SetItemChecked(0, False)
            If clstSENSOR2.Items.Count > 1 Then
                clstSENSOR2.SetItemChecked(1, False)
                clstSENSOR2.SetItemChecked(2, False)
            End If
        Else
            clstSENSOR2.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboSENSOR3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENSOR3.SelectedIndexChanged

        If CByte(cboSENSOR3.SelectedValue) = 0 Then
            clstSENSOR3.Enabled = False
            clstSENSOR3.SetItemChecked(0, False)
            If clstSENSOR3.Items.Count > 1 Then
                clstSENSOR3.SetItemChecked(1, False)
                clstSENSOR3.SetItemChecked(2, False)
            End If
        Else
            clstSENSOR3.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub cboSENSOR4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSENSOR4.SelectedIndexChanged

        If CByte(cboSENSOR4.SelectedValue) = 0 Then
            clstSENSOR4.Enabled = False
            clstSENSOR4.SetItemChecked(0, False)
            If clstSENSOR4.Items.Count > 1 Then
                clstSENSOR4.SetItemChecked(1, False)
                clstSENSOR4.SetItemChecked(2, False)
            End If
        Else
            clstSENSOR4.Enabled = True
        End If

        alterou_dados = True
    End Sub

    Private Sub clstSENSOR1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        alterou_dados = True
    End Sub

    Private Sub clstSENSOR2_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the item's check state actually changes; only the flag is set here,
    ''' so that timing does not matter.
    ''' </summary>
    Private Sub clstSENSOR3_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clstSENSOR3.ItemCheck
        alterou_dados = True
    End Sub

    Private Sub clstSENSOR4_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clstSENSOR4.ItemCheck
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Scroll fires only for user moves, so the label is refreshed here, and code that sets Value
    ''' must call this handler itself.
    ''' </summary>
    Private Sub trkBIO_SENSIBILIDADE_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkBIO_SENSIBILIDADE.Scroll
        lblBIO_SENSIBILIDADE.Text = trkBIO_SENSIBILIDADE.Value.ToString
        alterou_dados = True
    End Sub

    Private Sub trkBIO_SEGURANCA_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkBIO_SEGURANCA.Scroll
        lblBIO_SEGURANCA.Text = trkBIO_SEGURANCA.Value.ToString
        alterou_dados = True
    End Sub

    Private Sub trkBIO_QUALIDADE_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkBIO_QUALIDADE.Scroll
        lblBIO_QUALIDADE.Text = trkBIO_QUALIDADE.Value.ToString
        alterou_dados = True
    End Sub

    Private Sub trkBIO_MIN_QUALIDADE_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkBIO_MIN_QUALIDADE.Scroll
        lblBIO_MIN_QUALIDADE.Text = trkBIO_MIN_QUALIDADE.Value.ToString
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Restores the default biometric settings. Setting TrackBar.Value from code does not raise
    ''' Scroll, so the four Scroll handlers are called explicitly. That makes the labels show 55,
    ''' 54, 49 and 70 and sets alterou_dados.
    ''' </summary>
    Private Sub btnBIO_PADRAO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBIO_PADRAO.Click

        trkBIO_SENSIBILIDADE.Value = 55
        trkBIO_SEGURANCA.Value = 54
        trkBIO_QUALIDADE.Value = 49
        trkBIO_MIN_QUALIDADE.Value = 70

        trkBIO_SENSIBILIDADE_Scroll(sender, e)
        trkBIO_SEGURANCA_Scroll(sender, e)
        trkBIO_QUALIDADE_Scroll(sender, e)
        trkBIO_MIN_QUALIDADE_Scroll(sender, e)

    End Sub

    ''' <summary>
    ''' Switching between the two radio buttons raises CheckedChanged on both, one unchecking and
    ''' one checking.
    ''' </summary>
    Private Sub radBIO_EXTERNO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radBIO_EXTERNO.CheckedChanged
        alterou_dados = True
    End Sub
    Private Sub radBIO_INTERNO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radBIO_INTERNO.CheckedChanged
        alterou_dados = True
    End Sub
    Private Sub chkBIO_AUTO_ON_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBIO_AUTO_ON.CheckedChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' 1:N reading gates the incident-LED option. Unchecking it forces AutoOn off and disables it,
    ''' so AutoOn is only sent as True together with Bio1N True.
    ''' </summary>
    Private Sub chkBIO_1N_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBIO_1N.CheckedChanged

        If chkBIO_1N.Checked Then
            chkBIO_AUTO_ON.Enabled = True
        Else
            chkBIO_AUTO_ON.Checked = False
            chkBIO_AUTO_ON.Enabled = False
        End If
        alterou_dados = True

    End Sub

    Private Sub chkLEITORAS_DIGITAIS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLEITORAS_DIGITAIS.CheckedChanged
        alterou_dados = True
    End Sub

    Private Sub cboGERENCIAMENTO_ACESSO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboGERENCIAMENTO_ACESSO.SelectedIndexChanged
        alterou_dados = True
    End Sub
    Private Sub chkCONTROLAR_HORARIOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCONTROLAR_HORARIOS.CheckedChanged
        alterou_dados = True
    End Sub
    Private Sub chkCONTROLAR_VALIDADE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCONTROLAR_VALIDADE.CheckedChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' SelectedIndex is -1 while the list is cleared or rebound, and nothing is done then, not even
    ''' marking the data as altered.
    ''' </summary>
    Private Sub cboMODO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMODO.SelectedIndexChanged

        If cboMODO.SelectedIndex <> -1 Then

            Dim cfg As sDadosConfigs

            ' The model is read from the stored configuration rather than from cboMODELO, so a
            ' model change not yet saved does not affect this rule.
            cfg = primme.RetornaConfigArquivo(dadosEquipamento.Config)
            'No modelo Argos, em modo de cartão, sempre seleciona cartão como master
            If cfg.Modelo = TiposModelo.ARGOS Then
                ' DirectCast requires SelectedValue to be boxed as TiposValidacoes itself, so the
                ' combo's value source must hold that enum type. For other models chkMASTER is
                ' left as it is.
                If DirectCast(cboMODO.SelectedValue, TiposValidacoes) = TiposValidacoes.ModoAcessoProx Then
                    chkMASTER.Checked = True
                Else
                    chkMASTER.Checked = False
                End If
            End If

            alterou_dados = True

        End If

    End Sub

    Private Sub cboTIPO_GRAVACAO_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTIPO_GRAVACAO.SelectedIndexChanged
        alterou_dados = True
    End Sub

    Private Sub chkREPORTA_OFFLINE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkREPORTA_OFFLINE.CheckedChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' Timeouts under 2000 show lblTIMEOUTON. For example, 1500 shows it, while 2000 and above hide
    ''' it.
    ''' </summary>
    Private Sub nupTIMEOUT_ONLINE_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudTIMEOUT_ONLINE.ValueChanged

        alterou_dados = True

        If nudTIMEOUT_ONLINE.Value < 2000 Then
            lblTIMEOUTON.Visible = True
        Else
            lblTIMEOUTON.Visible = False
        End If

    End Sub

    Private Sub nupLATENCIA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudLATENCIA.ValueChanged
        alterou_dados = True
    End Sub

    ''' <summary>
    ''' RetornaEstruturaConfig does not read this check box. Turning it off is carried by
    ''' TempoPassBack 0 and DirecaoPassBack False, which the else branch forces, and each assignment
    ''' also raises its control's change handler.
    ''' </summary>
    Private Sub chkHABILITAR_PASS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHABILITAR_PASS.CheckedChanged

        If chkHABILITAR_PASS.Checked Then
            nudTEMPO_PASS.Enabled = True
            chkDIRECAO_PASS.Enabled = True
        Else
            nudTEMPO_PASS.Enabled = False
            nudTEMPO_PASS.Value = 0
            chkDIRECAO_PASS.Enabled = False
            chkDIRECAO_PASS.Checked = False
        End If

        alterou_dados = True
    End Sub

    Private Sub nudTEMPO_PASS_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudTEMPO_PASS.ValueChanged
        alterou_dados = True
    End Sub

    Private Sub chkDIRECAO_PASS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDIRECAO_PASS.CheckedChanged
        alterou_dados = True
    End Sub

    Private Sub btnFECHAR_AVISO_PRIMEIRA_VEZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFECHAR_AVISO_PRIMEIRA_VEZ.Click
        pnlAVISO_PRIMEIRA_VEZ.Visible = False
    End Sub

    ''' <summary>
    ''' Enables the action buttons when habilitar is True and shows the communicating panel when it
    ''' is False. The cancel-operation button follows pnlCOMUNICANDO.Visible as read back. Visible
    ''' returns False while a parent is not shown, so the button reflects the panel's actual
    ''' visibility rather than just the habilitar flag.
    ''' </summary>
    Private Sub HabilitaCampos(ByVal habilitar As Boolean)

        btnENVIAR.Enabled = habilitar
        btnRECEBER.Enabled = habilitar
        btnCONCLUIR.Enabled = habilitar
        btnCANCELAR.Enabled = habilitar
        pnlCOMUNICANDO.Visible = Not habilitar
        btnCANCELAR_OP.Enabled = pnlCOMUNICANDO.Visible
    End Sub

End Class
