' Stand-in for Galnelia.WatchComm.Comunicacao: the commands to a Dimep or Madis Rodbel clock and the types that cross WCF.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports System.Data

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

    Private ReadOnly m_geral As Geral
    Private ReadOnly m_caminho As String
    Private ReadOnly m_watchComm As org.cesar.dmplight.watchComm.impl.WatchComm

    ''' <summary>caminho: the clock's settings folder (Dimep\ or Madis\ in the product folder, which holds psec.dat).</summary>
    Public Sub New(ByVal numero As Integer, ByVal caminho As String, ByVal ip As String)
        m_geral = New Geral(numero, caminho)
        m_caminho = caminho
        m_watchComm = New org.cesar.dmplight.watchComm.impl.WatchComm(New org.cesar.dmplight.watchComm.Relogio(caminho, ip, m_geral.ObterPorta))
    End Sub

    Private ReadOnly Property Relogio As org.cesar.dmplight.watchComm.Relogio
        Get
            Return m_watchComm.Relogio
        End Get
    End Property

    ''' <summary>Runs a command on the clock's memory: its text becomes Mensagem, an exception becomes Erro/MensagemErro.</summary>
    Private Function Executar(ByVal comando As Func(Of String)) As RetornoComunicacao
        Dim retorno As New RetornoComunicacao
        SyncLock Relogio
            Try
                retorno.Mensagem = comando()
            Catch ex As Exception
                retorno.Erro = True
                retorno.MensagemErro = ex.Message
            Finally
                Relogio.Salvar()
            End Try
        End SyncLock
        Return retorno
    End Function

    ''' <summary>Rows of the product's database (psec.dat beside the settings folder).</summary>
    Private Function Consultar(ByVal sql As String) As DataTable
        Dim pasta As String = m_caminho.Replace("\"c, IO.Path.DirectorySeparatorChar).TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim banco As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(pasta), "psec.dat"))
        Return New Galnelia.DBA.clsACCESS("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & banco & ";").RetornaTabela(sql)
    End Function

    Public Function InstanciarWatchComm() As org.cesar.dmplight.watchComm.impl.WatchComm
        Return m_watchComm
    End Function

    Public Function EnviarDataHora() As RetornoComunicacao
        Return Executar(Function()
                            Relogio.AjusteSegundos = 0
                            Return "Data e hora enviadas: " & Relogio.DataHora.ToString("dd/MM/yyyy HH:mm:ss")
                        End Function)
    End Function

    Public Function EnviarEmpresa() As RetornoComunicacao
        Return Executar(Function()
                            Dim dt As DataTable = Consultar("select razao_social, local, documento, cei, tipo from empresas order by id")
                            If dt.Rows.Count = 0 Then Throw New Exception("Nenhuma empresa cadastrada")
                            Relogio.Empresa = String.Join(ControlChars.Tab, dt.Rows(0).ItemArray.Select(Function(v) v.ToString))
                            Return "Empresa enviada: " & dt.Rows(0)(0).ToString
                        End Function)
    End Function

    Public Function EnviarFuncionarios() As RetornoComunicacao
        Return Executar(Function()
                            Dim dt As DataTable = Consultar("select pis, nome, n_identificador from funcionarios where pis <> '' order by id")
                            For Each dr As DataRow In dt.Rows
                                Relogio.Funcionarios(dr(0).ToString.Trim) = dr(1).ToString & ControlChars.Tab & dr(2).ToString
                            Next
                            Return dt.Rows.Count & " funcionários enviados"
                        End Function)
    End Function

    ''' <summary>Every punch from the MRP pointer on; the pointer then passes them.</summary>
    Public Function ReceberRegistros(ByRef lista As List(Of Batida)) As RetornoComunicacao
        Dim batidas As New List(Of Batida)
        ReceberRegistros = Executar(Function()
                                        For Each r In Relogio.Registros().Skip(Relogio.Ponteiro - 1)
                                            batidas.Add(New Batida With {.NSR = r.NSR, .DataHora = r.DateTimeMarkingPoint, .Pis = r.Pis})
                                            Relogio.Ponteiro = CInt(r.NSR) + 1
                                        Next
                                        Return batidas.Count & " registros recebidos"
                                    End Function)
        lista = batidas
    End Function

    ''' <summary>Stores the settings that are not Nothing and keeps the others.</summary>
    Public Function EnviarConfiguracoesParciais(ByVal config As Configuracoes) As RetornoComunicacao
        Return Executar(Function()
                            For Each campo In GetType(Configuracoes).GetFields()
                                Dim valor As Object = campo.GetValue(config)
                                If valor IsNot Nothing Then Relogio.Configuracoes(campo.Name) = Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture)
                            Next
                            Return Relogio.Configuracoes.Count & " configurações no relógio"
                        End Function)
    End Function

    ''' <summary>Replaces all the settings: a setting left Nothing is erased.</summary>
    Public Function EnviarConfiguracoes(ByVal config As Configuracoes) As RetornoComunicacao
        SyncLock Relogio
            Relogio.Configuracoes.Clear()
            Return EnviarConfiguracoesParciais(config)
        End SyncLock
    End Function

    ''' <summary>Fills config with the clock's settings (Nothing for a setting it does not hold).</summary>
    Public Function ReceberConfiguracoes(ByVal config As Configuracoes) As RetornoComunicacao
        Return Executar(Function()
                            For Each campo In GetType(Configuracoes).GetFields()
                                Dim tipo As Type = If(Nullable.GetUnderlyingType(campo.FieldType), campo.FieldType)
                                campo.SetValue(config, If(Relogio.Configuracoes.ContainsKey(campo.Name), Convert.ChangeType(Relogio.Configuracoes(campo.Name), tipo, Globalization.CultureInfo.InvariantCulture), Nothing))
                            Next
                            Return Relogio.Configuracoes.Count & " configurações recebidas"
                        End Function)
    End Function

    Public Function ObterStatus(ByRef status As EstruturaStatus) As RetornoComunicacao
        Dim estado As New EstruturaStatus
        ObterStatus = Executar(Function()
                                   estado.DataHora = Relogio.DataHora
                                   estado.VersaoFirmware = m_geral.ObterVersaoFirmware(0)
                                   estado.Empresa = Relogio.Empresa.Split(ControlChars.Tab)(0)
                                   estado.TotalFuncionarios = Relogio.Funcionarios.Count
                                   estado.TotalDigitais = Relogio.Digitais.Count
                                   estado.TotalRegistros = Relogio.Registros().Count
                                   estado.UltimoNSR = estado.TotalRegistros
                                   estado.PonteiroMRP = Relogio.Ponteiro
                                   Return ""
                               End Function)
        status = estado
    End Function

    ''' <summary>Erro when the roll is out of paper, else the receipts it can still print.</summary>
    Public Function ObterStatusBobina() As RetornoComunicacao
        Return Executar(Function()
                            Relogio.Registros()
                            If Relogio.Papel <= 0 Then Throw New Exception("Bobina sem papel")
                            Return "Bobina com papel para " & Relogio.Papel & " comprovantes"
                        End Function)
    End Function

    ''' <summary>Points the MRP at the first punch at or after data.</summary>
    Public Function ReposicionarPonteiroMRP(ByVal data As Date) As RetornoComunicacao
        Return Executar(Function()
                            Dim r = Relogio.Registros().FirstOrDefault(Function(x) x.DateTimeMarkingPoint >= data)
                            If r Is Nothing Then Throw New Exception("Nenhum registro a partir de " & data.ToString("dd/MM/yyyy HH:mm"))
                            Relogio.Ponteiro = CInt(r.NSR)
                            Return "Ponteiro do MRP no NSR " & r.NSR
                        End Function)
    End Function

    Public Function ReposicionarPonteiroMRP(ByVal nsr As String) As RetornoComunicacao
        Return Executar(Function()
                            Dim numero As Integer
                            If Not Integer.TryParse(nsr, numero) OrElse numero < 1 OrElse numero > Relogio.Registros().Count Then Throw New Exception("NSR " & nsr & " não existe no relógio")
                            Relogio.Ponteiro = numero
                            Return "Ponteiro do MRP no NSR " & numero
                        End Function)
    End Function

    ''' <summary>Back to the first punch, so that all are received again.</summary>
    Public Function ReposicionarPonteiroMRP() As RetornoComunicacao
        Return Executar(Function()
                            Relogio.Ponteiro = 1
                            Return "Ponteiro do MRP no NSR 1"
                        End Function)
    End Function

    Public Function ObterCredenciais(ByRef lista As List(Of Credencial)) As RetornoComunicacao
        Dim credenciais As New List(Of Credencial)
        ObterCredenciais = Executar(Function()
                                        For Each f In Relogio.Funcionarios
                                            Dim v() As String = f.Value.Split(ControlChars.Tab)
                                            credenciais.Add(New Credencial With {.Pis = f.Key, .Nome = v(0), .Cracha = v(1)})
                                        Next
                                        Return credenciais.Count & " credenciais"
                                    End Function)
        lista = credenciais
    End Function

    ''' <summary>Erases those employees (by PIS) and their fingerprints.</summary>
    Public Function ApagarCadastroDeFuncionarios(ByVal credenciais As List(Of Credencial)) As RetornoComunicacao
        Return Executar(Function()
                            Dim apagados As Integer = credenciais.Where(Function(c) Relogio.Funcionarios.Remove(c.Pis)).Count
                            Relogio.Digitais.RemoveAll(Function(d) Not Relogio.Funcionarios.ContainsKey(d.Key))
                            Return apagados & " funcionários apagados"
                        End Function)
    End Function

    Public Function ApagarCadastroDeFuncionarios() As RetornoComunicacao
        Return ApagarCadastroDeFuncionarios(Relogio.Funcionarios.Keys.Select(Function(p) New Credencial With {.Pis = p}).ToList)
    End Function

    Public Function ListarBiometrias(ByRef lista As List(Of Biometria)) As RetornoComunicacao
        Dim biometrias As New List(Of Biometria)
        ListarBiometrias = Executar(Function()
                                        biometrias.AddRange(Relogio.Digitais.Select(Function(d) New Biometria With {.Pis = d.Key, .Template = d.Value, .Enviada = True}))
                                        Return biometrias.Count & " digitais"
                                    End Function)
        lista = biometrias
    End Function

    ''' <summary>Stores each fingerprint whose PIS is registered in the clock (Enviada tells which); Erro names the others.</summary>
    Public Function EnviarDigitais(ByRef lista As List(Of Biometria)) As RetornoComunicacao
        Dim biometrias As List(Of Biometria) = lista
        Return Executar(Function()
                            For Each b In biometrias
                                Dim digital As New KeyValuePair(Of String, String)(b.Pis, b.Template)
                                b.Enviada = Relogio.Funcionarios.ContainsKey(b.Pis) AndAlso Not String.IsNullOrEmpty(b.Template)
                                If b.Enviada AndAlso Not Relogio.Digitais.Contains(digital) Then Relogio.Digitais.Add(digital)
                            Next
                            Dim recusadas = biometrias.Where(Function(b) Not b.Enviada).Select(Function(b) b.Pis).ToArray
                            If recusadas.Length > 0 Then Throw New Exception("Digitais não enviadas (PIS sem cadastro no relógio): " & String.Join(", ", recusadas))
                            Return biometrias.Count & " digitais enviadas"
                        End Function)
    End Function

    Public Function ApagarDigitais(ByVal lista As IEnumerable(Of String)) As RetornoComunicacao
        Return Executar(Function() Relogio.Digitais.RemoveAll(Function(d) lista Is Nothing OrElse lista.Contains(d.Key)) & " digitais apagadas")
    End Function

    Public Function ApagarDigitais() As RetornoComunicacao
        Return ApagarDigitais(Relogio.Digitais.Select(Function(d) d.Key).ToList)
    End Function

    ''' <summary>Drops the link to the clock; the server's polling opens it again.</summary>
    Public Sub CancelarComunicacao()
        m_watchComm.CloseConnection()
    End Sub
End Class
