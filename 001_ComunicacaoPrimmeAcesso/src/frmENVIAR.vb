' Sends the clock, employee records and schedules to an access-control device through
' HenryPrimmeAcesso, or writes the employee records to a text file when file mode is configured.
' On load it reads the settings. If any automatic flag is set, it runs the matching sends right
' away and ends the process. Manual sends run on a worker thread while the UI thread pumps
' messages until the thread finishes, and the device's status events are marshalled back to a
' label. Employee records come from the fixed-width fun_sai.txt. Records without a reference are
' listed in the rejected window, which opens after the send. In file mode, the destination panels
' set _caminhoArquivo before the same employee send runs.
Imports System.Threading
Imports System.IO

Public Class frmENVIAR

  ''' <summary>
  ''' Declared WithEvents so the device object's Mensagem event reaches AtualizaMensagemStatus.
  ''' </summary>
  Private WithEvents objPRIMME As New HenryPrimmeAcesso

  ''' <summary>
  ''' Set only while a manual send is running; the cancel button aborts it, and the wait loops reset
  ''' it to Nothing afterwards.
  ''' </summary>
  Private thrCOMUNICACAO As Thread
  Private dadosEquipamento As HenryPrimmeAcesso.stuEQUIPAMENTO
  Private stCONFIGS As HenryPrimmeAcesso.sDadosConfigs

  Private porta As UInt16
  Private desativarIcmp As Boolean
  Private _envioPorArquivo As Boolean
  ''' <summary>
  ''' Destination file for file mode, filled by the save dialog or the drive panel; an empty value
  ''' stops the send.
  ''' </summary>
  Private _caminhoArquivo As String

  ''' <summary>
  ''' Left as Date's default value when daylight saving is disabled, or when TryParse fails.
  ''' </summary>
  Private verao_ini, verao_fim As Date

  ''' <summary>
  ''' A single instance reused by every employee send; it is cleared at the start of each one.
  ''' </summary>
  Private janela_rejeitados As New frmREJEITADAS

  Private Sub frmENVIAR_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    Traducao.TraduzTela(Me, Nothing, False, False)

    ' End terminates the whole application, not just this form.
    If Not (IO.File.Exists(RetornaNomeArquivoConfigs)) Then
      Mensagem(Traducao.TraduzPalavra("Arquivo de configurações não encontrado. Antes de comunicar, é necessário configurar o equipamento.", False, False), MsgBoxStyle.Critical)
      End
    End If

    ' Opening with append set to False creates or empties envio_ok.txt at each start.
    Using sw As New StreamWriter(Configs.AppPath & "envio_ok.txt", False, System.Text.Encoding.Default)
      sw.Close()
    End Using

    dadosEquipamento.Config = CarregaConfig()

    CentralizaObjeto(pnlCOMUNICANDO, Me)
    CentralizaObjeto(pnlFINALIDADE_ARQUIVO, Me)
    CentralizaObjeto(pnlSELECIONAR_DRIVE, Me)

    Dim strEnvioArquivo = RetornaValorConfig("EnvioArquivo")
    ' The string comparison is exact, so only "True" with this casing turns on file mode; the date
    ' link stays disabled because the date can only go to the device.
    If strEnvioArquivo.Equals("True") Then
      _envioPorArquivo = True
      Me.lnkDATA_HORA.Enabled = False
    End If

    ' If parsing fails, porta stays 0.
    UInt16.TryParse(RetornaValorConfig("PortaTCP"), Me.porta)
    Me.desativarIcmp = RetornaValorConfig("DesativarICMP").Equals("True")

    If RetornaValorConfig("HabilitaHorarioVerao").Equals("True") Then
      Date.TryParse(RetornaValorConfig("HorarioVeraoInicio"), Me.verao_ini)
      Date.TryParse(RetornaValorConfig("HorarioVeraoFim"), Me.verao_fim)
    Else
      Me.verao_ini = Nothing
      Me.verao_fim = Nothing
    End If

    ' In automatic mode the sends run synchronously on the loading thread, in the order date,
    ' employees, schedules, and End then exits before the form is shown.
    If Configs.DataAutomatico Or Configs.FuncionariosAutomatico Or Configs.HorariosAutomatico Or Configs.AcionamentosAutomatico Then

      If Configs.DataAutomatico Then
        EnviarDataHora()
      End If

      If Configs.FuncionariosAutomatico Then
        EnviarFuncionarios()
      End If

      If Configs.HorariosAutomatico Then
        EnviarHorarios()
      End If

      End
    End If
  End Sub

  Private Sub frmENVIAR_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' The panel is visible from HabilitaCampos(False) until HabilitaCampos(True), so the form
    ' cannot close during a send.
    If Me.pnlCOMUNICANDO.Visible Then
      e.Cancel = True
    End If
  End Sub

  Private Sub btnFECHAR_Click(sender As System.Object, e As System.EventArgs) Handles btnFECHAR.Click
    Me.Close()
  End Sub

  Private Sub lnkDATA_HORA_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDATA_HORA.LinkClicked
    FazerEnvioDataHora()
  End Sub

  Private Sub lnkFUNCIONARIOS_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFUNCIONARIOS.LinkClicked
    ' In file mode the employees link first opens the destination choice instead of sending.
    If _envioPorArquivo Then
      Me.pnlFINALIDADE_ARQUIVO.Visible = True
      Me.pnlFINALIDADE_ARQUIVO.BringToFront()
    Else
      FazerEnvioFuncionarios()
    End If
  End Sub

  Private Sub btnCANCELAR_COMU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCANCELAR_COMU.Click
    ' Abort raises ThreadAbortException inside the worker, where EnviarDataHora and
    ' EnviarFuncionarios catch it and report the cancellation.
    If Not (Me.thrCOMUNICACAO Is Nothing) AndAlso Me.thrCOMUNICACAO.IsAlive Then Me.thrCOMUNICACAO.Abort()
  End Sub

  Private Sub FazerEnvioDataHora()

    HabilitaCampos(False)

    lblINFO.Text = ""
    ' The loop calls DoEvents every 50 ms while the worker runs, so the cancel button and status
    ' label keep responding, yet this method returns only after the send ends.
    thrCOMUNICACAO = New Threading.Thread(AddressOf EnviarDataHora)
    thrCOMUNICACAO.Start()

    While thrCOMUNICACAO.IsAlive
      Application.DoEvents()
      Thread.Sleep(50)
    End While
    ' Cleared so that a later cancel click finds no thread to abort.
    thrCOMUNICACAO = Nothing

    HabilitaCampos(True)
  End Sub

  Private Sub FazerEnvioFuncionarios()

    HabilitaCampos(False)

    lblINFO.Text = ""
    thrCOMUNICACAO = New Threading.Thread(AddressOf EnviarFuncionarios)
    thrCOMUNICACAO.Start()

    While thrCOMUNICACAO.IsAlive
      Application.DoEvents()
      Thread.Sleep(50)
    End While
    thrCOMUNICACAO = Nothing

    HabilitaCampos(True)

    'exibir se houver itens rejeitados
    If janela_rejeitados.TemRejeitados Then
      ' Shown modally on the UI thread only after the worker has finished and only when this run
      ' rejected something.
      janela_rejeitados.ShowDialog()
    End If

  End Sub

  Private Sub HabilitaCampos(ByVal habilitar As Boolean)
    lnkFUNCIONARIOS.Enabled = habilitar
    ' In file mode the date link is never re-enabled.
    If Not _envioPorArquivo Then
      lnkDATA_HORA.Enabled = habilitar
    End If
    Me.pnlCOMUNICANDO.Visible = Not (habilitar)
  End Sub

  Private Sub EnviarDataHora()

    Dim resp = New HenryPrimmeAcesso.stuRESPOSTA_OFFLINE

    Try

      Dim dataEnviar = New HenryPrimmeAcesso.sDadosDataHora

      Me.objPRIMME.IPRemoto = Configs.IP
      Me.objPRIMME.PortaRemota = Me.porta

      ' Only DesativarICMP is copied here, taken from the setting read at load.
      Me.stCONFIGS.DesativarICMP = Me.desativarIcmp

      ' Now is captured once, so every retry sends the same timestamp.
      dataEnviar.DataHora = Now
      dataEnviar.VeraoInicio = Me.verao_ini
      dataEnviar.VeraoFim = Me.verao_fim

      ' Up to three attempts: after each communication error it waits, then retries; after the
      ' third failure tentativas reaches 4 and resp keeps the last error for the message.
      Dim tentativas = 1
      Do
        resp = Me.objPRIMME.EnviaDataHora(Me.dadosEquipamento, dataEnviar)

        If resp.ErroComunicacao Then
          Me.objPRIMME.EsperaTentativaComunicacao()
        Else
          Exit Do
        End If
        tentativas += 1
      Loop While (tentativas <= 3)

      If resp.ErroComunicacao Then
        Mensagem(resp.MensagemErro, MsgBoxStyle.Critical)
      Else
        Mensagem(Traducao.TraduzPalavra("Data e hora enviada com êxito", False, False), MsgBoxStyle.Information)
      End If

    Catch ex As ThreadAbortException
      Mensagem(Traducao.TraduzPalavra("Processo cancelado", False, False), MsgBoxStyle.Exclamation)
    Catch ex As Exception
      GravaErro(ex)
      Mensagem(Traducao.TraduzPalavra("Houve um erro desconhecido durante a comunicação. Consulte o log de erros para maiores detalhes.", False, False), MsgBoxStyle.Critical)
    End Try

  End Sub

  Private Sub EnviarFuncionarios()

    Dim dadosEnviar As New List(Of HenryPrimmeAcesso.sDadosUsuario)
    Dim funcionariosInvalidos As New List(Of HenryPrimmeAcesso.sDadosUsuario)
    Dim resp As HenryPrimmeAcesso.stuRESPOSTA_OFFLINE


    ' Cleared first so that TemRejeitados reflects only this run.
    Me.janela_rejeitados.LimpaTabela()

    Try

      Me.objPRIMME.IPRemoto = Configs.IP
      Me.objPRIMME.PortaRemota = Me.porta

      Me.stCONFIGS.DesativarICMP = Me.desativarIcmp

      If _envioPorArquivo Then
        ' Makes the device object write to _caminhoArquivo instead of communicating.
        Me.objPRIMME.SalvarEmArquivo = True
        Me.objPRIMME.CaminhoArquivo = _caminhoArquivo
      End If

      'Adiciona apenas funcionarios válidos
      For Each usu In LerArquivoFuncionarios()
        ' Referencias holds the index, plus any second reference, or the fixed exclusion value, so
        ' only records with an empty index are rejected here.
        If String.IsNullOrEmpty(usu.Referencias) Then
          Me.janela_rejeitados.AdicionaRejeitado(usu.Referencias, usu.Nome, "N.Identificador vazio")
        Else
          dadosEnviar.Add(usu)
        End If
      Next

      ' The whole filtered list goes in a single call.
      resp = Me.objPRIMME.EnviarPessoasHorarios(dadosEquipamento, dadosEnviar)
      If resp.ErroComunicacao Then
        Mensagem(resp.MensagemErro, MsgBoxStyle.Critical)
      Else
        Mensagem(Traducao.TraduzPalavra("Funcionários enviados com êxito", False, False), MsgBoxStyle.Information)
      End If

    Catch ex As ThreadAbortException
      Mensagem(Traducao.TraduzPalavra("Processo cancelado", False, False), MsgBoxStyle.Exclamation)
    Catch ex As Exception
      GravaErro(ex)
      Mensagem(Traducao.TraduzPalavra("Houve um erro desconhecido durante a comunicação. Consulte o log de erros para maiores detalhes.", False, False), MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Called only from the automatic path in Load, synchronously, so it has no cancellation
  ''' handling.
  ''' </summary>
  Private Sub EnviarHorarios()
    Try
      Dim resp As HenryPrimmeAcesso.stuRESPOSTA_OFFLINE = Me.objPRIMME.EnviaHorariosPeriodos(Me.dadosEquipamento)
      If resp.ErroComunicacao Then
        Mensagem(resp.MensagemErro, MsgBoxStyle.Critical)
      Else
        Mensagem(Traducao.TraduzPalavra("Horários enviados com êxito", False, False), MsgBoxStyle.Information)
      End If
    Catch ex As Exception
      GravaErro(ex)
      Mensagem(Traducao.TraduzPalavra("Houve um erro desconhecido durante a comunicação. Consulte o log de erros para maiores detalhes.", False, False), MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub AtualizaMensagemStatus(ByVal mensagem As String) Handles objPRIMME.Mensagem
    ' The event is raised on the worker thread, so Invoke runs the label update on the UI thread
    ' and blocks the worker until it is done.
    Me.Invoke(New MethodInvoker(Sub()
                                  Me.lblINFO.Text = mensagem
                                End Sub))
  End Sub

#Region "Leitura Arquivos"

  ''' <summary>
  ''' Fixed-width layout: name at 0–49, PIS at 50–69, index at 70–89, action letter at 90,
  ''' fingerprint flag at 91, second reference at 92–111. A line too short for these Substring calls
  ''' throws, and the caller's general catch handles it.
  ''' </summary>
  Private Function LerArquivoFuncionarios() As IEnumerable(Of HenryPrimmeAcesso.sDadosUsuario)

    Dim funcionarios As New List(Of HenryPrimmeAcesso.sDadosUsuario)

    Using arq As New StreamReader(Configs.AppPath & "fun_sai.txt", System.Text.Encoding.Default)

      Dim strLinha As String

      While Not (arq.EndOfStream)

        strLinha = arq.ReadLine()

        If Not String.IsNullOrEmpty(strLinha) Then

          Dim dadosFun As New HenryPrimmeAcesso.sDadosUsuario
          dadosFun.Nome = strLinha.Substring(0, 50).Trim
          ' Padded on the left to 12 characters, e.g. "12345" becomes "000000012345"; longer
          ' values are kept as they are.
          dadosFun.Pis = strLinha.Substring(50, 20).Trim.PadLeft(12, "0"c)
          dadosFun.Indice = TiraZerosEsquerda(strLinha.Substring(70, 20).Trim)
          dadosFun.Cracha = dadosFun.Indice
          dadosFun.Notificacao = dadosFun.Indice & " - " & dadosFun.Nome

          dadosFun.Referencias = dadosFun.Indice
          dadosFun.QuantReferencias = 1

          ' Any other letter leaves Acao at the enum's default value.
          Select Case strLinha.Substring(90, 1)
            Case "I"
              dadosFun.Acao = HenryPrimmeAcesso.TiposAcaoUsuario.Inclusao
            Case "A"
              dadosFun.Acao = HenryPrimmeAcesso.TiposAcaoUsuario.Alteracao
            Case "E"
              dadosFun.Acao = HenryPrimmeAcesso.TiposAcaoUsuario.Exclusao
          End Select

          'Se for exclusão, no PA3000 só informamos o número
          If dadosFun.Acao = HenryPrimmeAcesso.TiposAcaoUsuario.Exclusao Then
            ' An exclusion carries only a fixed reference and the name "0"; no card data is
            ' filled.
            dadosFun.Referencias = "99999999999999999999"
            dadosFun.Nome = "0"
          Else

            If Not (String.IsNullOrEmpty(strLinha.Substring(92, 20).Trim())) Then
              Dim ref = TiraZerosEsquerda(strLinha.Substring(92, 20))
              ' With index "15" and a second reference, Referencias becomes "15}" followed by that
              ' reference, and QuantReferencias becomes 2.
              dadosFun.Referencias &= "}" & ref
              dadosFun.QuantReferencias += 1
            End If

            ' The card number and the card index both reuse the employee index, and the card has
            ' no validity dates.
            dadosFun.Cartao.NumeroCartao = dadosFun.Indice
            dadosFun.Cartao.Indice = dadosFun.Indice
            dadosFun.Cartao.Estado = HenryPrimmeAcesso.TipoEstadoCartao.Livre
            dadosFun.Cartao.ValidadeInicio = Nothing
            dadosFun.Cartao.ValidadeFim = Nothing
            dadosFun.Cartao.Tipo = HenryPrimmeAcesso.TipoCartao.Empregado
            ' Fingerprint check is on only when column 91 holds "S".
            dadosFun.Cartao.VerificaDigital = (strLinha.Substring(91, 1) = "S")
          End If

          funcionarios.Add(dadosFun)
        End If
      End While
    End Using

    Return funcionarios

  End Function

  ''' <summary>
  ''' PRIMMESF models use cartao.txt; every other model uses primmeAcesso_colaborador.txt.
  ''' </summary>
  Private Function RetornarNomeArquivoDados(ByVal ehPrimmeSF As Boolean) As String
    Dim nome As String

    If ehPrimmeSF Then
      nome = "cartao.txt"
    Else
      nome = "primmeAcesso_colaborador.txt"
    End If

    Return nome
  End Function

  Private Function RetornarDiretorioArquivosPenDrive(ByVal caminhoPenDrive As String) As String
    ' Other models write inside a primmeAcesso folder on the drive, which is created if missing so
    ' the later write has a directory.
    caminhoPenDrive = caminhoPenDrive & "primmeAcesso\\"

    'Verificar diretório primmeAcesso
    If Not (Directory.Exists(caminhoPenDrive)) Then
      Directory.CreateDirectory(caminhoPenDrive)
    End If

    Return caminhoPenDrive
  End Function

  ''' <summary>
  ''' Lists removable drives only; an error from one drive, such as reading the label of a drive
  ''' that is not ready, is logged and that drive is skipped.
  ''' </summary>
  Private Sub EncherComboDrives()
    Dim dt As New DataTable
    dt.Columns.Add("caminho", GetType(String))
    dt.Columns.Add("descricao", GetType(String))

    Dim drives = DriveInfo.GetDrives
    For Each drv In drives
      Try
        If drv.DriveType = DriveType.Removable Then
          Dim caminho = drv.Name
          Dim letraUnidade As String = caminho.Substring(0, 1)
          ' An unlabeled drive E:\ is shown as "Disco removível (E:)".
          Dim descricao As String = String.Format("{0} ({1}:)", If(String.IsNullOrEmpty(drv.VolumeLabel), "Disco removível", drv.VolumeLabel), letraUnidade)
          dt.Rows.Add(caminho, descricao)
        End If
      Catch ex As Exception
        GravaErro(ex)
      End Try
    Next

    Me.cboDRIVE.DataSource = dt
    Me.cboDRIVE.DisplayMember = "descricao"
    Me.cboDRIVE.ValueMember = "caminho"
    If Me.cboDRIVE.Items.Count > 0 Then Me.cboDRIVE.SelectedIndex = 0

  End Sub

  Private Sub btnDRIVE_FECHAR_Click(sender As System.Object, e As System.EventArgs) Handles btnDRIVE_FECHAR.Click
    Me.pnlSELECIONAR_DRIVE.Visible = False
  End Sub

  Private Sub btnDRIVE_OK_Click(sender As System.Object, e As System.EventArgs) Handles btnDRIVE_OK.Click
    If Me.cboDRIVE.SelectedIndex < 0 Then
      MsgBox(Traducao.TraduzPalavra("Você deve selecionar um dispositivo", False, False), MsgBoxStyle.Exclamation)
      Me.cboDRIVE.Focus()
      Exit Sub
    End If

    Me.pnlSELECIONAR_DRIVE.Visible = False

    'Verificar se modelo é de SF
    If CInt(RetornaValorConfig("Modelo")) = HenryPrimmeAcesso.TiposModelo.PRIMMESF Then
      _caminhoArquivo = Me.cboDRIVE.SelectedValue.ToString & RetornarNomeArquivoDados(True)
    Else
      _caminhoArquivo = RetornarDiretorioArquivosPenDrive(Me.cboDRIVE.SelectedValue.ToString) & RetornarNomeArquivoDados(False)
    End If
    FazerEnvioDadosParaArquivo()
  End Sub

  Private Sub FazerEnvioDadosParaArquivo()
    ' A cancelled save dialog returns an empty path, so nothing is sent.
    If String.IsNullOrEmpty(_caminhoArquivo) Then Return
    Me.FazerEnvioFuncionarios()
  End Sub

  Private Sub btnFINALIDADE_ARQUIVO_FECHAR_Click(sender As System.Object, e As System.EventArgs) Handles btnFINALIDADE_ARQUIVO_FECHAR.Click
    Me.pnlFINALIDADE_ARQUIVO.Visible = False
  End Sub

  Private Sub btnFINALIDADE_ARQUIVO_OK_Click(sender As System.Object, e As System.EventArgs) Handles btnFINALIDADE_ARQUIVO_OK.Click
    Me.pnlFINALIDADE_ARQUIVO.Visible = False
    ' The web service option asks for a save path; the other option goes through the removable
    ' drive panel.
    If Me.optWEB_SERVICE.Checked Then
      _caminhoArquivo = SolicitarCaminhoArquivoDados()
      FazerEnvioDadosParaArquivo()
    Else
      EncherComboDrives()
      Me.pnlSELECIONAR_DRIVE.Visible = True
      Me.pnlSELECIONAR_DRIVE.BringToFront()
    End If
  End Sub

  Private Function SolicitarCaminhoArquivoDados() As String
    Dim caminho As String = ""

    Using sf As New SaveFileDialog

      sf.Filter = Traducao.TraduzPalavra("Arquivos Texto", False, False) & " (*.txt)|*.txt|" & Traducao.TraduzPalavra("Todos os arquivos", False, False) & " (*.*)|*.*"
      ' The suggested file name follows the configured model, as on the drive path.
      sf.FileName = RetornarNomeArquivoDados(CInt(RetornaValorConfig("Modelo")) = HenryPrimmeAcesso.TiposModelo.PRIMMESF)

      If sf.ShowDialog = Windows.Forms.DialogResult.OK Then caminho = sf.FileName
    End Using

    Return caminho

  End Function

#End Region

End Class
