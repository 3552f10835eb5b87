' Stand-in for a Henry Prisma/Primme REP terminal (device): the commands, answered from its files (terminal.txt, afd.txt, usuarios.txt, digitais.txt).
Imports System.Globalization
Imports System.IO
Imports System.Linq

Partial Public Class TerminalPrisma

    Private Const FORMATO_DATA As String = "dd/MM/yyyy HH:mm:ss"
    Private nsrColetado As Integer

    ''' <summary>Executa um comando; erro recebe o código devolvido no cabeçalho (0 = ok, 22 = usuário não encontrado).</summary>
    Private Function Executar(ByVal cmd As String, ByVal corpo As String, ByRef erro As Integer) As String
        Dim campos() As String = corpo.Split("]"c)
        Select Case cmd
            Case "RA", "EA"
                Return Login(cmd, corpo, erro)
            Case "RQ"
                Return campos(0) & "]" & Status(campos(0))
            Case "RR"
                ' "N]quantidade]primeiro NSR" → "n]linha CRLF linha CRLF ..."
                Dim linhas = LinhasAfd().Where(Function(l) Nsr(l) >= CInt(campos(2))).Take(CInt(campos(1))).ToList()
                If linhas.Count > 0 Then nsrColetado = Math.Max(nsrColetado, Nsr(linhas.Last()))
                Return linhas.Count & "]" & String.Concat(linhas.Select(Function(l) l & vbCrLf))
            Case "EH"
                Dim anterior As Date = Relogio()
                Dim nova As Date = Date.ParseExact(campos(0), FORMATO_DATA, CultureInfo.InvariantCulture)
                SalvarConfig("AjusteRelogio", CLng((nova - Date.Now).TotalMilliseconds).ToString())
                SalvarConfig("VeraoInicio", campos(1))
                SalvarConfig("VeraoFim", campos(2))
                AcrescentarAfd("4" & anterior.ToString("ddMMyyyyHHmm") & nova.ToString("ddMMyyyyHHmm"))
            Case "RH"
                Return Relogio().ToString(FORMATO_DATA, CultureInfo.InvariantCulture) & "]" & Config("VeraoInicio", "") & "]" & Config("VeraoFim", "")
            Case "EU"
                Return Usuarios(corpo.Substring(corpo.IndexOf("+"c) + 1).Split("]"c), erro)
            Case "EE"
                ' "tipo]documento]cei]razão social]local": CNPJ (1) tem 14 dígitos e CPF (2) 11
                If campos.Length < 5 OrElse campos(1).Length <> If(campos(0) = "1", 14, 11) OrElse Not campos(1).All(AddressOf Char.IsDigit) Then
                    erro = 30
                Else
                    SalvarConfig("Empregador", corpo)
                End If
            Case "RD"
                Dim digitais = LinhasArquivo("digitais.txt").Select(Function(l) l.Split(";"c)).ToList()
                If campos(0) = "L" Then
                    Dim pagina() As String = campos(1).Split("}"c)
                    Dim lista = digitais.Select(Function(d) d(0)).Distinct().Skip(CInt(pagina(1))).Take(CInt(pagina(0))).ToList()
                    Return lista.Count & "+" & String.Join("]", lista)
                End If
                Dim dedos = digitais.Where(Function(d) d(0) = campos(1)).Select(Function(d) d(1) & "}" & d(2)).ToList()
                Return dedos.Count & "+" & String.Join("]", dedos)
            Case "ED"
                ' "D]matricula]dedo}template]..." grava (troca o mesmo dedo); "E]matricula" apaga todas
                Dim digitais = LinhasArquivo("digitais.txt").Where(Function(l) l.Split(";"c)(0) <> campos(1) OrElse
                                   (campos(0) = "D" AndAlso Not campos.Skip(2).Any(Function(c) c.Split("}"c)(0) = l.Split(";"c)(1)))).ToList()
                If campos(0) = "D" Then digitais.AddRange(campos.Skip(2).Select(Function(c) campos(1) & ";" & c.Replace("}", ";")))
                File.WriteAllLines(Arquivo("digitais.txt"), digitais)
            Case "RC"
                Return String.Concat(campos.Where(Function(c) c <> "").Select(Function(c) c & "[" & Config(c, PadraoConfig(c)) & "]"))
            Case "EC"
                For Each item As String In campos.Where(Function(c) c.Contains("["))
                    SalvarConfig(item.Substring(0, item.IndexOf("["c)), item.Substring(item.IndexOf("["c) + 1))
                Next
            Case Else
                erro = 1
        End Select
        Return ""
    End Function

    Private Function Status(ByVal codigo As String) As String
        Select Case codigo
            Case "D" : Return LinhasArquivo("digitais.txt").Count.ToString()
            Case "U" : Return LinhasArquivo("usuarios.txt").Count.ToString()
            Case "C" : Return LinhasArquivo("usuarios.txt").Where(Function(l) l.Split(";"c)(3) <> "").Count().ToString()
            Case "RNC" : Return LinhasAfd().Where(Function(l) Nsr(l) > nsrColetado).Count().ToString()
            Case Else : Return LinhasAfd().Count.ToString()
        End Select
    End Function

    ''' <summary>
    ''' "I[pis[nome[matricula[cartao" inclui ou altera, "E[pis[..." exclui; responde "n+r]r..." (0 = ok,
    ''' 1 = PIS inválido, 22 = não cadastrado) e grava o registro tipo 5 no AFD.
    ''' </summary>
    Private Function Usuarios(ByVal registros() As String, ByRef erro As Integer) As String
        Dim lista = LinhasArquivo("usuarios.txt")
        Dim retornos As New List(Of String)
        For Each registro As String In registros
            Dim c() As String = (registro & "[[[[").Split("["c)
            Dim pis As String = c(1).PadLeft(12, "0"c)
            Dim existe As Integer = lista.FindIndex(Function(l) l.Split(";"c)(0) = pis)
            Dim r As Integer = 0
            If c(1).Length < 11 OrElse c(1).Length > 12 OrElse Not c(1).All(AddressOf Char.IsDigit) Then
                r = 1
            ElseIf c(0) = "E" Then
                If existe < 0 Then r = 22 Else lista.RemoveAt(existe)
            Else
                Dim linha As String = pis & ";" & c(2) & ";" & c(3) & ";" & c(4)
                If existe < 0 Then lista.Add(linha) Else lista(existe) = linha
            End If
            If r = 0 Then AcrescentarAfd("5" & Relogio().ToString("ddMMyyyyHHmm") & If(c(0) = "E", "E", If(existe < 0, "I", "A")) & pis & c(2).PadRight(52).Substring(0, 52))
            If r <> 0 Then erro = r
            retornos.Add(r.ToString())
        Next
        File.WriteAllLines(Arquivo("usuarios.txt"), lista)
        Return retornos.Count & "+" & String.Join("]", retornos)
    End Function

    Private Function PadraoConfig(ByVal chave As String) As String
        Select Case chave
            Case "NR_EQUIP" : Return "1"
            Case "VOLUME" : Return "5"
            Case "BEEP_TECLADO" : Return "H"
            Case "PORTA_TCP" : Return Config("Porta", "3000")
            Case "IP" : Return "127.0.0.1"
            Case Else : Return ""
        End Select
    End Function

    Private Function Relogio() As Date
        Return Date.Now.AddMilliseconds(CLng(Config("AjusteRelogio", "0")))
    End Function

    Private Shared Function Nsr(ByVal linha As String) As Integer
        Dim valor As Integer
        Integer.TryParse(linha.Substring(0, Math.Min(9, linha.Length)), valor)
        Return valor
    End Function

    Private Sub AcrescentarAfd(ByVal registro As String)
        SyncLock trava
            Dim linhas As List(Of String) = LinhasAfd()
            File.AppendAllText(Arquivo("afd.txt"), (If(linhas.Count = 0, 0, Nsr(linhas.Last())) + 1).ToString("000000000") & registro & vbCrLf)
        End SyncLock
    End Sub

    Private Function LinhasAfd() As List(Of String)
        Return LinhasArquivo("afd.txt")
    End Function

    Private Function LinhasArquivo(ByVal nome As String) As List(Of String)
        If Not File.Exists(Arquivo(nome)) Then Return New List(Of String)
        Return File.ReadAllLines(Arquivo(nome), ANSI).Where(Function(l) l.Trim() <> "").ToList()
    End Function

    Private Function Arquivo(ByVal nome As String) As String
        Return Path.Combine(pasta, nome)
    End Function

    Private Function Config(ByVal chave As String, ByVal padrao As String) As String
        For Each linha As String In LinhasArquivo("terminal.txt")
            Dim p As Integer = linha.IndexOf("="c)
            If p > 0 AndAlso String.Compare(linha.Substring(0, p).Trim(), chave, True) = 0 Then Return linha.Substring(p + 1).Trim()
        Next
        Return padrao
    End Function

    Private Sub SalvarConfig(ByVal chave As String, ByVal valor As String)
        Dim linhas = LinhasArquivo("terminal.txt").Where(Function(l) String.Compare(l.Split("="c)(0).Trim(), chave, True) <> 0).ToList()
        linhas.Add(chave & "=" & valor)
        File.WriteAllLines(Arquivo("terminal.txt"), linhas)
    End Sub

End Class
