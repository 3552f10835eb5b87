Imports ComunicacaoPrimmeAcesso.HenryPrimmeAcesso
Imports Galnelia.Traducao
Imports System.IO
Imports System.Text
Imports System.Threading

Module modPRINCIPAL

    Public Traducao As New Galnelia.Traducao.Traducao
    Public Delegate Sub VoidAction()
    ''' <summary>
    ''' EncryptData and DecryptData both derive their TripleDES key from this constant by hashing it
    ''' with MD5, so any change to it makes every value encrypted earlier impossible to decrypt.
    ''' </summary>
    Private Const minhaChave = "<CHAVE_SECRETA>"

    ''' <summary>
    ''' The members have explicit values, so reordering them does not change the integers they
    ''' convert to or that are stored for them.
    ''' </summary>
    Public Enum TipoLeitora
        Nenhum = 0
        CodigoBarras = 1
        Wiegand = 2
        Abatrack2 = 3
        ProximidadeBarras = 4
    End Enum
    Public Enum TipoCorte
        Parcial
        Total
    End Enum
    Public Enum TipoLuminosidade
        Externo
        Interno
    End Enum
    Public Enum TipoLayoutTecladoUSB
        ABNT2
        USA
    End Enum

    Public Structure ConfiguracoesCadastroDigitais
        Dim DetectarCentroDedo As Boolean
        Dim MinimoDigitais As Integer
        Dim QualidadeMinima As Integer

    End Structure

    ''' <summary>
    ''' This is a Structure, so assigning Configs to a local variable copies it, and changes made to
    ''' that copy never reach the module-level field.
    ''' </summary>
    Public Structure stuCONFIGS
        ''' <summary>
        ''' RetornaNomeArquivoConfigs appends the file name straight onto this path with no
        ''' separator, so it must already end with a backslash.
        ''' </summary>
        Dim AppPath As String
        Dim TipoComu As TiposComunicacao
        Dim IP As String
        ''' <summary>
        ''' This is kept as text but passed through CInt when the config file name is built, so it
        ''' must hold a numeric string or that call throws.
        ''' </summary>
        Dim Numero As String
        Dim DataAutomatico As Boolean
        Dim FuncionariosAutomatico As Boolean
        Dim BatidasAutomatico As Boolean
        Dim HorariosAutomatico As Boolean
        Dim AcionamentosAutomatico As Boolean
    End Structure

    Public Configs As New stuCONFIGS
    Public ListaEquipamentosBobina As New List(Of Integer)

    Public ConfiguracaoCadastroDigitais As ConfiguracoesCadastroDigitais

