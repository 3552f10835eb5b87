' Builds, sends and checks framed commands to a device over the open link, and defines the setting
' structures and enums whose text forms travel inside those commands. EnviaComandoPadrao puts a
' payload between MontaInicioBuffer and MontaFimBuffer and sends it with SendData. It then reads
' with ReadData until a reply starts with PC_INDICE_MSG_SECULLUM, validates it with
' ConfereRetornoComunicacao and the command echo, and trims the header with LimpaBufferResposta so
' callers get only the data fields. Each peripheral structure pairs ToString with a Shared Parse
' around a letter, a "}" separator and a value, so a setting read from the device can be parsed,
' edited and written back. The class-level flags _salvarEmArquivo and _op_cancelada, the
' connection state and ModeloEquipamento change how framing, waiting and some codes behave.
Imports System.Threading

Partial Public Class HenryPrimmeAcesso

    ''' <summary>
    ''' Sends one command and waits for its reply, reporting problems through ErroComunicacao and
    ''' MensagemErro instead of a result code. With forcarConexao the method opens the link itself
    ''' via Conectar and calls Desconectar on the exit paths after sending; without it the caller
    ''' must already be connected. dResposta is ByRef: on success it holds the reply with its header
    ''' removed.
    ''' </summary>
    Private Function EnviaComandoPadrao(ByRef DadosEquip As stuEQUIPAMENTO, ByVal buffer As String, ByVal comando As String, ByRef dResposta As sDadosLeitura, ByVal forcarConexao As Boolean, Optional ByVal VersaoComando As String = "00") As stuRESPOSTA_OFFLINE
        Dim Retorno As New stuRESPOSTA_OFFLINE
        Dim bComu As New List(Of Byte)
        Dim i As Integer

        If forcarConexao Then
            Dim res As ResultadoConectar = Conectar(DadosEquip)
            If res <> ResultadoConectar.OK Then
                Retorno.ErroComunicacao = True
                Retorno.MensagemErro = RetornaMensagemErro(res)
                Return Retorno
            End If
        End If

        ' Checked even after a forced connect, so a Conectar that returns OK while IsConnected is
        ' still False also ends here, without a Desconectar.
        If Not IsConnected Then
            Retorno.ErroComunicacao = True
            Retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.NaoConectado)
            Return Retorno
        End If

        ' In file mode no header, separator or trailer is added, so only the raw payload
        ' characters are written.
        If Not _salvarEmArquivo Then
            Call MontaInicioBuffer(bComu, comando, "", VersaoComando)
        End If

        If buffer.Length <> 0 Then
            If Not _salvarEmArquivo Then
                bComu.Add(PC_SEPARADOR_BYTE)
            End If
            ' Each character becomes one byte through Asc; payload "12" adds the codes of '1' and
            ' '2' after the separator.
            For i = 0 To buffer.Length - 1
                bComu.Add(Asc(buffer(i)))
            Next i
        End If

        If Not _salvarEmArquivo Then
            Call MontaFimBuffer(bComu)
        End If

        If SendData(bComu.ToArray()) = False Then
            Retorno.ErroComunicacao = True
            Retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.FalhaAoEnviarDados)
            If forcarConexao Then Desconectar()
            Return Retorno
        Else
            ' After a successful send over GPRS the calling thread pauses 3000 ms before the first
            ' read.
            If modPRINCIPAL.Configs.TipoComu = TiposComunicacao.GPRS Then
                Thread.Sleep(3000)
            End If
        End If

        ' File mode never reads a reply: a successful write is reported as success and dResposta
        ' keeps whatever the caller passed in.
        If _salvarEmArquivo Then
            Retorno.ErroComunicacao = False
            If forcarConexao Then Desconectar()
            Return Retorno
        End If

        ' Replies whose first two bytes differ from PC_INDICE_MSG_SECULLUM are dropped and another
        ' read is made; this loop has no counter and no cancellation check, so it ends only on a
        ' read error or a matching prefix.
        Do
            dResposta = ReadData()

            If dResposta.Erro Then
                Retorno.ErroComunicacao = True
                Retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.FalhaAoReceberDados)
                If forcarConexao Then Desconectar()
                Return Retorno
            ElseIf Chr(dResposta.BufferComu(0)) & Chr(dResposta.BufferComu(1)) = PC_INDICE_MSG_SECULLUM Then
                Exit Do
            End If

            Retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.FalhaAoReceberDados)
        Loop

        'FAZ A EXTRAÇÃO DOS DADOS
        Dim resultado As ResultadosComunicacao = ConfereRetornoComunicacao(dResposta.BufferComu)
        If resultado <> ResultadosComunicacao.OK Then
            Retorno.ErroComunicacao = True
            Retorno.MensagemErro = RetornaMensagemErro(resultado)
            If forcarConexao Then Desconectar()
            Return Retorno
        End If
        If Not Retorno.ErroComunicacao Then
            ' The reply echoes the command starting at offset 3; for command "AB", bytes 3 and 4
            ' must equal the codes of 'A' and 'B'. Every character is checked, and any mismatch
            ' marks the reply invalid.
            For i = 0 To comando.Length - 1
                If dResposta.BufferComu(3 + i) <> Asc(comando(i)) Then
                    Retorno.ErroComunicacao = True
                    Retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.RespostaNaComunicacaoInvalida)
                End If
            Next
        End If
        If Not Retorno.ErroComunicacao Then
            ' Only a validated reply is trimmed, so after an echo mismatch the caller still sees
            ' the full reply in dResposta.
            dResposta.BufferComu = LimpaBufferResposta(dResposta.BufferComu)
        End If
        If forcarConexao Then Desconectar()
        Return Retorno
    End Function

    ''' <summary>
    ''' Variant that uses the open link and returns the result code. It always frames the command
    ''' and always reads a reply, even when saving to file. It gives up waiting after
    ''' 10 + 1 replies with the wrong prefix, or earlier if the operation is
    ''' cancelled.
    ''' </summary>
    Private Function EnviaComandoPadrao(ByVal buffer As String, ByVal comando As String, ByRef dResposta As sDadosLeitura) As ResultadosComunicacao
        Dim Retorno As ResultadosComunicacao
        Dim bComu As New List(Of Byte)

        If Not IsConnected Then
            Return ResultadosComunicacao.NaoConectado
        End If

        Dim i, x As Integer
        Call MontaInicioBuffer(bComu, comando, "", PC_ERRO_VAZIO)
        If buffer.Length <> 0 Then
            bComu.Add(PC_SEPARADOR_BYTE)
            For i = 0 To buffer.Length - 1
                bComu.Add(Asc(buffer(i)))
            Next i
        End If
        Call MontaFimBuffer(bComu)
        If Not SendData(bComu.ToArray()) Then
            Return ResultadosComunicacao.FalhaAoEnviarDados
        End If
        ' x counts replies with the wrong prefix and is reset just before reading, so only this
        ' command's replies are counted.
        x = 0

        Do
            dResposta = ReadData()

            If dResposta.Erro Then
                Return ResultadosComunicacao.FalhaAoReceberDados
            ElseIf Chr(dResposta.BufferComu(0)) & Chr(dResposta.BufferComu(1)) = PC_INDICE_MSG_SECULLUM Then
                Exit Do
            Else
                x += 1
                ' Cancellation is looked at only after a wrong-prefix reply has come back, not
                ' before the first read or after a matching one.
                If _op_cancelada Then
                    Return ResultadosComunicacao.HouveErroComunicacao
                End If
            End If
        Loop While x <= 10

        ' When the loop ends because x passed 10, the last wrong-prefix reply still goes to
        ' ConfereRetornoComunicacao, which then decides the result.
        Dim resultado As ResultadosComunicacao
        resultado = ConfereRetornoComunicacao(dResposta.BufferComu)

        If resultado <> ResultadosComunicacao.OK Then
            Return resultado
        End If
        ' Unlike the other overload, the first mismatching echo byte returns at once and dResposta
        ' is left untrimmed.
        For i = 0 To comando.Length - 1
            If dResposta.BufferComu(3 + i) <> Asc(comando(i)) Then
                Return ResultadosComunicacao.RespostaNaComunicacaoInvalida
            End If
        Next
        dResposta.BufferComu = LimpaBufferResposta(dResposta.BufferComu)

        Retorno = ResultadosComunicacao.OK

        Return Retorno
    End Function

    ''' <summary>
    ''' Returns the bytes after the third PC_SEPARADOR_BYTE, dropping the reply header and echoed
    ''' command. Example: in a 10-byte buffer with separators at indexes 2, 4 and 6, the scan stops
    ''' at 6, i becomes 7, and indexes 7 to 9 (3 bytes) are returned. With fewer than three
    ''' separators the result is an empty array, not Nothing.
    ''' </summary>
    Private Function LimpaBufferResposta(ByVal bufferComu() As Byte) As Byte()
        Dim Contador As Integer = 0
        Dim bAux(0) As Byte
        Dim i As Integer
        ' The scan stops two bytes before the end, so separators in the last two positions are not
        ' counted.
        For i = 0 To bufferComu.Length - 3
            If bufferComu(i) = PC_SEPARADOR_BYTE Then
                Contador += 1

                If Contador = 3 Then Exit For
            End If
        Next
        If Contador <> 3 Then
            Array.Resize(bAux, 0)
        Else
            ' Exit For leaves i on the third separator, so the copy starts one byte after it.
            i += 1
            Array.Resize(bAux, bufferComu.Length - i)
            Array.Copy(bufferComu, i, bAux, 0, bufferComu.Length - i)
        End If
        Return bAux
    End Function

    ''' <summary>
    ''' Pings IP up to nVezes times, each waiting at most pingTimeout milliseconds, and returns True
    ''' at the first answer. nVezes of zero or less returns False without pinging, and any exception
    ''' is turned into False.
    ''' </summary>
    Private Function FazPing(ByVal IP As String, ByVal nVezes As Integer, ByVal pingTimeout As Integer) As Boolean
        Try
            For i As Integer = 1 To nVezes

                If My.Computer.Network.Ping(IP, pingTimeout) Then
                    Return True
                End If

            Next i

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces each '+', '[', ']' and '/' with a space, keeping the length; "A+B/C" becomes "A B
    ''' C".
    ''' </summary>
    Public Function RemoveCaracteresReservados(ByVal texto As String) As String
        Dim caracteres() As Char = {"+"c, "["c, "]"c, "/"c}
        For Each c In caracteres
            If texto.Contains(c) Then
                texto = texto.Replace(c, " "c)
            End If
        Next
        Return texto
    End Function

    ''' <summary>
    ''' Relay setting written as a mode letter, "}", then Tempo.
    ''' </summary>
    Public Structure sConfigRele

        Public Overrides Function ToString() As String
            Dim str As String = String.Empty

            ' Tempo 0 counts as disabled, and both disabled cases are written as "D}1", so they
            ' read back as Desativado with Tempo 1. Otherwise SomenteSaida with Tempo 5 gives
            ' "S}5".
            If (Configuracao = ConfiguracoesRele.Desativado) OrElse (Tempo = 0) Then
                Return "D}1"
            Else
                Select Case Configuracao
                    Case ConfiguracoesRele.SomenteEntrada
                        str = str & "E}"

                    Case ConfiguracoesRele.SomenteSaida
                        str = str & "S}"

                    Case ConfiguracoesRele.ConformeLista
                        str = str & "L}"

                    Case ConfiguracoesRele.ConformeEntradaDigital
                        str = str & "R}"

                    Case ConfiguracoesRele.AmbosOsLados
                        str = str & "A}"
                End Select
                str &= Tempo
                Return str
            End If
        End Function

        ''' <summary>
        ''' Starts from Desativado with Tempo 1, which empty text or a "D" field keeps. For any
        ''' other first field the second field must be present and parse as a Byte (0 to 255), or
        ''' Byte.Parse throws; an unknown letter leaves Desativado yet still reads Tempo.
        ''' </summary>
        Public Shared Function Parse(ByVal s As String) As sConfigRele

            Dim ConfigRele As New sConfigRele
            Dim valores() As String = s.Split("}")

            ConfigRele.Configuracao = ConfiguracoesRele.Desativado
            ConfigRele.Tempo = 1

            If Not String.IsNullOrEmpty(s) AndAlso valores(0) <> "D" Then

                Select Case valores(0)

                    Case "E"
                        ConfigRele.Configuracao = ConfiguracoesRele.SomenteEntrada
                    Case "S"
                        ConfigRele.Configuracao = ConfiguracoesRele.SomenteSaida
                    Case "L"
                        ConfigRele.Configuracao = ConfiguracoesRele.ConformeLista
                    Case "R"
                        ConfigRele.Configuracao = ConfiguracoesRele.ConformeEntradaDigital
                    Case "A"
                        ConfigRele.Configuracao = ConfiguracoesRele.AmbosOsLados
                End Select

                ConfigRele.Tempo = Byte.Parse(valores(1))
            End If

            Return ConfigRele
        End Function

        Dim Configuracao As ConfiguracoesRele
        ''' <summary>
        ''' A Byte, so the written time ranges 0 to 255, with 0 meaning disabled in ToString.
        ''' </summary>
        Dim Tempo As Byte
    End Structure

    ''' <summary>
    ''' Digital input mode plus the relays it drives; in text the relays are listed as digits after
    ''' the "}".
    ''' </summary>
    Public Structure sConfigEntradaDig
        Dim Configuracao As ConfiguracoesEntradasDig
        Dim Rele1 As Boolean
        Dim Rele2 As Boolean
        Dim Rele3 As Boolean

        Public Overrides Function ToString() As String
            Dim str As String = String.Empty
            ' An input with no relay selected is written as disabled; Botao with Rele1 and Rele3
            ' gives "B}13".
            If (Configuracao = ConfiguracoesEntradasDig.Desabilitado) OrElse Not (Rele1 Or Rele2 Or Rele3) Then
                Return "D}"
            Else
                Select Case Configuracao
                    Case ConfiguracoesEntradasDig.Alarme
                        str = str & "A}"
                    Case ConfiguracoesEntradasDig.Botao
                        str = str & "B}"
                    Case ConfiguracoesEntradasDig.Porta
                        str = str & "P}"
                End Select
                If Rele1 Then str = str & "1"
                If Rele2 Then str = str & "2"
                If Rele3 Then str = str & "3"
                Return str
            End If
        End Function

        Public Shared Function Parse(ByVal s As String) As sConfigEntradaDig
            Dim ConfigEntradaDig As New sConfigEntradaDig
            Dim valores() As String = s.Split("}")
            ConfigEntradaDig.Configuracao = ConfiguracoesEntradasDig.Desabilitado
            ' Empty text passes this test but matches no letter and has no second field, so it
            ' still yields a disabled input with no relays.
            If valores(0) <> "D" Then
                Select Case valores(0)

                    Case "A"
                        ConfigEntradaDig.Configuracao = ConfiguracoesEntradasDig.Alarme
                    Case "B"
                        ConfigEntradaDig.Configuracao = ConfiguracoesEntradasDig.Botao
                    Case "P"
                        ConfigEntradaDig.Configuracao = ConfiguracoesEntradasDig.Porta
                End Select

                ' For one model Rele1 is forced on and any relay digits are ignored; otherwise
                ' each '1', '2' or '3' in the second field sets its relay, so "P}31" sets Rele1
                ' and Rele3, and a missing second field leaves all relays off.
                If ModeloEquipamento = TiposModelo.ARGOS Then
                    ConfigEntradaDig.Rele1 = True
                ElseIf valores.Length > 1 Then
                    For Each c As Char In valores(1).ToCharArray
                        If (c = "1"c) Then
                            ConfigEntradaDig.Rele1 = True
                        End If
                        If (c = "2"c) Then
                            ConfigEntradaDig.Rele2 = True
                        End If
                        If (c = "3"c) Then
                            ConfigEntradaDig.Rele3 = True
                        End If
                    Next
                End If
            End If
            Return ConfigEntradaDig
        End Function
    End Structure

    Public Structure sConfigLeitorBio

        Public Enum ConfiguracoesBiometria As Byte
            ''' <summary>
            ''' Código para não verificar nada na biometria
            ''' </summary>
            Desativado = 0

            ''' <summary>
            ''' Código para verificar alguma coisa na biometria
            ''' Verifica automático ou dedo2
            ''' </summary>
            Ativado = 1

            ''' <summary>
            ''' Varia conforme o modelo de equipamento.
            ''' Verifica automático ou PIN ou dedo2
            ''' </summary>
            F1000 = 6
        End Enum
        Dim ModuloBiometrico As ConfiguracoesBiometria

        Dim Direcao As TiposDirecoes

        ''' <summary>
        ''' F1000 is written as "G". The direction is appended even when the module is off, so a
        ''' disabled reader is "D}" followed by the direction text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Select Case ModuloBiometrico
                Case ConfiguracoesBiometria.Ativado
                    s &= "M}"
                Case ConfiguracoesBiometria.F1000
                    s &= "G}"
                Case Else
                    s &= "D}"
            End Select
            s &= RetornarSentidoLeitora(Direcao)
            Return s
        End Function

        Public Shared Function Parse(ByVal s As String) As sConfigLeitorBio
            Dim ConfigLeitorBio As New sConfigLeitorBio
            Dim valores() As String = s.Split("}")
            ' Only a non-empty, non-"D" first field is decoded, and that path needs a second field
            ' for the direction; otherwise the defaults Desativado and Bloqueado are returned, so
            ' a direction written after "D}" is not read back. An unknown letter gives Desativado
            ' but the direction is still read.
            If valores(0) <> "D" And valores(0).Length <> 0 Then
                Select Case valores(0)
                    Case "M"
                        ConfigLeitorBio.ModuloBiometrico = ConfiguracoesBiometria.Ativado
                    Case "G"
                        ConfigLeitorBio.ModuloBiometrico = ConfiguracoesBiometria.F1000
                    Case Else
                        ConfigLeitorBio.ModuloBiometrico = ConfiguracoesBiometria.Desativado
                End Select
                ConfigLeitorBio.Direcao = RetornarSentidoRespostaEquipamento(valores(1))
            End If
            Return ConfigLeitorBio
        End Function

    End Structure

    Public Structure sConfigDirecaoTeclado
        Dim Habilitado As Boolean
        Dim Direcao As TiposDirecoes

        ''' <summary>
        ''' Only an enabled keypad carries a direction; a disabled one is just "D}".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String
            If Habilitado Then
                s = String.Empty & "K}" & RetornarSentidoLeitora(Direcao)
            Else
                s = "D}"
            End If
            Return s
        End Function

        Public Shared Function Parse(ByVal s As String) As sConfigDirecaoTeclado
            Dim ConfigDirecaoTeclado As New sConfigDirecaoTeclado
            Dim valores() As String = s.Split("}")
            If valores(0) <> "D" And valores(0).Length <> 0 Then
                ' Habilitado is True only for "K"; any other letter gives False while the
                ' direction is still parsed from the second field.
                ConfigDirecaoTeclado.Habilitado = valores(0) = "K"
                ConfigDirecaoTeclado.Direcao = RetornarSentidoRespostaEquipamento(valores(1))
            End If
            Return ConfigDirecaoTeclado
        End Function
    End Structure

    Public Structure sConfigLeitor
        Dim Configuracao As ConfiguracoesLeitores
        Dim Direcao As TiposDirecoes

        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Select Case Configuracao
                Case ConfiguracoesLeitores.Nenhum
                    s &= "N}"
                Case ConfiguracoesLeitores.CodigoDeBarras
                    s &= "B}"
                Case ConfiguracoesLeitores.Wiegand
                    s &= "W}"
                Case ConfiguracoesLeitores.AbatrackII
                    s &= "A}"
                Case ConfiguracoesLeitores.ProximidadeEBarras
                    s &= "H}"
                Case ConfiguracoesLeitores.Mifare
                    ' Mifare has two codes: "F" for three of the models in TiposModelo and "M" for
                    ' the rest. Parse maps both letters to Mifare, so the setting reads back
                    ' whatever the current model.
                    If (ModeloEquipamento = TiposModelo.PRIMMESF) OrElse (ModeloEquipamento = TiposModelo.ARGOS) OrElse
                       (ModeloEquipamento = TiposModelo.PRIMMEACESSO) Then
                        s &= "F}"
                    Else
                        s &= "M}"
                    End If
                Case ConfiguracoesLeitores.BarrasWiegandEMifare
                    s &= "P}"
                Case ConfiguracoesLeitores.BarrasMifare
                    s &= "R}"
                Case ConfiguracoesLeitores.WigandMifare
                    s &= "I}"
            End Select
            s &= RetornarSentidoLeitora(Direcao)
            Return s
        End Function

        Public Shared Function Parse(ByVal s As String) As sConfigLeitor
            Dim valores() As String = s.Split("}")
            Dim ConfigLeitor As New sConfigLeitor
            ' Text without "}" returns the default, Nenhum with direction Bloqueado; an unknown
            ' letter keeps Nenhum but still reads the direction.
            If valores.Length > 1 Then
                Select Case valores(0)
                    Case "N"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.Nenhum
                    Case "B"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.CodigoDeBarras
                    Case "W"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.Wiegand
                    Case "A"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.AbatrackII
                    Case "H"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.ProximidadeEBarras
                    Case "M"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.Mifare
                    Case "P"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.BarrasWiegandEMifare
                    Case "I"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.WigandMifare
                    Case "R"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.BarrasMifare
                    Case "F"
                        ConfigLeitor.Configuracao = ConfiguracoesLeitores.Mifare
                End Select
                ConfigLeitor.Direcao = RetornarSentidoRespostaEquipamento(valores(1))
            End If
            Return ConfigLeitor
        End Function
    End Structure

    ''' <summary>
    ''' The numbering has gaps (no 2, nothing from 7 to 29), so the values must not be treated as
    ''' contiguous.
    ''' </summary>
    Public Enum CodigoEventoOnline As Integer
        PerguntaOnline = 0
        LiberadoSimples = 1
        LiberadoPorMaster = 3
        LiberadoOnline = 4
        LiberaEntrada = 5
        LiberaSaida = 6
        Negado = 30
    End Enum

    ''' <summary>
    ''' Values follow declaration order from 0, and Desabilitado is what a new sConfigEntradaDig
    ''' starts with.
    ''' </summary>
    Public Enum ConfiguracoesEntradasDig As Byte
        Desabilitado
        Botao
        Porta
        Alarme
    End Enum

    Public Enum ConfiguracoesLayoutTeclado As Byte
        ABNT2 = 0
        USA = 1
    End Enum

    Public Enum ConfiguracoesLeitores As Byte
        Nenhum
        CodigoDeBarras
        Wiegand
        AbatrackII
        ProximidadeEBarras
        Mifare
        BarrasWiegandEMifare
        BarrasMifare
        WigandMifare
    End Enum

    ''' <summary>
    ''' Values are implicit, 0 to 5 in declaration order, so inserting a member shifts every later
    ''' value.
    ''' </summary>
    Public Enum ConfiguracoesRele As Byte
        Desativado
        SomenteEntrada
        SomenteSaida
        AmbosOsLados
        ConformeLista
        ConformeEntradaDigital
    End Enum

    Public Enum ConfiguracoesTamper As Byte
        Desabilitado
        Alerta
        Bloqueio
        AlertaMaisBloqueio
    End Enum

    ''' <summary>
    ''' One flag per weekday plus holidays, eight in all.
    ''' </summary>
    Public Structure Dias
        Dim Domingo As Boolean
        Dim Segunda As Boolean
        Dim Terca As Boolean
        Dim Quarta As Boolean
        Dim Quinta As Boolean
        Dim Sexta As Boolean
        Dim Sabado As Boolean
        Dim Feriado As Boolean
    End Structure

