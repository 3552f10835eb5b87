' Stand-in for an SMTP server (the Email_Servidor_SMTP setting): stores each mail received as a .eml file.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' ServidorSmtp.exe porta [pasta]: escuta em 127.0.0.1:porta e grava cada mensagem recebida em pasta (padrão
''' "emails" na pasta atual) como aaaaMMdd-HHmmss-fff-n.eml (cabeçalhos e corpo como chegaram).
''' </summary>
Module Programa

    Private s_pasta As String
    Private s_contador As Integer

    Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.WriteLine("Uso: ServidorSmtp.exe porta [pasta]")
            Return
        End If
        s_pasta = Path.GetFullPath(If(args.Length > 1, args(1), "emails"))
        Directory.CreateDirectory(s_pasta)
        Dim ouvinte As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        ouvinte.Start()
        Console.WriteLine("ServidorSmtp em 127.0.0.1:" & args(0) & ", mensagens em " & s_pasta)
        While True
            Dim cliente As TcpClient = ouvinte.AcceptTcpClient()
            Dim t As New Thread(Sub() Atender(cliente)) With {.IsBackground = True}
            t.Start()
        End While
    End Sub

    Private Sub Atender(ByVal cliente As TcpClient)
        Try
            Using cliente
                Dim fluxo As NetworkStream = cliente.GetStream()
                Dim leitor As New StreamReader(fluxo, Encoding.ASCII)
                Dim escritor As New StreamWriter(fluxo, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                escritor.WriteLine("220 ServidorSmtp pronto")
                Dim remetente As String = "", destinos As New List(Of String)
                Do
                    Dim linha As String = leitor.ReadLine()
                    If linha Is Nothing Then Exit Do
                    Dim comando As String = linha.ToUpperInvariant()
                    ' EHLO gets a single 250 line with no extensions, so a client sees no AUTH or
                    ' STARTTLS; those commands get 502 here.
                    If comando.StartsWith("EHLO") OrElse comando.StartsWith("HELO") Then
                        escritor.WriteLine("250 ServidorSmtp")
                    ElseIf comando.StartsWith("MAIL FROM:") Then
                        remetente = linha.Substring(10).Trim()
                        destinos.Clear()
                        escritor.WriteLine("250 OK")
                    ElseIf comando.StartsWith("RCPT TO:") Then
                        destinos.Add(linha.Substring(8).Trim())
                        escritor.WriteLine("250 OK")
                    ElseIf comando = "DATA" Then
                        escritor.WriteLine("354 Termine com <CRLF>.<CRLF>")
                        Dim texto As New StringBuilder
                        Do
                            Dim l As String = leitor.ReadLine()
                            If l Is Nothing OrElse l = "." Then Exit Do
                            texto.AppendLine(If(l.StartsWith(".."), l.Substring(1), l))
                        Loop
                        Dim n As Integer = Interlocked.Increment(s_contador)
                        Dim arquivo As String = Path.Combine(s_pasta, Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & n & ".eml")
                        File.WriteAllText(arquivo, "X-Envelope-From: " & remetente & vbCrLf & "X-Envelope-To: " & String.Join(", ", destinos) & vbCrLf & texto.ToString())
                        Console.WriteLine("Mensagem gravada: " & arquivo)
                        escritor.WriteLine("250 OK")
                    ElseIf comando = "QUIT" Then
                        escritor.WriteLine("221 Tchau")
                        Exit Do
                    ElseIf comando = "RSET" OrElse comando = "NOOP" Then
                        escritor.WriteLine("250 OK")
                    Else
                        escritor.WriteLine("502 Comando nao implementado")
                    End If
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

End Module
