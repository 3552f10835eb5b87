' Stand-in for the Henry 7x SDK (Kernel7x): class Hamster, the fingerprint record format of the module.
Public Class Hamster
    Public Function Item(ByVal pTemplate As String, ByVal pNIdentificador As String, ByVal pMaster As Boolean) As String
        Throw New NotImplementedException()
    End Function
End Class
