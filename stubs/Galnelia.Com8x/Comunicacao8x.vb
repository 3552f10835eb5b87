' Stand-in for Galnelia.Com8x.Comunicacao8x (Henry 8x library): a session with a Henry Prisma/Primme terminal over a lent stream.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Fala com o relógio pelo Stream emprestado, no mesmo quadro do online (STX|tam|"01+CMD+00[+dados]"|XOR|ETX;
''' resposta "01+CMD+erro[+dados]"). Com Usuario informado faz o login RA/EA e cifra os dados com AES.
''' </summary>
Partial Public Class Comunicacao8x

    Public Event Mensagem(ByVal mensagem As String)
    Public Event FuncionarioNaoEncontrado(ByVal matricula As String)
    Public Event Sincronizou()

    Public Property IPRemoto As String
    Public Property PortaRemota As UShort
    Public Property DesativarICMP As Boolean
    Public Property Modelo As ModeloEquipamento
    Public Property Usuario As String
    Public Property SenhaUsuario As String
    Public Property ModoComunicacaoTcp As ModoTcp
    Public Property IpServidor As String
    Public Property TipoDeComunicacao As TipoComunicacao
    Public Property EhAgendamento As Boolean
    Public Property TipoDeBiometria As TipoBiometria
    Public Property CadastroDigitais As IDigitais8x

    Private Const FORMATO_DATA As String = "dd/MM/yyyy HH:mm:ss"
    Private ANSI As Encoding = Encoding.GetEncoding(1252)
    Private m_stream As Stream
    Private m_chave() As Byte
    Private m_cancelado As Boolean
    Private m_erro As String

    Public Function Conectar(ByVal stream As Stream) As ResultadoConectar
        m_stream = stream
        m_chave = Nothing
        m_cancelado = False
        If m_stream Is Nothing Then Return ResultadoConectar.NaoConectado
        If Not String.IsNullOrEmpty(Usuario) Then
            Dim chavePublica As String = Nothing
            If Comando("RA", "", chavePublica) <> ResultadoComunicacao.Ok Then Return ResultadoConectar.NaoConectado
            Dim partes() As String = chavePublica.Split("]"c)
            Dim chave(15) As Byte
            RandomNumberGenerator.Create().GetBytes(chave)
            Dim dados As String
            Using rsa As New RSACryptoServiceProvider()
                rsa.ImportParameters(New RSAParameters With {.Modulus = Convert.FromBase64String(partes(0)), .Exponent = Convert.FromBase64String(partes(1))})
                dados = Convert.ToBase64String(rsa.Encrypt(Encoding.UTF8.GetBytes(Usuario & "]" & SenhaUsuario & "]" & Convert.ToBase64String(chave)), False))
            End Using
            Select Case Comando("EA", dados, Nothing)
                Case ResultadoComunicacao.Ok : m_chave = chave
                Case ResultadoComunicacao.ErroEquipamento : Return ResultadoConectar.FalhaAutenticacao
                Case Else : Return ResultadoConectar.NaoConectado
            End Select
        End If
        Return If(Comando("RQ", "R", Nothing) = ResultadoComunicacao.Ok, ResultadoConectar.Conectado, ResultadoConectar.NaoConectado)
    End Function

    Public Sub Desconectar()
        m_stream = Nothing
        m_chave = Nothing
    End Sub

    Public Sub CancelarComunicacao()
        m_cancelado = True
    End Sub

    Public Function EnviaDataEHora(ByVal dados As sDadosDataHora) As ResultadoComunicacao
        Dim r = Comando("EH", dados.DataHora.ToString(FORMATO_DATA) & "]" & DataVerao(dados.VeraoInicio) & "]" & DataVerao(dados.VeraoFim), Nothing)
        If r = ResultadoComunicacao.Ok Then RaiseEvent Sincronizou()
        Return r
    End Function

    Public Function RecebeDataEHora(ByRef dados As sDadosDataHora) As ResultadoComunicacao
        Dim resposta As String = Nothing
        Dim r = Comando("RH", "", resposta)
        If r <> ResultadoComunicacao.Ok Then Return r
        Dim partes() As String = resposta.Split("]"c)
        Dim cultura = Globalization.CultureInfo.InvariantCulture
        dados.DataHora = Date.ParseExact(partes(0), FORMATO_DATA, cultura)
        dados.VeraoInicio = If(partes(1) = "", Date.MinValue, Date.ParseExact(partes(1), "dd/MM/yyyy", cultura))
        dados.VeraoFim = If(partes(2) = "", Date.MinValue, Date.ParseExact(partes(2), "dd/MM/yyyy", cultura))
        Return r
    End Function

    ''' <summary>Usuários "I[pis[nome[matricula[cartao" um por comando EU; as matrículas recusadas vão para listaErro.</summary>
    Public Function EnviaUsuario(ByVal lista() As sDadosUsuario, ByRef listaErro As List(Of String)) As ResultadoComunicacao
        If listaErro Is Nothing Then listaErro = New List(Of String)
        For i As Integer = 0 To lista.Length - 1
            If m_cancelado Then Return ResultadoComunicacao.Cancelado
            Dim u As sDadosUsuario = lista(i)
            RaiseEvent Mensagem(String.Format("Enviando funcionário {0} de {1}", i + 1, lista.Length))
            Dim r = Comando("EU", "1+I[" & u.Pis & "[" & u.Nome & "[" & u.Matricula & "[" & u.Cartao, Nothing)
            If r = ResultadoComunicacao.ErroEquipamento Then
                listaErro.Add(u.Matricula)
            ElseIf r <> ResultadoComunicacao.Ok Then
                Return r
            End If
        Next
        Return ResultadoComunicacao.Ok
    End Function

    Public Function ExcluirUsuario(ByVal usuario As DadosUsuarioHexa) As ResultadoComunicacao
        Return Comando("EU", "1+E[" & usuario.Pis & "[[" & usuario.Matricula & "[", Nothing)
    End Function

    Public Function RecebeStatus(ByVal consulta As TipoStatus, ByRef status As String) As ResultadoComunicacao
        Dim codigo As String = {"D", "U", "R", "RNC", "C"}(consulta)
        Dim resposta As String = Nothing
        Dim r = Comando("RQ", codigo, resposta)
        If r = ResultadoComunicacao.Ok Then status = resposta.Substring(resposta.IndexOf("]"c) + 1)
        Return r
    End Function

    ''' <summary>
    ''' Lê até quantReceber linhas AFD a partir do NSR valor (Todos: do NSR 1). Fim fica True quando
    ''' o relógio devolve menos linhas que o pedido.
    ''' </summary>
    Public Function RecebeRegistros(ByVal quantReceber As Integer, ByVal valor As Integer, ByVal tipo As TipoRecebimento, ByVal somenteRegistrosPonto As Boolean, ByRef registros As String, ByRef fim As Boolean) As ResultadoComunicacao
        If m_cancelado Then Return ResultadoComunicacao.Cancelado
        Dim resposta As String = Nothing
        Dim r = Comando("RR", "N]" & quantReceber & "]" & If(tipo = TipoRecebimento.Todos, 1, valor), resposta)
        If r <> ResultadoComunicacao.Ok Then Return r
        Dim linhas As New List(Of String)
        For Each linha As String In resposta.Substring(resposta.IndexOf("]"c) + 1).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If Not somenteRegistrosPonto OrElse (linha.Length > 10 AndAlso linha(9) = "3"c) Then linhas.Add(linha)
        Next
        registros = String.Join(vbCrLf, linhas.ToArray())
        fim = CInt(resposta.Substring(0, resposta.IndexOf("]"c))) < quantReceber
        Return r
    End Function

    Public Function EnviaEmpregador(ByRef dados As sDadosEmpregador) As ResultadoComunicacao
        Return Comando("EE", dados.TipoDocumento & "]" & dados.Documento & "]" & dados.Cei & "]" & dados.RazaoSocial & "]" & dados.Local, Nothing)
    End Function

    ''' <summary>Matrículas com digitais no relógio, em pacotes "L]limite}início" até um pacote vazio.</summary>
    Public Function ReceberListaDigitais(ByRef lista() As String, ByVal quantidadePorPacote As Integer) As ResultadoComunicacao
        If quantidadePorPacote <= 0 Then quantidadePorPacote = 10
        Dim todas As New List(Of String)
        Do
            If m_cancelado Then Return ResultadoComunicacao.Cancelado
            Dim resposta As String = Nothing
            Dim r = Comando("RD", "L]" & quantidadePorPacote & "}" & todas.Count, resposta)
            If r <> ResultadoComunicacao.Ok Then Return r
            Dim itens() As String = resposta.Substring(resposta.IndexOf("+"c) + 1).Split(New Char() {"]"c}, StringSplitOptions.RemoveEmptyEntries)
            If itens.Length = 0 Then Exit Do
            todas.AddRange(itens)
            RaiseEvent Mensagem(String.Format("Recebidas {0} matrículas com digitais", todas.Count))
        Loop
        lista = todas.ToArray()
        Return ResultadoComunicacao.Ok
    End Function

    ''' <summary>Envia as digitais do cadastro de cada matrícula: "D]matricula]dedo}template em Base64]...".</summary>
    Public Function EnviaDigitais(ByVal lista() As String) As ResultadoComunicacao
        For Each matricula As String In lista
            If m_cancelado Then Return ResultadoComunicacao.Cancelado
            Dim sb As New StringBuilder("D]" & matricula)
            Using tabela As DataTable = CadastroDigitais.RetornaDigitaisFuncionario(matricula, TipoDeBiometria)
                If tabela.Rows.Count = 0 Then
                    RaiseEvent FuncionarioNaoEncontrado(matricula)
                    Continue For
                End If
                For Each linha As DataRow In tabela.Rows
                    sb.Append("]" & linha("dedo").ToString() & "}" & Convert.ToBase64String(CType(linha("template"), Byte())))
                Next
            End Using
            RaiseEvent Mensagem("Enviando digitais de " & matricula)
            Dim r = Comando("ED", sb.ToString(), Nothing)
            If r <> ResultadoComunicacao.Ok Then Return r
        Next
        Return ResultadoComunicacao.Ok
    End Function

    ''' <summary>Traz as digitais de cada matrícula ("D]matricula" → "n+dedo}Base64]...") e as grava no cadastro no lugar das que havia.</summary>
    Public Function RecebeDigitais(ByVal lista() As String) As ResultadoComunicacao
        For Each matricula As String In lista
            If m_cancelado Then Return ResultadoComunicacao.Cancelado
            Dim resposta As String = Nothing
            Dim r = Comando("RD", "D]" & matricula, resposta)
            If r <> ResultadoComunicacao.Ok Then Return r
            RaiseEvent Mensagem("Recebendo digitais de " & matricula)
            Dim dedos() As String = resposta.Substring(resposta.IndexOf("+"c) + 1).Split(New Char() {"]"c}, StringSplitOptions.RemoveEmptyEntries)
            If dedos.Length = 0 Then Continue For
            CadastroDigitais.ApagaDigital(matricula, 255, TipoDeBiometria)
            For Each dedo As String In dedos
                Dim partes() As String = dedo.Split("}"c)
                If Not CadastroDigitais.SalvaDigital(matricula, CByte(partes(0)), Convert.FromBase64String(partes(1)), TipoDeBiometria) Then
                    RaiseEvent FuncionarioNaoEncontrado(matricula)
                    Exit For
                End If
            Next
        Next
        Return ResultadoComunicacao.Ok
    End Function

    Public Function ApagarDigitais(ByVal lista() As String) As ResultadoComunicacao
        For Each matricula As String In lista
            If m_cancelado Then Return ResultadoComunicacao.Cancelado
            Dim r = Comando("ED", "E]" & matricula, Nothing)
            If r <> ResultadoComunicacao.Ok Then Return r
        Next
        Return ResultadoComunicacao.Ok
    End Function

    Public Function EnviaConfiguracoes(ByRef dados As sDadosConfigs) As ResultadoComunicacao
        Dim sb As New StringBuilder()
        sb.Append("NR_EQUIP[" & dados.NumeroEquipamento & "]MSG_DISPLAY[" & dados.MensagemDisplay & "]VOLUME[" & dados.Volume)
        sb.Append("]BEEP_TECLADO[" & If(dados.BeepTeclado, "H", "D") & "]IP[" & dados.IP & "]MASC_SUBREDE[" & dados.MascaraSubRede)
        sb.Append("]GATEWAY[" & dados.Gateway & "]PORTA_TCP[" & dados.PortaTCP & "]")
        Return Comando("EC", sb.ToString(), Nothing)
    End Function

    Public Function RecebeConfiguracoes(ByRef dados As sDadosConfigs) As ResultadoComunicacao
        Dim resposta As String = Nothing
        Dim r = Comando("RC", "NR_EQUIP]MSG_DISPLAY]VOLUME]BEEP_TECLADO]IP]MASC_SUBREDE]GATEWAY]PORTA_TCP]", resposta)
        If r <> ResultadoComunicacao.Ok Then Return r
        For Each item As String In resposta.Split(New Char() {"]"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim p As Integer = item.IndexOf("["c)
            If p < 0 Then Continue For
            Dim valor As String = item.Substring(p + 1)
            Select Case item.Substring(0, p)
                Case "NR_EQUIP" : dados.NumeroEquipamento = CByte(valor)
                Case "MSG_DISPLAY" : dados.MensagemDisplay = valor
                Case "VOLUME" : dados.Volume = CByte(valor)
                Case "BEEP_TECLADO" : dados.BeepTeclado = (valor = "H")
                Case "IP" : dados.IP = valor
                Case "MASC_SUBREDE" : dados.MascaraSubRede = valor
                Case "GATEWAY" : dados.Gateway = valor
                Case "PORTA_TCP" : dados.PortaTCP = CUShort(valor)
            End Select
        Next
        Return r
    End Function

    Private Function DataVerao(ByVal data As Date) As String
        Return If(data = Date.MinValue, "", data.ToString("dd/MM/yyyy"))
    End Function

#Region " Quadros "

    ''' <summary>
    ''' Envia um comando e espera a sua resposta; quadros de outro comando (eventos EV que o relógio
    ''' manda sozinho, cifrados com a chave do online) voltam ao relógio, que os manda de novo ao online
    ''' depois da sessão. resposta recebe os dados após o campo de erro.
    ''' </summary>
    Private Function Comando(ByVal cmd As String, ByVal dados As String, ByRef resposta As String) As ResultadoComunicacao
        If m_stream Is Nothing Then Return ResultadoComunicacao.NaoConectado
        If m_cancelado Then Return ResultadoComunicacao.Cancelado
        Try
            Dim texto As String = "01+" & cmd & "+00" & If(String.IsNullOrEmpty(dados), "", "+" & dados)
            Dim quadro() As Byte = Quadro8x(Cifrar(ANSI.GetBytes(texto)))
            m_stream.Write(quadro, 0, quadro.Length)
            m_stream.Flush()
            For tentativa As Integer = 1 To 20
                Dim recebido() As Byte = LerQuadro()
                Dim partes() As String = {}
                Try
                    partes = ANSI.GetString(Decifrar(recebido)).Split(New Char() {"+"c}, 4)
                Catch ex As CryptographicException
                End Try
                If partes.Length < 3 OrElse partes(1) <> cmd Then
                    Dim devolvido() As Byte = Quadro8x(recebido)
                    m_stream.Write(devolvido, 0, devolvido.Length)
                    Continue For
                End If
                resposta = If(partes.Length > 3, partes(3), "")
                m_erro = partes(2).TrimStart("0"c)
                If m_erro = "" Then Return ResultadoComunicacao.Ok
                Return If(m_erro = "22", ResultadoComunicacao.UsuarioNaoEncontrado, ResultadoComunicacao.ErroEquipamento)
            Next
        Catch ex As Exception
        End Try
        Return ResultadoComunicacao.ErroComunicacao
    End Function

    Private Function LerQuadro() As Byte()
        Dim cabecalho() As Byte = LerBytes(3)
        Dim resto() As Byte = LerBytes(cabecalho(1) + cabecalho(2) * 256 + 2)
        Dim dados(resto.Length - 3) As Byte
        Array.Copy(resto, dados, dados.Length)
        Return dados
    End Function

    Private Function LerBytes(ByVal quantidade As Integer) As Byte()
        Dim buffer(quantidade - 1) As Byte
        Dim lidos As Integer = 0
        Do While lidos < quantidade
            Dim n As Integer = m_stream.Read(buffer, lidos, quantidade - lidos)
            If n <= 0 Then Throw New IOException("Conexão fechada")
            lidos += n
        Loop
        Return buffer
    End Function

    Private Shared Function Quadro8x(ByVal dados() As Byte) As Byte()
        Dim quadro(dados.Length + 4) As Byte
        quadro(0) = 2
        quadro(1) = CByte(dados.Length Mod 256)
        quadro(2) = CByte(dados.Length \ 256)
        dados.CopyTo(quadro, 3)
        For i As Integer = 1 To dados.Length + 2
            quadro(dados.Length + 3) = quadro(dados.Length + 3) Xor quadro(i)
        Next
        quadro(dados.Length + 4) = 3
        Return quadro
    End Function

    ''' <summary>Depois do login os dados vão como IV(16) + AES-CBC/PKCS7 com a chave enviada no EA.</summary>
    Private Function Cifrar(ByVal dados() As Byte) As Byte()
        If m_chave Is Nothing Then Return dados
        Using aes As Aes = Aes.Create()
            aes.Key = m_chave
            aes.GenerateIV()
            Dim cifrado() As Byte = aes.CreateEncryptor().TransformFinalBlock(dados, 0, dados.Length)
            Dim retorno(15 + cifrado.Length) As Byte
            aes.IV.CopyTo(retorno, 0)
            cifrado.CopyTo(retorno, 16)
            Return retorno
        End Using
    End Function

    Private Function Decifrar(ByVal dados() As Byte) As Byte()
        If m_chave Is Nothing Then Return dados
        Using aes As Aes = Aes.Create()
            aes.Key = m_chave
            Dim iv(15) As Byte
            Array.Copy(dados, iv, 16)
            aes.IV = iv
            Return aes.CreateDecryptor().TransformFinalBlock(dados, 16, dados.Length - 16)
        End Using
    End Function

#End Region

End Class
