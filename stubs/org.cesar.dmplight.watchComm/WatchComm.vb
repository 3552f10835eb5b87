' Stand-in for org.cesar.dmplight.watchComm.impl.WatchComm (Dimep "DMP Light" API): the connection to one simulated clock.
Imports org.cesar.dmplight.watchComm.business

Namespace impl
    Public Class WatchComm
        Friend ReadOnly Relogio As Relogio
        Private m_conectado As Boolean
        Private m_lote() As MRPRecord

        Friend Sub New(ByVal relogio As Relogio)
            Me.Relogio = relogio
        End Sub

        Public ReadOnly Property Connected As Boolean
            Get
                Return m_conectado
            End Get
        End Property

        Public Sub OpenConnection()
            m_conectado = True
        End Sub

        Public Sub CloseConnection()
            m_conectado = False
        End Sub

        ''' <summary>Nothing while the connection is closed.</summary>
        Public Function GetPrintPointStatus() As printpoint.PrintPointStatusMessage
            If Not m_conectado Then Return Nothing
            Return New printpoint.PrintPointStatusMessage
        End Function

        ''' <summary>The clock keeps marking-point records only: asked for other kinds alone, it has none.</summary>
        Public Function InquiryMRPRecords(ByVal empresa As Boolean, ByVal ajustes As Boolean, ByVal marcacoes As Boolean, ByVal funcionarios As Boolean) As MRPRecord()
            If Not m_conectado Then Throw New InvalidOperationException("Sem conexão com o relógio")
            SyncLock Relogio
                m_lote = If(marcacoes, Relogio.Lote(), Nothing)
                Return m_lote
            End SyncLock
        End Function

        ''' <summary>Moves the MRP pointer past the last records read and returns the next ones (Nothing when none).</summary>
        Public Function ConfirmationReceiptMRPRecords() As MRPRecord()
            If Not m_conectado Then Throw New InvalidOperationException("Sem conexão com o relógio")
            SyncLock Relogio
                If m_lote Is Nothing Then Return Nothing
                Relogio.Ponteiro += m_lote.Length
                Relogio.Salvar()
                m_lote = Relogio.Lote()
                Return m_lote
            End SyncLock
        End Function
    End Class
End Namespace
