' Defines a byte-level transport that connects, disconnects, tests the link, checks for pending
' input, sends and receives raw bytes, and exposes its stream.
Namespace Comunicacao

Public Interface InterfaceComunicacao
    Function Conectar() As Boolean
    Sub Desconectar()
    Function TestarConexao() As Boolean
    Function TemDados() As Boolean
    Function EnviarDados(ByVal dados() As Byte) As Boolean
    ''' <summary>
    ''' Because dados is ByRef, an implementation may replace the caller's array rather than fill
    ''' it.
    ''' </summary>
    Function ReceberDados(ByRef dados() As Byte, ByVal tamanho As Integer) As Boolean
    ReadOnly Property QuantidadeRegistrosPorPacote() As Integer
    ReadOnly Property Stream() As IO.Stream
    ReadOnly Property Conectado() As Boolean
End Interface

End Namespace
