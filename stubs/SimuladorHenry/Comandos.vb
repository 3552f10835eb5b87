' Stand-in for the Henry access terminal (Primme Acesso family): the terminal's memory and its answers to each command.
Imports System.Globalization
Imports System.IO

''' <summary>
''' Memória do terminal simulado: configuração, mensagens padrão, relógio, usuários, cartões, digitais,
''' horários/períodos e batidas (lidas de um arquivo texto que faz o papel de quem passa no terminal).
''' Cada comando tem um tratador em Tratadores; outros arquivos podem acrescentar os seus em RegistrarExtensoes.
''' </summary>
Partial Public Class Terminal

    Public Class Usuario
        Public Indice, Nome, QtdeReferencias, Referencias As String
    End Class

    Public Class Batida
        Public NSR As Long, Tipo As Integer, Matricula As String, DataHora As Date, Sentido As Integer, Periferico As Integer, Coletada As Boolean
    End Class

    Public ReadOnly Configuracao As New Dictionary(Of String, String)
    Public Mensagens As String() = {"3", "", "5", "", "3", "", "5", ""}
    Public DiferencaRelogio As TimeSpan
    ''' <summary>Início e fim do horário de verão do último EH, "dd/MM/yy]dd/MM/yy".</summary>
    Public HorarioVerao As String
    Public ReadOnly Usuarios As New Dictionary(Of String, Usuario)
    ''' <summary>Cartões pelo número; o valor guarda os campos recebidos no ECAR (sem a ação).</summary>
    Public ReadOnly Cartoes As New Dictionary(Of String, String)
    ''' <summary>Digitais por identificador, e por dedo dentro dele (template como texto Latin-1, byte a byte).</summary>
    Public ReadOnly Digitais As New Dictionary(Of String, SortedDictionary(Of Integer, String))
    Public ReadOnly Horarios As New Dictionary(Of String, String)
    Public ReadOnly Periodos As New Dictionary(Of String, String)
    Public ReadOnly Batidas As New List(Of Batida)
    Public ReadOnly Tratadores As New Dictionary(Of String, Func(Of String, String, String))
    Private ReadOnly _arquivoBatidas As String
    Private _linhasLidas As Integer

    Public Sub New(ByVal ip As String, ByVal porta As Integer, ByVal modelo As String, ByVal numeroEquip As String, ByVal arquivoBatidas As String)
        _arquivoBatidas = arquivoBatidas
        For Each par As String In ("NR_EQUIP[" & numeroEquip & "]VOLUME[7]MSG_DISPLAY[SIMULADOR]BEEP_TECLADO[H]GER_INTELIGENTE[D]SENHA_MENU[1234]" &
            "LAYOUT_TECLADO_USB[A]LEITOR_VER_DIG[D]MODELO[" & modelo & "]LEITOR_CARTAO[B]VERSAO_PRODUTO[SIM 1.0]VERSAO_PROTOCOLO[1]" &
            "TIPO_VALIDA[F]ARMAZENA_REGISTRO[T]VALIDACAO_OFF[H]TIMEOUT_ON[3]ESPERA_OFF[5]TEMPO_PASSBACK[0]DIRECAO_PASSBACK[D]" &
            "ACESSO_USUARIO[B]ATIVA_MASTER[D]VERIF_VALIDADE[D]VERIF_HORARIO[D]GRAVACAO_CICLICA[H]IP[" & ip & "]MASC_SUBREDE[255.255.255.0]" &
            "DNS[" & ip & "]GATEWAY[" & ip & "]MAC[00:11:22:33:44:55]PORTA_TCP[" & porta & "]VEL_SERIAL[9600]TIPO_COM[T]CON_SEGURA[D]" &
            "IP_CON_SEGURA[]CRIPTO_EN[D]CRIPTO_KEY[]DSP_SENSIBILIDADE[55]DSP_SEGURANCA[54]DSP_QLDE_IMG[49]MODO_RAPIDO[0]" &
            "MIN_BIO_QUALITY[70]AUTO_ON[D]1:N[H]LUMINOSIDADE[I]LEITOR_1[B}E]LEITOR_2[B}S]LEITOR_3[M}A]LEITOR_4[N}E]LEITOR_5[N}E]" &
            "TECLADO[K}E]ENTRADA_DIGITAL1[D}]ENTRADA_DIGITAL2[D}]ENTRADA_DIGITAL3[D}]ENTRADA_DIGITAL4[D}]RELE1[E}5]RELE2[S}5]" &
            "RELE3[D}1]TAMPER_EXTERNO[D]MODO_CADASTRO[N]DHCP[D]").Split("]"c)
            GuardarConfiguracao(par)
        Next
        Tratadores("RC") = AddressOf ReceberConfiguracao
        Tratadores("EC") = AddressOf EnviarConfiguracao
        Tratadores("EMSG") = Function(v, c) Guardar(Sub() Mensagens = (c & "[[[[[[[[").Split("["c).Take(8).ToArray(), "mensagens padrão: " & c)
        Tratadores("RMSG") = Function(v, c) Ok(String.Join("[", Mensagens) & "[")
        Tratadores("EH") = AddressOf AcertarRelogio
        Tratadores("RQ") = AddressOf Status
        Tratadores("RR") = AddressOf LerBatidas
        Tratadores("ER") = AddressOf ConfirmarBatidas
        Tratadores("RU") = Function(v, c) Listar(Usuarios.Values.OrderBy(Function(u) Numero(u.Indice)).Select(Function(u) String.Join("[", u.Indice, u.Nome, "", u.QtdeReferencias, u.Referencias)), c)
        Tratadores("RCAR") = Function(v, c) Listar(Cartoes.OrderBy(Function(p) Numero(p.Key)).Select(Function(p) p.Value), c)
        Tratadores("EU") = AddressOf EnviarUsuarios
        Tratadores("ECAR") = AddressOf EnviarCartoes
        Tratadores("EHOR") = Function(v, c) Cadastrar(Horarios, "horário", c)
        Tratadores("EPER") = Function(v, c) Cadastrar(Periodos, "período", c)
        Tratadores("RD") = AddressOf LerDigitais
        Tratadores("ED") = AddressOf GravarDigitais
        RegistrarExtensoes()
        LerArquivoBatidas()
    End Sub

    ''' <summary>Ponto de extensão: outro arquivo da classe pode acrescentar tratadores (e.g. login, eventos).</summary>
    Partial Private Sub RegistrarExtensoes()
    End Sub

    ''' <summary>Ponto de extensão para transformar o payload recebido antes da leitura (e.g. decifrar).</summary>
    Partial Private Sub TratarRecebido(ByRef payload As Byte())
    End Sub

    ''' <summary>Ponto de extensão para transformar o payload da resposta antes do envio (e.g. cifrar).</summary>
    Partial Private Sub TratarEnviado(ByRef payload As Byte())
    End Sub

    ''' <summary>Pedido "66+CMD+VER[+corpo]" → resposta "66+CMD+ERR+dados".</summary>
    Public Function Processar(ByVal payload As Byte()) As Byte()
        TratarRecebido(payload)
        If payload Is Nothing OrElse payload.Length = 0 Then Return Nothing
        Dim partes As String() = Programa.Latin1.GetString(payload).Split({"+"c}, 4)
        If partes.Length < 3 Then Return Nothing
        Dim cmd As String = partes(1), corpo As String = If(partes.Length > 3, partes(3), "")
        Dim resultado As String
        Dim visivel As String = If(corpo.Contains("{"), corpo.Substring(0, corpo.IndexOf("{"c) + 1) & "<template>", corpo)
        Console.WriteLine("<- {0} {1}", cmd, If(visivel.Length > 100, visivel.Substring(0, 100) & "…", visivel))
        SyncLock Me
            LerArquivoBatidas()
            Dim tratador As Func(Of String, String, String) = Nothing
            If Tratadores.TryGetValue(cmd, tratador) Then
                Try
                    resultado = tratador(partes(2), corpo)
                Catch ex As Exception
                    Console.WriteLine("{0}: pedido inválido ({1})", cmd, ex.Message)
                    resultado = Erro("2")
                End Try
            Else
                Console.WriteLine("{0}: comando desconhecido", cmd)
                resultado = Erro("1")
            End If
        End SyncLock
        Dim resposta As Byte() = Programa.Latin1.GetBytes(partes(0) & "+" & cmd & "+" & resultado)
        TratarEnviado(resposta)
        Return resposta
    End Function

    Public Shared Function Ok(ByVal dados As String) As String
        Return "000+" & dados
    End Function

    Public Shared Function Erro(ByVal codigo As String) As String
        Return codigo & "+"
    End Function

    Private Shared Function Guardar(ByVal acao As Action, ByVal log As String) As String
        acao()
        Console.WriteLine(log)
        Return Ok("")
    End Function

    Private Shared Function Numero(ByVal s As String) As Decimal
        Dim n As Decimal
        Decimal.TryParse(s, n)
        Return n
    End Function

    Private Sub GuardarConfiguracao(ByVal par As String)
        Dim p As Integer = par.IndexOf("["c)
        If p > 0 Then Configuracao(par.Substring(0, p)) = par.Substring(p + 1)
    End Sub

    Private Function ReceberConfiguracao(ByVal versao As String, ByVal corpo As String) As String
        Dim pedidas = corpo.Split("]"c).Where(Function(k) Configuracao.ContainsKey(k))
        Return Ok(String.Join("]", pedidas.Select(Function(k) k & "[" & Configuracao(k))) & "]")
    End Function

    Private Function EnviarConfiguracao(ByVal versao As String, ByVal corpo As String) As String
        For Each par As String In corpo.Split("]"c)
            Dim p As Integer = par.IndexOf("["c)
            If p > 0 AndAlso (Not Configuracao.ContainsKey(par.Substring(0, p)) OrElse Configuracao(par.Substring(0, p)) <> par.Substring(p + 1)) Then
                Console.WriteLine("configuração: {0} = {1}", par.Substring(0, p), par.Substring(p + 1))
            End If
            GuardarConfiguracao(par)
        Next
        Return Ok("")
    End Function

    ''' <summary>Relógio do terminal: a hora do sistema mais a diferença acertada pelo último EH.</summary>
    Public ReadOnly Property Relogio As Date
        Get
            Return Date.Now + DiferencaRelogio
        End Get
    End Property

    Private Function AcertarRelogio(ByVal versao As String, ByVal corpo As String) As String
        Dim campos As String() = corpo.Split("]"c)
        DiferencaRelogio = Date.ParseExact(campos(0), "dd/MM/yy HH:mm:ss", CultureInfo.InvariantCulture) - Date.Now
        HorarioVerao = campos(1) & "]" & campos(2)
        Console.WriteLine("relógio acertado: {0:dd/MM/yyyy HH:mm:ss} (horário de verão {1} a {2})", Relogio, campos(1), campos(2))
        Return Ok("")
    End Function

    Private Function Status(ByVal versao As String, ByVal corpo As String) As String
        Dim valor As String
        Select Case corpo
            Case "D" : valor = Digitais.Values.Sum(Function(d) d.Count).ToString()
            Case "U" : valor = Usuarios.Count.ToString()
            Case "R" : valor = Batidas.Count.ToString()
            Case "RNC" : valor = Batidas.LongCount(Function(b) Not b.Coletada).ToString()
            Case "C" : valor = Cartoes.Count.ToString()
            Case "TP" : valor = "0"
            Case Else : Return Erro("1")
        End Select
        Return Ok(corpo & "]" & valor)
    End Function

    ''' <summary>Acrescenta as linhas novas do arquivo de batidas: "dd/MM/yyyy HH:mm:ss;identificador;E|S[;tipo[;periférico]]" (tipo 1 liberado, 30 negado).</summary>
    Private Sub LerArquivoBatidas()
        If String.IsNullOrEmpty(_arquivoBatidas) OrElse Not File.Exists(_arquivoBatidas) Then Return
        Dim linhas As String() = File.ReadAllLines(_arquivoBatidas)
        For i As Integer = _linhasLidas To linhas.Length - 1
            Dim c As String() = linhas(i).Split(";"c)
            If c.Length >= 3 Then
                Batidas.Add(New Batida With {.NSR = Batidas.Count + 1, .DataHora = Date.ParseExact(c(0).Trim(), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture),
                    .Matricula = c(1).Trim(), .Sentido = If(c(2).Trim().ToUpper() = "S", 2, 1),
                    .Tipo = If(c.Length > 3, CInt(c(3)), 1), .Periferico = If(c.Length > 4, CInt(c(4)), 1)})
                Console.WriteLine("batida {0}: {1} em {2}", Batidas.Count, c(1).Trim(), c(0).Trim())
            End If
        Next
        _linhasLidas = linhas.Length
    End Sub

    ''' <summary>"C]qtde]0": as próximas não coletadas; "T]qtde]nsr": a partir de um NSR (sem confirmação).</summary>
    Private Function LerBatidas(ByVal versao As String, ByVal corpo As String) As String
        Dim c As String() = corpo.Split("]"c)
        Dim qtde As Integer = CInt(c(1))
        Dim lista As List(Of Batida)
        If c(0) = "T" Then
            lista = Batidas.Where(Function(b) b.NSR >= CLng(c(2))).Take(qtde).ToList()
            If lista.Count = 0 AndAlso Configuracao("MODELO") = "ACESSO" Then Return Erro("50")
        Else
            lista = Batidas.Where(Function(b) Not b.Coletada).Take(qtde).ToList()
        End If
        If lista.Count = 0 Then Return Ok("")
        Return Ok(lista.Count & "+" & String.Join("]", lista.Select(Function(b) String.Join("[", b.NSR, b.Tipo, b.Matricula,
            b.DataHora.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture), b.Sentido, 0, b.Periferico))))
    End Function

    Private Function ConfirmarBatidas(ByVal versao As String, ByVal corpo As String) As String
        Dim nsrs As String() = corpo.Substring(corpo.IndexOf("+"c) + 1).Split("]"c)
        For Each b As Batida In Batidas.Where(Function(x) nsrs.Contains(x.NSR.ToString()))
            b.Coletada = True
        Next
        Console.WriteLine("batidas coletadas: {0}", String.Join(", ", nsrs))
        Return Ok("")
    End Function

    ''' <summary>Pedido "qtde]início": devolve "n+" e os registros a partir da posição pedida.</summary>
    Private Shared Function Listar(ByVal registros As IEnumerable(Of String), ByVal corpo As String) As String
        Dim c As String() = corpo.Split("]"c)
        Dim bloco As List(Of String) = registros.Skip(CInt(c(1))).Take(CInt(c(0))).ToList()
        Return Ok(bloco.Count & "+" & String.Join("]", bloco))
    End Function

    ''' <summary>"n+AÇÃO[índice[nome[[qtdeRefs[refs]…": responde "n+r1]r2…", 0 aceito, senão a posição (1…) recusada.</summary>
    Private Function EnviarUsuarios(ByVal versao As String, ByVal corpo As String) As String
        Dim registros As String() = corpo.Substring(corpo.IndexOf("+"c) + 1).Split("]"c)
        Dim resultado As New List(Of String)
        For i As Integer = 0 To registros.Length - 1
            Dim f As String() = registros(i).Split("["c)
            If f.Length < 6 OrElse Numero(f(1)) <= 0 OrElse (f(0) <> "E" AndAlso f(2).Trim() = "") Then
                resultado.Add((i + 1).ToString())
                Continue For
            End If
            If f(0) = "E" Then
                Usuarios.Remove(f(1))
                For Each cartao As String In Cartoes.Where(Function(p) p.Value.Split("["c)(0) = f(1)).Select(Function(p) p.Key).ToList()
                    Cartoes.Remove(cartao)
                Next
            Else
                Usuarios(f(1)) = New Usuario With {.Indice = f(1), .Nome = f(2), .QtdeReferencias = f(4), .Referencias = f(5)}
            End If
            Console.WriteLine("usuário {0} {1} {2}", f(0), f(1), f(2))
            resultado.Add("0")
        Next
        Return Ok(registros.Length & "+" & String.Join("]", resultado))
    End Function

    ''' <summary>"n+AÇÃO[índice[número[validade…": guarda o cartão pelo número (E apaga).</summary>
    Private Function EnviarCartoes(ByVal versao As String, ByVal corpo As String) As String
        Dim registros As String() = corpo.Substring(corpo.IndexOf("+"c) + 1).Split("]"c)
        For Each r As String In registros
            Dim f As String() = r.Split("["c)
            If f.Length < 3 OrElse f(2) = "" Then Continue For
            If f(0) = "E" Then Cartoes.Remove(f(2)) Else Cartoes(f(2)) = r.Substring(r.IndexOf("["c) + 1)
            Console.WriteLine("cartão {0} {1} (usuário {2})", f(0), f(2), f(1))
        Next
        Return Ok(registros.Length & "+" & String.Join("]", registros.Select(Function(x) "0")))
    End Function

    Private Shared Function Cadastrar(ByVal tabela As Dictionary(Of String, String), ByVal nome As String, ByVal corpo As String) As String
        For Each r As String In corpo.Substring(corpo.IndexOf("+"c) + 1).Split("]"c)
            Dim f As String() = r.Split("["c)
            If f.Length < 2 Then Continue For
            Select Case f(0)
                Case "E" : tabela.Remove(f(1))
                Case "L" : tabela.Clear()
                Case Else : tabela(f(1)) = r.Substring(r.IndexOf("["c) + 1)
            End Select
            Console.WriteLine("{0} {1} {2}", nome, f(0), r.Substring(r.IndexOf("["c) + 1))
        Next
        Return Ok("")
    End Function

    ''' <summary>RD: "L]limite}início" lista os identificadores com digitais (erro 26 no fim);
    ''' "D]id" devolve "D]id}n}" e, por dedo, "dedo{template"; "T]id}G}N}0" (F1000) devolve "T]id}G}N}dedo}tamanho{template".</summary>
    Private Function LerDigitais(ByVal versao As String, ByVal corpo As String) As String
        Dim sep As Integer = corpo.IndexOf("]"c)
        Dim tipo As String = corpo.Substring(0, sep), resto As String() = corpo.Substring(sep + 1).Split("}"c)
        If tipo = "L" Then
            Dim ids As List(Of String) = Digitais.Where(Function(p) p.Value.Count > 0).Select(Function(p) p.Key).OrderBy(Function(k) Numero(k)).
                Skip(CInt(resto(1))).Take(CInt(resto(0))).ToList()
            If ids.Count = 0 Then Return Erro("26")
            Return Ok("L]" & ids.Count & "+" & String.Join("]", ids))
        End If
        Dim dedos As SortedDictionary(Of Integer, String) = Nothing
        If Not Digitais.TryGetValue(resto(0), dedos) OrElse dedos.Count = 0 Then Return Erro("22")
        Console.WriteLine("digitais de {0} lidas ({1} dedos)", resto(0), dedos.Count)
        If tipo = "T" Then Return Ok("T]" & resto(0) & "}G}N}" & dedos.Keys(0) & "}" & dedos.Values(0).Length & "{" & dedos.Values(0))
        Return Ok("D]" & resto(0) & "}" & dedos.Count & "}" & String.Concat(dedos.Select(Function(p) p.Key & "{" & p.Value)))
    End Function

    ''' <summary>ED: "E]id" apaga as digitais do identificador, "C" apaga todas, "D]id}1}dedo{template" / "T]id}G}N}0}tamanho{template" grava um dedo.</summary>
    Private Function GravarDigitais(ByVal versao As String, ByVal corpo As String) As String
        If corpo = "C" Then
            Digitais.Clear()
            Console.WriteLine("todas as digitais apagadas")
            Return Ok("")
        End If
        Dim chave As Integer = corpo.IndexOf("{"c)
        Dim cab As String() = If(chave < 0, corpo, corpo.Substring(0, chave)).Split("]"c, "}"c)
        Dim id As String = cab(1)
        Select Case cab(0)
            Case "E"
                Digitais.Remove(id)
                Console.WriteLine("digitais de {0} apagadas", id)
            Case "D", "T"
                Dim template As String = corpo.Substring(chave + 1)
                If cab(0) = "D" AndAlso template.Length <> 384 Then Return Erro("3")
                If Not Digitais.ContainsKey(id) Then Digitais(id) = New SortedDictionary(Of Integer, String)
                Digitais(id)(CInt(cab(If(cab(0) = "D", 3, 4)))) = template
                Console.WriteLine("digital de {0}, dedo {1}, gravada", id, cab(If(cab(0) = "D", 3, 4)))
            Case Else
                Return Erro("1")
        End Select
        Return Ok("")
    End Function

End Class
