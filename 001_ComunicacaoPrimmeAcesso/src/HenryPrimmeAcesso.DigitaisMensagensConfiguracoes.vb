' Builds text commands for an access-control terminal and sends them through EnviaComandoPadrao.
' The commands delete, list and upload fingerprint templates, send and read the standard entry and
' exit display messages, set the date and time with daylight-saving bounds, and push the full
' configuration. The fingerprint methods use the overload that takes a command string and a PC_CMD
' code. They retry each send up to three times with EsperaTentativaComunicacao between tries and
' stop early when the shared _op_cancelada flag is set, reporting through ResultadosComunicacao
' and the Mensagem event. The message, date/time and configuration methods use the overload that
' takes a stuEQUIPAMENTO and return stuRESPOSTA_OFFLINE, reading and writing settings through the
' Config string with RetornaConfigArquivo and RetornaStringConfigArquivo.
Imports System.Text

Partial Public Class HenryPrimmeAcesso

    ''' <summary>
    ''' Apaga uma ou mais digitais
    ''' </summary>
    Public Function ApagarDigitais(ByVal ArrayDigitais() As String) As ResultadosComunicacao
        ' Resposta starts at the enum's zero value; with an empty array the outer loop never runs
        ' and the method returns OK without contacting the device.
        Dim Resposta As ResultadosComunicacao = Nothing
        Dim DadosLeitura As New sDadosLeitura
        ' One builder is reused for every identifier, so its Length is reset at the top of each
        ' iteration; without that reset each command would carry all previous identifiers.
        Dim MontaComando As New StringBuilder

        'percorre os arrays para verificar se todos estão ok

        For I As Integer = 0 To ArrayDigitais.Length - 1
            'monta a mensagem e envia
            RaiseEvent Mensagem(String.Format("Apagando {0} de {1}", I + 1, ArrayDigitais.Length))

            'Coloca comando a ser enviado no buffer
            MontaComando.Length = 0

            MontaComando.Append("E]")
            ' The identifier goes through TiraZerosEsquerda, the same call used by the listing and
            ' upload paths, so the device sees the same form of each identifier in all three
            ' operations.
            MontaComando.Append(TiraZerosEsquerda(ArrayDigitais(I)))

            ' At most three sends per identifier. The loop leaves on OK or cancellation; otherwise
            ' it waits, including after the third failed try.
            For J As Integer = 1 To 3 'tentativas

                'verificar resposta
                Resposta = EnviaComandoPadrao(MontaComando.ToString, PC_CMD_ENVIAR_BIOMETRIA, DadosLeitura)
                If _op_cancelada Or Resposta = ResultadosComunicacao.OK Then Exit For
                EsperaTentativaComunicacao()
            Next

            ' The enum is tested as a Boolean, so any nonzero result ends the method with that
            ' result. This check comes before the cancellation check, so a cancelled run whose
            ' last send failed returns the failure code. Identifiers already processed stay
            ' deleted.
            If Resposta Then
                ApagarDigitais = Resposta
                Exit Function
            ElseIf _op_cancelada Then
                ' Cancellation after a successful send still stops the remaining identifiers.
                ApagarDigitais = ResultadosComunicacao.HouveErroComunicacao
                Exit Function
            End If

        Next

        ' Reached only when every identifier was sent without a nonzero result and without
        ' cancellation.
        ApagarDigitais = ResultadosComunicacao.OK
    End Function

    ''' <summary>
    ''' recebe a lista com todas as matriculas com digitais gravadas no coletor
    ''' </summary>
    Public Function ReceberListaDigitais(ByRef lista() As String) As ResultadosComunicacao
        ' Results from the device are collected block by block until a block carries no records;
        ' lista is assigned only on the two successful exits and is left untouched on error or
        ' cancellation.
        Dim Resposta As ResultadosComunicacao = Nothing

        ' Position sent with each request. It advances once per returned element on most models
        ' and once per block on ARGOS, as the parsing loop below shows.
        Dim indiceTemplate As Integer = 0
        Dim DadosLeitura As sDadosLeitura
        Dim DadosListaString As New StringBuilder
        Dim I As Integer
        Dim TemDados As Boolean

        ' Accumulates identifiers across all blocks; it becomes lista only when the method
        ' succeeds.
        Dim ArrayTemp As New List(Of String)

        Dim limite As Integer

        RaiseEvent Mensagem("Recebendo lista de digitais")

        'define o valor de limite de blocos
        If Configs.TipoComu = TiposComunicacao.GPRS Then
            ' GPRS takes priority over the model when choosing the block size, so a GPRS ARGOS
            ' still uses the GPRS limit.
            limite = DIVISAO_PACOTE_ENVIO_3G_GPRS
        ElseIf ModeloEquipamento = TiposModelo.PRIMMESF OrElse ModeloEquipamento = TiposModelo.ARGOS Then
            limite = DIVISAO_PACOTE_ENVIO_ARGOS
        Else
            limite = DIVISAO_PACOTE_ENVIO_PRIMME
        End If

        ' Each pass requests one block. The loop ends when a block yields no elements, when error
        ' code "26" is reported, on an exception or send failure, or on cancellation.
        Do

            ' Cleared before each request so a buffer from the previous block cannot be parsed
            ' again if the send leaves it unset.
            DadosLeitura = Nothing

            Try

                For contTentativas As Integer = 1 To 3
                    ' For example, with limite 10 and indiceTemplate 0 the command text is
                    ' "L]10}0"; the next request uses the updated index.
                    Resposta = EnviaComandoPadrao("L]" & limite & "}" & indiceTemplate, PC_CMD_RECEBER_BIOMETRIA, DadosLeitura)
                    If _op_cancelada Or Resposta = ResultadosComunicacao.OK Then Exit For
                    EsperaTentativaComunicacao()
                Next

                ' The stored error code is checked before Resposta, so when it equals "26" the
                ' identifiers gathered so far are returned with OK even if the last send did not
                ' return OK.
                If myUltimoCodigoErro = "26" Then
                    lista = ArrayTemp.ToArray
                    ReceberListaDigitais = ResultadosComunicacao.OK
                    Exit Function
                ElseIf Resposta Then
                    ReceberListaDigitais = Resposta
                    Exit Function
                End If

            Catch ex As Exception
                ' Exceptions during sending are logged and reported as HouveErroComunicacao; lista
                ' is not assigned.
                GravaErro(ex)
                ReceberListaDigitais = ResultadosComunicacao.HouveErroComunicacao
                Exit Function
            End Try

            Try
                ' Reset per block so each block is parsed on its own.
                DadosListaString.Length = 0

                'passa para tabela ascii
                For I = 2 To DadosLeitura.BufferComu.Length - 3
                    ' Skips the first two and last two bytes of the buffer; for a 10-byte buffer
                    ' only indices 2 to 7 become text, six characters.
                    DadosListaString.Append(Chr(DadosLeitura.BufferComu(I)))
                Next

                ' Starts True and is cleared by any split element below, so it remains True only
                ' for a block with no content, which ends the loop.
                TemDados = True

                ' A payload of exactly "0" is treated as empty: nothing is parsed and the loop
                ' ends.
                If DadosListaString.ToString = "0" Then
                    'terminou
                    DadosListaString.Length = 0
                End If

                ' Everything up to and including the first "+" is dropped; for example "3+12]45]"
                ' becomes "12]45]".
                Dim indexBarra As Integer = DadosListaString.ToString.IndexOf("+")
                If indexBarra <> -1 Then
                    DadosListaString.Remove(0, indexBarra + 1)
                End If

                'monta o registro
                If DadosListaString.Length <> 0 Then
                    ' Splitting "12]45]" gives "12", "45" and a trailing empty piece. The empty
                    ' piece still runs through the loop, clearing TemDados and, except on ARGOS,
                    ' advancing indiceTemplate.
                    Dim RetornoMatriculas() As String = DadosListaString.ToString.Split("]"c)

                    For I = 0 To RetornoMatriculas.Length - 1

                        ' The digits-only value is used only to decide whether to keep the
                        ' element; the list stores the TiraZerosEsquerda form of the raw element.
                        Dim matriculaNumerica = Somente_Numeros(RetornoMatriculas(I))

                        If ModeloEquipamento = TiposModelo.ARGOS Then
                            ' Only on ARGOS is an identifier already in the list skipped, by
                            ' blanking the check value; other models keep repeats.
                            If ArrayTemp.Contains(TiraZerosEsquerda(RetornoMatriculas(I))) Then
                                matriculaNumerica = ""
                            End If
                        End If

                        ' VB's And evaluates both sides; an element is kept when its digits-only
                        ' value is neither empty nor "0".
                        If Not String.IsNullOrEmpty(matriculaNumerica) And matriculaNumerica <> "0" Then
                            ArrayTemp.Add(TiraZerosEsquerda(RetornoMatriculas(I)))
                        End If

                        If ModeloEquipamento <> TiposModelo.ARGOS Then
                            ' Counts every element of the block, including skipped ones, so for
                            ' "12]45]" the index grows by three before the next request.
                            indiceTemplate += 1 'aumenta o valor para a próxima
                        End If

                        ' Any element, even an empty one, marks the block as having data so
                        ' another block is requested.
                        TemDados = False

                    Next

                    ' On ARGOS the index counts blocks rather than elements, growing by one per
                    ' non-empty block.
                    If ModeloEquipamento = TiposModelo.ARGOS Then
                        indiceTemplate += 1 'aumenta o valor para a próxima    
                    End If

                End If

            Catch ex As Exception
                GravaErro(ex)
                ReceberListaDigitais = ResultadosComunicacao.HouveErroComunicacao
                Exit Function
            End Try

            ' A block with elements loops again unless cancelled; an empty block leaves the loop
            ' and returns the collected list.
            If TemDados = False Then
                If _op_cancelada Then
                    ReceberListaDigitais = ResultadosComunicacao.HouveErroComunicacao
                    Exit Function
                End If
            Else
                Exit Do
            End If
        Loop

        'passa o array para o array de digitais
        lista = ArrayTemp.ToArray

        ' Reached only through the empty-block exit of the loop.
        ReceberListaDigitais = ResultadosComunicacao.OK
    End Function

    ''' <summary>
    ''' envia as biometrias para o equipamento
    ''' </summary>
    Public Function EnviaDigitais(ByVal lista() As String, ByVal dadosEquipamento As stuEQUIPAMENTO) As ResultadosComunicacao

        Dim Resposta As ResultadosComunicacao = Nothing
        Dim myContador As Integer
        Dim myContadorDigitais As Integer
        Dim tempArray() As Byte
        Dim DadosLeitura As New sDadosLeitura
        Dim DadosMontaComando As New StringBuilder
        Dim arrayApagar As New List(Of String)
        ' The equipment's stored configuration decides which command format is used, through its
        ' biometric module setting.
        Dim configsNova As sDadosConfigs = RetornaConfigArquivo(dadosEquipamento.Config)

        Try
            ' Sorts the caller's array in place, so the caller sees the new order after the call;
            ' employees are then sent in ascending identifier order.
            Array.Sort(lista)

            For myContador = 0 To lista.Length - 1
                ' Empty or Nothing entries are skipped entirely, with no delete and no upload.
                If Not String.IsNullOrEmpty(lista(myContador)) Then
                    'apaga a digital
                    arrayApagar.Clear()
                    arrayApagar.Add(lista(myContador))
                    ' Each employee's existing templates are deleted first, one identifier per
                    ' call. The result is not checked, so the upload proceeds even if the delete
                    ' failed.
                    ApagarDigitais(arrayApagar.ToArray)

                    'Busca os dados de todas as digitais para o funcionário
                    Dim table As DataTable = RetornaDigitaisFuncionario(lista(myContador))

                    ' One command per row, that is per stored finger. An employee with no rows is
                    ' deleted on the device and nothing is sent back.
                    For myContadorDigitais = 0 To table.Rows.Count - 1

                        ' The counter shows the employee's position, not the finger's, so the same
                        ' text repeats for each finger of one employee.
                        RaiseEvent Mensagem(String.Format("Enviando {0} de {1}", myContador + 1, lista.Length))

                        ' The template column is read as a byte array.
                        tempArray = table.Rows(myContadorDigitais).Item("template")

                        ' For F1000 modules the command is "T]", the identifier, "}G}N}0}", the
                        ' payload length and "{". Otherwise it is "D]", the identifier, "}1}", the
                        ' finger number and "{". Both are followed by the template itself.
                        If configsNova.LeitorBiometria.ModuloBiometrico = sConfigLeitorBio.ConfiguracoesBiometria.F1000 Then
                            DadosMontaComando.Length = 0

                            DadosMontaComando.Append("T]")
                            DadosMontaComando.Append(TiraZerosEsquerda(lista(myContador)))
                            DadosMontaComando.Append("}G}N}0}")

                            ' Code page 1252 decodes one character per byte, so the length written
                            ' equals the template's byte count; a 400-byte template writes "400".
                            DadosMontaComando.Append(Text.Encoding.GetEncoding(1252).GetChars(tempArray).Length)
                            DadosMontaComando.Append("{")

                        Else

                            DadosMontaComando.Length = 0

                            DadosMontaComando.Append("D]")
                            DadosMontaComando.Append(TiraZerosEsquerda(lista(myContador)))
                            DadosMontaComando.Append("}")
                            DadosMontaComando.Append(1)
                            DadosMontaComando.Append("}")
                            DadosMontaComando.Append(table.Rows(myContadorDigitais).Item("dedo"))
                            DadosMontaComando.Append("{")

                        End If

                        ' The template bytes are appended as code page 1252 characters so the
                        ' binary data travels inside the string that EnviaComandoPadrao takes.
                        DadosMontaComando.Append(Text.Encoding.GetEncoding(1252).GetChars(tempArray))

                        Try

                            ' Same three-try pattern as the delete path.
                            For J As Integer = 1 To 3 'tentativas
                                'verificar resposta
                                Resposta = EnviaComandoPadrao(DadosMontaComando.ToString, PC_CMD_ENVIAR_BIOMETRIA, DadosLeitura)
                                If _op_cancelada Or Resposta = ResultadosComunicacao.OK Then Exit For
                                EsperaTentativaComunicacao()
                            Next

                            ' The first template whose send returns a nonzero result aborts the
                            ' whole upload; employees and fingers already sent stay on the device.
                            If Resposta Then
                                EnviaDigitais = Resposta
                                Exit Function
                            End If

                        Catch ex As Exception
                            ' Exceptions thrown while sending are reported as FalhaAoEnviarDados,
                            ' unlike exceptions in the rest of the method.
                            GravaErro(ex)
                            EnviaDigitais = ResultadosComunicacao.FalhaAoEnviarDados
                            Exit Function
                        End Try

                        ' Cancellation is checked after every template, so a cancelled upload
                        ' stops before the next finger.
                        If _op_cancelada Then
                            EnviaDigitais = ResultadosComunicacao.HouveErroComunicacao
                            Exit Function
                        End If

                    Next

                    ' Reached only after all rows of this employee were sent.
                    table.Dispose()

                End If

            Next

        Catch ex As Exception
            ' Other exceptions, for example from the database query or the template cast, are
            ' logged and reported as HouveErroComunicacao.
            GravaErro(ex)
            EnviaDigitais = ResultadosComunicacao.HouveErroComunicacao
            Exit Function
        End Try

        EnviaDigitais = ResultadosComunicacao.OK
    End Function

    ''' <summary>
    ''' Two queries: first the identifier is mapped to funcionarios.id, then that id's templates and
    ''' finger numbers are read.
    ''' </summary>
    Private Function RetornaDigitaisFuncionario(ByVal matricula As String) As DataTable
        Dim banco As Galnelia.DBA.IDBConnection = (New BancoDeDados).RetornaConexao
        Dim idFunc As Integer = 0
        matricula = TiraZerosEsquerda(matricula)
        ' Single quotes in the identifier are doubled so the value stays inside the SQL string
        ' literal.
        Dim tb As DataTable = banco.RetornaTabela("select id from funcionarios where n_identificador = '" & Replace(matricula, "'", "''") & "'", 0)
        ' When no employee matches, idFunc stays 0 and the second query runs with funcionario_id =
        ' 0.
        If tb.Rows.Count > 0 Then
            idFunc = tb.Rows(0)("id")
        End If

        ' Ordered by finger so fingers are uploaded in ascending finger order.
        tb = banco.RetornaTabela("select template, dedo from funcionarios_digitais where funcionario_id = " & idFunc & " order by dedo", 0)

        Return tb
    End Function

    ''' <summary>
    ''' envia as mensagens padrão de entrada e saída para o equipamento
    ''' </summary>
    Public Function EnviaMensagensPadrao(ByRef DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE
        Dim ConfigsEquip As sDadosConfigs = Nothing
        ConfigsEquip = RetornaConfigArquivo(DadosEquip.Config)
        Dim MontaComando As New StringBuilder

        MontaComando.Length = 0
        MontaComando.Append(CInt(ConfigsEquip.MensagemEntradaLinha1))
        MontaComando.Append("[")
        MontaComando.Append(ConfigsEquip.MensagemEntradaLinha1Personalizada)
        MontaComando.Append("[")
        MontaComando.Append(CInt(ConfigsEquip.MensagemEntradaLinha2))
        MontaComando.Append("[")
        MontaComando.Append(ConfigsEquip.MensagemEntradaLinha2Personalizada)
        MontaComando.Append("[")
        MontaComando.Append(CInt(ConfigsEquip.MensagemSaidaLinha1))
        MontaComando.Append("[")
        MontaComando.Append(ConfigsEquip.MensagemSaidaLinha1Personalizada)
        MontaComando.Append("[")
        MontaComando.Append(CInt(ConfigsEquip.MensagemSaidaLinha2))
        MontaComando.Append("[")
        MontaComando.Append(ConfigsEquip.MensagemSaidaLinha2Personalizada)
        MontaComando.Append("[")

        Dim DadosLeitura As sDadosLeitura = Nothing
        ' No reply data is read back; the send result is returned as is.
        Return EnviaComandoPadrao(DadosEquip, MontaComando.ToString, PC_CMD_ENVIAR_MENSAGEM, DadosLeitura, True, PC_ERRO_VAZIO)
    End Function

    ''' <summary>
    ''' recebe as mensagens padrão de entrada e saída do equipamento
    ''' </summary>
    Public Function RecebeMensagensPadrao(ByRef DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE
        Dim ConfigsEquip As sDadosConfigs = Nothing
        Dim Resposta As stuRESPOSTA_OFFLINE = Nothing
        Dim DadosString As New StringBuilder

        ' The stored configuration is decoded first so only the eight message fields are replaced
        ' and every other setting survives the re-encoding below.
        ConfigsEquip = RetornaConfigArquivo(DadosEquip.Config)

        Dim DadosLeitura As sDadosLeitura = Nothing
        ' The request carries no command text; the messages come back in DadosLeitura.
        Resposta = EnviaComandoPadrao(DadosEquip, "", PC_CMD_RECEBER_MENSAGEM, DadosLeitura, True, PC_ERRO_VAZIO)

        ' On a communication error DadosEquip is left unchanged.
        If Resposta.ErroComunicacao Then
            RecebeMensagensPadrao = Resposta
        Else
            Try
                DadosString.Length = 0

                'passa para tabela ascii
                For I As Integer = 0 To DadosLeitura.BufferComu.Length - 3
                    ' Drops the last two bytes of the buffer, but unlike the fingerprint list it
                    ' keeps the first two.
                    DadosString.Append(Chr(DadosLeitura.BufferComu(I)))
                Next

                ' An empty reply changes no field, but the configuration is still re-encoded and
                ' written back.
                If DadosString.Length <> 0 Then
                    ' At least eight "["-separated pieces are expected. Fewer pieces, or a
                    ' non-numeric type field, throw inside the Try and are reported as
                    ' FalhaAoReceberDados without touching DadosEquip.
                    Dim Mensagens() As String = DadosString.ToString.Split("["c)

                    ConfigsEquip.MensagemEntradaLinha1 = CType(CInt(Mensagens(0)), TipoMensagensPadrao)
                    ConfigsEquip.MensagemEntradaLinha1Personalizada = Mensagens(1)
                    ConfigsEquip.MensagemEntradaLinha2 = CType(CInt(Mensagens(2)), TipoMensagensPadrao)
                    ConfigsEquip.MensagemEntradaLinha2Personalizada = Mensagens(3)
                    ConfigsEquip.MensagemSaidaLinha1 = CType(CInt(Mensagens(4)), TipoMensagensPadrao)
                    ConfigsEquip.MensagemSaidaLinha1Personalizada = Mensagens(5)
                    ConfigsEquip.MensagemSaidaLinha2 = CType(CInt(Mensagens(6)), TipoMensagensPadrao)
                    ConfigsEquip.MensagemSaidaLinha2Personalizada = Mensagens(7)
                End If

            Catch ex As Exception
                Resposta.ErroComunicacao = True
                Resposta.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.FalhaAoReceberDados)
                RecebeMensagensPadrao = Resposta
                Exit Function
            End Try

            ' The updated settings reach the caller through the ByRef DadosEquip.Config.
            DadosEquip.Config = RetornaStringConfigArquivo(ConfigsEquip)
            RecebeMensagensPadrao = Resposta
        End If
    End Function

    ''' <summary>
    ''' envia a data, a hora e o horário de verão para o equipamento
    ''' </summary>
    Public Function EnviaDataHora(ByRef DadosEquip As stuEQUIPAMENTO, Optional ByVal DadosDataHora As sDadosDataHora = Nothing) As stuRESPOSTA_OFFLINE
        Dim MontaComando As StringBuilder
        Dim DadosLeitura As sDadosLeitura

        ' The daylight-saving dates are the caller's; the PC's local clock at the time of the call
        ' is what gets sent.
        DadosDataHora.DataHora = Now

        MontaComando = New StringBuilder
        MontaComando.Length = 0
        ' Day, month, two-digit year and 24-hour time; in .NET custom formats "/" and ":" take the
        ' current culture's separators.
        MontaComando.Append(DadosDataHora.DataHora.ToString("dd/MM/yy HH:mm:ss"))
        MontaComando.Append("]")

        ' Date.MinValue, which is also the value when the argument is omitted, sends the fixed
        ' text "00/01/01" instead of a start date.
        If DadosDataHora.VeraoInicio = Date.MinValue Then
            MontaComando.Append("00/01/01")
        Else
            MontaComando.Append(DadosDataHora.VeraoInicio.ToString("dd/MM/yy"))
        End If

        MontaComando.Append("]")

        ' Same rule for the end date.
        If DadosDataHora.VeraoFim = Date.MinValue Then
            MontaComando.Append("00/01/01")
        Else
            MontaComando.Append(DadosDataHora.VeraoFim.ToString("dd/MM/yy"))
        End If

        DadosLeitura = Nothing
        ' The command is the time, "]", the start date, "]" and the end date, with no trailing
        ' separator.
        Return EnviaComandoPadrao(DadosEquip, MontaComando.ToString, PC_CMD_ENVIAR_DATA_HORA, DadosLeitura, True, PC_ERRO_VAZIO)
    End Function

    ''' <summary>
    ''' envia as configurações para o equipamento
    ''' </summary>
    Public Function EnviaConfiguracoes(ByVal DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE
        ' Every field is encoded as its PC_CONFIG code, "[", the value and "]", all joined into
        ' one command in this fixed order.
        Dim Resposta As stuRESPOSTA_OFFLINE = Nothing
        Dim ConfigsEquip As sDadosConfigs = RetornaConfigArquivo(DadosEquip.Config)
        Dim MontaComando As New StringBuilder
        Dim DadosLeitura As sDadosLeitura

        With MontaComando
            .Length = 0

            .Append(PC_CONFIG_NR_EQUIP)
            .Append("[")
            .Append(ConfigsEquip.NumeroEquipamento)
            .Append("]")

            .Append(PC_CONFIG_VOLUME)
            .Append("[")
            .Append(ConfigsEquip.Volume)
            .Append("]")

            .Append(PC_CONFIG_MSG_DISPLAY)
            .Append("[")
            .Append(ConfigsEquip.MensagemDisplay)
            .Append("]")

            .Append(PC_CONFIG_LEITOR_VER_DIG)
            .Append("[")
            ' Booleans go through BoolParaProtocolo rather than their default text.
            .Append(BoolParaProtocolo(ConfigsEquip.LeitorVerificaBiometria))
            .Append("]")

            ' ConfigsEquip.Modelo PRIMMESF omits keypad beep, USB keyboard layout, cyclic
            ' recording, serial speed, encryption enable, minimum enrolment quality and external
            ' tamper, and is the only model that sends digital inputs 3 and 4.
            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_BEEP_TECLADO)
                .Append("[")
                .Append(BoolParaProtocolo(ConfigsEquip.BeepTeclado))
                .Append("]")
            End If

            .Append(PC_CONFIG_GER_INTELIGENTE)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.GerenciamentoInteligente))
            .Append("]")

            .Append(PC_CONFIG_SENHA_MENU)
            .Append("[")
            .Append(ConfigsEquip.SenhaMenu)
            .Append("]")

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_LAYOUT_TECLADO_USB)
                .Append("[")
                ' None of these Select Case blocks has a Case Else, so a value outside the listed
                ' cases leaves an empty field between "[" and "]".
                Select Case ConfigsEquip.LayoutTeclado
                    Case ConfiguracoesLayoutTeclado.ABNT2
                        .Append("A")
                    Case ConfiguracoesLayoutTeclado.USA
                        .Append("U")
                End Select
                .Append("]")
            End If

            .Append(PC_CONFIG_TIPO_VALIDA)
            .Append("[")
            ' Validation mode letters: Offline F, Online O, OnOff A, ModoAcessoProx S.
            Select Case ConfigsEquip.TipoValida
                Case TiposValidacoes.Offline
                    .Append("F")
                Case TiposValidacoes.Online
                    .Append("O")
                Case TiposValidacoes.OnOff
                    .Append("A")
                Case TiposValidacoes.ModoAcessoProx
                    .Append("S")
            End Select
            .Append("]")

            .Append(PC_CONFIG_ARMAZENA_REGISTRO)
            .Append("[")
            Select Case ConfigsEquip.RegistrosGravados
                Case TiposGravacaoRegistro.Todos
                    .Append("T")
                Case TiposGravacaoRegistro.Nenhum
                    .Append("N")
                Case TiposGravacaoRegistro.Liberados
                    .Append("L")
                Case TiposGravacaoRegistro.Negados
                    .Append("G")
            End Select
            .Append("]")

            .Append(PC_CONFIG_VALIDACAO_OFF)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.ValidacaoOff))
            .Append("]")

            .Append(PC_CONFIG_TIMEOUT_ON)
            .Append("[")
            .Append(ConfigsEquip.TimeoutOn)
            .Append("]")

            .Append(PC_CONFIG_LATENCIA_OFF)
            .Append("[")
            .Append(ConfigsEquip.LatenciaOff)
            .Append("]")

            .Append(PC_CONFIG_TEMPO_PASSBACK)
            .Append("[")
            .Append(ConfigsEquip.TempoPassBack)
            .Append("]")

            .Append(PC_CONFIG_DIRECAO_PASSBACK)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.DirecaoPassBack))
            .Append("]")

            .Append(PC_CONFIG_ACESSO_USUARIO)
            .Append("[")
            Select Case ConfigsEquip.AcessoUsuario
                Case TipoAcessoUsuario.BloquearNaoCadastrados
                    .Append("B")
                Case TipoAcessoUsuario.LivreNaoCadastrados
                    .Append("V")
                Case TipoAcessoUsuario.LivreTodos
                    .Append("L")
            End Select
            .Append("]")

            .Append(PC_CONFIG_ATIVA_MASTER)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.AtivaMaster))
            .Append("]")

            .Append(PC_CONFIG_VERIF_VALIDADE)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.VerificaValidade))
            .Append("]")

            .Append(PC_CONFIG_VERIF_HORARIO)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.VerificaHorarios))
            .Append("]")

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_GRAVACAO_CICLICA)
                .Append("[")
                .Append(BoolParaProtocolo(ConfigsEquip.GravacaoCiclica))
                .Append("]")
            End If

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_VEL_SERIAL)
                .Append("[")
                .Append(ConfigsEquip.VelocidadeSerial)
                .Append("]")
            End If

            .Append(PC_CONFIG_TIPO_COM)
            .Append("[")
            ' Communication letters: Serial S, Serial485 Q, Wifi W, TCPIP T, GPRS G.
            Select Case ConfigsEquip.TipoComunicacao
                Case TiposComunicacao.Serial
                    .Append("S")
                Case TiposComunicacao.Serial485
                    .Append("Q")
                Case TiposComunicacao.Wifi
                    .Append("W")
                Case TiposComunicacao.TCPIP
                    .Append("T")
                Case TiposComunicacao.GPRS
                    .Append("G")
            End Select
            .Append("]")

            .Append(PC_CONFIG_CON_SEGURA)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.ConexaoSegura))
            .Append("]")

            .Append(PC_CONFIG_IP_CON_SEGURA)
            .Append("[")
            .Append(ConfigsEquip.IPConexaoSegura)
            .Append("]")

            .Append(PC_CONFIG_DSP_SENSIBILIDADE)
            .Append("[")
            .Append(ConfigsEquip.DSPSensibilidade)
            .Append("]")

            .Append(PC_CONFIG_DSP_SEGURANCA)
            .Append("[")
            .Append(ConfigsEquip.DSPSeguranca)
            .Append("]")

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_CRIPTO_EN)
                .Append("[")
                .Append(BoolParaProtocolo(ConfigsEquip.CriptografiaAtivida))
                .Append("]")
            End If

            .Append(PC_CONFIG_CRIPTO_KEY)
            .Append("[")
            .Append(ConfigsEquip.CriptografiaChave)
            .Append("]")

            .Append(PC_CONFIG_DSP_QLDE_IMG)
            .Append("[")
            .Append(ConfigsEquip.DSPQualidadeImagem)
            .Append("]")

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_MIN_BIO_QUALITY)
                .Append("[")
                .Append(ConfigsEquip.QualidadeMinimaCadastro)
                .Append("]")
            End If

            .Append(PC_CONFIG_1N)
            .Append("[")
            .Append(BoolParaProtocolo(ConfigsEquip.Bio1N))
            .Append("]")

            .Append(PC_CONFIG_LUMINOSIDADE)
            .Append("[")
            Select Case ConfigsEquip.Luminosidade
                Case TiposLuminosidade.Interna
                    .Append("I")
                Case TiposLuminosidade.Externa
                    .Append("E")
            End Select
            .Append("]")

            .Append(PC_CONFIG_LEITOR_1)
            .Append("[")
            .Append(ConfigsEquip.Leitor1)
            .Append("]")

            .Append(PC_CONFIG_LEITOR_2)
            .Append("[")
            .Append(ConfigsEquip.Leitor2)
            .Append("]")

            .Append(PC_CONFIG_LEITOR_3)
            .Append("[")
            .Append(ConfigsEquip.LeitorBiometria)
            .Append("]")

            .Append(PC_CONFIG_LEITOR_4)
            .Append("[")
            .Append(ConfigsEquip.LeitorExterno)
            .Append("]")

            ' This check uses the class's ModeloEquipamento rather than ConfigsEquip.Modelo, so
            ' whether reader 5 is sent depends on the currently selected model.
            If ModeloEquipamento <> TiposModelo.ARGOS Then
                .Append(PC_CONFIG_LEITOR_5)
                .Append("[")
                .Append(ConfigsEquip.Leitor5)
                .Append("]")
            End If

            .Append(PC_CONFIG_TECLADO)
            .Append("[")
            .Append(ConfigsEquip.DirecaoTeclado)
            .Append("]")

            .Append(PC_CONFIG_ENTRADA_DIGITAL1)
            .Append("[")
            .Append(ConfigsEquip.ConfigEntradaDigital1)
            .Append("]")

            .Append(PC_CONFIG_ENTRADA_DIGITAL2)
            .Append("[")
            .Append(ConfigsEquip.ConfigEntradaDigital2)
            .Append("]")

            If ConfigsEquip.Modelo = TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_ENTRADA_DIGITAL3)
                .Append("[")
                .Append(ConfigsEquip.ConfigEntradaDigital3)
                .Append("]")

                .Append(PC_CONFIG_ENTRADA_DIGITAL4)
                .Append("[")
                .Append(ConfigsEquip.ConfigEntradaDigital4)
                .Append("]")
            End If

            .Append(PC_CONFIG_RELE1)
            .Append("[")
            .Append(ConfigsEquip.Rele1)
            .Append("]")

            .Append(PC_CONFIG_RELE2)
            .Append("[")
            .Append(ConfigsEquip.Rele2)
            .Append("]")

            .Append(PC_CONFIG_RELE3)
            .Append("[")
            .Append(ConfigsEquip.Rele3)
            .Append("]")

            If ConfigsEquip.Modelo <> TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_TAMPER_EXTERNO)
                .Append("[")
                Select Case ConfigsEquip.TamperExterno
                    Case ConfiguracoesTamper.Desabilitado
                        .Append("D")
                    Case ConfiguracoesTamper.Alerta
                        .Append("A")
                    Case ConfiguracoesTamper.Bloqueio
                        .Append("B")
                    Case ConfiguracoesTamper.AlertaMaisBloqueio
                        .Append("S")
                End Select
                .Append("]")
            End If

            .Append(PC_CONFIG_MODO_CADASTRO)
            .Append("[")
            ' Automatic enrolment is the one Boolean sent as A or N instead of through
            ' BoolParaProtocolo.
            If ConfigsEquip.CadastroAutomatico Then
                .Append("A")
            Else
                .Append("N")
            End If
            .Append("]")
        End With

        DadosLeitura = Nothing
        ' The main configuration goes out as a single command.
        Resposta = EnviaComandoPadrao(DadosEquip, MontaComando.ToString, PC_CMD_ENVIAR_CONFIG, DadosLeitura, True, PC_ERRO_VAZIO)

        If Not Resposta.ErroComunicacao Then
            ' AutoOn is sent as a separate second command only when the first succeeded, after a
            ' two-second pause; its result then replaces the first one.
            Threading.Thread.Sleep(2000)

            MontaComando.Length = 0
            MontaComando.Append(PC_CONFIG_AUTO_ON)
            MontaComando.Append("[")
            MontaComando.Append(BoolParaProtocolo(ConfigsEquip.AutoOn))
            MontaComando.Append("]")

            Resposta = EnviaComandoPadrao(DadosEquip, MontaComando.ToString, PC_CMD_ENVIAR_CONFIG, DadosLeitura, True, PC_ERRO_VAZIO)
        End If

        ' If the main configuration failed, its result is returned and AutoOn is never sent.
        Return Resposta
    End Function

End Class
