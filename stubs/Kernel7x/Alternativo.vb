' Stand-in for the Henry 7x SDK (Kernel7x): class Alternativo, one simulated terminal per added card.
' Files (folder h7x\ under %KERNEL7X_PASTA% or else the program's folder, beside configNNN.c7x):
'   <nome>.txt          lines the user writes to play the terminal; read and emptied every 0,3 s
'   <nome>_memoria.txt  the terminal's memory (what was sent to it, what it holds), rewritten on change
' <nome> is terminalNNN (serial, NNN = code), terminal_<ip>_<porta> (TCP/IP) or terminal_gprs_<porta>.
' Lines of <nome>.txt (fields split by ";", E = entrada, S = saida, funcao 0-based, empty = none):
'   numero;7                          the terminal's number (TCP/IP and GPRS; serial uses the code)
'   conectado;0 | conectado;1         link down / up (OnStatus 1 / 0)
'   cracha;<matricula>[;E|S[;funcao]] a badge: online mode -> OnRegistro, the answer goes to [eventos];
'                                     offline mode -> a punch decided by the access list sent to it
'   dedo;<hexa>                       a finger: identified among the templates held or loaded, then as cracha
'   giro[;E|S]                        the turnstile turned after an allowed badge (OnRegistro, sfrGirou)
'   batida;dd/MM/yyyy HH:mm[:ss];<matricula>[;E|S[;funcao]]  a punch stored at the terminal
'   digital;<codigo>;<dedo>;<master 0|1>;<hexa>             a fingerprint held by the module
'   usuario;<pis>;<matricula>;<nome>                         a REP user held by the terminal
' Punches held are announced by OnExistOff in online mode (.c7x mode 1); GPRS cards are offline.
Imports System.IO
Imports System.Text
Imports System.Threading

Public Class Alternativo

    Public Event OnExistOff(ByVal pThreadIndex As Integer, ByVal pCount As Integer, ByVal pNumRel As Byte)
    Public Event OnRegistro(ByVal pThreadIndex As Integer)
    Public Event OnStatus(ByVal pThreadIndex As Integer, ByVal pDeviceID As Integer, ByVal pStatus As Integer)
    Public Event OnColetaEventos(ByVal pThreadIndex As Integer, ByVal pResultado As Boolean, ByVal pQtdeRegColetados As Integer, ByVal pPathAFD As String)

    Private Const CAPACIDADE_BIO As Integer = 1000
    Private ReadOnly _terminais As New List(Of Terminal7x)
    Private ReadOnly _conhecidos As New Dictionary(Of String, Terminal7x)
    Private ReadOnly _carregadas As New List(Of Digital7x)
    Private _nivelSeguranca As Byte = 5
    Private _lendo As Integer
    Private ReadOnly _tempo As Timer

    Public Sub New()
        _tempo = New Timer(AddressOf LerTerminais, Nothing, 300, 300)
    End Sub

    Friend Shared Function Pasta() As String
        Dim raiz As String = Environment.GetEnvironmentVariable("KERNEL7X_PASTA")
        If String.IsNullOrEmpty(raiz) Then raiz = AppDomain.CurrentDomain.BaseDirectory
        Return Path.Combine(raiz, "h7x")
    End Function

