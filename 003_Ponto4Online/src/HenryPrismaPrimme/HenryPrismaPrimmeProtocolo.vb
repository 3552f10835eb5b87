Imports System.Security.Cryptography

Namespace HenryPrismaPrimme
    ''' <summary>
    ''' Quadros do protocolo Henry (STX | tam_lo | tam_hi | dados | XOR | ETX), como o HenryPrimmeAcesso
    ''' da parte 001 os monta, e a sessão cifrada dos relógios com criptografia: RA entrega a chave
    ''' pública RSA (módulo e expoente em Base64), EA leva usuário, senha e a chave AES da sessão
    ''' cifradas com ela; depois disso os dados de cada quadro vão como IV(16) + AES-CBC.
    ''' </summary>
    Public Class HenryPrismaPrimmeProtocolo

        Public Enum TiposStatus As Byte
            QuantidadeRegistrosTotais = 2
        End Enum

        Private Const INDICE_MENSAGEM As String = "01"
        Private Const VERSAO_COMANDO As String = "00"

        Private ANSI As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        Private chaveSessao() As Byte

        ''' <summary>Quadro completo de um comando: "01+CMD+00[+dados]".</summary>
        Public Function MontaBufferPadrao(ByVal comando As String, ByVal dados As String) As Byte()
            Dim texto As String = INDICE_MENSAGEM & "+" & comando & "+" & VERSAO_COMANDO
            If Not String.IsNullOrEmpty(dados) Then texto &= "+" & dados
            Return MontaQuadro(ANSI.GetBytes(texto))
        End Function

        Public Shared Function MontaQuadro(ByVal dados() As Byte) As Byte()
            Dim quadro(dados.Length + 4) As Byte
            quadro(0) = 2
            quadro(1) = CByte(dados.Length Mod 256)
            quadro(2) = CByte(dados.Length \ 256)
            Array.Copy(dados, 0, quadro, 3, dados.Length)
            quadro(dados.Length + 3) = CheckSum(quadro, 1, dados.Length + 2)
            quadro(dados.Length + 4) = 3
            Return quadro
        End Function

        Private Shared Function CheckSum(ByVal buffer() As Byte, ByVal inicio As Integer, ByVal quantidade As Integer) As Byte
            Dim chk As Byte = 0
            For i As Integer = inicio To inicio + quantidade - 1
                chk = chk Xor buffer(i)
            Next
            Return chk
        End Function

        ''' <summary>
        ''' Confere a resposta (os bytes após o cabeçalho): o campo entre o segundo e o terceiro "+",
        ''' sem zeros à esquerda, deve estar vazio.
        ''' </summary>
        Public Function ConferirRetornoComunicacao(ByVal buffer() As Byte) As Boolean
            If buffer Is Nothing OrElse buffer.Length < 9 Then Return False
            Dim campos() As String = ANSI.GetString(buffer, 0, buffer.Length - 2).Split("+"c)
            If campos.Length < 3 Then Return False
            Return campos(2).TrimStart("0"c) = ""
        End Function

        ''' <summary>Os dados após o terceiro "+", sem o XOR e o ETX do fim.</summary>
        Public Function LimparBufferResposta(ByVal buffer() As Byte) As Byte()
            Dim contador As Integer = 0
            For i As Integer = 0 To buffer.Length - 3
                If buffer(i) = 43 Then contador += 1
                If contador = 3 Then
                    Dim dados(buffer.Length - i - 4) As Byte
                    Array.Copy(buffer, i + 1, dados, 0, dados.Length)
                    Return dados
                End If
            Next
            Return New Byte() {}
        End Function

        ''' <summary>RR por NSR: "N]quantidade]primeiro NSR".</summary>
        Public Function RetornarDadosBufferReceberRegistros(ByVal nsr As Integer, ByVal quantidade As Integer) As String
            Return "N]" & quantidade & "]" & nsr
        End Function

        ''' <summary>RQ da quantidade de registros totais: "R".</summary>
        Public Function RetornarDadosBufferReceberStatus(ByVal status As TiposStatus) As String
            Return "R"
        End Function

        ''' <summary>
        ''' Dados do EA: "usuario]senha]chave AES em Base64" cifrado com a chave pública RSA
        ''' (PKCS#1 v1.5), em Base64. A chave AES nova fica guardada para a sessão.
        ''' </summary>
        Public Function MontarBufferEnvioChavePrivada(ByVal usuario As String, ByVal senha As String, ByVal modulo() As Byte, ByVal expoente() As Byte) As String
            Dim chave(15) As Byte
            Using gerador As RandomNumberGenerator = RandomNumberGenerator.Create()
                gerador.GetBytes(chave)
            End Using
            Dim texto As String = usuario & "]" & senha & "]" & Convert.ToBase64String(chave)
            Using rsa As New RSACryptoServiceProvider()
                rsa.ImportParameters(New RSAParameters With {.Modulus = modulo, .Exponent = expoente})
                chaveSessao = chave
                Return Convert.ToBase64String(rsa.Encrypt(System.Text.Encoding.UTF8.GetBytes(texto), False))
            End Using
        End Function

        ''' <summary>Recebe um quadro aberto e devolve o quadro com os dados cifrados (IV + AES-CBC).</summary>
        Public Function CriptografarPacoteEnvio(ByVal quadro() As Byte) As Byte()
            Dim tamanho As Integer = quadro(1) + quadro(2) * 256
            Using aes As Aes = CriarAes()
                aes.GenerateIV()
                Using cifra As ICryptoTransform = aes.CreateEncryptor()
                    Dim cifrado() As Byte = cifra.TransformFinalBlock(quadro, 3, tamanho)
                    Dim dados(aes.IV.Length + cifrado.Length - 1) As Byte
                    aes.IV.CopyTo(dados, 0)
                    cifrado.CopyTo(dados, aes.IV.Length)
                    Return MontaQuadro(dados)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Recebe os bytes após o cabeçalho (IV + cifra, XOR, ETX) e devolve os dados abertos seguidos
        ''' de XOR e ETX, como chegaria um quadro aberto.
        ''' </summary>
        Public Function AesDescriptografar(ByVal buffer() As Byte) As Byte()
            Using aes As Aes = CriarAes()
                Dim iv(15) As Byte
                Array.Copy(buffer, iv, 16)
                aes.IV = iv
                Using decifra As ICryptoTransform = aes.CreateDecryptor()
                    Dim dados() As Byte = decifra.TransformFinalBlock(buffer, 16, buffer.Length - 18)
                    Dim quadro() As Byte = MontaQuadro(dados)
                    Dim retorno(dados.Length + 1) As Byte
                    Array.Copy(quadro, 3, retorno, 0, retorno.Length)
                    Return retorno
                End Using
            End Using
        End Function

        Private Function CriarAes() As Aes
            Dim aes As Aes = Aes.Create()
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            aes.Key = chaveSessao
            Return aes
        End Function

    End Class
End Namespace
