' Reads the device's current settings over the communication link and merges them into the
' equipment's stored configuration string. RecebeConfiguracoes first decodes DadosEquip.Config
' with RetornaConfigArquivo and builds a request naming every setting key, each followed by "]".
' It sends the request with EnviaComandoPadrao under PC_CMD_RECEBER_CONFIG, then splits the reply
' into "key[value]" entries and overwrites only the fields that appear in it. It re-encodes the
' merged settings into DadosEquip.Config with RetornaStringConfigArquivo only if both the exchange
' and the parsing succeed.
Partial Public Class HenryPrimmeAcesso

    ''' <summary>
    ''' DadosEquip is ByRef because its Config string is replaced with the merged result on success.
    ''' The returned structure is the one EnviaComandoPadrao produced, or that structure with an
    ''' error flag and message set if parsing throws.
    ''' </summary>
    Public Function RecebeConfiguracoes(ByRef DadosEquip As stuEQUIPAMENTO) As stuRESPOSTA_OFFLINE

        ' Starts as the configuration already stored for the equipment, so any setting missing
        ' from the reply, or carrying an unrecognised code, keeps its stored value rather than a
        ' default.
        Dim DadosConfig As sDadosConfigs
        ' Holds the outgoing key list first and is then cleared and reused to hold the reply
        ' decoded as text.
        Dim Respostas As New System.Text.StringBuilder()
        Dim x As Integer
        Dim RetornoComando As sDadosLeitura
        Dim RetInterno As stuRESPOSTA_OFFLINE
        Dim LinhasConfig() As String
        Dim PartesLinha() As String

        ' This instance is replaced by the result of EnviaComandoPadrao below, so only that result
        ' reaches the caller.
        RetInterno = New stuRESPOSTA_OFFLINE

        ' Must run before the request is built, because the stored model decides whether digital
        ' inputs 3 and 4 are requested.
        DadosConfig = RetornaConfigArquivo(DadosEquip.Config)

        ' The request is a flat list of keys, each ending in "]", with no values. The device is
        ' asked for exactly these settings. Adding a setting to the parser below has no effect
        ' unless its key is also appended here.
        With Respostas
            .Length = 0
            .Append(PC_CONFIG_NR_EQUIP)
            .Append("]")
            .Append(PC_CONFIG_VOLUME)
            .Append("]")
            .Append(PC_CONFIG_MSG_DISPLAY)
            .Append("]")
            .Append(PC_CONFIG_BEEP_TECLADO)
            .Append("]")
            .Append(PC_CONFIG_GER_INTELIGENTE)
            .Append("]")
            .Append(PC_CONFIG_SENHA_MENU)
            .Append("]")
            .Append(PC_CONFIG_LAYOUT_TECLADO_USB)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_VER_DIG)
            .Append("]")
            .Append(PC_CONFIG_MODELO)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_CARTAO)
            .Append("]")
            .Append(PC_CONFIG_VERSAO_PRODUTO)
            .Append("]")
            .Append(PC_CONFIG_VERSAO_PROTOCOLO)
            .Append("]")
            .Append(PC_CONFIG_TIPO_VALIDA)
            .Append("]")
            .Append(PC_CONFIG_ARMAZENA_REGISTRO)
            .Append("]")
            .Append(PC_CONFIG_VALIDACAO_OFF)
            .Append("]")
            .Append(PC_CONFIG_TIMEOUT_ON)
            .Append("]")
            .Append(PC_CONFIG_LATENCIA_OFF)
            .Append("]")
            .Append(PC_CONFIG_TEMPO_PASSBACK)
            .Append("]")
            .Append(PC_CONFIG_DIRECAO_PASSBACK)
            .Append("]")
            .Append(PC_CONFIG_ACESSO_USUARIO)
            .Append("]")
            .Append(PC_CONFIG_ATIVA_MASTER)
            .Append("]")
            .Append(PC_CONFIG_VERIF_VALIDADE)
            .Append("]")
            .Append(PC_CONFIG_VERIF_HORARIO)
            .Append("]")
            .Append(PC_CONFIG_GRAVACAO_CICLICA)
            .Append("]")

            .Append(PC_CONFIG_IP)
            .Append("]")
            .Append(PC_CONFIG_MASC_SUBREDE)
            .Append("]")
            .Append(PC_CONFIG_DNS)
            .Append("]")
            .Append(PC_CONFIG_GATEWAY)
            .Append("]")
            .Append(PC_CONFIG_MAC)
            .Append("]")
            .Append(PC_CONFIG_PORTA_TCP)
            .Append("]")
            .Append(PC_CONFIG_VEL_SERIAL)
            .Append("]")
            .Append(PC_CONFIG_TIPO_COM)
            .Append("]")
            .Append(PC_CONFIG_CON_SEGURA)
            .Append("]")
            .Append(PC_CONFIG_IP_CON_SEGURA)
            .Append("]")
            .Append(PC_CONFIG_CRIPTO_EN)
            .Append("]")
            .Append(PC_CONFIG_CRIPTO_KEY)
            .Append("]")

            .Append(PC_CONFIG_DSP_SENSIBILIDADE)
            .Append("]")
            .Append(PC_CONFIG_DSP_SEGURANCA)
            .Append("]")
            .Append(PC_CONFIG_DSP_QLDE_IMG)
            .Append("]")
            .Append(PC_CONFIG_DSP_MODO_RAPIDO)
            .Append("]")
            .Append(PC_CONFIG_MIN_BIO_QUALITY)
            .Append("]")
            .Append(PC_CONFIG_AUTO_ON)
            .Append("]")
            .Append(PC_CONFIG_1N)
            .Append("]")
            .Append(PC_CONFIG_LUMINOSIDADE)
            .Append("]")

            .Append(PC_CONFIG_LEITOR_1)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_2)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_3)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_4)
            .Append("]")
            .Append(PC_CONFIG_LEITOR_5)
            .Append("]")
            .Append(PC_CONFIG_TECLADO)
            .Append("]")
            .Append(PC_CONFIG_ENTRADA_DIGITAL1)
            .Append("]")
            .Append(PC_CONFIG_ENTRADA_DIGITAL2)
            .Append("]")
            ' Inputs 3 and 4 are requested only when the stored model is PRIMMESF. The model is
            ' taken from the configuration before this call, so a model change reported in this
            ' same reply affects only the next request.
            If DadosConfig.Modelo = TiposModelo.PRIMMESF Then
                .Append(PC_CONFIG_ENTRADA_DIGITAL3)
                .Append("]")
                .Append(PC_CONFIG_ENTRADA_DIGITAL4)
                .Append("]")
            End If
            .Append(PC_CONFIG_RELE1)
            .Append("]")
            .Append(PC_CONFIG_RELE2)
            .Append("]")
            .Append(PC_CONFIG_RELE3)
            .Append("]")
            .Append(PC_CONFIG_TAMPER_EXTERNO)
            .Append("]")
            .Append(PC_CONFIG_MODO_CADASTRO)
            .Append("]")
            ' DHCP is requested last, but the parser matches entries by key, so the order of keys
            ' in the reply does not matter.
            .Append(PC_CONFIG_DHCP)
            .Append("]")
        End With

        RetornoComando = New sDadosLeitura
        ' RetornoComando is filled by EnviaComandoPadrao with the raw reply bytes in BufferComu.
        ' It is read only when ErroComunicacao is False.
        RetInterno = EnviaComandoPadrao(DadosEquip, Respostas.ToString, PC_CMD_RECEBER_CONFIG, RetornoComando, True, PC_ERRO_VAZIO)

        ' On a communication error the method returns at once. DadosEquip.Config is left exactly
        ' as it was.
        If Not RetInterno.ErroComunicacao Then
            Try

                Respostas.Length = 0
                ' The upper bound is Length - 3, so the last two bytes of the buffer are left out
                ' of the text. For a 10-byte buffer, indices 0 to 7 are decoded. Each byte becomes
                ' one character through Chr.
                For x = 0 To RetornoComando.BufferComu.Length - 3
                    Respostas.Append(Chr(RetornoComando.BufferComu(x)))
                Next

                ' The trailing "]" of the reply yields a final empty entry. That entry splits into
                ' a single empty part, matches no key, and so is skipped.
                LinhasConfig = Respostas.ToString.Split("]"c)

                For x = 0 To LinhasConfig.Length - 1

                    ' Each entry has the form key[value]. PartesLinha(0) is the key and
                    ' PartesLinha(1) is the value. An entry whose key matches but that has no "["
                    ' would make PartesLinha(1) throw. That exception is handled by the Catch
                    ' below like any other parsing exception.
                    PartesLinha = LinhasConfig(x).Split("["c)

                    If PartesLinha(0) = PC_CONFIG_NR_EQUIP Then

                        ' TryParse writes 0 to the target when the text is not a valid Byte, for
                        ' example "abc" or "300". An unparsable value therefore replaces the
                        ' stored number with 0 instead of keeping it. The same applies to every
                        ' TryParse call in this loop.
                        Byte.TryParse(PartesLinha(1), DadosConfig.NumeroEquipamento)

                    ElseIf PartesLinha(0) = PC_CONFIG_VOLUME Then

                        Byte.TryParse(PartesLinha(1), DadosConfig.Volume)

                    ElseIf PartesLinha(0) = PC_CONFIG_MSG_DISPLAY Then

                        DadosConfig.MensagemDisplay = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_BEEP_TECLADO Then

                        ' On/off settings are True only for the exact value "H". Any other text,
                        ' including an empty value, stores False.
                        DadosConfig.BeepTeclado = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_GER_INTELIGENTE Then

                        DadosConfig.GerenciamentoInteligente = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_SENHA_MENU Then

                        DadosConfig.SenhaMenu = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_LAYOUT_TECLADO_USB Then

                        ' Only "A" and "U" are recognised here. Any other code leaves the stored
                        ' layout unchanged.
                        Select Case PartesLinha(1)

                            Case "A"
                                DadosConfig.LayoutTeclado = ConfiguracoesLayoutTeclado.ABNT2

                            Case "U"
                                DadosConfig.LayoutTeclado = ConfiguracoesLayoutTeclado.USA

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_VER_DIG Then

                        DadosConfig.LeitorVerificaBiometria = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_MODELO Then

                        ' This is the only enumerated setting with a Case Else. An unknown model
                        ' name falls back to PRIMMEACESSO instead of keeping the stored model. The
                        ' device name "ACESSO" maps to PRIMMESF, the model that enables inputs 3
                        ' and 4 in the request.
                        Select Case PartesLinha(1)

                            Case "PRIMMEACESSO"
                                DadosConfig.Modelo = TiposModelo.PRIMMEACESSO
                            Case "PRIMME"
                                DadosConfig.Modelo = TiposModelo.PRIMME
                            Case "PRIMME2"
                                DadosConfig.Modelo = TiposModelo.PRIMME2
                            Case "ARGOS"
                                DadosConfig.Modelo = TiposModelo.ARGOS
                            Case "PRISMA2"
                                DadosConfig.Modelo = TiposModelo.PRISMA2
                            Case "ACESSO"
                                DadosConfig.Modelo = TiposModelo.PRIMMESF
                            Case Else
                                DadosConfig.Modelo = TiposModelo.PRIMMEACESSO

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_CARTAO Then

                        ' Multi-letter codes such as "BMW", "BM" and "WM" are compared as whole
                        ' strings. "BMW" selects the barcode-Wiegand-Mifare combination, not "B"
                        ' alone. Unknown codes keep the stored reader type.
                        Select Case PartesLinha(1)

                            Case "B"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.CodigoDeBarras
                            Case "W"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.Wiegand
                            Case "A"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.AbatrackII
                            Case "N"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.Nenhum
                            Case "H"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.ProximidadeEBarras
                            Case "BMW"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.BarrasWiegandEMifare
                            Case "BM"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.BarrasMifare
                            Case "WM"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.WigandMifare
                            Case "F"
                                DadosConfig.LeitorCartao = ConfiguracoesLeitores.Mifare

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_VERSAO_PRODUTO Then

                        DadosConfig.VersaoProduto = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_VERSAO_PROTOCOLO Then

                        DadosConfig.VersaoProtocolo = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_TIPO_VALIDA Then

                        ' Unrecognised validation codes fall through with no Case Else, so the
                        ' stored validation type is kept.
                        Select Case PartesLinha(1)

                            Case "F"
                                DadosConfig.TipoValida = TiposValidacoes.Offline
                            Case "O"
                                DadosConfig.TipoValida = TiposValidacoes.Online
                            Case "A"
                                DadosConfig.TipoValida = TiposValidacoes.OnOff
                            Case "S"
                                DadosConfig.TipoValida = TiposValidacoes.ModoAcessoProx

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_ARMAZENA_REGISTRO Then

                        ' As with the other enumerations, only these four letters change the
                        ' stored recording mode.
                        Select Case PartesLinha(1)

                            Case "T"
                                DadosConfig.RegistrosGravados = TiposGravacaoRegistro.Todos
                            Case "N"
                                DadosConfig.RegistrosGravados = TiposGravacaoRegistro.Nenhum
                            Case "G"
                                DadosConfig.RegistrosGravados = TiposGravacaoRegistro.Negados
                            Case "L"
                                DadosConfig.RegistrosGravados = TiposGravacaoRegistro.Liberados

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_VALIDACAO_OFF Then

                        DadosConfig.ValidacaoOff = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_TIMEOUT_ON Then

                        ' Timeout, latency and passback time use different integer widths. A value
                        ' that fits Int32 but not UInt16, such as "70000" for latency, fails to
                        ' parse and stores 0.
                        Int32.TryParse(PartesLinha(1), DadosConfig.TimeoutOn)

                    ElseIf PartesLinha(0) = PC_CONFIG_LATENCIA_OFF Then

                        UInt16.TryParse(PartesLinha(1), DadosConfig.LatenciaOff)

                    ElseIf PartesLinha(0) = PC_CONFIG_TEMPO_PASSBACK Then

                        UInt32.TryParse(PartesLinha(1), DadosConfig.TempoPassBack)

                    ElseIf PartesLinha(0) = PC_CONFIG_DIRECAO_PASSBACK Then

                        DadosConfig.DirecaoPassBack = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_ACESSO_USUARIO Then

                        Select Case PartesLinha(1)

                            Case "B"
                                DadosConfig.AcessoUsuario = TipoAcessoUsuario.BloquearNaoCadastrados
                            Case "V"
                                DadosConfig.AcessoUsuario = TipoAcessoUsuario.LivreNaoCadastrados
                            Case "L"
                                DadosConfig.AcessoUsuario = TipoAcessoUsuario.LivreTodos

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_ATIVA_MASTER Then

                        DadosConfig.AtivaMaster = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_VERIF_VALIDADE Then

                        DadosConfig.VerificaValidade = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_VERIF_HORARIO Then

                        DadosConfig.VerificaHorarios = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_GRAVACAO_CICLICA Then

                        DadosConfig.GravacaoCiclica = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_IP Then

                        DadosConfig.IP = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_MASC_SUBREDE Then

                        DadosConfig.MascaraSubRede = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_DHCP Then

                        DadosConfig.DHCP = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_DNS Then

                        DadosConfig.DNS = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_GATEWAY Then

                        DadosConfig.GateWay = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_MAC Then

                        DadosConfig.MAC = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_PORTA_TCP Then

                        UInt16.TryParse(PartesLinha(1), DadosConfig.PortaTCP)

                    ElseIf PartesLinha(0) = PC_CONFIG_VEL_SERIAL Then

                        Int32.TryParse(PartesLinha(1), DadosConfig.VelocidadeSerial)

                    ElseIf PartesLinha(0) = PC_CONFIG_TIPO_COM Then

                        ' Only the first character of the value is examined, so "T" and "TCP" both
                        ' select TCPIP. An empty value throws on (0) and sends control to the
                        ' Catch.
                        Select Case PartesLinha(1)(0).ToString

                            Case "S"
                                DadosConfig.TipoComunicacao = TiposComunicacao.Serial
                            Case "Q"
                                DadosConfig.TipoComunicacao = TiposComunicacao.Serial485
                            Case "W"
                                DadosConfig.TipoComunicacao = TiposComunicacao.Wifi
                            Case "G"
                                DadosConfig.TipoComunicacao = TiposComunicacao.GPRS
                            Case "T"
                                DadosConfig.TipoComunicacao = TiposComunicacao.TCPIP

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_CON_SEGURA Then

                        DadosConfig.ConexaoSegura = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_IP_CON_SEGURA Then

                        DadosConfig.IPConexaoSegura = PartesLinha(1)

                    ElseIf PartesLinha(0) = PC_CONFIG_CRIPTO_EN Then

                        DadosConfig.CriptografiaAtivida = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_CRIPTO_KEY Then

                        DadosConfig.CriptografiaChave = PartesLinha(1)
                    ElseIf PartesLinha(0) = PC_CONFIG_DSP_SENSIBILIDADE Then

                        ' A failed parse leaves 0, which the clamp below raises to 48.
                        Byte.TryParse(PartesLinha(1), DadosConfig.DSPSensibilidade)

                        ' The stored value is clamped to the range 48 to 55. For example, "60" is
                        ' stored as 55 and "30" as 48.
                        If DadosConfig.DSPSensibilidade < 48 Then DadosConfig.DSPSensibilidade = 48
                        If DadosConfig.DSPSensibilidade > 55 Then DadosConfig.DSPSensibilidade = 55

                    ElseIf PartesLinha(0) = PC_CONFIG_DSP_SEGURANCA Then

                        Byte.TryParse(PartesLinha(1), DadosConfig.DSPSeguranca)

                        ' Security is clamped to 48 to 82. For example, "90" becomes 82.
                        If DadosConfig.DSPSeguranca < 48 Then DadosConfig.DSPSeguranca = 48
                        If DadosConfig.DSPSeguranca > 82 Then DadosConfig.DSPSeguranca = 82

                    ElseIf PartesLinha(0) = PC_CONFIG_DSP_QLDE_IMG Then

                        Byte.TryParse(PartesLinha(1), DadosConfig.DSPQualidadeImagem)

                        ' Image quality is clamped to 48 to 51. For example, "49" is kept and "52"
                        ' becomes 51.
                        If DadosConfig.DSPQualidadeImagem < 48 Then DadosConfig.DSPQualidadeImagem = 48
                        If DadosConfig.DSPQualidadeImagem > 51 Then DadosConfig.DSPQualidadeImagem = 51

                    ElseIf PartesLinha(0) = PC_CONFIG_DSP_MODO_RAPIDO Then

                        ' Fast mode is taken as parsed, with no clamping.
                        Byte.TryParse(PartesLinha(1), DadosConfig.DSPModoRapido)
                    ElseIf PartesLinha(0) = PC_CONFIG_MIN_BIO_QUALITY Then

                        Byte.TryParse(PartesLinha(1), DadosConfig.QualidadeMinimaCadastro)

                        If DadosConfig.QualidadeMinimaCadastro < 0 Then DadosConfig.QualidadeMinimaCadastro = 0
                        ' Values from 101 to 255 parse as a Byte and are capped at 100. For
                        ' example, "150" is stored as 100.
                        If DadosConfig.QualidadeMinimaCadastro > 100 Then DadosConfig.QualidadeMinimaCadastro = 100

                    ElseIf PartesLinha(0) = PC_CONFIG_AUTO_ON Then

                        DadosConfig.AutoOn = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_1N Then

                        DadosConfig.Bio1N = (PartesLinha(1) = "H")

                    ElseIf PartesLinha(0) = PC_CONFIG_LUMINOSIDADE Then

                        ' As with the communication type, only the first character is checked, and
                        ' an empty value throws into the Catch.
                        Select Case PartesLinha(1)(0).ToString

                            Case "I"
                                DadosConfig.Luminosidade = TiposLuminosidade.Interna

                            Case "E"
                                DadosConfig.Luminosidade = TiposLuminosidade.Externa

                        End Select

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_1 Then

                        ' The reply's reader keys 1 to 5 map to differently named fields. Key 3
                        ' goes to the biometric reader and is parsed with sConfigLeitorBio. Key 4
                        ' goes to the external reader. Parsing of each value is left to that
                        ' type's Parse.
                        DadosConfig.Leitor1 = sConfigLeitor.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_2 Then

                        DadosConfig.Leitor2 = sConfigLeitor.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_3 Then

                        DadosConfig.LeitorBiometria = sConfigLeitorBio.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_4 Then

                        DadosConfig.LeitorExterno = sConfigLeitor.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_LEITOR_5 Then

                        DadosConfig.Leitor5 = sConfigLeitor.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_TECLADO Then

                        DadosConfig.DirecaoTeclado = sConfigDirecaoTeclado.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_ENTRADA_DIGITAL1 Then

                        ' Inputs 3 and 4 are applied whenever their keys appear in the reply, even
                        ' though they are requested only for PRIMMESF.
                        DadosConfig.ConfigEntradaDigital1 = sConfigEntradaDig.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_ENTRADA_DIGITAL2 Then

                        DadosConfig.ConfigEntradaDigital2 = sConfigEntradaDig.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_ENTRADA_DIGITAL3 Then

                        DadosConfig.ConfigEntradaDigital3 = sConfigEntradaDig.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_ENTRADA_DIGITAL4 Then

                        DadosConfig.ConfigEntradaDigital4 = sConfigEntradaDig.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_RELE1 Then

                        DadosConfig.Rele1 = sConfigRele.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_RELE2 Then

                        DadosConfig.Rele2 = sConfigRele.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_RELE3 Then

                        DadosConfig.Rele3 = sConfigRele.Parse(PartesLinha(1))

                    ElseIf PartesLinha(0) = PC_CONFIG_TAMPER_EXTERNO Then

                        ' Unlike the other single-character settings, this one guards against an
                        ' empty value. An empty tamper value leaves the stored setting unchanged
                        ' instead of throwing.
                        If Not String.IsNullOrEmpty(PartesLinha(1)) Then

                            Select Case PartesLinha(1)(0).ToString

                                Case "D"
                                    DadosConfig.TamperExterno = ConfiguracoesTamper.Desabilitado
                                Case "A"
                                    DadosConfig.TamperExterno = ConfiguracoesTamper.Alerta
                                Case "B"
                                    DadosConfig.TamperExterno = ConfiguracoesTamper.Bloqueio
                                Case "S"
                                    DadosConfig.TamperExterno = ConfiguracoesTamper.AlertaMaisBloqueio

                            End Select

                        End If

                    ElseIf PartesLinha(0) = PC_CONFIG_MODO_CADASTRO Then
                        ' Automatic registration is True only for the exact value "A". Any other
                        ' value stores False.
                        DadosConfig.CadastroAutomatico = PartesLinha(1) = "A"
                    End If
                Next
            Catch ex As Exception
                ' Any exception while decoding or parsing, such as a missing "[" part or an empty
                ' single-character value, is reported as a communication error carrying the
                ' buffer-exceeded message.
                RetInterno.ErroComunicacao = True
                RetInterno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.TamanhoBufferExcedido)
                ' Returning here skips the write-back below. A reply that fails partway leaves
                ' DadosEquip.Config untouched, even if some fields were already parsed.
                Return RetInterno
            End Try

            ' Fields changed by the reply are merged with the untouched stored ones and written
            ' back in the stored format. This happens only after the whole reply has been parsed
            ' without an exception.
            DadosEquip.Config = RetornaStringConfigArquivo(DadosConfig)
            Return RetInterno
        Else
            Return RetInterno
        End If

    End Function

End Class
