' Keeps a background polling session with one time-clock device and turns its punch records into
' RecebeuEvento events, and also wraps a Comunicacao8x session that reuses the same transport
' stream. The constructor reads the device settings and picks a transport, and IniciarOnline
' starts MonitorarOnline on its own thread. That thread connects, authenticates when the device is
' encrypted, reads unsolicited "EV" packets, checks the link, and catches up on records stored
' since the last saved NSR. Every request goes through EnviarComandoPadrao, which frames,
' optionally encrypts, retries and absorbs event packets that arrive in place of a reply. The
' devePararOnline, devePausarOnline and onlinePausado flags coordinate the caller's thread with
' the polling thread. The session's Conectar pauses polling before handing over the stream, and
' only ContinuarOnline resumes it.
Namespace HenryPrismaPrimme
    Public Class HenryPrismaPrimmeOnline
        Implements EquipamentoOnline

        ''' <summary>
        ''' Passed with every raised event and used to select this device's settings file.
        ''' </summary>
        Private codigoEquipamento As String
        Private arquivoConfiguracoes As HenryPrismaPrimmeArquivoConfiguracoes
        Private interfaceComunicacao As Ponto4Online.Comunicacao.InterfaceComunicacao
        Private protocoloComunicacao As HenryPrismaPrimmeProtocolo
        ''' <summary>
        ''' equipamentoCriptografado is fixed at construction and decides whether to authenticate
        ''' and which delimiter splits event packets; criptografar is true only after authentication
        ''' succeeds on the current connection and decides whether frames are encrypted and
        ''' decrypted.
        ''' </summary>
        Private equipamentoCriptografado As Boolean
        Private criptografar As Boolean

        ''' <summary>
        ''' Shared between the caller's thread and the polling thread: PausarOnline sets
        ''' devePausarOnline, MonitorarOnline answers by setting onlinePausado, and
        ''' deveTestarRegistrosOffline is set on each new connection and cleared once a catch-up
        ''' finishes without a pause.
        ''' </summary>
        Private onlinePausado As Boolean
        Private deveTestarRegistrosOffline As Boolean
        Private devePausarOnline As Boolean
        Private devePararOnline As Boolean
        Private threadOnline As Threading.Thread

        ''' <summary>
        ''' These timestamps throttle the health checks: a ping at most every 3 seconds, and a
        ''' status command after more than a minute without received data. Both start at DateTime's
        ''' default value, so the first check runs at once.
        ''' </summary>
        Private dataHoraUltimoPing As DateTime
        Private dataHoraUltimaComunicacao As DateTime

        ''' <summary>
        ''' Code page 1252 turns device bytes into strings and command codes; only the key-exchange
        ''' reply is decoded as UTF-8 instead.
        ''' </summary>
        Private ANSI As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        ''' <summary>
        ''' Each event is raised on a new background thread, so handlers run alongside polling and
        ''' alongside each other, with no guaranteed delivery order.
        ''' </summary>
        Public Event RecebeuEvento(ByVal codigoEquipamento As String, ByVal linhaAfd As String) Implements EquipamentoOnline.RecebeuEvento
        Public Event MudouEstadoConexao(ByVal codigoEquipamento As String, ByVal estaConectado As Boolean) Implements EquipamentoOnline.MudouEstadoConexao
        Public Event GerouException(ByVal codigoEquipamento As String, ByVal excecao As Exception) Implements EquipamentoOnline.GerouException

        ''' <summary>
        ''' Exposes the transport's stream so the session region can drive the device over the same
        ''' connection.
        ''' </summary>
        Public ReadOnly Property Stream As System.IO.Stream Implements EquipamentoOnline.Stream
            Get
                Return interfaceComunicacao.Stream
            End Get
        End Property

        Public ReadOnly Property Conectado As Boolean Implements EquipamentoOnline.Conectado
            Get
                Return interfaceComunicacao.Conectado
            End Get
        End Property

        ''' <summary>
        ''' The settings object must exist before RetornaInterfaceComunicacao reads from it; no
        ''' connection is opened here.
        ''' </summary>
        Public Sub New(ByVal codigoEquipamento As String, ByVal caminhoRaizAplicacao As String, ByVal usaCriptografia As Boolean)
            Me.codigoEquipamento = codigoEquipamento
            equipamentoCriptografado = usaCriptografia

            arquivoConfiguracoes = New HenryPrismaPrimmeArquivoConfiguracoes(caminhoRaizAplicacao, codigoEquipamento)
            interfaceComunicacao = RetornaInterfaceComunicacao()

            protocoloComunicacao = New HenryPrismaPrimmeProtocolo()
        End Sub


        '-----------------Métodos Online-----------------


        Public Sub IniciarOnline() Implements EquipamentoOnline.IniciarOnline
            ' A second call while a thread exists does nothing; PararOnline clears the field so
            ' polling can be started again.
            If threadOnline IsNot Nothing Then Return

            ' Reset so that a restart after PararOnline doesn't leave the new loop at once.
            devePararOnline = False
            threadOnline = New Threading.Thread(AddressOf MonitorarOnline)
            ' A background thread doesn't keep the process alive on exit.
            threadOnline.IsBackground = True
            threadOnline.Start()
        End Sub

        Public Sub PararOnline() Implements EquipamentoOnline.PararOnline
            ' The GPRS transport is asked to cancel its synchronization before the stop flag is
            ' set and the thread is joined.
            If TypeOf (interfaceComunicacao) Is Ponto4Online.Comunicacao.ComunicacaoGSMGPRS Then
                CType(interfaceComunicacao, Ponto4Online.Comunicacao.ComunicacaoGSMGPRS).CancelarSincronia()
            End If

            devePararOnline = True

            If threadOnline IsNot Nothing AndAlso threadOnline.IsAlive Then
                ' Waits up to 3000 ms for the loop to see the flag, since a pass may be blocked in
                ' device I/O, and aborts the thread if it hasn't ended.
                If Not threadOnline.Join(3000) Then
                    threadOnline.Abort()
                End If
            End If

            threadOnline = Nothing
        End Sub


        '-----------------Métodos privados Online-----------------


        Private Function RetornaInterfaceComunicacao() As Ponto4Online.Comunicacao.InterfaceComunicacao
            ' Settings come back as strings; a missing or non-numeric port leaves portaTcp at 0
            ' through TryParse.
            Dim ipEquipamento As String = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_IP_EQUIPAMENTO)
            Dim portaTcp As Integer
            Integer.TryParse(arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_PORTA_TCP), portaTcp)

            ' Only the exact text "True" disables ICMP, since Equals is case-sensitive.
            Dim desativarIcmp As Boolean = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_DESATIVAR_ICMP).Equals("True")

            ' The setting strings are converted implicitly to the enum types.
            Dim TipoComunicacao As HenryPrismaPrimmeArquivoConfiguracoes.TipoComunicacao = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_TIPO_COMUNICACAO)
            Dim ModoTcp As HenryPrismaPrimmeArquivoConfiguracoes.ModoTcp = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_MODO_TCP)

            ' Either GPRS or TCP client mode selects the GSM/GPRS transport, built from the port
            ' alone; any other combination builds a TCP/IP transport from the device IP, port and
            ' ICMP option.
            If (TipoComunicacao = HenryPrismaPrimmeArquivoConfiguracoes.TipoComunicacao.GPRS OrElse ModoTcp = HenryPrismaPrimmeArquivoConfiguracoes.ModoTcp.Cliente) Then
                Return New Ponto4Online.Comunicacao.ComunicacaoGSMGPRS(portaTcp)
            Else
                Return New Ponto4Online.Comunicacao.ComunicacaoTcpIp(ipEquipamento, portaTcp, desativarIcmp)
            End If
        End Function

        ''' <summary>
        ''' Each pass sleeps 100 ms, then connects if needed, reads events, checks the link and
        ''' catches up on records, until devePararOnline is set.
        ''' </summary>
        Private Sub MonitorarOnline()
            Dim conectou As Boolean = False
            Dim conectouAnterior As Boolean = False
            Dim buffer As String = ""

            Do While (Not devePararOnline)
                Try
                    System.Threading.Thread.Sleep(100)

                    ' While paused, the pass acknowledges and skips all traffic without
                    ' disconnecting; conectou keeps its value, so resuming doesn't reconnect.
                    If (devePausarOnline) Then
                        onlinePausado = True
                        Continue Do
                    End If

                    If (Not conectou) Then
                        ' Cleared so the connect and key-exchange packets go out unencrypted; it
                        ' turns on only once authentication succeeds.
                        criptografar = False

                        If (interfaceComunicacao.Conectar) Then
                            If (equipamentoCriptografado) Then
                                ' If authentication fails, conectou stays False and the next pass
                                ' calls Conectar again.
                                If (FazerAutenticacaoHexa()) Then
                                    criptografar = True
                                    conectou = True
                                    ' Every successful connection or reconnection triggers a
                                    ' catch-up of records stored while offline.
                                    deveTestarRegistrosOffline = True
                                End If
                            Else
                                conectou = True
                                deveTestarRegistrosOffline = True
                            End If
                        End If
                    End If

                    ' Pending events are read before the ping and status checks, and a failed
                    ' check drops conectou so the next pass reconnects.
                    If (conectou) Then
                        VerificarEventoOnline()
                    End If

                    If (conectou) Then
                        conectou = TestarConexao()
                    End If

                    If (conectou) Then
                        conectou = TestarComandoSimples()
                    End If

                    ' The state event fires only on a change, so repeated failed attempts from the
                    ' start raise nothing.
                    If (conectouAnterior <> conectou) Then
                        DispararMudouEstadoConexao(conectou)
                        conectouAnterior = conectou
                    End If

                    ' The flag outlives a pause and is cleared only by a finished catch-up, so an
                    ' interrupted catch-up runs again on a later pass.
                    If (deveTestarRegistrosOffline) Then
                        TestarRegistrosOffline()
                    End If
                Catch ex As Exception
                    ' The exception is reported and the loop goes on with conectou unchanged.
                    DispararGerouException(ex)
                End Try
            Loop

            ' After the loop ends, the transport is closed, and a disconnection is reported only
            ' if the last pass saw the link up.
            interfaceComunicacao.Desconectar()

            If (conectou) Then
                DispararMudouEstadoConexao(False)
            End If
        End Sub

        Private Sub VerificarEventoOnline()
            Dim buffer() As Byte = Nothing

            ' Receiving data counts as communication, which postpones the one-minute status check
            ' in TestarComandoSimples.
            If (interfaceComunicacao.TemDados()) Then
                dataHoraUltimaComunicacao = Now

                If (ReceberDados(buffer)) Then
                    buffer = protocoloComunicacao.LimparBufferResposta(buffer)

                    Dim resposta() As String

                    ' Plain packets are split on "]" and encrypted ones on "[", so a packet read
                    ' as "EV]..." gives "EV" in resposta(0) and the AFD line in resposta(1).
                    If (Not equipamentoCriptografado) Then
                        resposta = ANSI.GetString(buffer).Split("]")
                    Else
                        resposta = ANSI.GetString(buffer).Split("[")
                    End If

                    If (resposta(0) = "EV") Then
                        Dim linhaAfd As String = resposta(1).Replace(vbCr, "").Replace(vbLf, "")

                        If (EhLinhaAfdRegistroPonto(linhaAfd)) Then
                            ' The first 9 characters are the NSR, and CInt drops the leading
                            ' zeros, so "000000123" is stored as "123". It is saved before the
                            ' event is raised, so the next catch-up starts after it.
                            arquivoConfiguracoes.SalvarConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_ULTIMO_NSR, CInt(linhaAfd.Substring(0, 9)).ToString())
                            DispararRecebeuEvento(linhaAfd)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Parses like VerificarEventoOnline, but reports whether the packet was a punch event;
        ''' EnviarComandoPadrao uses it when a reply carries another command code.
        ''' </summary>
        Private Function ValidarEventoOnline(ByVal buffer() As Byte) As Boolean
            buffer = protocoloComunicacao.LimparBufferResposta(buffer)

            Dim resposta() As String

            If (Not equipamentoCriptografado) Then
                resposta = ANSI.GetString(buffer).Split("]")
            Else
                resposta = ANSI.GetString(buffer).Split("[")
            End If

            If (resposta(0) = "EV") Then
                Dim linhaAfd As String = resposta(1).Replace(vbCr, "").Replace(vbLf, "")

                If (EhLinhaAfdRegistroPonto(linhaAfd)) Then
                    arquivoConfiguracoes.SalvarConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_ULTIMO_NSR, CInt(linhaAfd.Substring(0, 9)).ToString())
                    DispararRecebeuEvento(linhaAfd)
                    Return True
                End If
            End If

            Return False
        End Function

        Private Sub TestarRegistrosOffline()
            Dim nsr As Integer
            ' An empty or non-numeric stored NSR leaves nsr at 0, so the first request asks for
            ' NSR 1.
            Integer.TryParse(arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_ULTIMO_NSR), nsr)

            Do
                ' A stop or pause request ends the catch-up between packets.
                If devePararOnline OrElse devePausarOnline Then
                    Exit Do
                End If

                ' ReceberRegistros sets nsr to the last NSR in each packet, so this increment
                ' asks for the next one. If UltimoNSR is 100 and the packet brings 101 to 150, the
                ' next request starts at 151. When that finds nothing, the decrement below stores
                ' 150 again.
                nsr += 1
            Loop While ReceberRegistros(nsr, interfaceComunicacao.QuantidadeRegistrosPorPacote)

            ' When paused, the flag stays set so the catch-up resumes after ContinuarOnline.
            If Not devePausarOnline Then
                deveTestarRegistrosOffline = False
            End If

            nsr -= 1

            arquivoConfiguracoes.SalvarConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_ULTIMO_NSR, nsr.ToString())
        End Sub

        Private Function TestarConexao() As Boolean
            ' Under 3 seconds since the last ping, this returns True without touching the device.
            ' The timestamp is set before the ping is sent.
            If (Now - dataHoraUltimoPing).TotalSeconds > 3 Then
                dataHoraUltimoPing = Now
                If (Not interfaceComunicacao.TestarConexao()) Then
                    Return False
                End If
            End If

            Return True
        End Function

        Private Function TestarComandoSimples() As Boolean
            Dim valorStatus As String = ""

            ' After more than a minute without received data, a query for the total record count
            ' is sent; its value is ignored, and only whether the exchange succeeded counts.
            If (Now - dataHoraUltimaComunicacao).TotalMinutes > 1 Then
                dataHoraUltimaComunicacao = Now

                If (Not ReceberStatusInterno(HenryPrismaPrimmeProtocolo.TiposStatus.QuantidadeRegistrosTotais, valorStatus)) Then
                    Return False
                End If
            End If

            Return True
        End Function

        Private Sub DispararRecebeuEvento(ByVal linhaAfd As String)
            ' The lambda captures codigoEquipamento and linhaAfd, so the handler gets this call's
            ' values even though it runs later on its own thread.
            Dim tAux As New Threading.Thread(Sub() RaiseEvent RecebeuEvento(codigoEquipamento, linhaAfd))
            tAux.IsBackground = True
            tAux.Start()
        End Sub

        Private Sub DispararMudouEstadoConexao(ByVal estaConectado As Boolean)
            Dim tAux As New Threading.Thread(Sub() RaiseEvent MudouEstadoConexao(codigoEquipamento, estaConectado))
            tAux.IsBackground = True
            tAux.Start()
        End Sub

        Private Sub DispararGerouException(ByVal excecao As Exception)
            Dim tAux As New Threading.Thread(Sub() RaiseEvent GerouException(codigoEquipamento, excecao))
            tAux.IsBackground = True
            tAux.Start()
        End Sub


        '-----------------Métodos privados Online----------------


        Private Function ReceberRegistros(ByRef nsr As Integer, _
                                          ByVal quantidadeReceber As Integer) As Boolean
            Dim buffer As String = ""
            Dim bufferRecebido() As Byte = Nothing
            Dim strRecebido As String
            Dim achou As Boolean = False

            buffer = protocoloComunicacao.RetornarDadosBufferReceberRegistros(nsr, quantidadeReceber)

            If (Not EnviarComandoPadrao("RR", buffer, bufferRecebido)) Then Return False

            strRecebido = ANSI.GetString(bufferRecebido)
            ' Drops everything up to the first "]"; with no "]", IndexOf gives -1, so the whole
            ' string is kept.
            strRecebido = strRecebido.Substring(strRecebido.IndexOf("]") + 1)

            Dim linhas() As String = strRecebido.Split(vbCrLf)

            For Each linha As String In linhas
                ' Any LF left on a line by the split is removed, and blank entries are skipped.
                linha = linha.Replace(vbLf, "")

                If (String.IsNullOrEmpty(linha)) Then
                    Continue For
                End If

                achou = True

                nsr = CInt(linha.Substring(0, 9))

                If (EhLinhaAfdRegistroPonto(linha)) Then
                    DispararRecebeuEvento(linha)
                End If
            Next

            Return achou
        End Function

        Private Function EhLinhaAfdRegistroPonto(ByVal linha As String) As Boolean
            ' A punch line is longer than 10 characters with "3" as its tenth character, right
            ' after the 9-digit NSR; a line of exactly 10 characters is rejected.
            Return linha.Length > 10 AndAlso linha.Substring(9, 1) = "3"
        End Function

        Private Function ReceberStatusInterno(ByVal status As HenryPrismaPrimmeProtocolo.TiposStatus, _
                                              ByRef valor As String) As Boolean
            Dim buffer As String = ""
            Dim bufferRecebido() As Byte = Nothing

            buffer = protocoloComunicacao.RetornarDadosBufferReceberStatus(status)

            valor = String.Empty

            ' Up to three requests; a reply whose code before "]" differs from the sent request
            ' buffer is discarded, and the request is sent again.
            For i As Integer = 1 To 3
                If (Not EnviarComandoPadrao("RQ", buffer, bufferRecebido)) Then
                    Return False
                End If

                Dim resposta() As String = ANSI.GetString(bufferRecebido).Split("]")
                Dim codigo As String = resposta(0)

                If (codigo <> buffer) Then
                    Continue For
                End If

                valor = resposta(1)
                Return True
            Next

            Return True
        End Function

        Private Function EnviarComandoPadrao(ByVal comandoEnviar As String, _
                                             ByVal bufferEnviar As String, _
                                             ByRef bufferRecebido() As Byte) As Boolean
            ' Builds the framed packet from the command code and payload, and encrypts it only
            ' once authentication has set criptografar.
            Dim buffer() As Byte = protocoloComunicacao.MontaBufferPadrao(comandoEnviar, bufferEnviar)

            If (criptografar) Then
                buffer = protocoloComunicacao.CriptografarPacoteEnvio(buffer)
            End If

            Dim enviando As Boolean = True

            Do While (enviando)
                Dim comandoEnviado As Boolean = False
                Dim contador2 As Integer

                ' Up to three sends, each followed by up to three reads; a failed send skips
                ' straight to the next send.
                For i As Integer = 1 To 3
                    If (Not interfaceComunicacao.EnviarDados(buffer)) Then
                        Continue For
                    End If

                    For contador2 = 1 To 3
                        If (ReceberDados(bufferRecebido)) Then
                            comandoEnviado = True
                            Exit For
                        End If
                    Next

                    If (comandoEnviado) Then
                        Exit For
                    End If
                Next

                ' ConferirRetornoComunicacao decides whether the received frame is acceptable; a
                ' rejected frame fails the whole command.
                If (Not protocoloComunicacao.ConferirRetornoComunicacao(bufferRecebido)) Then
                    Return False
                End If

                ' The command code sits from byte 3 of the frame, so "RR" is compared with bytes 3
                ' and 4. A different code is taken as an unsolicited event; a punch event is
                ' delivered and the command is sent again, and anything else fails.
                If (ANSI.GetString(bufferRecebido, 3, comandoEnviar.Length) <> comandoEnviar) Then
                    If (Not ValidarEventoOnline(bufferRecebido)) Then
                        Return False
                    End If
                Else
                    enviando = False
                End If
            Loop

            ' Callers get the cleaned buffer, so they parse the reply content directly.
            bufferRecebido = protocoloComunicacao.LimparBufferResposta(bufferRecebido)

            Return True
        End Function

        Private Function ReceberDados(ByRef dados() As Byte) As Boolean
            Dim buffer() As Byte

            Try
                ' Reads a 3-byte header first; bytes 1 and 2 hold a little-endian length.
                buffer = New Byte(2) {}

                If (Not interfaceComunicacao.ReceberDados(buffer, buffer.Length)) Then
                    Return False
                End If

                ' The frame size is that length plus 2, so header bytes 1 and 2 of 0x10 and 0x00
                ' give 16 + 2 = 18 bytes to read next.
                Dim bytesReceber As Integer = buffer(1) + (buffer(2) * 256) + 2

                If (bytesReceber = 0) Then
                    Return False
                End If

                If (interfaceComunicacao.ReceberDados(dados, bytesReceber)) Then
                    If (criptografar) Then
                        ' Once authenticated, each received frame is decrypted before the caller
                        ' sees it.
                        dados = protocoloComunicacao.AesDescriptografar(dados)
                    End If
                Else
                    Return False
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Método que informa que deve pausar o útimo online e espera ele realmente fica liberado para continuar
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub PausarOnline() Implements EquipamentoOnline.PausarOnline
            ' Returns after MonitorarOnline has seen the flag, or at once when no polling thread is
            ' running (before IniciarOnline or after PararOnline).
            devePausarOnline = True

            ' onlinePausado is set only at the start of a polling pass, so this wait also lets any
            ' exchange in progress finish first.
            Do While (Not onlinePausado) AndAlso threadOnline IsNot Nothing
                ' Espera o sistema pausar o online para liberar a comunicação
                System.Threading.Thread.Sleep(100)
            Loop
        End Sub

        ''' <summary>
        ''' Both flags are cleared, so the next PausarOnline waits for a fresh acknowledgement from
        ''' the polling thread.
        ''' </summary>
        Public Sub ContinuarOnline() Implements EquipamentoOnline.ContinuarOnline
            devePausarOnline = False
            onlinePausado = False
        End Sub

        ''' <summary>
        ''' Two phases, each tried up to five times: fetch the device's public key, then send the
        ''' credentials with it. The second phase runs only if the first succeeds, and both run
        ''' unencrypted because criptografar is still False.
        ''' </summary>
        Private Function FazerAutenticacaoHexa() As Boolean
            Dim retorno As Boolean
            Dim Modulo() As Byte = Nothing
            Dim Expoente() As Byte = Nothing

            For contador As Integer = 1 To 5
                retorno = ReceberChavePublicaHexa(Modulo, Expoente)

                If (retorno) Then Exit For
            Next

            If (Not retorno) Then Return retorno

            For contador As Integer = 1 To 5
                retorno = EnviarChavePrivadaHexa(Modulo, Expoente)

                If (retorno) Then Exit For
            Next

            Return retorno
        End Function

        Private Function ReceberChavePublicaHexa(ByRef modulo() As Byte, ByRef expoente() As Byte) As Boolean
            Dim dado() As Byte = Nothing

            If (Not EnviarComandoPadrao("RA", String.Empty, dado)) Then Return False

            Try
                ' The reply is read as UTF-8 and split on "]" into the Base64 modulus and
                ' exponent; a missing part or invalid Base64 returns False.
                Dim resposta() As String = System.Text.Encoding.UTF8.GetString(dado).Split("]")
                modulo = Convert.FromBase64String(resposta(0))
                expoente = Convert.FromBase64String(resposta(1))
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Private Function EnviarChavePrivadaHexa(ByVal modulo() As Byte, ByVal expoente() As Byte) As Boolean
            Dim dado() As Byte = Nothing

            Dim Usuario As String = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_USUARIO)
            Dim SenhaUsuario As String = arquivoConfiguracoes.LerConfiguracao(HenryPrismaPrimmeArquivoConfiguracoes.CFG_SENHA_USUARIO)

            ' Success depends only on the "EA" exchange completing; the reply content in dado
            ' isn't inspected.
            If (Not EnviarComandoPadrao("EA", protocoloComunicacao.MontarBufferEnvioChavePrivada(Usuario, SenhaUsuario, modulo, expoente), dado)) Then Return False

            Return True
        End Function

#Region " Sessão "

        ''' <summary>
        ''' The Comunicacao8x session for the region below, whose events are forwarded by the Shared
        ''' handlers.
        ''' </summary>
        Private WithEvents m_comunicacao As Galnelia.Com8x.Comunicacao8x

        'dispara os eventos para o Sessão
        Private Shared Sub DispararMensagem(ByVal mensagem As String) Handles m_comunicacao.Mensagem
            ' Events are forwarded only when the current thread runs inside a WCF operation with a
            ' callback channel; otherwise they are dropped.
            Dim Contexto = System.ServiceModel.OperationContext.Current
            If Contexto Is Nothing Then Return
            Dim Callback = Contexto.GetCallbackChannel(Of IComunicacaoCallback)()
            Callback.Mensagem(mensagem)
        End Sub

        Private Shared Sub DispararFuncionarioNaoEncontrado(ByVal matricula As String) Handles m_comunicacao.FuncionarioNaoEncontrado
            Dim Contexto = System.ServiceModel.OperationContext.Current
            If Contexto Is Nothing Then Return
            Dim Callback = Contexto.GetCallbackChannel(Of IComunicacaoCallback)()
            Callback.FuncionarioNaoEncontrado(matricula)
        End Sub

        Private Shared Sub DispararSincronizou() Handles m_comunicacao.Sincronizou
            Dim Contexto = System.ServiceModel.OperationContext.Current
            If Contexto Is Nothing Then Return
            Dim Callback = Contexto.GetCallbackChannel(Of IComunicacaoCallback)()
            Callback.Sincronizou()
        End Sub

        Public Function Conectar(ByVal configuracao As String) As Galnelia.Com8x.Comunicacao8x.ResultadoConectar

            ' The configuration is split on "\"; entry 0 is unused and entries 1 to 11 fill the
            ' properties in order, so fewer than 12 parts throw when indexed.
            Dim configs = configuracao.Split("\")

            m_comunicacao = New Galnelia.Com8x.Comunicacao8x With {
                .IPRemoto = configs(1),
                .PortaRemota = Convert.ToUInt16(configs(2)),
                .DesativarICMP = Convert.ToBoolean(Convert.ToByte(configs(3))),
                .Modelo = CType(Convert.ToByte(configs(4)), Galnelia.Com8x.Comunicacao8x.ModeloEquipamento),
                .Usuario = configs(5),
                .SenhaUsuario = configs(6),
                .ModoComunicacaoTcp = CType(Convert.ToByte(configs(7)), Galnelia.Com8x.Comunicacao8x.ModoTcp),
                .IpServidor = configs(8),
                .TipoDeComunicacao = CType(Convert.ToByte(configs(9)), Galnelia.Com8x.Comunicacao8x.TipoComunicacao),
                .EhAgendamento = Convert.ToBoolean(Convert.ToByte(configs(10))),
                .TipoDeBiometria = CType(Convert.ToByte(configs(11)), Galnelia.Com8x.Comunicacao8x.TipoBiometria)
            }
            m_comunicacao.CadastroDigitais = New CadastroDigitais

            ' Polling is paused before the session takes the shared stream, and it stays paused
            ' until ContinuarOnline is called.
            PausarOnline()

            ' The session opens its connection on the polling transport's stream, not a new one.
            Return m_comunicacao.Conectar(Me.Stream)
        End Function

        Public Sub Desconectar()
            ' Disconnecting the session doesn't resume polling; the caller must call
            ' ContinuarOnline.
            m_comunicacao.Desconectar()
        End Sub

        ''' <summary>
        ''' The methods from here on pass straight through to the session created in Conectar, so
        ''' they need Conectar to have run first.
        ''' </summary>
        Public Function EnviarDataHora(ByVal dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.EnviaDataEHora(dados)
        End Function

        Public Function EnviarListaFuncionarios(ByVal listaEnvio() As Galnelia.Com8x.Comunicacao8x.sDadosUsuario, ByRef listaErro As List(Of String)) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.EnviaUsuario(listaEnvio, listaErro)
        End Function

        Public Function ReceberStatus(ByVal consulta As Galnelia.Com8x.Comunicacao8x.TipoStatus, ByRef status As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.RecebeStatus(consulta, status)
        End Function

        Public Function ReceberRegistros(ByVal QuantReceber As Integer, ByVal valor As Integer, ByVal tipo As Galnelia.Com8x.Comunicacao8x.TipoRecebimento, ByVal SomenteRegistrosPonto As Boolean, ByRef Registros As String, ByRef Fim As Boolean) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.RecebeRegistros(QuantReceber, valor, tipo, SomenteRegistrosPonto, Registros, Fim)
        End Function

        Public Function EnviarEmpregador(ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosEmpregador) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.EnviaEmpregador(dados)
        End Function

        Public Function ReceberListaDigitais(ByRef lista() As String, Optional ByVal quantidadeDePacotesPorVez As Integer = 0) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.ReceberListaDigitais(lista, 0)
        End Function

        Public Function EnviarDigitais(ByVal lista() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.EnviaDigitais(lista)
        End Function

        Public Function ReceberDigitais(ByVal lista() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.RecebeDigitais(lista)
        End Function

        Public Function ApagarDigitais(ByVal ArrayDigitais() As String) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.ApagarDigitais(ArrayDigitais)
        End Function

        Public Function ExcluirUsuario(ByVal usuario As Galnelia.Com8x.Comunicacao8x.DadosUsuarioHexa) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.ExcluirUsuario(usuario)
        End Function

        Public Function EnviarConfiguracoes(ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.EnviaConfiguracoes(dados)
        End Function

        Public Function ReceberConfiguracoes(ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.RecebeConfiguracoes(dados)
        End Function

        Public Sub CancelarComunicacao()
            m_comunicacao.CancelarComunicacao()
        End Sub

        Public Function ReceberDataHora(ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao
            Return m_comunicacao.RecebeDataEHora(dados)
        End Function

#End Region

    End Class

End Namespace
