''' <summary>
''' Pulls offline access records from an access-control device over TCP and appends the permitted
''' ones to a text file. Load reads the configuration and port, and Shown runs Receber on a worker
''' thread, pumping the message loop until the thread finishes and then ending the application.
''' Receber makes up to three attempts and stops early on success or cancellation. The cancel
''' button's disabled state is the flag shared by the UI and the worker, and progress text from the
''' device object is sent back to the UI thread through Invoke.
''' </summary>
Public Class frmRECEBER
    Dim WithEvents objPRISMA As New HenryPrimmeAcesso
    Private thrCOMUNICACAO As System.Threading.Thread
    Private dadosEquipamento As HenryPrimmeAcesso.stuEQUIPAMENTO
    Private stCONFIGS As HenryPrimmeAcesso.sDadosConfigs
    Private porta As UInt16
    Private desativarIcmp As Boolean
 
    Private Sub frmRECEBER_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        GC.Collect()
    End Sub

    Private Sub frmRECEBER_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while the worker is alive, so the form cannot be torn down
        ' mid-transfer.
        If ((Not (Me.thrCOMUNICACAO) Is Nothing) AndAlso Me.thrCOMUNICACAO.IsAlive) Then
            e.Cancel = True
        End If

    End Sub

    Private Sub frmRECEBER_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Traducao.TraduzTela(Me, Nothing, False, False)

        ' Without the configuration file the application terminates at once.
        If (Not System.IO.File.Exists(modPRINCIPAL.RetornaNomeArquivoConfigs)) Then
            Mensagem(Traducao.TraduzPalavra("Arquivo de configurações não encontrado. Antes de comunicar, é necessário configurar o equipamento."), MsgBoxStyle.Critical)
            End
        End If

        Me.dadosEquipamento.Config = CarregaConfig()
        ' If PortaTCP does not parse, TryParse leaves porta at 0.
        UInt16.TryParse(RetornaValorConfig("PortaTCP"), Me.porta)
        ' Only the exact, case-sensitive string "True" turns this on.
        Me.desativarIcmp = RetornaValorConfig("DesativarICMP").Equals("True")
    End Sub

    Private Sub btnCANCELAR_COMU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCANCELAR_COMU.Click
        ' Disabling the button is itself the cancel flag that Receber reads after each attempt and
        ' before writing.
        btnCANCELAR_COMU.Enabled = False
        If (objPRISMA IsNot Nothing) Then
            objPRISMA.AbortaOperacaoCorrente()
        End If
    End Sub

    Private Sub frmRECEBER_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        thrCOMUNICACAO = New Threading.Thread(AddressOf Me.Receber)
        thrCOMUNICACAO.Start()

        ' DoEvents keeps the label and cancel button working while Shown waits, and the 50 ms
        ' sleep keeps the poll from spinning.
        While thrCOMUNICACAO.IsAlive
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(50)
        End While

        thrCOMUNICACAO = Nothing

        'ensurance
        End
    End Sub

    Private Sub Receber()
        Dim dadosResposta As New HenryPrimmeAcesso.stuRESPOSTA_OFFLINE

        Try
            objPRISMA.IPRemoto = Configs.IP
            objPRISMA.PortaRemota = Me.porta
            Me.stCONFIGS.DesativarICMP = Me.desativarIcmp

            ' Example: fail, fail, success exits at i = 3 after two waits. Three failures leave
            ' the last response's error to be reported.
            For i = 1 To 3
                dadosResposta = objPRISMA.RecebeRegistrosOffline(Me.dadosEquipamento, False)

                ' Either a cancel or a successful response ends the retries.
                If (Me.btnCANCELAR_COMU.Enabled = False) Or (dadosResposta.ErroComunicacao = False) Then
                    Exit For
                End If

                objPRISMA.EsperaTentativaComunicacao()
            Next

            ' A cancel takes precedence over an error from the last attempt.
            If (btnCANCELAR_COMU.Enabled = False) Then
                Mensagem(Traducao.TraduzPalavra("Processo cancelado"), MsgBoxStyle.Exclamation)
            ElseIf (dadosResposta.ErroComunicacao = True) Then
                Mensagem(dadosResposta.MensagemErro, MsgBoxStyle.Critical)
            Else
                'REGISTROS DE ACESSO
                Using streamWriter As New System.IO.StreamWriter(Configs.AppPath & "registros.txt", True, System.Text.Encoding.Default)
                    For Each item In objPRISMA.RetornaListaDadosOffline
                        If (item.Negado = False) Then
                            ' Records are appended to registros.txt in the default encoding.
                            ' Denied records are skipped. For example, Matricula "123", device
                            ' number "7" and Hora "08:15:30" give "00000000000000000123
                            ' <dd/MM/yyyy> 08:15 007 E".
                            Dim sb As New System.Text.StringBuilder
                            sb.Append(item.Matricula.PadLeft(20, "0"c))
                            sb.Append(" ")
                            sb.Append(item.Data.ToString("dd/MM/yyyy"))
                            sb.Append(" ")
                            ' This keeps only HH:mm, so Hora needs at least five characters.
                            sb.Append(item.Hora.Substring(0, 5))
                            sb.Append(" ")
                            sb.Append(Configs.Numero.PadLeft(3, "0"c))
                            sb.Append(" ")
                            ' Any type other than Saida is written as E.
                            sb.Append(If(item.TipoRegistro = HenryPrimmeAcesso.TiposRegistroAcesso.Saida, "S", "E"))
                            streamWriter.WriteLine(sb.ToString)
                        End If
                    Next
                End Using
            End If
        Catch exThread As System.Threading.ThreadAbortException
            ' This is the path taken if the worker thread is aborted.
            Mensagem(Traducao.TraduzPalavra("Processo cancelado"), MsgBoxStyle.Exclamation)
        Catch ex As Exception
            GravaErro(ex)
            Mensagem(Traducao.TraduzPalavra("Houve um erro desconhecido durante a comunicação. Consulte o log de erros para maiores detalhes."), MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function RetornaUltimoNSR(ByVal afd As String) As Integer
        Dim linhas() As String
        Dim i As Integer
        Dim nsr As Integer

        linhas = afd.Replace(vbLf, "").Split(vbCr)

        For i = linhas.Length - 1 To 0 Step -1
            If Not String.IsNullOrEmpty(linhas(i)) Then
                nsr = CInt(linhas(i).Substring(0, 9))
                Exit For
            End If
        Next

        Return nsr
    End Function

    Private Sub objPRISMA_Mensagem(ByVal Texto As String) Handles objPRISMA.Mensagem
        ' Mensagem is raised on the worker thread, so the label is updated through Invoke, which
        ' blocks the worker until the UI thread has run it.
        Me.Invoke(New VoidAction(Sub() lblRECEBENDO.Text = Texto))
    End Sub
End Class
