' Sets up each form instance with its own equipment structure, HenryPrimmeAcesso object and
' model-to-display-name table; the constructor builds the controls, and Dispose releases designer
' components before the base form.
Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    'Exigido pelo Windows Form Designer

    Dim dadosEquipamento As New HenryPrimmeAcesso.stuEQUIPAMENTO()
    Dim primme As New HenryPrimmeAcesso()

    ''' <summary>
    ''' Six entries; a TiposModelo value not listed here has no display text to look up.
    ''' </summary>
    Private dicionarioModelo As Dictionary(Of HenryPrimmeAcesso.TiposModelo, String) =
        New Dictionary(Of HenryPrimmeAcesso.TiposModelo, String) From {
            {HenryPrimmeAcesso.TiposModelo.PrimmeAcesso, "Primme Acesso"},
            {HenryPrimmeAcesso.TiposModelo.Primme, "Primme"},
            {HenryPrimmeAcesso.TiposModelo.Primme2, "Primme 2"},
            {HenryPrimmeAcesso.TiposModelo.Argos, "Argos"},
            {HenryPrimmeAcesso.TiposModelo.Prisma2, "Prisma 2"},
            {HenryPrimmeAcesso.TiposModelo.PRIMMESF, "Primme SF"}
        }

    Public Sub New()
        InitializeComponent()
    End Sub

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
