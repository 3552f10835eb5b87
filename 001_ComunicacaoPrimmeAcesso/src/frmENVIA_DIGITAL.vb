Imports System.Threading
Imports Galnelia.Traducao

Public Class frmENVIA_DIGITAL

#Region "Declarações"

    ''' <summary>
    ''' Worker thread started in the Shown handler. While it is alive, the form refuses to close,
    ''' and the cancel button may abort it.
    ''' </summary>
    Private thrCOMUNICACAO As Thread

#End Region

#Region "Variáveis"

    ''' <summary>
    ''' Employee identifier read by CarregaFuncionario. It is the single item sent to, or deleted
    ''' from, the device.
    ''' </summary>
    Private _pessoaNIdentificador As String
    Private WithEvents objPRISMA As New HenryPrimmeAcesso
    Private dadosEquipamento As HenryPrimmeAcesso.stuEQUIPAMENTO
    Private stCONFIGS As HenryPrimmeAcesso.sDadosConfigs
    Private porta As UInt16
    Private desativarIcmp As Boolean
    ''' <summary>
    ''' When True, the run deletes the employee's fingerprints on the device instead of sending
    ''' them.
    ''' </summary>
    Private _excluir As Boolean
#End Region

#Region "Propriedades"
    Property Excluir() As Boolean
        Get
            Return _excluir
        End Get
        Set(value As Boolean)
            _excluir = value

        End Set
    End Property

#End Region


#Region "Eventos"
    Private Sub frmENVIA_DIGITAL_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        GC.Collect()
    End Sub
    Private Sub objPRISMA_Mensagem(mensagem As String) Handles objPRISMA.Mensagem
        ' The event can be raised from a worker thread, so the label is updated through Invoke on
        ' the UI thread.
        Invoke(Sub() lblINFO.Text = mensagem)
    End Sub

    Private Sub frmENVIA_DIGITAL_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled while the communication thread is still running.
        If thrCOMUNICACAO IsNot Nothing AndAlso thrCOMUNICACAO.IsAlive Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmENVIA_DIGITAL_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Traducao.TraduzTela(Me)

        If Not System.IO.File.Exists(RetornaNomeArquivoConfigs) Then
            Mensagem(Traducao.TraduzPalavra("Arquivo de configurações não encontrado. Antes de comunicar, é necessário configurar o equipamento."), MsgBoxStyle.Critical)
            End
        End If

        dadosEquipamento.Config = CarregaConfig()

        ' If PortaTCP is not a valid UInt16, TryParse leaves porta at 0.
        UInt16.TryParse(RetornaValorConfig("PortaTCP"), porta)
        ' ICMP is disabled only when the stored text is exactly "True"; the comparison is
        ' case-sensitive.
        desativarIcmp = RetornaValorConfig("DesativarICMP").Equals("True")

    End Sub

    Private Sub btnCANCELAR_COMU_Click(sender As System.Object, e As System.EventArgs) Handles btnCANCELAR_COMU.Click
        If thrCOMUNICACAO IsNot Nothing AndAlso thrCOMUNICACAO.IsAlive Then
            thrCOMUNICACAO.Abort()
        End If

        Mensagem(Traducao.TraduzPalavra("Processo cancelado"), MsgBoxStyle.Exclamation)
    End Sub

    Private Sub frmENVIA_DIGITAL_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' The send or delete work runs on its own thread. This loop pumps messages every 50 ms so
        ' lblINFO updates and the cancel button stay responsive; once the thread ends, End
        ' terminates the application.
        thrCOMUNICACAO = New Thread(AddressOf EnviarExcluirDigital)
        thrCOMUNICACAO.Start()

        While thrCOMUNICACAO.IsAlive
            Application.DoEvents()
            Thread.Sleep(50)
        End While

        thrCOMUNICACAO = Nothing

        End
    End Sub

#End Region

