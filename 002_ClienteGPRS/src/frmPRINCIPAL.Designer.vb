<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPRINCIPAL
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
        Me.prbPROGRESSO = New System.Windows.Forms.ProgressBar()
        Me.btnCANCELAR = New System.Windows.Forms.Button()
        Me.lblSTATUS = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'prbPROGRESSO
        '
        Me.prbPROGRESSO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbPROGRESSO.Location = New System.Drawing.Point(12, 35)
        Me.prbPROGRESSO.MarqueeAnimationSpeed = 50
        Me.prbPROGRESSO.Name = "prbPROGRESSO"
        Me.prbPROGRESSO.Size = New System.Drawing.Size(346, 20)
        Me.prbPROGRESSO.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prbPROGRESSO.TabIndex = 0
        '
        'btnCANCELAR
        '
        Me.btnCANCELAR.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCANCELAR.Location = New System.Drawing.Point(144, 65)
        Me.btnCANCELAR.Name = "btnCANCELAR"
        Me.btnCANCELAR.Size = New System.Drawing.Size(75, 23)
        Me.btnCANCELAR.TabIndex = 1
        Me.btnCANCELAR.Text = "Cancelar"
        Me.btnCANCELAR.UseVisualStyleBackColor = True
        '
        'lblSTATUS
        '
        Me.lblSTATUS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSTATUS.Location = New System.Drawing.Point(12, 9)
        Me.lblSTATUS.Name = "lblSTATUS"
        Me.lblSTATUS.Size = New System.Drawing.Size(346, 23)
        Me.lblSTATUS.TabIndex = 2
        Me.lblSTATUS.Text = "Conectando"
        Me.lblSTATUS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmPRINCIPAL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(370, 102)
        Me.Controls.Add(Me.lblSTATUS)
        Me.Controls.Add(Me.btnCANCELAR)
        Me.Controls.Add(Me.prbPROGRESSO)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPRINCIPAL"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Comunicação GPRS"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents prbPROGRESSO As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCANCELAR As System.Windows.Forms.Button
    Friend WithEvents lblSTATUS As System.Windows.Forms.Label
End Class
