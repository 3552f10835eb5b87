''' <summary>
''' Controls an online device session: start, stop, pause and resume it, read its stream and link
''' state, and get events tagged with the device code for each received line, connection change or
''' exception.
''' </summary>
Public Interface EquipamentoOnline

    Sub IniciarOnline()
    Sub PararOnline()
    Sub PausarOnline()
    Sub ContinuarOnline()

    ReadOnly Property Stream() As IO.Stream
    ReadOnly Property Conectado() As Boolean

    Event RecebeuEvento(ByVal codigoEquipamento As String, ByVal linhaAfd As String)
    Event MudouEstadoConexao(ByVal codigoEquipamento As String, ByVal conectado As Boolean)
    Event GerouException(ByVal codigoEquipamento As String, ByVal excecao As Exception)

End Interface
