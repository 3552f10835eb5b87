Imports Galnelia.ControlsNet
Imports Galnelia.Traducao


Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

#Region "Procedimentos"
    ''' <summary>
    ''' Fills cboMODO from an id/descricao table. Ids 0 to 2 (Offline, Online, OnOff) are always
    ''' offered, and id 3 is added only for the ARGOS model, so the values the combo can return
    ''' depend on the model passed in.
    ''' </summary>
    Private Sub EncherComboComunicacao(ByVal modelo As HenryPrimmeAcesso.TiposModelo)
        Dim dtCombo = New DataTable()
        dtCombo.Columns.Add("id", GetType(Byte))
        dtCombo.Columns.Add("descricao", GetType(String))


        dtCombo.Rows.Add(CByte(0), "Offline")
        dtCombo.Rows.Add(CByte(1), "Online")
        dtCombo.Rows.Add(CByte(2), "OnOff")

        If modelo = HenryPrimmeAcesso.TiposModelo.ARGOS Then
            dtCombo.Rows.Add(CByte(3), "Smart Acesso")
        End If

        With cboMODO
            .DisplayMember = "descricao"
            .ValueMember = "id"
            .DataSource = dtCombo
            ' Every rebuild of the list resets the selection to the first row, Offline.
            .SelectedIndex = 0
        End With
    End Sub
#End Region

#Region "Eventos"
    Private Sub cboMODELO_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        ' RetornaEstruturaConfig runs through Invoke, so it executes on the form's UI thread. The
        ' structure it returns is then loaded by CarregaDadosConfig.
        Dim stuConfigs As HenryPrimmeAcesso.sDadosConfigs = Invoke(Function() RetornaEstruturaConfig())

        CarregaDadosConfig(stuConfigs)
    End Sub

#End Region
End Class
