' Builds and parses the text commands that move people, cards, schedules and periods between the
' database or export files and an access terminal. Outgoing methods write a count, then "+", then
' entries separated by "]" whose fields are separated by "[", and pass the string to
' EnviaComandoPadrao. The receive methods and EnviaCartoes make up to three attempts and stop
' early when _op_cancelada is set. RetornaListaDePessoas turns pessoas rows into card records of
' the kind EnviaCartoes sends. RetornaListaHorariosPeriodos reads per_sai.txt and lst_sai.txt into
' the schedules that EnviaHorariosPeriodos sends over one connection.
Imports System.Drawing.Imaging
Imports Galnelia.DBA
Imports System.Security.Cryptography
Imports System.IO
Imports System.IO.Ports

Partial Public Class HenryPrimmeAcesso

#Region "Declaracoes"

#End Region

#Region "Offline"

    ''' <summary>
    ''' Asks the terminal for up to quantidade users starting at indice_inicial and appends each
    ''' decoded user to lista. The list is only appended to, so it may already hold earlier entries.
    ''' The returned structure carries the communication or decoding outcome.
    ''' </summary>
    Private Function RecebePessoas(ByRef lista As List(Of sDadosUsuario), ByVal quantidade As Integer, ByVal indice_inicial As String) As stuRESPOSTA_OFFLINE

        Dim Comando As New System.Text.StringBuilder
        Dim ResultadoEnvioDeComando As stuRESPOSTA_OFFLINE = Nothing
        Dim IndiceTratamento As Integer
        Dim DadosLeituraSF As sDadosLeitura

        ' The request text is "quantidade]indice_inicial", so 50 and "0001" give "50]0001".
        Comando.Append(quantidade) : Comando.Append("]") : Comando.Append(indice_inicial)

        ' Makes up to three attempts and stops early on success or on cancellation, so a cancelled
        ' run returns the last attempt's result.
        For t As Integer = 0 To 2

            ResultadoEnvioDeComando = Me.EnviaComandoPadrao(Nothing, Comando.ToString, PC_CMD_RECEBER_USUARIO, DadosLeituraSF, False, PC_ERRO_VAZIO)

            If Me._op_cancelada OrElse Not ResultadoEnvioDeComando.ErroComunicacao Then
                Exit For
            Else
                ' Clears the read buffer before the next attempt so that a partial reply from a
                ' failed attempt is never decoded later.
                DadosLeituraSF = Nothing
                EsperaTentativaComunicacao()
            End If
        Next

        ' After three failed attempts ErroComunicacao stays set, no decoding is done and lista is
        ' left unchanged.
        If Not ResultadoEnvioDeComando.ErroComunicacao Then
            Try
                Comando.Length = 0
                ' The last two bytes of the reply buffer are dropped, and each remaining byte
                ' becomes one character through Chr.
                For IndiceTratamento = 0 To DadosLeituraSF.BufferComu.Length - 3
                    Comando.Append(Chr(DadosLeituraSF.BufferComu(IndiceTratamento)))
                Next

                ' An Integer used in an If is true when it is non-zero, so an empty reply skips
                ' decoding and returns success with nothing added.
                If Comando.Length Then
                    IndiceTratamento = Comando.ToString.IndexOf("+")

                    ' Drops the header up to and including the first "+" so that the split below
                    ' sees only user entries.
                    If IndiceTratamento > 0 Then
                        Comando = Comando.Remove(0, IndiceTratamento + 1)
                    End If

                    ' Entries are split on "]" and fields on "[". For example, "12[ANA[x[y[0042"
                    ' gives index "12", name "ANA" and card "42" after TiraZerosEsquerda.
                    Dim OrganizaBuffer As String() = Comando.ToString.Split("]")

                    For IndiceTratamento = 0 To OrganizaBuffer.Length - 1
                        Dim OrganizaOcorrencia As String() = OrganizaBuffer(IndiceTratamento).Split("[")

                        Dim sDadosUsuario As New sDadosUsuario

                        ' Entries with fewer than five fields, such as the empty piece after a
                        ' trailing "]", are skipped.
                        If OrganizaOcorrencia.Length >= 5 Then

                            sDadosUsuario.Indice = OrganizaOcorrencia(0)
                            sDadosUsuario.Nome = OrganizaOcorrencia(1)
                            sDadosUsuario.Cartao.NumeroCartao = TiraZerosEsquerda(OrganizaOcorrencia(4))
                            ' Every received user is tagged Exclusao, and Referencias is left
                            ' empty.
                            sDadosUsuario.Acao = TiposAcaoUsuario.Exclusao
                            sDadosUsuario.Referencias = ""
                            '** CARTÂO NÂO RETORNA MAIS O TIPO. POIS NÂO IMPORTA
                            lista.Add(sDadosUsuario)

                        End If
                    Next
                End If
            Catch ex As Exception
                ' Any exception while decoding is reported as a communication error with the
                ' SensorLen message. Users appended before the exception stay in lista.
                ResultadoEnvioDeComando.ErroComunicacao = True
                ResultadoEnvioDeComando.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.SensorLen)

                Return ResultadoEnvioDeComando
            End Try
        End If

        Return ResultadoEnvioDeComando
    End Function

    ''' <summary>
    ''' Follows the same request, retry and decoding flow as RecebePessoas, but uses
    ''' PC_CMD_RECEBER_CARTAO and accepts an optional card filter.
    ''' </summary>
    Private Function RecebeCartoes(ByRef lista As List(Of sDadosUsuario), ByVal quantidade As Integer, ByVal indice_inicial As String, ByVal cartao As String) As stuRESPOSTA_OFFLINE

        Dim Comando As New System.Text.StringBuilder
        Dim ResultadoEnvioDeComando As stuRESPOSTA_OFFLINE = Nothing
        Dim IndiceTratamento As Integer
        Dim DadosLeituraSF As sDadosLeitura

        Comando.Append(quantidade) : Comando.Append("]") : Comando.Append(indice_inicial)
        ' A non-empty cartao adds a third field, for example "50]0001]1234". An empty one sends
        ' the same two-field request as RecebePessoas.
        If cartao <> String.Empty Then
            Comando.Append("]") : Comando.Append(cartao)
        End If

        For t As Integer = 0 To 2

            ResultadoEnvioDeComando = Me.EnviaComandoPadrao(Nothing, Comando.ToString, PC_CMD_RECEBER_CARTAO, DadosLeituraSF, False, PC_ERRO_VAZIO)

            If Me._op_cancelada OrElse Not ResultadoEnvioDeComando.ErroComunicacao Then
                Exit For
            Else
                DadosLeituraSF = Nothing
                EsperaTentativaComunicacao()
            End If
        Next

        If Not ResultadoEnvioDeComando.ErroComunicacao Then
            Try
                Comando.Length = 0
                For IndiceTratamento = 0 To DadosLeituraSF.BufferComu.Length - 3
                    Comando.Append(Chr(DadosLeituraSF.BufferComu(IndiceTratamento)))
                Next

                If Comando.Length Then
                    'procurar a posiçao do primeiro +

                    IndiceTratamento = Comando.ToString.IndexOf("+")

                    If IndiceTratamento > 0 Then
                        Comando = Comando.Remove(0, IndiceTratamento + 1)
                    End If

                    Dim OrganizaBuffer As String() = Comando.ToString.Split("]")
                    For IndiceTratamento = 0 To OrganizaBuffer.Length - 1
                        Dim OrganizaOcorrencia As String() = OrganizaBuffer(IndiceTratamento).Split("[")

                        Dim sDadosUsuario As New sDadosUsuario


                        ' Only field 1 of each entry is read. With leading zeros removed, it fills
                        ' Indice, NumeroCartao and Cartao.Indice, while Nome keeps the raw text.
                        sDadosUsuario.Indice = TiraZerosEsquerda(OrganizaOcorrencia(1))
                        sDadosUsuario.Nome = OrganizaOcorrencia(1)
                        sDadosUsuario.Cartao.NumeroCartao = sDadosUsuario.Indice
                        sDadosUsuario.Cartao.Indice = sDadosUsuario.Indice
                        sDadosUsuario.Acao = TiposAcaoUsuario.Exclusao
                        sDadosUsuario.Referencias = ""
                        '** CARTÂO NÂO RETORNA MAIS O TIPO. POIS NÂO IMPORTA
                        lista.Add(sDadosUsuario)

                    Next
                End If
            Catch ex As Exception
                ResultadoEnvioDeComando.ErroComunicacao = True
                ResultadoEnvioDeComando.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.SensorLen)

                Return ResultadoEnvioDeComando
            End Try
        End If

        Return ResultadoEnvioDeComando
    End Function

    ''' <summary>
    ''' Overload without a card filter. It passes String.Empty, so no third field is appended.
    ''' </summary>
    Private Function RecebeCartoes(ByRef lista As List(Of sDadosUsuario), ByVal quantidade As Integer, ByVal indice_inicial As String) As stuRESPOSTA_OFFLINE

        Return RecebeCartoes(lista, quantidade, indice_inicial, String.Empty)

    End Function

    ''' <summary>
    ''' Builds one command holding every given card and sends it. EhArgos selects a reduced layout
    ''' in which most per-card fields stay empty and each card's action comes from its Acao.
    ''' </summary>
    Private Function EnviaCartoes(ByVal cartoes() As sDadosUsuario, ByVal EhArgos As Boolean) As stuRESPOSTA_OFFLINE

        Dim Comando As New System.Text.StringBuilder
        Dim ResultadoEnvioDeComando As stuRESPOSTA_OFFLINE = Nothing
        Dim i As Integer
        Dim DadosLeituraSF As sDadosLeitura

        With Comando
            .Length = 0

            ' When _salvarEmArquivo is set, the command starts with "4+" before the card count.
            If _salvarEmArquivo Then .Append(4) : .Append("+")

            ' The header is the card count and "+", so three cards give "3+" followed by three
            ' entries joined by "]".
            .Append(cartoes.Length) : .Append("+")

            For i = 0 To cartoes.Length - 1
                If i <> 0 Then .Append("]")

                ' In the Argos layout the action letter follows Acao (I, A or E), and any other
                ' Acao writes no letter. In the other layout every card is sent with "A".
                If EhArgos Then

                    If cartoes(i).Acao = TiposAcaoUsuario.Inclusao Then
                        .Append("I[")
                    ElseIf cartoes(i).Acao = TiposAcaoUsuario.Alteracao Then
                        .Append("A[")
                    ElseIf cartoes(i).Acao = TiposAcaoUsuario.Exclusao Then
                        .Append("E[")
                    End If

                Else
                    .Append("A[")
                End If

                If Not EhArgos Then .Append(cartoes(i).Cartao.Indice) 'Indice do cartao
                ' The card number falls back to the user's Indice when NumeroCartao is Nothing.
                .Append("[") : If cartoes(i).Cartao.NumeroCartao Is Nothing Then .Append(cartoes(i).Indice) Else .Append(cartoes(i).Cartao.NumeroCartao) 'Numero do Cartao
                ' Validity dates are written only in the non-Argos layout and only when later than
                ' the default value, so an unset date leaves its field empty between separators.
                .Append("[") : If Not EhArgos AndAlso cartoes(i).Cartao.ValidadeInicio > Nothing Then .Append(cartoes(i).Cartao.ValidadeInicio) 'Validade Inicio
                .Append("[") : If Not EhArgos AndAlso cartoes(i).Cartao.ValidadeFim > Nothing Then .Append(cartoes(i).Cartao.ValidadeFim) 'Validade Fim

                .Append("[")
                ' State codes are Bloqueado 0 and Ativo 2. Livre is 1 on PRIMMESF and 4 on other
                ' models. Any other state leaves the field empty.
                Select Case cartoes(i).Cartao.Estado
                    Case TipoEstadoCartao.Bloqueado : .Append("0") : Exit Select
                    Case TipoEstadoCartao.Livre : .Append(If(ModeloEquipamento = TiposModelo.PRIMMESF, "1", "4")) : Exit Select
                    Case TipoEstadoCartao.Ativo : .Append("2") : Exit Select
                End Select

                .Append("[")
                Select Case cartoes(i).Cartao.Tipo
                    Case TipoCartao.CrachMestre : .Append("06") : Exit Select
                    Case TipoCartao.Empregado : .Append("01") : Exit Select
                    Case TipoCartao.Outros : .Append("07") : Exit Select
                    Case TipoCartao.Parceiro : .Append("03") : Exit Select
                    Case TipoCartao.Provisorio : .Append("05") : Exit Select
                    Case TipoCartao.Terceiro : .Append("02") : Exit Select
                    Case TipoCartao.Visitante : .Append("04") : Exit Select
                End Select

                .Append("[")
                If cartoes(i).Cartao.VerificaDigital Then .Append("1") Else .Append("0")

                .Append("[") : If Not EhArgos Then .Append(cartoes(i).Cartao.Senha) 'Senha
                .Append("[") : If Not EhArgos Then .Append(cartoes(i).Cartao.SenhaPanico) 'Senha panico

                .Append("[")
                ' Relay flags are concatenated as digits, so relays 1 and 3 give "13" and no relay
                ' gives an empty field.
                If Not EhArgos Then
                    If cartoes(i).Cartao.Rele1 Then .Append("1")
                    If cartoes(i).Cartao.Rele2 Then .Append("2")
                    If cartoes(i).Cartao.Rele3 Then .Append("3")
                End If

                .Append("[") : If Not EhArgos Then .Append(cartoes(i).Cartao.SequenciaDeAcesso) 'Sequencia de acesso
                .Append("[")
                If Not EhArgos Then 'Posicao
                    Select Case cartoes(i).Cartao.Posicao
                        Case PosicaoCartao.Fora : .Append("0")
                        Case PosicaoCartao.Dentro : .Append("1")
                        Case PosicaoCartao.MantemUltimoEstado : .Append("2")
                    End Select
                End If
                .Append("[") : If Not EhArgos Then .Append(cartoes(i).Cartao.QuantidadesDeHorariosExistentesNoCartao)
                .Append("[") : If Not EhArgos Then .Append(cartoes(i).Cartao.ReferenciasDeHorarios)

                .Append("[")
                ' Non-Argos cards, and every card on PRIMMESF, get "0", an empty field and the
                ' SenhaSegura flag, for example "0[[1".
                If Not EhArgos OrElse ModeloEquipamento = TiposModelo.PRIMMESF Then
                    .Append("0")
                    .Append("[") : .Append("[") : If cartoes(i).Cartao.SenhaSegura Then .Append("1") Else .Append("0")
                End If

                ' Only PRIMMESF receives the name, with accents removed, as the last field of the
                ' entry.
                If ModeloEquipamento = TiposModelo.PRIMMESF Then
                    .Append("[") : .Append(Tira_Acentos(cartoes(i).Nome))
                End If

            Next
        End With

        ' Uses the same three-attempt rule as the receive methods. The reply buffer is not
        ' decoded; only the result structure is returned.
        For t As Integer = 0 To 2

            ResultadoEnvioDeComando = Me.EnviaComandoPadrao(Nothing, Comando.ToString, PC_CMD_ENVIAR_CARTAO, DadosLeituraSF, False, PC_ERRO_VAZIO)

            If Me._op_cancelada OrElse Not ResultadoEnvioDeComando.ErroComunicacao Then
                Exit For
            Else
                DadosLeituraSF = Nothing
                EsperaTentativaComunicacao()
            End If
        Next

        Return ResultadoEnvioDeComando
    End Function

    ''' <summary>
    ''' Sends every schedule in one command with a single attempt. Each entry holds an action
    ''' letter, Indice, Titulo, QtdePeriodos and the period indexes separated by "}".
    ''' </summary>
    Private Function EnviaHorarios(ByVal horarios As List(Of sDadosHorario)) As stuRESPOSTA_OFFLINE

        Dim Comando As New System.Text.StringBuilder
        Dim DadosLeituraSF As sDadosLeitura

        With Comando
            .Length = 0

            .Append(horarios.Count) : .Append("+")

            For i As Integer = 0 To horarios.Count - 1
                If i <> 0 Then .Append("]")

                ' An Acao outside the four listed writes no letter, so the entry begins directly
                ' with the index.
                If horarios(i).Acao = TipoAcao.Inclusao Then
                    .Append("I[")
                ElseIf horarios(i).Acao = TipoAcao.Alteracao Then
                    .Append("A[")
                ElseIf horarios(i).Acao = TipoAcao.Exclusao Then
                    .Append("E[")
                ElseIf horarios(i).Acao = TipoAcao.LimparLista Then
                    .Append("L[")
                End If

                .Append(horarios(i).Indice) 'Indice Horário
                .Append("[") : .Append(horarios(i).Titulo) 'Nome do Horario
                .Append("[") : .Append(horarios(i).QtdePeriodos) 'Quantidade de Períodos
                .Append("[")
                For Each per As sDadosPeriodo In horarios(i).Periodos
                    .Append(per.Indice) 'Indice do Período
                    .Append("}")
                Next

                ' Removes the "}" after the last period, so periods 3 and 5 give
                ' "I[2[Manha[2[3}5". A schedule without periods ends in "[" and keeps it.
                ' QtdePeriodos is written as stored, not recounted from Periodos.
                If .ToString((.Length - 1), 1) = "}" Then .Remove(.Length - 1, 1)
            Next
        End With


        ' Single attempt; the result of EnviaComandoPadrao is returned as it is.
        Return EnviaComandoPadrao(Nothing, Comando.ToString, PC_CMD_ENVIAR_HORARIO, DadosLeituraSF, False, PC_ERRO_VAZIO)
    End Function

    ''' <summary>
    ''' Sends the periods of all given schedules as one command with a single attempt.
    ''' </summary>
    Private Function EnviaPeriodos(ByVal horarios As List(Of sDadosHorario)) As stuRESPOSTA_OFFLINE

        Dim Comando As New System.Text.StringBuilder
        Dim QuantosPeriodosExistem As Integer
        Dim PrimeiroPeriodoAEntrar As Boolean = True
        Dim DadosLeituraSF As sDadosLeitura

        ' The header count totals Periodos over all schedules. A period listed by two schedules is
        ' counted and sent twice.
        For Each Horario As sDadosHorario In horarios
            QuantosPeriodosExistem += Horario.Periodos.Count
        Next

        With Comando
            .Length = 0
            .Append(QuantosPeriodosExistem) : .Append("+")

            For Each Horario As sDadosHorario In horarios
                For Each periodo As sDadosPeriodo In Horario.Periodos

                    ' The "]" separator goes before every period except the very first, whichever
                    ' schedule it belongs to.
                    If Not PrimeiroPeriodoAEntrar Then .Append("]")
                    If PrimeiroPeriodoAEntrar Then PrimeiroPeriodoAEntrar = Not PrimeiroPeriodoAEntrar

                    If periodo.Acao = TipoAcao.Inclusao Then
                        .Append("I[")
                    ElseIf periodo.Acao = TipoAcao.Alteracao Then
                        .Append("A[")
                    ElseIf periodo.Acao = TipoAcao.Exclusao Then
                        .Append("E[")
                    ElseIf periodo.Acao = TipoAcao.LimparLista Then
                        .Append("L[")
                    End If

                    .Append(periodo.Indice) : .Append("[") 'Indice interno
                    ' Times use 24-hour HH:mm:ss, so a weekday period gives an entry such as
                    ' "I[4[08:30:00[10:00:00[23456".
                    .Append(periodo.HoraInicial.ToString("HH:mm:ss")) : .Append("[") 'Hora inicial
                    .Append(periodo.HoraFinal.ToString("HH:mm:ss")) : .Append("[") 'Hora final

                    ' Days are concatenated digits, 1 for Sunday through 7 for Saturday and 8 for
                    ' holiday. A period with no day gets an empty field.
                    If periodo.Dias.Domingo Then .Append("1")
                    If periodo.Dias.Segunda Then .Append("2")
                    If periodo.Dias.Terca Then .Append("3")
                    If periodo.Dias.Quarta Then .Append("4")
                    If periodo.Dias.Quinta Then .Append("5")
                    If periodo.Dias.Sexta Then .Append("6")
                    If periodo.Dias.Sabado Then .Append("7")
                    If periodo.Dias.Feriado Then .Append("8")
                Next
            Next
        End With

        Return EnviaComandoPadrao(Nothing, Comando.ToString, PC_CMD_ENVIAR_PERIODO, DadosLeituraSF, False, PC_ERRO_VAZIO)
    End Function

    ''' <summary>
    ''' Reads pessoas rows with a non-null n_identificador, filtered by the flags. Each row becomes
    ''' a card record whose state and schedule reference come from the person, or from the person's
    ''' access level on EquipamentoID.
    ''' </summary>
    Private Function RetornaListaDePessoas(ByVal EquipamentoID As Integer, ByVal SomenteSemDigital As Boolean, ByVal IgnorarBloqueados As Boolean, Horarios As List(Of sDadosHorario), EhArgos As Boolean,
                                           SomenteMasters As Boolean) As List(Of sDadosUsuario)

        Dim ConexaoDB As IDBConnection = (New BancoDeDados).RetornaConexao
        Dim TabelaClassificacoesPorEquipamentos As DataTable
        Dim TabelaPessoas As DataTable = Nothing
        Dim Comando As New System.Text.StringBuilder
        Dim GravaDigital, GravaMaster, IgnoraBloqueado As Boolean
        Dim ContabilizaPessoa As Integer
        Dim DadosPessoa As sDadosUsuario
        Dim ListaDadosPessoas As New List(Of sDadosUsuario)

        ' Loaded once for the equipment. Each person's level is then looked up in it by changing
        ' DefaultView.RowFilter.
        TabelaClassificacoesPorEquipamentos = ConexaoDB.RetornaTabela("select nivel_id, horario_id from niveis_itens where equipamento_id = " & EquipamentoID.ToString, 0)


        Comando.Append("SELECT n_identificador, nome, sem_digital, horario_id, estado, classificacao_id, ")
        Comando.Append("master, id FROM pessoas ")
        Comando.Append("WHERE n_identificador IS NOT NULL")

        If SomenteSemDigital Then
            Comando.Append(" AND sem_digital = ")
            Comando.Append(ConexaoDB.BooleanSQL(True))
        End If


        ' With either EhArgos or IgnorarBloqueados set, rows whose estado is 1 are already
        ' excluded in SQL.
        If EhArgos Or IgnorarBloqueados Then
            Comando.Append(" AND estado <> ")
            Comando.Append(1)
        End If

        If SomenteMasters Then
            Comando.Append(" AND master = ")
            Comando.Append(ConexaoDB.BooleanSQL(True))
        End If

        ' Casting gives numeric order, so "9" comes before "10", which a text sort would reverse.
        Comando.Append(" ORDER BY cast(n_identificador as bigint)")

        TabelaPessoas = ConexaoDB.RetornaTabela(Comando.ToString, 0)

        For Each rsPessoa As DataRow In TabelaPessoas.Rows
            ' Assigning Nothing resets every field of the record, so no value carries over from
            ' the previous row.
            DadosPessoa = Nothing
            DadosPessoa.Cartao.ValidadeInicio = Nothing
            DadosPessoa.Cartao.ValidadeFim = Nothing

            Select Case CType(rsPessoa("estado"), TipoEstadoPessoa)
                Case TipoEstadoPessoa.Ativo

                    DadosPessoa.Cartao.Estado = TipoEstadoCartao.Ativo

                    ' A person horario_id of 1 defers to the access level on this equipment. Any
                    ' other value is matched directly against Horarios by ID_Interno.
                    If CInt(rsPessoa("horario_id")) = 1 Then

                        ' The level returned for this person and equipment filters niveis_itens,
                        ' and only the first matching row is used below.
                        TabelaClassificacoesPorEquipamentos.DefaultView.RowFilter = "nivel_id = " & RetornaNivelIDPorPessoaEquipamento(CInt(rsPessoa("id")), EquipamentoID)

                        ' With no level row for this equipment the card is blocked. A level whose
                        ' horario_id is 1 makes the card Livre. Otherwise the level's horario_id
                        ' is matched to ID_Interno.
                        If TabelaClassificacoesPorEquipamentos.DefaultView.Count = 0 Then

                            DadosPessoa.Cartao.Estado = TipoEstadoCartao.Bloqueado

                        ElseIf CInt(TabelaClassificacoesPorEquipamentos.DefaultView(0).Item("horario_id")) = 1 Then

                            DadosPessoa.Cartao.Estado = TipoEstadoCartao.Livre
                        Else
                            For Each rsHora As sDadosHorario In Horarios
                                If CInt(TabelaClassificacoesPorEquipamentos.DefaultView(0).Item("horario_id")) = rsHora.ID_Interno Then
                                    ' The reference stored is the schedule's Indice, not its
                                    ' database id. If no schedule matches, the card stays Ativo
                                    ' with no reference.
                                    DadosPessoa.Cartao.ReferenciasDeHorarios = rsHora.Indice.ToString
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        For Each rsHora As sDadosHorario In Horarios
                            If CInt(rsPessoa("horario_id")) = rsHora.ID_Interno Then
                                DadosPessoa.Cartao.ReferenciasDeHorarios = rsHora.Indice.ToString
                                Exit For
                            End If
                        Next
                    End If
                Case TipoEstadoPessoa.Livre

                    DadosPessoa.Cartao.Estado = TipoEstadoCartao.Livre

                Case Else 'TipoEstadoPessoa.Bloqueado

                    DadosPessoa.Cartao.Estado = TipoEstadoCartao.Bloqueado

            End Select


            GravaDigital = Not CBool(rsPessoa("sem_digital"))
            GravaMaster = CBool(rsPessoa("master"))
            Select Case CInt(rsPessoa("classificacao_id"))
                Case Else
            End Select

            ' Blocked cards are skipped only when IgnorarBloqueados is set. This also covers
            ' people blocked through a missing access level, which the SQL filter cannot see.
            If IgnorarBloqueados And DadosPessoa.Cartao.Estado = TipoEstadoCartao.Bloqueado Then
                IgnoraBloqueado = True
            Else
                IgnoraBloqueado = False
            End If

            If IgnoraBloqueado Then
                ' Skipped people are only counted; nothing is added to the list for them.
                ContabilizaPessoa += 1
            Else
                ' For Argos every Ativo card is sent as Livre, so it also declares "0" schedules
                ' below.
                If EhArgos And DadosPessoa.Cartao.Estado = TipoEstadoCartao.Ativo Then DadosPessoa.Cartao.Estado = TipoEstadoCartao.Livre

                DadosPessoa.Indice = rsPessoa("n_identificador").ToString

                DadosPessoa.Cartao.Indice = rsPessoa("n_identificador").ToString
                ' Ativo cards declare one schedule and all other states declare zero.
                DadosPessoa.Cartao.QuantidadesDeHorariosExistentesNoCartao = "0"

                If DadosPessoa.Cartao.Estado = TipoEstadoCartao.Ativo Then

                    DadosPessoa.Cartao.QuantidadesDeHorariosExistentesNoCartao = "1"

                End If

                If GravaMaster Then
                    DadosPessoa.Cartao.Tipo = TipoCartao.CrachMestre
                Else
                    DadosPessoa.Cartao.Tipo = TipoCartao.Empregado
                End If

                If GravaDigital Then
                    ' VerificaDigital is only ever set to True here. Otherwise it keeps the False
                    ' left by the reset.
                    DadosPessoa.Cartao.VerificaDigital = GravaDigital
                End If

                DadosPessoa.Nome = rsPessoa("nome").ToString
                ' The name is cut to 52 characters before reserved characters are removed, so the
                ' final name may be shorter.
                If rsPessoa("nome").ToString.Length > 52 Then DadosPessoa.Nome = DadosPessoa.Nome.Substring(0, 52)
                DadosPessoa.Nome = RemoveCaracteresReservados(DadosPessoa.Nome)

                DadosPessoa.QuantReferencias = 1

                ' Indice, Cartao.Indice, NumeroCartao and Referencias all end up holding
                ' n_identificador.
                DadosPessoa.Cartao.NumeroCartao = rsPessoa("n_identificador").ToString
                DadosPessoa.Referencias = DadosPessoa.Cartao.NumeroCartao

                ' A name left with one character after cleaning gets "_" appended, so "A" becomes
                ' "A_". An empty name stays empty.
                If DadosPessoa.Nome.Length = 1 Then DadosPessoa.Nome &= "_"

                ListaDadosPessoas.Add(DadosPessoa)

            End If
        Next

        Return ListaDadosPessoas

    End Function

    ''' <summary>
    ''' The "horarios" keyword: the periods and schedules of per_sai.txt and lst_sai.txt go to the terminal
    ''' over one connection, periods first since the schedules refer to them.
    ''' </summary>
    Public Function EnviaHorariosPeriodos(ByRef DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE
        ' The files are read before connecting, so a read or parse error is raised before any
        ' connection is opened.
        Dim horarios As List(Of sDadosHorario) = RetornaListaHorariosPeriodos()
        Dim conexao As ResultadoConectar = Conectar(DadosEquip)
        ' A failed connection returns an error result without sending anything.
        If conexao <> ResultadoConectar.OK Then Return New stuRESPOSTA_OFFLINE With {.ErroComunicacao = True, .MensagemErro = RetornaMensagemErro(conexao)}
        Dim ret As stuRESPOSTA_OFFLINE = EnviaPeriodos(horarios)
        ' Schedules are sent only when the periods went through. Desconectar runs in both cases.
        If Not ret.ErroComunicacao Then ret = EnviaHorarios(horarios)
        Desconectar()
        Return ret
    End Function

    ''' <summary>
    ''' Builds schedules from two fixed-width text files in Configs.AppPath. per_sai.txt holds one
    ''' period per line. lst_sai.txt holds each schedule together with the 1-based line numbers of
    ''' its periods.
    ''' </summary>
    Private Function RetornaListaHorariosPeriodos() As List(Of sDadosHorario)

        Dim ConexaoDB As IDBConnection = (New BancoDeDados).RetornaConexao
        Dim Comando As New System.Text.StringBuilder
        Dim IndicePeriodoDB As UInt32
        Dim IndiceHorarioDB As Integer
        Dim ListaHorarios As New List(Of sDadosHorario)
        Dim ListaPeriodos As New List(Of sDadosPeriodo)
        Dim PeriodoInterno As sDadosPeriodo
        Dim ListaPeriodosPorHorario As List(Of sDadosPeriodo)
        Dim sbPeriodos As New System.Text.StringBuilder
        Dim sDadosHorario As New sDadosHorario
        Dim HoraFimEmMinutos As Integer
        Dim HoraFim As Integer
        Dim PeriodoMontagem As String

        Using SrRead As New StreamReader(Configs.AppPath & "per_sai.txt", System.Text.Encoding.Default)
            Do While Not SrRead.EndOfStream
                ' Every line, blank ones included, adds one entry, so a period's position in
                ' ListaPeriodos matches its line number. A blank line repeats the previous index
                ' and has no times or days.
                PeriodoInterno = Nothing
                PeriodoInterno.Acao = TipoAcao.Inclusao

                PeriodoMontagem = SrRead.ReadLine

                If Not String.IsNullOrEmpty(PeriodoMontagem) Then
                    IndicePeriodoDB += 1

                    PeriodoInterno.Acao = TipoAcao.Inclusao

                    ' Columns 9 to 15 are Sunday to Saturday flags read with CBool, so "0111110"
                    ' means weekdays. Feriado is never set from the file.
                    PeriodoInterno.Dias.Domingo = CBool(PeriodoMontagem.Substring(9, 1))
                    PeriodoInterno.Dias.Segunda = CBool(PeriodoMontagem.Substring(10, 1))

                    PeriodoInterno.Dias.Terca = CBool(PeriodoMontagem.Substring(11, 1))
                    PeriodoInterno.Dias.Quarta = CBool(PeriodoMontagem.Substring(12, 1))
                    PeriodoInterno.Dias.Quinta = CBool(PeriodoMontagem.Substring(13, 1))
                    PeriodoInterno.Dias.Sexta = CBool(PeriodoMontagem.Substring(14, 1))
                    PeriodoInterno.Dias.Sabado = CBool(PeriodoMontagem.Substring(15, 1))

                    ' Columns 0-1 are the hour and 2-3 the minute, so "0830" gives 08:30.
                    PeriodoInterno.HoraInicial = CDate(PeriodoMontagem.Substring(0, 2) & ":" & PeriodoMontagem.Substring(2, 2))

                    ' The end time is the start in minutes plus the 3-digit duration in columns
                    ' 5-7. For 08:30 with "090", 510+90=600 minutes gives hour 10 and minute 0,
                    ' stored from "10:0".
                    HoraFimEmMinutos = (CDbl(PeriodoMontagem.Substring(0, 2)) * 60) + CDbl(PeriodoMontagem.Substring(2, 2))
                    HoraFimEmMinutos += CInt(PeriodoMontagem.Substring(5, 3))

                    ' Mod 24 wraps past midnight: 23:00 plus "120" gives 1500 minutes, hour 1,
                    ' stored from "1:0".
                    HoraFim = (HoraFimEmMinutos \ 60) Mod 24

                    If HoraFim = 24 AndAlso HoraFimEmMinutos Mod 60 > 0 Then
                        PeriodoInterno.HoraFinal = "00:" & (HoraFimEmMinutos Mod 60)
                    Else
                        PeriodoInterno.HoraFinal = HoraFim.ToString & ":" & (HoraFimEmMinutos Mod 60)
                    End If
                End If

                ' The index increases only on non-blank lines.
                PeriodoInterno.Indice = IndicePeriodoDB

                ListaPeriodos.Add(PeriodoInterno)
            Loop
        End Using

        Using SrRead As New StreamReader(Configs.AppPath & "lst_sai.txt", System.Text.Encoding.Default)
            Do While Not SrRead.EndOfStream
                PeriodoMontagem = SrRead.ReadLine

                ' A new list is created for each line so that schedules never share a period list.
                ListaPeriodosPorHorario = New List(Of sDadosPeriodo)

                If Not String.IsNullOrEmpty(PeriodoMontagem) Then
                    IndiceHorarioDB = CInt(PeriodoMontagem.Substring(0, 3))

                    For i As Integer = 3 To PeriodoMontagem.Length - 1 Step 3
                        If Not String.IsNullOrEmpty(PeriodoMontagem.Substring(i, 3)) Then
                            ' Each referenced number must lie between 1 and the number of lines
                            ' read from per_sai.txt, since it indexes ListaPeriodos directly after
                            ' subtracting one.
                            ListaPeriodosPorHorario.Add(ListaPeriodos(CInt(PeriodoMontagem.Substring(i, 3)) - 1))
                        End If
                    Next
                    sDadosHorario.Periodos = ListaPeriodosPorHorario
                    sDadosHorario.QtdePeriodos = ListaPeriodosPorHorario.Count
                    sDadosHorario.ID_Interno = IndiceHorarioDB

                    sDadosHorario.Indice = IndiceHorarioDB

                    ListaHorarios.Add(sDadosHorario)
                End If
            Loop
        End Using

        Return ListaHorarios


    End Function

#End Region

End Class