#Region "Cards"
    Private Function Adiciona(ByVal nome As String, ByVal numero As Byte, ByVal conexao As String, ByVal modo As Integer) As Integer
        SyncLock _terminais
            Dim t As Terminal7x = Nothing
            If Not _conhecidos.TryGetValue(nome, t) Then
                t = New Terminal7x With {.Nome = nome, .Numero = numero}
                _conhecidos(nome) = t
            End If
            t.Conexao = conexao
            t.Online = (modo = SModoComunicacao.cmcOnline)
            t.StatusInformado = -1
            _terminais.Add(t)
            t.Gravar(_carregadas)
            Return _terminais.Count - 1
        End SyncLock
    End Function

    Public Function AdicionaCardSerial(ByVal pCodigo As Byte, ByVal pPorta As String, ByVal pVelocidade As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Return Adiciona("terminal" & pCodigo.ToString("000"), pCodigo, "serial " & pPorta & " " & pVelocidade, pModo)
    End Function

    Public Function AdicionaCardSerial485(ByVal pCodigo As Byte, ByVal pPorta As String, ByVal pVelocidade As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Return Adiciona("terminal" & pCodigo.ToString("000"), pCodigo, "serial485 " & pPorta & " " & pVelocidade, pModo)
    End Function

    Public Function AdicionaCardTcpIp(ByVal pIp As String, ByVal pMascara As String, ByVal pPorta As Integer, ByVal pIp7x As Boolean, ByVal pModo As Integer) As Integer
        Return Adiciona("terminal_" & pIp & "_" & pPorta, 1, "tcpip " & pIp & ":" & pPorta, pModo)
    End Function

    Public Function AdicionaCardGPRS(ByVal pIp7x As Boolean, ByVal pPorta As Integer, ByVal pModo As SModoComunicacao) As Integer
        Return Adiciona("terminal_gprs_" & pPorta, 1, "gprs " & pPorta, pModo)
    End Function

    Public Sub SetConectado(ByVal pThreadIndex As Integer, ByVal pConectado As Boolean)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing Then Return
        SyncLock t
            t.Conectado = pConectado
            t.ConectadoEm = Date.Now
            t.Gravar(_carregadas)
        End SyncLock
    End Sub

    Public Function RemoveCard(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock _terminais
            _terminais(pThreadIndex) = Nothing
        End SyncLock
        SyncLock t
            t.Conectado = False
            t.Gravar(_carregadas)
        End SyncLock
        Return True
    End Function

    Public Function ThreadLastError(ByVal pThreadIndex As Integer) As Integer
        Dim t As Terminal7x = Card(pThreadIndex)
        Return If(t Is Nothing, 304, t.Erro)
    End Function

    Public Sub SetSecurityLevel(ByVal pNivel As Byte)
        _nivelSeguranca = pNivel
    End Sub

    Public Sub BeginLargeTransfer(ByVal pThreadIndex As Integer)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t IsNot Nothing Then t.Transferindo = True
    End Sub

    Public Sub EndLargeTransfer(ByVal pThreadIndex As Integer)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t IsNot Nothing Then t.Transferindo = False
    End Sub

    Private Function Card(ByVal i As Integer) As Terminal7x
        SyncLock _terminais
            If i < 0 OrElse i >= _terminais.Count Then Return Nothing
            Return _terminais(i)
        End SyncLock
    End Function

    ''' <summary>The terminal of a thread when it answers (linked); otherwise its last error says why.</summary>
    Private Function Disponivel(ByVal i As Integer) As Terminal7x
        Dim t As Terminal7x = Card(i)
        If t Is Nothing Then Return Nothing
        If Not (t.Conectado And t.Ligado) Then
            t.Erro = 6
            Return Nothing
        End If
        t.Erro = 0
        Return t
    End Function

    Private Function Falha(ByVal t As Terminal7x, ByVal erro As Integer) As Boolean
        t.Erro = erro
        Return False
    End Function
#End Region

#Region "What happens at the terminal"
    Private Sub LerTerminais(ByVal estado As Object)
        If Interlocked.Exchange(_lendo, 1) = 1 Then Return
        Try
            Dim cards() As Terminal7x
            SyncLock _terminais
                cards = _terminais.ToArray()
            End SyncLock
            For i As Integer = 0 To cards.Length - 1
                If cards(i) IsNot Nothing Then
                    Try
                        LerTerminal(i, cards(i))
                    Catch ex As Exception
                        cards(i).Eventos.Add("erro;" & ex.Message)
                        cards(i).Sujo = True
                    End Try
                End If
            Next
        Finally
            _lendo = 0
        End Try
    End Sub

    Private Sub LerTerminal(ByVal i As Integer, ByVal t As Terminal7x)
        SyncLock t
            Dim linhas() As String = {}
            If File.Exists(t.Arquivo(".txt")) Then
                Using fs As New FileStream(t.Arquivo(".txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                    linhas = New StreamReader(fs, Encoding.GetEncoding(1252), False, 1024, True).ReadToEnd.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    fs.SetLength(0)
                End Using
            End If
            For Each linha As String In linhas
                t.Eventos.Add(linha)
                t.Sujo = True
                Try
                    Acontece(i, t, linha.Split(";"c))
                Catch ex As Exception
                    t.Eventos.Add("erro;" & ex.Message)
                End Try
            Next
            Dim status As Integer = If(t.Conectado And t.Ligado, 0, 1)
            If status <> t.StatusInformado AndAlso Not (t.StatusInformado = -1 AndAlso status = 1) AndAlso Date.Now >= t.ConectadoEm.AddSeconds(1) Then
                t.StatusInformado = status
                RaiseEvent OnStatus(i, t.Numero, status)
            End If
            If t.Registros.Count = 0 Then t.AvisouOff = 0
            If t.Online AndAlso status = 0 AndAlso t.Registros.Count > 0 AndAlso t.Registros.Count <> t.AvisouOff Then
                t.AvisouOff = t.Registros.Count
                RaiseEvent OnExistOff(i, t.Registros.Count, 0)
            End If
            If t.Sujo Then t.Gravar(_carregadas)
        End SyncLock
    End Sub

    Private Shared Function Campo(ByVal c() As String, ByVal n As Integer) As String
        Return If(c.Length > n, c(n).Trim, "")
    End Function

    Private Shared Function Funcao(ByVal texto As String) As Byte
        Return If(texto = "", CByte(255), CByte(texto))
    End Function

    Private Sub Acontece(ByVal i As Integer, ByVal t As Terminal7x, ByVal c() As String)
        Dim r As New Registro7x With {.Data = t.Agora, .Cracha = Campo(c, 1), .Saida = Campo(c, 2).ToUpper = "S"}
        Select Case c(0).Trim.ToLower
            Case "numero"
                t.Numero = CByte(c(1))
            Case "conectado"
                t.Ligado = Campo(c, 1) <> "0"
            Case "cracha", "dedo"
                r.Funcao = Funcao(Campo(c, 3))
                If c(0).Trim.ToLower = "dedo" Then
                    r.Fonte = SFonteEntrada.cfeBiometria
                    r.Cracha = Identifica(t, Terminal7x.DeHexa(Campo(c, 1)))
                    If r.Cracha = "" Then
                        t.Eventos.Add("digital nao identificada")
                        Return
                    End If
                End If
                If t.Online AndAlso t.Conectado AndAlso t.Ligado Then
                    t.Atual = r
                    RaiseEvent OnRegistro(i)
                Else
                    r.Negado = Not t.Permitido(r.Cracha)
                    t.Guarda(r)
                End If
            Case "giro"
                t.Atual = New Registro7x With {.Data = t.Agora, .Cracha = t.Atual.Cracha, .Saida = Campo(c, 1).ToUpper = "S", .Flag = SFlagRegistro.sfrGirou}
                RaiseEvent OnRegistro(i)
            Case "batida"
                r.Data = Date.ParseExact(Campo(c, 1), {"dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy HH:mm"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
                r.Cracha = Campo(c, 2)
                r.Saida = Campo(c, 3).ToUpper = "S"
                r.Funcao = Funcao(Campo(c, 4))
                t.Guarda(r)
            Case "digital"
                t.Digitais.Add(New Digital7x With {.Codigo = Campo(c, 1), .Dedo = CByte(Campo(c, 2)), .Master = Campo(c, 3) = "1", .Dados = Terminal7x.DeHexa(Campo(c, 4))})
            Case "usuario"
                t.Usuarios.Add(New UsuarioRep7x With {.Pis = Campo(c, 1).PadLeft(12, "0"c), .Matriculas = Campo(c, 2), .Nome = Campo(c, 3)})
            Case Else
                t.Eventos.Add("linha desconhecida")
        End Select
    End Sub

    Private Function Identifica(ByVal t As Terminal7x, ByVal dados As String) As String
        For Each d As Digital7x In _carregadas.Concat(t.Digitais)
            If d.Dados = dados Then Return d.Codigo
        Next
        Return ""
    End Function
#End Region

#Region "Records"
    Public Function RecebeQtRegistros(ByVal pThreadIndex As Integer) As Integer
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return -1
        SyncLock t
            Return t.Registros.Count
        End SyncLock
    End Function

    Public Function RecebePacote(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            If t.Registros.Count = 0 Then Return Falha(t, 12)
            t.Pacote = t.Registros.GetRange(0, Math.Min(100, t.Registros.Count))
            t.PosPacote = 0
            Return True
        End SyncLock
    End Function

    Public Function QuantRegsColetados(ByVal pThreadIndex As Integer) As Integer
        Dim t As Terminal7x = Card(pThreadIndex)
        Return If(t Is Nothing, 0, t.Pacote.Count)
    End Function

    Private Shared Sub Entrega(ByVal t As Terminal7x, ByVal r As Registro7x, ByRef pCodigo As Byte, ByRef pFuncao As Byte, ByRef pCracha As String, ByRef pData As Date, ByRef pFlag As SFlagRegistro, ByRef pSaida As Boolean, ByRef pMaster As Boolean, ByRef pRelogio As Boolean, ByRef pNegado As Boolean, ByRef pFonte As SFonteEntrada, ByRef pTipoNegado As STipoNegado)
        pCodigo = t.Numero
        pFuncao = r.Funcao
        pCracha = r.Cracha
        pData = r.Data
        pFlag = r.Flag
        pSaida = r.Saida
        pMaster = r.Master
        pRelogio = False
        pNegado = r.Negado
        pFonte = r.Fonte
        pTipoNegado = If(r.Negado, STipoNegado.ctnNegado, STipoNegado.ctnNenhum)
    End Sub

    Public Sub RegistroOff(ByVal pThreadIndex As Integer, ByRef pCodigo As Byte, ByRef pFuncao As Byte, ByRef pCracha As String, ByRef pData As Date, ByRef pFlag As SFlagRegistro, ByRef pSaida As Boolean, ByRef pMaster As Boolean, ByRef pRelogio As Boolean, ByRef pNegado As Boolean, ByRef pFonte As SFonteEntrada, ByRef pTipoNegado As STipoNegado)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing OrElse t.PosPacote >= t.Pacote.Count Then Return
        t.PosPacote += 1
        Entrega(t, t.Pacote(t.PosPacote - 1), pCodigo, pFuncao, pCracha, pData, pFlag, pSaida, pMaster, pRelogio, pNegado, pFonte, pTipoNegado)
    End Sub

    Public Sub RegistroOn(ByVal pThreadIndex As Integer, ByRef pCodigo As Byte, ByRef pFuncao As Byte, ByRef pCracha As String, ByRef pData As Date, ByRef pFlag As SFlagRegistro, ByRef pSaida As Boolean, ByRef pMaster As Boolean, ByRef pRelogio As Boolean, ByRef pNegado As Boolean, ByRef pFonte As SFonteEntrada, ByRef pTipoNegado As STipoNegado)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing Then Return
        Entrega(t, t.Atual, pCodigo, pFuncao, pCracha, pData, pFlag, pSaida, pMaster, pRelogio, pNegado, pFonte, pTipoNegado)
    End Sub

    Public Function ApagaUltimoPacote(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            t.Registros.RemoveRange(0, Math.Min(t.Pacote.Count, t.Registros.Count))
            t.Pacote = New List(Of Registro7x)
            t.Gravar(_carregadas)
            Return True
        End SyncLock
    End Function

    Public Sub RespostaOn(ByVal pThreadIndex As Integer, ByVal pAcesso As SAcessoOnline, ByVal pMensagem As String, ByVal pTempo As Integer)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing Then Return
        SyncLock t
            t.Eventos.Add("resposta;" & t.Agora.ToString("dd/MM/yyyy HH:mm:ss") & ";" & t.Atual.Cracha & ";" & pAcesso.ToString & ";" & pMensagem & ";" & pTempo)
            t.Gravar(_carregadas)
        End SyncLock
    End Sub
#End Region

#Region "Lists sent to the terminal"
    Private Sub Acrescenta(ByVal i As Integer, ByVal secao As String, ByVal ParamArray valores() As Object)
        Dim t As Terminal7x = Card(i)
        If t Is Nothing Then Return
        SyncLock t
            If Not t.Pendentes.ContainsKey(secao) Then t.Pendentes(secao) = New List(Of String)
            t.Pendentes(secao).Add(String.Join(";", valores.Select(Function(v) If(TypeOf v Is Boolean, If(CBool(v), "1", "0"), If(TypeOf v Is Date, CDate(v).ToString("dd/MM/yyyy HH:mm"), CStr(v))))))
        End SyncLock
    End Sub

    Private Function Envia(ByVal i As Integer, ByVal secao As String) As Boolean
        Dim t As Terminal7x = Disponivel(i)
        If t Is Nothing Then Return False
        SyncLock t
            t.Memoria(secao) = If(t.Pendentes.ContainsKey(secao), t.Pendentes(secao), New List(Of String))
            t.Pendentes.Remove(secao)
            t.Gravar(_carregadas)
            Return True
        End SyncLock
    End Function

    Public Function EnviaDataHora(ByVal pThreadIndex As Integer, ByVal pDataHora As Date) As Boolean
        Dim t As Terminal7x = Card(pThreadIndex)
        If t IsNot Nothing Then t.Relogio = pDataHora - Date.Now
        Acrescenta(pThreadIndex, "datahora", pDataHora.ToString("dd/MM/yyyy HH:mm:ss"))
        Return Envia(pThreadIndex, "datahora")
    End Function

    Public Sub Add_ItemAcesso(ByVal pThreadIndex As Integer, ByVal pMatricula As String, ByVal pHorario As Integer, ByVal pVerificacao As SAcessoOffline, ByVal pValidadeInicio As Date, ByVal pValidadeFim As Date, ByVal pUsarValidade As Boolean, ByVal pReservado1 As Boolean, ByVal pReservado2 As Boolean, ByVal pReservado3 As Boolean, ByVal pVerificarDigital As Boolean, ByVal pMaster As Boolean, ByVal pVisitante As Boolean)
        Acrescenta(pThreadIndex, "lista_acesso", pMatricula.Trim, pHorario, pVerificacao.ToString, If(pUsarValidade, pValidadeInicio.ToString("dd/MM/yyyy") & ";" & pValidadeFim.ToString("dd/MM/yyyy"), ";"), pVerificarDigital, pMaster, pVisitante)
    End Sub

    Public Sub Add_Periodo(ByVal pThreadIndex As Integer, ByVal pHorario As Date, ByVal pTolerancia As Byte, ByVal pDomingo As Boolean, ByVal pSegunda As Boolean, ByVal pTerca As Boolean, ByVal pQuarta As Boolean, ByVal pQuinta As Boolean, ByVal pSexta As Boolean, ByVal pSabado As Boolean, ByVal pFeriado As Boolean)
        Acrescenta(pThreadIndex, "periodos", pHorario.ToString("HH:mm"), pTolerancia, pDomingo, pSegunda, pTerca, pQuarta, pQuinta, pSexta, pSabado, pFeriado)
    End Sub

    ''' <summary>pNumero returns the number the terminal gave the new schedule (1, 2, ...).</summary>
    Public Sub Add_Horario(ByVal pThreadIndex As Integer, ByVal pPeriodos As String, ByRef pNumero As Integer)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t Is Nothing Then Return
        pNumero = If(t.Pendentes.ContainsKey("horarios"), t.Pendentes("horarios").Count, 0) + 1
        Acrescenta(pThreadIndex, "horarios", pNumero, pPeriodos)
    End Sub

    Public Function EnviaListaAcesso(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "lista_acesso")
    End Function

    Public Function EnviaPeriodos(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "periodos")
    End Function

    Public Function EnviaHorarios(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "horarios")
    End Function

    Public Sub Add_Acionamento(ByVal pThreadIndex As Integer, ByVal pHorario As Date, ByVal pTempo As Byte, ByVal pDomingo As Boolean, ByVal pSegunda As Boolean, ByVal pTerca As Boolean, ByVal pQuarta As Boolean, ByVal pQuinta As Boolean, ByVal pSexta As Boolean, ByVal pSabado As Boolean, ByVal pFeriado As Boolean)
        Acrescenta(pThreadIndex, "acionamentos", pHorario.ToString("HH:mm"), pTempo, pDomingo, pSegunda, pTerca, pQuarta, pQuinta, pSexta, pSabado, pFeriado)
    End Sub

    Public Function EnviaAcionamentos(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "acionamentos")
    End Function

    Public Sub Add_Feriado(ByVal pThreadIndex As Integer, ByVal pData As Date)
        Acrescenta(pThreadIndex, "feriados", pData.ToString("dd/MM/yyyy"))
    End Sub

    Public Function EnviaFeriados(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "feriados")
    End Function

    Public Sub Add_MsgEspec(ByVal pThreadIndex As Integer, ByVal pEstilo As SMsgEstilo, ByVal pTempo As Byte, ByVal pLinha1 As String, ByVal pLinha2 As String, ByVal pMatriculas As String, ByVal pData As Date, ByVal pTodosDias As Boolean)
        Acrescenta(pThreadIndex, "mensagens", pEstilo.ToString, pTempo, pLinha1, pLinha2, pMatriculas, pData.ToString("dd/MM/yyyy"), pTodosDias)
    End Sub

    Public Function EnviaMsgsEspecificas(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "mensagens")
    End Function

    Public Sub Add_Funcao(ByVal pThreadIndex As Integer, ByVal pAtivar As Boolean, ByVal pLiberarAcesso As Boolean, ByVal pMensagem As String, ByVal pTempo As Byte)
        Acrescenta(pThreadIndex, "funcoes", pAtivar, pLiberarAcesso, pMensagem, pTempo)
    End Sub

    Public Function EnviaFuncoes(ByVal pThreadIndex As Integer) As Boolean
        Return Envia(pThreadIndex, "funcoes")
    End Function
#End Region

#Region "Fingerprint module"
    Private Sub Sujar()
        SyncLock _terminais
            For Each t As Terminal7x In _terminais
                If t IsNot Nothing Then t.Sujo = True
            Next
        End SyncLock
    End Sub

    Public Sub Bio_DropTemplates()
        SyncLock _carregadas
            _carregadas.Clear()
        End SyncLock
        Sujar()
    End Sub

    Public Function Bio_CarregaTemplate(ByVal pTemplate As String) As Boolean
        Dim d As Digital7x = Hamster.Ler(pTemplate)
        SyncLock _carregadas
            If d Is Nothing OrElse _carregadas.Count >= CAPACIDADE_BIO Then Return False
            _carregadas.Add(d)
        End SyncLock
        Sujar()
        Return True
    End Function

    Public Function Bio_UsuariosQuant(ByVal pThreadIndex As Integer) As Integer
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        Return If(t Is Nothing, 0, t.Digitais.Count)
    End Function

    Public Function Bio_RecListaUsuarios(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            t.ListaBio = New List(Of Digital7x)(t.Digitais)
            t.PosLista = 0
        End SyncLock
        Return True
    End Function

    Public Sub Bio_GetUsuario(ByVal pThreadIndex As Integer, ByRef pNC As String, ByRef pNI As String, ByRef pDedo As Byte, ByRef pMaster As Boolean)
        Dim t As Terminal7x = Card(pThreadIndex)
        pNC = ""
        If t Is Nothing OrElse t.PosLista >= t.ListaBio.Count Then Return
        Dim d As Digital7x = t.ListaBio(t.PosLista)
        t.PosLista += 1
        pNC = d.Codigo
        pNI = d.Codigo
        pDedo = d.Dedo
        pMaster = d.Master
    End Sub

    Public Function Bio_DelTemplateTodas(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            t.Digitais.Clear()
            t.Gravar(_carregadas)
        End SyncLock
        Return True
    End Function

    Public Function Bio_DelTemplate(ByVal pThreadIndex As Integer, ByVal pCodigo As String, ByVal pConfirmar As Boolean) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            If t.Digitais.RemoveAll(Function(d) Terminal7x.Iguais(d.Codigo, pCodigo)) = 0 Then Return Falha(t, 15)
            t.Gravar(_carregadas)
        End SyncLock
        Return True
    End Function

    ''' <summary>A 4-character header (T, master 0/1, finger 00) followed by the template.</summary>
    Public Function Bio_RecTemplate(ByVal pThreadIndex As Integer, ByVal pCodigo As String) As String
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return ""
        Dim d As Digital7x = t.Digitais.Find(Function(x) Terminal7x.Iguais(x.Codigo, pCodigo))
        If d Is Nothing Then
            t.Erro = 15
            Return ""
        End If
        Return "T" & If(d.Master, "1", "0") & d.Dedo.ToString("00") & d.Dados
    End Function

    Public Function Bio_UsuarioExiste(ByVal pThreadIndex As Integer, ByVal pCodigo As String) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        Return t IsNot Nothing AndAlso t.Digitais.Exists(Function(d) Terminal7x.Iguais(d.Codigo, pCodigo))
    End Function

    Public Function Bio_UsuariosQuantLivre(ByVal pThreadIndex As Integer) As Integer
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        Return If(t Is Nothing, 0, CAPACIDADE_BIO - t.Digitais.Count)
    End Function

    Public Function Bio_EnvTemplate(ByVal pThreadIndex As Integer, ByVal pTemplate As String) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        Dim d As Digital7x = Hamster.Ler(pTemplate)
        If d Is Nothing Then Return Falha(t, 305)
        SyncLock t
            d.Dedo = CByte(t.Digitais.FindAll(Function(x) Terminal7x.Iguais(x.Codigo, d.Codigo)).Count + 1)
            t.Digitais.Add(d)
            t.Gravar(_carregadas)
        End SyncLock
        Return True
    End Function
#End Region

#Region "REP (Orion 6)"
    Public Function EnviaDadosEmpregador(ByVal pThreadIndex As Integer, ByVal pRazaoSocial As String, ByVal pLocal As String, ByVal pDocumento As String, ByVal pCei As String, ByVal pTipo As SIdEmpregador) As Boolean
        Dim t As Terminal7x = Card(pThreadIndex)
        If t IsNot Nothing Then t.Empregador = {If(pTipo = SIdEmpregador.cieCNPJ, "1", "2"), pDocumento, pCei, pRazaoSocial, pLocal}
        Acrescenta(pThreadIndex, "empregador", pTipo.ToString, pDocumento, pCei, pRazaoSocial, pLocal)
        Return Envia(pThreadIndex, "empregador")
    End Function

    Public Function EnviaUsuarioEquipamento(ByVal pThreadIndex As Integer, ByVal pMatriculas As String, ByVal pPis As String, ByVal pNome As String, ByVal pVerificarDigital As Boolean, ByVal pOperacao As SOperacaoUsuarioEquipamento) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            Dim u As UsuarioRep7x = t.Usuarios.Find(Function(x) Terminal7x.Iguais(x.Pis, pPis))
            If u Is Nothing AndAlso pOperacao <> SOperacaoUsuarioEquipamento.couAdicao Then Return Falha(t, 19)
            If pOperacao = SOperacaoUsuarioEquipamento.couExclusao Then
                t.Usuarios.Remove(u)
            Else
                If u Is Nothing Then
                    u = New UsuarioRep7x
                    t.Usuarios.Add(u)
                End If
                u.Pis = pPis
                u.Matriculas = pMatriculas
                u.Nome = pNome
                u.Digital = pVerificarDigital
            End If
            t.Gravar(_carregadas)
        End SyncLock
        Return True
    End Function

    Public Function RecebeListaUsuarioEquipamento(ByVal pThreadIndex As Integer) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        SyncLock t
            t.ListaRep = New List(Of UsuarioRep7x)(t.Usuarios)
            t.PosLista = 0
        End SyncLock
        Return True
    End Function

    Public Sub Rec_UsuarioEquipamento(ByVal pThreadIndex As Integer, ByRef pMatriculas As String, ByRef pPis As String, ByRef pNome As String, ByRef pVerificarDigital As Boolean, ByRef pOperacao As SOperacaoUsuarioEquipamento, ByRef pFuncionario As Boolean)
        Dim t As Terminal7x = Card(pThreadIndex)
        pMatriculas = ""
        If t Is Nothing OrElse t.PosLista >= t.ListaRep.Count Then Return
        Dim u As UsuarioRep7x = t.ListaRep(t.PosLista)
        t.PosLista += 1
        pMatriculas = u.Matriculas
        pPis = u.Pis
        pNome = u.Nome
        pVerificarDigital = u.Digital
        pFuncionario = True
    End Sub

    Public Function ColetaEventos(ByVal pThreadIndex As Integer, ByVal pCaminhoAFD As String) As Boolean
        Return ColetaEventosEx(pThreadIndex, pCaminhoAFD, Date.MinValue, "", "", "", "", SIdEmpregador.cieCNPJ)
    End Function

    ''' <summary>Writes the terminal's AFD (header, then the punches from pDataInicial on) and raises OnColetaEventos.</summary>
    Public Function ColetaEventosEx(ByVal pThreadIndex As Integer, ByVal pCaminhoAFD As String, ByVal pDataInicial As Date, ByVal pReservado1 As String, ByVal pReservado2 As String, ByVal pReservado3 As String, ByVal pReservado4 As String, ByVal pTipo As SIdEmpregador) As Boolean
        Dim t As Terminal7x = Disponivel(pThreadIndex)
        If t Is Nothing Then Return False
        Dim linhas As New List(Of String)
        SyncLock t
            t.Cancelar = False
            Dim e() As String = t.Empregador
            linhas.Add("000000000" & "1" & e(0) & e(1).PadLeft(14, "0"c) & e(2).PadLeft(12, "0"c) & e(3).PadRight(150))
            linhas.AddRange(t.Afd.Where(Function(l) Date.ParseExact(l.Substring(10, 8), "ddMMyyyy", Nothing) >= pDataInicial.Date))
        End SyncLock
        Dim coleta As New Thread(Sub()
                                     Thread.Sleep(200)
                                     File.WriteAllLines(pCaminhoAFD, linhas, Encoding.GetEncoding(1252))
                                     RaiseEvent OnColetaEventos(pThreadIndex, Not t.Cancelar, linhas.Count, pCaminhoAFD)
                                 End Sub)
        coleta.IsBackground = True
        coleta.Start()
        Return True
    End Function

    Public Sub PararColetaEventos(ByVal pThreadIndex As Integer)
        Dim t As Terminal7x = Card(pThreadIndex)
        If t IsNot Nothing Then t.Cancelar = True
    End Sub
#End Region

End Class