#Region "Rotinas de Uso Geral"

    ''' <summary>
    ''' Centres controle inside pai. When pai's direct base type is Form, 34 is first taken from the
    ''' height to allow for the title bar. For example, a 400x300 form and a 100x50 control give
    ''' TotalAltura 266 and a location of (150, 108). Any exception while setting Location is
    ''' swallowed.
    ''' </summary>
    Public Sub CentralizaObjeto(ByVal controle As Control, ByVal pai As Control)
        Dim TotalAltura As Integer = pai.Height
        If pai.GetType().BaseType() Is GetType(Form) Then
            TotalAltura -= 34 'Título do Form
        End If
        Try
            With controle
                .Location = New Point((pai.Width \ 2) - (.Width \ 2), (TotalAltura \ 2) - (.Height \ 2))
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Appends a dashed separator, the time, the message, the inner exception (or a blank line),
    ''' the source and the stack trace to Log-Erros.txt in the startup folder.
    ''' </summary>
    Public Sub GravaErro(ByVal e As Exception)
        Dim Texto As StringBuilder = New StringBuilder
        Texto.AppendLine(StrDup(30, "-"))
        Texto.AppendLine(Now.ToString)
        Texto.AppendLine(e.Message)
        If IsNothing(e.InnerException) Then
            Texto.AppendLine("")
        Else
            Texto.AppendLine(e.InnerException.ToString)
        End If
        Texto.AppendLine(e.Source)
        Texto.AppendLine(e.StackTrace)
        ' Up to 10 attempts with a 500 ms pause between them let a briefly locked file clear,
        ' giving about five seconds at most. If every attempt fails, the entry is dropped
        ' silently.
        For t As Integer = 1 To 10
            Try
                Using oSW As StreamWriter = New StreamWriter(Application.StartupPath & "\Log-Erros.txt", True, System.Text.Encoding.Default)
                    oSW.WriteLine(Texto)
                    oSW.Close()
                End Using
                Exit For
            Catch ex As Exception
                Thread.Sleep(500)
            End Try
        Next


    End Sub
    ''' <summary>
    ''' Clears the selection first, so the combo is left with nothing selected when no match is
    ''' found. Each item must be a DataRowView, or CType throws. Only the first column is compared,
    ''' as exact, case-sensitive text. When nothing matches, the function falls through to its
    ''' default result of False.
    ''' </summary>
    Public Function Procura_Item_Combo(ByRef xCOMBO As Galnelia.ControlsNet.secCOMBOBOX, ByVal xTEXTO As String) As Boolean
        xCOMBO.SelectedIndex = -1
        For i As Integer = 0 To xCOMBO.Items.Count - 1
            If CType(xCOMBO.Items(i), DataRowView).Row.Item(0).ToString = xTEXTO Then
                xCOMBO.SelectedIndex = i
                Procura_Item_Combo = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' The two arrays are parallel: the character at index i in xArrASCComAcento is replaced
    ''' everywhere in the word by the one at the same index in xArrASCSemAcento. Characters missing
    ''' from the table pass through unchanged.
    ''' </summary>
    Public Function Tira_Acentos(ByVal Palavra As String) As String
        Dim xArrASCSemAcento(36), xArrASCComAcento(36) As Char
        Dim j, i As Integer
        xArrASCComAcento(0) = "à"c
        xArrASCSemAcento(0) = "a"c
        xArrASCComAcento(1) = "À"c
        xArrASCSemAcento(1) = "A"c
        xArrASCComAcento(2) = "º"c
        xArrASCSemAcento(2) = "o"c
        xArrASCComAcento(3) = "Ã"c
        xArrASCSemAcento(3) = "A"c
        xArrASCComAcento(4) = "Â"c
        xArrASCSemAcento(4) = "A"c
        xArrASCComAcento(5) = "Á"c
        xArrASCSemAcento(5) = "A"c
        xArrASCComAcento(6) = "Ä"c
        xArrASCSemAcento(6) = "A"c
        xArrASCComAcento(7) = "Ç"c
        xArrASCSemAcento(7) = "C"c
        xArrASCComAcento(8) = "É"c
        xArrASCSemAcento(8) = "E"c
        xArrASCComAcento(9) = "Ê"c
        xArrASCSemAcento(9) = "E"c
        xArrASCComAcento(10) = "Ë"c
        xArrASCSemAcento(10) = "E"c
        xArrASCComAcento(11) = "Î"c
        xArrASCSemAcento(11) = "I"c
        xArrASCComAcento(12) = "Ó"c
        xArrASCSemAcento(12) = "O"c
        xArrASCComAcento(13) = "Ô"c
        xArrASCSemAcento(13) = "O"c
        xArrASCComAcento(14) = "Õ"c
        xArrASCSemAcento(14) = "O"c
        xArrASCComAcento(15) = "Ö"c
        xArrASCSemAcento(15) = "O"c
        xArrASCComAcento(16) = "Ú"c
        xArrASCSemAcento(16) = "U"c
        xArrASCComAcento(17) = "Ü"c
        xArrASCSemAcento(17) = "U"c
        xArrASCComAcento(18) = "á"c
        xArrASCSemAcento(18) = "a"c
        xArrASCComAcento(19) = "â"c
        xArrASCSemAcento(19) = "a"c
        xArrASCSemAcento(20) = "a"c
        xArrASCComAcento(21) = "ä"c
        xArrASCSemAcento(21) = "a"c
        xArrASCComAcento(22) = "ç"c
        xArrASCSemAcento(22) = "c"c
        xArrASCComAcento(23) = "é"c
        xArrASCSemAcento(23) = "e"c
        xArrASCComAcento(24) = "ê"c
        xArrASCSemAcento(24) = "e"c
        xArrASCComAcento(25) = "ë"c
        xArrASCSemAcento(25) = "e"c
        xArrASCComAcento(26) = "í"c
        xArrASCSemAcento(26) = "i"c
        xArrASCComAcento(27) = "ó"c
        xArrASCSemAcento(27) = "o"c
        xArrASCComAcento(28) = "ô"c
        xArrASCSemAcento(28) = "o"c
        xArrASCComAcento(29) = "õ"c
        xArrASCSemAcento(29) = "o"c
        xArrASCComAcento(30) = "ö"c
        xArrASCSemAcento(30) = "o"c
        xArrASCComAcento(31) = "ú"c
        xArrASCSemAcento(31) = "u"c
        xArrASCComAcento(32) = "ã"c
        xArrASCSemAcento(32) = "a"c
        xArrASCComAcento(33) = "ü"c
        xArrASCSemAcento(33) = "u"c
        xArrASCComAcento(34) = "Í"c
        xArrASCSemAcento(34) = "I"c
        xArrASCComAcento(35) = "Ã"c
        xArrASCSemAcento(35) = "A"c
        xArrASCComAcento(36) = "Ú"c
        xArrASCSemAcento(36) = "U"c
        ' IndexOf is only a guard. Replace changes every occurrence in one call, so each table
        ' entry is applied at most once.
        For i = 0 To xArrASCComAcento.Length - 1
            j = Palavra.IndexOf(xArrASCComAcento(i))
            If j <> -1 Then Palavra = Palavra.Replace(xArrASCComAcento(i), xArrASCSemAcento(i))
        Next
        Return Palavra
    End Function
    ''' <summary>
    ''' Trims the text, then returns it from the first character that is not '0'. For example, "
    ''' 00120 " becomes "120". Nothing, blank or all-zero input such as "000" gives "", which
    ''' ValidaPIS relies on to reject all-zero numbers.
    ''' </summary>
    Public Function TiraZerosEsquerda(ByVal texto As String) As String
        Dim res As String = ""
        If texto IsNot Nothing Then
            texto = texto.Trim()
            For i As Integer = 0 To texto.Length - 1
                If texto.Chars(i) <> "0"c Then
                    res = texto.Substring(i)
                    Exit For
                End If
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes with TripleDES in ECB mode, using the MD5 hash of minhaChave as a
    ''' 16-byte key, and returns the result as Base64. An empty string comes back unchanged rather
    ''' than encrypted.
    ''' </summary>
    Public Function EncryptData(ByVal xDATA As String) As String
        If xDATA = "" Then Return ""

        Dim TripleDes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim ObjMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider

        TripleDes.Key = ObjMD5.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(minhaChave))
        TripleDes.Mode = System.Security.Cryptography.CipherMode.ECB
        Dim Encrypt As System.Security.Cryptography.ICryptoTransform = TripleDes.CreateEncryptor
        Dim objTI As New System.Text.ASCIIEncoding
        Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(xDATA)
        Return Convert.ToBase64String(Encrypt.TransformFinalBlock(buffer, 0, buffer.Length))
    End Function

    ''' <summary>
    ''' Reverses EncryptData using the same key derivation and mode, which must stay in step with
    ''' it. Input that is not valid Base64, or was encrypted under another key, makes
    ''' FromBase64String or TransformFinalBlock throw.
    ''' </summary>
    Public Function DecryptData(ByVal xDATA As String) As String
        If xDATA = "" Then Return ""

        Dim TripleDes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim ObjMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        TripleDes.Key = ObjMD5.ComputeHash(System.Text.ASCIIEncoding.ASCII.GetBytes(minhaChave))
        TripleDes.Mode = System.Security.Cryptography.CipherMode.ECB
        Dim Decrypt As System.Security.Cryptography.ICryptoTransform = TripleDes.CreateDecryptor()
        Dim buffer As Byte() = Convert.FromBase64String(xDATA)
        Return System.Text.Encoding.UTF8.GetString(Decrypt.TransformFinalBlock(buffer, 0, buffer.Length))
    End Function

    ''' <summary>
    ''' Turns each connection result into a user message. Any value not listed gives String.Empty,
    ''' so callers should not assume the text is non-empty.
    ''' </summary>
    Public Function RetornaMensagemResultadoConectar(ByVal resultado As ResultadoConectar) As String

        Select Case resultado
            Case ResultadoConectar.IPNaoInformado
                Return "O IP do equipamento não foi informado"
            Case ResultadoConectar.PortaNaoInformada
                Return "A Porta TCP-IP de comunicação com o equipamento não foi informada"
            Case ResultadoConectar.FalhaAoConectar
                Return "Falha ao conectar com o equipamento"
            Case ResultadoConectar.OK
                Return "Comunicação estabelecida com êxito"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Each communication result maps to a fixed message, and values not listed return
    ''' String.Empty.
    ''' </summary>
    Public Function RetornaMensagemResultadoComunicacao(ByVal resultado As ResultadosComunicacao) As String

        Select Case resultado

            Case ResultadosComunicacao.NaoConectado
                Return "Não foi possível conectar ao equipamento"
            Case ResultadosComunicacao.FalhaAoEnviarDados
                Return "Falha ao enviar dados"
            Case ResultadosComunicacao.FalhaAoReceberDados
                Return "Falha ao receber dados"
            Case ResultadosComunicacao.DadosRecebidosForamInsuficientes
                Return "Os dados recebidos são insuficientes"
            Case ResultadosComunicacao.HouveErroComunicacao
                Return "Houve um erro na comunicação"
            Case ResultadosComunicacao.RespostaNaComunicacaoInvalida
                Return "A resposta de comunicação é inválida"
            Case ResultadosComunicacao.HouveErroDecodificar
                Return "Houve um erro ao decodificar a resposta"
            Case ResultadosComunicacao.NumeroMaximoDeEnvioDeUsuarios
                Return "O número máximo de usuários em um único envio foi excedido"
            Case ResultadosComunicacao.UsuarioNaoEncontrandoNoEquipamento
                Return "Usuário não encontrado no equipamento"
            Case ResultadosComunicacao.OK
                Return "Comunicação concluída com êxito"
            Case Else
                Return String.Empty

        End Select

    End Function

    Public Function RetornaNomeArquivoConfigs() As String
        ' The number is zero-padded to five digits. For example, AppPath "C:\App\" with Numero
        ' "12" gives "C:\App\00012.cfg".
        Return Configs.AppPath & CInt(Configs.Numero).ToString("00000") & ".cfg"
    End Function

    ''' <summary>
    ''' Returns the whole config file as one string, or "" when the file does not exist.
    ''' </summary>
    Public Function CarregaConfig() As String
        Dim NomeArquivo As String = RetornaNomeArquivoConfigs()
        Dim Texto As String = ""
        If System.IO.File.Exists(NomeArquivo) Then
            Using oSR As New System.IO.StreamReader(NomeArquivo, System.Text.Encoding.Default)
                Texto = oSR.ReadToEnd
            End Using
        End If
        Return Texto
    End Function

    ''' <summary>
    ''' Rewrites the config file, replacing the value on every line whose text before the first '='
    ''' matches NomeConfig. The match ignores case but not spaces, and the key's original casing is
    ''' kept. If the key is absent, no line is added and the file is rewritten with the same
    ''' content. There is no existence check, so a missing file makes the StreamReader throw.
    ''' </summary>
    Public Sub SalvaValorConfig(ByVal NomeConfig As String, ByVal ValorConfig As String)
        Dim valor As New Text.StringBuilder
        Dim NomeArq As String = RetornaNomeArquivoConfigs()
        NomeConfig = NomeConfig.ToLower

        Using oSR As New System.IO.StreamReader(NomeArq, System.Text.Encoding.Default)
            While oSR.EndOfStream = False
                Dim linha As String = oSR.ReadLine()
                Dim cursor As Integer = linha.IndexOf("="c)
                If cursor > -1 Then
                    If linha.Substring(0, cursor).ToLower.Equals(NomeConfig) Then
                        ' AppendLine ends every rewritten line with Environment.NewLine, so the
                        ' saved file gets uniform line endings whatever it had before.
                        valor.AppendLine(String.Format("{0}={1}", linha.Substring(0, cursor), ValorConfig))
                    Else
                        valor.AppendLine(linha)
                    End If
                Else
                    valor.AppendLine(linha)
                End If
            End While
            oSR.Close()
        End Using

        ' The file is only opened for writing after reading has finished and the reader is closed,
        ' because both use the same path.
        Using oSW As New System.IO.StreamWriter(NomeArq, False, System.Text.Encoding.Default)
            oSW.Write(valor.ToString)
            oSW.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Scans the file for the first line whose key, the text before the first '=' compared
    ''' case-insensitively, matches NomeConfig. It returns everything after that '=', untrimmed, so
    ''' values may themselves contain '='. A missing file or key gives String.Empty.
    ''' </summary>
    Public Function RetornaValorConfig(ByVal NomeConfig As String) As String
        Dim valor As String = String.Empty
        Dim NomeArq As String = RetornaNomeArquivoConfigs()
        NomeConfig = NomeConfig.ToLower
        If System.IO.File.Exists(NomeArq) Then
            Using oSR As New System.IO.StreamReader(NomeArq, System.Text.Encoding.Default)
                While oSR.EndOfStream = False
                    Dim linha As String = oSR.ReadLine()
                    Dim cursor As Integer = linha.IndexOf("="c)
                    If cursor > -1 Then
                        If linha.Substring(0, cursor).ToLower = NomeConfig Then
                            valor = linha.Substring(cursor + 1)
                            Exit While
                        End If
                    End If
                End While
                oSR.Close()
            End Using
        End If
        Return valor
    End Function

    ''' <summary>
    ''' When any of the four automatic flags checked here is set, the message goes to the log
    ''' instead of a modal MsgBox. AcionamentosAutomatico is not among those flags.
    ''' </summary>
    Public Sub Mensagem(ByVal msg As String, ByVal estilo As MsgBoxStyle)
        If Configs.BatidasAutomatico = True Or Configs.FuncionariosAutomatico = True Or Configs.DataAutomatico = True Or Configs.HorariosAutomatico = True Then
            GravaLog(msg)
        Else
            MsgBox(msg, estilo)
        End If
    End Sub

    ''' <summary>
    ''' Appends a line stamped "dd/MM/yyyy HH:mm:ss" to Log-Prisma.txt, with the same 10-attempt,
    ''' 500 ms retry as GravaErro. The line is lost if all attempts fail.
    ''' </summary>
    Public Sub GravaLog(ByVal log As String)

        For t As Integer = 1 To 10
            Try
                Using oSW As New System.IO.StreamWriter(Application.StartupPath & "\Log-Prisma.txt", True, System.Text.Encoding.Default)
                    oSW.WriteLine("{0} - {1}", Now.ToString("dd/MM/yyyy HH:mm:ss"), log)
                    oSW.Close()
                End Using
                Exit For
            Catch ex As Exception
                Thread.Sleep(500)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Keeps only the characters Char.IsNumber accepts. For example, "123.456-78" becomes
    ''' "12345678". The result is never empty: input with no digits yields "0". A Nothing argument
    ''' makes campo.ToString throw.
    ''' </summary>
    Public Function Somente_Numeros(ByVal campo As Object) As String
        Dim SO_NUMEROS As String
        Dim str As New System.Text.StringBuilder
        SO_NUMEROS = campo.ToString
        For i As Integer = 0 To SO_NUMEROS.Length - 1
            If Char.IsNumber(SO_NUMEROS.Chars(i)) Then
                str.Append(SO_NUMEROS.Chars(i))
            End If
        Next
        If str.Length = 0 Then str.Append("0")
        Return str.ToString


    End Function

    ''' <summary>
    ''' Strips non-digits and leading zeros, then left-pads to 12 characters. Numbers that are all
    ''' zeros, or longer than 12 digits, are rejected. The first 11 characters are weighted
    ''' 4,3,2,9,8,7,6,5,4,3,2, and 11 minus the sum Mod 11 is compared with the last digit, with 10
    ''' or 11 treated as 0. For example, "51" pads to "000000000051": the sum is 5*2=10, 11-10=1,
    ''' which equals the last digit, so it is valid.
    ''' </summary>
    Public Function ValidaPIS(ByVal NPis As String) As Boolean
        Dim soma, resto, digito As Integer
        Dim Pis As String = TiraZerosEsquerda(Somente_Numeros(NPis))

        If Pis.Length < 12 Then
            Pis = Pis.PadLeft(12, "0"c)
            If TiraZerosEsquerda(Pis) = "" Then
                Return False
            End If
        ElseIf Pis.Length > 12 Then
            Return False
        End If

        digito = CInt(Pis.Substring(Pis.Length - 1, 1))
        soma = CInt(Pis.Substring(0, 1)) * 4 + CInt(Pis.Substring(1, 1)) * 3 + CInt(Pis.Substring(2, 1)) * 2 + CInt(Pis.Substring(3, 1)) * 9 + CInt(Pis.Substring(4, 1)) * 8 + CInt(Pis.Substring(5, 1)) * 7 + CInt(Pis.Substring(6, 1)) * 6 + CInt(Pis.Substring(7, 1)) * 5 + CInt(Pis.Substring(8, 1)) * 4 + CInt(Pis.Substring(9, 1)) * 3 + CInt(Pis.Substring(10, 1)) * 2

        resto = 11 - (soma Mod 11)
        If resto >= 10 Then
            resto = 0
        End If
        Return resto = digito
    End Function

    ''' <summary>
    ''' Returns True when every character is a digit, including for an empty string. A Nothing
    ''' argument throws when the loop starts.
    ''' </summary>
    Public Function VazioOuSoNumeros(ByVal texto As String) As Boolean
        Dim result As Boolean = False
        For Each c As Char In texto
            If Char.IsDigit(c) = False Then
                result = True
                Exit For
            End If
        Next
        Return Not result
    End Function

    ''' <summary>
    ''' Needs exactly 12 digits after non-digits are removed. The first 11 are weighted
    ''' 7,4,1,8,5,2,1,6,3,7,4. The sum is at most 9*48=432, so "0##" always yields three characters.
    ''' </summary>
    Public Function CeiValido(ByVal cei As String) As Boolean

        cei = Somente_Numeros(cei)

        If String.IsNullOrEmpty(cei) Then
            Return False
        ElseIf cei.Length <> 12 Then
            Return False
        ElseIf VazioOuSoNumeros(cei) = False Then
            Return False
        End If

        'multiplica
        Dim mult As Integer = 0
        mult += CInt(cei.Substring(0, 1)) * 7
        mult += CInt(cei.Substring(1, 1)) * 4
        mult += CInt(cei.Substring(2, 1)) * 1
        mult += CInt(cei.Substring(3, 1)) * 8
        mult += CInt(cei.Substring(4, 1)) * 5
        mult += CInt(cei.Substring(5, 1)) * 2
        mult += CInt(cei.Substring(6, 1)) * 1
        mult += CInt(cei.Substring(7, 1)) * 6
        mult += CInt(cei.Substring(8, 1)) * 3
        mult += CInt(cei.Substring(9, 1)) * 7
        mult += CInt(cei.Substring(10, 1)) * 4
        Dim digitoVerificador As Integer = CInt(cei.Substring(11, 1))

        ' The tens and units digits of the weighted sum are added, and the units digit of that
        ' total gives the check digit as (10 - units) Mod 10. For example, eleven 1s give 48, then
        ' 4+8=12, units 2, so the check digit is 8 and "111111111118" is valid.
        Dim strMult As String = mult.ToString("0##")
        Dim result1 As Integer = CInt(strMult.Substring(1, 1))
        Dim result2 As Integer = CInt(strMult.Substring(2, 1))
        Dim resultSoma As Integer = result1 + result2

        Dim strResultSoma As String = resultSoma.ToString("0#")
        Dim resultSubt As Integer = CInt(strResultSoma.Substring(1, 1))

        If digitoVerificador = ((10 - resultSubt) Mod 10) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True for a digit or a control character such as Backspace. Anything else falls
    ''' through to the function's default result of False.
    ''' </summary>
    Public Function CharsPermitidos(ByVal key As Char) As Boolean
        If Char.IsDigit(key) Or Char.IsControl(key) Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Pads both sides by half the missing width, rounded up, so an odd gap gives one extra
    ''' character. For example, "ABC" with size 10 gives a gap of 7, which rounds up to 4 per side,
    ''' for 11 characters. Whatever Tamanho is, the result is then cut to 16 characters. For
    ''' example, "AB" with size 20 gets 9 spaces on each side and keeps 9 spaces, "AB" and 5 spaces.
    ''' </summary>
    Public Function CentralizaTexto(ByVal Texto As String, ByVal Tamanho As Integer) As String

        Texto = Texto.Trim
        Dim TamEsp As Integer = Tamanho - Texto.Length

        If TamEsp > 0 Then
            TamEsp = Math.Ceiling(TamEsp / 2)
            Texto = StrDup(TamEsp, " "c) & Texto & StrDup(TamEsp, " "c)
        End If
        If Texto.Length > 16 Then
            Texto = Texto.Substring(0, 16)
        End If
        Return Texto

    End Function

