Partial Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCONFIG_PRIMMEACESSO))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnCANCELAR = New Galnelia.ControlsNet.secBOTAO()
        Me.btnCONCLUIR = New Galnelia.ControlsNet.secBOTAO()
        Me.tcCONFIGS = New System.Windows.Forms.TabControl()
        Me.tabGERAL = New System.Windows.Forms.TabPage()
        Me.cboMODELO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.chkENVIO_USB = New System.Windows.Forms.CheckBox()
        Me.Calendario = New System.Windows.Forms.MonthCalendar()
        Me.chkCADASTRO_AUTOMATICO = New System.Windows.Forms.CheckBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.chkLEITORAS_DIGITAIS = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkBEEP_TECLADO = New System.Windows.Forms.CheckBox()
        Me.chkARMAZENAMENTO_CICLICO = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cboLAYOUT_TECLADO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkGER_INTELIGENTE = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtMSG_DISPLAY = New Galnelia.ControlsNet.secTEXT()
        Me.nudVOLUME = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtVERSAO_FIRMWARE = New Galnelia.ControlsNet.secTEXT()
        Me.tabCOMUNICACAO = New System.Windows.Forms.TabPage()
        Me.chkDESATIVAR_ICMP = New System.Windows.Forms.CheckBox()
        Me.chkMENU = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtSENHA = New Galnelia.ControlsNet.secTEXT()
        Me.chkDHCP = New System.Windows.Forms.CheckBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.txtCHAVE_CRIPTOGRAFIA = New Galnelia.ControlsNet.secTEXT()
        Me.chkCRIPTOGRAFIA = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtIP_CONEXAO_SEGURA = New Galnelia.ControlsNet.secTEXT()
        Me.chkCONEXAO_SEGURA = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtMAC = New Galnelia.ControlsNet.secTEXT()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPORTA = New Galnelia.ControlsNet.secTEXT()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDNS = New Galnelia.ControlsNet.secTEXT()
        Me.txtGATEWAY = New Galnelia.ControlsNet.secTEXT()
        Me.txtMASCARA = New Galnelia.ControlsNet.secTEXT()
        Me.tabPERIFERICOS = New System.Windows.Forms.TabPage()
        Me.tbcSENSORES = New System.Windows.Forms.TabControl()
        Me.tbpSENSOR1 = New System.Windows.Forms.TabPage()
        Me.cboSENSOR1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.clstSENSOR1 = New System.Windows.Forms.CheckedListBox()
        Me.tbpSENSOR2 = New System.Windows.Forms.TabPage()
        Me.cboSENSOR2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.clstSENSOR2 = New System.Windows.Forms.CheckedListBox()
        Me.tbpSENSOR3 = New System.Windows.Forms.TabPage()
        Me.cboSENSOR3 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.clstSENSOR3 = New System.Windows.Forms.CheckedListBox()
        Me.tbpSENSOR4 = New System.Windows.Forms.TabPage()
        Me.cboSENSOR4 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.clstSENSOR4 = New System.Windows.Forms.CheckedListBox()
        Me.cboSENTIDO5 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboSENTIDO_LEITOR_EXTERNO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboTIPO_LEITORA5 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.cboLEITOR_EXTERNO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.lblLEITORA_4 = New System.Windows.Forms.Label()
        Me.cboTAMPER = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.cboSENTIDO_TECLADO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboTIPO_TECLADO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.lblTECLADO = New System.Windows.Forms.Label()
        Me.cboSENTIDO_BIOMETRICO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboMODULO_BIOMETRICO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.cboSENTIDO2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboTIPO_LEITORA2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.cboSENTIDO1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.cboTIPO_LEITORA1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.lblLEITORA1 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.tbcRELE = New System.Windows.Forms.TabControl()
        Me.tbpRELE1 = New System.Windows.Forms.TabPage()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.nudTEMPOR1 = New System.Windows.Forms.NumericUpDown()
        Me.cboRELE1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.tbpRELE2 = New System.Windows.Forms.TabPage()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.nudTEMPOR2 = New System.Windows.Forms.NumericUpDown()
        Me.cboRELE2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.tbpRELE3 = New System.Windows.Forms.TabPage()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.nudTEMPOR3 = New System.Windows.Forms.NumericUpDown()
        Me.cboRELE3 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.tabBIOMETRIA = New System.Windows.Forms.TabPage()
        Me.btnBIO_PADRAO = New Galnelia.ControlsNet.secBOTAO()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.radBIO_INTERNO = New System.Windows.Forms.RadioButton()
        Me.radBIO_EXTERNO = New System.Windows.Forms.RadioButton()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.chkBIO_1N = New System.Windows.Forms.CheckBox()
        Me.chkBIO_AUTO_ON = New System.Windows.Forms.CheckBox()
        Me.lblBIO_MIN_QUALIDADE = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.trkBIO_MIN_QUALIDADE = New System.Windows.Forms.TrackBar()
        Me.lblBIO_QUALIDADE = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.trkBIO_QUALIDADE = New System.Windows.Forms.TrackBar()
        Me.lblBIO_SEGURANCA = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.trkBIO_SEGURANCA = New System.Windows.Forms.TrackBar()
        Me.lblBIO_SENSIBILIDADE = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.trkBIO_SENSIBILIDADE = New System.Windows.Forms.TrackBar()
        Me.tabACESSO = New System.Windows.Forms.TabPage()
        Me.lblTIMEOUTON = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.chkCONTROLAR_VALIDADE = New System.Windows.Forms.CheckBox()
        Me.chkCONTROLAR_HORARIOS = New System.Windows.Forms.CheckBox()
        Me.chkMASTER = New System.Windows.Forms.CheckBox()
        Me.cboGERENCIAMENTO_ACESSO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkHABILITAR_PASS = New System.Windows.Forms.CheckBox()
        Me.chkDIRECAO_PASS = New System.Windows.Forms.CheckBox()
        Me.nudTEMPO_PASS = New System.Windows.Forms.NumericUpDown()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.nudLATENCIA = New System.Windows.Forms.NumericUpDown()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.nudTIMEOUT_ONLINE = New System.Windows.Forms.NumericUpDown()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.chkREPORTA_OFFLINE = New System.Windows.Forms.CheckBox()
        Me.cboTIPO_GRAVACAO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.cboMODO = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.lblMODO = New System.Windows.Forms.Label()
        Me.tabSTATUS = New System.Windows.Forms.TabPage()
        Me.btnRECEBER_STATUS = New Galnelia.ControlsNet.secBOTAO()
        Me.dgvGRADE = New System.Windows.Forms.DataGridView()
        Me.tabMENSAGENS = New System.Windows.Forms.TabPage()
        Me.btnMSG_ENVIAR = New Galnelia.ControlsNet.secBOTAO()
        Me.btnMSG_RECEBER = New Galnelia.ControlsNet.secBOTAO()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tbpENTRADA = New System.Windows.Forms.TabPage()
        Me.txtMEN_ENT_L2 = New Galnelia.ControlsNet.secTEXT()
        Me.txtMEN_ENT_L1 = New Galnelia.ControlsNet.secTEXT()
        Me.cboMEN_ENT_L2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.cboMEN_ENT_L1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.tbpSAIDA = New System.Windows.Forms.TabPage()
        Me.txtMEN_SAI_L2 = New Galnelia.ControlsNet.secTEXT()
        Me.txtMEN_SAI_L1 = New Galnelia.ControlsNet.secTEXT()
        Me.cboMEN_SAI_L2 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.cboMEN_SAI_L1 = New Galnelia.ControlsNet.secCOMBOBOX()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.tabINDICE = New System.Windows.Forms.TabPage()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtULTIMOINDICE = New Galnelia.ControlsNet.secTEXT()
        Me.pnlCOMUNICANDO = New Galnelia.ControlsNet.secPANEL()
        Me.btnCANCELAR_OP = New Galnelia.ControlsNet.secBOTAO()
        Me.prbCOMUNICANDO = New System.Windows.Forms.ProgressBar()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.tabVERAO = New System.Windows.Forms.TabPage()
        Me.chkHORARIO_VERAO = New System.Windows.Forms.CheckBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.btnVERAO_FIM = New Galnelia.ControlsNet.secFLATBOTAO()
        Me.mskVERAO_FIM = New Galnelia.ControlsNet.secMASKED()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.btnVERAO_INI = New Galnelia.ControlsNet.secFLATBOTAO()
        Me.mskVERAO_INI = New Galnelia.ControlsNet.secMASKED()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.pnlAVISO_PRIMEIRA_VEZ = New Galnelia.ControlsNet.secPANEL()
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ = New Galnelia.ControlsNet.secBOTAO()
        Me.SecPANEL1 = New Galnelia.ControlsNet.secPANEL()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.btnENVIAR = New Galnelia.ControlsNet.secFLATBOTAO()
        Me.btnRECEBER = New Galnelia.ControlsNet.secFLATBOTAO()
        Me.lblVERSAO = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcCONFIGS.SuspendLayout()
        Me.tabGERAL.SuspendLayout()
        CType(Me.nudVOLUME, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCOMUNICACAO.SuspendLayout()
        Me.tabPERIFERICOS.SuspendLayout()
        Me.tbcSENSORES.SuspendLayout()
        Me.tbpSENSOR1.SuspendLayout()
        Me.tbpSENSOR2.SuspendLayout()
        Me.tbpSENSOR3.SuspendLayout()
        Me.tbpSENSOR4.SuspendLayout()
        Me.tbcRELE.SuspendLayout()
        Me.tbpRELE1.SuspendLayout()
        CType(Me.nudTEMPOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpRELE2.SuspendLayout()
        CType(Me.nudTEMPOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpRELE3.SuspendLayout()
        CType(Me.nudTEMPOR3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabBIOMETRIA.SuspendLayout()
        CType(Me.trkBIO_MIN_QUALIDADE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkBIO_QUALIDADE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkBIO_SEGURANCA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkBIO_SENSIBILIDADE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabACESSO.SuspendLayout()
        CType(Me.nudTEMPO_PASS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLATENCIA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTIMEOUT_ONLINE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSTATUS.SuspendLayout()
        CType(Me.dgvGRADE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMENSAGENS.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tbpENTRADA.SuspendLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpSAIDA.SuspendLayout()
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabINDICE.SuspendLayout()
        Me.pnlCOMUNICANDO.SuspendLayout()
        Me.tabVERAO.SuspendLayout()
        Me.pnlAVISO_PRIMEIRA_VEZ.SuspendLayout()
        Me.SecPANEL1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(50, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(313, 18)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Primme Acesso / Argos / Primme SF"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.iEQUIPS
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 35
        Me.PictureBox1.TabStop = False
        '
        'btnCANCELAR
        '
        Me.btnCANCELAR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCANCELAR.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCANCELAR.Location = New System.Drawing.Point(102, 564)
        Me.btnCANCELAR.Name = "btnCANCELAR"
        Me.btnCANCELAR.Size = New System.Drawing.Size(84, 20)
        Me.btnCANCELAR.TabIndex = 2
        Me.btnCANCELAR.Text = "Cancelar"
        Me.btnCANCELAR.UseVisualStyleBackColor = True
        '
        'btnCONCLUIR
        '
        Me.btnCONCLUIR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCONCLUIR.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCONCLUIR.Location = New System.Drawing.Point(12, 564)
        Me.btnCONCLUIR.Name = "btnCONCLUIR"
        Me.btnCONCLUIR.Size = New System.Drawing.Size(84, 20)
        Me.btnCONCLUIR.TabIndex = 1
        Me.btnCONCLUIR.Text = "Concluir"
        Me.btnCONCLUIR.UseVisualStyleBackColor = True
        '
        'tcCONFIGS
        '
        Me.tcCONFIGS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcCONFIGS.Controls.Add(Me.tabGERAL)
        Me.tcCONFIGS.Controls.Add(Me.tabCOMUNICACAO)
        Me.tcCONFIGS.Controls.Add(Me.tabPERIFERICOS)
        Me.tcCONFIGS.Controls.Add(Me.tabBIOMETRIA)
        Me.tcCONFIGS.Controls.Add(Me.tabACESSO)
        Me.tcCONFIGS.Controls.Add(Me.tabSTATUS)
        Me.tcCONFIGS.Controls.Add(Me.tabMENSAGENS)
        Me.tcCONFIGS.Controls.Add(Me.tabINDICE)
        Me.tcCONFIGS.Location = New System.Drawing.Point(12, 59)
        Me.tcCONFIGS.Name = "tcCONFIGS"
        Me.tcCONFIGS.SelectedIndex = 0
        Me.tcCONFIGS.Size = New System.Drawing.Size(637, 499)
        Me.tcCONFIGS.TabIndex = 0
        '
        'tabGERAL
        '
        Me.tabGERAL.Controls.Add(Me.cboMODELO)
        Me.tabGERAL.Controls.Add(Me.Label62)
        Me.tabGERAL.Controls.Add(Me.Label35)
        Me.tabGERAL.Controls.Add(Me.chkENVIO_USB)
        Me.tabGERAL.Controls.Add(Me.Calendario)
        Me.tabGERAL.Controls.Add(Me.chkCADASTRO_AUTOMATICO)
        Me.tabGERAL.Controls.Add(Me.Label30)
        Me.tabGERAL.Controls.Add(Me.Label22)
        Me.tabGERAL.Controls.Add(Me.chkLEITORAS_DIGITAIS)
        Me.tabGERAL.Controls.Add(Me.Label16)
        Me.tabGERAL.Controls.Add(Me.Label14)
        Me.tabGERAL.Controls.Add(Me.Label8)
        Me.tabGERAL.Controls.Add(Me.chkBEEP_TECLADO)
        Me.tabGERAL.Controls.Add(Me.chkARMAZENAMENTO_CICLICO)
        Me.tabGERAL.Controls.Add(Me.Label23)
        Me.tabGERAL.Controls.Add(Me.Label18)
        Me.tabGERAL.Controls.Add(Me.cboLAYOUT_TECLADO)
        Me.tabGERAL.Controls.Add(Me.Label13)
        Me.tabGERAL.Controls.Add(Me.chkGER_INTELIGENTE)
        Me.tabGERAL.Controls.Add(Me.Label11)
        Me.tabGERAL.Controls.Add(Me.txtMSG_DISPLAY)
        Me.tabGERAL.Controls.Add(Me.nudVOLUME)
        Me.tabGERAL.Controls.Add(Me.Label10)
        Me.tabGERAL.Controls.Add(Me.Label9)
        Me.tabGERAL.Controls.Add(Me.txtVERSAO_FIRMWARE)
        Me.tabGERAL.Location = New System.Drawing.Point(4, 22)
        Me.tabGERAL.Name = "tabGERAL"
        Me.tabGERAL.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGERAL.Size = New System.Drawing.Size(629, 473)
        Me.tabGERAL.TabIndex = 1
        Me.tabGERAL.Text = "Geral"
        Me.tabGERAL.UseVisualStyleBackColor = True
        '
        'cboMODELO
        '
        Me.cboMODELO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMODELO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMODELO.FormattingEnabled = True
        Me.cboMODELO.Location = New System.Drawing.Point(241, 32)
        Me.cboMODELO.Name = "cboMODELO"
        Me.cboMODELO.Size = New System.Drawing.Size(250, 21)
        Me.cboMODELO.TabIndex = 0
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label62.Location = New System.Drawing.Point(40, 70)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(103, 13)
        Me.Label62.TabIndex = 86
        Me.Label62.Text = "Versão Firmware"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label35.Location = New System.Drawing.Point(257, 309)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(302, 13)
        Me.Label35.TabIndex = 85
        Me.Label35.Text = "usado para enviar arquivos via USB ou WebService"
        '
        'chkENVIO_USB
        '
        Me.chkENVIO_USB.AutoSize = True
        Me.chkENVIO_USB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkENVIO_USB.Location = New System.Drawing.Point(241, 289)
        Me.chkENVIO_USB.Name = "chkENVIO_USB"
        Me.chkENVIO_USB.Size = New System.Drawing.Size(268, 17)
        Me.chkENVIO_USB.TabIndex = 84
        Me.chkENVIO_USB.Text = "Salvar envio de dados em arquivos textos"
        Me.chkENVIO_USB.UseVisualStyleBackColor = True
        '
        'Calendario
        '
        Me.Calendario.Location = New System.Drawing.Point(617, 142)
        Me.Calendario.Name = "Calendario"
        Me.Calendario.TabIndex = 72
        Me.Calendario.Visible = False
        '
        'chkCADASTRO_AUTOMATICO
        '
        Me.chkCADASTRO_AUTOMATICO.AutoSize = True
        Me.chkCADASTRO_AUTOMATICO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkCADASTRO_AUTOMATICO.Location = New System.Drawing.Point(241, 355)
        Me.chkCADASTRO_AUTOMATICO.Name = "chkCADASTRO_AUTOMATICO"
        Me.chkCADASTRO_AUTOMATICO.Size = New System.Drawing.Size(193, 17)
        Me.chkCADASTRO_AUTOMATICO.TabIndex = 7
        Me.chkCADASTRO_AUTOMATICO.Text = "Habilitar cadastro automático"
        Me.chkCADASTRO_AUTOMATICO.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(23, 433)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(197, 13)
        Me.Label30.TabIndex = 83
        Me.Label30.Text = "Armazenamento de registros"
        Me.Label30.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(23, 385)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(167, 13)
        Me.Label22.TabIndex = 82
        Me.Label22.Text = "Configuração inteligente"
        Me.Label22.Visible = False
        '
        'chkLEITORAS_DIGITAIS
        '
        Me.chkLEITORAS_DIGITAIS.AutoSize = True
        Me.chkLEITORAS_DIGITAIS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkLEITORAS_DIGITAIS.Location = New System.Drawing.Point(241, 332)
        Me.chkLEITORAS_DIGITAIS.Name = "chkLEITORAS_DIGITAIS"
        Me.chkLEITORAS_DIGITAIS.Size = New System.Drawing.Size(166, 17)
        Me.chkLEITORAS_DIGITAIS.TabIndex = 5
        Me.chkLEITORAS_DIGITAIS.Text = "Leitoras verificam digital"
        Me.chkLEITORAS_DIGITAIS.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(23, 275)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(69, 13)
        Me.Label16.TabIndex = 41
        Me.Label16.Text = "Operação"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(23, 220)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(135, 13)
        Me.Label14.TabIndex = 40
        Me.Label14.Text = "Layout Teclado USB"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(23, 96)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 13)
        Me.Label8.TabIndex = 39
        Me.Label8.Text = "Audio"
        '
        'chkBEEP_TECLADO
        '
        Me.chkBEEP_TECLADO.AutoSize = True
        Me.chkBEEP_TECLADO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkBEEP_TECLADO.Location = New System.Drawing.Point(241, 142)
        Me.chkBEEP_TECLADO.Name = "chkBEEP_TECLADO"
        Me.chkBEEP_TECLADO.Size = New System.Drawing.Size(145, 17)
        Me.chkBEEP_TECLADO.TabIndex = 2
        Me.chkBEEP_TECLADO.Text = "Emitir som ao digitar"
        Me.chkBEEP_TECLADO.UseVisualStyleBackColor = True
        '
        'chkARMAZENAMENTO_CICLICO
        '
        Me.chkARMAZENAMENTO_CICLICO.AutoSize = True
        Me.chkARMAZENAMENTO_CICLICO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkARMAZENAMENTO_CICLICO.Location = New System.Drawing.Point(241, 444)
        Me.chkARMAZENAMENTO_CICLICO.Name = "chkARMAZENAMENTO_CICLICO"
        Me.chkARMAZENAMENTO_CICLICO.Size = New System.Drawing.Size(208, 17)
        Me.chkARMAZENAMENTO_CICLICO.TabIndex = 8
        Me.chkARMAZENAMENTO_CICLICO.Text = "Habilitar armazenamento cíclico"
        Me.chkARMAZENAMENTO_CICLICO.UseVisualStyleBackColor = True
        Me.chkARMAZENAMENTO_CICLICO.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(23, 167)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(62, 13)
        Me.Label23.TabIndex = 28
        Me.Label23.Text = "Exibição"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(23, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(90, 13)
        Me.Label18.TabIndex = 27
        Me.Label18.Text = "Informações"
        '
        'cboLAYOUT_TECLADO
        '
        Me.cboLAYOUT_TECLADO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLAYOUT_TECLADO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboLAYOUT_TECLADO.FormattingEnabled = True
        Me.cboLAYOUT_TECLADO.Location = New System.Drawing.Point(241, 236)
        Me.cboLAYOUT_TECLADO.Name = "cboLAYOUT_TECLADO"
        Me.cboLAYOUT_TECLADO.Size = New System.Drawing.Size(138, 21)
        Me.cboLAYOUT_TECLADO.TabIndex = 4
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label13.Location = New System.Drawing.Point(37, 244)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(99, 13)
        Me.Label13.TabIndex = 23
        Me.Label13.Text = "Idioma/Formato"
        '
        'chkGER_INTELIGENTE
        '
        Me.chkGER_INTELIGENTE.AutoSize = True
        Me.chkGER_INTELIGENTE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkGER_INTELIGENTE.Location = New System.Drawing.Point(241, 396)
        Me.chkGER_INTELIGENTE.Name = "chkGER_INTELIGENTE"
        Me.chkGER_INTELIGENTE.Size = New System.Drawing.Size(225, 17)
        Me.chkGER_INTELIGENTE.TabIndex = 6
        Me.chkGER_INTELIGENTE.Text = "Habilitar gerenciamento inteligente"
        Me.chkGER_INTELIGENTE.UseVisualStyleBackColor = True
        Me.chkGER_INTELIGENTE.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(37, 189)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(132, 13)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Mensagem do Display"
        '
        'txtMSG_DISPLAY
        '
        Me.txtMSG_DISPLAY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMSG_DISPLAY.Location = New System.Drawing.Point(241, 181)
        Me.txtMSG_DISPLAY.MaxLength = 16
        Me.txtMSG_DISPLAY.Name = "txtMSG_DISPLAY"
        Me.txtMSG_DISPLAY.Size = New System.Drawing.Size(138, 21)
        Me.txtMSG_DISPLAY.TabIndex = 3
        '
        'nudVOLUME
        '
        Me.nudVOLUME.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudVOLUME.Location = New System.Drawing.Point(241, 112)
        Me.nudVOLUME.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.nudVOLUME.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudVOLUME.Name = "nudVOLUME"
        Me.nudVOLUME.Size = New System.Drawing.Size(42, 21)
        Me.nudVOLUME.TabIndex = 1
        Me.nudVOLUME.Value = New Decimal(New Integer() {9, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(37, 120)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(49, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Volume"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(40, 40)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 13)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "Modelo"
        '
        'txtVERSAO_FIRMWARE
        '
        Me.txtVERSAO_FIRMWARE.Enabled = False
        Me.txtVERSAO_FIRMWARE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtVERSAO_FIRMWARE.Location = New System.Drawing.Point(241, 62)
        Me.txtVERSAO_FIRMWARE.MaxLength = 17
        Me.txtVERSAO_FIRMWARE.Name = "txtVERSAO_FIRMWARE"
        Me.txtVERSAO_FIRMWARE.ReadOnly = True
        Me.txtVERSAO_FIRMWARE.Size = New System.Drawing.Size(138, 21)
        Me.txtVERSAO_FIRMWARE.TabIndex = 0
        '
        'tabCOMUNICACAO
        '
        Me.tabCOMUNICACAO.Controls.Add(Me.chkDESATIVAR_ICMP)
        Me.tabCOMUNICACAO.Controls.Add(Me.chkMENU)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label12)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtSENHA)
        Me.tabCOMUNICACAO.Controls.Add(Me.chkDHCP)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label31)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label46)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtCHAVE_CRIPTOGRAFIA)
        Me.tabCOMUNICACAO.Controls.Add(Me.chkCRIPTOGRAFIA)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label29)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label17)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtIP_CONEXAO_SEGURA)
        Me.tabCOMUNICACAO.Controls.Add(Me.chkCONEXAO_SEGURA)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label15)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtMAC)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label7)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtPORTA)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label6)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label5)
        Me.tabCOMUNICACAO.Controls.Add(Me.Label4)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtDNS)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtGATEWAY)
        Me.tabCOMUNICACAO.Controls.Add(Me.txtMASCARA)
        Me.tabCOMUNICACAO.Location = New System.Drawing.Point(4, 22)
        Me.tabCOMUNICACAO.Name = "tabCOMUNICACAO"
        Me.tabCOMUNICACAO.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCOMUNICACAO.Size = New System.Drawing.Size(629, 473)
        Me.tabCOMUNICACAO.TabIndex = 0
        Me.tabCOMUNICACAO.Text = "Comunicação/Segurança"
        Me.tabCOMUNICACAO.UseVisualStyleBackColor = True
        '
        'chkDESATIVAR_ICMP
        '
        Me.chkDESATIVAR_ICMP.AutoSize = True
        Me.chkDESATIVAR_ICMP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkDESATIVAR_ICMP.Location = New System.Drawing.Point(263, 205)
        Me.chkDESATIVAR_ICMP.Name = "chkDESATIVAR_ICMP"
        Me.chkDESATIVAR_ICMP.Size = New System.Drawing.Size(294, 17)
        Me.chkDESATIVAR_ICMP.TabIndex = 12
        Me.chkDESATIVAR_ICMP.Text = "Desativar verificação ICMP neste equipamento"
        Me.chkDESATIVAR_ICMP.UseVisualStyleBackColor = True
        '
        'chkMENU
        '
        Me.chkMENU.AutoSize = True
        Me.chkMENU.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkMENU.Location = New System.Drawing.Point(37, 323)
        Me.chkMENU.Name = "chkMENU"
        Me.chkMENU.Size = New System.Drawing.Size(175, 17)
        Me.chkMENU.TabIndex = 17
        Me.chkMENU.Text = "Habilitar Senha de Acesso"
        Me.chkMENU.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label12.Location = New System.Drawing.Point(36, 353)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(105, 13)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Senha de Acesso"
        '
        'txtSENHA
        '
        Me.txtSENHA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtSENHA.Location = New System.Drawing.Point(261, 345)
        Me.txtSENHA.MaxLength = 9
        Me.txtSENHA.Name = "txtSENHA"
        Me.txtSENHA.Size = New System.Drawing.Size(122, 21)
        Me.txtSENHA.TabIndex = 19
        Me.txtSENHA.UseSystemPasswordChar = True
        '
        'chkDHCP
        '
        Me.chkDHCP.AutoSize = True
        Me.chkDHCP.Enabled = False
        Me.chkDHCP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkDHCP.Location = New System.Drawing.Point(263, 182)
        Me.chkDHCP.Name = "chkDHCP"
        Me.chkDHCP.Size = New System.Drawing.Size(118, 17)
        Me.chkDHCP.TabIndex = 11
        Me.chkDHCP.Text = "Utilizando DHCP"
        Me.chkDHCP.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(22, 225)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(76, 13)
        Me.Label31.TabIndex = 13
        Me.Label31.Text = "Segurança"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label46.Location = New System.Drawing.Point(36, 427)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(116, 13)
        Me.Label46.TabIndex = 21
        Me.Label46.Text = "Chave Criptografia"
        Me.Label46.Visible = False
        '
        'txtCHAVE_CRIPTOGRAFIA
        '
        Me.txtCHAVE_CRIPTOGRAFIA.Enabled = False
        Me.txtCHAVE_CRIPTOGRAFIA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtCHAVE_CRIPTOGRAFIA.Location = New System.Drawing.Point(263, 419)
        Me.txtCHAVE_CRIPTOGRAFIA.MaxLength = 16
        Me.txtCHAVE_CRIPTOGRAFIA.Name = "txtCHAVE_CRIPTOGRAFIA"
        Me.txtCHAVE_CRIPTOGRAFIA.Size = New System.Drawing.Size(122, 21)
        Me.txtCHAVE_CRIPTOGRAFIA.TabIndex = 22
        Me.txtCHAVE_CRIPTOGRAFIA.Visible = False
        '
        'chkCRIPTOGRAFIA
        '
        Me.chkCRIPTOGRAFIA.AutoSize = True
        Me.chkCRIPTOGRAFIA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkCRIPTOGRAFIA.Location = New System.Drawing.Point(37, 398)
        Me.chkCRIPTOGRAFIA.Name = "chkCRIPTOGRAFIA"
        Me.chkCRIPTOGRAFIA.Size = New System.Drawing.Size(145, 17)
        Me.chkCRIPTOGRAFIA.TabIndex = 20
        Me.chkCRIPTOGRAFIA.Text = "Habilitar Criptografia"
        Me.chkCRIPTOGRAFIA.UseVisualStyleBackColor = True
        Me.chkCRIPTOGRAFIA.Visible = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(22, 25)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(93, 13)
        Me.Label29.TabIndex = 0
        Me.Label29.Text = "Comunicação"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label17.Location = New System.Drawing.Point(34, 287)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(137, 13)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "IP da Conexão Segura"
        '
        'txtIP_CONEXAO_SEGURA
        '
        Me.txtIP_CONEXAO_SEGURA.Enabled = False
        Me.txtIP_CONEXAO_SEGURA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtIP_CONEXAO_SEGURA.Location = New System.Drawing.Point(261, 279)
        Me.txtIP_CONEXAO_SEGURA.MaxLength = 15
        Me.txtIP_CONEXAO_SEGURA.Name = "txtIP_CONEXAO_SEGURA"
        Me.txtIP_CONEXAO_SEGURA.Size = New System.Drawing.Size(122, 21)
        Me.txtIP_CONEXAO_SEGURA.TabIndex = 16
        '
        'chkCONEXAO_SEGURA
        '
        Me.chkCONEXAO_SEGURA.AutoSize = True
        Me.chkCONEXAO_SEGURA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkCONEXAO_SEGURA.Location = New System.Drawing.Point(37, 258)
        Me.chkCONEXAO_SEGURA.Name = "chkCONEXAO_SEGURA"
        Me.chkCONEXAO_SEGURA.Size = New System.Drawing.Size(168, 17)
        Me.chkCONEXAO_SEGURA.TabIndex = 14
        Me.chkCONEXAO_SEGURA.Text = "Habilitar conexão segura"
        Me.chkCONEXAO_SEGURA.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label15.Location = New System.Drawing.Point(36, 161)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(33, 13)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "MAC"
        '
        'txtMAC
        '
        Me.txtMAC.Enabled = False
        Me.txtMAC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMAC.Location = New System.Drawing.Point(263, 153)
        Me.txtMAC.MaxLength = 17
        Me.txtMAC.Name = "txtMAC"
        Me.txtMAC.Size = New System.Drawing.Size(122, 21)
        Me.txtMAC.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(36, 53)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(81, 13)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "Porta TCP-IP"
        '
        'txtPORTA
        '
        Me.txtPORTA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtPORTA.Location = New System.Drawing.Point(263, 45)
        Me.txtPORTA.MaxLength = 5
        Me.txtPORTA.Name = "txtPORTA"
        Me.txtPORTA.Size = New System.Drawing.Size(122, 21)
        Me.txtPORTA.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(36, 134)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "DNS"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(36, 107)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Gateway"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(36, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(131, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Máscara de Sub Rede"
        '
        'txtDNS
        '
        Me.txtDNS.Enabled = False
        Me.txtDNS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtDNS.Location = New System.Drawing.Point(263, 126)
        Me.txtDNS.MaxLength = 15
        Me.txtDNS.Name = "txtDNS"
        Me.txtDNS.Size = New System.Drawing.Size(122, 21)
        Me.txtDNS.TabIndex = 8
        '
        'txtGATEWAY
        '
        Me.txtGATEWAY.Enabled = False
        Me.txtGATEWAY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtGATEWAY.Location = New System.Drawing.Point(263, 99)
        Me.txtGATEWAY.MaxLength = 15
        Me.txtGATEWAY.Name = "txtGATEWAY"
        Me.txtGATEWAY.Size = New System.Drawing.Size(122, 21)
        Me.txtGATEWAY.TabIndex = 6
        '
        'txtMASCARA
        '
        Me.txtMASCARA.Enabled = False
        Me.txtMASCARA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMASCARA.Location = New System.Drawing.Point(263, 72)
        Me.txtMASCARA.MaxLength = 15
        Me.txtMASCARA.Name = "txtMASCARA"
        Me.txtMASCARA.Size = New System.Drawing.Size(122, 21)
        Me.txtMASCARA.TabIndex = 4
        '
        'tabPERIFERICOS
        '
        Me.tabPERIFERICOS.Controls.Add(Me.tbcSENSORES)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO5)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO_LEITOR_EXTERNO)
        Me.tabPERIFERICOS.Controls.Add(Me.cboTIPO_LEITORA5)
        Me.tabPERIFERICOS.Controls.Add(Me.Label65)
        Me.tabPERIFERICOS.Controls.Add(Me.cboLEITOR_EXTERNO)
        Me.tabPERIFERICOS.Controls.Add(Me.lblLEITORA_4)
        Me.tabPERIFERICOS.Controls.Add(Me.cboTAMPER)
        Me.tabPERIFERICOS.Controls.Add(Me.Label50)
        Me.tabPERIFERICOS.Controls.Add(Me.Label49)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO_TECLADO)
        Me.tabPERIFERICOS.Controls.Add(Me.cboTIPO_TECLADO)
        Me.tabPERIFERICOS.Controls.Add(Me.lblTECLADO)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO_BIOMETRICO)
        Me.tabPERIFERICOS.Controls.Add(Me.cboMODULO_BIOMETRICO)
        Me.tabPERIFERICOS.Controls.Add(Me.Label38)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO2)
        Me.tabPERIFERICOS.Controls.Add(Me.cboTIPO_LEITORA2)
        Me.tabPERIFERICOS.Controls.Add(Me.Label47)
        Me.tabPERIFERICOS.Controls.Add(Me.cboSENTIDO1)
        Me.tabPERIFERICOS.Controls.Add(Me.cboTIPO_LEITORA1)
        Me.tabPERIFERICOS.Controls.Add(Me.lblLEITORA1)
        Me.tabPERIFERICOS.Controls.Add(Me.Label25)
        Me.tabPERIFERICOS.Controls.Add(Me.tbcRELE)
        Me.tabPERIFERICOS.Location = New System.Drawing.Point(4, 22)
        Me.tabPERIFERICOS.Name = "tabPERIFERICOS"
        Me.tabPERIFERICOS.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPERIFERICOS.Size = New System.Drawing.Size(629, 473)
        Me.tabPERIFERICOS.TabIndex = 3
        Me.tabPERIFERICOS.Text = "Periféricos"
        Me.tabPERIFERICOS.UseVisualStyleBackColor = True
        '
        'tbcSENSORES
        '
        Me.tbcSENSORES.Controls.Add(Me.tbpSENSOR1)
        Me.tbcSENSORES.Controls.Add(Me.tbpSENSOR2)
        Me.tbcSENSORES.Controls.Add(Me.tbpSENSOR3)
        Me.tbcSENSORES.Controls.Add(Me.tbpSENSOR4)
        Me.tbcSENSORES.Location = New System.Drawing.Point(270, 280)
        Me.tbcSENSORES.Name = "tbcSENSORES"
        Me.tbcSENSORES.SelectedIndex = 0
        Me.tbcSENSORES.Size = New System.Drawing.Size(258, 112)
        Me.tbcSENSORES.TabIndex = 59
        '
        'tbpSENSOR1
        '
        Me.tbpSENSOR1.Controls.Add(Me.cboSENSOR1)
        Me.tbpSENSOR1.Controls.Add(Me.clstSENSOR1)
        Me.tbpSENSOR1.Location = New System.Drawing.Point(4, 22)
        Me.tbpSENSOR1.Name = "tbpSENSOR1"
        Me.tbpSENSOR1.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpSENSOR1.Size = New System.Drawing.Size(250, 86)
        Me.tbpSENSOR1.TabIndex = 0
        Me.tbpSENSOR1.Text = "Sensor 1"
        Me.tbpSENSOR1.UseVisualStyleBackColor = True
        '
        'cboSENSOR1
        '
        Me.cboSENSOR1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENSOR1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENSOR1.FormattingEnabled = True
        Me.cboSENSOR1.Location = New System.Drawing.Point(15, 15)
        Me.cboSENSOR1.Name = "cboSENSOR1"
        Me.cboSENSOR1.Size = New System.Drawing.Size(174, 21)
        Me.cboSENSOR1.TabIndex = 0
        '
        'clstSENSOR1
        '
        Me.clstSENSOR1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clstSENSOR1.CheckOnClick = True
        Me.clstSENSOR1.ColumnWidth = 58
        Me.clstSENSOR1.Enabled = False
        Me.clstSENSOR1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.clstSENSOR1.FormattingEnabled = True
        Me.clstSENSOR1.Items.AddRange(New Object() {"Relé 1", "Relé 2", "Relé 3"})
        Me.clstSENSOR1.Location = New System.Drawing.Point(14, 52)
        Me.clstSENSOR1.MultiColumn = True
        Me.clstSENSOR1.Name = "clstSENSOR1"
        Me.clstSENSOR1.Size = New System.Drawing.Size(221, 20)
        Me.clstSENSOR1.TabIndex = 1
        '
        'tbpSENSOR2
        '
        Me.tbpSENSOR2.Controls.Add(Me.cboSENSOR2)
        Me.tbpSENSOR2.Controls.Add(Me.clstSENSOR2)
        Me.tbpSENSOR2.Location = New System.Drawing.Point(4, 22)
        Me.tbpSENSOR2.Name = "tbpSENSOR2"
        Me.tbpSENSOR2.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpSENSOR2.Size = New System.Drawing.Size(250, 86)
        Me.tbpSENSOR2.TabIndex = 1
        Me.tbpSENSOR2.Text = "Sensor 2"
        Me.tbpSENSOR2.UseVisualStyleBackColor = True
        '
        'cboSENSOR2
        '
        Me.cboSENSOR2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENSOR2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENSOR2.FormattingEnabled = True
        Me.cboSENSOR2.Location = New System.Drawing.Point(15, 15)
        Me.cboSENSOR2.Name = "cboSENSOR2"
        Me.cboSENSOR2.Size = New System.Drawing.Size(174, 21)
        Me.cboSENSOR2.TabIndex = 0
        '
        'clstSENSOR2
        '
        Me.clstSENSOR2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clstSENSOR2.CheckOnClick = True
        Me.clstSENSOR2.ColumnWidth = 58
        Me.clstSENSOR2.Enabled = False
        Me.clstSENSOR2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.clstSENSOR2.FormattingEnabled = True
        Me.clstSENSOR2.Items.AddRange(New Object() {"Relé 1", "Relé 2", "Relé 3"})
        Me.clstSENSOR2.Location = New System.Drawing.Point(14, 52)
        Me.clstSENSOR2.MultiColumn = True
        Me.clstSENSOR2.Name = "clstSENSOR2"
        Me.clstSENSOR2.Size = New System.Drawing.Size(221, 20)
        Me.clstSENSOR2.TabIndex = 1
        '
        'tbpSENSOR3
        '
        Me.tbpSENSOR3.Controls.Add(Me.cboSENSOR3)
        Me.tbpSENSOR3.Controls.Add(Me.clstSENSOR3)
        Me.tbpSENSOR3.Location = New System.Drawing.Point(4, 22)
        Me.tbpSENSOR3.Name = "tbpSENSOR3"
        Me.tbpSENSOR3.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpSENSOR3.Size = New System.Drawing.Size(250, 86)
        Me.tbpSENSOR3.TabIndex = 0
        Me.tbpSENSOR3.Text = "Sensor 3"
        Me.tbpSENSOR3.UseVisualStyleBackColor = True
        '
        'cboSENSOR3
        '
        Me.cboSENSOR3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENSOR3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENSOR3.FormattingEnabled = True
        Me.cboSENSOR3.Location = New System.Drawing.Point(15, 15)
        Me.cboSENSOR3.Name = "cboSENSOR3"
        Me.cboSENSOR3.Size = New System.Drawing.Size(174, 21)
        Me.cboSENSOR3.TabIndex = 0
        '
        'clstSENSOR3
        '
        Me.clstSENSOR3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clstSENSOR3.CheckOnClick = True
        Me.clstSENSOR3.ColumnWidth = 58
        Me.clstSENSOR3.Enabled = False
        Me.clstSENSOR3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.clstSENSOR3.FormattingEnabled = True
        Me.clstSENSOR3.Items.AddRange(New Object() {"Relé 1", "Relé 2", "Relé 3"})
        Me.clstSENSOR3.Location = New System.Drawing.Point(14, 52)
        Me.clstSENSOR3.MultiColumn = True
        Me.clstSENSOR3.Name = "clstSENSOR3"
        Me.clstSENSOR3.Size = New System.Drawing.Size(221, 20)
        Me.clstSENSOR3.TabIndex = 1
        '
        'tbpSENSOR4
        '
        Me.tbpSENSOR4.Controls.Add(Me.cboSENSOR4)
        Me.tbpSENSOR4.Controls.Add(Me.clstSENSOR4)
        Me.tbpSENSOR4.Location = New System.Drawing.Point(4, 22)
        Me.tbpSENSOR4.Name = "tbpSENSOR4"
        Me.tbpSENSOR4.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpSENSOR4.Size = New System.Drawing.Size(250, 86)
        Me.tbpSENSOR4.TabIndex = 0
        Me.tbpSENSOR4.Text = "Sensor 4"
        Me.tbpSENSOR4.UseVisualStyleBackColor = True
        '
        'cboSENSOR4
        '
        Me.cboSENSOR4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENSOR4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENSOR4.FormattingEnabled = True
        Me.cboSENSOR4.Location = New System.Drawing.Point(15, 15)
        Me.cboSENSOR4.Name = "cboSENSOR4"
        Me.cboSENSOR4.Size = New System.Drawing.Size(174, 21)
        Me.cboSENSOR4.TabIndex = 0
        '
        'clstSENSOR4
        '
        Me.clstSENSOR4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.clstSENSOR4.CheckOnClick = True
        Me.clstSENSOR4.ColumnWidth = 58
        Me.clstSENSOR4.Enabled = False
        Me.clstSENSOR4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.clstSENSOR4.FormattingEnabled = True
        Me.clstSENSOR4.Items.AddRange(New Object() {"Relé 1", "Relé 2", "Relé 3"})
        Me.clstSENSOR4.Location = New System.Drawing.Point(14, 52)
        Me.clstSENSOR4.MultiColumn = True
        Me.clstSENSOR4.Name = "clstSENSOR4"
        Me.clstSENSOR4.Size = New System.Drawing.Size(221, 20)
        Me.clstSENSOR4.TabIndex = 1
        '
        'cboSENTIDO5
        '
        Me.cboSENTIDO5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO5.FormattingEnabled = True
        Me.cboSENTIDO5.Location = New System.Drawing.Point(354, 167)
        Me.cboSENTIDO5.Name = "cboSENTIDO5"
        Me.cboSENTIDO5.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO5.TabIndex = 56
        '
        'cboSENTIDO_LEITOR_EXTERNO
        '
        Me.cboSENTIDO_LEITOR_EXTERNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO_LEITOR_EXTERNO.Enabled = False
        Me.cboSENTIDO_LEITOR_EXTERNO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO_LEITOR_EXTERNO.FormattingEnabled = True
        Me.cboSENTIDO_LEITOR_EXTERNO.Location = New System.Drawing.Point(354, 140)
        Me.cboSENTIDO_LEITOR_EXTERNO.Name = "cboSENTIDO_LEITOR_EXTERNO"
        Me.cboSENTIDO_LEITOR_EXTERNO.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO_LEITOR_EXTERNO.TabIndex = 54
        '
        'cboTIPO_LEITORA5
        '
        Me.cboTIPO_LEITORA5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIPO_LEITORA5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTIPO_LEITORA5.FormattingEnabled = True
        Me.cboTIPO_LEITORA5.Location = New System.Drawing.Point(183, 167)
        Me.cboTIPO_LEITORA5.Name = "cboTIPO_LEITORA5"
        Me.cboTIPO_LEITORA5.Size = New System.Drawing.Size(165, 21)
        Me.cboTIPO_LEITORA5.TabIndex = 55
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(36, 175)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(57, 13)
        Me.Label65.TabIndex = 58
        Me.Label65.Text = "Leitora 5"
        '
        'cboLEITOR_EXTERNO
        '
        Me.cboLEITOR_EXTERNO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLEITOR_EXTERNO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboLEITOR_EXTERNO.FormattingEnabled = True
        Me.cboLEITOR_EXTERNO.Location = New System.Drawing.Point(183, 140)
        Me.cboLEITOR_EXTERNO.Name = "cboLEITOR_EXTERNO"
        Me.cboLEITOR_EXTERNO.Size = New System.Drawing.Size(165, 21)
        Me.cboLEITOR_EXTERNO.TabIndex = 53
        '
        'lblLEITORA_4
        '
        Me.lblLEITORA_4.AutoSize = True
        Me.lblLEITORA_4.Location = New System.Drawing.Point(36, 148)
        Me.lblLEITORA_4.Name = "lblLEITORA_4"
        Me.lblLEITORA_4.Size = New System.Drawing.Size(57, 13)
        Me.lblLEITORA_4.TabIndex = 57
        Me.lblLEITORA_4.Text = "Leitora 4"
        '
        'cboTAMPER
        '
        Me.cboTAMPER.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTAMPER.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTAMPER.FormattingEnabled = True
        Me.cboTAMPER.Location = New System.Drawing.Point(183, 406)
        Me.cboTAMPER.Name = "cboTAMPER"
        Me.cboTAMPER.Size = New System.Drawing.Size(165, 21)
        Me.cboTAMPER.TabIndex = 10
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label50.Location = New System.Drawing.Point(36, 414)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(50, 13)
        Me.Label50.TabIndex = 52
        Me.Label50.Text = "Tamper"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(22, 249)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(205, 13)
        Me.Label49.TabIndex = 50
        Me.Label49.Text = "Gerenciamento Entrada/Saída"
        '
        'cboSENTIDO_TECLADO
        '
        Me.cboSENTIDO_TECLADO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO_TECLADO.Enabled = False
        Me.cboSENTIDO_TECLADO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO_TECLADO.FormattingEnabled = True
        Me.cboSENTIDO_TECLADO.Location = New System.Drawing.Point(354, 194)
        Me.cboSENTIDO_TECLADO.Name = "cboSENTIDO_TECLADO"
        Me.cboSENTIDO_TECLADO.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO_TECLADO.TabIndex = 7
        '
        'cboTIPO_TECLADO
        '
        Me.cboTIPO_TECLADO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIPO_TECLADO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTIPO_TECLADO.FormattingEnabled = True
        Me.cboTIPO_TECLADO.Location = New System.Drawing.Point(183, 194)
        Me.cboTIPO_TECLADO.Name = "cboTIPO_TECLADO"
        Me.cboTIPO_TECLADO.Size = New System.Drawing.Size(165, 21)
        Me.cboTIPO_TECLADO.TabIndex = 6
        '
        'lblTECLADO
        '
        Me.lblTECLADO.AutoSize = True
        Me.lblTECLADO.Location = New System.Drawing.Point(36, 202)
        Me.lblTECLADO.Name = "lblTECLADO"
        Me.lblTECLADO.Size = New System.Drawing.Size(50, 13)
        Me.lblTECLADO.TabIndex = 49
        Me.lblTECLADO.Text = "Teclado"
        '
        'cboSENTIDO_BIOMETRICO
        '
        Me.cboSENTIDO_BIOMETRICO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO_BIOMETRICO.Enabled = False
        Me.cboSENTIDO_BIOMETRICO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO_BIOMETRICO.FormattingEnabled = True
        Me.cboSENTIDO_BIOMETRICO.Location = New System.Drawing.Point(354, 113)
        Me.cboSENTIDO_BIOMETRICO.Name = "cboSENTIDO_BIOMETRICO"
        Me.cboSENTIDO_BIOMETRICO.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO_BIOMETRICO.TabIndex = 5
        '
        'cboMODULO_BIOMETRICO
        '
        Me.cboMODULO_BIOMETRICO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMODULO_BIOMETRICO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMODULO_BIOMETRICO.FormattingEnabled = True
        Me.cboMODULO_BIOMETRICO.Location = New System.Drawing.Point(183, 113)
        Me.cboMODULO_BIOMETRICO.Name = "cboMODULO_BIOMETRICO"
        Me.cboMODULO_BIOMETRICO.Size = New System.Drawing.Size(165, 21)
        Me.cboMODULO_BIOMETRICO.TabIndex = 4
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(36, 121)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(112, 13)
        Me.Label38.TabIndex = 42
        Me.Label38.Text = "Módulo Biométrico"
        '
        'cboSENTIDO2
        '
        Me.cboSENTIDO2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO2.Enabled = False
        Me.cboSENTIDO2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO2.FormattingEnabled = True
        Me.cboSENTIDO2.Location = New System.Drawing.Point(354, 86)
        Me.cboSENTIDO2.Name = "cboSENTIDO2"
        Me.cboSENTIDO2.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO2.TabIndex = 3
        '
        'cboTIPO_LEITORA2
        '
        Me.cboTIPO_LEITORA2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIPO_LEITORA2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTIPO_LEITORA2.FormattingEnabled = True
        Me.cboTIPO_LEITORA2.Location = New System.Drawing.Point(183, 86)
        Me.cboTIPO_LEITORA2.Name = "cboTIPO_LEITORA2"
        Me.cboTIPO_LEITORA2.Size = New System.Drawing.Size(165, 21)
        Me.cboTIPO_LEITORA2.TabIndex = 2
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label47.Location = New System.Drawing.Point(36, 94)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(57, 13)
        Me.Label47.TabIndex = 40
        Me.Label47.Text = "Leitora 2"
        '
        'cboSENTIDO1
        '
        Me.cboSENTIDO1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSENTIDO1.Enabled = False
        Me.cboSENTIDO1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboSENTIDO1.FormattingEnabled = True
        Me.cboSENTIDO1.Location = New System.Drawing.Point(354, 59)
        Me.cboSENTIDO1.Name = "cboSENTIDO1"
        Me.cboSENTIDO1.Size = New System.Drawing.Size(165, 21)
        Me.cboSENTIDO1.TabIndex = 1
        '
        'cboTIPO_LEITORA1
        '
        Me.cboTIPO_LEITORA1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIPO_LEITORA1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTIPO_LEITORA1.FormattingEnabled = True
        Me.cboTIPO_LEITORA1.Location = New System.Drawing.Point(183, 59)
        Me.cboTIPO_LEITORA1.Name = "cboTIPO_LEITORA1"
        Me.cboTIPO_LEITORA1.Size = New System.Drawing.Size(165, 21)
        Me.cboTIPO_LEITORA1.TabIndex = 0
        '
        'lblLEITORA1
        '
        Me.lblLEITORA1.AutoSize = True
        Me.lblLEITORA1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.lblLEITORA1.Location = New System.Drawing.Point(36, 67)
        Me.lblLEITORA1.Name = "lblLEITORA1"
        Me.lblLEITORA1.Size = New System.Drawing.Size(57, 13)
        Me.lblLEITORA1.TabIndex = 40
        Me.lblLEITORA1.Text = "Leitora 1"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(22, 39)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(60, 13)
        Me.Label25.TabIndex = 38
        Me.Label25.Text = "Leitoras"
        '
        'tbcRELE
        '
        Me.tbcRELE.Controls.Add(Me.tbpRELE1)
        Me.tbcRELE.Controls.Add(Me.tbpRELE2)
        Me.tbcRELE.Controls.Add(Me.tbpRELE3)
        Me.tbcRELE.Location = New System.Drawing.Point(23, 280)
        Me.tbcRELE.Name = "tbcRELE"
        Me.tbcRELE.SelectedIndex = 0
        Me.tbcRELE.Size = New System.Drawing.Size(241, 112)
        Me.tbcRELE.TabIndex = 8
        '
        'tbpRELE1
        '
        Me.tbpRELE1.Controls.Add(Me.Label52)
        Me.tbpRELE1.Controls.Add(Me.nudTEMPOR1)
        Me.tbpRELE1.Controls.Add(Me.cboRELE1)
        Me.tbpRELE1.Location = New System.Drawing.Point(4, 22)
        Me.tbpRELE1.Name = "tbpRELE1"
        Me.tbpRELE1.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRELE1.Size = New System.Drawing.Size(233, 86)
        Me.tbpRELE1.TabIndex = 0
        Me.tbpRELE1.Text = "Rele 1"
        Me.tbpRELE1.UseVisualStyleBackColor = True
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(17, 56)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(45, 13)
        Me.Label52.TabIndex = 44
        Me.Label52.Text = "Tempo"
        '
        'nudTEMPOR1
        '
        Me.nudTEMPOR1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudTEMPOR1.Location = New System.Drawing.Point(78, 48)
        Me.nudTEMPOR1.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudTEMPOR1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTEMPOR1.Name = "nudTEMPOR1"
        Me.nudTEMPOR1.Size = New System.Drawing.Size(65, 21)
        Me.nudTEMPOR1.TabIndex = 1
        Me.nudTEMPOR1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboRELE1
        '
        Me.cboRELE1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRELE1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboRELE1.FormattingEnabled = True
        Me.cboRELE1.Location = New System.Drawing.Point(15, 15)
        Me.cboRELE1.Name = "cboRELE1"
        Me.cboRELE1.Size = New System.Drawing.Size(174, 21)
        Me.cboRELE1.TabIndex = 0
        '
        'tbpRELE2
        '
        Me.tbpRELE2.Controls.Add(Me.Label53)
        Me.tbpRELE2.Controls.Add(Me.nudTEMPOR2)
        Me.tbpRELE2.Controls.Add(Me.cboRELE2)
        Me.tbpRELE2.Location = New System.Drawing.Point(4, 22)
        Me.tbpRELE2.Name = "tbpRELE2"
        Me.tbpRELE2.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRELE2.Size = New System.Drawing.Size(233, 86)
        Me.tbpRELE2.TabIndex = 1
        Me.tbpRELE2.Text = "Rele 2"
        Me.tbpRELE2.UseVisualStyleBackColor = True
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(17, 56)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(45, 13)
        Me.Label53.TabIndex = 46
        Me.Label53.Text = "Tempo"
        '
        'nudTEMPOR2
        '
        Me.nudTEMPOR2.Enabled = False
        Me.nudTEMPOR2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudTEMPOR2.Location = New System.Drawing.Point(78, 48)
        Me.nudTEMPOR2.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudTEMPOR2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTEMPOR2.Name = "nudTEMPOR2"
        Me.nudTEMPOR2.Size = New System.Drawing.Size(65, 21)
        Me.nudTEMPOR2.TabIndex = 1
        Me.nudTEMPOR2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboRELE2
        '
        Me.cboRELE2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRELE2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboRELE2.FormattingEnabled = True
        Me.cboRELE2.Location = New System.Drawing.Point(15, 15)
        Me.cboRELE2.Name = "cboRELE2"
        Me.cboRELE2.Size = New System.Drawing.Size(174, 21)
        Me.cboRELE2.TabIndex = 0
        '
        'tbpRELE3
        '
        Me.tbpRELE3.Controls.Add(Me.Label54)
        Me.tbpRELE3.Controls.Add(Me.nudTEMPOR3)
        Me.tbpRELE3.Controls.Add(Me.cboRELE3)
        Me.tbpRELE3.Location = New System.Drawing.Point(4, 22)
        Me.tbpRELE3.Name = "tbpRELE3"
        Me.tbpRELE3.Size = New System.Drawing.Size(233, 86)
        Me.tbpRELE3.TabIndex = 2
        Me.tbpRELE3.Text = "Rele 3"
        Me.tbpRELE3.UseVisualStyleBackColor = True
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(17, 56)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(45, 13)
        Me.Label54.TabIndex = 51
        Me.Label54.Text = "Tempo"
        '
        'nudTEMPOR3
        '
        Me.nudTEMPOR3.Enabled = False
        Me.nudTEMPOR3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudTEMPOR3.Location = New System.Drawing.Point(78, 48)
        Me.nudTEMPOR3.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudTEMPOR3.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTEMPOR3.Name = "nudTEMPOR3"
        Me.nudTEMPOR3.Size = New System.Drawing.Size(65, 21)
        Me.nudTEMPOR3.TabIndex = 1
        Me.nudTEMPOR3.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboRELE3
        '
        Me.cboRELE3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRELE3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboRELE3.FormattingEnabled = True
        Me.cboRELE3.Location = New System.Drawing.Point(15, 15)
        Me.cboRELE3.Name = "cboRELE3"
        Me.cboRELE3.Size = New System.Drawing.Size(174, 21)
        Me.cboRELE3.TabIndex = 0
        '
        'tabBIOMETRIA
        '
        Me.tabBIOMETRIA.Controls.Add(Me.btnBIO_PADRAO)
        Me.tabBIOMETRIA.Controls.Add(Me.Label21)
        Me.tabBIOMETRIA.Controls.Add(Me.radBIO_INTERNO)
        Me.tabBIOMETRIA.Controls.Add(Me.radBIO_EXTERNO)
        Me.tabBIOMETRIA.Controls.Add(Me.Label28)
        Me.tabBIOMETRIA.Controls.Add(Me.Label27)
        Me.tabBIOMETRIA.Controls.Add(Me.chkBIO_1N)
        Me.tabBIOMETRIA.Controls.Add(Me.chkBIO_AUTO_ON)
        Me.tabBIOMETRIA.Controls.Add(Me.lblBIO_MIN_QUALIDADE)
        Me.tabBIOMETRIA.Controls.Add(Me.Label26)
        Me.tabBIOMETRIA.Controls.Add(Me.trkBIO_MIN_QUALIDADE)
        Me.tabBIOMETRIA.Controls.Add(Me.lblBIO_QUALIDADE)
        Me.tabBIOMETRIA.Controls.Add(Me.Label24)
        Me.tabBIOMETRIA.Controls.Add(Me.trkBIO_QUALIDADE)
        Me.tabBIOMETRIA.Controls.Add(Me.lblBIO_SEGURANCA)
        Me.tabBIOMETRIA.Controls.Add(Me.Label19)
        Me.tabBIOMETRIA.Controls.Add(Me.trkBIO_SEGURANCA)
        Me.tabBIOMETRIA.Controls.Add(Me.lblBIO_SENSIBILIDADE)
        Me.tabBIOMETRIA.Controls.Add(Me.Label32)
        Me.tabBIOMETRIA.Controls.Add(Me.trkBIO_SENSIBILIDADE)
        Me.tabBIOMETRIA.Location = New System.Drawing.Point(4, 22)
        Me.tabBIOMETRIA.Name = "tabBIOMETRIA"
        Me.tabBIOMETRIA.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBIOMETRIA.Size = New System.Drawing.Size(629, 473)
        Me.tabBIOMETRIA.TabIndex = 2
        Me.tabBIOMETRIA.Text = "Biometria"
        Me.tabBIOMETRIA.UseVisualStyleBackColor = True
        '
        'btnBIO_PADRAO
        '
        Me.btnBIO_PADRAO.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBIO_PADRAO.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBIO_PADRAO.Location = New System.Drawing.Point(316, 211)
        Me.btnBIO_PADRAO.Name = "btnBIO_PADRAO"
        Me.btnBIO_PADRAO.Size = New System.Drawing.Size(109, 20)
        Me.btnBIO_PADRAO.TabIndex = 13
        Me.btnBIO_PADRAO.Text = "Mostrar Padrão"
        Me.btnBIO_PADRAO.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(23, 333)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(50, 13)
        Me.Label21.TabIndex = 17
        Me.Label21.Text = "Outras"
        '
        'radBIO_INTERNO
        '
        Me.radBIO_INTERNO.AutoSize = True
        Me.radBIO_INTERNO.Location = New System.Drawing.Point(280, 286)
        Me.radBIO_INTERNO.Name = "radBIO_INTERNO"
        Me.radBIO_INTERNO.Size = New System.Drawing.Size(125, 17)
        Me.radBIO_INTERNO.TabIndex = 16
        Me.radBIO_INTERNO.Text = "Ambiente Interno"
        Me.radBIO_INTERNO.UseVisualStyleBackColor = True
        '
        'radBIO_EXTERNO
        '
        Me.radBIO_EXTERNO.AutoSize = True
        Me.radBIO_EXTERNO.Checked = True
        Me.radBIO_EXTERNO.Location = New System.Drawing.Point(38, 286)
        Me.radBIO_EXTERNO.Name = "radBIO_EXTERNO"
        Me.radBIO_EXTERNO.Size = New System.Drawing.Size(127, 17)
        Me.radBIO_EXTERNO.TabIndex = 15
        Me.radBIO_EXTERNO.TabStop = True
        Me.radBIO_EXTERNO.Text = "Ambiente Externo"
        Me.radBIO_EXTERNO.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(23, 258)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(187, 13)
        Me.Label28.TabIndex = 14
        Me.Label28.Text = "Condições de Luminosidade"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(23, 26)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(147, 13)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "Captura e Verificação"
        '
        'chkBIO_1N
        '
        Me.chkBIO_1N.AutoSize = True
        Me.chkBIO_1N.Checked = True
        Me.chkBIO_1N.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBIO_1N.Location = New System.Drawing.Point(38, 360)
        Me.chkBIO_1N.Name = "chkBIO_1N"
        Me.chkBIO_1N.Size = New System.Drawing.Size(97, 17)
        Me.chkBIO_1N.TabIndex = 18
        Me.chkBIO_1N.Text = "Habilitar 1:N"
        Me.chkBIO_1N.UseVisualStyleBackColor = True
        '
        'chkBIO_AUTO_ON
        '
        Me.chkBIO_AUTO_ON.AutoSize = True
        Me.chkBIO_AUTO_ON.Location = New System.Drawing.Point(37, 383)
        Me.chkBIO_AUTO_ON.Name = "chkBIO_AUTO_ON"
        Me.chkBIO_AUTO_ON.Size = New System.Drawing.Size(123, 17)
        Me.chkBIO_AUTO_ON.TabIndex = 19
        Me.chkBIO_AUTO_ON.Text = "Habilitar Auto On"
        Me.chkBIO_AUTO_ON.UseVisualStyleBackColor = True
        '
        'lblBIO_MIN_QUALIDADE
        '
        Me.lblBIO_MIN_QUALIDADE.AutoSize = True
        Me.lblBIO_MIN_QUALIDADE.Location = New System.Drawing.Point(277, 160)
        Me.lblBIO_MIN_QUALIDADE.Name = "lblBIO_MIN_QUALIDADE"
        Me.lblBIO_MIN_QUALIDADE.Size = New System.Drawing.Size(21, 13)
        Me.lblBIO_MIN_QUALIDADE.TabIndex = 11
        Me.lblBIO_MIN_QUALIDADE.Text = "70"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(35, 160)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(194, 13)
        Me.Label26.TabIndex = 10
        Me.Label26.Text = "Qualidade Mínima para Cadastro"
        '
        'trkBIO_MIN_QUALIDADE
        '
        Me.trkBIO_MIN_QUALIDADE.BackColor = System.Drawing.Color.White
        Me.trkBIO_MIN_QUALIDADE.Location = New System.Drawing.Point(316, 160)
        Me.trkBIO_MIN_QUALIDADE.Maximum = 100
        Me.trkBIO_MIN_QUALIDADE.Name = "trkBIO_MIN_QUALIDADE"
        Me.trkBIO_MIN_QUALIDADE.Size = New System.Drawing.Size(164, 45)
        Me.trkBIO_MIN_QUALIDADE.TabIndex = 12
        Me.trkBIO_MIN_QUALIDADE.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkBIO_MIN_QUALIDADE.Value = 70
        '
        'lblBIO_QUALIDADE
        '
        Me.lblBIO_QUALIDADE.AutoSize = True
        Me.lblBIO_QUALIDADE.Location = New System.Drawing.Point(277, 128)
        Me.lblBIO_QUALIDADE.Name = "lblBIO_QUALIDADE"
        Me.lblBIO_QUALIDADE.Size = New System.Drawing.Size(21, 13)
        Me.lblBIO_QUALIDADE.TabIndex = 8
        Me.lblBIO_QUALIDADE.Text = "49"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(35, 128)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(134, 13)
        Me.Label24.TabIndex = 7
        Me.Label24.Text = "Qualidade da Imagem"
        '
        'trkBIO_QUALIDADE
        '
        Me.trkBIO_QUALIDADE.BackColor = System.Drawing.Color.White
        Me.trkBIO_QUALIDADE.Location = New System.Drawing.Point(316, 128)
        Me.trkBIO_QUALIDADE.Maximum = 51
        Me.trkBIO_QUALIDADE.Minimum = 48
        Me.trkBIO_QUALIDADE.Name = "trkBIO_QUALIDADE"
        Me.trkBIO_QUALIDADE.Size = New System.Drawing.Size(164, 45)
        Me.trkBIO_QUALIDADE.TabIndex = 9
        Me.trkBIO_QUALIDADE.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkBIO_QUALIDADE.Value = 49
        '
        'lblBIO_SEGURANCA
        '
        Me.lblBIO_SEGURANCA.AutoSize = True
        Me.lblBIO_SEGURANCA.Location = New System.Drawing.Point(277, 96)
        Me.lblBIO_SEGURANCA.Name = "lblBIO_SEGURANCA"
        Me.lblBIO_SEGURANCA.Size = New System.Drawing.Size(21, 13)
        Me.lblBIO_SEGURANCA.TabIndex = 5
        Me.lblBIO_SEGURANCA.Text = "54"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(35, 96)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(152, 13)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Segurança da Verificação"
        '
        'trkBIO_SEGURANCA
        '
        Me.trkBIO_SEGURANCA.BackColor = System.Drawing.Color.White
        Me.trkBIO_SEGURANCA.Location = New System.Drawing.Point(316, 96)
        Me.trkBIO_SEGURANCA.Maximum = 82
        Me.trkBIO_SEGURANCA.Minimum = 48
        Me.trkBIO_SEGURANCA.Name = "trkBIO_SEGURANCA"
        Me.trkBIO_SEGURANCA.Size = New System.Drawing.Size(164, 45)
        Me.trkBIO_SEGURANCA.TabIndex = 6
        Me.trkBIO_SEGURANCA.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkBIO_SEGURANCA.Value = 54
        '
        'lblBIO_SENSIBILIDADE
        '
        Me.lblBIO_SENSIBILIDADE.AutoSize = True
        Me.lblBIO_SENSIBILIDADE.Location = New System.Drawing.Point(277, 64)
        Me.lblBIO_SENSIBILIDADE.Name = "lblBIO_SENSIBILIDADE"
        Me.lblBIO_SENSIBILIDADE.Size = New System.Drawing.Size(21, 13)
        Me.lblBIO_SENSIBILIDADE.TabIndex = 2
        Me.lblBIO_SENSIBILIDADE.Text = "55"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(35, 64)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(82, 13)
        Me.Label32.TabIndex = 1
        Me.Label32.Text = "Sensibilidade"
        '
        'trkBIO_SENSIBILIDADE
        '
        Me.trkBIO_SENSIBILIDADE.BackColor = System.Drawing.Color.White
        Me.trkBIO_SENSIBILIDADE.Location = New System.Drawing.Point(316, 64)
        Me.trkBIO_SENSIBILIDADE.Maximum = 55
        Me.trkBIO_SENSIBILIDADE.Minimum = 48
        Me.trkBIO_SENSIBILIDADE.Name = "trkBIO_SENSIBILIDADE"
        Me.trkBIO_SENSIBILIDADE.Size = New System.Drawing.Size(164, 45)
        Me.trkBIO_SENSIBILIDADE.TabIndex = 3
        Me.trkBIO_SENSIBILIDADE.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkBIO_SENSIBILIDADE.Value = 55
        '
        'tabACESSO
        '
        Me.tabACESSO.Controls.Add(Me.lblTIMEOUTON)
        Me.tabACESSO.Controls.Add(Me.Label48)
        Me.tabACESSO.Controls.Add(Me.Label36)
        Me.tabACESSO.Controls.Add(Me.Label33)
        Me.tabACESSO.Controls.Add(Me.chkCONTROLAR_VALIDADE)
        Me.tabACESSO.Controls.Add(Me.chkCONTROLAR_HORARIOS)
        Me.tabACESSO.Controls.Add(Me.chkMASTER)
        Me.tabACESSO.Controls.Add(Me.cboGERENCIAMENTO_ACESSO)
        Me.tabACESSO.Controls.Add(Me.Label3)
        Me.tabACESSO.Controls.Add(Me.Label2)
        Me.tabACESSO.Controls.Add(Me.chkHABILITAR_PASS)
        Me.tabACESSO.Controls.Add(Me.chkDIRECAO_PASS)
        Me.tabACESSO.Controls.Add(Me.nudTEMPO_PASS)
        Me.tabACESSO.Controls.Add(Me.Label44)
        Me.tabACESSO.Controls.Add(Me.Label45)
        Me.tabACESSO.Controls.Add(Me.nudLATENCIA)
        Me.tabACESSO.Controls.Add(Me.Label43)
        Me.tabACESSO.Controls.Add(Me.nudTIMEOUT_ONLINE)
        Me.tabACESSO.Controls.Add(Me.Label42)
        Me.tabACESSO.Controls.Add(Me.chkREPORTA_OFFLINE)
        Me.tabACESSO.Controls.Add(Me.cboTIPO_GRAVACAO)
        Me.tabACESSO.Controls.Add(Me.Label41)
        Me.tabACESSO.Controls.Add(Me.Label34)
        Me.tabACESSO.Controls.Add(Me.cboMODO)
        Me.tabACESSO.Controls.Add(Me.lblMODO)
        Me.tabACESSO.Location = New System.Drawing.Point(4, 22)
        Me.tabACESSO.Name = "tabACESSO"
        Me.tabACESSO.Padding = New System.Windows.Forms.Padding(3)
        Me.tabACESSO.Size = New System.Drawing.Size(629, 473)
        Me.tabACESSO.TabIndex = 6
        Me.tabACESSO.Text = "Acesso"
        Me.tabACESSO.UseVisualStyleBackColor = True
        '
        'lblTIMEOUTON
        '
        Me.lblTIMEOUTON.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.lblTIMEOUTON.BackColor = System.Drawing.SystemColors.Info
        Me.lblTIMEOUTON.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTIMEOUTON.Location = New System.Drawing.Point(420, 237)
        Me.lblTIMEOUTON.Name = "lblTIMEOUTON"
        Me.lblTIMEOUTON.Size = New System.Drawing.Size(144, 75)
        Me.lblTIMEOUTON.TabIndex = 119
        Me.lblTIMEOUTON.Text = "Não é recomendado utilizar timeout online com valor menor que 2 segundos"
        Me.lblTIMEOUTON.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTIMEOUTON.Visible = False
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label48.Location = New System.Drawing.Point(327, 387)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(52, 13)
        Me.Label48.TabIndex = 100
        Me.Label48.Text = "minutos"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label36.Location = New System.Drawing.Point(327, 288)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(61, 13)
        Me.Label36.TabIndex = 99
        Me.Label36.Text = "segundos"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label33.Location = New System.Drawing.Point(327, 261)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(87, 13)
        Me.Label33.TabIndex = 98
        Me.Label33.Text = "milissegundos"
        '
        'chkCONTROLAR_VALIDADE
        '
        Me.chkCONTROLAR_VALIDADE.AutoSize = True
        Me.chkCONTROLAR_VALIDADE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkCONTROLAR_VALIDADE.Location = New System.Drawing.Point(257, 116)
        Me.chkCONTROLAR_VALIDADE.Name = "chkCONTROLAR_VALIDADE"
        Me.chkCONTROLAR_VALIDADE.Size = New System.Drawing.Size(132, 17)
        Me.chkCONTROLAR_VALIDADE.TabIndex = 3
        Me.chkCONTROLAR_VALIDADE.Text = "Controlar validade"
        Me.chkCONTROLAR_VALIDADE.UseVisualStyleBackColor = True
        '
        'chkCONTROLAR_HORARIOS
        '
        Me.chkCONTROLAR_HORARIOS.AutoSize = True
        Me.chkCONTROLAR_HORARIOS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkCONTROLAR_HORARIOS.Location = New System.Drawing.Point(257, 93)
        Me.chkCONTROLAR_HORARIOS.Name = "chkCONTROLAR_HORARIOS"
        Me.chkCONTROLAR_HORARIOS.Size = New System.Drawing.Size(131, 17)
        Me.chkCONTROLAR_HORARIOS.TabIndex = 2
        Me.chkCONTROLAR_HORARIOS.Text = "Controlar horários"
        Me.chkCONTROLAR_HORARIOS.UseVisualStyleBackColor = True
        '
        'chkMASTER
        '
        Me.chkMASTER.AutoSize = True
        Me.chkMASTER.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkMASTER.Location = New System.Drawing.Point(257, 70)
        Me.chkMASTER.Name = "chkMASTER"
        Me.chkMASTER.Size = New System.Drawing.Size(104, 17)
        Me.chkMASTER.TabIndex = 1
        Me.chkMASTER.Text = "Ativar master"
        Me.chkMASTER.UseVisualStyleBackColor = True
        '
        'cboGERENCIAMENTO_ACESSO
        '
        Me.cboGERENCIAMENTO_ACESSO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGERENCIAMENTO_ACESSO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboGERENCIAMENTO_ACESSO.FormattingEnabled = True
        Me.cboGERENCIAMENTO_ACESSO.Location = New System.Drawing.Point(257, 40)
        Me.cboGERENCIAMENTO_ACESSO.Name = "cboGERENCIAMENTO_ACESSO"
        Me.cboGERENCIAMENTO_ACESSO.Size = New System.Drawing.Size(181, 21)
        Me.cboGERENCIAMENTO_ACESSO.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(36, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(148, 13)
        Me.Label3.TabIndex = 93
        Me.Label3.Text = "Gerencimento de acesso"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(22, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 92
        Me.Label2.Text = "Acesso"
        '
        'chkHABILITAR_PASS
        '
        Me.chkHABILITAR_PASS.AutoSize = True
        Me.chkHABILITAR_PASS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkHABILITAR_PASS.Location = New System.Drawing.Point(39, 357)
        Me.chkHABILITAR_PASS.Name = "chkHABILITAR_PASS"
        Me.chkHABILITAR_PASS.Size = New System.Drawing.Size(130, 17)
        Me.chkHABILITAR_PASS.TabIndex = 9
        Me.chkHABILITAR_PASS.Text = "Habilitar passback"
        Me.chkHABILITAR_PASS.UseVisualStyleBackColor = True
        '
        'chkDIRECAO_PASS
        '
        Me.chkDIRECAO_PASS.AutoSize = True
        Me.chkDIRECAO_PASS.Enabled = False
        Me.chkDIRECAO_PASS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkDIRECAO_PASS.Location = New System.Drawing.Point(257, 406)
        Me.chkDIRECAO_PASS.Name = "chkDIRECAO_PASS"
        Me.chkDIRECAO_PASS.Size = New System.Drawing.Size(145, 17)
        Me.chkDIRECAO_PASS.TabIndex = 11
        Me.chkDIRECAO_PASS.Text = "Direção de passback"
        Me.chkDIRECAO_PASS.UseVisualStyleBackColor = True
        '
        'nudTEMPO_PASS
        '
        Me.nudTEMPO_PASS.Enabled = False
        Me.nudTEMPO_PASS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudTEMPO_PASS.Location = New System.Drawing.Point(257, 379)
        Me.nudTEMPO_PASS.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.nudTEMPO_PASS.Name = "nudTEMPO_PASS"
        Me.nudTEMPO_PASS.Size = New System.Drawing.Size(64, 21)
        Me.nudTEMPO_PASS.TabIndex = 10
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label44.Location = New System.Drawing.Point(36, 387)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(120, 13)
        Me.Label44.TabIndex = 89
        Me.Label44.Text = "Tempo de passback"
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label45.Location = New System.Drawing.Point(22, 329)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(74, 13)
        Me.Label45.TabIndex = 86
        Me.Label45.Text = "Reentrada"
        '
        'nudLATENCIA
        '
        Me.nudLATENCIA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudLATENCIA.Location = New System.Drawing.Point(257, 280)
        Me.nudLATENCIA.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.nudLATENCIA.Name = "nudLATENCIA"
        Me.nudLATENCIA.Size = New System.Drawing.Size(64, 21)
        Me.nudLATENCIA.TabIndex = 8
        Me.nudLATENCIA.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label43.Location = New System.Drawing.Point(36, 288)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(95, 13)
        Me.Label43.TabIndex = 85
        Me.Label43.Text = "Latência Offline"
        '
        'nudTIMEOUT_ONLINE
        '
        Me.nudTIMEOUT_ONLINE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.nudTIMEOUT_ONLINE.Location = New System.Drawing.Point(257, 253)
        Me.nudTIMEOUT_ONLINE.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudTIMEOUT_ONLINE.Name = "nudTIMEOUT_ONLINE"
        Me.nudTIMEOUT_ONLINE.Size = New System.Drawing.Size(64, 21)
        Me.nudTIMEOUT_ONLINE.TabIndex = 7
        Me.nudTIMEOUT_ONLINE.Value = New Decimal(New Integer() {3000, 0, 0, 0})
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label42.Location = New System.Drawing.Point(36, 261)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(93, 13)
        Me.Label42.TabIndex = 83
        Me.Label42.Text = "Timeout Online"
        '
        'chkREPORTA_OFFLINE
        '
        Me.chkREPORTA_OFFLINE.AutoSize = True
        Me.chkREPORTA_OFFLINE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.chkREPORTA_OFFLINE.Location = New System.Drawing.Point(257, 227)
        Me.chkREPORTA_OFFLINE.Name = "chkREPORTA_OFFLINE"
        Me.chkREPORTA_OFFLINE.Size = New System.Drawing.Size(112, 17)
        Me.chkREPORTA_OFFLINE.TabIndex = 6
        Me.chkREPORTA_OFFLINE.Text = "Reporta Offline"
        Me.chkREPORTA_OFFLINE.UseVisualStyleBackColor = True
        Me.chkREPORTA_OFFLINE.Visible = False
        '
        'cboTIPO_GRAVACAO
        '
        Me.cboTIPO_GRAVACAO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTIPO_GRAVACAO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboTIPO_GRAVACAO.FormattingEnabled = True
        Me.cboTIPO_GRAVACAO.Location = New System.Drawing.Point(257, 198)
        Me.cboTIPO_GRAVACAO.Name = "cboTIPO_GRAVACAO"
        Me.cboTIPO_GRAVACAO.Size = New System.Drawing.Size(181, 21)
        Me.cboTIPO_GRAVACAO.TabIndex = 5
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label41.Location = New System.Drawing.Point(36, 206)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(108, 13)
        Me.Label41.TabIndex = 32
        Me.Label41.Text = "Tipo de Gravação"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label34.Location = New System.Drawing.Point(22, 151)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(93, 13)
        Me.Label34.TabIndex = 31
        Me.Label34.Text = "Comunicação"
        '
        'cboMODO
        '
        Me.cboMODO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMODO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMODO.FormattingEnabled = True
        Me.cboMODO.Location = New System.Drawing.Point(257, 171)
        Me.cboMODO.Name = "cboMODO"
        Me.cboMODO.Size = New System.Drawing.Size(181, 21)
        Me.cboMODO.TabIndex = 4
        '
        'lblMODO
        '
        Me.lblMODO.AutoSize = True
        Me.lblMODO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.lblMODO.Location = New System.Drawing.Point(36, 179)
        Me.lblMODO.Name = "lblMODO"
        Me.lblMODO.Size = New System.Drawing.Size(136, 13)
        Me.lblMODO.TabIndex = 29
        Me.lblMODO.Text = "Modo de Comunicação"
        '
        'tabSTATUS
        '
        Me.tabSTATUS.Controls.Add(Me.btnRECEBER_STATUS)
        Me.tabSTATUS.Controls.Add(Me.dgvGRADE)
        Me.tabSTATUS.Location = New System.Drawing.Point(4, 22)
        Me.tabSTATUS.Name = "tabSTATUS"
        Me.tabSTATUS.Size = New System.Drawing.Size(629, 473)
        Me.tabSTATUS.TabIndex = 7
        Me.tabSTATUS.Text = "Status"
        Me.tabSTATUS.UseVisualStyleBackColor = True
        '
        'btnRECEBER_STATUS
        '
        Me.btnRECEBER_STATUS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRECEBER_STATUS.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRECEBER_STATUS.Location = New System.Drawing.Point(19, 374)
        Me.btnRECEBER_STATUS.Name = "btnRECEBER_STATUS"
        Me.btnRECEBER_STATUS.Size = New System.Drawing.Size(84, 20)
        Me.btnRECEBER_STATUS.TabIndex = 40
        Me.btnRECEBER_STATUS.Text = "Receber"
        Me.btnRECEBER_STATUS.UseVisualStyleBackColor = True
        '
        'dgvGRADE
        '
        Me.dgvGRADE.AllowUserToAddRows = False
        Me.dgvGRADE.AllowUserToDeleteRows = False
        Me.dgvGRADE.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvGRADE.BackgroundColor = System.Drawing.Color.White
        Me.dgvGRADE.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvGRADE.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Navy
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvGRADE.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvGRADE.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvGRADE.Cursor = System.Windows.Forms.Cursors.Default
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(201, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(231, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvGRADE.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvGRADE.GridColor = System.Drawing.Color.FromArgb(CType(CType(201, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.dgvGRADE.Location = New System.Drawing.Point(19, 32)
        Me.dgvGRADE.Name = "dgvGRADE"
        Me.dgvGRADE.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvGRADE.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvGRADE.RowHeadersVisible = False
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.dgvGRADE.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvGRADE.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvGRADE.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.dgvGRADE.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvGRADE.Size = New System.Drawing.Size(513, 336)
        Me.dgvGRADE.TabIndex = 1
        '
        'tabMENSAGENS
        '
        Me.tabMENSAGENS.Controls.Add(Me.btnMSG_ENVIAR)
        Me.tabMENSAGENS.Controls.Add(Me.btnMSG_RECEBER)
        Me.tabMENSAGENS.Controls.Add(Me.TabControl1)
        Me.tabMENSAGENS.Location = New System.Drawing.Point(4, 22)
        Me.tabMENSAGENS.Name = "tabMENSAGENS"
        Me.tabMENSAGENS.Size = New System.Drawing.Size(629, 473)
        Me.tabMENSAGENS.TabIndex = 8
        Me.tabMENSAGENS.Text = "Mensagens"
        Me.tabMENSAGENS.UseVisualStyleBackColor = True
        '
        'btnMSG_ENVIAR
        '
        Me.btnMSG_ENVIAR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMSG_ENVIAR.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMSG_ENVIAR.Location = New System.Drawing.Point(358, 278)
        Me.btnMSG_ENVIAR.Name = "btnMSG_ENVIAR"
        Me.btnMSG_ENVIAR.Size = New System.Drawing.Size(84, 20)
        Me.btnMSG_ENVIAR.TabIndex = 9
        Me.btnMSG_ENVIAR.Text = "Enviar"
        Me.btnMSG_ENVIAR.UseVisualStyleBackColor = True
        '
        'btnMSG_RECEBER
        '
        Me.btnMSG_RECEBER.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMSG_RECEBER.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMSG_RECEBER.Location = New System.Drawing.Point(448, 278)
        Me.btnMSG_RECEBER.Name = "btnMSG_RECEBER"
        Me.btnMSG_RECEBER.Size = New System.Drawing.Size(84, 20)
        Me.btnMSG_RECEBER.TabIndex = 10
        Me.btnMSG_RECEBER.Text = "Receber"
        Me.btnMSG_RECEBER.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tbpENTRADA)
        Me.TabControl1.Controls.Add(Me.tbpSAIDA)
        Me.TabControl1.Location = New System.Drawing.Point(19, 42)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(513, 219)
        Me.TabControl1.TabIndex = 8
        '
        'tbpENTRADA
        '
        Me.tbpENTRADA.Controls.Add(Me.txtMEN_ENT_L2)
        Me.tbpENTRADA.Controls.Add(Me.txtMEN_ENT_L1)
        Me.tbpENTRADA.Controls.Add(Me.cboMEN_ENT_L2)
        Me.tbpENTRADA.Controls.Add(Me.Label51)
        Me.tbpENTRADA.Controls.Add(Me.cboMEN_ENT_L1)
        Me.tbpENTRADA.Controls.Add(Me.Label55)
        Me.tbpENTRADA.Controls.Add(Me.PictureBox17)
        Me.tbpENTRADA.Location = New System.Drawing.Point(4, 22)
        Me.tbpENTRADA.Name = "tbpENTRADA"
        Me.tbpENTRADA.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpENTRADA.Size = New System.Drawing.Size(505, 193)
        Me.tbpENTRADA.TabIndex = 1
        Me.tbpENTRADA.Text = "Entrada"
        Me.tbpENTRADA.UseVisualStyleBackColor = True
        '
        'txtMEN_ENT_L2
        '
        Me.txtMEN_ENT_L2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMEN_ENT_L2.Location = New System.Drawing.Point(306, 99)
        Me.txtMEN_ENT_L2.MaxLength = 16
        Me.txtMEN_ENT_L2.Name = "txtMEN_ENT_L2"
        Me.txtMEN_ENT_L2.Size = New System.Drawing.Size(176, 21)
        Me.txtMEN_ENT_L2.TabIndex = 48
        '
        'txtMEN_ENT_L1
        '
        Me.txtMEN_ENT_L1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMEN_ENT_L1.Location = New System.Drawing.Point(306, 72)
        Me.txtMEN_ENT_L1.MaxLength = 16
        Me.txtMEN_ENT_L1.Name = "txtMEN_ENT_L1"
        Me.txtMEN_ENT_L1.Size = New System.Drawing.Size(176, 21)
        Me.txtMEN_ENT_L1.TabIndex = 47
        '
        'cboMEN_ENT_L2
        '
        Me.cboMEN_ENT_L2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMEN_ENT_L2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMEN_ENT_L2.FormattingEnabled = True
        Me.cboMEN_ENT_L2.Location = New System.Drawing.Point(135, 99)
        Me.cboMEN_ENT_L2.Name = "cboMEN_ENT_L2"
        Me.cboMEN_ENT_L2.Size = New System.Drawing.Size(165, 21)
        Me.cboMEN_ENT_L2.TabIndex = 44
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label51.Location = New System.Drawing.Point(23, 107)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(88, 13)
        Me.Label51.TabIndex = 46
        Me.Label51.Text = "Segunda linha"
        '
        'cboMEN_ENT_L1
        '
        Me.cboMEN_ENT_L1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMEN_ENT_L1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMEN_ENT_L1.FormattingEnabled = True
        Me.cboMEN_ENT_L1.Location = New System.Drawing.Point(135, 72)
        Me.cboMEN_ENT_L1.Name = "cboMEN_ENT_L1"
        Me.cboMEN_ENT_L1.Size = New System.Drawing.Size(165, 21)
        Me.cboMEN_ENT_L1.TabIndex = 41
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label55.Location = New System.Drawing.Point(23, 80)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(86, 13)
        Me.Label55.TabIndex = 45
        Me.Label55.Text = "Primeira linha"
        '
        'PictureBox17
        '
        Me.PictureBox17.Image = My.Resources.Resources.iENTRADA
        Me.PictureBox17.Location = New System.Drawing.Point(6, 20)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(45, 33)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox17.TabIndex = 2
        Me.PictureBox17.TabStop = False
        '
        'tbpSAIDA
        '
        Me.tbpSAIDA.Controls.Add(Me.txtMEN_SAI_L2)
        Me.tbpSAIDA.Controls.Add(Me.txtMEN_SAI_L1)
        Me.tbpSAIDA.Controls.Add(Me.cboMEN_SAI_L2)
        Me.tbpSAIDA.Controls.Add(Me.Label56)
        Me.tbpSAIDA.Controls.Add(Me.cboMEN_SAI_L1)
        Me.tbpSAIDA.Controls.Add(Me.Label57)
        Me.tbpSAIDA.Controls.Add(Me.PictureBox19)
        Me.tbpSAIDA.Location = New System.Drawing.Point(4, 22)
        Me.tbpSAIDA.Name = "tbpSAIDA"
        Me.tbpSAIDA.Size = New System.Drawing.Size(505, 193)
        Me.tbpSAIDA.TabIndex = 2
        Me.tbpSAIDA.Text = "Saída"
        Me.tbpSAIDA.UseVisualStyleBackColor = True
        '
        'txtMEN_SAI_L2
        '
        Me.txtMEN_SAI_L2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMEN_SAI_L2.Location = New System.Drawing.Point(306, 99)
        Me.txtMEN_SAI_L2.MaxLength = 16
        Me.txtMEN_SAI_L2.Name = "txtMEN_SAI_L2"
        Me.txtMEN_SAI_L2.Size = New System.Drawing.Size(176, 21)
        Me.txtMEN_SAI_L2.TabIndex = 56
        '
        'txtMEN_SAI_L1
        '
        Me.txtMEN_SAI_L1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtMEN_SAI_L1.Location = New System.Drawing.Point(306, 72)
        Me.txtMEN_SAI_L1.MaxLength = 16
        Me.txtMEN_SAI_L1.Name = "txtMEN_SAI_L1"
        Me.txtMEN_SAI_L1.Size = New System.Drawing.Size(176, 21)
        Me.txtMEN_SAI_L1.TabIndex = 55
        '
        'cboMEN_SAI_L2
        '
        Me.cboMEN_SAI_L2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMEN_SAI_L2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMEN_SAI_L2.FormattingEnabled = True
        Me.cboMEN_SAI_L2.Location = New System.Drawing.Point(135, 99)
        Me.cboMEN_SAI_L2.Name = "cboMEN_SAI_L2"
        Me.cboMEN_SAI_L2.Size = New System.Drawing.Size(165, 21)
        Me.cboMEN_SAI_L2.TabIndex = 52
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label56.Location = New System.Drawing.Point(23, 107)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(88, 13)
        Me.Label56.TabIndex = 54
        Me.Label56.Text = "Segunda linha"
        '
        'cboMEN_SAI_L1
        '
        Me.cboMEN_SAI_L1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMEN_SAI_L1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.cboMEN_SAI_L1.FormattingEnabled = True
        Me.cboMEN_SAI_L1.Location = New System.Drawing.Point(135, 72)
        Me.cboMEN_SAI_L1.Name = "cboMEN_SAI_L1"
        Me.cboMEN_SAI_L1.Size = New System.Drawing.Size(165, 21)
        Me.cboMEN_SAI_L1.TabIndex = 51
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label57.Location = New System.Drawing.Point(23, 80)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(86, 13)
        Me.Label57.TabIndex = 53
        Me.Label57.Text = "Primeira linha"
        '
        'PictureBox19
        '
        Me.PictureBox19.Image = My.Resources.Resources.iSAIDA
        Me.PictureBox19.Location = New System.Drawing.Point(6, 20)
        Me.PictureBox19.Name = "PictureBox19"
        Me.PictureBox19.Size = New System.Drawing.Size(45, 33)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox19.TabIndex = 50
        Me.PictureBox19.TabStop = False
        '
        'tabINDICE
        '
        Me.tabINDICE.Controls.Add(Me.Label20)
        Me.tabINDICE.Controls.Add(Me.txtULTIMOINDICE)
        Me.tabINDICE.Location = New System.Drawing.Point(4, 22)
        Me.tabINDICE.Name = "tabINDICE"
        Me.tabINDICE.Padding = New System.Windows.Forms.Padding(3)
        Me.tabINDICE.Size = New System.Drawing.Size(629, 473)
        Me.tabINDICE.TabIndex = 9
        Me.tabINDICE.Text = "Índices"
        Me.tabINDICE.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label20.Location = New System.Drawing.Point(34, 31)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(209, 13)
        Me.Label20.TabIndex = 14
        Me.Label20.Text = "Último Índice de registro de acesso"
        '
        'txtULTIMOINDICE
        '
        Me.txtULTIMOINDICE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.txtULTIMOINDICE.Location = New System.Drawing.Point(249, 23)
        Me.txtULTIMOINDICE.MaxLength = 10
        Me.txtULTIMOINDICE.Name = "txtULTIMOINDICE"
        Me.txtULTIMOINDICE.Size = New System.Drawing.Size(149, 21)
        Me.txtULTIMOINDICE.TabIndex = 13
        '
        'pnlCOMUNICANDO
        '
        Me.pnlCOMUNICANDO.Controls.Add(Me.btnCANCELAR_OP)
        Me.pnlCOMUNICANDO.Controls.Add(Me.prbCOMUNICANDO)
        Me.pnlCOMUNICANDO.Controls.Add(Me.Label37)
        Me.pnlCOMUNICANDO.Location = New System.Drawing.Point(655, 350)
        Me.pnlCOMUNICANDO.Name = "pnlCOMUNICANDO"
        Me.pnlCOMUNICANDO.Size = New System.Drawing.Size(290, 124)
        Me.pnlCOMUNICANDO.TabIndex = 73
        Me.pnlCOMUNICANDO.Visible = False
        '
        'btnCANCELAR_OP
        '
        Me.btnCANCELAR_OP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCANCELAR_OP.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCANCELAR_OP.Location = New System.Drawing.Point(103, 88)
        Me.btnCANCELAR_OP.Name = "btnCANCELAR_OP"
        Me.btnCANCELAR_OP.Size = New System.Drawing.Size(84, 20)
        Me.btnCANCELAR_OP.TabIndex = 80
        Me.btnCANCELAR_OP.Text = "Cancelar"
        Me.btnCANCELAR_OP.UseVisualStyleBackColor = True
        '
        'prbCOMUNICANDO
        '
        Me.prbCOMUNICANDO.Location = New System.Drawing.Point(22, 56)
        Me.prbCOMUNICANDO.MarqueeAnimationSpeed = 40
        Me.prbCOMUNICANDO.Name = "prbCOMUNICANDO"
        Me.prbCOMUNICANDO.Size = New System.Drawing.Size(246, 21)
        Me.prbCOMUNICANDO.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbCOMUNICANDO.TabIndex = 79
        '
        'Label37
        '
        Me.Label37.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(3, 16)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(284, 29)
        Me.Label37.TabIndex = 78
        Me.Label37.Text = "Comunicando"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabVERAO
        '
        Me.tabVERAO.Controls.Add(Me.chkHORARIO_VERAO)
        Me.tabVERAO.Controls.Add(Me.Label59)
        Me.tabVERAO.Controls.Add(Me.btnVERAO_FIM)
        Me.tabVERAO.Controls.Add(Me.mskVERAO_FIM)
        Me.tabVERAO.Controls.Add(Me.Label60)
        Me.tabVERAO.Controls.Add(Me.btnVERAO_INI)
        Me.tabVERAO.Controls.Add(Me.mskVERAO_INI)
        Me.tabVERAO.Controls.Add(Me.Label61)
        Me.tabVERAO.Location = New System.Drawing.Point(4, 22)
        Me.tabVERAO.Name = "tabVERAO"
        Me.tabVERAO.Padding = New System.Windows.Forms.Padding(3)
        Me.tabVERAO.Size = New System.Drawing.Size(570, 448)
        Me.tabVERAO.TabIndex = 10
        Me.tabVERAO.Text = "Horário de Verão"
        Me.tabVERAO.UseVisualStyleBackColor = True
        '
        'chkHORARIO_VERAO
        '
        Me.chkHORARIO_VERAO.AutoSize = True
        Me.chkHORARIO_VERAO.Location = New System.Drawing.Point(44, 99)
        Me.chkHORARIO_VERAO.Name = "chkHORARIO_VERAO"
        Me.chkHORARIO_VERAO.Size = New System.Drawing.Size(144, 17)
        Me.chkHORARIO_VERAO.TabIndex = 131
        Me.chkHORARIO_VERAO.Text = "Habilitar horário de verão"
        Me.chkHORARIO_VERAO.UseVisualStyleBackColor = True
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(62, 163)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(121, 13)
        Me.Label59.TabIndex = 138
        Me.Label59.Text = "Fim do Horário de Verão"
        '
        'btnVERAO_FIM
        '
        Me.btnVERAO_FIM.BackColor = System.Drawing.Color.Transparent
        Me.btnVERAO_FIM.BackgroundImage = My.Resources.Resources.btCAL
        Me.btnVERAO_FIM.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnVERAO_FIM.Enabled = False
        Me.btnVERAO_FIM.FlatAppearance.BorderSize = 0
        Me.btnVERAO_FIM.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.btnVERAO_FIM.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btnVERAO_FIM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVERAO_FIM.Location = New System.Drawing.Point(336, 155)
        Me.btnVERAO_FIM.Name = "btnVERAO_FIM"
        Me.btnVERAO_FIM.Size = New System.Drawing.Size(21, 21)
        Me.btnVERAO_FIM.TabIndex = 137
        Me.btnVERAO_FIM.TabStop = False
        Me.btnVERAO_FIM.UseVisualStyleBackColor = False
        '
        'mskVERAO_FIM
        '
        Me.mskVERAO_FIM.Enabled = False
        Me.mskVERAO_FIM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.mskVERAO_FIM.Location = New System.Drawing.Point(254, 155)
        Me.mskVERAO_FIM.Mask = "##/##/####"
        Me.mskVERAO_FIM.Name = "mskVERAO_FIM"
        Me.mskVERAO_FIM.Size = New System.Drawing.Size(76, 20)
        Me.mskVERAO_FIM.TabIndex = 133
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(62, 136)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(132, 13)
        Me.Label60.TabIndex = 136
        Me.Label60.Text = "Início do Horário de Verão"
        '
        'btnVERAO_INI
        '
        Me.btnVERAO_INI.BackColor = System.Drawing.Color.Transparent
        Me.btnVERAO_INI.BackgroundImage = My.Resources.Resources.btCAL
        Me.btnVERAO_INI.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnVERAO_INI.Enabled = False
        Me.btnVERAO_INI.FlatAppearance.BorderSize = 0
        Me.btnVERAO_INI.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.btnVERAO_INI.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btnVERAO_INI.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVERAO_INI.Location = New System.Drawing.Point(336, 128)
        Me.btnVERAO_INI.Name = "btnVERAO_INI"
        Me.btnVERAO_INI.Size = New System.Drawing.Size(21, 21)
        Me.btnVERAO_INI.TabIndex = 135
        Me.btnVERAO_INI.TabStop = False
        Me.btnVERAO_INI.UseVisualStyleBackColor = False
        '
        'mskVERAO_INI
        '
        Me.mskVERAO_INI.Enabled = False
        Me.mskVERAO_INI.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.mskVERAO_INI.Location = New System.Drawing.Point(254, 128)
        Me.mskVERAO_INI.Mask = "##/##/####"
        Me.mskVERAO_INI.Name = "mskVERAO_INI"
        Me.mskVERAO_INI.Size = New System.Drawing.Size(76, 20)
        Me.mskVERAO_INI.TabIndex = 132
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label61.Location = New System.Drawing.Point(21, 64)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(118, 13)
        Me.Label61.TabIndex = 134
        Me.Label61.Text = "Horário de Verão"
        '
        'pnlAVISO_PRIMEIRA_VEZ
        '
        Me.pnlAVISO_PRIMEIRA_VEZ.Controls.Add(Me.btnFECHAR_AVISO_PRIMEIRA_VEZ)
        Me.pnlAVISO_PRIMEIRA_VEZ.Controls.Add(Me.SecPANEL1)
        Me.pnlAVISO_PRIMEIRA_VEZ.Location = New System.Drawing.Point(651, 38)
        Me.pnlAVISO_PRIMEIRA_VEZ.Name = "pnlAVISO_PRIMEIRA_VEZ"
        Me.pnlAVISO_PRIMEIRA_VEZ.Size = New System.Drawing.Size(328, 211)
        Me.pnlAVISO_PRIMEIRA_VEZ.TabIndex = 74
        Me.pnlAVISO_PRIMEIRA_VEZ.Visible = False
        '
        'btnFECHAR_AVISO_PRIMEIRA_VEZ
        '
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Location = New System.Drawing.Point(232, 180)
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Name = "btnFECHAR_AVISO_PRIMEIRA_VEZ"
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Size = New System.Drawing.Size(84, 20)
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.TabIndex = 63
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.Text = "Fechar"
        Me.btnFECHAR_AVISO_PRIMEIRA_VEZ.UseVisualStyleBackColor = True
        '
        'SecPANEL1
        '
        Me.SecPANEL1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SecPANEL1.BackColor = System.Drawing.Color.White
        Me.SecPANEL1.Controls.Add(Me.Label58)
        Me.SecPANEL1.Controls.Add(Me.Label40)
        Me.SecPANEL1.Controls.Add(Me.Label39)
        Me.SecPANEL1.Controls.Add(Me.PictureBox2)
        Me.SecPANEL1.Location = New System.Drawing.Point(12, 13)
        Me.SecPANEL1.Name = "SecPANEL1"
        Me.SecPANEL1.Size = New System.Drawing.Size(304, 160)
        Me.SecPANEL1.TabIndex = 62
        '
        'Label58
        '
        Me.Label58.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label58.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label58.Location = New System.Drawing.Point(12, 100)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(278, 48)
        Me.Label58.TabIndex = 16
        Me.Label58.Text = "É recomendado que você clique no botão Receber para sincronizar as configurações " & _
            "já existentes no equipamento."
        '
        'Label40
        '
        Me.Label40.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label40.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label40.Location = New System.Drawing.Point(12, 60)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(278, 38)
        Me.Label40.TabIndex = 12
        Me.Label40.Text = "Esta é a primeira vez que você vai configurar este equipamento."
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.Label39.Location = New System.Drawing.Point(53, 27)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(103, 18)
        Me.Label39.TabIndex = 15
        Me.Label39.Text = "Importante"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = My.Resources.Resources.iDICA
        Me.PictureBox2.Location = New System.Drawing.Point(15, 13)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 14
        Me.PictureBox2.TabStop = False
        '
        'btnENVIAR
        '
        Me.btnENVIAR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnENVIAR.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnENVIAR.FlatAppearance.BorderSize = 0
        Me.btnENVIAR.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.btnENVIAR.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btnENVIAR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnENVIAR.Image = My.Resources.Resources.enviar
        Me.btnENVIAR.Location = New System.Drawing.Point(435, 12)
        Me.btnENVIAR.Name = "btnENVIAR"
        Me.btnENVIAR.Size = New System.Drawing.Size(104, 32)
        Me.btnENVIAR.TabIndex = 42
        Me.btnENVIAR.TabStop = False
        Me.btnENVIAR.Text = "Enviar"
        Me.btnENVIAR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnENVIAR.UseVisualStyleBackColor = True
        '
        'btnRECEBER
        '
        Me.btnRECEBER.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRECEBER.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRECEBER.FlatAppearance.BorderSize = 0
        Me.btnRECEBER.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.btnRECEBER.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btnRECEBER.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRECEBER.Image = My.Resources.Resources.receber
        Me.btnRECEBER.Location = New System.Drawing.Point(545, 12)
        Me.btnRECEBER.Name = "btnRECEBER"
        Me.btnRECEBER.Size = New System.Drawing.Size(104, 32)
        Me.btnRECEBER.TabIndex = 41
        Me.btnRECEBER.TabStop = False
        Me.btnRECEBER.Text = "Receber"
        Me.btnRECEBER.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRECEBER.UseVisualStyleBackColor = True
        '
        'lblVERSAO
        '
        Me.lblVERSAO.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVERSAO.Location = New System.Drawing.Point(411, 568)
        Me.lblVERSAO.Name = "lblVERSAO"
        Me.lblVERSAO.Size = New System.Drawing.Size(238, 13)
        Me.lblVERSAO.TabIndex = 76
        Me.lblVERSAO.Text = "#Versão {0}.{1}"
        Me.lblVERSAO.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmCONFIG_PRIMMEACESSO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(661, 596)
        Me.Controls.Add(Me.lblVERSAO)
        Me.Controls.Add(Me.pnlAVISO_PRIMEIRA_VEZ)
        Me.Controls.Add(Me.pnlCOMUNICANDO)
        Me.Controls.Add(Me.btnENVIAR)
        Me.Controls.Add(Me.btnRECEBER)
        Me.Controls.Add(Me.tcCONFIGS)
        Me.Controls.Add(Me.btnCANCELAR)
        Me.Controls.Add(Me.btnCONCLUIR)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmCONFIG_PRIMMEACESSO"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Garvedex Primme Acesso / Argos / Primme SF"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcCONFIGS.ResumeLayout(False)
        Me.tabGERAL.ResumeLayout(False)
        Me.tabGERAL.PerformLayout()
        CType(Me.nudVOLUME, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCOMUNICACAO.ResumeLayout(False)
        Me.tabCOMUNICACAO.PerformLayout()
        Me.tabPERIFERICOS.ResumeLayout(False)
        Me.tabPERIFERICOS.PerformLayout()
        Me.tbcSENSORES.ResumeLayout(False)
        Me.tbpSENSOR1.ResumeLayout(False)
        Me.tbpSENSOR2.ResumeLayout(False)
        Me.tbpSENSOR3.ResumeLayout(False)
        Me.tbpSENSOR4.ResumeLayout(False)
        Me.tbcRELE.ResumeLayout(False)
        Me.tbpRELE1.ResumeLayout(False)
        Me.tbpRELE1.PerformLayout()
        CType(Me.nudTEMPOR1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpRELE2.ResumeLayout(False)
        Me.tbpRELE2.PerformLayout()
        CType(Me.nudTEMPOR2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpRELE3.ResumeLayout(False)
        Me.tbpRELE3.PerformLayout()
        CType(Me.nudTEMPOR3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabBIOMETRIA.ResumeLayout(False)
        Me.tabBIOMETRIA.PerformLayout()
        CType(Me.trkBIO_MIN_QUALIDADE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkBIO_QUALIDADE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkBIO_SEGURANCA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkBIO_SENSIBILIDADE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabACESSO.ResumeLayout(False)
        Me.tabACESSO.PerformLayout()
        CType(Me.nudTEMPO_PASS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLATENCIA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTIMEOUT_ONLINE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSTATUS.ResumeLayout(False)
        CType(Me.dgvGRADE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMENSAGENS.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tbpENTRADA.ResumeLayout(False)
        Me.tbpENTRADA.PerformLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpSAIDA.ResumeLayout(False)
        Me.tbpSAIDA.PerformLayout()
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabINDICE.ResumeLayout(False)
        Me.tabINDICE.PerformLayout()
        Me.pnlCOMUNICANDO.ResumeLayout(False)
        Me.tabVERAO.ResumeLayout(False)
        Me.tabVERAO.PerformLayout()
        Me.pnlAVISO_PRIMEIRA_VEZ.ResumeLayout(False)
        Me.SecPANEL1.ResumeLayout(False)
        Me.SecPANEL1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
