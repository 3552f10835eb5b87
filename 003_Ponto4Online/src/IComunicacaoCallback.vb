Imports System.ServiceModel

''' <summary>
''' Define os métodos que o WCF Servidos de Comunicação utiliza para funcionar. Esses métodos serão desenvolvidos e chamados pelo projeto cliente da Servidos de Comunicação.
''' </summary>
Public Interface IComunicacaoCallback

    ''' <summary>
    ''' Informa o andamento do processo de comunicação.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub Progresso(Mensagem As String, Atual As Integer, Total As Integer)

    ''' <summary>
    ''' Retorna linhas resultantes de uma consulta.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub LinhaDadosRetorno(Linha As DadosCelula())

    ''' <summary>
    ''' Informa que o processo de comunicação terminou.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub FimComunicacao(Resultado As RespostaComunicacao)

    ''' <summary>
    ''' Envia uma mensagem para o cliente durante o processo de comunicação.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub Mensagem(mensagem As String)

    ''' <summary>
    ''' Envia os dados de Acesso Online para uma View dentro dos clientes REST.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub AcessoOnline(ByVal dadosAcesso As DadosAcessoOnline)

    ''' <summary>
    ''' Informa o término do Processo de Sincronização do Equipamento Online.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub Sincronizou()

    ''' <summary>
    ''' Informa que a Matrícula vindo da Biometria não foi encontrado.
    ''' </summary>
    <OperationContract(IsOneWay:=True)>
    Sub FuncionarioNaoEncontrado(ByVal matricula As String)

End Interface