#End Region

#Region "Funções do Sistema"

    Public FuncionarioIDBio As Integer

    ''' <summary>
    ''' Returns the first level that RetornaListaNiveisPessoaEquipamento finds, which is the
    ''' person's own level when it qualifies. Returns 0 when the person has no level linked to that
    ''' equipment.
    ''' </summary>
    Public Function RetornaNivelIDPorPessoaEquipamento(PessoaID As Integer, EquipamentoID As Integer) As Integer
        Dim NivelID As Integer = 0
        Dim Lista As New List(Of Integer)
        Lista = RetornaListaNiveisPessoaEquipamento(PessoaID, EquipamentoID)

        If Lista.Count > 0 Then
            NivelID = Lista(0)
        End If

        Return NivelID
    End Function

    ''' <summary>
    ''' Collects the levels of a person that have a niveis_itens row for the given equipment. The
    ''' person's own pessoas.nivel_id is checked first, then every pessoas_niveis row in the order
    ''' the query returns them. The same level can appear twice if it is both the main level and
    ''' listed in pessoas_niveis.
    ''' </summary>
    Public Function RetornaListaNiveisPessoaEquipamento(PessoaID As Integer, EquipamentoID As Integer) As List(Of Integer)
        Dim Conn As Galnelia.DBA.IDBConnection = (New BancoDeDados).RetornaConexao
        Dim ListaNivelID As New List(Of Integer)

        Using TabPessoa As DataTable = Conn.RetornaTabela("select nivel_id from pessoas where id = " & PessoaID.ToString, 0)
            If TabPessoa.Rows.Count > 0 Then
                ' A NULL nivel_id means the person has no main level, so only the pessoas_niveis
                ' table can add entries.
                If TabPessoa.Rows(0)("nivel_id") IsNot DBNull.Value Then
                    If Conn.TemRegistros("select id from niveis_itens where nivel_id = " & TabPessoa.Rows(0)("nivel_id").ToString & " and equipamento_id = " & EquipamentoID.ToString, 0) Then
                        ListaNivelID.Add(CInt(TabPessoa.Rows(0)("nivel_id")))
                    End If
                End If
            End If
        End Using

        Using TabNiveis As DataTable = Conn.RetornaTabela("select nivel_id from pessoas_niveis where pessoa_id = " & PessoaID.ToString, 0)
            For Each Item As DataRow In TabNiveis.Rows
                If Conn.TemRegistros("select id from niveis_itens where nivel_id = " & Item("nivel_id").ToString & " and equipamento_id = " & EquipamentoID.ToString, 0) Then
                    ListaNivelID.Add(CInt(Item("nivel_id")))
                End If
            Next
        End Using

        Return ListaNivelID

    End Function

#End Region

End Module
