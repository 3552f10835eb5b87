' Turns a device configuration record into a fixed-order block of "Key=Value" lines and back, and
' downloads offline access records from the device. RetornaStringConfigArquivo and
' RetornaConfigArquivo rely on the same line positions rather than the key names, so a setting
' added to one must be added at the same index in the other. RecebeRegistrosOffline parses the
' equipment's stored configuration with RetornaConfigArquivo, optionally connects, and calls
' LerRegistrosOffline with a rising index until an error code ends the loop. Records collect in
' the shared _registrosOffline list, which callers read with RetornaListaDadosOffline and empty
' with ApagaListaDadosOffline. On success the next index is saved under UltimoIndiceBatidas, so
' the next download resumes from that point.
Imports System.Security.Cryptography
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Partial Public Class HenryPrimmeAcesso

#Region "constantes"
#End Region

#Region "Variaveis"
    '   Variável que armazena o último código de erro do programa ou do equipamento

#End Region

#Region "Events"

    '   Evento de mensagens

#End Region

    ''' <summary>
    ''' Public entry to the shared status routine. It passes True as the first flag, while
    ''' RecebeRegistrosOffline calls RecebeStatusInterno with False and a new, empty stuEQUIPAMENTO.
    ''' The status text comes back through the ByRef valor.
    ''' </summary>
    Public Function RecebeStatus(ByRef DadosEquip As stuEQUIPAMENTO, ByVal status As TiposStatus, ByRef valor As String) As stuRESPOSTA_OFFLINE
        Return RecebeStatusInterno(True, DadosEquip, status, valor)
    End Function

    ''' <summary>
    ''' Each setting gets a fixed array slot, and RetornaConfigArquivo reads by that slot, not by
    ''' the key text. Enumerations are written as their numbers through CByte or CInt, so the reader
    ''' can convert the number back the same way. For example, LayoutTeclado is stored as its byte
    ''' value rather than its member name.
    ''' </summary>
    Public Function RetornaStringConfigArquivo(ByVal Config As sDadosConfigs) As String
        ' The bound 70 gives 71 slots, indices 0 to 70. A new setting must go in a new slot at the
        ' end, so that strings saved before it existed still line up when read.
        Dim linhas(70) As String
        linhas(0) = String.Format("AutoOn={0}", Config.AutoOn.ToString())
        linhas(1) = String.Format("BeepTeclado={0}", Config.BeepTeclado.ToString())
        linhas(2) = String.Format("Bio1N={0}", Config.Bio1N.ToString())
        linhas(3) = String.Format("ConexaoSegura={0}", Config.ConexaoSegura.ToString())
        linhas(4) = String.Format("EntradaDigital1={0}", Config.ConfigEntradaDigital1.ToString())
        linhas(5) = String.Format("EntradaDigital2={0}", Config.ConfigEntradaDigital2.ToString())
        linhas(6) = String.Format("CriptografiaAtivada={0}", Config.CriptografiaAtivida.ToString())
        ' Free-text values like this key, DNS, MensagemDisplay or SenhaMenu are written unchanged.
        ' The reader keeps only the text between the first and second '=' of each line, so these
        ' values must not contain '=' to survive a round trip.
        linhas(7) = String.Format("CriptografiaChave={0}", Config.CriptografiaChave)
        linhas(8) = String.Format("DirecaoPassBack={0}", Config.DirecaoPassBack.ToString())
        linhas(9) = String.Format("DNS={0}", Config.DNS)
        linhas(10) = String.Format("DSPModoRapido={0}", Config.DSPModoRapido.ToString())
        linhas(11) = String.Format("DSPQualideImagem={0}", Config.DSPQualidadeImagem.ToString())
        linhas(12) = String.Format("DSPSeguranca={0}", Config.DSPSeguranca.ToString())
        linhas(13) = String.Format("DSPSensibilidade={0}", Config.DSPSensibilidade.ToString())
        linhas(14) = String.Format("Gateway={0}", Config.GateWay)
        linhas(15) = String.Format("GerenciamentoInteligente={0}", Config.GerenciamentoInteligente.ToString())
        linhas(16) = String.Format("GravacaoCiclica={0}", Config.GravacaoCiclica.ToString())
        linhas(17) = String.Format("DirecaoTeclado={0}", Config.DirecaoTeclado.ToString())
        linhas(18) = String.Format("IP={0}", Config.IP)
        linhas(19) = String.Format("IPConexaoSegura={0}", Config.IPConexaoSegura)
        linhas(20) = String.Format("LatenciaOff={0}", Config.LatenciaOff.ToString())
        linhas(21) = String.Format("LayoutTeclado={0}", CByte(Config.LayoutTeclado).ToString())
        linhas(22) = String.Format("LeitorBiometria={0}", Config.LeitorBiometria.ToString())
        linhas(23) = String.Format("LeitorCartao={0}", CByte(Config.LeitorCartao).ToString())
        linhas(24) = String.Format("Leitor2={0}", Config.Leitor2.ToString())
        linhas(25) = String.Format("Leitor1={0}", Config.Leitor1.ToString())
        linhas(26) = String.Format("LeitorVerificaBiometria={0}", Config.LeitorVerificaBiometria.ToString())
        linhas(27) = String.Format("Luminosidade={0}", CByte(Config.Luminosidade).ToString())
        linhas(28) = String.Format("MAC={0}", Config.MAC)
        linhas(29) = String.Format("MascaraSubRede={0}", Config.MascaraSubRede)
        linhas(30) = String.Format("MensagemDisplay={0}", Config.MensagemDisplay)
        linhas(31) = String.Format("Modelo={0}", CByte(Config.Modelo).ToString())
        linhas(32) = String.Format("AcessoUsuario={0}", CByte(Config.AcessoUsuario).ToString())
        linhas(33) = String.Format("AtivaMaster={0}", Config.AtivaMaster.ToString())
        linhas(34) = String.Format("NumeroEquipamento={0}", Config.NumeroEquipamento.ToString())
        linhas(35) = String.Format("PortaTCP={0}", Config.PortaTCP.ToString())
        linhas(36) = String.Format("QualidadeMinimaCadastro={0}", Config.QualidadeMinimaCadastro.ToString())
        linhas(37) = String.Format("RegistrosGravados={0}", CByte(Config.RegistrosGravados).ToString())
        linhas(38) = String.Format("Rele1={0}", Config.Rele1.ToString())
        linhas(39) = String.Format("Rele2={0}", Config.Rele2.ToString())
        linhas(40) = String.Format("Rele3={0}", Config.Rele3.ToString())
        linhas(41) = String.Format("SenhaMenu={0}", Config.SenhaMenu)
        linhas(42) = String.Format("TamperExterno={0}", CByte(Config.TamperExterno).ToString())
        linhas(43) = String.Format("TimeoutOn={0}", Config.TimeoutOn.ToString())
        linhas(44) = String.Format("TipoComunicacao={0}", CByte(Config.TipoComunicacao).ToString())
        linhas(45) = String.Format("TipoValida={0}", CByte(Config.TipoValida).ToString())
        linhas(46) = String.Format("ValidacaoOff={0}", Config.ValidacaoOff.ToString())
        linhas(47) = String.Format("VelocidadeSerial={0}", Config.VelocidadeSerial.ToString())
        linhas(48) = String.Format("VerificaHorarios={0}", Config.VerificaHorarios.ToString())
        linhas(49) = String.Format("VerificaValidade={0}", Config.VerificaValidade.ToString())
        linhas(50) = String.Format("VersaoProduto={0}", Config.VersaoProduto)
        linhas(51) = String.Format("VersaoProtocolo={0}", Config.VersaoProtocolo)
        linhas(52) = String.Format("Volume={0}", Config.Volume.ToString())
        linhas(53) = String.Format("DHCP={0}", Config.DHCP.ToString())
        linhas(54) = String.Format("CadastroAutomatico={0}", Config.CadastroAutomatico.ToString())
        ' The key text here ("MensagemLinha1") differs from the property name. That is harmless
        ' because the reader ignores keys and uses only the slot index.
        linhas(55) = String.Format("MensagemLinha1={0}", CInt(Config.MensagemEntradaLinha1).ToString())
        linhas(56) = String.Format("MensagemEntradaLinha1Personalizada={0}", Config.MensagemEntradaLinha1Personalizada)
        linhas(57) = String.Format("MensagemLinha2={0}", CInt(Config.MensagemEntradaLinha2).ToString())
        linhas(58) = String.Format("MensagemEntradaLinha2Personalizada={0}", Config.MensagemEntradaLinha2Personalizada)
        linhas(59) = String.Format("MensagemSaidaLinha1={0}", CInt(Config.MensagemSaidaLinha1).ToString())
        linhas(60) = String.Format("MensagemSaidaLinha1Personalizada={0}", Config.MensagemSaidaLinha1Personalizada)
        linhas(61) = String.Format("MensagemSaidaLinha2={0}", CInt(Config.MensagemSaidaLinha2).ToString())
        linhas(62) = String.Format("MensagemSaidaLinha2Personalizada={0}", Config.MensagemSaidaLinha2Personalizada)
        linhas(63) = String.Format("TempoPassBack={0}", Config.TempoPassBack.ToString())
        linhas(64) = String.Format("UltimoIndiceBatidas={0}", Config.UltimoIndiceBatidas.ToString())
        linhas(65) = String.Format("DesativarICMP={0}", Config.DesativarICMP.ToString())
        linhas(66) = String.Format("EnvioArquivo={0}", Config.EnvioArquivo.ToString())
        linhas(67) = String.Format("LeitorExterno={0}", Config.LeitorExterno.ToString())
        linhas(68) = String.Format("Leitor5={0}", Config.Leitor5.ToString())
        linhas(69) = String.Format("EntradaDigital3={0}", Config.ConfigEntradaDigital3.ToString())
        linhas(70) = String.Format("EntradaDigital4={0}", Config.ConfigEntradaDigital4.ToString())
        ' Lines are joined with CrLf. The reader also accepts the Lf-only lines SalvaValorConfig writes on Mono.
        Return String.Join(vbCrLf, linhas)
    End Function

    ''' <summary>
    ''' Starts from a full set of defaults, then overwrites them from the text when it is not empty.
    ''' Slots 0 to 52 are read unconditionally, so a non-empty input must have at least 53 lines,
    ''' each containing '='. Otherwise indexing throws. Slots 53 to 70 are read only when present. A
    ''' parse failure here is not caught, so it reaches the caller.
    ''' </summary>
    Public Function RetornaConfigArquivo(ByVal sconfig As String) As sDadosConfigs
        If sconfig Is Nothing Then
            sconfig = ""
        End If
        ' vbCrLf comes first in the separator list so that a CrLf pair splits once instead of
        ' producing an extra empty line. StringSplitOptions.None keeps any genuinely empty lines,
        ' so later settings keep their slot numbers. An empty input yields a single empty element.
        Dim linhas As String() = sconfig.Split({vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
        ' Assigning Nothing resets every field of this structure to its zero value. Fields not
        ' given a default below (Modelo, TimeoutOn, DHCP, CadastroAutomatico, LeitorExterno,
        ' Leitor5, ConfigEntradaDigital3/4) keep that zero value unless the text supplies them.
        Dim config As sDadosConfigs = Nothing
        config.AutoOn = False
        config.BeepTeclado = True
        config.Bio1N = True
        config.Volume = 7
        config.ConexaoSegura = False
        ' Defaults are built with the same Parse methods used for stored values, so a default and
        ' a parsed value have the same form.
        config.ConfigEntradaDigital1 = sConfigEntradaDig.Parse("D")
        config.ConfigEntradaDigital2 = sConfigEntradaDig.Parse("D")
        config.CriptografiaAtivida = False
        config.CriptografiaChave = ""
        config.DirecaoPassBack = False
        config.TempoPassBack = 0UI
        config.DesativarICMP = False
        config.DirecaoTeclado = sConfigDirecaoTeclado.Parse("D")
        config.DNS = "192.168.0.1"
        config.DSPModoRapido = 51
        config.DSPQualidadeImagem = 49
        config.DSPSeguranca = 54
        config.DSPSensibilidade = 55
        config.GateWay = "192.168.0.1"
        config.GerenciamentoInteligente = False
        config.GravacaoCiclica = False
        config.IP = "192.168.0.1"
        config.IPConexaoSegura = ""
        config.LatenciaOff = 60
        config.LayoutTeclado = ConfiguracoesLayoutTeclado.ABNT2
        config.LeitorBiometria = sConfigLeitorBio.Parse("D")
        config.LeitorCartao = ConfiguracoesLeitores.Nenhum
        config.Leitor2 = sConfigLeitor.Parse("N")
        config.Leitor1 = sConfigLeitor.Parse("N")
        config.LeitorVerificaBiometria = False
        config.Luminosidade = TiposLuminosidade.Externa
        config.MAC = ""
        config.MascaraSubRede = "192.168.0.1"
        config.MensagemDisplay = " PRIMME ACESSO "
        config.AtivaMaster = False
        config.AcessoUsuario = TipoAcessoUsuario.LivreTodos
        config.NumeroEquipamento = 1
        config.PortaTCP = 3000
        config.QualidadeMinimaCadastro = 70
        config.RegistrosGravados = TiposGravacaoRegistro.Todos
        config.Rele1 = sConfigRele.Parse("D")
        config.Rele2 = sConfigRele.Parse("D")
        config.Rele3 = sConfigRele.Parse("D")
        config.SenhaMenu = ""
        config.TamperExterno = ConfiguracoesTamper.Desabilitado
        config.TipoComunicacao = TiposComunicacao.TCPIP
        config.TipoValida = TiposValidacoes.Offline
        config.ValidacaoOff = False
        config.VelocidadeSerial = 11520
        config.VerificaHorarios = False
        config.VerificaValidade = False
        config.VersaoProduto = ""
        config.VersaoProtocolo = ""
        config.MensagemEntradaLinha1 = TipoMensagensPadrao.Saudacao
        config.MensagemEntradaLinha1Personalizada = ""
        config.MensagemEntradaLinha2 = TipoMensagensPadrao.NomeDoEmpregado
        config.MensagemEntradaLinha2Personalizada = ""
        config.MensagemSaidaLinha1 = TipoMensagensPadrao.Saudacao
        config.MensagemSaidaLinha1Personalizada = ""
        config.MensagemSaidaLinha2 = TipoMensagensPadrao.NomeDoEmpregado
        config.MensagemSaidaLinha2Personalizada = ""
        config.UltimoIndiceBatidas = 0L
        config.EnvioArquivo = False
        ' A Nothing or empty input skips all parsing and returns the defaults unchanged, with
        ' Modelo left at its zero value.
        If Not String.IsNullOrEmpty(sconfig) Then
            ' Each value is the second piece after splitting on '='. CBool accepts the
            ' "True"/"False" text that Boolean.ToString wrote.
            config.AutoOn = CBool(linhas(0).Split("="c)(1))
            config.BeepTeclado = CBool(linhas(1).Split("="c)(1))
            config.Bio1N = CBool(linhas(2).Split("="c)(1))
            config.ConexaoSegura = CBool(linhas(3).Split("="c)(1))
            config.ConfigEntradaDigital1 = sConfigEntradaDig.Parse(linhas(4).Split("="c)(1))
            config.ConfigEntradaDigital2 = sConfigEntradaDig.Parse(linhas(5).Split("="c)(1))
            config.CriptografiaAtivida = CBool(linhas(6).Split("="c)(1))
            config.CriptografiaChave = linhas(7).Split("="c)(1)
            config.DirecaoPassBack = CBool(linhas(8).Split("="c)(1))
            config.DNS = linhas(9).Split("="c)(1)
            config.DSPModoRapido = CByte(linhas(10).Split("="c)(1))
            config.DSPQualidadeImagem = CByte(linhas(11).Split("="c)(1))
            config.DSPSeguranca = CByte(linhas(12).Split("="c)(1))
            config.DSPSensibilidade = CByte(linhas(13).Split("="c)(1))
            config.GateWay = linhas(14).Split("="c)(1)
            config.GerenciamentoInteligente = CBool(linhas(15).Split("="c)(1))
            config.GravacaoCiclica = CBool(linhas(16).Split("="c)(1))
            config.DirecaoTeclado = sConfigDirecaoTeclado.Parse(linhas(17).Split("="c)(1))
            config.IP = linhas(18).Split("="c)(1)
            config.IPConexaoSegura = linhas(19).Split("="c)(1)
            config.LatenciaOff = CUShort(linhas(20).Split("="c)(1))
            ' The byte is cast straight to the enumeration without checking that it is a defined
            ' member. Any value from 0 to 255 is accepted here.
            config.LayoutTeclado = CType(CByte(linhas(21).Split("="c)(1)), ConfiguracoesLayoutTeclado)
            config.LeitorBiometria = sConfigLeitorBio.Parse(linhas(22).Split("="c)(1))
            config.LeitorCartao = CType(CByte(linhas(23).Split("="c)(1)), ConfiguracoesLeitores)
            config.Leitor2 = sConfigLeitor.Parse(linhas(24).Split("="c)(1))
            config.Leitor1 = sConfigLeitor.Parse(linhas(25).Split("="c)(1))
            config.LeitorVerificaBiometria = CBool(linhas(26).Split("="c)(1))
            config.Luminosidade = CType(CByte(linhas(27).Split("="c)(1)), TiposLuminosidade)
            config.MAC = linhas(28).Split("="c)(1)
            config.MascaraSubRede = linhas(29).Split("="c)(1)
            config.MensagemDisplay = linhas(30).Split("="c)(1)
            ' Modelo is read unconditionally and has no default above. RecebeRegistrosOffline uses
            ' it to choose the starting index and whether to query the pending count.
            config.Modelo = CType(CByte(linhas(31).Split("="c)(1)), TiposModelo)
            config.AcessoUsuario = CType(CByte(linhas(32).Split("="c)(1)), TipoAcessoUsuario)
            config.AtivaMaster = CBool(linhas(33).Split("="c)(1))
            config.NumeroEquipamento = CByte(linhas(34).Split("="c)(1))
            config.PortaTCP = CUShort(linhas(35).Split("="c)(1))
            config.QualidadeMinimaCadastro = CByte(linhas(36).Split("="c)(1))
            config.RegistrosGravados = CType(CByte(linhas(37).Split("="c)(1)), TiposGravacaoRegistro)
            config.Rele1 = sConfigRele.Parse(linhas(38).Split("="c)(1))
            config.Rele2 = sConfigRele.Parse(linhas(39).Split("="c)(1))
            config.Rele3 = sConfigRele.Parse(linhas(40).Split("="c)(1))
            config.SenhaMenu = linhas(41).Split("="c)(1)
            config.TamperExterno = CType(CByte(linhas(42).Split("="c)(1)), ConfiguracoesTamper)
            ' TimeoutOn gets no default above, so it is only set when the text has this slot.
            config.TimeoutOn = CInt(linhas(43).Split("="c)(1))
            config.TipoComunicacao = CType(CByte(linhas(44).Split("="c)(1)), TiposComunicacao)
            config.TipoValida = CType(CByte(linhas(45).Split("="c)(1)), TiposValidacoes)
            config.ValidacaoOff = CBool(linhas(46).Split("="c)(1))
            config.VelocidadeSerial = CInt(linhas(47).Split("="c)(1))
            config.VerificaHorarios = CBool(linhas(48).Split("="c)(1))
            config.VerificaValidade = CBool(linhas(49).Split("="c)(1))
            config.VersaoProduto = linhas(50).Split("="c)(1)
            config.VersaoProtocolo = linhas(51).Split("="c)(1)
            config.Volume = CByte(linhas(52).Split("="c)(1))
            ' Length >= 54 means index 53 exists. Each later setting is guarded the same way, so
            ' shorter strings saved before these settings existed still load. For example, a
            ' 66-line string (indices 0 to 65) sets DesativarICMP, but leaves EnvioArquivo at its
            ' False default and LeitorExterno, Leitor5 and EntradaDigital3/4 at zero values.
            If linhas.Length >= 54 Then
                config.DHCP = CBool(linhas(53).Split("="c)(1))
            End If
            If linhas.Length >= 55 Then
                config.CadastroAutomatico = CBool(linhas(54).Split("="c)(1))
            End If
            If linhas.Length >= 56 Then
                config.MensagemEntradaLinha1 = CType(CInt(linhas(55).Split("="c)(1)), TipoMensagensPadrao)
            End If
            If linhas.Length >= 57 Then
                config.MensagemEntradaLinha1Personalizada = linhas(56).Split("="c)(1)
            End If
            If linhas.Length >= 58 Then
                config.MensagemEntradaLinha2 = CType(CInt(linhas(57).Split("="c)(1)), TipoMensagensPadrao)
            End If
            If linhas.Length >= 59 Then
                config.MensagemEntradaLinha2Personalizada = linhas(58).Split("="c)(1)
            End If
            If linhas.Length >= 60 Then
                config.MensagemSaidaLinha1 = CType(CInt(linhas(59).Split("="c)(1)), TipoMensagensPadrao)
            End If
            If linhas.Length >= 61 Then
                config.MensagemSaidaLinha1Personalizada = linhas(60).Split("="c)(1)
            End If
            If linhas.Length >= 62 Then
                config.MensagemSaidaLinha2 = CType(CInt(linhas(61).Split("="c)(1)), TipoMensagensPadrao)
            End If
            If linhas.Length >= 63 Then
                config.MensagemSaidaLinha2Personalizada = linhas(62).Split("="c)(1)
            End If
            If linhas.Length >= 64 Then
                config.TempoPassBack = CUInt(linhas(63).Split("="c)(1))
            End If
            If linhas.Length >= 65 Then
                ' This slot holds the resume index that RecebeRegistrosOffline reads and later
                ' saves again.
                config.UltimoIndiceBatidas = CLng(linhas(64).Split("="c)(1))
            End If
            If linhas.Length >= 66 Then
                config.DesativarICMP = CBool(linhas(65).Split("="c)(1))
            End If
            If linhas.Length >= 67 Then
                config.EnvioArquivo = CBool(linhas(66).Split("="c)(1))
            End If
            If linhas.Length >= 68 Then
                config.LeitorExterno = sConfigLeitor.Parse(linhas(67).Split("="c)(1))
            End If
            If linhas.Length >= 69 Then
                config.Leitor5 = sConfigLeitor.Parse(linhas(68).Split("="c)(1))
            End If
            If linhas.Length >= 70 Then
                config.ConfigEntradaDigital3 = sConfigEntradaDig.Parse(linhas(69).Split("="c)(1))
            End If
            If linhas.Length >= 71 Then
                config.ConfigEntradaDigital4 = sConfigEntradaDig.Parse(linhas(70).Split("="c)(1))
            End If
        End If
        ' Every parse, including the empty-input path, overwrites the instance's ModeloEquipamento
        ' with the parsed or zero model.
        ModeloEquipamento = config.Modelo
        Return config
    End Function

    ''' <summary>
    ''' RecebeRegistrosOffline never empties this list itself. Callers must clear it between
    ''' downloads, or the next RegistrosProcessados count will include records left over from
    ''' before.
    ''' </summary>
    Public Sub ApagaListaDadosOffline()
        _registrosOffline.Clear()
    End Sub

    ''' <summary>
    ''' Returns the field itself, so the caller holds the same list instance. A later
    ''' ApagaListaDadosOffline also empties the list the caller is holding.
    ''' </summary>
    Public Function RetornaListaDadosOffline() As List(Of stuDADOSOFFLINE)
        Return _registrosOffline
    End Function

    ''' <summary>
    ''' With NaoConectar = True the caller owns the connection, and this method neither connects nor
    ''' disconnects. The result reports either a communication error with a message or the number of
    ''' records held in _registrosOffline.
    ''' </summary>
    Public Function RecebeRegistrosOffline(ByVal DadosEquip As stuEQUIPAMENTO, Optional ByVal NaoConectar As Boolean = False) As stuRESPOSTA_OFFLINE
        Dim retorno As stuRESPOSTA_OFFLINE = Nothing
        ' The configuration is parsed before the Try block. A malformed stored string therefore
        ' throws to the caller before any connection is opened.
        Dim config As sDadosConfigs = RetornaConfigArquivo(DadosEquip.Config)
        Dim valor As String = ""
        Dim indiceBatida As Long = 1L

        If Not NaoConectar Then
            Dim resultadoConexao As ResultadoConectar = Conectar(DadosEquip)
            ' A non-zero connect result returns at once. No Desconectar is needed because nothing
            ' was opened.
            If resultadoConexao <> 0 Then
                retorno.ErroComunicacao = True
                retorno.MensagemErro = RetornaMensagemErro(resultadoConexao)
                Return retorno
            End If
            If Not IsConnected Then
                retorno.ErroComunicacao = True
                retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.ErroConexao)
                Return retorno
            End If
        End If

        Try
            ' PRIMMESF treats a stored index of 0 as 1, while other models use the stored value as
            ' is. A stored 0 starts PRIMMESF at 1 and the others at 0; a stored 42 starts both at
            ' 42.
            If config.Modelo <> TiposModelo.PRIMMESF Then
                indiceBatida = config.UltimoIndiceBatidas
            Else
                indiceBatida = If(config.UltimoIndiceBatidas = 0L, 1L, config.UltimoIndiceBatidas)
            End If

            ' Only models other than ARGOS and PRIMMESF first ask the device how many records are
            ' pending. The other two go straight to the read loop.
            If Not (config.Modelo = TiposModelo.ARGOS) And Not (config.Modelo = TiposModelo.PRIMMESF) Then
                retorno = RecebeStatusInterno(False, New stuEQUIPAMENTO, TiposStatus.QtdeRegistrosNaoColetados, valor)
                If retorno.ErroComunicacao Then
                    retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.ErroConexao)
                    ' Exit Try skips the read loop but still reaches Desconectar. ErroComunicacao
                    ' stays True, so the saved index is not changed.
                    Exit Try
                End If
                ' When the device reports "0", the loop is skipped and retorno carries no error.
                ' The success path still runs: the unchanged index is saved again, and the "no
                ' records" message is raised if the list is empty.
                If valor = "0" Then
                    Exit Try
                End If
                RaiseEvent Mensagem(valor & " " & modPRINCIPAL.Traducao.TraduzPalavra("registros online/offline", False, False).ToLower() & " " & modPRINCIPAL.Traducao.TraduzPalavra("para receber", False, False))
            End If

            ' The loop has no normal exit. It ends only when LerRegistrosOffline reports an error
            ' or an exception is thrown, and the code left in myUltimoCodigoErro decides whether
            ' that counts as success.
            Do
                retorno = LerRegistrosOffline(DadosEquip, config, indiceBatida)
                If retorno.ErroComunicacao Then
                    ' On PRIMMESF, code "50" is turned into success. On other models "50" stays an
                    ' error, because only the "240" check below applies to them.
                    If config.Modelo = TiposModelo.PRIMMESF AndAlso myUltimoCodigoErro = "50" Then
                        retorno.ErroComunicacao = False
                        retorno.MensagemErro = ""
                        Exit Do
                    End If
                    ' Code "240" clears the error for any model. Any other code leaves
                    ' ErroComunicacao set, which skips saving the index.
                    If myUltimoCodigoErro = "240" Then
                        retorno.ErroComunicacao = False
                        retorno.MensagemErro = ""
                    End If
                    Exit Do
                End If

                ' The index advances only after a successful read, so the saved value is the first
                ' index not yet read. Example: starting at 5, reads at 5, 6 and 7 succeed, the
                ' read at 8 returns "240", and 8 is saved.
                indiceBatida += 1

                ' Progress is reported only when the list is non-empty and its size changed since
                ' the last pass. _quantidadeRegistrosJaRecebidos is an instance field that keeps
                ' its value from the previous call.
                If _registrosOffline.Count <> 0 AndAlso _quantidadeRegistrosJaRecebidos <> _registrosOffline.Count Then
                    RaiseEvent Mensagem(CStr(_registrosOffline.Count) & " " & modPRINCIPAL.Traducao.TraduzPalavra("recebidos", False, False).ToLower())
                End If
                _quantidadeRegistrosJaRecebidos = _registrosOffline.Count
            Loop
        Catch ex As Exception
            ' The exception is logged and marked as a communication error, so the index is not
            ' saved. The Catch does not return, so Desconectar still runs below.
            modPRINCIPAL.GravaErro(ex)
            retorno.ErroComunicacao = True
            retorno.MensagemErro = RetornaMensagemErro(ResultadosComunicacao.ErroInesperado) & " " & ex.Message
        End Try

        ' Only a connection opened by this call is closed. With NaoConectar the caller's
        ' connection stays open.
        If Not NaoConectar Then
            Desconectar()
        End If

        If Not retorno.ErroComunicacao Then
            ' The count is the whole shared list, including any records that were in it before
            ' this call.
            retorno.RegistrosProcessados = _registrosOffline.Count
            If _registrosOffline.Count = 0 Then
                RaiseEvent Mensagem(modPRINCIPAL.Traducao.TraduzPalavra("Não há registros a receber", False, False))
            End If
            config.UltimoIndiceBatidas = indiceBatida
            ' The new index is saved under the same key name that RetornaStringConfigArquivo
            ' writes at slot 64, so the next download resumes from it.
            modPRINCIPAL.SalvaValorConfig("UltimoIndiceBatidas", indiceBatida.ToString())
        End If

        Return retorno
    End Function
End Class
