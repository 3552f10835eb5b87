' Stand-in for Galnelia.Com8x.Comunicacao8x (Henry 8x library): a session with a Henry Prisma/Primme terminal over a lent stream.
Imports System.IO

Public Class Comunicacao8x

    Public Event Mensagem(ByVal mensagem As String)
    Public Event FuncionarioNaoEncontrado(ByVal matricula As String)
    Public Event Sincronizou()

    Public Property IPRemoto As String
    Public Property PortaRemota As UShort
    Public Property DesativarICMP As Boolean
    Public Property Modelo As ModeloEquipamento
    Public Property Usuario As String
    Public Property SenhaUsuario As String
    Public Property ModoComunicacaoTcp As ModoTcp
    Public Property IpServidor As String
    Public Property TipoDeComunicacao As TipoComunicacao
    Public Property EhAgendamento As Boolean
    Public Property TipoDeBiometria As TipoBiometria
    Public Property CadastroDigitais As IDigitais8x

    Public Function Conectar(ByVal stream As Stream) As ResultadoConectar
        Throw New NotImplementedException()
    End Function

    Public Sub Desconectar()
    End Sub

    Public Function EnviaDataEHora(ByVal dados As sDadosDataHora) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function RecebeDataEHora(ByRef dados As sDadosDataHora) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function EnviaUsuario(ByVal lista() As sDadosUsuario, ByRef listaErro As List(Of String)) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function RecebeStatus(ByVal consulta As TipoStatus, ByRef status As String) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function RecebeRegistros(ByVal quantReceber As Integer, ByVal valor As Integer, ByVal tipo As TipoRecebimento, ByVal somenteRegistrosPonto As Boolean, ByRef registros As String, ByRef fim As Boolean) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function EnviaEmpregador(ByRef dados As sDadosEmpregador) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function ReceberListaDigitais(ByRef lista() As String, ByVal quantidadePorPacote As Integer) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function EnviaDigitais(ByVal lista() As String) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function RecebeDigitais(ByVal lista() As String) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function ApagarDigitais(ByVal lista() As String) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function ExcluirUsuario(ByVal usuario As DadosUsuarioHexa) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function EnviaConfiguracoes(ByRef dados As sDadosConfigs) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Function RecebeConfiguracoes(ByRef dados As sDadosConfigs) As ResultadoComunicacao
        Throw New NotImplementedException()
    End Function

    Public Sub CancelarComunicacao()
    End Sub

End Class
