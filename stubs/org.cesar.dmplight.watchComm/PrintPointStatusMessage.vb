' Stand-in for org.cesar.dmplight.watchComm.impl.printpoint.PrintPointStatusMessage (the clock's printer status).
Namespace impl.printpoint
    Public Class PrintPointStatusMessage
    End Class
End Namespace
