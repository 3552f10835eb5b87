' Stand-in for the Henry access terminal (Primme Acesso family): connection and framing of the simulator (STX | LEN lo | LEN hi | payload | XOR | ETX).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Uso: SimuladorHenry &lt;porta&gt; [--ip endereço] [--discar host:porta] [--batidas arquivo] [--modelo MODELO] [--numero N]
''' Sem --discar escuta a porta TCP (o programa conecta nele); com --discar é o terminal que liga para o programa (GPRS),
''' religando a cada conexão fechada. SimuladorHenry prisma &lt;pasta&gt; simula um relógio Prisma/Primme (TerminalPrisma).
''' </summary>
Public Module Programa

    Public ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Function Main(ByVal args As String()) As Integer
        If args.Length = 2 AndAlso args(0) = "prisma" Then TerminalPrisma.Executar(args(1)) : Return 0
        Dim porta As Integer = 3000, ip As String = "127.0.0.1", discar As String = Nothing
        Dim batidas As String = Nothing, modelo As String = "PRIMMEACESSO", numero As String = "1"
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i)
                Case "--ip" : i += 1 : ip = args(i)
                Case "--discar" : i += 1 : discar = args(i)
                Case "--batidas" : i += 1 : batidas = args(i)
                Case "--modelo" : i += 1 : modelo = args(i)
                Case "--numero" : i += 1 : numero = args(i)
                Case Else : porta = CInt(args(i))
            End Select
            i += 1
        End While
        Console.OutputEncoding = New UTF8Encoding(False)
        Dim terminal As New Terminal(ip, porta, modelo, numero, batidas)
        If discar Is Nothing Then
            Escutar(terminal, ip, porta)
            Console.WriteLine("Simulador Henry {0} escutando {1}:{2}", modelo, ip, porta)
            Thread.Sleep(Timeout.Infinite)
        Else
            Dim partes As String() = discar.Split(":"c)
            Console.WriteLine("Simulador Henry {0} discando para {1}", modelo, discar)
            Do
                Try
                    Dim cliente As New TcpClient()
                    cliente.Connect(partes(0), CInt(partes(1)))
                    Console.WriteLine("Conectado a {0}", discar)
                    Atender(terminal, cliente)
                Catch ex As SocketException
                End Try
                Thread.Sleep(1000)
            Loop
        End If
    End Function

    ''' <summary>Escuta ip:porta numa thread de fundo e atende cada conexão em outra; devolve o ouvinte (Stop encerra).</summary>
    Public Function Escutar(ByVal terminal As Terminal, ByVal ip As String, ByVal porta As Integer) As TcpListener
        Dim ouvinte As New TcpListener(IPAddress.Parse(ip), porta)
        ouvinte.Start()
        Dim t As New Thread(Sub()
                                Try
                                    Do
                                        Dim cliente As TcpClient = ouvinte.AcceptTcpClient()
                                        Dim atendente As New Thread(Sub() Atender(terminal, cliente)) With {.IsBackground = True}
                                        atendente.Start()
                                    Loop
                                Catch ex As Exception
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
        Return ouvinte
    End Function

    ''' <summary>Lê quadros do cliente até ele fechar; cada pedido recebe uma resposta num único Write.</summary>
    Public Sub Atender(ByVal terminal As Terminal, ByVal cliente As TcpClient)
        Using cliente
            Dim fluxo As NetworkStream = cliente.GetStream()
            Try
                Do
                    Dim pedido As Byte() = LerQuadro(fluxo)
                    If pedido Is Nothing Then Exit Do
                    Dim resposta As Byte() = terminal.Processar(pedido)
                    If resposta IsNot Nothing Then
                        Dim quadro As Byte() = MontarQuadro(resposta)
                        fluxo.Write(quadro, 0, quadro.Length)
                    End If
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>Devolve o payload de um quadro, ou Nothing quando a conexão fecha.</summary>
    Public Function LerQuadro(ByVal fluxo As Stream) As Byte()
        Dim inicio As Integer
        Do
            inicio = fluxo.ReadByte()
            If inicio < 0 Then Return Nothing
        Loop Until inicio = 2
        Dim cab As Byte() = LerBytes(fluxo, 2)
        If cab Is Nothing Then Return Nothing
        Dim resto As Byte() = LerBytes(fluxo, cab(0) + cab(1) * 256 + 2)
        If resto Is Nothing Then Return Nothing
        Dim payload(resto.Length - 3) As Byte
        Array.Copy(resto, payload, payload.Length)
        If resto(resto.Length - 2) <> SomaXor(cab, payload) OrElse resto(resto.Length - 1) <> 3 Then
            Console.WriteLine("Quadro com checksum ou ETX inválido descartado")
            Return New Byte() {}
        End If
        Return payload
    End Function

    Private Function LerBytes(ByVal fluxo As Stream, ByVal n As Integer) As Byte()
        Dim buf(n - 1) As Byte, lidos As Integer = 0
        While lidos < n
            Dim r As Integer = fluxo.Read(buf, lidos, n - lidos)
            If r <= 0 Then Return Nothing
            lidos += r
        End While
        Return buf
    End Function

    Public Function SomaXor(ByVal cab As Byte(), ByVal payload As Byte()) As Byte
        Dim x As Byte = cab(0) Xor cab(1)
        For Each b As Byte In payload
            x = x Xor b
        Next
        Return x
    End Function

    Public Function MontarQuadro(ByVal payload As Byte()) As Byte()
        Dim cab As Byte() = {CByte(payload.Length Mod 256), CByte(payload.Length \ 256)}
        Dim q As New List(Of Byte)(payload.Length + 5)
        q.Add(2) : q.AddRange(cab) : q.AddRange(payload) : q.Add(SomaXor(cab, payload)) : q.Add(3)
        Return q.ToArray()
    End Function

End Module
