' Reads status counters and stored access records from a Henry Primme access device, sends person
' lists to it, and opens and closes its connection. Conectar picks one of three channels: a code
' page 1252 file writer when _salvarEmArquivo is set, a TcpListener that waits for the device
' under GPRS, or an outbound TcpClient otherwise. Desconectar tears all of them down. Each
' exchange goes through EnviaComandoPadrao and is decoded from the byte buffer it fills. The
' request methods retry up to three times and honour the shared _op_cancelada flag. Collected
' records are appended to _registrosOffline and, for most models, acknowledged afterwards through
' ResponderLeituraOffline.
Imports System.IO
Imports System.Text

Partial Public Class HenryPrimmeAcesso

#Region " COMANDOS "

#End Region

#Region " DEFINES "
#End Region

    '   Esta variavel identifica se os dados devem ser gravados em um arquivo de integração
    '   Esta variavel guarda o nome do arquivo quando a gravação e feita em arquivo

    Private Function RetornaMensagemErro(ByVal Erro As ResultadosComunicacao) As String
        ' Cancellation takes precedence over the given code, so a cancelled operation always
        ' reports the cancel text whatever error ended it.
        If _op_cancelada Then
            Return Traducao.TraduzPalavra("Operação cancelada pelo usuário", False, False)
        End If

        ' Each text goes through Traducao.TraduzPalavra. Decode and sensor-length errors share one
        ' text, and so do not-connected and connection errors.
        Select Case Erro
            Case ResultadosComunicacao.DadosRecebidosForamInsuficientes
                Return Traducao.TraduzPalavra("Dados Recebidos foram insuficientes", False, False)
            Case ResultadosComunicacao.FalhaAoEnviarDados
                Return Traducao.TraduzPalavra("Falha ao enviar dados", False, False)
            Case ResultadosComunicacao.FalhaAoReceberDados
                Return Traducao.TraduzPalavra("Falha ao receber dados", False, False)
            Case ResultadosComunicacao.HouveErroComunicacao
                Return Traducao.TraduzPalavra("Houve um erro na comunicação com o equipamento", False, False)
            Case ResultadosComunicacao.HouveErroDecodificar, ResultadosComunicacao.SensorLen
                Return Traducao.TraduzPalavra("Falha na decodificação dos dados recebidos", False, False)
            Case ResultadosComunicacao.NaoConectado, ResultadosComunicacao.ErroConexao
                Return Traducao.TraduzPalavra("Não foi possível conectar com o equipamento", False, False)
            Case ResultadosComunicacao.TamanhoBufferExcedido
                Return Traducao.TraduzPalavra("Tamanho do buffer excedido", False, False)
            Case ResultadosComunicacao.ErroInesperado
                Return Traducao.TraduzPalavra("Houve um erro inesperado", False, False)
            Case ResultadosComunicacao.NumeroMaximoDeEnvioDeUsuarios
                Return Traducao.TraduzPalavra("Limite de cadastro de usuários atingido", False, False)
            Case ResultadosComunicacao.RespostaNaComunicacaoInvalida
                Return Traducao.TraduzPalavra("Resposta de comunicação inválida", False, False)
            Case ResultadosComunicacao.UsuarioNaoEncontrandoNoEquipamento
                Return Traducao.TraduzPalavra("Pessoa não encontrada no equipamento", False, False)
            ' Codes with no case, success among them, give an empty string, so callers can append
            ' the result without checking it.
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Overload for connection results. It keeps the same cancel precedence and the same
    ''' empty-string fallback.
    ''' </summary>
    Private Function RetornaMensagemErro(ByVal Erro As ResultadoConectar) As String
        If _op_cancelada Then
            Return Traducao.TraduzPalavra("Operação cancelada pelo usuário", False, False)
        End If

        Select Case Erro
            Case ResultadoConectar.FalhaAoConectar
                Return Traducao.TraduzPalavra("Falha ao conectar com o equipamento", False, False)
            Case ResultadoConectar.IPNaoInformado
                Return Traducao.TraduzPalavra("IP não informado", False, False)
            Case ResultadoConectar.PortaNaoInformada
                Return Traducao.TraduzPalavra("Porta não informada", False, False)
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Asks the device for one counter and returns it as text through valor. The returned structure
    ''' reports only whether the exchange failed.
    ''' </summary>
    Private Function RecebeStatusInterno(ByRef PrecisaConectar As Boolean, ByRef DadosEquip As stuEQUIPAMENTO, ByVal status As TiposStatus, ByRef valor As String) As stuRESPOSTA_OFFLINE
        Dim ret As New stuRESPOSTA_OFFLINE
        Dim dadosRec As New sDadosLeitura
        Dim cmd As String = ""
        Dim sb As New StringBuilder

        ' valor is cleared first, so every failure path and file mode leave it empty instead of
        ' stale.
        valor = ""

        ' With no device in file mode there is nothing to query, so it reports success with an
        ' empty value.
        If _salvarEmArquivo Then
            ret.ErroComunicacao = False

            Return ret
        End If

        ' Maps the requested counter to its command code. Uncollected records use a literal code,
        ' and a status with no case sends an empty command.
        Select Case status
            Case TiposStatus.QtdeDigitais
                cmd = PC_STATUS_DIGITAIS
            Case TiposStatus.QtdeUsuarios
                cmd = PC_STATUS_USUARIOS
            Case TiposStatus.QtdeRegistrosTotais
                cmd = PC_STATUS_REGISTROS
            Case TiposStatus.QtdeRegistrosNaoColetados
                cmd = "RNC"
            Case TiposStatus.QtdeCartoesCadastrados
                cmd = PC_STATUS_CARTOES
            Case TiposStatus.EquipamentoBloqueado
                cmd = PC_STATUS_BLOQUEADO
        End Select

        ' Up to three attempts. It stops on success or cancellation; after a failure it starts a
        ' fresh read buffer and waits before trying again.
        For tentativa As Integer = 0 To 2
            'Envia Comando para receber o status do Equipamento
            'para saber Quantos Itens estao Sendo Enviados
            ret = EnviaComandoPadrao(DadosEquip, cmd, PC_CMD_RECEBER_STATUS, dadosRec, PrecisaConectar, PC_ERRO_VAZIO)

            'Algum Erro de Comunicação Houve
            If Me._op_cancelada OrElse Not ret.ErroComunicacao Then
                Exit For
            Else
                dadosRec = New sDadosLeitura
                EsperaTentativaComunicacao()
            End If
        Next

        ' The reply is rebuilt as characters without its last two bytes, then split on "]". The
        ' value is the second field, so a body of "S]15" gives valor "15".
        If Not ret.ErroComunicacao Then
            Try
                sb.Length = 0
                For i As Integer = 0 To dadosRec.BufferComu.Length - 3
                    sb.Append(Chr(dadosRec.BufferComu(i)))
                Next

                ' A non-zero length counts as True. An empty body leaves valor empty without
                ' error.
                If sb.Length Then
                    Dim array() As String = sb.ToString().Split("]")

                    valor = array(1)
                End If
            Catch ex As Exception
                ret.ErroComunicacao = True
                ret.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.HouveErroDecodificar)

                Return ret
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads one batch of stored access records, appends the valid ones to _registrosOffline and
    ''' advances indice_inicial for the caller's next request.
    ''' </summary>
    Private Function LerRegistrosOffline(ByVal stEquip As stuEQUIPAMENTO, ByVal cfgREL As sDadosConfigs, ByRef indice_inicial As Long) As stuRESPOSTA_OFFLINE
        Dim retResp As New stuRESPOSTA_OFFLINE
        Dim dadosRec As New sDadosLeitura
        Dim sb As New System.Text.StringBuilder
        Dim idx As Integer
        Dim regs() As String
        Dim campos() As String
        Dim tam_campos As Integer
        Dim stuReg As stuDADOSOFFLINE
        Dim id_off As New List(Of Long)
        Dim tipoP As Byte

        '   Envia comando para receber registros
        '   Se Modelo ARGOS, envia sempre 20 registros em cada solicitação
        Try
            sb.Length = 0
            ' ARGOS and PRIMMESF page by index: "T]<batch size>]<start index>". Other models ask
            ' with "C]<batch size>]0" and later confirm the records they received.
            If cfgREL.Modelo = TiposModelo.ARGOS OrElse cfgREL.Modelo = TiposModelo.PRIMMESF Then
                sb.Append("T]")
                sb.Append(QTDE_REGISTROS_PACOTE_ARGOS)
                sb.Append("]")
                sb.Append(indice_inicial)
            Else
                sb.Append("C]")
                sb.Append(QTDE_REGISTROS_PACOTE.ToString)
                sb.Append("]0")
            End If
            ' The request is sent without reconnecting and with "01" as the last argument. Any
            ' failure is reported as a generic communication error.
            retResp = EnviaComandoPadrao(stEquip, sb.ToString(), PC_CMD_RECEBER_REGISTROS, dadosRec, False, "01")

            If retResp.ErroComunicacao Then
                retResp.ErroComunicacao = True
                retResp.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.HouveErroComunicacao)

                Return retResp
            End If

            sb.Length = 0
            For i As Integer = 0 To dadosRec.BufferComu.Length - 3
                sb.Append(Chr(dadosRec.BufferComu(i)))
            Next

            ' Records are separated by "]". The first one carries a header up to its last "+",
            ' which is cut off so that the first record starts with its own index.
            regs = sb.ToString().Split("]")
            idx = regs(0).LastIndexOf("+"c)
            regs(0) = regs(0).Substring(idx + 1)

            ' A first record shorter than 10 characters is treated as no usable data. Error code
            ' 240 is stored and an error is flagged with no message text.
            If regs(0).Length < 10 Then
                Me.myUltimoCodigoErro = "240"
                retResp.ErroComunicacao = True

                Return retResp
            End If

            For i As Integer = 0 To regs.Length - 1
                ' Fields within a record are separated by "[": 0 index, 1 event type, 2
                ' registration, 3 date and time, 4 direction, 6 peripheral, 7 flag. Records with
                ' fewer than six fields are ignored.
                campos = regs(i).Split("[")
                tam_campos = campos.Length

                If tam_campos >= 6 Then
                    stuReg = New stuDADOSOFFLINE With {.Funcao = 255,
                                                       .Confirmado = True,
                                                       .TipoRegistro = TiposRegistroAcesso.Registro,
                                                       .EquipamentoCodigo = stEquip.Codigo,
                                                       .EquipamentoID = stEquip.ID}

                    tipoP = CByte(campos(1))

                    ' When an eighth field exists and equals 1, the record is dropped entirely. It
                    ' is neither stored nor acknowledged.
                    If tam_campos > 7 AndAlso CByte(campos(7)) = 1 Then

                    Else
                        ' Types 30 to 36 are denied accesses, and 1, 3, 5, 6, 81 and 82 are
                        ' granted ones. Any other type is skipped before any field is read.
                        If tipoP >= 30 AndAlso tipoP <= 36 Then
                            stuReg.Negado = True
                        ElseIf tipoP = 1 OrElse tipoP = 3 OrElse tipoP = 5 OrElse tipoP = 6 OrElse tipoP = 81 OrElse tipoP = 82 Then
                            stuReg.Negado = False
                        Else
                            Continue For
                        End If

                        stuReg.Matricula = campos(2)
                        ' The timestamp is expected as a 10-character date, one separator and an
                        ' 8-character time. The date comes from characters 0 to 9 and the time
                        ' from 11 to 18.
                        stuReg.Data = CDate(campos(3).Substring(0, 10))
                        stuReg.Hora = campos(3).Substring(11, 8)

                        ' Direction 1 is entry and 2 is exit. Any other value keeps the generic
                        ' Registro type set at creation.
                        Select Case campos(4)
                            Case 1
                                stuReg.TipoRegistro = TiposRegistroAcesso.Entrada

                            Case 2
                                stuReg.TipoRegistro = TiposRegistroAcesso.Saida

                        End Select

                        '   O campo número do relógio usado pelo aplicativo ORG
                        '   É o código do periférico que gerou o registro
                        If tam_campos < 7 OrElse (CByte(campos(6)) = 0) Then
                            stuReg.TipoPeriferico = TiposPerifericos.NaoInformado

                        ElseIf (CByte(campos(6)) = 1) Or (CByte(campos(6)) = 6) Then
                            '   Registro veio do periférico 1

                            If cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.CodigoDeBarras Or cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.BarrasMifare Or
                               cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.BarrasWiegandEMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Barras
                            ElseIf cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.Mifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Mifare
                            ElseIf cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.AbatrackII Or cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.ProximidadeEBarras Or
                                   cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.Wiegand Or cfgREL.Leitor1.Configuracao = ConfiguracoesLeitores.WigandMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Proximidade
                            End If

                        ElseIf (CByte(campos(6)) = 2) Or (CByte(campos(6)) = 7) Then
                            '   Registro veio do periférico 2

                            If cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.CodigoDeBarras Or cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.BarrasMifare Or
                               cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.BarrasWiegandEMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Barras
                            ElseIf cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.Mifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Mifare
                            ElseIf cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.AbatrackII Or cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.ProximidadeEBarras Or
                                   cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.Wiegand Or cfgREL.Leitor2.Configuracao = ConfiguracoesLeitores.WigandMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Proximidade
                            End If

                        ElseIf (CByte(campos(6)) = 10) Then
                            '   Registro veio do periférico 5

                            If cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.CodigoDeBarras Or cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.BarrasMifare Or
                               cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.BarrasWiegandEMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Barras
                            ElseIf cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.Mifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Mifare
                            ElseIf cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.AbatrackII Or cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.ProximidadeEBarras Or
                                   cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.Wiegand Or cfgREL.Leitor5.Configuracao = ConfiguracoesLeitores.WigandMifare Then
                                stuReg.TipoPeriferico = TiposPerifericos.Proximidade
                            End If

                        ElseIf (CByte(campos(6)) = 4) Then
                            stuReg.TipoPeriferico = TiposPerifericos.Teclado

                        ElseIf (CByte(campos(6)) = 3) Or (CByte(campos(6)) = 5) Or (CByte(campos(6)) = 8) Then
                            stuReg.TipoPeriferico = TiposPerifericos.Biometria

                        Else
                            stuReg.TipoPeriferico = TiposPerifericos.Outros
                        End If

                        _registrosOffline.Add(stuReg)

                        ' The record index is written into indice_inicial, so after the loop it
                        ' holds the last parsed index. An unparsable index sets it to 0, and that
                        ' record is stored but not acknowledged.
                        If Long.TryParse(campos(0), indice_inicial) Then
                            id_off.Add(indice_inicial)
                        End If
                    End If

                End If
            Next

        Catch ex As Exception
            retResp.ErroComunicacao = True
            retResp.MensagemErro = Traducao.TraduzPalavra("Houve um erro inesperado", False, False) & " " & ex.Message

            Return retResp
        End Try

        ' Acknowledgement is sent only for models other than ARGOS and PRIMMESF, and only when
        ' some index was collected. Its result is not checked.
        If Not (cfgREL.Modelo = TiposModelo.ARGOS) And (id_off.Count <> 0) AndAlso (cfgREL.Modelo <> TiposModelo.PRIMMESF) Then
            ResponderLeituraOffline(id_off)
        End If

        Return retResp
    End Function

    ''' <summary>
    ''' Builds the acknowledgement "&lt;count&gt;+&lt;id&gt;]&lt;id&gt;…". For ids 5, 6 and 7 that
    ''' is "3+5]6]7".
    ''' </summary>
    Private Function ResponderLeituraOffline(ByVal listaRegistrosColetados As List(Of Long)) As stuRESPOSTA_OFFLINE
        Dim sb As New StringBuilder
        Dim dadosRec As New sDadosLeitura

        sb.Append(listaRegistrosColetados.Count)
        sb.Append("+"c)

        For Each i As Long In listaRegistrosColetados
            sb.Append(i.ToString)
            sb.Append("]"c)
        Next

        ' Drops the separator left after the last id. An empty list gives "0+", whose last
        ' character is "+", so nothing is removed.
        If sb.ToString(sb.Length - 1, 1) = "]" Then
            sb.Remove(sb.Length - 1, 1)
        End If

        Dim st As stuEQUIPAMENTO

        Return EnviaComandoPadrao(st, sb.ToString(), PC_CMD_ENVIAR_REGISTROS_COLETADOS, dadosRec, False, PC_ERRO_VAZIO)
    End Function

