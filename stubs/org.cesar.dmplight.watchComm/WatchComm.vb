' Stand-in for org.cesar.dmplight.watchComm.impl.WatchComm (Dimep "DMP Light" API): the connection to one simulated clock.
Namespace impl
    Public Class WatchComm
        Public ReadOnly Property Connected As Boolean
            Get
                Throw New NotImplementedException
            End Get
        End Property

        Public Sub OpenConnection()
            Throw New NotImplementedException
        End Sub

        Public Sub CloseConnection()
            Throw New NotImplementedException
        End Sub

        Public Function GetPrintPointStatus() As printpoint.PrintPointStatusMessage
            Throw New NotImplementedException
        End Function

        Public Function InquiryMRPRecords(ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean, ByVal d As Boolean) As business.MRPRecord()
            Throw New NotImplementedException
        End Function

        Public Function ConfirmationReceiptMRPRecords() As business.MRPRecord()
            Throw New NotImplementedException
        End Function
    End Class
End Namespace
