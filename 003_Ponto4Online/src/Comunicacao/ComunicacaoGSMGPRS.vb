' Acts as a TCP server for a device that dials in over GSM/GPRS. Conectar opens a listener on the
' configured port on all local addresses, starts an asynchronous accept and blocks until
' ConnectCallback, on a thread-pool thread, stores the accepted client and stream and sets
' estaConectado. EnviarDados and ReceberDados then write to and read from the shared streamTcp,
' and Desconectar closes stream, client and listener in that order. CancelarSincronia, called from
' another thread, sets a flag that both wait loops poll, so a pending accept or data wait ends
' early; Conectar clears that flag before each attempt.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace Comunicacao

    Public Class ComunicacaoGSMGPRS
        Implements InterfaceComunicacao

        Private porta As Integer
        Private listenerTcp As TcpListener
        Private clienteTcp As TcpClient
        Private streamTcp As NetworkStream
        ''' <summary>
        ''' Written by ConnectCallback on the accept thread and polled by EsperarConectarOuTimeout
        ''' on the caller's thread.
        ''' </summary>
        Private estaConectado As Boolean
        ''' <summary>
        ''' Set by CancelarSincronia and read by both wait loops; reset to False at the start of
        ''' each Conectar.
        ''' </summary>
        Private deveCancelarSincronia As Boolean

        Sub New(ByVal porta As Integer)
            Me.porta = porta
        End Sub

        ''' <summary>
        ''' Fixed at 5 for this transport, against 1 in ComunicacaoTcpIp.
        ''' </summary>
        Public ReadOnly Property QuantidadeRegistrosPorPacote() As Integer Implements InterfaceComunicacao.QuantidadeRegistrosPorPacote
            Get
                Return 5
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
        ''' Returns False at once for port 0. Otherwise it waits up to 300 seconds for the device to
        ''' connect, or less if CancelarSincronia is called, and returns whether ConnectCallback
        ''' managed to take the connection. The listener keeps running after the accept until
        ''' Desconectar.
        ''' </summary>
        Public Function Conectar() As Boolean Implements InterfaceComunicacao.Conectar
            If Not ConsistirDadosConectar() Then Return False
            deveCancelarSincronia = False
            ' Drops any previous stream, client and listener first, so the port is free for the
            ' new listener.
            Desconectar()
            listenerTcp = New TcpListener(IPAddress.Any, porta)
            Try
                listenerTcp.Start()
                listenerTcp.BeginAcceptTcpClient(AddressOf ConnectCallback, Nothing)
                EsperarConectarOuTimeout()
                Return Me.estaConectado
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each Finally clears its field even if disposal throws, so later calls do not reuse a
        ''' half-closed object.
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

            Try
                If listenerTcp IsNot Nothing Then
                    listenerTcp.Stop()
                End If
            Finally
                listenerTcp = Nothing
            End Try
            estaConectado = False
        End Sub

        ''' <summary>
        ''' Before any client has been accepted this reports True; afterwards it reports
        ''' TcpClient.Connected, which reflects the state seen at the last I/O rather than a fresh
        ''' probe.
        ''' </summary>
        Public Function TestarConexao() As Boolean Implements InterfaceComunicacao.TestarConexao
            If clienteTcp IsNot Nothing Then
                Return clienteTcp.Connected
            Else
                Return True
            End If
        End Function

        Public Function TemDados() As Boolean Implements InterfaceComunicacao.TemDados
            Try
                Return streamTcp IsNot Nothing AndAlso streamTcp.DataAvailable
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Makes up to three attempts and pauses 300 ms after each failure, including the last, so
        ''' a total failure costs about 900 ms on top of the write timeouts. A Nothing stream fails
        ''' every attempt in the same way.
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
                ' Reached only after a successful write; failures jump past it to the pause.
                Exit For
ProximaTentativa:
                Thread.Sleep(300)
            Next
            Return enviou
        End Function

        ''' <summary>
        ''' Waits up to 10 s for the first bytes, then fills dados with exactly tamanho bytes in
        ''' reads of at most 1024. For tamanho 2500 that takes at least three reads, for example
        ''' 1024, 1024 and 452, with a 100 ms pause between them. Returns False if nothing arrives,
        ''' if the peer closes (Read returns 0) or if a read passes the 60 s timeout.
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
                ' dados is replaced only once data is known to be waiting, so on an early False
                ' the caller's array is left unchanged.
                ReDim dados(tamanho - 1)
                restante = tamanho
                Do While restante > 0
                    If restante > 1024 Then
                        numLidos = streamTcp.Read(dadosPacote, 0, 1024)
                    Else
                        numLidos = streamTcp.Read(dadosPacote, 0, restante)
                    End If
                    If numLidos = 0 Then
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

        Public Sub CancelarSincronia()
            deveCancelarSincronia = True
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread when a client connects or when the listener is stopped. In
        ''' the second case EndAcceptTcpClient throws and the Catch leaves estaConectado False.
        ''' </summary>
        Private Sub ConnectCallback(ByVal asyncResult As IAsyncResult)
            clienteTcp = New TcpClient()
            Try
                If asyncResult.IsCompleted Then
                    Dim aceito As TcpClient = listenerTcp.EndAcceptTcpClient(asyncResult)
                    clienteTcp.Close()
                    clienteTcp = aceito
                    streamTcp = clienteTcp.GetStream()
                    ' The 60 s limits make a stalled Read or Write throw instead of blocking
                    ' forever; ReceberDados and EnviarDados turn that into False.
                    streamTcp.ReadTimeout = 60000
                    streamTcp.WriteTimeout = 60000
                    estaConectado = True
                End If
            Catch ex As Exception
                estaConectado = False
            End Try
        End Sub

        Private Function ConsistirDadosConectar() As Boolean
            If porta = 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Polls every 50 ms, so the 300 s limit allows at most 6000 polls.
        ''' </summary>
        Private Sub EsperarConectarOuTimeout()
            Dim comeco As DateTime = Now
            Do While Me.estaConectado = False
                Thread.Sleep(50)
                If Now.Subtract(comeco).TotalSeconds >= 300 Then
                    Return
                End If
                If deveCancelarSincronia Then
                    Return
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Counts elapsed time in 100 ms steps instead of reading the clock, so the 10000 ms limit
        ''' is 100 sleeps plus loop overhead.
        ''' </summary>
        Private Sub EsperarChegarDadosOuTimeout()
            Dim tempoDecorrido As Integer = 0
            Do While Me.streamTcp.DataAvailable = False
                Thread.Sleep(100)
                tempoDecorrido += 100
                If tempoDecorrido >= 10000 Then
                    Return
                End If
                If deveCancelarSincronia Then
                    Return
                End If
            Loop
        End Sub

    End Class

End Namespace
