' Stand-in for Galnelia.WatchComm.Utils (names of the lines of a clock's settings file).
Public Class Utils
    Public Enum LinhaArquivoConfiguracao
        Ip
        Porta
        VersaoFirmware
        TempoGetMRP
    End Enum
End Class
