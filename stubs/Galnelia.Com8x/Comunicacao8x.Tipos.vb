' Stand-in for the data types of Galnelia.Com8x.Comunicacao8x (Henry 8x library) that cross WCF.
Imports System.Runtime.Serialization

Partial Public Class Comunicacao8x

    Public Enum ResultadoConectar As Byte
        Conectado = 0
        NaoConectado = 1
        FalhaAutenticacao = 2
    End Enum

    Public Enum ResultadoComunicacao As Byte
        Ok = 0
        ErroComunicacao = 1
        ErroEquipamento = 2
        UsuarioNaoEncontrado = 3
        NaoConectado = 4
        Cancelado = 5
    End Enum

    Public Enum ModeloEquipamento As Byte
        Prisma = 0
        PrismaSF = 1
        Primme = 2
        PrimmeSF = 3
    End Enum

    Public Enum ModoTcp As Byte
        Servidor = 0
        Cliente = 1
    End Enum

    Public Enum TipoComunicacao As Byte
        Serial = 0
        Serial485 = 1
        TCPIP = 2
        WiFi = 3
        GPRS = 4
    End Enum

    Public Enum TipoBiometria As Byte
        Nenhuma = 0
        Suprema = 1
        Lumidigm = 2
        B1000 = 3
        FPC2020 = 4
    End Enum

    Public Enum TipoStatus As Byte
        QtdeDigitais = 0
        QtdeUsuarios = 1
        QtdeRegistrosTotais = 2
        QtdeRegistrosNaoColetados = 3
        QtdeCartoes = 4
    End Enum

    Public Enum TipoRecebimento As Byte
        Nsr = 0
        Todos = 1
    End Enum

    <DataContract()> Public Structure sDadosDataHora
        <DataMember()> Public DataHora As Date
        <DataMember()> Public VeraoInicio As Date
        <DataMember()> Public VeraoFim As Date
    End Structure

    <DataContract()> Public Structure sDadosUsuario
        <DataMember()> Public Pis As String
        <DataMember()> Public Nome As String
        <DataMember()> Public Matricula As String
        <DataMember()> Public Cartao As String
    End Structure

    <DataContract()> Public Structure DadosUsuarioHexa
        <DataMember()> Public Pis As String
        <DataMember()> Public Matricula As String
    End Structure

    <DataContract()> Public Structure sDadosEmpregador
        ''' <summary>1 = CNPJ, 2 = CPF.</summary>
        <DataMember()> Public TipoDocumento As Byte
        <DataMember()> Public Documento As String
        <DataMember()> Public Cei As String
        <DataMember()> Public RazaoSocial As String
        <DataMember()> Public Local As String
    End Structure

    <DataContract()> Public Structure sDadosConfigs
        <DataMember()> Public NumeroEquipamento As Byte
        <DataMember()> Public MensagemDisplay As String
        <DataMember()> Public Volume As Byte
        <DataMember()> Public BeepTeclado As Boolean
        <DataMember()> Public IP As String
        <DataMember()> Public MascaraSubRede As String
        <DataMember()> Public Gateway As String
        <DataMember()> Public PortaTCP As UShort
    End Structure

End Class
