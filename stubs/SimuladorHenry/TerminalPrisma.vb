' Stand-in for a Henry Prisma/Primme REP terminal (device): the link, the RA/EA login with AES, and the EV push of new punches.
Imports System.IO
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

''' <summary>
''' Relógio Prisma/Primme (tipos 18/19 e 26 do servidor). Uso: SimuladorHenry prisma &lt;pasta&gt;.
''' A pasta é a memória do relógio, em arquivos de texto:
'''   terminal.txt  chave=valor: Porta, ModoTcp (0 = espera o servidor, 1 = liga para Servidor:Porta),
'''                 Servidor, Usuario e Senha (com Usuario o relógio exige o login RA/EA e cifra tudo),
'''                 AjusteRelogio (milissegundos), VeraoInicio, VeraoFim, Empregador e as configurações (NR_EQUIP, ...);
'''   afd.txt       linhas AFD; uma marcação (tipo 3, 34 caracteres) acrescentada ao arquivo vai ao servidor como EV;
'''   usuarios.txt  pis;nome;matricula;cartao        digitais.txt  matricula;dedo;template em Base64.
''' </summary>
Public Class TerminalPrisma

    Private ReadOnly pasta As String
    Private ReadOnly ANSI As Encoding = Encoding.GetEncoding(1252)
    Private ReadOnly rsa As New RSACryptoServiceProvider(1024)
    Private ReadOnly trava As New Object
    Private stream As NetworkStream
    Private chaves As New List(Of Byte())
    Private linhasVistas As Integer
    ''' <summary>Eventos que uma sessão de comandos leu no lugar do online e devolveu: vão de novo.</summary>
    Private ReadOnly devolvidos As New List(Of String)

    Public Shared Sub Executar(ByVal pasta As String)
        Dim terminal As New TerminalPrisma(pasta)
        Dim vigia As New Thread(AddressOf terminal.VigiarAfd) With {.IsBackground = True}
        vigia.Start()
        terminal.Atender()
    End Sub

    Public Sub New(ByVal pasta As String)
        Me.pasta = Path.GetFullPath(pasta)
        If Not File.Exists(Arquivo("afd.txt")) Then File.WriteAllText(Arquivo("afd.txt"), "")
        linhasVistas = LinhasAfd().Count
    End Sub

    Private Sub Atender()
        Dim porta As Integer = CInt(Config("Porta", "3000"))
        If Config("ModoTcp", "0") = "1" Then
            Do
                Try
                    Using cliente As New TcpClient(Config("Servidor", "127.0.0.1"), porta)
                        Log("ligado ao servidor " & Config("Servidor", "127.0.0.1") & ":" & porta)
                        Sessao(cliente)
                    End Using
                Catch ex As SocketException
                End Try
                Thread.Sleep(1000)
            Loop
        Else
            Dim ouvinte As New TcpListener(Net.IPAddress.Any, porta)
            ouvinte.Start()
            Log("esperando o servidor na porta " & porta)
            Do
                Using cliente As TcpClient = ouvinte.AcceptTcpClient()
                    Log("servidor conectado")
                    Sessao(cliente)
                End Using
            Loop
        End If
    End Sub

    Private Sub Sessao(ByVal cliente As TcpClient)
        chaves.Clear()
        stream = cliente.GetStream()
        Try
            Do
                Dim dados() As Byte = LerQuadro()
                If dados Is Nothing Then Exit Do
                Responder(dados)
            Loop
        Catch ex As IOException
        Finally
            SyncLock trava
                stream = Nothing
            End SyncLock
            Log("conexao encerrada")
        End Try
    End Sub

    ''' <summary>Um quadro STX|tam_lo|tam_hi|dados|XOR|ETX; devolve os dados, ou Nothing quando a conexão fecha.</summary>
    Private Function LerQuadro() As Byte()
        Do
            Dim cabecalho() As Byte = LerBytes(3)
            If cabecalho Is Nothing Then Return Nothing
            If cabecalho(0) <> 2 Then Continue Do
            Dim resto() As Byte = LerBytes(cabecalho(1) + cabecalho(2) * 256 + 2)
            If resto Is Nothing Then Return Nothing
            Dim chk As Byte = cabecalho(1) Xor cabecalho(2)
            For i As Integer = 0 To resto.Length - 3
                chk = chk Xor resto(i)
            Next
            If chk <> resto(resto.Length - 2) OrElse resto(resto.Length - 1) <> 3 Then
                Log("quadro com XOR ou ETX errado descartado")
                Continue Do
            End If
            Array.Resize(resto, resto.Length - 2)
            Return resto
        Loop
    End Function

    Private Function LerBytes(ByVal quantidade As Integer) As Byte()
        Dim buffer(quantidade - 1) As Byte
        Dim lidos As Integer = 0
        Do While lidos < quantidade
            Dim n As Integer = stream.Read(buffer, lidos, quantidade - lidos)
            If n <= 0 Then Return Nothing
            lidos += n
        Loop
        Return buffer
    End Function

    ''' <summary>
    ''' Abre o pedido (aberto, ou IV + AES com uma das chaves de sessão desta conexão), executa o comando
    ''' e responde "indice+CMD+erro[+dados]", cifrado com a mesma chave do pedido.
    ''' </summary>
    Private Sub Responder(ByVal dados() As Byte)
        Dim chave() As Byte = Nothing
        Dim texto As String = ANSI.GetString(dados)
        If Not EhPedidoAberto(texto) Then
            texto = Nothing
            For i As Integer = chaves.Count - 1 To 0 Step -1
                Try
                    Dim aberto As String = ANSI.GetString(Aes(chaves(i), dados, False))
                    If EhPedidoAberto(aberto) Then
                        texto = aberto
                        chave = chaves(i)
                        Exit For
                    End If
                Catch ex As CryptographicException
                End Try
            Next
            If texto Is Nothing Then
                Log("pacote cifrado com chave desconhecida descartado")
                Return
            End If
        End If
        Dim partes() As String = texto.Split(New Char() {"+"c}, 4)
        Dim cmd As String = partes(1)
        Dim corpo As String = If(partes.Length > 3, partes(3), "")
        Log("<- " & If(chave Is Nothing, "", "[AES] ") & texto)
        If cmd = "EV" Then
            SyncLock devolvidos
                devolvidos.Add(corpo.Substring(3))
            End SyncLock
            Return
        End If
        Dim erro As Integer = 0
        Dim resposta As String
        If chave Is Nothing AndAlso cmd <> "RA" AndAlso cmd <> "EA" AndAlso Config("Usuario", "") <> "" Then
            erro = 13
            resposta = ""
        Else
            resposta = Executar(cmd, corpo, erro)
        End If
        Dim saida As String = partes(0) & "+" & cmd & "+" & erro.ToString("000") & If(resposta = "", "", "+" & resposta)
        Log("-> " & saida)
        Enviar(ANSI.GetBytes(saida), chave)
        If cmd = "EA" AndAlso erro = 0 Then chaves.Add(chaveNova)
    End Sub

    Private Shared Function EhPedidoAberto(ByVal texto As String) As Boolean
        Return texto.Length >= 6 AndAlso Char.IsDigit(texto(0)) AndAlso Char.IsDigit(texto(1)) AndAlso texto(2) = "+"c AndAlso texto.IndexOf("+"c, 3) > 3
    End Function

    Private Sub Enviar(ByVal dados() As Byte, ByVal chave() As Byte)
        If chave IsNot Nothing Then dados = Aes(chave, dados, True)
        Dim quadro(dados.Length + 4) As Byte
        quadro(0) = 2
        quadro(1) = CByte(dados.Length Mod 256)
        quadro(2) = CByte(dados.Length \ 256)
        dados.CopyTo(quadro, 3)
        For i As Integer = 1 To dados.Length + 2
            quadro(dados.Length + 3) = quadro(dados.Length + 3) Xor quadro(i)
        Next
        quadro(dados.Length + 4) = 3
        SyncLock trava
            If stream IsNot Nothing Then stream.Write(quadro, 0, quadro.Length)
        End SyncLock
    End Sub

    ''' <summary>IV(16) + AES-CBC/PKCS7.</summary>
    Private Shared Function Aes(ByVal chave() As Byte, ByVal dados() As Byte, ByVal cifrar As Boolean) As Byte()
        Using alg As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
            alg.Key = chave
            If cifrar Then
                alg.GenerateIV()
                Dim cifrado() As Byte = alg.CreateEncryptor().TransformFinalBlock(dados, 0, dados.Length)
                Dim retorno(15 + cifrado.Length) As Byte
                alg.IV.CopyTo(retorno, 0)
                cifrado.CopyTo(retorno, 16)
                Return retorno
            End If
            If dados.Length < 32 Then Throw New CryptographicException("curto")
            Dim iv(15) As Byte
            Array.Copy(dados, iv, 16)
            alg.IV = iv
            Return alg.CreateDecryptor().TransformFinalBlock(dados, 16, dados.Length - 16)
        End Using
    End Function

    Private chaveNova() As Byte

    ''' <summary>RA: a chave pública; EA: usuário, senha e chave AES cifrados com ela, conferidos com terminal.txt.</summary>
    Private Function Login(ByVal cmd As String, ByVal corpo As String, ByRef erro As Integer) As String
        If cmd = "RA" Then
            Dim p As RSAParameters = rsa.ExportParameters(False)
            Return Convert.ToBase64String(p.Modulus) & "]" & Convert.ToBase64String(p.Exponent)
        End If
        Try
            Dim campos() As String = Encoding.UTF8.GetString(rsa.Decrypt(Convert.FromBase64String(corpo), False)).Split("]"c)
            If campos(0) <> Config("Usuario", "") OrElse campos(1) <> Config("Senha", "") Then
                Log("login recusado para o usuario " & campos(0))
                erro = 11
                Return ""
            End If
            chaveNova = Convert.FromBase64String(campos(2))
            Log("login aceito; dados cifrados com AES a partir daqui")
        Catch ex As Exception
            erro = 12
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Olha afd.txt a cada 200 ms; cada marcação nova (e cada evento devolvido) vai ao servidor conectado num
    ''' quadro EV, cifrado com a chave do primeiro login da conexão (o do online; uma sessão de configuração faz o seu depois).
    ''' </summary>
    Private Sub VigiarAfd()
        Do
            Thread.Sleep(200)
            Try
                Dim linhas As List(Of String) = LinhasAfd()
                Dim eventos As New List(Of String)
                SyncLock devolvidos
                    eventos.AddRange(devolvidos)
                    devolvidos.Clear()
                End SyncLock
                eventos.AddRange(linhas.Skip(linhasVistas))
                For Each linha As String In eventos
                    If linha.Length >= 34 AndAlso linha(9) = "3"c AndAlso stream IsNot Nothing Then
                        Dim chave() As Byte = If(chaves.Count > 0, chaves(0), Nothing)
                        Log("-> evento " & linha)
                        Enviar(ANSI.GetBytes("01+EV+000+EV" & If(chave Is Nothing, "]", "[") & linha), chave)
                    End If
                Next
                linhasVistas = linhas.Count
            Catch ex As IOException
            End Try
        Loop
    End Sub

    Private Sub Log(ByVal texto As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss") & " prisma " & texto)
    End Sub

End Class
