' Stand-in for org.cesar.dmplight.watchComm.business.MRPRecord and MRPRecord_RegistrationMarkingPoint (records of the clock's MRP memory).
Namespace business
    Public Class MRPRecord
        Public NSR As String
    End Class

    Public Class MRPRecord_RegistrationMarkingPoint
        Inherits MRPRecord
        Public DateTimeMarkingPoint As Date
        Public Pis As String
    End Class
End Namespace
