''' <summary>
''' Plain data holder for one access event: identifiers, timestamp, denial flag, message and
''' equipment id.
''' </summary>
Public Class DadosAcessoOnline

    Property NIdentificador As String
    Property PIS As String
    Property Data As DateTime
    Property Hora As String
    Property Negado As Boolean
    Property Mensagem As String
    Property EquipamentoId As Integer

End Class
