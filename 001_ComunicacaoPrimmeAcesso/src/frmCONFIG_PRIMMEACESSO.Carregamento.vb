' Prepares the equipment configuration form when it loads. It reads the stored configuration, then
' adjusts and translates the screen, fills the combos and loads the data, in that order. Closing
' is refused with a beep while the communicating panel is visible.
Imports Galnelia.ControlsNet
Imports Galnelia.Traducao

Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    Private Sub frmCONFIG_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A visible communicating panel means an exchange is under way, so cancelling keeps the
        ' form open until that panel is hidden.
        If pnlCOMUNICANDO.Visible Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub frmCONFIG_PRIMMEACESSO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This must run first, because AjustaTela checks dadosEquipamento.Config to decide whether
        ' to show the first-time notice.
        Call CarregarConfigEquipamento()
        Call AjustaTela()
        Call EncheCombos()
        Call CarregaDados()

    End Sub

    Private Sub CarregarConfigEquipamento()
        dadosEquipamento.Config = modPRINCIPAL.CarregaConfig()
        configuracaoEquipamento = primme.RetornaConfigArquivo(dadosEquipamento.Config)
    End Sub

    Private Sub AjustaTela()

        Call CentralizaObjeto(pnlAVISO_PRIMEIRA_VEZ, Me)
        Call CentralizaObjeto(pnlCOMUNICANDO, Me)

        'ajusta o combo de modo de comunicação
        lblMODO.Visible = False
        cboMODO.Visible = False

        'trocar a linguagem do form
        Call modPRINCIPAL.Traducao.TraduzTela(Me, Nothing, False, False)

        ' Capitalizes only the first letter of the translated caption, so "GERAL" becomes "Geral".
        ' This needs a caption that is not empty.
        tabGERAL.Text = tabGERAL.Text.Substring(0, 1).ToUpper + tabGERAL.Text.Substring(1).ToLower

        txtMSG_DISPLAY.Text = " -=  PRIMME =- "

        ' Shows only the major and minor version numbers after the translated word.
        lblVERSAO.Text = _
            String.Format(modPRINCIPAL.Traducao.TraduzPalavra("Versão", False, False) + " {0}.{1}", _
                          My.Application.Info.Version.Major, _
                          My.Application.Info.Version.Minor)

        ' Under GPRS the ICMP option is cleared and locked.
        If Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.GPRS Then
            chkDESATIVAR_ICMP.Enabled = False
            chkDESATIVAR_ICMP.Checked = False
        End If

        txtPORTA.Text = "3000"

        'Se não tiver o arquivo de configuração estará em estado novo
        If String.IsNullOrEmpty(dadosEquipamento.Config) Then
            pnlAVISO_PRIMEIRA_VEZ.Visible = True
            pnlAVISO_PRIMEIRA_VEZ.BringToFront()
        End If


    End Sub

End Class
