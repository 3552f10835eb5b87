' Stand-in for Galnelia.WatchComm.Geral: reads a clock's settings file, Config<numero>.txt in the Dimep\ or Madis\ folder.
''' <summary>Settings file: one "Name=value" a line, Name from Utils.LinhaArquivoConfiguracao (Ip, Porta, VersaoFirmware, TempoGetMRP).</summary>
Public Class Geral
    Private ReadOnly m_numero As Integer, m_caminho As String

    Public Sub New(ByVal numero As Integer, ByVal caminho As String)
        m_numero = numero
        m_caminho = caminho
    End Sub

    Public Function ObterIp(ByRef ip As String) As Boolean
        ip = RetornarLinhaArquivoConfiguracoes(Utils.LinhaArquivoConfiguracao.Ip, m_numero)
        Return ip <> ""
    End Function

    Public Function ObterVersaoFirmware(ByVal modulo As Integer) As String
        Return RetornarLinhaArquivoConfiguracoes(Utils.LinhaArquivoConfiguracao.VersaoFirmware + modulo, m_numero)
    End Function

    Public Function ObterPorta() As Integer
        Return CInt(Val(RetornarLinhaArquivoConfiguracoes(Utils.LinhaArquivoConfiguracao.Porta, m_numero)))
    End Function

    ''' <summary>The value of that line of clock numero's settings file ("" when the file or the line is missing).</summary>
    Public Function RetornarLinhaArquivoConfiguracoes(ByVal linha As Utils.LinhaArquivoConfiguracao, ByVal numero As Integer) As String
        Dim arquivo As String = String.Format("{0}Config{1}.txt", m_caminho, numero)
        If Not IO.File.Exists(arquivo) Then Return ""
        For Each texto As String In IO.File.ReadAllLines(arquivo)
            Dim p() As String = texto.Split(New Char() {"="c}, 2)
            If p.Length = 2 AndAlso p(0).Trim.Equals(linha.ToString, StringComparison.OrdinalIgnoreCase) Then Return p(1).Trim
        Next
        Return ""
    End Function
End Class
