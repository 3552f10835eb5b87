' Fills the drop-down lists of the equipment configuration form with id/description pairs,
' prepares the status table, and loads the current equipment configuration into the controls.
' EncheCombos builds a small DataTable for each group of options, with a Byte or Boolean "id"
' column and a "descricao" text that is mostly passed through Traducao.TraduzPalavra, then binds
' it and selects the first row. When several combos offer the same options, each one gets its own
' Copy of the table so that a selection in one does not move the others. The direction combos are
' bound to dictionaries through PreencherSentidoComboLeitoras after their Key/Value member names
' are set. CarregaDados pushes configuracaoEquipamento into the form and then clears
' alterou_dados.
Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits Form

    Private Sub EncheCombos()
        Dim dtTemp As DataTable

        'layout teclado
        dtTemp = New DataTable
        ' The id column is typed Byte, so SelectedValue on the bound combo comes back as a Byte
        ' and not as an Integer.
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        dtTemp.Rows.Add(0, "ABNT2")
        dtTemp.Rows.Add(1, "USA")

        With cboLAYOUT_TECLADO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            ' SelectedIndex 0 makes ABNT2 (id 0) the default until saved data overwrites it.
            .SelectedIndex = 0
        End With

        'sentidos
        With cboSENTIDO1
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With
        With cboSENTIDO2
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With
        With cboSENTIDO_BIOMETRICO
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With
        With cboSENTIDO_LEITOR_EXTERNO
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With
        With cboSENTIDO_TECLADO
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With
        With cboSENTIDO5
            .DisplayMember = "Value"
            .ValueMember = "Key"
        End With


        'modelo
        Dim dtModelo As New DataTable()
        dtModelo.Columns.Add("id", GetType(Byte))
        dtModelo.Columns.Add("descricao", GetType(String))
        Dim drModelo As DataRow

        ' Each entry of dicionarioModelo becomes one row; its Key goes into a Byte column, so a
        ' key outside 0 to 255 cannot be stored there.
        For Each m In dicionarioModelo
            drModelo = dtModelo.NewRow()
            drModelo("id") = m.Key
            drModelo("descricao") = m.Value
            dtModelo.Rows.Add(drModelo)
        Next

        With cboMODELO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            ' No SelectedIndex is set for the model combo, unlike the other lists.
            .DataSource = dtModelo
        End With

        'sentido dependendo do modelo do equipamento
        Dim tiposDirecao = primme.BuscarTiposDirecaoLeitoras()
        PreencherSentidoComboLeitoras(tiposDirecao)

        'tipo leitor 1 e 2
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Reader type ids run from 0 to 8; the rows for Wiegand, Abatrack II and Mifare keep the
        ' untranslated names, and only the Portuguese words are translated.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Nenhum", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Código de Barras", False, False))
        dtTemp.Rows.Add(2, "Wiegand")
        dtTemp.Rows.Add(3, "Abatrack II")
        dtTemp.Rows.Add(4, Traducao.TraduzPalavra("Proximidade", False, False) & " " & Traducao.TraduzPalavra("e", False, False).ToLower & " " & Traducao.TraduzPalavra("Barras", False, False))
        dtTemp.Rows.Add(5, "Mifare")
        dtTemp.Rows.Add(6, Traducao.TraduzPalavra("Barras", False, False) & ", Wiegand " & Traducao.TraduzPalavra("e", False, False).ToLower & " Mifare")
        dtTemp.Rows.Add(7, Traducao.TraduzPalavra("Barras", False, False) & " " & Traducao.TraduzPalavra("e", False, False).ToLower & " Mifare")
        dtTemp.Rows.Add(8, "Wiegand " & Traducao.TraduzPalavra("e", False, False).ToLower & " Mifare")

        With cboTIPO_LEITORA1
            .DisplayMember = "descricao"
            .ValueMember = "id"
            ' Reader 1 takes the original table, while reader 2, the external reader and reader 5
            ' take copies. Binding the same DataTable to two combos on one form would share one
            ' CurrencyManager and tie their selections together.
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With
        With cboTIPO_LEITORA2
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboLEITOR_EXTERNO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboTIPO_LEITORA5
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With

        'modulo biometrico
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Desativado", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Ativado", False, False))

        ' The F1000 option (id 6) is offered only when the stored configuration's model is
        ' PRIMMESF; other models see just ids 0 and 1. The check reads configuracaoEquipamento at
        ' the moment EncheCombos runs, not the current choice in cboMODELO.
        If configuracaoEquipamento.Modelo = HenryPrimmeAcesso.TiposModelo.PRIMMESF Then
            dtTemp.Rows.Add(6, "F1000")
        End If

        With cboMODULO_BIOMETRICO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'ativa teclado numerico
        dtTemp = New DataTable
        ' Boolean ids let SelectedValue map straight to False/True for the numeric keypad setting.
        dtTemp.Columns.Add("id", GetType(Boolean))
        dtTemp.Columns.Add("descricao", GetType(String))

        dtTemp.Rows.Add(False, Traducao.TraduzPalavra("Desativado", False, False))
        dtTemp.Rows.Add(True, Traducao.TraduzPalavra("Ativado", False, False))

        With cboTIPO_TECLADO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'tipo rele 1 e 2
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Relay modes use ids 0 to 5; the three relay combos share these options through separate
        ' copies.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Desativado", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Somente", False, False) & " " & Traducao.TraduzPalavra("entrada", False, False).ToLower)
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Somente", False, False) & " " & Traducao.TraduzPalavra("saída", False, False).ToLower)
        dtTemp.Rows.Add(3, Traducao.TraduzPalavra("Ambos os lados", False, False))
        dtTemp.Rows.Add(4, Traducao.TraduzPalavra("Conforme lista", False, False))
        dtTemp.Rows.Add(5, Traducao.TraduzPalavra("Conforme sensor", False, False))

        With cboRELE1
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With
        With cboRELE2
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboRELE3
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With

        'tipo sensor 1 2 3 e 4
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Sensor ids 0 to 3 apply to all four sensor inputs, each bound to its own table instance.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Desativado", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Botão", False, False))
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Porta", False, False))
        dtTemp.Rows.Add(3, Traducao.TraduzPalavra("Alarme", False, False))

        With cboSENSOR1
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With


        With cboSENSOR2
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboSENSOR3
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboSENSOR4
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With

        'gerenciamento de acesso
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Access management ids 0 to 2 cover blocking unregistered cards, releasing them, and free
        ' access for all.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Bloquear não cadastrados", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Liberar não cadastrados", False, False))
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Livre para todos", False, False))

        With cboGERENCIAMENTO_ACESSO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'modo
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Operating mode ids: 0 Offline, 1 Online, 2 OnOff.
        dtTemp.Rows.Add(0, "Offline")
        dtTemp.Rows.Add(1, "Online")
        dtTemp.Rows.Add(2, "OnOff")

        With cboMODO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'tipo gravação
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Todos", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Nenhum", False, False))
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Negados", False, False))
        dtTemp.Rows.Add(3, Traducao.TraduzPalavra("Liberados", False, False))

        With cboTIPO_GRAVACAO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'tamper
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Tamper id 3 combines the alert (1) and block (2) behaviours.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Desativado", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Alerta", False, False))
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Bloqueio", False, False))
        dtTemp.Rows.Add(3, Traducao.TraduzPalavra("Alerta e Bloqueio", False, False))

        With cboTAMPER
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp
            .SelectedIndex = 0
        End With

        'mensagens padrao
        dtTemp = New DataTable
        dtTemp.Columns.Add("id", GetType(Byte))
        dtTemp.Columns.Add("descricao", GetType(String))

        ' Message ids 0 to 5 fill the first and second lines for entry and exit; all four combos
        ' get copies, so the table built here is not bound itself.
        dtTemp.Rows.Add(0, Traducao.TraduzPalavra("Desativada", False, False))
        dtTemp.Rows.Add(1, Traducao.TraduzPalavra("Matricula", False, False))
        dtTemp.Rows.Add(2, Traducao.TraduzPalavra("Personalizada", False, False))
        dtTemp.Rows.Add(3, Traducao.TraduzPalavra("Saudação", False, False))
        dtTemp.Rows.Add(4, Traducao.TraduzPalavra("Data e Hora", False, False))
        dtTemp.Rows.Add(5, Traducao.TraduzPalavra("Nome do Empregado", False, False))

        With cboMEN_ENT_L1
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboMEN_ENT_L2
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboMEN_SAI_L1
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With
        With cboMEN_SAI_L2
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtTemp.Copy
            .SelectedIndex = 0
        End With

        ' dtStatus is a form-level field with two text columns; it is created before
        ' AtualizaGradeStatus runs so that method finds the table ready.
        Me.dtStatus = New DataTable()
        Me.dtStatus.Columns.Add("informacao", GetType(String))
        Me.dtStatus.Columns.Add("valor", GetType(String))
        Me.AtualizaGradeStatus()
    End Sub

    ''' <summary>
    ''' Each direction combo gets its own BindingSource over the dictionary, so selections stay
    ''' independent. The keyboard combo instead gets the reduced dictionary from
    ''' BuscarTiposDirecaoTeclado.
    ''' </summary>
    Private Sub PreencherSentidoComboLeitoras(tiposDirecao As Dictionary(Of HenryPrimmeAcesso.TiposDirecoes, String))
        ' BindingSource será usado para filtrar os sentidos das Leitoras
        ' Só usaremos o BindingSource para os combos cboSENTIDO , os outros estão escondidos e não serão filtrados
        cboSENTIDO1.DataSource = New BindingSource(tiposDirecao, Nothing)
        cboSENTIDO2.DataSource = New BindingSource(tiposDirecao, Nothing)
        cboSENTIDO_BIOMETRICO.DataSource = New BindingSource(tiposDirecao, Nothing)
        cboSENTIDO_LEITOR_EXTERNO.DataSource = New BindingSource(tiposDirecao, Nothing)
        cboSENTIDO_TECLADO.DataSource = New BindingSource(BuscarTiposDirecaoTeclado(tiposDirecao), Nothing)
        cboSENTIDO5.DataSource = New BindingSource(tiposDirecao, Nothing)
        ' The first entries are selected only after every data source is assigned. An empty
        ' dictionary would make these SelectedIndex = 0 assignments throw
        ' ArgumentOutOfRangeException.
        cboSENTIDO1.SelectedIndex = 0
        cboSENTIDO2.SelectedIndex = 0
        cboSENTIDO_BIOMETRICO.SelectedIndex = 0
        cboSENTIDO_LEITOR_EXTERNO.SelectedIndex = 0
        cboSENTIDO_TECLADO.SelectedIndex = 0
        cboSENTIDO5.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' This returns the directions allowed for the keyboard, which is the full set without AMBOS
    ''' and Automatico (direction taken from the employee list).
    ''' </summary>
    Private Function BuscarTiposDirecaoTeclado(tiposDirecao As Dictionary(Of HenryPrimmeAcesso.TiposDirecoes, String)) As Dictionary(Of HenryPrimmeAcesso.TiposDirecoes, String)
        ' A new dictionary is built from the argument so the removals below do not alter the
        ' dictionary that the other direction combos are bound to.
        Dim dicionarioTemp = New Dictionary(Of HenryPrimmeAcesso.TiposDirecoes, String)(tiposDirecao)

        ' Quando o modelo é PrimmeAcesso, o painel local não funciona. Logo, não poderá ter direção "Ambos".
        ' O mesmo ocorre para a leitora externa.
        dicionarioTemp.Remove(HenryPrimmeAcesso.TiposDirecoes.AMBOS)
        dicionarioTemp.Remove(HenryPrimmeAcesso.TiposDirecoes.Automatico)

        Return dicionarioTemp
    End Function

    ''' <summary>
    ''' Carrega os dados dos objetos no formulario
    ''' </summary>
    Private Sub CarregaDados()

        ' The flag is reset only after the configuration is written into the controls, so whatever
        ' value loading left in alterou_dados is cleared and the form starts with no pending
        ' changes.
        CarregaDadosConfig(configuracaoEquipamento)

        alterou_dados = False

    End Sub

End Class
