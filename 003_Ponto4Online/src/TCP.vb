' Listens on one TCP port of the machine's first IPv4 address and raises ChegouDados with the text
' each client sends. IniciarEscutarPorta starts the listener and a background thread that polls
' for connections. PararEscutarPorta sets the shared stop flag and waits for that thread, which
' stops the listener itself when it exits. Handlers of ChegouDados run on the polling thread, and
' connections are served one at a time.
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Class TCP
    Private server As TcpListener

    Private parar As Boolean = False
    Private rodando_thread As Boolean
    Private t As Threading.Thread
    Event ChegouDados(ByVal Dados As String)

    Public Sub IniciarEscutarPorta(ByVal Porta As Integer)
        ' When RetornaIPLocal finds no address it returns an empty string, which IPAddress.Parse
        ' rejects with an exception.
        server = New TcpListener(IPAddress.Parse(RetornaIPLocal), Porta)
        server.Start()

        parar = False
        t = New Threading.Thread(AddressOf TestaDados)
        t.Start()
    End Sub

    Public Sub PararEscutarPorta()
        parar = True

        If Not IsNothing(t) Then
            ' Waits at most five seconds. The thread sees the flag only between its 200 ms sleeps
            ' and after any connection it is handling.
            t.Join(5000)
        End If
        t = Nothing
    End Sub

    Private Sub TestaDados()
        Dim Letra As Integer

        rodando_thread = True

        Try
            Dim strb As New StringBuilder

            While Not parar
                If server.Pending Then
                    Try
                    Using cliente As Socket = server.AcceptSocket
                        ' Reads one message per connection. Reading stops when the peer closes,
                        ' when the buffer (sized from the socket's receive buffer) is full, or
                        ' when a zero byte has arrived.
                        Dim dados(cliente.ReceiveBufferSize - 1) As Byte
                        Dim total As Integer = 0
                        Dim lidos As Integer
                        Do
                            lidos = cliente.Receive(dados, total, dados.Length - total, SocketFlags.None)
                            total += lidos
                        Loop While lidos > 0 AndAlso total < dados.Length AndAlso Array.IndexOf(dados, CByte(0), 0, total) < 0

                        strb.Length = 0

                        ' The text ends at the first zero byte, and Chr turns each byte into one
                        ' character.
                        For Letra = 0 To dados.GetUpperBound(0)
                            If dados(Letra) = 0 Then Exit For
                            strb.Append(Chr(dados(Letra)))
                        Next
                        RaiseEvent ChegouDados(strb.ToString)
                        cliente.Close()
                    End Using
                    Catch ex As Exception
                        ' A failing client is logged and the loop keeps listening.
                        Log.GravaLog(ex)
                    End Try
                End If
                Threading.Thread.Sleep(200)
            End While
        Catch ex As Exception
            Log.GravaLog(ex)
        Finally
            ' Stopping here covers both a normal stop and an unexpected error in the loop.
            server.Stop()
        End Try

        rodando_thread = False
    End Sub

    Public Shared Function RetornaIPLocal() As String
        Dim ipEncontrado As String = ""
        Dim enderecos() As IPAddress
        Dim StrHostName As String
        Dim I As Integer
        '-----------------------------------------------------------------------
        'carrega Nome do micro.

        Try
            StrHostName = Dns.GetHostName

            '-----------------------------------------------------------------------
            'Carrega IP's
            enderecos = Dns.GetHostAddresses(StrHostName)

            '-----------------------------------------------------------------------
            'Filtra somente o IP
            For I = 0 To enderecos.Length - 1
                ' Only dotted-quad text matches, so IPv6 addresses are skipped and the first IPv4
                ' address in DNS order wins.
                If System.Text.RegularExpressions.Regex.Match(enderecos(I).ToString, "\b\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\b").Length <> 0 Then
                    ipEncontrado = enderecos(I).ToString
                    Exit For
                End If
            Next

            '-----------------------------------------------------------------------
            'Retorna 1° IP encontrado
            Return ipEncontrado
        Catch ex As Exception
            ' Any DNS failure yields an empty string, the same result as finding no IPv4 address.
            Return ""
        End Try
    End Function
End Class
