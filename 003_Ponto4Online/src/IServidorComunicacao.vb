Imports System.ServiceModel
Imports Ponto4Online.BiometriaGalnelia

' Contrato de comunicação do WCF Servidor de Comunicação.
''' <summary>
''' One cell of a result row; LinhaDadosRetorno sends a row as an array of these. ValorColuna is
''' typed Object, so its runtime value must be a type the WCF serializer already knows, such as
''' a primitive, or sending the row fails.
''' </summary>
Public Structure DadosCelula
    ''' <summary>
    ''' Cells carry no index, so the name is what ties a value to its column; the position
    ''' inside the array is the only other clue.
    ''' </summary>
    Public NomeColuna As String
    Public ValorColuna As Object

End Structure

''' <summary>
''' Sent through FimComunicacao. A default instance has Erro False and Mensagem Nothing, so a
''' result that was never filled in reads as success with no text.
''' </summary>
Public Structure RespostaComunicacao
    Public Erro As Boolean
    ''' <summary>
    ''' May be Nothing, so a receiver cannot count on text being present, even when Erro is
    ''' True.
    ''' </summary>
    Public Mensagem As String

End Structure

''' <summary>
''' Define os métodos que o WCF Servidor de Comunicação possui para executar operações.
''' </summary>
<ServiceContract(SessionMode:=SessionMode.Required, callbackContract:=GetType(IComunicacaoCallback))> _
Public Interface IServidorComunicacao


    ''' <summary>
    ''' Cancela uma comunicação em andamento.
    ''' </summary>
    <OperationContract()> _
    Sub Cancelar()

    ''' <summary>
    ''' Like the other Iniciar operations, this returns nothing. Progress, rows and the final
    ''' result reach the client only through IComunicacaoCallback. The contract requires a
    ''' session and declares a callback contract, so it needs a duplex binding that supports
    ''' sessions. The client must keep its channel open for those callbacks to arrive.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarDataHora(ByVal CodigoEquipamento As String)

    ''' <summary>
    ''' A DataTable only serializes when it has a TableName set. An unnamed table makes the call
    ''' fail on the client during serialization. The three tables travel in one message, so the
    ''' service receives them together in a single call.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarListaAcesso(ByVal CodigoEquipamento As String, ByVal Pessoas As DataTable,
                                                ByVal Horarios As DataTable, ByVal Periodos As DataTable)

    ''' <summary>
    ''' Each kind of table has its own operation, so one call carries a single table type to a
    ''' single terminal.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarSirenes(ByVal CodigoEquipamento As String, ByVal Sirenes As DataTable)

    <OperationContract()> _
    Sub IniciarEnviarFeriados(ByVal CodigoEquipamento As String, ByVal Feriados As DataTable)

    <OperationContract()> _
    Sub IniciarEnviarMensagensEspecificas(ByVal CodigoEquipamento As String, ByVal Mensagens As DataTable)

    <OperationContract()> _
    Sub IniciarEnviarFuncoes(ByVal CodigoEquipamento As String, ByVal Funcoes As DataTable)

    ''' <summary>
    ''' Only the equipment code is passed, so this call has no way to narrow what is collected.
    ''' IniciarReceberRegistrosOrion6 also takes a date.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarReceberRegistros(ByVal CodigoEquipamento As String)

    <OperationContract()> _
    Sub IniciarListarDigitais(ByVal CodigoEquipamento As String)

    ''' <summary>
    ''' Takes no list, unlike IniciarApagarDigitais, which also receives a lista table.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarApagarTodasDigitais(ByVal CodigoEquipamento As String)

    ''' <summary>
    ''' lista has no ByVal keyword but is still passed by value, because ByVal is the default in
    ''' Visual Basic. Over WCF the service works on its own deserialized copy anyway, so changes
    ''' it makes to the table are never seen by the caller.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarApagarDigitais(ByVal CodigoEquipamento As String, lista As DataTable)

    <OperationContract()> _
    Sub IniciarReceberDigitais(ByVal CodigoEquipamento As String, lista As DataTable)

    ''' <summary>
    ''' A DataTable travels with its schema and every row. Large fingerprint or employee tables
    ''' can exceed the binding's MaxReceivedMessageSize, which defaults to 65536 bytes on the
    ''' standard bindings, and the call then faults.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarDigitais(ByVal CodigoEquipamento As String, lista As DataTable)

    ''' <summary>
    ''' Empregador is a DataTable, so even a single employer record is sent as a table and needs
    ''' a TableName to serialize.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarEmpregadorOrion6(ByVal CodigoEquipamento As String, Empregador As DataTable)

    ''' <summary>
    ''' Funcionarios must also have a TableName set. A long employee list is subject to the same
    ''' message size limit as the fingerprint tables.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarEnviarFuncionariosOrion6(ByVal CodigoEquipamento As String, Funcionarios As DataTable)

    ''' <summary>
    ''' A DateTime crosses the wire together with its Kind. A Local value is converted to the
    ''' service's time zone on arrival, so a client in another zone delivers a different
    ''' wall-clock Data.
    ''' </summary>
    <OperationContract()> _
    Sub IniciarReceberRegistrosOrion6(ByVal CodigoEquipamento As String, ByVal Data As DateTime)

    ''' <summary>
    ''' Identifies the terminal by an Integer id, while the Iniciar operations use the String
    ''' CodigoEquipamento; the two are not interchangeable in this contract. Unlike the Iniciar
    ''' operations, this one returns its answer directly instead of through the callback.
    ''' </summary>
    <OperationContract()> _
    Function RetornaStatusComunicacao(ByVal EquipamentoId As Integer) As Boolean

    ' ''' <summary>
    ' ''' Inicia a captura de uma digital. Executa método assíncrono.
    ' ''' </summary>
    ' ''' <param name="templateComparar">Digital a ser comparada.</param>
    ' ''' <param name="fazerCadastramento">Informa se deve ser realizado o cadastramento ou a comparação da digital. Se falso, outros parâmetros serão ignorados.</param>
    ' ''' <param name="callback">Delegate completo para ser chamado quando o método assíncrono terminar.</param>
    ' ''' <param name="estado">Objeto definido pelo usuário que ficará disponível para outros métodos depois que a captura for concluída. É ignorado se fazerCadastramento for falso.</param>
    ' ''' <returns>Um objeto gerado pelo delegate System.AsyncCallback (parâmetro estado). Este valor de retorno é ignorado caso não seja utilizado um delegate completo.</returns>
    <OperationContract(AsyncPattern:=True)> _
    Function BeginCapturarUmaDigital(
       ByVal templateComparar() As Byte,
       ByVal fazerCadastramento As Boolean,
       ByVal callback As AsyncCallback,
       ByVal estado As Object) As IAsyncResult

    ' ''' <summary>
    ' ''' Finaliza a captura de uma digital. É obrigatória a chamada deste método após o termíno do método assíncrono BeginCapturarUmaDigital. Esta chamada pode ser feita como parâmetro do delegate do BeginCapturarUmaDigital (dentro do método estático callback) ou posteriormente dentro do mesmo método que o iniciou.
    ' ''' </summary>
    ' ''' <param name="resultado">O objeto recebido do Callback principal ou obtido a partir da propriedade AsyncState.</param>
    ' ''' <returns>Digital obtida. O valor NULO é retornado se ocorrer erro ou cancelamento na coleta.</returns>
    Function EndCapturarUmaDigital(ByVal resultado As IAsyncResult) As TemplateScanner

    ' ''' <summary>
    ' ''' Inicia a captura de uma digital.
    ' ''' </summary>
    ' ''' <param name="templateComparar">Digital a ser comparada.</param>
    ' ''' <param name="fazerCadastramento">Informa se deve ser realizado o cadastramento ou a comparação da digital.</param>
    ' ''' <returns>Digital obtida. O valor NULO é retornado se ocorrer erro ou cancelamento na coleta.</returns>
    <OperationContract()> _
    Function CapturarUmaDigital(
     ByVal templateComparar() As Byte,
     ByVal fazerCadastramento As Boolean) As TemplateScanner

    ' ''' <summary>
    ' ''' Retona a Configuração do Sistema utilizados dentro do sistema SecBio.
    ' ''' </summary>
    <OperationContract()> _
    Function RetornarConfiguracaoSecBio() As String

    ' ''' <summary>
    ' ''' Cancela o processo de Captura corrente.
    ' ''' </summary>
    <OperationContract()> _
    Sub CancelarCapturarUmaDigital()

    ' ''' <summary>
    ' ''' Compara um template de Biometria Galnelia na base de Digitais.
    ' ''' </summary>
    <OperationContract()> _
    Function ConferirDigital(ByVal template As Byte(), digitalId As Integer) As Boolean

    ' ''' <summary>
    ' ''' Libera o acesso do Cliente REST.
    ' ''' </summary>
    <OperationContract()>
    Sub LiberarAcesso(ByVal nIdentificador As String, equipamentoId As Integer)

    ' ''' <summary>
    ' ''' Adiciona o cliente dentro do Contexto da Comunicação.
    ' ''' </summary>
    <OperationContract()>
    Sub AdicionarClienteContexto()

    ' ''' <summary>
    ' ''' Conecta uma conexão de Equipamento 8X.
    ' ''' </summary>
    ' ''' <param name="configuracao">Configuração do Equipamento 8x.</param>
    <OperationContract()>
    Function Conectar(ByVal configuracao As String) As Galnelia.Com8x.Comunicacao8x.ResultadoConectar

    ' ''' <summary>
    ' ''' Desconecta um Equipamento 8X.
    ' ''' </summary>
    ' ''' <param name="codigo">Código do Equipamento.</param>
    <OperationContract()>
    Sub Desconectar(ByVal codigo As String)

    ' ''' <summary>
    ' ''' Envia data e Hora para o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="dados">Dados de Data e Hora a ser enviado para o Equipamento.</param>
    <OperationContract()>
    Function EnviarDataHora(
        equipamentoCodigo As String,
        dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega Data e Hora do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="dados">Onde será setado os valores da Data e Hora do Equipamento.</param>
    <OperationContract()>
    Function ReceberDataHora(
        equipamentoCodigo As String,
        ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosDataHora
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Envia uma lista de funcionários para o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="listaEnvio">Lista dos funcionários a ser enviado para o Equipamento.</param>
    ' ''' <param name="listaErro">Lista das matrículas dos funcionários que não foram enviados.</param>
    <OperationContract()>
    Function EnviarListaFuncionarios(
        equipamentoCodigo As String,
        listaEnvio As Galnelia.Com8x.Comunicacao8x.sDadosUsuario(),
        ByRef listaErro As List(Of String)
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega representação em string de um comando de Status do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="consulta">Informação a ser carregada o valor</param>
    ' ''' <param name="status">Variável que conterá o valor da status carregada do Equipamento.</param>
    <OperationContract()>
    Function ReceberStatus(
        equipamentoCodigo As String,
        consulta As Galnelia.Com8x.Comunicacao8x.TipoStatus,
        ByRef status As String
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega as Batidas registradas no Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="Registros">Lista dos registros carregados.</param>
    <OperationContract()>
    Function ReceberRegistros(
        equipamentoCodigo As String,
        QuantReceber As Integer,
        valor As Integer,
        tipo As Galnelia.Com8x.Comunicacao8x.TipoRecebimento,
        SomenteRegistrosPonto As Boolean,
        ByRef Registros As String,
        ByRef Fim As Boolean
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Envia os dados do Empregador para o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="dados">Dados dos Empregadores.</param>
    <OperationContract()>
    Function EnviarEmpregador(
        equipamentoCodigo As String,
        ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosEmpregador
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega Lista das Digitais registradas no Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="lista">Onde será setado os valores da Lista de Digitais do Equipamento.</param>
    ' ''' <param name="quantidadeDePacotesPorVez">Quantidade de pacotes que será carregado por vez.</param>
    <OperationContract()>
    Function ReceberListaDigitais(
        equipamentoCodigo As String,
        ByRef lista As String(),
        Optional quantidadeDePacotesPorVez As Integer = 0
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Envia uma Lista de Digitais para o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="lista">Lista de Digitais.</param>
    <OperationContract()>
    Function EnviaDigitais(equipamentoCodigo As String, lista As String()) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega Digitais do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="lista">Lista de Digitais a ser carregado no Equipamento.</param>
    <OperationContract()>
    Function RecebeDigitais(
        equipamentoCodigo As String,
        lista As String()
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Apaga o Digitais do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="ArrayDigitais">Lista de Digitas a ser apagado.</param>
    <OperationContract()>
    Function ApagarDigitais(equipamentoCodigo As String, ArrayDigitais As String()) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Exclui um Usuário do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="usuario">Usuário a ser excluído do Equipamento.</param>
    <OperationContract()>
    Function ExcluirUsuario(
        equipamentoCodigo As String,
        usuario As Galnelia.Com8x.Comunicacao8x.DadosUsuarioHexa
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Envia configurações para o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="dados">Configurações a ser enviada para o Equipamento.</param>
    <OperationContract()>
    Function EnviaConfiguracoes(
       equipamentoCodigo As String,
       ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs
   ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Carrega configurações do Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    ' ''' <param name="dados">Onde será setado os valores de configurações do Equipamento.</param>
    <OperationContract()>
    Function RecebeConfiguracoes(
        equipamentoCodigo As String,
        ByRef dados As Galnelia.Com8x.Comunicacao8x.sDadosConfigs
    ) As Galnelia.Com8x.Comunicacao8x.ResultadoComunicacao

    ' ''' <summary>
    ' ''' Cancela a comunicação com o Equipamento.
    ' ''' </summary>
    ' ''' <param name="equipamentoCodigo">Código do Equipamento.</param>
    <OperationContract()>
    Sub CancelarComunicacao(
        equipamentoCodigo As String
    )

    ' ''' <summary>
    ' ''' Envia data e hora para um equipamento MadisDimep.
    ' ''' </summary>
    <OperationContract()>
    Function EnviarDataHoraMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Envia dados cadastrais da empresa para equipamentos Madis Dimep.
    ' ''' </summary>
    <OperationContract()>
    Function EnviarEmpresaMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Envia dados cadastrais dos funcionários para equipamentos MadisDimep.
    ' ''' </summary>
    <OperationContract()>
    Function EnviarFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Recebe os registros (batidas) do periférico.
    ' ''' </summary>
    <OperationContract()>
    Function ReceberRegistrosMadisDimep(ByVal equipamentoCodigo As Integer,
                                ByRef lista As List(Of Galnelia.WatchComm.Comunicacao.Batida)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Recebe as configurações do equipamento.
    ' ''' </summary>
    <OperationContract()>
    Function ReceberConfiguracoesMadisDimep(ByVal equipamentoCodigo As Integer,
                                ByRef config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Envia as configurações do equipamento para o periférico.
    ' ''' </summary>
    <OperationContract()>
    Function EnviarConfiguracoesMadisDimep(ByVal equipamentoCodigo As Integer,
                                ByVal config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Envia uma parte isolada das configurações para o periférico. 
    ' ''' </summary>
    <OperationContract()>
    Function EnviarConfiguracoesParciaisMadisDimep(ByVal equipamentoCodigo As Integer,
                                ByVal config As Galnelia.WatchComm.Comunicacao.Configuracoes) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Obtém o status do periférico.
    ' ''' </summary>
    <OperationContract()>
    Function ObterStatusMadisDimep(ByVal equipamentoCodigo As Integer,
                                ByRef status As Galnelia.WatchComm.Comunicacao.EstruturaStatus) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Informa a situação da bobina e CLP de um periférico Orion 6.
    ' ''' </summary>
    <OperationContract()>
    Function ObterStatusBobinaMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Reposiciona ponteiro do MRP segundo uma Data.
    ' ''' </summary>
    <OperationContract(Name:="ReposicionarPonteiroMRPPorData")>
    Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer, ByVal data As DateTime) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Reposiciona ponteiro do MRP segundo um NSR.
    ' ''' </summary>
    <OperationContract(Name:="ReposicionarPonteiroMRPPorNSR")>
    Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer, ByVal nsr As String) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Reposiciona ponteiro do MRP para apenas uma nova recepção.
    ' ''' </summary>
    <OperationContract(Name:="ReposicionarPonteiroMRP")>
    Function ReposicionarPonteiroMRPMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Obtém a lista completa das credencias dentro do periférico.
    ' ''' </summary>
    <OperationContract()>
    Function ObterCredenciaisMadisDimep(ByVal equipamentoCodigo As Integer, ByRef credenciais As List(Of Galnelia.WatchComm.Comunicacao.Credencial)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Apaga a base de funcionários que estão cadastrados em um equipamento MadisDimep (credencias).
    ' ''' </summary>
    <OperationContract(Name:="ApagarFuncionariosLista")>
    Function ApagarCadastroDeFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer, ByVal credenciais As List(Of Galnelia.WatchComm.Comunicacao.Credencial)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Apaga os dados cadastrais dos funcionários dentro do periférico. Os 'PINS'.
    ' ''' </summary>
    <OperationContract()>
    Function ApagarCadastroDeFuncionariosMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao


    ' ''' <summary>
    ' ''' Carrega os registros cadastrados das digitais.
    ' ''' </summary>
    <OperationContract()>
    Function ListarBiometriasMadisDimep(ByVal equipamentoCodigo As Integer, ByRef listaBiometrias As List(Of Galnelia.WatchComm.Comunicacao.Biometria)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Envia as digitais para o equipamento.
    ' ''' </summary>
    <OperationContract()>
    Function EnviarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer, ByRef listaBiometrias As List(Of Galnelia.WatchComm.Comunicacao.Biometria)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Apaga as digitais conforme a lista informada. Se a lista for nula/ f(x) nula todas as biometrias serão removidas.
    ' ''' </summary>
    <OperationContract(Name:="ApagarDigitaisLista")>
    Function ApagarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer, ByVal lista As IEnumerable(Of String)) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Apaga todas as digitais.
    ' ''' </summary>
    <OperationContract()>
    Function ApagarDigitaisMadisDimep(ByVal equipamentoCodigo As Integer) As Galnelia.WatchComm.Comunicacao.RetornoComunicacao

    ' ''' <summary>
    ' ''' Cancela a recepção que está sendo realizada pela conexão provida do ID de um periféride do modelo MadisDimep.
    ' ''' </summary>
    <OperationContract()>
    Sub CancelarComunicacaoMadisDimep(ByVal equipamentoCodigo As Integer)

End Interface
