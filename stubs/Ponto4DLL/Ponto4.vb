' Stand-in for the Ponto4DLL time-and-attendance library: access decisions, punch import and denied
' accesses, working on the product's database psec.dat (through Galnelia.DBA).
Imports Galnelia.DBA

Public Enum TipoCampoImportacao
    cimCodigoFuncionario
    cimPIS
End Enum

''' <summary>The database of the product folder given to clsP4_PRINCIPAL.CaminhoAplicacao.</summary>
Friend Module Banco
    Friend Caminho As String = ""

    Friend Function Conexao() As IDBConnection
        Return New clsACCESS("Data Source=" & Caminho.Replace("\"c, IO.Path.DirectorySeparatorChar) & "psec.dat;")
    End Function

    ''' <summary>Id of the employee with this identifier (or PIS), or -1.</summary>
    Friend Function FuncionarioId(ByVal conn As IDBConnection, ByVal identificador As String, ByVal tipo As TipoCampoImportacao) As Integer
        conn.PreparaSelectComando("select id from funcionarios where " & If(tipo = TipoCampoImportacao.cimPIS, "cast(pis as integer) = cast(@v as integer)", "ltrim(n_identificador, '0') = ltrim(@v, '0')"))
        conn.Insere_Parametro("@v", identificador.Trim(), TiposCampos.Texto)
        Using dt As DataTable = conn.RetornaSelectComando()
            Return If(dt.Rows.Count > 0, CInt(dt.Rows(0)(0)), -1)
        End Using
    End Function

    Friend Function Linha(ByVal texto As String) As String
        Return If(texto, "").PadRight(16).Substring(0, 16)
    End Function
End Module

Public Class clsP4_PRINCIPAL

    Public Property CaminhoAplicacao As String
        Get
            Return Banco.Caminho
        End Get
        Set(ByVal value As String)
            Banco.Caminho = value
        End Set
    End Property

    ''' <summary>Opens the database and checks it answers; throws when it is missing.</summary>
    Public Function Inicializar(ByVal verificarBanco As Boolean) As Boolean
        Dim conn As IDBConnection = Conexao()
        Return Not verificarBanco OrElse conn.RetornaTabela("select count(*) from configs", 0).Rows.Count = 1
    End Function

    ''' <summary>Allows an employee found by identifier; mensagem is the 32-character display text (two lines of 16).</summary>
    Public Function ConsultaAcessoFuncionario(ByVal matricula As String, ByVal saida As Boolean, ByVal master As Boolean, ByVal equipamentoId As Integer,
                                              ByVal funcao As Byte, ByVal teclado As Boolean, ByRef mensagem As String, ByVal dataHora As Date) As Boolean
        Try
            Dim conn As IDBConnection = Conexao()
            Dim id As Integer = FuncionarioId(conn, matricula, TipoCampoImportacao.cimCodigoFuncionario)
            If id < 0 Then
                mensagem = Linha(matricula.Trim()) & Linha("Nao cadastrado")
                Return False
            End If
            conn.PreparaSelectComando("select nome from funcionarios where id = @id")
            conn.Insere_Parametro("@id", id, TiposCampos.Int)
            Dim nome As String = conn.RetornaSelectComando().Rows(0)(0).ToString()
            mensagem = Linha(nome) & Linha(If(saida, "Saida liberada", "Entrada liberada"))
            Return True
        Catch ex As Exception
            mensagem = " Falha processo    do servidor  "
            Return False
        End Try
    End Function

    ''' <summary>"" when the database answers again, else the error.</summary>
    Public Function ReconectarBancoDeDados() As String
        Try
            Inicializar(True)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class

''' <summary>Buffer of punches; ImportaBatidas stores those of known employees and keeps the rest as rejected.</summary>
Public Class clsREGS_OFFLINE

    Private ReadOnly _registros As New List(Of Object())
    Private ReadOnly _rejeitados As New List(Of String)

    Public Sub IncluirRegistro(ByVal data As Date, ByVal hora As String, ByVal cracha As String, ByVal equipamentoId As Integer, ByVal saida As Boolean,
                               ByVal funcao As String, ByVal nsr As String, ByVal tipo As TipoCampoImportacao, ByVal funcionarioId As Integer,
                               ByVal extra1 As Object, ByVal extra2 As Object, ByVal extra3 As Object)
        _registros.Add(New Object() {data.Date, hora, cracha, equipamentoId, saida, funcao, nsr, tipo, funcionarioId})
    End Sub

    ''' <summary>Stores the buffered punches; with ignorarRepetidas a punch already stored (same employee, day, time and equipment) is skipped.</summary>
    Public Sub ImportaBatidas(ByVal ignorarRepetidas As Boolean)
        Dim conn As IDBConnection = Conexao()
        For Each r In _registros
            Dim id As Integer = If(CInt(r(8)) > 0, CInt(r(8)), FuncionarioId(conn, CStr(r(2)), CType(r(7), TipoCampoImportacao)))
            If id < 0 Then
                _rejeitados.Add(String.Join(";", CDate(r(0)).ToString("dd/MM/yyyy"), r(1), CStr(r(2)).Trim(), r(3), r(5)))
                Continue For
            End If
            If ignorarRepetidas Then
                conn.PreparaSelectComando("select id from batidas where funcionario_id = @f and data = @d and hora = @h and equipamento_id = @e")
                conn.Insere_Parametro("@f", id, TiposCampos.Int)
                conn.Insere_Parametro("@d", r(0), TiposCampos.Data)
                conn.Insere_Parametro("@h", r(1), TiposCampos.Texto)
                conn.Insere_Parametro("@e", r(3), TiposCampos.Int)
                If conn.RetornaSelectComando().Rows.Count > 0 Then Continue For
            End If
            conn.Inicia_Insert("batidas")
            conn.Insere_Campo("funcionario_id", id, TiposCampos.Int)
            conn.Insere_Campo("data", r(0), TiposCampos.Data)
            conn.Insere_Campo("hora", r(1), TiposCampos.Texto)
            conn.Insere_Campo("equipamento_id", r(3), TiposCampos.Int)
            conn.Insere_Campo("saida", r(4), TiposCampos.Boolean)
            conn.Insere_Campo("funcao", r(5), TiposCampos.Texto)
            conn.Insere_Campo("nsr", r(6), TiposCampos.Texto)
            conn.Atualiza()
        Next
        _registros.Clear()
    End Sub

    Public ReadOnly Property TotalRejeitados As Integer
        Get
            Return _rejeitados.Count
        End Get
    End Property

    ''' <summary>"data;hora;identificador;equipamento;funcao".</summary>
    Public ReadOnly Property Rejeitado(ByVal indice As Integer) As String
        Get
            Return _rejeitados(indice)
        End Get
    End Property

