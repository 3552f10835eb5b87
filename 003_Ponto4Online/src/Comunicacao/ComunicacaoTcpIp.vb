' Connects as a TCP client to a device at a given address and port, optionally pinging it first,
' then exchanges raw bytes over the shared streamTcp. Conectar starts an asynchronous connect and
' waits up to 5 s, while ConnectCallback, on a thread-pool thread, publishes the stream and
' estaConectado. travaConexao guards this hand-off: a callback that completes after Conectar has
' given up finds clienteTcp replaced or cleared and closes its own client instead of publishing
' it. Sending and receiving follow the same retry and chunking rules as the GPRS class, with 10 s
' stream timeouts and a 5 s wait for the first data.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Namespace Comunicacao

    Public Class ComunicacaoTcpIp
        Implements InterfaceComunicacao

        Private ip As String
        Private porta As Integer
        ''' <summary>
        ''' When True, TestarConexao skips the ping and always succeeds.
        ''' </summary>
        Private desativarIcmp As Boolean
        Private clienteTcp As TcpClient
        Private streamTcp As NetworkStream
        Private estaConectado As Boolean
        ''' <summary>
        ''' Held while Conectar checks the connect outcome and while the callback publishes it, so
        ''' the two threads agree on which TcpClient is current.
        ''' </summary>
        Private ReadOnly travaConexao As New Object()

        Sub New(ByVal ip As String, ByVal porta As Integer, ByVal desativarIcmp As Boolean)
            Me.ip = ip
            Me.porta = porta
            Me.desativarIcmp = desativarIcmp
        End Sub

        ''' <summary>
        ''' Fixed at 1 for this transport, against 5 in ComunicacaoGSMGPRS.
        ''' </summary>
        Public ReadOnly Property QuantidadeRegistrosPorPacote() As Integer Implements InterfaceComunicacao.QuantidadeRegistrosPorPacote
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property Stream() As Stream Implements InterfaceComunicacao.Stream
            Get
                Return streamTcp
            End Get
        End Property

        Public ReadOnly Property Conectado() As Boolean Implements InterfaceComunicacao.Conectado
            Get
                Return estaConectado
            End Get
        End Property

        ''' <summary>
        ''' Returns False for an empty address or port 0, when the ping check fails, or when no
        ''' connection completes within 5 s.
        ''' </summary>
        Public Function Conectar() As Boolean Implements InterfaceComunicacao.Conectar
            If Not ConsistirDadosConectar() Then Return False
            ' Clearing the old client first means any callback still running from an earlier
            ' attempt sees a different clienteTcp and discards its result.
            Desconectar()
            clienteTcp = New TcpClient()
            If Not TestarConexao() Then Return False
            Try
                clienteTcp.BeginConnect(ip, porta, AddressOf ConnectCallback, clienteTcp)
                EsperarConectarOuTimeout()
                SyncLock travaConexao
                    ' Desconectar sets clienteTcp to Nothing under the lock, so a connect that
                    ' finishes after the timeout is closed in ConnectCallback rather than
                    ' half-adopted.
                    If Not Me.estaConectado Then Desconectar()
                    Return Me.estaConectado
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each Finally clears its field even if closing throws.
        ''' </summary>
        Public Sub Desconectar() Implements InterfaceComunicacao.Desconectar
            Try
                If streamTcp IsNot Nothing Then
                    streamTcp.Dispose()
                End If
            Finally
                streamTcp = Nothing
            End Try

            Try
                If clienteTcp IsNot Nothing Then
                    clienteTcp.Close()
                End If
            Finally
                clienteTcp = Nothing
            End Try
            estaConectado = False
        End Sub

        ''' <summary>
        ''' Sends up to three pings with a 1000 ms timeout each, so an unreachable host costs about
        ''' 3 s; an exception from the ping counts as a failure.
        ''' </summary>
        Public Function TestarConexao() As Boolean Implements InterfaceComunicacao.TestarConexao
            If desativarIcmp Then
                Return True
            End If
            Try
                For tentativa As Integer = 1 To 3
                    If My.Computer.Network.Ping(ip, 1000) Then
                        Return True
                    End If
                Next tentativa
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function TemDados() As Boolean Implements InterfaceComunicacao.TemDados
            Try
                Return streamTcp IsNot Nothing AndAlso streamTcp.DataAvailable
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same policy as the GPRS class: up to three writes, with a 300 ms pause after each
        ''' failure, including the last.
        ''' </summary>
        Public Function EnviarDados(ByVal dados() As Byte) As Boolean Implements InterfaceComunicacao.EnviarDados
            Dim enviou As Boolean = False
            For tentativas As Integer = 1 To 3
                Try
                    streamTcp.Write(dados, 0, dados.Length)
                    streamTcp.Flush()
                    enviou = True
                Catch ex As Exception
                    enviou = False
                    GoTo ProximaTentativa
                End Try
                Exit For
ProximaTentativa:
                Thread.Sleep(300)
            Next
            Return enviou
        End Function

        ''' <summary>
        ''' Waits up to 5 s for the first bytes, then reads exactly tamanho bytes in chunks of at
        ''' most 1024 with 100 ms pauses. Returns False if nothing arrives, if the peer closes or if
        ''' a read passes the 10 s timeout. A Nothing stream throws inside the wait and ends in the
        ''' Catch.
        ''' </summary>
        Public Function ReceberDados(ByRef dados() As Byte, ByVal tamanho As Integer) As Boolean Implements InterfaceComunicacao.ReceberDados
            Dim dadosPacote(1024) As Byte
            Dim restante, numLidos As Integer
            Dim deslocamento As Integer = 0

            Try
                EsperarChegarDadosOuTimeout()
                If Not TemDados() Then
                    Return False
                End If
                ' The caller's array is replaced only after data has been seen.
                ReDim dados(tamanho - 1)
                restante = tamanho
                Do While restante > 0
                    If restante > 1024 Then
                        numLidos = streamTcp.Read(dadosPacote, 0, 1024)
                    Else
                        numLidos = streamTcp.Read(dadosPacote, 0, restante)
                    End If
                    If numLidos <= 0 Then
                        Return False
                    End If
                    Buffer.BlockCopy(dadosPacote, 0, dados, deslocamento, numLidos)
                    deslocamento += numLidos
                    restante -= numLidos
                    If restante > 0 Then
                        Thread.Sleep(100)
                    End If
                Loop
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The TcpClient comes through AsyncState rather than the field, so the callback can tell
        ''' whether it belongs to the attempt Conectar is still waiting on.
        ''' </summary>
        Private Sub ConnectCallback(ByVal asyncResult As IAsyncResult)
            Dim cliente As TcpClient = DirectCast(asyncResult.AsyncState, TcpClient)
            Try
                If asyncResult.IsCompleted Then
                    cliente.EndConnect(asyncResult)
                    SyncLock travaConexao
                        ' A stale attempt: Conectar has timed out or started over, so this client
                        ' is closed and nothing is published.
                        If cliente IsNot clienteTcp Then
                            cliente.Close()
                            Return
                        End If
                        streamTcp = cliente.GetStream()
                        streamTcp.ReadTimeout = 10000
                        streamTcp.WriteTimeout = 10000
                        estaConectado = True
                    End SyncLock
                End If
            Catch ex As Exception
                SyncLock travaConexao
                    ' A failure from a stale attempt must not clear the flag of a newer, live
                    ' connection.
                    If cliente Is clienteTcp Then estaConectado = False
                End SyncLock
            End Try
        End Sub

        ''' <summary>
        ''' Addresses made only of whitespace count as empty.
        ''' </summary>
        Private Function ConsistirDadosConectar() As Boolean
            If ip Is Nothing OrElse ip.Trim().Length = 0 Then Return False
            If porta = 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Polls every 50 ms for at most 5 s; unlike the GPRS class, it has no cancellation check.
        ''' </summary>
        Private Sub EsperarConectarOuTimeout()
            Dim comeco As DateTime = Now
            Do While Me.estaConectado = False
                Thread.Sleep(50)
                If Now.Subtract(comeco).TotalSeconds >= 5 Then
                    Return
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Gives up after 50 sleeps of 100 ms; the caller then checks TemDados again.
        ''' </summary>
        Private Sub EsperarChegarDadosOuTimeout()
            Dim tempoDecorrido As Integer = 0
            Do While Me.streamTcp.DataAvailable = False
                Thread.Sleep(100)
                tempoDecorrido += 100
                If tempoDecorrido >= 5000 Then
                    Return
                End If
            Loop
        End Sub

    End Class

End Namespace
