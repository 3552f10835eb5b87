' Stand-in for Galnelia.WatchComm.Comunicacao: the commands to a Dimep or Madis Rodbel clock and the types that cross WCF.
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Public Class Comunicacao

    <DataContract()> Public Class RetornoComunicacao
        <DataMember()> Public Erro As Boolean
        <DataMember()> Public MensagemErro As String
        <DataMember()> Public Mensagem As String
    End Class

    <DataContract()> Public Class Batida
        <DataMember()> Public NSR As String
        <DataMember()> Public DataHora As Date
        <DataMember()> Public Pis As String
    End Class

    ''' <summary>Settings kept in the clock; Nothing leaves a setting out (partial send).</summary>
    <DataContract()> Public Class Configuracoes
        <DataMember()> Public Mensagem As String
        <DataMember()> Public SenhaMenu As String
        <DataMember()> Public IntervaloEntreBatidas As Integer?
        <DataMember()> Public UsaBiometria As Boolean?
        <DataMember()> Public InicioHorarioVerao As Date?
        <DataMember()> Public FimHorarioVerao As Date?
    End Class

    <DataContract()> Public Class EstruturaStatus
        <DataMember()> Public DataHora As Date
        <DataMember()> Public VersaoFirmware As String
        <DataMember()> Public Empresa As String
        <DataMember()> Public TotalFuncionarios As Integer
        <DataMember()> Public TotalDigitais As Integer
        <DataMember()> Public TotalRegistros As Integer
        <DataMember()> Public UltimoNSR As Integer
        <DataMember()> Public PonteiroMRP As Integer
    End Class

    <DataContract()> Public Class Credencial
        <DataMember()> Public Pis As String
        <DataMember()> Public Nome As String
        <DataMember()> Public Cracha As String
    End Class

    <DataContract()> Public Class Biometria
        <DataMember()> Public Pis As String
        <DataMember()> Public Template As String
        <DataMember()> Public Enviada As Boolean
    End Class

    Public Sub New(ByVal numero As Integer, ByVal caminho As String, ByVal ip As String)
    End Sub

    Public Function InstanciarWatchComm() As org.cesar.dmplight.watchComm.impl.WatchComm
        Throw New NotImplementedException
    End Function

    Public Function EnviarDataHora() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function EnviarEmpresa() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function EnviarFuncionarios() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ReceberRegistros(ByRef lista As List(Of Batida)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function EnviarConfiguracoesParciais(ByVal config As Configuracoes) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function EnviarConfiguracoes(ByVal config As Configuracoes) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ReceberConfiguracoes(ByVal config As Configuracoes) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ObterStatus(ByRef status As EstruturaStatus) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ObterStatusBobina() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ReposicionarPonteiroMRP(ByVal data As Date) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ReposicionarPonteiroMRP(ByVal nsr As String) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ReposicionarPonteiroMRP() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ObterCredenciais(ByRef lista As List(Of Credencial)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ApagarCadastroDeFuncionarios(ByVal credenciais As List(Of Credencial)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ApagarCadastroDeFuncionarios() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ListarBiometrias(ByRef lista As List(Of Biometria)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function EnviarDigitais(ByRef lista As List(Of Biometria)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ApagarDigitais(ByVal lista As IEnumerable(Of String)) As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Function ApagarDigitais() As RetornoComunicacao
        Throw New NotImplementedException
    End Function

    Public Sub CancelarComunicacao()
        Throw New NotImplementedException
    End Sub
End Class
