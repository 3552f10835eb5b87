' Stand-in for Galnelia.WatchComm.Geral: reads a clock's settings file (Config<numero>.txt in the Dimep\ or Madis\ folder).
Public Class Geral
    Public Sub New(ByVal numero As Integer, ByVal caminho As String)
    End Sub

    Public Function ObterIp(ByRef ip As String) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function ObterVersaoFirmware(ByVal modulo As Integer) As String
        Throw New NotImplementedException
    End Function

    Public Function ObterPorta() As Integer
        Throw New NotImplementedException
    End Function

    Public Function RetornarLinhaArquivoConfiguracoes(ByVal linha As Utils.LinhaArquivoConfiguracao, ByVal numero As Integer) As String
        Throw New NotImplementedException
    End Function
End Class