#Region " COMUNICAÇÃO "

    ''' <summary>
    ''' Opens the channel chosen by the global communication type and waits until IsConnected turns
    ''' True, a timeout passes or the operation is cancelled.
    ''' </summary>
    Public Function Conectar(ByVal dadosEquipamento As stuEQUIPAMENTO) As ResultadoConectar
        'Caso algum modelo Henry (PrimmeS / PrimmePortaria / PrimmeAcesso Argos) for usar a porta serial, este tempo e necessario ja que o 
        'ComunicaConfigs.vb nao esta sendo usado, visto que ele se aplica apenas para a comunicação TCP/IP; GPRS não está incluso
        'em tal condição
        If modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS Then
            'Espera de 5 segundos para iniciar a conexão, visto que a operação Desconectar() leva 5 segundos para ser concluída
            System.Threading.Thread.Sleep(5000)
        End If

        ' The IP address comes from the global configuration, while the TCP port comes from the
        ' equipment's own configuration file.
        Dim myResultado As Boolean = False

        Dim dados As sDadosConfigs = RetornaConfigArquivo(dadosEquipamento.Config)

        myREMOTE_IP = modPRINCIPAL.Configs.IP
        myREMOTE_PORT = dados.PortaTCP

        ' Clears any earlier cancellation so the wait loop below is not cut short at once.
        Me._op_cancelada = False

        '   Caso estiver salvando em um  arquivo intermediário
        If _salvarEmArquivo Then
            Me.myWRITER = New StreamWriter(Me._caminhoArquivo, False, System.Text.Encoding.GetEncoding(1252))
            Me.IsConnected = True

            Return ResultadoConectar.OK
        End If

        ' The IP is required except under GPRS, where the device connects to this side. A port of
        ' 0 is always rejected.
        If (modPRINCIPAL.Configs.TipoComu <> TiposComunicacao.GPRS) AndAlso (myREMOTE_IP.Trim.Length = 0) Then
            Return ResultadoConectar.IPNaoInformado
        End If

        If myREMOTE_PORT = 0 Then
            Return ResultadoConectar.PortaNaoInformada
        End If

        Me.IsConnected = False

        ' Under GPRS it listens on every local address at the configured port. Any earlier
        ' listener is torn down first, and that teardown adds its own 5 second pause.
        If modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS Then
            If myLISTENER IsNot Nothing Then
                Me.Desconectar()
            End If

            myLISTENER = New System.Net.Sockets.TcpListener(System.Net.IPAddress.Any, myREMOTE_PORT)
        Else
            ' Unless ICMP is disabled in the configuration, a failed ping ends the attempt before
            ' any socket is opened.
            If Not dados.DesativarICMP AndAlso Not FazPing(modPRINCIPAL.Configs.IP, PING_N_VEZES, PING_TIMEOUT) Then
                Return ResultadoConectar.FalhaAoConectar
            End If

            If myCLIENT IsNot Nothing Then
                Me.Desconectar()
            End If

            myCLIENT = New System.Net.Sockets.TcpClient
        End If

        Try
            ' Both paths start asynchronously with SocketAccepted as the callback. The method
            ' itself never sets IsConnected to True here, so the loop below depends on it being
            ' set elsewhere.
            If modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS Then
                myLISTENER.Start()
                myLISTENER.BeginAcceptTcpClient(AddressOf Me.SocketAccepted, Nothing)
            Else
                myCLIENT.BeginConnect(myREMOTE_IP, myREMOTE_PORT, AddressOf Me.SocketAccepted, Nothing)
            End If

            Dim inicio As DateTime = Now

            ' Polls every 50 ms. The limit is 300 seconds under GPRS, otherwise myTIMEOUT seconds,
            ' and cancellation stops the wait early.
            Do While Not Me.IsConnected
                System.Threading.Thread.Sleep(50)

                Dim tempoGasto As TimeSpan = Now.Subtract(inicio)

                If tempoGasto.TotalSeconds >= If(modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS, 300, Me.myTIMEOUT) OrElse Me._op_cancelada Then
                    Exit Do
                End If
            Loop

            If Me.IsConnected Then
                myResultado = True
            End If

            ' The stream is taken only when a client object exists. Timeouts are in milliseconds:
            ' with myTIMEOUT = 10, reads wait 30000 and writes 10000. GetStream on an unconnected
            ' client throws, which is reported as a connection failure.
            If myCLIENT IsNot Nothing Then
                mySTREAM = myCLIENT.GetStream
                mySTREAM.ReadTimeout = CInt(Me.myTIMEOUT * 1000 * 3)
                mySTREAM.WriteTimeout = CInt(Me.myTIMEOUT * 1000)
            End If
        Catch ex As Exception
            myResultado = False
        End Try

        If myResultado Then
            Return ResultadoConectar.OK
        Else
            Return ResultadoConectar.FalhaAoConectar
        End If
    End Function

    ''' <summary>
    ''' Closes, in this order, the file writer, stream, client and listener, then clears every
    ''' reference and IsConnected so the next Conectar starts from scratch.
    ''' </summary>
    Private Sub Desconectar()
        Try
            If (myWRITER IsNot Nothing) Then
                myWRITER.Close()
                myWRITER.Dispose()
            End If

            If (mySTREAM IsNot Nothing) Then
                mySTREAM.Close()
                mySTREAM.Dispose()
            End If

            If (myCLIENT IsNot Nothing) Then
                myCLIENT.Close()
            End If

            If (myLISTENER IsNot Nothing) Then
                myLISTENER.Stop()

                ' After a GPRS listener stops it waits 5 seconds; Conectar waits the same time
                ' before a GPRS connection.
                If modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS Then
                    'Espera de 5 segundos para finalizar a conexão, este tempo é bastante para que o modem GPRS tenha como
                    'realizar as operações, caso haja mais lógica de command AT para o modem, avalia-se outro procedimento
                    System.Threading.Thread.Sleep(5000)
                End If
            End If

            myWRITER = Nothing
            mySTREAM = Nothing
            myCLIENT = Nothing
            myLISTENER = Nothing

            Me.IsConnected = False
        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Sends the list-clearing body under the given command code to an empty equipment structure,
    ''' without reconnecting and with no retry.
    ''' </summary>
    Private Function LimparLista(ByVal comando As String) As stuRESPOSTA_OFFLINE
        Dim ComandoEnviar As String
        Dim buf As New sDadosLeitura

        ' The body is fixed. comando supplies the command code.
        ComandoEnviar = "1+L"

        Return EnviaComandoPadrao(New stuEQUIPAMENTO, ComandoEnviar, comando, buf, False, PC_ERRO_VAZIO)

    End Function

    'Efetua envio dos Dados
    Private Function EnviaPessoas(ByVal pessoas() As sDadosUsuario) As stuRESPOSTA_OFFLINE
        ' Builds "<count>+" followed by one entry per person, with entries separated by "]". In
        ' file mode an extra "1+" comes first.
        Dim sb As New StringBuilder
        Dim ret As New stuRESPOSTA_OFFLINE
        Dim dadosRec As New sDadosLeitura

        With sb
            .Length = 0

            If _salvarEmArquivo Then
                .Append(1)
                .Append("+")
            End If

            .Append(pessoas.Length)
            .Append("+")

            For i As Integer = 0 To pessoas.Length - 1
                ' A non-zero index counts as True, so the separator goes before every entry except
                ' the first.
                If i Then
                    .Append("]")
                End If

                ' Action letter I, A or E. A person with any other action gets no letter, and the
                ' entry starts directly with the index.
                If pessoas(i).Acao = TiposAcaoUsuario.Inclusao Then
                    .Append("I[")
                ElseIf pessoas(i).Acao = TiposAcaoUsuario.Alteracao Then
                    .Append("A[")
                ElseIf pessoas(i).Acao = TiposAcaoUsuario.Exclusao Then
                    .Append("E[")
                End If

                .Append(pessoas(i).Indice)
                .Append("[")
                ' Entry layout: action[index[name without accents[[count[references, with an empty
                ' field between name and count. For an inclusion of index 7 named JOSE with one
                ' reference 123 it gives "I[7[JOSE[[1[123".
                .Append(Tira_Acentos(pessoas(i).Nome))

                .Append("[")

                .Append("[")
                ' On PRIMMESF the reference count is always 1 and the reference is the person's
                ' own index, whatever references the person carries.
                If ModeloEquipamento = TiposModelo.PRIMMESF Then
                    .Append(1)
                Else
                    .Append(pessoas(i).QuantReferencias)
                End If

                .Append("[")
                If ModeloEquipamento = TiposModelo.PRIMMESF Then
                    .Append(pessoas(i).Indice)
                Else
                    .Append(pessoas(i).Referencias)
                End If
            Next
        End With

        ' Same three-attempt retry as the status query, with a fresh buffer and a wait after each
        ' failure. Only the final reply is examined.
        For tentativa As Integer = 0 To 2
            ret = EnviaComandoPadrao(New stuEQUIPAMENTO, sb.ToString(), PC_CMD_ENVIAR_USUARIO, dadosRec, False, PC_ERRO_VAZIO)

            'Algum Erro de Comunicação Houve
            If Me._op_cancelada OrElse Not ret.ErroComunicacao Then
                Exit For
            Else
                dadosRec = New sDadosLeitura
                EsperaTentativaComunicacao()
            End If
        Next

        If Not ret.ErroComunicacao Then
            ret = ProcessaRetornoDeLista(dadosRec.BufferComu, pessoas)
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Checks the device's reply to a person list and names, through their Notificacao text, the
    ''' people the device reports as not accepted.
    ''' </summary>
    Private Function ProcessaRetornoDeLista(ByRef buffer() As Byte, ByVal pessoas() As sDadosUsuario) As stuRESPOSTA_OFFLINE
        Dim inicio As Integer
        Dim ret As New stuRESPOSTA_OFFLINE

        ' In file mode no reply exists, so the list counts as accepted.
        If _salvarEmArquivo Then
            ret.ErroComunicacao = False

            Return ret
        End If

        '   Localiza o início da resposta da lista
        For i As Integer = 0 To buffer.Length - 1
            If buffer(i) = PC_SEPARADOR_BYTE Then
                inicio = i + 1

                Exit For
            End If
        Next

        Dim sb As New StringBuilder

        ' Reading stops at the next separator or before the last two bytes, whichever comes first.
        For i As Integer = inicio To buffer.Length - 3
            If buffer(i) = PC_SEPARADOR_BYTE Then
                Exit For
            End If

            sb.Append(Chr(buffer(i)))
        Next

        Dim resp As List(Of String)
        ' Entries are split on "]" when present, otherwise on "[", so a single-entry answer in
        ' either form is handled.
        If sb.ToString.Contains("]") Then
            resp = New List(Of String)(sb.ToString().Split("]"))
        Else
            resp = New List(Of String)(sb.ToString().Split("["))
        End If

        ' Every entry other than "0" is a failure. An empty reply splits into a single empty
        ' entry, so it also counts as a failure, but it lists no names because the empty entry
        ' is treated as already listed.
        If resp.Exists(Function(x) x <> "0") Then
            ret.ErroComunicacao = True
            '   Houve erro
            ret.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.DadosRecebidosForamInsuficientes) & ". " & _
                Traducao.TraduzPalavra("Pessoas não enviadas", False, False) & ": "

            Dim aux As Integer = 0
            Dim auxStr As String = ""
            Dim indicesVistos As New List(Of String) From {""}

            ' Each non-zero entry is read as a one-based position in pessoas, and a repeated entry
            ' is listed once. With three people and the answer "0]2]2", only the second person's
            ' Notificacao is appended.
            resp.ForEach(Sub(i)
                             ' aux counts the names already appended, so no more names than there
                             ' are people are listed.
                             If aux < pessoas.Length Then
                                 'Alterado para somar 1 e mostrar o id do acesso que deu erro
                                 If i <> "0" AndAlso (Not indicesVistos.Contains(i)) Then
                                     indicesVistos.Add(i)
                                     If aux = 0 Then
                                         auxStr = pessoas(CInt(i) - 1).Notificacao
                                         aux = aux + 1
                                     ElseIf aux <= pessoas.Length - 1 Then
                                         auxStr = auxStr + ", " + pessoas(CInt(i) - 1).Notificacao
                                         aux = aux + 1
                                     End If
                                 End If
                             End If
                         End Sub
                )

            ' The names are appended after the error prefix. When only empty entries caused the
            ' failure, the prefix ends with nothing after it.
            ret.MensagemErro = ret.MensagemErro + auxStr

        End If

        Return ret
    End Function

End Class
