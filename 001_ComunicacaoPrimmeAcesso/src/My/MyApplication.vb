' Picks the application's first window from its command-line arguments and fills shared settings
' before that window opens. The first argument is a mode; "cad_dig" opens fingerprint registration
' with numeric limits, and any other mode reads a connection type, a number and optional
' automation flags. Any parsing failure shows a translated message, logs the exception and ends
' the program.
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim FormAbrir As System.Windows.Forms.Form = Nothing

            ' This path is set before the language file is read, outside the Try, so a failure
            ' here is not caught by this handler.
            Traducao.CaminhoApp = "..\"
            Traducao.LerArquivoIdioma()

            Try

                Configs.AppPath = My.Application.Info.DirectoryPath
                If Not Configs.AppPath.EndsWith("\") Then
                    Configs.AppPath &= "\"
                End If

                ' With no arguments the array is empty, so the Parametros(0) read below throws and
                ' ends in the Catch.
                Dim Parametros(My.Application.CommandLineArgs.Count - 1) As String
                My.Application.CommandLineArgs.CopyTo(Parametros, 0)

                ' Example: "cad_dig 12 60 3 True" gives employee 12, minimum quality 60, at least
                ' 3 fingerprints and center detection on.
                If Parametros(0).ToLower.StartsWith("cad_dig") Then
                    FormAbrir = frmFUNCIONARIO_DIGITAIS
                    FuncionarioIDBio = CInt(Parametros(1))
                    With ConfiguracaoCadastroDigitais
                        .QualidadeMinima = CInt(Parametros(2))
                        .MinimoDigitais = CInt(Parametros(3))
                        .DetectarCentroDedo = CBool(Parametros(4))
                    End With
                Else
                    ' A value outside 0 to 4 leaves TipoComu unchanged; only TCPIP (2) reads an
                    ' IP, from the fourth argument.
                    Select Case CInt(Parametros(1))
                        Case 0
                            Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.Serial
                        Case 1
                            Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.Serial485
                        Case 2
                            Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.TCPIP
                            Configs.IP = Parametros(3)
                        Case 3
                            Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.Wifi
                        Case 4
                            Configs.TipoComu = HenryPrimmeAcesso.TiposComunicacao.GPRS
                    End Select
                    Configs.Numero = Parametros(2)

                    ' An unrecognized mode leaves FormAbrir Nothing, so the program ends below
                    ' without any message.
                    Select Case Parametros(0).ToLower
                        Case "config"
                            FormAbrir = frmCONFIG_PRIMMEACESSO
                        Case "env"
                            FormAbrir = frmENVIAR
                        Case "rec"
                            FormAbrir = frmRECEBER
                        Case "dig"
                            FormAbrir = frmDIGITAIS
                        Case "env_dig"
                            FormAbrir = frmENVIA_DIGITAL
                            FuncionarioIDBio = CInt(Parametros(4))
                        Case "del_dig"
                            ' Excluir is set on the same default instance that becomes the main
                            ' form.
                            frmENVIA_DIGITAL.Excluir = True
                            FormAbrir = frmENVIA_DIGITAL
                            FuncionarioIDBio = CInt(Parametros(4))
                    End Select

                    ' Flags are matched exactly and are case-sensitive. For env_dig and del_dig,
                    ' index 4 holds the employee id, which matches no flag.
                    For i As Integer = 4 To Parametros.Length - 1
                        If Parametros(i) = "data" Then
                            Configs.DataAutomatico = True
                        ElseIf Parametros(i) = "funcionarios" Then
                            Configs.FuncionariosAutomatico = True
                        ElseIf Parametros(i) = "batidas" Then
                            Configs.BatidasAutomatico = True
                        ElseIf Parametros(i) = "horarios" Then
                            Configs.HorariosAutomatico = True
                        ElseIf Parametros(i) = "acionamentos" Then
                            Configs.AcionamentosAutomatico = True
                        End If
                    Next
                End If

            Catch ex As Exception
                Mensagem(Traducao.TraduzPalavra("Falha na inicialização do aplicativo. Verifique se os parâmetros informados estão corretos.", False, False), MsgBoxStyle.Critical)
                GravaErro(ex)
                FormAbrir = Nothing
            End Try

            ' End stops the process at once, so no main form is shown.
            If FormAbrir Is Nothing Then
                End
            Else
                Me.MainForm = FormAbrir
            End If

        End Sub

    End Class

End Namespace
