' Runs one device operation, chosen by the shared Operacao value, through a HenryGPRSCliente and
' hands back the results as text files. When the form is shown it starts a worker thread. That
' thread reads the operation's input file from CaminhoAplicacao into DataTables and calls the
' matching Iniciar method of the client. The client reports back through two events. Progresso is
' marshalled onto the UI thread to update the bar and status label. FimComunicacao writes
' resultadogprs.txt, saves any returned table to the operation's output file and closes the form.
' Every file is read or written with code page 1252.
Imports Ponto4Online
Imports System.Text
Imports System.IO
Imports System.Threading

Public Class frmPRINCIPAL

    ''' <summary>
    ''' The worker thread calls the Iniciar methods on this client, while the UI thread calls
    ''' Cancelar and reads EsperandoResposta. Its events are handled below.
    ''' </summary>
    Private WithEvents _cliente As New HenryGPRSCliente()

    ''' <summary>
    ''' Each record becomes one line made of the date and time, E or S, the matricula, the two-digit
    ''' equipment number, the function and L or N. For example, matricula 123 on equipment 7 with
    ''' function 3, allowed and with FuncaoFixa 255, gives the date and time followed by "E 123 07
    ''' 03 L".
    ''' </summary>
    Private Sub SalvarArquivoRegistros(ByVal registros As DataTable)
        ' One builder serves every row; it is emptied by setting Length to 0 instead of allocating
        ' a new one per record.
        Dim sb As New StringBuilder()
        If registros Is Nothing Then
            Exit Sub
        End If
        ' The True argument appends, so registros.txt grows across runs. The other output files
        ' are overwritten.
        Using sw As New StreamWriter(CaminhoAplicacao & "registros.txt", True, System.Text.Encoding.GetEncoding(1252))
            For Each reg As DataRow In registros.Rows
                ' Denied records are written only when ColetarNegados is set.
                If CBool(reg("negado")) And ColetarNegados = False Then Continue For
                sb.Length = 0
                ' The trailing space in the format string separates the timestamp from the
                ' direction letter.
                sb.Append(CDate(reg("datahora")).ToString("dd/MM/yyyy HH:mm:ss "))
                If CBool(reg("saida")) Then
                    sb.Append("S ")
                Else
                    sb.Append("E ")
                End If
                sb.Append(reg("matricula").ToString())
                sb.Append(" ")
                ' CByte limits the equipment number to 0–255, and the "00" format pads it, so 7 is
                ' written as "07".
                sb.Append((CByte(reg("equipamento_numero"))).ToString("00"))
                sb.Append(" ")
                ' A FuncaoFixa other than 255 replaces the function of every record. With 255,
                ' each record's own function is used.
                If FuncaoFixa <> 255 Then
                    sb.Append(FuncaoFixa.ToString("00"))
                Else
                    ' A record whose function is 255 is written as "-1" rather than "255".
                    If CByte(reg("funcao")) = 255 Then
                        sb.Append("-1")
                    Else
                        sb.Append(CByte(reg("funcao")).ToString("00"))
                    End If
                End If
                sb.Append(" ")
                If CBool(reg("negado")) Then
                    sb.Append("N")
                Else
                    sb.Append("L")
                End If
                sw.WriteLine(sb)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each row's "linha" value is written exactly as received, one per line, replacing any earlier
    ''' AFD.txt.
    ''' </summary>
    Private Sub SalvarArquivoAFD(ByVal afd As DataTable)
        If afd Is Nothing Then
            Exit Sub
        End If
        Using sw As New StreamWriter(CaminhoAplicacao & "AFD.txt", False, System.Text.Encoding.GetEncoding(1252))
            For Each reg As DataRow In afd.Rows
                sw.WriteLine(reg("linha").ToString())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one PIS per line, each passed through TiraZerosEsquerda, replacing any earlier
    ''' envio_ok.txt.
    ''' </summary>
    Private Sub SalvarArquivoEnvioOK(ByVal listaPis As DataTable)
        If listaPis Is Nothing Then
            Exit Sub
        End If
        Using sw As New StreamWriter(CaminhoAplicacao & "envio_ok.txt", False, System.Text.Encoding.GetEncoding(1252))
            For Each reg As DataRow In listaPis.Rows
                sw.WriteLine(TiraZerosEsquerda(reg("pis").ToString()))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each fingerprint entry becomes a semicolon-separated line in the order id, matricula, dedo,
    ''' master.
    ''' </summary>
    Private Sub SalvarArquivoListaDigitais(ByVal lista As DataTable)
        If lista Is Nothing Then
            Exit Sub
        End If
        Using sw As New StreamWriter(CaminhoAplicacao & "listadig.txt", False, System.Text.Encoding.GetEncoding(1252))
            For Each linha As DataRow In lista.Rows
                sw.WriteLine(linha("id").ToString() & ";" & linha("matricula").ToString() & ";" & linha("dedo").ToString() & ";" & linha("master").ToString())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes to recdig.txt, the same file that ReceberDigitais reads its list of template codes
    ''' from. After a run, that list is replaced by lines of the form code;hex template.
    ''' </summary>
    Private Sub SalvarArquivoReceberDigitais(ByVal lista As DataTable)
        If lista Is Nothing Then
            Exit Sub
        End If
        Dim sb As New StringBuilder()
        Using sw As New StreamWriter(CaminhoAplicacao & "recdig.txt", False, System.Text.Encoding.GetEncoding(1252))
            For Each linha As DataRow In lista.Rows
                sb.Length = 0
                Dim digital As Byte() = CType(linha("template"), Byte())
                For Each b As Byte In digital
                    ' Each byte becomes two uppercase hex digits, so the bytes 10 and 255 give
                    ' "0AFF". EnviarDigitais parses this same format back into bytes.
                    sb.AppendFormat("{0:X2}", b)
                Next
                sw.WriteLine(linha("template_codigo").ToString() & ";" & sb.ToString())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The result is written before any data, so resultadogprs.txt exists even for operations that
    ''' return no table. Its first line holds Erro and its second Mensagem.
    ''' </summary>
    Private Sub _cliente_FimComunicacao(Resultado As RespostaComunicacao, Dados As DataTable) Handles _cliente.FimComunicacao
        Using arq As New StreamWriter(CaminhoAplicacao & "resultadogprs.txt", False, System.Text.Encoding.GetEncoding(1252))
            arq.WriteLine(Resultado.Erro)
            arq.WriteLine(Resultado.Mensagem)
        End Using
        ' Operations not listed here produce only resultadogprs.txt; their Dados is ignored.
        Select Case Operacao
            Case TipoOperacao.ReceberRegistros
                SalvarArquivoRegistros(Dados)
            Case TipoOperacao.FuncionariosOrion6
                SalvarArquivoEnvioOK(Dados)
            Case TipoOperacao.ReceberAFD
                SalvarArquivoAFD(Dados)
            Case TipoOperacao.ListarDigitais
                SalvarArquivoListaDigitais(Dados)
            Case TipoOperacao.ReceberDigitais
                SalvarArquivoReceberDigitais(Dados)
        End Select
        ' Closing goes through Invoke so that it runs on the form's own thread, whichever thread
        ' raised the event.
        Me.Invoke(New Callback(Sub() Me.Close()))
    End Sub

    ''' <summary>
    ''' Runs the UI updates through Invoke because the client may raise this event off the UI
    ''' thread.
    ''' </summary>
    Private Sub _cliente_Progresso(Mensagem As String, Atual As Integer, Total As Integer) Handles _cliente.Progresso
        Me.Invoke(New Callback(Sub()
                                   ' For the five operations in ProgressBarMarquee's list, the bar
                                   ' switches to Blocks and shows Atual out of Total. For other
                                   ' operations only the label changes. Maximum is set before
                                   ' Value so that Atual falls inside the new range; WinForms
                                   ' throws if Value lies outside Minimum to Maximum.
                                   If ProgressBarMarquee() = False Then
                                       prbPROGRESSO.Style = ProgressBarStyle.Blocks
                                       prbPROGRESSO.Maximum = Total
                                       prbPROGRESSO.Value = Atual
                                   End If
                                   lblSTATUS.Text = Mensagem
                               End Sub))
    End Sub

    ''' <summary>
    ''' If the form closes while the client is still waiting for the device, the cancel handler runs
    ''' with the same arguments. The close itself is not stopped.
    ''' </summary>
    Private Sub frmPRINCIPAL_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _cliente.EsperandoResposta = True Then
            btnCANCELAR_Click(sender, e)
        End If
    End Sub

    Private Sub frmPRINCIPAL_Load(sender As Object, e As EventArgs) Handles Me.Load
        IniciarPrograma()
    End Sub

    ''' <summary>
    ''' Returns False for the five listed operations and True for all others. A False result is what
    ''' lets the progress handler show numeric progress.
    ''' </summary>
    Private Function ProgressBarMarquee() As Boolean
        Dim tiposStyle As New List(Of TipoOperacao)
        tiposStyle.Add(TipoOperacao.ReceberRegistros)
        tiposStyle.Add(TipoOperacao.ApagarDigitais)
        tiposStyle.Add(TipoOperacao.ReceberDigitais)
        tiposStyle.Add(TipoOperacao.EnviarDigitais)
        tiposStyle.Add(TipoOperacao.FuncionariosOrion6)
        Return Not tiposStyle.Contains(Operacao)
    End Function

    ''' <summary>
    ''' Each operation maps to exactly one worker method. Running it on a new thread keeps file
    ''' parsing and the client call off the UI thread, which stays free for progress updates and the
    ''' cancel button.
    ''' </summary>
    Private Sub frmPRINCIPAL_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim thr As Thread = Nothing
        Select Case Operacao
            Case TipoOperacao.DataHora
                thr = New Thread(AddressOf EnviarDataHora)
            Case TipoOperacao.ListaAcesso
                thr = New Thread(AddressOf EnviarListaAcesso)
            Case TipoOperacao.Sirenes
                thr = New Thread(AddressOf EnviarSirenes)
            Case TipoOperacao.Feriados
                thr = New Thread(AddressOf EnviarFeriados)
            Case TipoOperacao.MensagensEspecificas
                thr = New Thread(AddressOf EnviarMensagensEspecificas)
            Case TipoOperacao.Funcoes
                thr = New Thread(AddressOf EnviarFuncoes)
            Case TipoOperacao.ReceberRegistros
                thr = New Thread(AddressOf ReceberRegistros)
            Case TipoOperacao.ListarDigitais
                thr = New Thread(AddressOf ListarDigitais)
            Case TipoOperacao.ApagarDigitaisTodas
                thr = New Thread(AddressOf ApagarDigitaisTodas)
            Case TipoOperacao.ApagarDigitais
                thr = New Thread(AddressOf ApagarDigitais)
            Case TipoOperacao.ReceberDigitais
                thr = New Thread(AddressOf ReceberDigitais)
            Case TipoOperacao.EnviarDigitais
                thr = New Thread(AddressOf EnviarDigitais)
            Case TipoOperacao.EmpregadorOrion6
                thr = New Thread(AddressOf EnviarEmpregadorOrion6)
            Case TipoOperacao.FuncionariosOrion6
                thr = New Thread(AddressOf EnviarFuncionariosOrion6)
            Case TipoOperacao.ReceberAFD
                thr = New Thread(AddressOf ReceberAFD)
        End Select
        thr.Start()
    End Sub

    ''' <summary>
    ''' Needs no input file; only the equipment code is sent.
    ''' </summary>
    Private Sub EnviarDataHora()
        _cliente.IniciarEnviarDataHora(CodigoEquipamento)
    End Sub

    ''' <summary>
    ''' Builds three tables from fixed-width files. fun_sai.txt is required and must exist.
    ''' per_sai.txt and lst_sai.txt are optional and leave their tables empty when absent.
    ''' </summary>
    Private Sub EnviarListaAcesso()
        Dim _registro As String
        Dim _pessoas As New DataTable("pessoas")
        Dim _periodos As New DataTable("periodos")
        Dim _horarios As New DataTable("horarios")
        Dim _matricula As String
        Dim _validadeInicio As DateTime
        Dim _validadeFim As DateTime
        Dim _verificarDigital As Boolean
        Dim _codigoHorario As Integer
        Dim _master As Boolean
        Dim _visitante As Boolean
        Dim _horario As Date
        Dim _tolerancia As Byte
        Dim _domingo As Boolean
        Dim _segunda As Boolean
        Dim _terca As Boolean
        Dim _quarta As Boolean
        Dim _quinta As Boolean
        Dim _sexta As Boolean
        Dim _sabado As Boolean
        Dim _feriado As Boolean
        With _pessoas.Columns
            .Add("matricula", GetType(String))
            .Add("horario", GetType(Integer))
            .Add("verificar_digital", GetType(Boolean))
            .Add("validade_inicio", GetType(Date))
            .Add("validade_fim", GetType(Date))
            .Add("master", GetType(Boolean))
            .Add("visitante", GetType(Boolean))
        End With
        With _periodos.Columns
            .Add("horario", GetType(Date))
            .Add("tolerancia", GetType(Byte))
            .Add("domingo", GetType(Boolean))
            .Add("segunda", GetType(Boolean))
            .Add("terca", GetType(Boolean))
            .Add("quarta", GetType(Boolean))
            .Add("quinta", GetType(Boolean))
            .Add("sexta", GetType(Boolean))
            .Add("sabado", GetType(Boolean))
            .Add("feriado", GetType(Boolean))
        End With
        _horarios.Columns.Add("periodos", GetType(String))
        Using sr As New StreamReader(CaminhoAplicacao & "fun_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    ' Layout of fun_sai.txt: chars 0–19 hold the matricula, kept untrimmed. Chars
                    ' 20–22 hold the schedule code, char 23 the fingerprint flag, chars 24–35 two
                    ' validity dates, char 36 the master flag and char 37 the visitor flag.
                    _matricula = _registro.Substring(0, 20)
                    _codigoHorario = CInt(_registro.Substring(20, 3))
                    _verificarDigital = _registro.Substring(23, 1) = "1"
                    ' Twelve zeros mean no validity period. In VB, Nothing assigned to a Date is
                    ' Date.MinValue, so the row holds MinValue rather than DBNull.
                    If _registro.Substring(24, 12) = "000000000000" Then
                        _validadeInicio = Nothing
                        _validadeFim = Nothing
                    Else
                        ' Each date is stored as ddMMyy. The two-digit year is added to 2000, and
                        ' an invalid day or month throws.
                        _validadeInicio = New Date(2000 + CInt(_registro.Substring(28, 2)), CInt(_registro.Substring(26, 2)), CInt(_registro.Substring(24, 2)))
                        _validadeFim = New Date(2000 + CInt(_registro.Substring(34, 2)), CInt(_registro.Substring(32, 2)), CInt(_registro.Substring(30, 2)))
                    End If
                    _master = _registro.Substring(36, 1) = "1"
                    _visitante = _registro.Substring(37, 1) = "1"
                    _pessoas.Rows.Add(_matricula, _codigoHorario, _verificarDigital, _validadeInicio, _validadeFim, _master, _visitante)
                End If
            Loop
        End Using
        If IO.File.Exists(CaminhoAplicacao & "per_sai.txt") Then
            Using sr As New StreamReader(CaminhoAplicacao & "per_sai.txt", System.Text.Encoding.GetEncoding(1252))
                Do Until sr.EndOfStream
                    _registro = sr.ReadLine()
                    If Not String.IsNullOrEmpty(_registro) Then
                        ' Chars 0–3 hold HHMM and are joined with a colon, so "0830" becomes
                        ' "08:30" before CDate. Char 4 and char 8 are skipped. Chars 5–7 hold the
                        ' tolerance, and chars 9–16 hold the flags for Sunday through Saturday and
                        ' then holiday.
                        _horario = CDate(_registro.Substring(0, 2) & ":" & _registro.Substring(2, 2))
                        _tolerancia = CByte(_registro.Substring(5, 3))
                        _domingo = (_registro.Substring(9, 1) = "1")
                        _segunda = (_registro.Substring(10, 1) = "1")
                        _terca = (_registro.Substring(11, 1) = "1")
                        _quarta = (_registro.Substring(12, 1) = "1")
                        _quinta = (_registro.Substring(13, 1) = "1")
                        _sexta = (_registro.Substring(14, 1) = "1")
                        _sabado = (_registro.Substring(15, 1) = "1")
                        _feriado = (_registro.Substring(16, 1) = "1")
                        _periodos.Rows.Add(_horario, _tolerancia, _domingo, _segunda, _terca, _quarta, _quinta, _sexta, _sabado, _feriado)
                    End If
                Loop
            End Using
        End If
        If IO.File.Exists(CaminhoAplicacao & "lst_sai.txt") Then
            Using sr As New StreamReader(CaminhoAplicacao & "lst_sai.txt", System.Text.Encoding.GetEncoding(1252))
                Do Until sr.EndOfStream
                    _registro = sr.ReadLine()
                    If Not String.IsNullOrEmpty(_registro) Then
                        ' The first three characters of each line are dropped and the rest is kept
                        ' as one schedule string. A line of exactly three characters becomes empty
                        ' and is skipped by the next check.
                        _registro = _registro.Substring(3)
                    End If
                    If Not String.IsNullOrEmpty(_registro) Then
                        _horarios.Rows.Add(_registro)
                    End If
                Loop
            End Using
        End If
        _cliente.IniciarEnviarListaAcesso(CodigoEquipamento, _pessoas, _horarios, _periodos)
    End Sub

    ''' <summary>
    ''' Reads sir_sai.txt, where chars 0–4 hold the time as HH:MM and chars 5–11 the Sunday to
    ''' Saturday flags. Every row gets the same duration, TempoSirene.
    ''' </summary>
    Private Sub EnviarSirenes()
        Dim _registro As String
        Dim _horario As Date
        Dim _domingo As Boolean
        Dim _segunda As Boolean
        Dim _terca As Boolean
        Dim _quarta As Boolean
        Dim _quinta As Boolean
        Dim _sexta As Boolean
        Dim _sabado As Boolean
        Dim _feriado As Boolean
        Dim _sirenes As New DataTable("sirenes")
        With _sirenes.Columns
            .Add("horario", GetType(Date))
            .Add("tempo", GetType(Byte))
            .Add("domingo", GetType(Boolean))
            .Add("segunda", GetType(Boolean))
            .Add("terca", GetType(Boolean))
            .Add("quarta", GetType(Boolean))
            .Add("quinta", GetType(Boolean))
            .Add("sexta", GetType(Boolean))
            .Add("sabado", GetType(Boolean))
            .Add("feriado", GetType(Boolean))
        End With
        Using sr As New StreamReader(CaminhoAplicacao & "sir_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    ' CDate turns the five-character time into a Date on the default date; only
                    ' its time part carries meaning.
                    _horario = CDate(_registro.Substring(0, 5))
                    _domingo = (_registro.Substring(5, 1) = "1")
                    _segunda = (_registro.Substring(6, 1) = "1")
                    _terca = (_registro.Substring(7, 1) = "1")
                    _quarta = (_registro.Substring(8, 1) = "1")
                    _quinta = (_registro.Substring(9, 1) = "1")
                    _sexta = (_registro.Substring(10, 1) = "1")
                    _sabado = (_registro.Substring(11, 1) = "1")
                End If
                _sirenes.Rows.Add(_horario, TempoSirene, _domingo, _segunda, _terca, _quarta, _quinta, _sexta, _sabado, _feriado)
            Loop
        End Using
        _cliente.IniciarEnviarSirenes(CodigoEquipamento, _sirenes)
    End Sub

    ''' <summary>
    ''' Each line of fer_sai.txt holds a date with day at 0–1, month at 3–4 and year at 6–9. The
    ''' characters at 2 and 5 are read as separators and ignored.
    ''' </summary>
    Private Sub EnviarFeriados()
        Dim _registro As String
        Dim _feriados As New DataTable("feriados")
        _feriados.Columns.Add("data", GetType(Date))
        Using sr As New StreamReader(CaminhoAplicacao & "fer_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _feriados.Rows.Add(New Date(CInt(_registro.Substring(6, 4)), CInt(_registro.Substring(3, 2)), CInt(_registro.Substring(0, 2))))
                End If
            Loop
        End Using
        _cliente.IniciarEnviarFeriados(CodigoEquipamento, _feriados)
    End Sub

    ''' <summary>
    ''' Fields in msge_sai.txt, separated by semicolons: 0 line one, 1 line two, 2 display time, 3
    ''' date, 4 the every-day flag and 5 the matriculas. Columns are filled in a different order
    ''' from the file.
    ''' </summary>
    Private Sub EnviarMensagensEspecificas()
        Dim _registro As String
        Dim _textos() As String
        Dim _mensagens As New DataTable("mensagens")
        With _mensagens.Columns
            .Add("tempo", GetType(Byte))
            .Add("linha1", GetType(String))
            .Add("linha2", GetType(String))
            .Add("matriculas", GetType(String))
            .Add("data", GetType(Date))
            .Add("todos_dias", GetType(Boolean))
        End With
        Using sr As New StreamReader(CaminhoAplicacao & "msge_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _textos = _registro.Split(";"c)
                    ' The date field is read as dd?MM?yy, with the two-digit year added to 2000.
                    ' The every-day field goes in as text and is converted by the Boolean column.
                    _mensagens.Rows.Add(CByte(_textos(2)), _textos(0), _textos(1), _textos(5), New Date(2000 + CInt(_textos(3).Substring(6, 2)), CInt(_textos(3).Substring(3, 2)), CInt(_textos(3).Substring(0, 2))), _textos(4))
                End If
            Loop
        End Using
        _cliente.IniciarEnviarMensagensEspecificas(CodigoEquipamento, _mensagens)
    End Sub

    ''' <summary>
    ''' Fields in fnc_sai.txt: 0 activate, 1 message, 2 release access, 3 time. CBool on text
    ''' accepts True/False words and numeric strings, where "0" is False and any other number is
    ''' True.
    ''' </summary>
    Private Sub EnviarFuncoes()
        Dim _registro As String
        Dim _textos() As String
        Dim _funcoes As New DataTable("funcoes")
        With _funcoes.Columns
            .Add("ativar", GetType(Boolean))
            .Add("liberar_acesso", GetType(Boolean))
            .Add("mensagem", GetType(String))
            .Add("tempo", GetType(Byte))
        End With
        Using sr As New StreamReader(CaminhoAplicacao & "fnc_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _textos = _registro.Split(";"c)
                    _funcoes.Rows.Add(CBool(_textos(0)), CBool(_textos(2)), _textos(1), CByte(_textos(3)))
                End If
            Loop
        End Using
        _cliente.IniciarEnviarFuncoes(CodigoEquipamento, _funcoes)
    End Sub

    Private Sub ReceberRegistros()
        _cliente.IniciarReceberRegistros(CodigoEquipamento)
    End Sub

    Private Sub ListarDigitais()
        _cliente.IniciarListarDigitais(CodigoEquipamento)
    End Sub

    ''' <summary>
    ''' Each non-empty line of apagdig.txt is one template code to delete, used exactly as written.
    ''' </summary>
    Private Sub ApagarDigitais()
        Dim _registro As String

        Dim _lista As New DataTable("lista")
        _lista.Columns.Add("template_codigo", GetType(String))
        Using sr As New StreamReader(CaminhoAplicacao & "apagdig.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _lista.Rows.Add(_registro)
                End If
            Loop
        End Using
        _cliente.IniciarApagarDigitais(CodigoEquipamento, _lista)
    End Sub

    Private Sub ApagarDigitaisTodas()
        _cliente.IniciarApagarTodasDigitais(CodigoEquipamento)
    End Sub

    ''' <summary>
    ''' Reads the codes to fetch from recdig.txt. The end handler later overwrites that same file
    ''' with the fetched templates.
    ''' </summary>
    Private Sub ReceberDigitais()
        Dim _registro As String

        Dim _lista As New DataTable("lista")
        _lista.Columns.Add("template_codigo", GetType(String))
        Using sr As New StreamReader(CaminhoAplicacao & "recdig.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _lista.Rows.Add(_registro)
                End If
            Loop
        End Using
        _cliente.IniciarReceberDigitais(CodigoEquipamento, _lista)
    End Sub

    ''' <summary>
    ''' Each line of envdig.txt holds identifier;template code;hex template;master, with the hex in
    ''' the format SalvarArquivoReceberDigitais writes.
    ''' </summary>
    Private Sub EnviarDigitais()
        Dim _registro As String
        Dim _textos() As String
        Dim _lista As New DataTable("lista")
        Dim _master As Boolean
        Dim _digital As New List(Of Byte)
        _lista.Columns.Add("n_identificador", GetType(String))
        _lista.Columns.Add("template_codigo", GetType(String))
        _lista.Columns.Add("template", GetType(Byte()))
        _lista.Columns.Add("master", GetType(Boolean))

        Using sr As New StreamReader(CaminhoAplicacao & "envdig.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    _textos = _registro.Split(";"c)
                    ' One list is reused for every line. ToArray makes a new array, so each row
                    ' keeps its own template bytes.
                    _digital.Clear()
                    ' Reads the hex two characters at a time, so "0AFF" gives the bytes 10 and
                    ' 255.
                    For i As Integer = 0 To _textos(2).Length - 1 Step 2
                        _digital.Add(Convert.ToByte(_textos(2).Substring(i, 2), 16))
                    Next
                    ' Only the exact text "1" marks a master template; anything else is False.
                    If _textos(3) = "1" Then
                        _master = True
                    Else
                        _master = False
                    End If
                    _lista.Rows.Add(_textos(0), _textos(1), _digital.ToArray(), _master)
                End If
            Loop
        End Using
        _cliente.IniciarEnviarDigitais(CodigoEquipamento, _lista)
    End Sub

    ''' <summary>
    ''' Reads only the first line of emp_sai.txt. Char 0 holds the type, 1–20 the document, 71–170
    ''' the location, 271–285 the CEI and 286–435 the company name, so the line must be at least 436
    ''' characters long.
    ''' </summary>
    Private Sub EnviarEmpregadorOrion6()
        Dim _cei As String
        Dim _documento As String
        Dim _empregador As New DataTable("empregador")
        Dim _registro As String
        Dim _local As String
        Dim _razao As String
        Dim _tipo As Byte
        With _empregador.Columns
            .Add("razao_social", GetType(String))
            .Add("local", GetType(String))
            .Add("documento", GetType(String))
            .Add("cei", GetType(String))
            .Add("tipo", GetType(Byte))
        End With
        Using sr As New StreamReader(CaminhoAplicacao & "emp_sai.txt", System.Text.Encoding.GetEncoding(1252))
            _registro = sr.ReadLine()
            _tipo = CByte(_registro.Substring(0, 1))
            _documento = _registro.Substring(1, 20).Trim()
            _razao = _registro.Substring(286, 150).Trim()
            _local = _registro.Substring(71, 100).Trim()
            ' A blank location is sent as a fixed placeholder text instead of an empty string.
            If _local = "" Then
                _local = "(nao informado)"
            End If
            _cei = _registro.Substring(271, 15).Trim()
            _empregador.Rows.Add(_razao, _local, _documento, _cei, _tipo)
        End Using
        _cliente.IniciarEnviarEmpregadorOrion6(CodigoEquipamento, _empregador)
    End Sub

    ''' <summary>
    ''' Reads fun_sai.txt, the same file used by EnviarListaAcesso, but takes other fields from it.
    ''' Each line must reach char 158.
    ''' </summary>
    Private Sub EnviarFuncionariosOrion6()
        Dim _registro As String
        Dim _funcionarios As New DataTable("funcionarios")
        Dim _matriculas As String
        Dim _nome As String
        Dim _operacao As String
        Dim _pis As String
        Dim _verificar_digital As Boolean
        With _funcionarios.Columns
            .Add("pis", GetType(String))
            .Add("matriculas", GetType(String))
            .Add("nome", GetType(String))
            .Add("verificar_digital", GetType(Boolean))
            .Add("operacao", GetType(String))
        End With
        Using sr As New StreamReader(CaminhoAplicacao & "fun_sai.txt", System.Text.Encoding.GetEncoding(1252))
            Do Until sr.EndOfStream
                _registro = sr.ReadLine()
                If Not String.IsNullOrEmpty(_registro) Then
                    ' Chars 46–57 hold the PIS, with spaces replaced by zeros, so "  1234567890"
                    ' becomes "001234567890".
                    _pis = _registro.Substring(46, 12).Replace(" "c, "0"c)
                    _matriculas = _registro.Substring(0, 20)
                    ' The name takes chars 58–109 and the operation code is the single char at
                    ' 158. The matricula and name are sent untrimmed.
                    _nome = _registro.Substring(58, 52)
                    _verificar_digital = _registro.Substring(23, 1) = "1"
                    _operacao = _registro.Substring(158, 1)
                    _funcionarios.Rows.Add(_pis, _matriculas, _nome, _verificar_digital, _operacao)
                End If
            Loop
        End Using
        _cliente.IniciarEnviarFuncionariosOrion6(CodigoEquipamento, _funcionarios)
    End Sub

    ''' <summary>
    ''' Sends the equipment code together with DataAFD. The returned lines are saved by
    ''' SalvarArquivoAFD.
    ''' </summary>
    Private Sub ReceberAFD()
        _cliente.IniciarReceberRegistrosOrion6(CodigoEquipamento, DataAFD)
    End Sub

    ''' <summary>
    ''' Disabling the button first stops repeated clicks. DoEvents lets the disabled state paint
    ''' before Cancelar runs. The same handler is also reached from FormClosing.
    ''' </summary>
    Private Sub btnCANCELAR_Click(sender As Object, e As EventArgs) Handles btnCANCELAR.Click
        btnCANCELAR.Enabled = False
        Application.DoEvents()
        _cliente.Cancelar()
    End Sub
End Class
