<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmENVIAR
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmENVIAR))
    Me.lblSTATUS = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.SecPANEL1 = New Galnelia.ControlsNet.secPANEL()
    Me.lnkFUNCIONARIOS = New System.Windows.Forms.LinkLabel()
    Me.lnkDATA_HORA = New System.Windows.Forms.LinkLabel()
    Me.btnFECHAR = New Galnelia.ControlsNet.secBOTAO()
    Me.pnlCOMUNICANDO = New Galnelia.ControlsNet.secPANEL()
    Me.lblINFO = New System.Windows.Forms.Label()
    Me.btnCANCELAR_COMU = New Galnelia.ControlsNet.secBOTAO()
    Me.prbCOMUNICANDO = New System.Windows.Forms.ProgressBar()
    Me.lblCOMUNICANDO = New System.Windows.Forms.Label()
    Me.pnlSELECIONAR_DRIVE = New Galnelia.ControlsNet.secPANEL()
    Me.cboDRIVE = New Galnelia.ControlsNet.secCOMBOBOX()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.btnDRIVE_FECHAR = New Galnelia.ControlsNet.secBOTAO()
    Me.btnDRIVE_OK = New Galnelia.ControlsNet.secBOTAO()
    Me.pnlFINALIDADE_ARQUIVO = New Galnelia.ControlsNet.secPANEL()
    Me.optUSB = New System.Windows.Forms.RadioButton()
    Me.optWEB_SERVICE = New System.Windows.Forms.RadioButton()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.btnFINALIDADE_ARQUIVO_FECHAR = New Galnelia.ControlsNet.secBOTAO()
    Me.btnFINALIDADE_ARQUIVO_OK = New Galnelia.ControlsNet.secBOTAO()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SecPANEL1.SuspendLayout()
    Me.pnlCOMUNICANDO.SuspendLayout()
    Me.pnlSELECIONAR_DRIVE.SuspendLayout()
    Me.pnlFINALIDADE_ARQUIVO.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblSTATUS
    '
    Me.lblSTATUS.AutoSize = True
    Me.lblSTATUS.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblSTATUS.Location = New System.Drawing.Point(198, 30)
    Me.lblSTATUS.Name = "lblSTATUS"
    Me.lblSTATUS.Size = New System.Drawing.Size(81, 13)
    Me.lblSTATUS.TabIndex = 40
    Me.lblSTATUS.Text = "Enviar dados"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(50, 26)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(148, 18)
    Me.Label1.TabIndex = 39
    Me.Label1.Text = "Primme Acesso |"
    '
    'PictureBox1
    '
    Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
    Me.PictureBox1.Image = My.Resources.Resources.iEQUIPS
    Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.PictureBox1.TabIndex = 38
    Me.PictureBox1.TabStop = False
    '
    'SecPANEL1
    '
    Me.SecPANEL1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.SecPANEL1.BackColor = System.Drawing.Color.White
    Me.SecPANEL1.Controls.Add(Me.lnkFUNCIONARIOS)
    Me.SecPANEL1.Controls.Add(Me.lnkDATA_HORA)
    Me.SecPANEL1.Location = New System.Drawing.Point(12, 55)
    Me.SecPANEL1.Name = "SecPANEL1"
    Me.SecPANEL1.Size = New System.Drawing.Size(535, 105)
    Me.SecPANEL1.TabIndex = 41
    '
    'lnkFUNCIONARIOS
    '
    Me.lnkFUNCIONARIOS.AutoSize = True
    Me.lnkFUNCIONARIOS.Location = New System.Drawing.Point(25, 64)
    Me.lnkFUNCIONARIOS.Name = "lnkFUNCIONARIOS"
    Me.lnkFUNCIONARIOS.Size = New System.Drawing.Size(116, 13)
    Me.lnkFUNCIONARIOS.TabIndex = 1
    Me.lnkFUNCIONARIOS.TabStop = True
    Me.lnkFUNCIONARIOS.Text = "Enviar funcionários"
    '
    'lnkDATA_HORA
    '
    Me.lnkDATA_HORA.AutoSize = True
    Me.lnkDATA_HORA.Location = New System.Drawing.Point(25, 32)
    Me.lnkDATA_HORA.Name = "lnkDATA_HORA"
    Me.lnkDATA_HORA.Size = New System.Drawing.Size(113, 13)
    Me.lnkDATA_HORA.TabIndex = 0
    Me.lnkDATA_HORA.TabStop = True
    Me.lnkDATA_HORA.Text = "Enviar data e hora"
    '
    'btnFECHAR
    '
    Me.btnFECHAR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnFECHAR.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnFECHAR.Location = New System.Drawing.Point(463, 170)
    Me.btnFECHAR.Name = "btnFECHAR"
    Me.btnFECHAR.Size = New System.Drawing.Size(84, 20)
    Me.btnFECHAR.TabIndex = 42
    Me.btnFECHAR.Text = "Fechar"
    Me.btnFECHAR.UseVisualStyleBackColor = True
    '
    'pnlCOMUNICANDO
    '
    Me.pnlCOMUNICANDO.Controls.Add(Me.lblINFO)
    Me.pnlCOMUNICANDO.Controls.Add(Me.btnCANCELAR_COMU)
    Me.pnlCOMUNICANDO.Controls.Add(Me.prbCOMUNICANDO)
    Me.pnlCOMUNICANDO.Controls.Add(Me.lblCOMUNICANDO)
    Me.pnlCOMUNICANDO.Location = New System.Drawing.Point(12, 223)
    Me.pnlCOMUNICANDO.Name = "pnlCOMUNICANDO"
    Me.pnlCOMUNICANDO.Size = New System.Drawing.Size(290, 124)
    Me.pnlCOMUNICANDO.TabIndex = 74
    Me.pnlCOMUNICANDO.Visible = False
    '
    'lblINFO
    '
    Me.lblINFO.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblINFO.Location = New System.Drawing.Point(6, 42)
    Me.lblINFO.Name = "lblINFO"
    Me.lblINFO.Size = New System.Drawing.Size(276, 13)
    Me.lblINFO.TabIndex = 81
    Me.lblINFO.Text = "_"
    Me.lblINFO.TextAlign = System.Drawing.ContentAlignment.TopCenter
    '
    'btnCANCELAR_COMU
    '
    Me.btnCANCELAR_COMU.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnCANCELAR_COMU.Location = New System.Drawing.Point(103, 90)
    Me.btnCANCELAR_COMU.Name = "btnCANCELAR_COMU"
    Me.btnCANCELAR_COMU.Size = New System.Drawing.Size(84, 20)
    Me.btnCANCELAR_COMU.TabIndex = 80
    Me.btnCANCELAR_COMU.TabStop = False
    Me.btnCANCELAR_COMU.Text = "Cancelar"
    Me.btnCANCELAR_COMU.UseVisualStyleBackColor = True
    '
    'prbCOMUNICANDO
    '
    Me.prbCOMUNICANDO.Location = New System.Drawing.Point(21, 63)
    Me.prbCOMUNICANDO.MarqueeAnimationSpeed = 40
    Me.prbCOMUNICANDO.Name = "prbCOMUNICANDO"
    Me.prbCOMUNICANDO.Size = New System.Drawing.Size(246, 21)
    Me.prbCOMUNICANDO.Style = System.Windows.Forms.ProgressBarStyle.Marquee
    Me.prbCOMUNICANDO.TabIndex = 79
    '
    'lblCOMUNICANDO
    '
    Me.lblCOMUNICANDO.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblCOMUNICANDO.Location = New System.Drawing.Point(3, 16)
    Me.lblCOMUNICANDO.Name = "lblCOMUNICANDO"
    Me.lblCOMUNICANDO.Size = New System.Drawing.Size(284, 26)
    Me.lblCOMUNICANDO.TabIndex = 78
    Me.lblCOMUNICANDO.Text = "Comunicando"
    Me.lblCOMUNICANDO.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'pnlSELECIONAR_DRIVE
    '
    Me.pnlSELECIONAR_DRIVE.Controls.Add(Me.cboDRIVE)
    Me.pnlSELECIONAR_DRIVE.Controls.Add(Me.Label3)
    Me.pnlSELECIONAR_DRIVE.Controls.Add(Me.Label2)
    Me.pnlSELECIONAR_DRIVE.Controls.Add(Me.btnDRIVE_FECHAR)
    Me.pnlSELECIONAR_DRIVE.Controls.Add(Me.btnDRIVE_OK)
    Me.pnlSELECIONAR_DRIVE.Location = New System.Drawing.Point(89, 26)
    Me.pnlSELECIONAR_DRIVE.Name = "pnlSELECIONAR_DRIVE"
    Me.pnlSELECIONAR_DRIVE.Size = New System.Drawing.Size(350, 100)
    Me.pnlSELECIONAR_DRIVE.TabIndex = 75
    Me.pnlSELECIONAR_DRIVE.Visible = False
    '
    'cboDRIVE
    '
    Me.cboDRIVE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboDRIVE.FormattingEnabled = True
    Me.cboDRIVE.Location = New System.Drawing.Point(95, 36)
    Me.cboDRIVE.Name = "cboDRIVE"
    Me.cboDRIVE.Size = New System.Drawing.Size(241, 21)
    Me.cboDRIVE.TabIndex = 43
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(11, 12)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(269, 13)
    Me.Label3.TabIndex = 42
    Me.Label3.Text = "Em qual dispositivo você deseja salvar?"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(11, 44)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(69, 13)
    Me.Label2.TabIndex = 41
    Me.Label2.Text = "Dispositivo"
    '
    'btnDRIVE_FECHAR
    '
    Me.btnDRIVE_FECHAR.Location = New System.Drawing.Point(104, 70)
    Me.btnDRIVE_FECHAR.Name = "btnDRIVE_FECHAR"
    Me.btnDRIVE_FECHAR.Size = New System.Drawing.Size(84, 20)
    Me.btnDRIVE_FECHAR.TabIndex = 1
    Me.btnDRIVE_FECHAR.Text = "Fechar"
    Me.btnDRIVE_FECHAR.UseVisualStyleBackColor = True
    '
    'btnDRIVE_OK
    '
    Me.btnDRIVE_OK.Location = New System.Drawing.Point(14, 70)
    Me.btnDRIVE_OK.Name = "btnDRIVE_OK"
    Me.btnDRIVE_OK.Size = New System.Drawing.Size(84, 20)
    Me.btnDRIVE_OK.TabIndex = 0
    Me.btnDRIVE_OK.Text = "OK"
    Me.btnDRIVE_OK.UseVisualStyleBackColor = True
    '
    'pnlFINALIDADE_ARQUIVO
    '
    Me.pnlFINALIDADE_ARQUIVO.Controls.Add(Me.optUSB)
    Me.pnlFINALIDADE_ARQUIVO.Controls.Add(Me.optWEB_SERVICE)
    Me.pnlFINALIDADE_ARQUIVO.Controls.Add(Me.Label4)
    Me.pnlFINALIDADE_ARQUIVO.Controls.Add(Me.btnFINALIDADE_ARQUIVO_FECHAR)
    Me.pnlFINALIDADE_ARQUIVO.Controls.Add(Me.btnFINALIDADE_ARQUIVO_OK)
    Me.pnlFINALIDADE_ARQUIVO.Location = New System.Drawing.Point(255, 6)
    Me.pnlFINALIDADE_ARQUIVO.Name = "pnlFINALIDADE_ARQUIVO"
    Me.pnlFINALIDADE_ARQUIVO.Size = New System.Drawing.Size(350, 120)
    Me.pnlFINALIDADE_ARQUIVO.TabIndex = 76
    Me.pnlFINALIDADE_ARQUIVO.Visible = False
    '
    'optUSB
    '
    Me.optUSB.AutoSize = True
    Me.optUSB.Location = New System.Drawing.Point(13, 59)
    Me.optUSB.Name = "optUSB"
    Me.optUSB.Size = New System.Drawing.Size(196, 17)
    Me.optUSB.TabIndex = 45
    Me.optUSB.Text = "Importação de dados via USB"
    Me.optUSB.UseVisualStyleBackColor = True
    '
    'optWEB_SERVICE
    '
    Me.optWEB_SERVICE.AutoSize = True
    Me.optWEB_SERVICE.Checked = True
    Me.optWEB_SERVICE.Location = New System.Drawing.Point(13, 36)
    Me.optWEB_SERVICE.Name = "optWEB_SERVICE"
    Me.optWEB_SERVICE.Size = New System.Drawing.Size(158, 17)
    Me.optWEB_SERVICE.TabIndex = 44
    Me.optWEB_SERVICE.TabStop = True
    Me.optWEB_SERVICE.Text = "Upload no Web Service"
    Me.optWEB_SERVICE.UseVisualStyleBackColor = True
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.Location = New System.Drawing.Point(10, 9)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(285, 13)
    Me.Label4.TabIndex = 43
    Me.Label4.Text = "Qual a finalidade do arquivo a ser gerado?"
    '
    'btnFINALIDADE_ARQUIVO_FECHAR
    '
    Me.btnFINALIDADE_ARQUIVO_FECHAR.Location = New System.Drawing.Point(103, 91)
    Me.btnFINALIDADE_ARQUIVO_FECHAR.Name = "btnFINALIDADE_ARQUIVO_FECHAR"
    Me.btnFINALIDADE_ARQUIVO_FECHAR.Size = New System.Drawing.Size(84, 20)
    Me.btnFINALIDADE_ARQUIVO_FECHAR.TabIndex = 3
    Me.btnFINALIDADE_ARQUIVO_FECHAR.Text = "Fechar"
    Me.btnFINALIDADE_ARQUIVO_FECHAR.UseVisualStyleBackColor = True
    '
    'btnFINALIDADE_ARQUIVO_OK
    '
    Me.btnFINALIDADE_ARQUIVO_OK.Location = New System.Drawing.Point(13, 91)
    Me.btnFINALIDADE_ARQUIVO_OK.Name = "btnFINALIDADE_ARQUIVO_OK"
    Me.btnFINALIDADE_ARQUIVO_OK.Size = New System.Drawing.Size(84, 20)
    Me.btnFINALIDADE_ARQUIVO_OK.TabIndex = 2
    Me.btnFINALIDADE_ARQUIVO_OK.Text = "OK"
    Me.btnFINALIDADE_ARQUIVO_OK.UseVisualStyleBackColor = True
    '
    'frmENVIAR
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(246, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(559, 202)
    Me.Controls.Add(Me.pnlSELECIONAR_DRIVE)
    Me.Controls.Add(Me.pnlFINALIDADE_ARQUIVO)
    Me.Controls.Add(Me.pnlCOMUNICANDO)
    Me.Controls.Add(Me.btnFECHAR)
    Me.Controls.Add(Me.SecPANEL1)
    Me.Controls.Add(Me.lblSTATUS)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.PictureBox1)
    Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(83, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.Name = "frmENVIAR"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Henry Primme Acesso"
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SecPANEL1.ResumeLayout(False)
    Me.SecPANEL1.PerformLayout()
    Me.pnlCOMUNICANDO.ResumeLayout(False)
    Me.pnlSELECIONAR_DRIVE.ResumeLayout(False)
    Me.pnlSELECIONAR_DRIVE.PerformLayout()
    Me.pnlFINALIDADE_ARQUIVO.ResumeLayout(False)
    Me.pnlFINALIDADE_ARQUIVO.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblSTATUS As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
  Friend WithEvents SecPANEL1 As Galnelia.ControlsNet.secPANEL
  Friend WithEvents btnFECHAR As Galnelia.ControlsNet.secBOTAO
  Friend WithEvents lnkDATA_HORA As System.Windows.Forms.LinkLabel
  Friend WithEvents lnkFUNCIONARIOS As System.Windows.Forms.LinkLabel
  Friend WithEvents pnlCOMUNICANDO As Galnelia.ControlsNet.secPANEL
  Friend WithEvents btnCANCELAR_COMU As Galnelia.ControlsNet.secBOTAO
  Friend WithEvents prbCOMUNICANDO As System.Windows.Forms.ProgressBar
  Friend WithEvents lblCOMUNICANDO As System.Windows.Forms.Label
  Friend WithEvents lblINFO As System.Windows.Forms.Label
  Friend WithEvents pnlSELECIONAR_DRIVE As Galnelia.ControlsNet.secPANEL
  Friend WithEvents cboDRIVE As Galnelia.ControlsNet.secCOMBOBOX
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents btnDRIVE_FECHAR As Galnelia.ControlsNet.secBOTAO
  Friend WithEvents btnDRIVE_OK As Galnelia.ControlsNet.secBOTAO
  Friend WithEvents pnlFINALIDADE_ARQUIVO As Galnelia.ControlsNet.secPANEL
  Friend WithEvents optUSB As System.Windows.Forms.RadioButton
  Friend WithEvents optWEB_SERVICE As System.Windows.Forms.RadioButton
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents btnFINALIDADE_ARQUIVO_FECHAR As Galnelia.ControlsNet.secBOTAO
  Friend WithEvents btnFINALIDADE_ARQUIVO_OK As Galnelia.ControlsNet.secBOTAO
End Class
