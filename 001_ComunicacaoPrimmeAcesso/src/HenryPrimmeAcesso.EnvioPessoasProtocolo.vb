' Synchronises a person list with an access-control device, pulls fingerprint templates from it
' into the database, and builds and checks the framed byte messages used on the link.
' EnviarPessoasHorarios connects and asks how many users or cards the device holds. It downloads
' them in packets, matches them against the incoming list, deletes and sends people in
' packet-sized batches, then disconnects and writes the PIS of completed batches to envio_ok.txt.
' RecebeDigitais requests each registration's templates and replaces the stored rows through
' ApagaDigital and SalvaDigital. Frames are wrapped by MontaInicioBuffer and MontaFimBuffer,
' written by SendData, and read back by ReadData, while _salvarEmArquivo, _op_cancelada and
' myUltimoCodigoErro are state shared across these methods.
Imports Galnelia.DBA
Imports System.Text
Imports System.IO

Partial Public Class HenryPrimmeAcesso

    ''' <summary>
    ''' The pessoas list is changed in place: entries found on the device take the device's index,
    ''' and colliding indices are renumbered, so callers see these updates afterwards. Failures are
    ''' reported through ErroComunicacao and MensagemErro in the returned value, not by exceptions.
    ''' </summary>
    Public Function EnviarPessoasHorarios(ByRef DadosEquip As stuEQUIPAMENTO, _
                                           ByVal pessoas As List(Of sDadosUsuario)) As stuRESPOSTA_OFFLINE
        Dim result As stuRESPOSTA_OFFLINE = Nothing

        Dim loop1 As Integer
        Dim arrDebug As List(Of Byte)
        Dim dadosEnvio(0) As sDadosUsuario
        Dim indice_enviado As Integer
        Dim MaxIndice As String
        Dim indiceEnviado As String = ""
        Dim DadosConfig As sDadosConfigs

        Dim tamanho_pacote As Integer
        Dim qtde_usuarios As Integer
        Dim listaUsuariosApagar As New List(Of sDadosUsuario)
        Dim conexao As ResultadoConectar

        Dim listaPisEnvioOK As New List(Of String)

        DadosConfig = RetornaConfigArquivo(DadosEquip.Config)

        ' With GPRS the packet size ignores the model; on other links each model has its own size,
        ' and unlisted models use the PRIMME size.
        Select Case Configs.TipoComu
            Case TiposComunicacao.GPRS
                tamanho_pacote = DIVISAO_PACOTE_ENVIO_3G_GPRS
            Case Else
                Select Case DadosConfig.Modelo
                    Case TiposModelo.ARGOS
                        tamanho_pacote = DIVISAO_PACOTE_ENVIO_ARGOS
                    Case TiposModelo.PRIMMESF
                        tamanho_pacote = DIVISAO_PACOTE_ENVIO_PRIMMESF
                    Case Else
                        tamanho_pacote = DIVISAO_PACOTE_ENVIO_PRIMME
                End Select
        End Select

        'Quando salvar em arquivo é para enviar de 1 em 1 (padrão Henry)
        If _salvarEmArquivo Then
            ' In file mode every download, delete and send batch holds a single person.
            tamanho_pacote = 1
        End If

        ' Device work happens only on a successful connection. Either way SalvarEnvioOK runs at
        ' the end, so a failed connection rewrites envio_ok.txt with no lines.
        conexao = Conectar(DadosEquip)
        If conexao = ResultadoConectar.OK Then

            Try
                arrDebug = New List(Of Byte)()

                ' ARGOS and PRIMMESF report a count of registered cards, the other models a count
                ' of users; the count comes back as text in indiceEnviado.
                If DadosConfig.Modelo <> TiposModelo.ARGOS AndAlso DadosConfig.Modelo <> TiposModelo.PRIMMESF Then
                    result = RecebeStatusInterno(False, DadosEquip, TiposStatus.QtdeUsuarios, _
                                                 indiceEnviado)
                Else
                    result = RecebeStatusInterno(False, DadosEquip, TiposStatus.QtdeCartoesCadastrados, _
                                                 indiceEnviado)
                End If

                ' Jumping to FimEnvio skips the remaining steps but still disconnects.
                If result.ErroComunicacao Then
                    GoTo FimEnvio
                End If

                ' If the reply is not a number, qtde_usuarios stays 0, so the download and
                ' matching are skipped and every entry keeps its own Acao.
                Integer.TryParse(indiceEnviado, qtde_usuarios)

                Dim lista_pessoas_bloco As New List(Of sDadosUsuario)

                If qtde_usuarios <> 0 Then
                    RaiseEvent Mensagem(Traducao.TraduzPalavra("Conferindo lista de pessoas", False, False) & " (" & qtde_usuarios & ") ...")

                    'Quais as pessoas já estão no equipamento para apagar as que não são necessárias e
                    'repor as que estão cadastrados no objeto ListaDeEnvio
                    Do While qtde_usuarios > lista_pessoas_bloco.Count
                        'Define a quantidade que será enviada para o equipamento
                        Dim tamanhoPacote As Integer

                        ' indiceEnviado is reused as the starting offset, equal to the number of
                        ' entries already downloaded. Example: 25 on the device with packets of 10
                        ' gives offsets 0, 10, 20 and sizes 10, 10, 5.
                        If lista_pessoas_bloco.Count = 0 Then
                            indiceEnviado = "0"
                        Else
                            indiceEnviado = lista_pessoas_bloco.Count.ToString()
                        End If

                        ' The last packet is trimmed so the request never asks past the reported
                        ' total.
                        If (lista_pessoas_bloco.Count + tamanho_pacote) > qtde_usuarios Then
                            tamanhoPacote = qtde_usuarios - lista_pessoas_bloco.Count
                        Else
                            tamanhoPacote = tamanho_pacote
                        End If

                        ' The loop ends once the downloaded list reaches the reported count, so
                        ' each receive call adds its packet to lista_pessoas_bloco.
                        If DadosConfig.Modelo = TiposModelo.ARGOS Then
                            result = RecebeCartoes(lista_pessoas_bloco, tamanhoPacote, indiceEnviado)
                        Else
                            result = RecebePessoas(lista_pessoas_bloco, tamanhoPacote, indiceEnviado)
                        End If

                        If result.ErroComunicacao Then
                            GoTo FimEnvio
                        End If
                    Loop

                    'Verifica quais pessoas devem ter seus dados alterados, e não serem apagadas nem incluídas
                    For loop1 = 0 To pessoas.Count - 1
                        'Busca o indice do cadastro na lista recebida dos empregados que já estão no equipamento 
                        'seja pelo número de matricula ou número de cartao
                        For indice_enviado = 0 To lista_pessoas_bloco.Count - 1
                            ' The match key is the card number when one is set, otherwise the
                            ' person's Indice, and it is always compared with the device entry's
                            ' card number.
                            Dim indice_pessoa As String
                            If pessoas(loop1).Cartao.NumeroCartao Is Nothing Then
                                indice_pessoa = pessoas(loop1).Indice
                            Else
                                indice_pessoa = pessoas(loop1).Cartao.NumeroCartao
                            End If

                            If indice_pessoa = lista_pessoas_bloco(indice_enviado).Cartao.NumeroCartao Then Exit For
                        Next

                        ' When no match is found the For loop leaves indice_enviado equal to
                        ' Count, which is how "not found" is detected here.
                        If indice_enviado <> lista_pessoas_bloco.Count Then
                            'Achou a pessoa no equipamento, logo, tem que ser alterada
                            Dim dadosUsuario As sDadosUsuario = pessoas(loop1)
                            ' Only Nenhuma is promoted to Alteracao; any other action is kept. The
                            ' device's index is copied so the update lands on the existing slot.
                            If dadosUsuario.Acao = TiposAcaoUsuario.Nenhuma Then
                                dadosUsuario.Acao = TiposAcaoUsuario.Alteracao
                            End If

                            dadosUsuario.Indice = lista_pessoas_bloco(indice_enviado).Indice
                            dadosUsuario.Cartao.Indice = lista_pessoas_bloco(indice_enviado).Indice

                            pessoas(loop1) = dadosUsuario
                            ' Recording the matched person lets the later split send them to the
                            ' delete list by Cracha when their action is not an include or change.
                            listaUsuariosApagar.Add(dadosUsuario)
                            ' Removing the matched device entry stops it from matching a second
                            ' person, and it also shortens the list searched next time.
                            lista_pessoas_bloco.RemoveAt(indice_enviado)
                        End If
                    Next

                    ' The candidate index is shared by all iterations, so each new index is never
                    ' lower than the previous one.
                    MaxIndice = "1"

                    For loop1 = 0 To pessoas.Count - 1
                        'Verifica se os indices foram alterados e se há indices duplicados
                        If pessoas(loop1).Acao = TiposAcaoUsuario.Nenhuma Then
                            For indice_enviado = 0 To pessoas.Count - 1
                                If indice_enviado = loop1 Then Continue For
                                If pessoas(loop1).Indice = pessoas(indice_enviado).Indice Then
' After each bump the scan restarts from the first person until the candidate is unused. Example:
' with indices 1, 2 and 2 the candidate goes 1, then 2, then 3, and 3 is assigned.
Gera_indice:
                                    For indice_usuario = 0 To pessoas.Count - 1
                                        If MaxIndice = pessoas(indice_usuario).Indice Then
                                            MaxIndice = CLng(MaxIndice) + 1
                                            GoTo Gera_indice
                                        End If
                                    Next
                                    ' The modified copy is written back into the list so the new
                                    ' index is kept.
                                    Dim dadosUsuario As sDadosUsuario = pessoas(loop1)
                                    dadosUsuario.Indice = MaxIndice
                                    dadosUsuario.Cartao.Indice = MaxIndice
                                    pessoas(loop1) = dadosUsuario
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If

                'Deixa apenas os usuarios que serão alterados ou incluídos
                Dim listaAlterados_Incluidos As New List(Of sDadosUsuario)
                Dim listaApagados As New List(Of sDadosUsuario)

                ' Include and change entries are sent. Any other entry is deleted only if its
                ' Cracha belongs to someone found on the device; the rest are left alone.
                For loop1 = 0 To pessoas.Count - 1
                    If pessoas(loop1).Acao = TiposAcaoUsuario.Inclusao Or pessoas(loop1).Acao = TiposAcaoUsuario.Alteracao Then
                        listaAlterados_Incluidos.Add(pessoas(loop1))
                    Else
                        If listaUsuariosApagar.FindIndex(Function(a As sDadosUsuario) a.Cracha = pessoas(loop1).Cracha) >= 0 Then
                            listaApagados.Add(pessoas(loop1))
                        End If
                    End If
                Next

                'Apagando usuários desnecessários
                If listaApagados.Count <> 0 Then
                    RaiseEvent Mensagem(Traducao.TraduzPalavra("Apagando", False, False) & " " & listaApagados.Count.ToString() & " " & Traducao.TraduzPalavra("pessoas", False, False).ToLower() & "...")

                    indice_enviado = 0
                    ' Deletes go in batches of at most tamanho_pacote. Example: 23 people with
                    ' packets of 10 gives batches of 10, 10 and 3.
                    Do While indice_enviado < listaApagados.Count
                        'Define quantos serão enviados
                        loop1 = listaApagados.Count - indice_enviado
                        If loop1 > tamanho_pacote Then loop1 = tamanho_pacote

                        'Organiza o array que será enviado
                        Array.Resize(dadosEnvio, loop1)
                        listaApagados.CopyTo(indice_enviado, dadosEnvio, 0, loop1)

                        ' ARGOS deletes go through EnviaCartoes, and all other models through
                        ' EnviaPessoas.
                        If DadosConfig.Modelo = TiposModelo.ARGOS Then
                            result = EnviaCartoes(dadosEnvio, True)
                            If result.ErroComunicacao Then GoTo FimEnvio
                        Else
                            result = EnviaPessoas(dadosEnvio)
                            If result.ErroComunicacao Then GoTo FimEnvio
                        End If

                        ' PIS of deleted people are recorded too, once their batch has completed
                        ' without a communication error.
                        For Each dado_usr In dadosEnvio
                            listaPisEnvioOK.Add(dado_usr.Pis)
                        Next

                        indice_enviado += loop1
                    Loop

                    RaiseEvent Mensagem(indice_enviado.ToString() & " " & Traducao.TraduzPalavra("pessoas", False, False).ToLower() & " " & Traducao.TraduzPalavra("apagadas", False, False).ToLower() & ".")
                End If

                'Enviando usuários
                RaiseEvent Mensagem(Traducao.TraduzPalavra("Enviando", False, False) & " " & listaAlterados_Incluidos.Count.ToString() & " " & Traducao.TraduzPalavra("pessoas", False, False).ToLower() & "...")
                indice_enviado = 0

                Do While indice_enviado < listaAlterados_Incluidos.Count
                    'Define quantos serão enviados
                    loop1 = listaAlterados_Incluidos.Count - indice_enviado
                    If loop1 > tamanho_pacote Then loop1 = tamanho_pacote

                    'Organiza o array que será enviado
                    Array.Resize(dadosEnvio, loop1)
                    listaAlterados_Incluidos.CopyTo(indice_enviado, dadosEnvio, 0, loop1)

                    ' ARGOS, and PRIMMESF in file mode, receive only cards. Other models get the
                    ' person record first and then the card, and a failure on either call aborts
                    ' the batch.
                    If DadosConfig.Modelo = TiposModelo.ARGOS Then
                        'Envia somente cartões
                        result = EnviaCartoes(dadosEnvio, True)
                        If result.ErroComunicacao Then GoTo FimEnvio
                    ElseIf DadosConfig.Modelo = TiposModelo.PRIMMESF AndAlso _salvarEmArquivo Then
                        'Envia somente cartões
                        result = EnviaCartoes(dadosEnvio, True)
                        If result.ErroComunicacao Then GoTo FimEnvio
                    Else
                        result = EnviaPessoas(dadosEnvio)
                        If result.ErroComunicacao Then GoTo FimEnvio

                        result = EnviaCartoes(dadosEnvio, False)
                        If result.ErroComunicacao Then GoTo FimEnvio
                    End If

                    ' A failing batch jumps away before this step, so the list holds only batches
                    ' whose every call succeeded.
                    For Each dado_usr In dadosEnvio
                        listaPisEnvioOK.Add(dado_usr.Pis)
                    Next

                    indice_enviado += loop1

                    RaiseEvent Mensagem(indice_enviado.ToString() & " " & Traducao.TraduzPalavra("pessoas", False, False).ToLower() & " " & Traducao.TraduzPalavra("enviadas", False, False).ToLower() & ".")
                Loop

            Catch ex As Exception
                ' An exception flags the result and then falls through to FimEnvio, so the link is
                ' still closed.
                result.ErroComunicacao = True
                result.MensagemErro = Traducao.TraduzPalavra("Houve um erro inesperado", False, False) & " " & ex.Message
            End Try

FimEnvio:
            Desconectar()
        Else
            result.ErroComunicacao = True
            result.MensagemErro = RetornaMensagemErro(conexao)
        End If

        SalvarEnvioOK(listaPisEnvioOK)

        Return result
    End Function

    ''' <summary>
    ''' Waits 10 seconds on GPRS and 3 seconds otherwise, in one-second steps so that a cancellation
    ''' ends the wait within a second.
    ''' </summary>
    Public Sub EsperaTentativaComunicacao()
        Dim LoopEspera As Integer
        Dim loop1 As Integer
        If Configs.TipoComu = TiposComunicacao.GPRS Then
            loop1 = 10
        Else
            loop1 = 3
        End If

        For LoopEspera = 1 To loop1
            If _op_cancelada Then Exit For
            Threading.Thread.Sleep(1000)
        Next

    End Sub

    ''' <summary>
    ''' For each registration, asks the device for its fingerprints with up to three tries, then
    ''' splits the reply into templates and replaces each finger's row in the database. The first
    ''' failing request or parse returns its code at once, and a cancellation stops after the
    ''' current person.
    ''' </summary>
    Public Function RecebeDigitais(ByVal lista() As String, ByVal dadosEquipamento As stuEQUIPAMENTO) As ResultadosComunicacao
        Dim loop1 As Integer
        Dim loop2 As Integer
        Dim retorno As ResultadosComunicacao
        Dim response As sDadosLeitura
        Dim nums As Integer
        Dim BufferDigital As String = Nothing
        Dim msg = New StringBuilder
        Dim dedo As Byte
        Dim DadosConfig As sDadosConfigs

        Dim dado() As Byte

        DadosConfig = RetornaConfigArquivo(dadosEquipamento.Config)

        Try
            For loop1 = 0 To lista.Length - 1
                RaiseEvent Mensagem(String.Format("Recebendo {0} de {1}", loop1 + 1, lista.Length))
                response = New sDadosLeitura
                Try
                    Dim MontaUsuario As String

                    ' The registration is sent without leading zeros. The F1000 module uses a
                    ' different request that carries extra fixed fields.
                    MontaUsuario = "D]" & TiraZerosEsquerda(lista(loop1))
                    If DadosConfig.LeitorBiometria.ModuloBiometrico = sConfigLeitorBio.ConfiguracoesBiometria.F1000 Then
                        MontaUsuario = "T]" & TiraZerosEsquerda(lista(loop1)) & "}G}N}0"
                    End If

                    ' Between failed tries EsperaTentativaComunicacao pauses. If all three fail,
                    ' the last result is returned.
                    For loop2 = 1 To 3
                        retorno = EnviaComandoPadrao(MontaUsuario, PC_CMD_RECEBER_BIOMETRIA, response)
                        If _op_cancelada Or retorno = ResultadosComunicacao.OK Then
                            Exit For
                        Else
                            EsperaTentativaComunicacao()
                        End If
                    Next

                    If retorno <> ResultadosComunicacao.OK Then
                        Return retorno
                    End If

                Catch ex As Exception
                    GravaErro(ex)
                    Return ResultadosComunicacao.FalhaAoEnviarDados
                End Try

                Try
                    msg.Length = 0
                    ' The reply bytes become characters one by one, leaving out the last two bytes
                    ' of the buffer.
                    For loop2 = 0 To response.BufferComu.Length - 3
                        msg.Append(Chr(response.BufferComu(loop2)))
                    Next

                    If msg.Length <> 0 Then
                        ' Templates are taken from the end of the text and removed after use,
                        ' until what is left is no longer than one template.
                        While msg.Length > TAMANHO_TEMPLATE
                            If DadosConfig.LeitorBiometria.ModuloBiometrico = sConfigLeitorBio.ConfiguracoesBiometria.F1000 Then
                                'Exemplo de retorno do F1000------------------------------------------------------------------
                                'D]0112345678901234}R}F}1}1316]}G, 0}N}0}0882YhYhYjYnYmYmYoWomnnnmnonn.....tem o template
                                'Onde: D] = Inicio digital; 0112345678901234 = matricula; R}F}1}1316] = campos fixo, com a quantidade total de bytes do template digital (1316); 
                                'G}, 0 = campos fixo; 0 (zero ou outro número relativo ao dedo) = dedo que representa o template recebido; N}0}0} = campos fixo; 8 = está
                                'relacionado com o tipo de envio do template, 8 = sem os bytes de sync (best quality sem os 4 primeiros bytes (00, 32, ff, ff)) /
                                '9 = com os bytes de sync (best quality com os 4 primeiros bytes (00, 32, ff, ff)) - Gera o template com 772 bytes /
                                'A = sem zerar o campo "Available field" (best quality sem os 4 primeiros bytes (00, 32, ff, ff) e sem zerar o campo "Available field") /
                                'B = com zerar o campo "Available field" (best quality sem os 4 primeiros bytes (00, 32, ff, ff)e sem zerar o campo "Available field") /
                                'C = com 772 bytes (best quality com os 4 primeiros bytes (00, 32, ff, ff)) e zerando o campo "Available field" /
                                'D = com 772 bytes (best quality com os 4 primeiros bytes (00, 32, ff, ff)) e sem zerar o campo "Available field" /
                                '8}0} = campos fixo
                                '------------------------------------------------------------------------------------------
                                Dim spMsgRecebida = msg.ToString().Split("]"c, "}"c, "{"c)

                                ' After splitting on ], } and {, field 5 holds the template
                                ' length, field 6 the template text and field 4 the finger.
                                Dim tamanhoConteudo = spMsgRecebida(5)
                                Dim bufferDigital_ = spMsgRecebida(6)

                                ' Code page 1252 maps each character back to a single byte, so the
                                ' template bytes keep their values.
                                dado = System.Text.Encoding.GetEncoding(1252).GetBytes(bufferDigital_)


                                dedo = CByte(CInt(spMsgRecebida(4)))

                                'Limpando msg
                                msg.Remove(msg.Length - CInt(tamanhoConteudo), CInt(tamanhoConteudo))
                            Else
                                ' For other modules each block is a finger character, one more
                                ' character, and then TAMANHO_TEMPLATE template characters. It is
                                ' read from the tail of the text, so the byte at position i comes
                                ' from character i + 2.
                                nums = TAMANHO_TEMPLATE + 2

                                BufferDigital = msg.ToString().Substring(msg.Length - nums, nums)
                                msg = msg.Remove(msg.Length - nums, nums)

                                ReDim dado(TAMANHO_TEMPLATE - 1)

                                'para o dedo que vem na frente,
                                For loop2 = 0 To dado.Length - 1
                                    dado(loop2) = Asc(BufferDigital.Chars(loop2 + 2))
                                Next

                                dedo = CByte(BufferDigital.Substring(0, 1))
                            End If

                            'Apaga digital e insere nova
                            ApagaDigital(lista(loop1), dedo)

                            ' When the employee is not in the database the event is raised and
                            ' this person's remaining templates are skipped, but the loop goes on
                            ' to the next registration.
                            If Not SalvaDigital(lista(loop1), dedo, dado) Then
                                RaiseEvent FuncionarioNaoEncontrado(lista(loop1))
                                Exit While
                            End If

                        End While
                    End If
                Catch ex As Exception
                    GravaErro(ex)
                    Return ResultadosComunicacao.FalhaAoReceberDados
                End Try

                ' A cancellation is checked only after a whole person has been processed.
                If _op_cancelada Then
                    Return ResultadosComunicacao.HouveErroComunicacao
                End If
            Next
        Catch ex As Exception
            GravaErro(ex)
            Return ResultadosComunicacao.HouveErroComunicacao
        End Try

        Return ResultadosComunicacao.OK
    End Function

    ''' <summary>
    ''' Finds the employee id by n_identificador, with leading zeros removed, and inserts one
    ''' template row. It returns False without writing when no employee matches.
    ''' </summary>
    Private Function SalvaDigital(ByVal matricula As String, _
                                  ByVal dedo As Byte, _
                                  ByVal template As Byte()) As Boolean
        Dim dba As IDBConnection = New BancoDeDados().RetornaConexao()
        Dim dt As DataTable
        Dim funcID As Integer = 0

        matricula = TiraZerosEsquerda(matricula)
        ' A Nothing registration is queried as an empty string, and single quotes are doubled
        ' inside the literal.
        dt = dba.RetornaTabela("select id from funcionarios where n_identificador = '" & If(matricula, "").Replace("'", "''") & "'", 0)
        If dt.Rows.Count > 0 Then
            funcID = CInt(dt.Rows(0)("id"))
        Else
            Return False
        End If

        dba.Inicia_Insert("funcionarios_digitais")
        dba.Insere_Campo("funcionario_id", funcID, TiposCampos.Int)
        dba.Insere_Campo("dedo", dedo, TiposCampos.Int)
        dba.Insere_Campo("template", template, TiposCampos.Blob)
        dba.Atualiza()

        Return True
    End Function

    ''' <summary>
    ''' Uses the same lookup as SalvaDigital and deletes that employee's rows for this finger.
    ''' Nothing is done when the employee is not found.
    ''' </summary>
    Private Sub ApagaDigital(ByVal matricula As String, _
                             ByVal dedo As Byte)
        Dim dba As IDBConnection = New BancoDeDados().RetornaConexao()
        Dim dt As DataTable
        Dim funcID As Integer = 0

        matricula = TiraZerosEsquerda(matricula)
        dt = dba.RetornaTabela("select id from funcionarios where n_identificador = '" & If(matricula, "").Replace("'", "''") & "'", 0)
        If dt.Rows.Count > 0 Then
            funcID = CInt(dt.Rows(0)("id"))
            dba.Inicia_Delete("funcionarios_digitais")
            dba.Insere_Where("funcionario_id", funcID, TiposCampos.Int, "=")
            dba.Insere_Where("dedo", dedo, TiposCampos.Int, "=")
            dba.Atualiza()
        End If
    End Sub

    ''' <summary>
    ''' Overwrites envio_ok.txt in the application path with one PIS per line, using the system
    ''' default encoding; an empty list leaves an empty file.
    ''' </summary>
    Private Sub SalvarEnvioOK(ByVal listaPis As IEnumerable(Of String))
        Dim pis As String

        Using arquivo As New StreamWriter(Configs.AppPath & "envio_ok.txt", _
                                          False, _
                                          Encoding.Default)

            For Each pis In listaPis
                arquivo.WriteLine(pis)
            Next

            arquivo.Close()
        End Using
    End Sub

#Region "Métodos Conexao TCP/IP"

    ''' <summary>
    ''' Async connect callback. With GPRS the device connects to the listener, so the accept is
    ''' completed; otherwise the outgoing connect is. IsConnected is set only when the End call does
    ''' not throw.
    ''' </summary>
    Private Sub SocketAccepted(ByVal ar As System.IAsyncResult)
        ' And evaluates both sides, so this exits only when neither client nor listener exists.
        If myCLIENT Is Nothing And myLISTENER Is Nothing Then Exit Sub
        If ar.IsCompleted Then
            Try
                If Configs.TipoComu = TiposComunicacao.GPRS Then
                    myCLIENT = myLISTENER.EndAcceptTcpClient(ar)
                Else
                    If myCLIENT Is Nothing Then Exit Sub
                    myCLIENT.EndConnect(ar)
                End If
                Me.IsConnected = True
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' XOR of all bytes, so the array must not be empty. Example: 01, 02, 04 gives 07.
    ''' </summary>
    Private Function CheckSum(ByVal ar_bytes() As Byte) As Byte
        Dim loop1 As Integer
        Dim buf As Integer

        buf = ar_bytes(0)
        For loop1 = 1 To ar_bytes.Length - 1
            buf = buf Xor ar_bytes(loop1)
        Next

        Return CByte(buf)
    End Function

    ''' <summary>
    ''' Makes up to three attempts 300 ms apart. In file mode the frame is written as one
    ''' code-page-1252 text line instead. Returns False when every attempt fails or a cancellation
    ''' stops the retries.
    ''' </summary>
    Private Function SendData(ByVal xDATA() As Byte) As Boolean
        Dim loop1 As Integer

        For loop1 = 1 To 3
            Try
                If _salvarEmArquivo Then
                    myWRITER.WriteLine(System.Text.Encoding.GetEncoding(1252).GetString(xDATA))
                    myWRITER.Flush()
                Else
                    mySTREAM.Write(xDATA, 0, xDATA.Length)
                    mySTREAM.Flush()
                End If

                Return True
            Catch ex As Exception
                SendData = False
            End Try
            If _op_cancelada Then Exit For
            Threading.Thread.Sleep(300)
        Next
    End Function

    ''' <summary>
    ''' Replies shorter than 9 bytes are rejected. The error code is the text after the first
    ''' separator found from index 3, up to the next separator or the last two bytes, with leading
    ''' zeros removed. An empty code means OK and 22 means user not found; any other code is a
    ''' communication error.
    ''' </summary>
    Private Function ConfereRetornoComunicacao(ByVal buf() As Byte) As ResultadosComunicacao
        Dim loop1 As Integer
        Dim inicioBuff As Integer

        If buf.Length < 9 Then
            Return ResultadosComunicacao.DadosRecebidosForamInsuficientes
        End If

        ' If no separator is found, inicioBuff stays 0 and the code is read from the first byte.
        For loop1 = 3 To buf.Length - 1
            If buf(loop1) = PC_SEPARADOR_BYTE Then
                inicioBuff = loop1 + 1
                Exit For
            End If
        Next

        myUltimoCodigoErro = ""
        For loop1 = inicioBuff To buf.Length - 3
            If buf(loop1) = PC_SEPARADOR_BYTE Then Exit For
            myUltimoCodigoErro &= Chr(buf(loop1))
        Next
        myUltimoCodigoErro = TiraZerosEsquerda(myUltimoCodigoErro)

        If myUltimoCodigoErro <> "" Then
            If myUltimoCodigoErro = "22" Then
                Return ResultadosComunicacao.UsuarioNaoEncontrandoNoEquipamento
            Else
                Return ResultadosComunicacao.HouveErroComunicacao
            End If
        End If

        Return ResultadosComunicacao.OK

    End Function

    ''' <summary>
    ''' Polls every 500 ms for up to 30 seconds, then reads a 3-byte header and the body. Header
    ''' bytes 1 and 2 give the size as low plus high times 256 plus 1. Example: 16 and 1 give 16 +
    ''' 256 + 1 = 273.
    ''' </summary>
    Private Function ReadData() As sDadosLeitura
        Dim Buffer As sDadosLeitura = Nothing
        Dim header(2) As Byte
        Dim sizeData As Integer
        Dim tamanho_pacote As Integer = 1024
        Dim pacote_recebido() As Byte = New Byte((tamanho_pacote - 1)) {}
        Dim loop1 As Integer = 0
        Dim resp_cmp() As Byte
        Dim resp_cmp_ind As Integer = 0
        Dim espera_resposta As Integer = 0

        Try
            ' Chunk size per read is 128 for ARGOS, 256 for PRIMMESF and 1024 otherwise.
            Select Case ModeloEquipamento
                Case TiposModelo.ARGOS
                    tamanho_pacote = 128
                Case TiposModelo.PRIMMESF
                    tamanho_pacote = 256
            End Select

            Dim num_loop As Integer

            num_loop = 60 '0,5seg x 60 = 30 segundos

            Do While Not (mySTREAM.DataAvailable)
                System.Threading.Thread.Sleep(500)
                espera_resposta += 1
                If espera_resposta >= num_loop Then
                    Exit Do
                End If
            Loop

            ' The header is read even when the wait timed out.
            mySTREAM.Read(header, 0, header.Length)

            'calculando o resultado do estado
            sizeData = header(1) + header(2) * 256 + 1

            If Configs.TipoComu = TiposComunicacao.GPRS Then
                If header(1) = 0 And header(2) = 5 Then
                    sizeData = 13
                End If
                ' Only on GPRS is the start byte checked; a wrong one marks an error and takes the
                ' drain path below.
                If header(0) <> PC_STARTER_BYTE Then
                    Buffer.BufferComu = Nothing
                    Buffer.Erro = True
                    GoTo ReadDataComErro
                End If
            End If

            If sizeData <> 0 Then
                'começa a leitura da resposta de fato

                'Logo abaixo deve-ser conferido o número de bytes recebidos para não ultrapassar a variável "resp_cmp"

                resp_cmp = New Byte((sizeData)) {}
                Do While (mySTREAM.DataAvailable)
                    For loop1 = 0 To mySTREAM.Read(pacote_recebido, 0, tamanho_pacote) - 1
                        ' resp_cmp has sizeData + 1 slots (0 to sizeData), so copying stops before
                        ' a write past the last one.
                        If resp_cmp_ind > sizeData Then
                            GoTo AbortarImediatamente
                        End If
                        resp_cmp(resp_cmp_ind) = pacote_recebido(loop1)

                        resp_cmp_ind += 1
                    Next

                    ' A short pause between chunks lets the rest of the reply arrive before
                    ' DataAvailable is tested again.
                    If mySTREAM.DataAvailable Then
                        System.Threading.Thread.Sleep(200)
                    End If

                    If _op_cancelada Then Exit Do
                Loop

AbortarImediatamente:
                Buffer.BufferComu = resp_cmp
            End If
        Catch ex1 As Net.Sockets.SocketException
            Buffer.Erro = True

        Catch ex As IO.IOException
            Buffer.Erro = True
        Catch ex As Exception
            Buffer.Erro = True
        End Try

        ' A cancellation marks the read as failed even when data was received.
        If _op_cancelada Then Buffer.Erro = True

        Return Buffer

' Reached only from the start-byte check. It discards pending bytes in chunks, pausing 3 seconds
' on GPRS and 500 ms otherwise.
ReadDataComErro:

        If Buffer.Erro Then
            Try
                pacote_recebido = New Byte(100) {}
                Do While (mySTREAM.DataAvailable)
                    mySTREAM.Read(pacote_recebido, 0, 100)
                    If Configs.TipoComu = TiposComunicacao.GPRS Then
                        System.Threading.Thread.Sleep(3000)
                    Else
                        System.Threading.Thread.Sleep(500)
                    End If
                Loop
            Catch
            End Try
        End If

        Return Buffer
    End Function

    ''' <summary>
    ''' Builds the frame body start: a two-character message id (PC_INDICE_MSG_SECULLUM unless
    ''' MensagemFixa is given), a separator, the command text, a separator and the two-character
    ''' version. Both strings must have at least two characters. The payload is appended after this,
    ''' then MontaFimBuffer wraps it.
    ''' </summary>
    Private Sub MontaInicioBuffer(ByRef arr As List(Of Byte), _
                                  ByVal Comando As String, _
                                  Optional ByVal MensagemFixa As String = "", _
                                  Optional ByVal VersaoComando As String = "00")
        Dim loop1 As Integer

        myUltimoCodigoErro = ""

        If MensagemFixa = "" Then
            arr.Add(Asc(PC_INDICE_MSG_SECULLUM.Chars(0)))
            arr.Add(Asc(PC_INDICE_MSG_SECULLUM.Chars(1)))
        Else
            arr.Add(Asc(MensagemFixa.Chars(0)))
            arr.Add(Asc(MensagemFixa.Chars(1)))
        End If
        arr.Add(PC_SEPARADOR_BYTE)

        For loop1 = 0 To Comando.Length - 1
            arr.Add(Asc(Comando.Chars(loop1)))
        Next

        arr.Add(PC_SEPARADOR_BYTE)
        arr.Add(Asc(VersaoComando.Chars(0)))
        arr.Add(Asc(VersaoComando.Chars(1)))

    End Sub

    ''' <summary>
    ''' Turns the body into STARTER, length low, length high, body, checksum, ENDER, which is the
    ''' header layout ReadData reads. The checksum covers the length bytes and the body. Example: a
    ''' 300-byte body gives 44 and 1.
    ''' </summary>
    Private Sub MontaFimBuffer(ByRef arr As List(Of Byte))
        Dim Tam As Integer
        Dim chk As Byte

        Tam = arr.Count
        ' The high byte is inserted first so the low byte ends up in front of it.
        arr.Insert(0, Tam \ 256)
        arr.Insert(0, Tam Mod 256)

        chk = CheckSum(arr.ToArray)
        arr.Add(chk)

        arr.Insert(0, PC_STARTER_BYTE)
        arr.Add(PC_ENDER_BYTE)
    End Sub

    ''' <summary>
    ''' False maps to "D" and True to "H".
    ''' </summary>
    Private Function BoolParaProtocolo(ByVal bool As Boolean) As String
        If bool = False Then
            Return "D"
        End If
        Return "H"
    End Function

#End Region
End Class
