' Stand-in for org.cesar.dmplight.watchComm.api.WatchProtocolType (the clock's protocol family).
Namespace api
    Public Enum WatchProtocolType
        Dimep
        Madis
    End Enum
End Namespace
