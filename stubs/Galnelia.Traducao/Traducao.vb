' Stand-in for the Galnelia.Traducao library: translates words and windows from the language file
' idioma.txt under CaminhoApp (lines "original=tradução"); without the file the text stays as it is.
Imports System.Windows.Forms

Public Class Traducao

    Public Property CaminhoApp As String = ""
    Private ReadOnly _palavras As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub LerArquivoIdioma()
        _palavras.Clear()
        Dim arquivo As String = IO.Path.Combine(CaminhoApp.Replace("\"c, IO.Path.DirectorySeparatorChar), "idioma.txt")
        If Not IO.File.Exists(arquivo) Then Return
        For Each linha In IO.File.ReadAllLines(arquivo)
            Dim i As Integer = linha.IndexOf("="c)
            If i > 0 Then _palavras(linha.Substring(0, i)) = linha.Substring(i + 1)
        Next
    End Sub

    Public Function TraduzPalavra(ByVal texto As String, Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False) As String
        Dim traduzido As String = Nothing
        If texto IsNot Nothing AndAlso _palavras.TryGetValue(texto, traduzido) Then Return traduzido
        Return texto
    End Function

    Public Sub TraduzTela(ByVal tela As Control, Optional ByVal dica As ToolTip = Nothing, Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False)
        tela.Text = TraduzPalavra(tela.Text)
        If dica IsNot Nothing Then dica.SetToolTip(tela, TraduzPalavra(dica.GetToolTip(tela)))
        For Each filho As Control In tela.Controls
            TraduzTela(filho, dica)
        Next
    End Sub

End Class