#Region "Procedimentos"

    Private Sub CarregaFuncionario()
        Dim BD = New BancoDeDados
        Dim dt = BD.RetornaTabela("select n_identificador from funcionarios where id = " & FuncionarioIDBio.ToString)

        ' A NULL n_identificador leaves _pessoaNIdentificador with its previous value.
        If Not IsDBNull(dt.Rows(0)(0)) Then
            _pessoaNIdentificador = dt.Rows(0)(0).ToString
        End If

        dt.Dispose()
    End Sub

    ''' <summary>
    ''' Sets IP and port, connects on a separate thread, and invokes tarefa only when Conectar
    ''' returns OK. Failed connections and exceptions are reported through Mensagem. The caller
    ''' polls every 50 ms while pumping messages, so tarefa has already finished when this method
    ''' returns.
    ''' </summary>
    Private Sub ExecutaComunicacao(tarefa As ThreadStart)
        Application.DoEvents()

        Dim thrConectar = New Thread(Sub()
                                         Try
                                             objPRISMA.IPRemoto = Configs.IP
                                             objPRISMA.PortaRemota = porta
                                             stCONFIGS.DesativarICMP = desativarIcmp
                                             Dim resultado = objPRISMA.Conectar(dadosEquipamento)

                                             If resultado <> HenryPrimmeAcesso.ResultadoConectar.OK Then
                                                 Mensagem(RetornaMensagemResultadoConectar(resultado), MsgBoxStyle.Critical)
                                             Else
                                                 tarefa.Invoke()
                                             End If

                                         Catch ex As Exception
                                             Mensagem(ex.Message, MsgBoxStyle.Critical)
                                         End Try

                                     End Sub)

        thrConectar.Start()

        While thrConectar.IsAlive
            Thread.Sleep(50)
            Application.DoEvents()
        End While
    End Sub

    Private Function TemDigitais() As Boolean
        Dim BD = New BancoDeDados
        ' Looks in funcionarios_digitais for rows belonging to the current FuncionarioIDBio.
        Return BD.RetornaConexao.TemRegistros("select id from funcionarios_digitais where funcionario_id = " & FuncionarioIDBio.ToString, 0)
    End Function

    Private Sub EnviarExcluirDigital()

        Dim digitais As New List(Of String)
        Dim resultado As Boolean

        ' When FuncionarioIDBio equals Nothing (its type's default), nothing is loaded or sent.
        If FuncionarioIDBio <> Nothing Then

            CarregaFuncionario()

            ' Sending requires stored fingerprints, but deletion goes ahead even when there are
            ' none.
            If Not _excluir And Not TemDigitais() Then
                Mensagem(Traducao.TraduzPalavra("Não há digitais cadastradas para este funcionário"), MsgBoxStyle.Information)
                Exit Sub
            End If


            ' The device calls take an array of identifiers; here it holds only this employee's.
            digitais.Add(_pessoaNIdentificador)

            ExecutaComunicacao(Sub()
                                   Dim ResultadoComunicacao As HenryPrimmeAcesso.ResultadosComunicacao

                                   If _excluir Then
                                       ResultadoComunicacao = objPRISMA.ApagarDigitais(digitais.ToArray)
                                   Else
                                       ResultadoComunicacao = objPRISMA.EnviaDigitais(digitais.ToArray, dadosEquipamento)
                                   End If

                                   ' Only Ok counts as success. Any other code is turned into text
                                   ' by RetornaMensagemResultadoComunicacao.
                                   If ResultadoComunicacao = HenryPrimmeAcesso.ResultadosComunicacao.Ok Then
                                       resultado = True
                                       Mensagem(Traducao.TraduzPalavra("Digitais") & " " & If(Not _excluir, Traducao.TraduzPalavra("atualizadas"), Traducao.TraduzPalavra("excluídas")) & " com êxito", MsgBoxStyle.Information)
                                   Else
                                       Mensagem(RetornaMensagemResultadoComunicacao(ResultadoComunicacao), MsgBoxStyle.Critical)
                                   End If
                               End Sub)
        End If

    End Sub


    ''' <summary>
    ''' Takes the NSR from the last non-blank line of AFD text. Line feeds are removed, the text is
    ''' split on carriage returns, and lines are scanned from the end; the first nine characters are
    ''' converted to Integer. For example, a last line starting with "000000123" gives 123, and text
    ''' with no non-blank line returns 0.
    ''' </summary>
    Private Function RetornaUltimoNSR(afd As String) As Integer
        Dim ultimoNSR As Integer = 0

        Dim linhas = afd.Replace(Chr(10), "").Split(Chr(13))

        For i = linhas.Length - 1 To 0 Step -1
            If Not String.IsNullOrEmpty(linhas(i)) Then
                ultimoNSR = linhas(i).Substring(0, 9)

                Exit For
            End If
        Next

        Return ultimoNSR
    End Function
#End Region

End Class