End Class

''' <summary>Denied accesses kept until SalvarAcessos stores them.</summary>
Public Class AcessosNegados

    Private ReadOnly _acessos As New List(Of Object())

    Public Sub InserirAcesso(ByVal matricula As String, ByVal data As Date, ByVal hora As String, ByVal mensagem As String, ByVal equipamentoId As Integer, ByVal saida As Boolean)
        SyncLock _acessos
            _acessos.Add(New Object() {matricula, data.Date, hora, mensagem, equipamentoId, saida})
        End SyncLock
    End Sub

    ''' <summary>Stores the denied accesses; when the database fails, those not yet stored stay for the next call and nothing is raised.</summary>
    Public Sub SalvarAcessos()
        SyncLock _acessos
            Try
                Dim conn As IDBConnection = Conexao()
                Do While _acessos.Count > 0
                    Dim a As Object() = _acessos(0)
                    conn.Inicia_Insert("acessos_negados")
                    conn.Insere_Campo("n_identificador", CStr(a(0)).Trim(), TiposCampos.Texto)
                    conn.Insere_Campo("data", a(1), TiposCampos.Data)
                    conn.Insere_Campo("hora", a(2), TiposCampos.Texto)
                    conn.Insere_Campo("mensagem", CStr(a(3)).Trim(), TiposCampos.Texto)
                    conn.Insere_Campo("equipamento_id", a(4), TiposCampos.Int)
                    conn.Insere_Campo("saida", a(5), TiposCampos.Boolean)
                    conn.Atualiza()
                    _acessos.RemoveAt(0)
                Loop
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

End Class

''' <summary>What the server needs to know of an equipment model: whether it keeps a link and reports events online.</summary>
Public Class clsEQUIPAMENTO

    Public modelo As Integer
    Private _versao As Short, _comunicacao As Integer

    Public Sub InformaModelo(ByVal tipo As Integer)
        modelo = tipo
    End Sub

    Public Sub InformaVersao(ByVal versao As Short)
        _versao = versao
    End Sub

    Public Sub InformaComunicacao(ByVal tipoComunicacao As Integer)
        _comunicacao = tipoComunicacao
    End Sub

    ''' <summary>GPRS terminals (communication type 4) are kept in sync.</summary>
    Public ReadOnly Property ManterSincronizado As Boolean
        Get
            Return _comunicacao = 4
        End Get
    End Property

    ''' <summary>Models served online: Henry 7x (1 with epron 7, 3, 15), Topdata Inner (10), Henry 8x (18, 19, 26), scanner (25), others (100 on).</summary>
    Public ReadOnly Property ReportarEventosOnline As Boolean
        Get
            Select Case modelo
                Case 1 : Return _versao = 7
                Case 3, 10, 15, 18, 19, 25, 26 : Return True
                Case Else : Return modelo >= 100
            End Select
        End Get
    End Property

End Class
