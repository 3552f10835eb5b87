' Reads and rewrites a per-device key=value text file stored under the application root as Prisma\
' followed by the device code as five digits and .cfg. Both methods scan the whole file line by
' line and compare keys without regard to case; saving rebuilds the text in memory and overwrites
' the file. The CFG_ constants are the key names, and the nested enums give the numeric codes for
' communication type and TCP mode.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text

Namespace HenryPrismaPrimme

    Public Class HenryPrismaPrimmeArquivoConfiguracoes

#Region "Constantes e Variaveis"

        Public Const CFG_IP_EQUIPAMENTO As String = "IPEquipamento"
        Public Const CFG_PORTA_TCP As String = "PortaTCP"
        Public Const CFG_DESATIVAR_ICMP As String = "DesativarICMP"
        Public Const CFG_ULTIMO_NSR As String = "UltimoNSR"
        Public Const CFG_TIPO_COMUNICACAO As String = "TipoComunicacao"
        Public Const CFG_REPORTAR_EVENTOS_ON As String = "EventosON"
        Public Const CFG_USUARIO As String = "Usuario"
        Public Const CFG_SENHA_USUARIO As String = "SenhaUsuario"
        Public Const CFG_MODO_TCP As String = "ModoTcp"

        Private codigoEquipamento As String
        Private caminhoRaizAplicacao As String
        Private caminhoArquivoConfiguracoes As String

#End Region

#Region "Construtores"

        Public Sub New(ByVal caminhoRaizAplicacao As String, ByVal codigoEquipamento As String)
            Me.codigoEquipamento = codigoEquipamento
            ' Normalised so the file path can be built by plain concatenation.
            Me.caminhoRaizAplicacao = CorrigeCaminhoRaizAplicacao(caminhoRaizAplicacao)
            Me.caminhoArquivoConfiguracoes = RetornaCaminhoArquivoConfiguracoes()
        End Sub

#End Region

#Region "Métodos"

        ''' <summary>
        ''' Returns the text between the first and second '=' of the first matching line, or the
        ''' empty string when no line matches. The file must already exist.
        ''' </summary>
        Public Function LerConfiguracao(ByVal nomeConfiguracao As String) As String
            Using reader As New StreamReader(Me.caminhoArquivoConfiguracoes, Encoding.Default)
                Dim linha As String
                Do While reader.EndOfStream = False
                    linha = reader.ReadLine()
                    If Not String.IsNullOrEmpty(linha) Then
                        Dim itens() As String = linha.Split("="c)
                        If String.Compare(itens(0), nomeConfiguracao, True) = 0 Then
                            Return itens(1)
                        End If
                    End If
                Loop
            End Using
            Return ""
        End Function

        ''' <summary>
        ''' Replaces only keys that already exist; a new key is not added. Every matching line is
        ''' rewritten, blank lines are dropped, and the stored key keeps its original spelling.
        ''' </summary>
        Public Sub SalvarConfiguracao(ByVal nomeConfiguracao As String, ByVal valorConfiguracao As String)
            Dim sb As New StringBuilder()
            Using reader As New StreamReader(Me.caminhoArquivoConfiguracoes, Encoding.Default)
                Dim linha As String
                Do While reader.EndOfStream = False
                    linha = reader.ReadLine()
                    If Not String.IsNullOrEmpty(linha) Then
                        Dim itens() As String = linha.Split("="c)
                        If String.Compare(itens(0), nomeConfiguracao, True) = 0 Then
                            sb.AppendLine(String.Format("{0}={1}", itens(0), valorConfiguracao))
                        Else
                            sb.AppendLine(linha)
                        End If
                    End If
                Loop
            End Using

            ' The file is read with Encoding.Default but written with code page 1252.
            Using writer As New StreamWriter(Me.caminhoArquivoConfiguracoes, False, Encoding.GetEncoding(1252))
                writer.Write(sb.ToString())
            End Using
        End Sub

        Private Function CorrigeCaminhoRaizAplicacao(ByVal caminho As String) As String
            If Not caminho.EndsWith("\") Then
                caminho &= "\"
            End If
            Return caminho
        End Function

        Private Function RetornaCaminhoArquivoConfiguracoes() As String
            Dim codigoNumerico As Integer
            ' A code that does not parse leaves 0 and maps to 00000.cfg; code 42 maps to
            ' Prisma\00042.cfg.
            Integer.TryParse(Me.codigoEquipamento, codigoNumerico)
            Return Me.caminhoRaizAplicacao & "Prisma\" & codigoNumerico.ToString("00000") & ".cfg"
        End Function

#End Region

#Region "EnumTipoComunicacao"
        Public Enum TipoComunicacao As Byte
            Serial = 0
            Serial485 = 1
            TCPIP = 2
            WiFi = 3
            GPRS = 4
        End Enum
#End Region

#Region "EnumModoTcp"
        Public Enum ModoTcp As Byte
            Servidor = 0
            Cliente = 1
        End Enum
#End Region

    End Class

End Namespace
