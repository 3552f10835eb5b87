' Stand-in for the Galnelia.ControlsNet library (the vendor's WinForms controls): the stock controls under the names the forms use.
Imports System.Windows.Forms

Public Class secBOTAO
    Inherits Button
End Class

Public Class secFLATBOTAO
    Inherits Button
End Class

Public Class secCOMBOBOX
    Inherits ComboBox
End Class

Public Class secTEXT
    Inherits TextBox
End Class

Public Class secPANEL
    Inherits Panel
End Class

Public Class secMASKED
    Inherits MaskedTextBox
End Class

Public Module secFUNCOES
    ''' <summary>Aviso ao usuário (caixa de mensagem com o ícone de atenção).</summary>
    Public Sub WarningBox(ByVal mensagem As String)
        MessageBox.Show(mensagem, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
End Module
