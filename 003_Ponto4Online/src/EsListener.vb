' Listens for TCP connections on LocalPort and turns each connection into one text message. Listen
' starts the listener and begins an asynchronous accept. SocketAccepted, on a thread-pool thread,
' reads once from the client, closes it, begins the next accept and raises DataArrival with the
' received ASCII text cut at the first NUL byte. Close stops the listener, which ends the accept
' cycle.
Option Strict On
Option Explicit On

Imports System.Net.Sockets
Imports System.Net
Imports System.Text


Public Class EsListener
    Private myLOCALPORT As Integer
    Private myLISTENER As TcpListener


    Delegate Sub DataArrivalEventHandler(ByVal ESData As String)
    Event DataArrival As DataArrivalEventHandler


    Property LocalPort() As Integer
        Get
            Return myLOCALPORT
        End Get
        Set(ByVal Value As Integer)
            myLOCALPORT = Value
        End Set
    End Property

    Public Sub Listen()
        ' For an Integer, Nothing is 0, so with port 0 Listen does nothing.
        If myLOCALPORT <> Nothing Then

            myLISTENER = Nothing
            myLISTENER = New TcpListener(IPAddress.Any, myLOCALPORT)
            myLISTENER.Start()
            StartSocket()
        End If
    End Sub

    Public Sub Close()
        If Not myLISTENER Is Nothing Then
            myLISTENER.Stop()
        End If
    End Sub

    Private Sub StartSocket()
        myLISTENER.BeginAcceptSocket(New AsyncCallback(AddressOf SocketAccepted), Nothing)
    End Sub

    Private Sub SocketAccepted(ByVal ar As System.IAsyncResult)
        If myLISTENER Is Nothing Then Exit Sub

        Dim rStr As String = Nothing
        Dim cSocket As TcpClient = Nothing
        Dim cStream As NetworkStream = Nothing
        ' Records whether the next accept has already been started, so the Catch starts one only
        ' when the failure came before that point and each callback starts at most one new accept.
        Dim armed As Boolean = False
        Try
            cSocket = myLISTENER.EndAcceptTcpClient(ar)
            cStream = cSocket.GetStream()
            ' A VB array with upper bound ReceiveBufferSize has one more element than Read may
            ' fill. With 8192 the array holds 8193 bytes and the last one stays 0, so
            ' IndexOf(Chr(0)) below always finds a terminator.
            Dim cStrBytes(cSocket.ReceiveBufferSize) As Byte
            cStream.Read(cStrBytes, 0, cSocket.ReceiveBufferSize)

            cStream.Close()
            cStream.Dispose()
            cStream = Nothing

            cSocket.Close()
            cSocket = Nothing


            StartSocket()
            armed = True

            rStr = Encoding.ASCII.GetString(cStrBytes)

            rStr = rStr.Substring(0, rStr.IndexOf(Chr(0)))

        Catch se As Exception
            ' serious application should display some kind of error
            If Not armed Then
                Try
                    ' After Close has stopped the listener this also throws, and ignoring the
                    ' error ends the accept cycle.
                    StartSocket()
                Catch
                End Try
            End If
        Finally
            If Not cStream Is Nothing Then cStream.Close()
            If Not cSocket Is Nothing Then cSocket.Close()
        End Try

        ' The event is raised on the callback thread, after the connection has been closed and the
        ' next accept started.
        If Not rStr Is Nothing Then
            RaiseEvent DataArrival(rStr)
        End If

        rStr = Nothing

    End Sub

End Class