#Region "Eventos"

    ''' <summary>
    ''' Event handler signatures; the offline-records one passes the equipment id and a count.
    ''' </summary>
    Public Delegate Sub ExistemRegistrosOfflineEventHandler(ByVal equipamentoID As Integer, ByVal quantidade As Integer)
    Public Delegate Sub FuncionarioNaoEncontradoEventHandler(ByVal matricula As String)
    Public Delegate Sub GerouExceptionEventHandler(ex As Exception)
    Public Delegate Sub MensagemEventHandler(ByVal Texto As String)

#End Region

    Public Enum PosicaoCartao
        Fora
        Dentro
        MantemUltimoEstado
    End Enum

    ''' <summary>
    ''' Result of Conectar; anything other than OK is turned into text by RetornaMensagemErro and
    ''' reported as a communication error.
    ''' </summary>
    Public Enum ResultadoConectar As Byte
        OK = 0
        IPNaoInformado
        PortaNaoInformada
        FalhaAoConectar
    End Enum

    ''' <summary>
    ''' Codes returned by the result-code overload of EnviaComandoPadrao and by
    ''' ConfereRetornoComunicacao; OK is 0 and the rest follow declaration order, so a new member
    ''' inserted mid-list renumbers the ones after it.
    ''' </summary>
    Public Enum ResultadosComunicacao As Byte
        OK = 0
        NaoConectado
        FalhaAoEnviarDados
        FalhaAoReceberDados
        DadosRecebidosForamInsuficientes
        HouveErroComunicacao
        RespostaNaComunicacaoInvalida
        HouveErroDecodificar
        NumeroMaximoDeEnvioDeUsuarios
        UsuarioNaoEncontrandoNoEquipamento
        SensorLen
        TamanhoBufferExcedido
        ErroConexao
        ErroInesperado
    End Enum

    ''' <summary>
    ''' Scanner capture result: Falha with MensagemFalha for errors, OcorreuTimeout for a timeout,
    ''' plus the template, image, image bytes and Qualidade.
    ''' </summary>
    Public Structure TemplateScanner
        Dim Falha As Boolean
        Dim MensagemFalha As String
        Dim Template() As Byte
        Dim Imagem As Image
        Dim Qualidade As Integer
        Dim OcorreuTimeout As Boolean
        Dim BytesImagem() As Byte
    End Structure

    Public Enum TipoAcao
        Inclusao
        Alteracao
        Exclusao
        LimparLista
    End Enum

    Public Enum TipoAcessoUsuario As Byte
        BloquearNaoCadastrados
        LivreNaoCadastrados
        LivreTodos
    End Enum

    Public Enum TipoCartao
        Empregado
        Terceiro
        Parceiro
        Visitante
        Provisorio
        CrachMestre
        Outros
    End Enum

    Public Enum TipoEstadoCartao
        Livre
        Ativo
        Bloqueado
    End Enum

    Public Enum TipoEstadoPessoa As Byte
        Ativo = 0
        Bloqueado
        Livre
        Desligado
    End Enum

    Public Enum TipoMensagensPadrao As Byte
        Desativada
        Matricula
        Personalizada
        Saudacao
        DataHora
        NomeDoEmpregado
    End Enum

    Public Enum TiposAcaoUsuario
        Inclusao
        Alteracao
        Exclusao
        Nenhuma
    End Enum

    ''' <summary>
    ''' GPRS is the one type EnviaComandoPadrao checks, adding a 3-second pause after each send.
    ''' </summary>
    Public Enum TiposComunicacao As Byte
        Serial = 0
        Serial485
        TCPIP
        Wifi
        GPRS
    End Enum

    ''' <summary>
    ''' Bloqueado is 0, so a reader or keypad setting parsed from disabled or short text ends with
    ''' this direction.
    ''' </summary>
    Public Enum TiposDirecoes As Byte
        Bloqueado = 0
        Ambos
        Entrada
        Saida
        Automatico
        Pergunta
        EntradaSaida
        SaidaEntrada
    End Enum

    Public Enum TiposGravacaoRegistro As Byte
        Todos
        Nenhum
        Negados
        Liberados
    End Enum

    Public Enum TiposLuminosidade As Byte
        Interna
        Externa
    End Enum

    ''' <summary>
    ''' Compared against ModeloEquipamento to pick model-specific codes in sConfigLeitor and
    ''' sConfigEntradaDig.
    ''' </summary>
    Public Enum TiposModelo As Byte
        PRIMMEACESSO
        PRIMME
        PRIMME2
        ARGOS
        PRISMA2
        PRIMMESF
        PRIMMELITE
    End Enum

End Class
