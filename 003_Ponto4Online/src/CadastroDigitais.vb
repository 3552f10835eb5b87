Imports System.Text
Imports Galnelia.DBA
Imports Galnelia.Com8x
Public Class CadastroDigitais
	Implements Galnelia.Com8x.IDigitais8x

#Region " Definições "

    ''' <summary>
    ''' Finger codes stored in the dedo column, counting 0 to 9 from the right little finger to the
    ''' left little finger; the save methods write the value as a Byte.
    ''' </summary>
    Enum TiposDeDedos
		MinimoDireito = 0
		AnelarDireito = 1
		MedioDireito = 2
		IndicadorDireito = 3
		PolegarDireito = 4
		PolegarEsquerdo = 5
		IndicacorEsquerdo = 6
		MedioEsquerdo = 7
		AnelarEsquerdo = 8
		MinimoEsquerdo = 9
	End Enum

	''' <summary>
	''' Outcome of IncluirDigital and AlterarDigital; OK is 0, so a newly declared variable of this
	''' type already reads as OK.
	''' </summary>
	Enum ResultadoGravacaoDigital As Byte
		OK = 0
		DigitalJaExiste = 1
		TemplateCodigoCaracsInvalidos = 2
		RegistroNaoEncontrado = 3
    End Enum
    Enum ResultadoExclusaoDigital As Byte
        OK = 0
        RegistroNaoEncontrado = 1
    End Enum

    ''' <summary>
    ''' Biometric type codes as stored in tipo_biometria; ConverterTipoBiometriaEquipamentoSistema
    ''' maps device codes 1 to 4 onto 6, &amp;H12, &amp;H13 and &amp;H14, and anything else onto 0.
    ''' </summary>
    Enum TiposBiometrias As Byte
		Henry7x = &H0
		PrimmeArgos = &H6
		Lumidgm = &H12
		B1000 = &H13
		FPC2020 = &H14
	End Enum

	''' <summary>
	''' One row of funcionarios_digitais; FuncionarioID 0 means no employee, and the save methods
	''' either leave the column out or write NULL for it.
	''' </summary>
	Structure stDigital
		Public ID As Integer
		Public FuncionarioID As Integer
		Public Template As Byte()
		Public Dedo As CadastroDigitais.TiposDeDedos
        Public Master As Boolean
        Public TipoBiometria As TiposBiometrias
	End Structure

#End Region
    ''' <summary>
    ''' Loads the row with the given id into DadosDigital and returns True, or returns False and
    ''' leaves DadosDigital untouched when no row matches.
    ''' </summary>
    Public Function LocalizarDigital(DigitalID As Integer, ByRef DadosDigital As CadastroDigitais.stDigital) As Boolean
        Try
            Dim MeuBanco As Dados = New Dados
            Dim Conn As IDBConnection = MeuBanco.RetornaConexao(Online.CaminhoAplicacao)

            Dim Tabela As DataTable
            Tabela = Conn.RetornaTabela("SELECT * FROM funcionarios_digitais WHERE ID = " & DigitalID, 0)

            Dim Encontrou As Boolean
            If (Tabela.Rows.Count <> 0) Then
                Dim Dr As DataRow
                Dr = Tabela.Rows(0)
                LoadData(Dr, DadosDigital)
                Encontrou = True
                Tabela.Dispose()
            Else
                Encontrou = False
            End If
            Return Encontrou
        Catch x As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Types 0 and 6 form one family: templates of either type, and rows whose type is NULL, are
    ''' treated as matching in the lookups, duplicate check and delete in this class.
    ''' </summary>
    Private Function EhBiometriaSuprema(biometria As Byte) As Boolean
        Return (biometria = 6 OrElse biometria = 0)
    End Function
    ''' <summary>
    ''' Gives the other member of the 0/6 family: 6 yields 0 and any other input yields 6, so the
    ''' result only means something after EhBiometriaSuprema returned True.
    ''' </summary>
    Private Function RetornaFiltro8x7x(biometria As Byte) As Byte
        Return If(biometria = 6, CByte(0), CByte(6))
    End Function

    ''' <summary>
    ''' Copies the columns into the structure; when funcionario_id or tipo_biometria is NULL the
    ''' field keeps whatever value the caller passed in, so callers should start from a fresh
    ''' structure.
    ''' </summary>
    Private Sub LoadData(ByRef linha As DataRow, ByRef dadosDigital As CadastroDigitais.stDigital)
        With linha
            dadosDigital.ID = .Item("id")
            If Not IsDBNull(.Item("funcionario_id")) Then dadosDigital.FuncionarioID = .Item("funcionario_id")
            dadosDigital.Template = .Item("template")
            dadosDigital.Dedo = .Item("dedo")
            dadosDigital.Master = .Item("master")
            If Not IsDBNull(.Item("tipo_biometria")) Then
                dadosDigital.TipoBiometria = .Item("tipo_biometria")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Inserts a new template unless the employee already has one for the same finger in the same
    ''' biometric family, and on success writes the new id back into the caller's structure.
    ''' </summary>
    Public Function IncluirDigital(ByRef DadosDigital As CadastroDigitais.stDigital) As ResultadoGravacaoDigital
        Try
            Dim MeuBanco As Dados = New Dados
            Dim Conn As IDBConnection = MeuBanco.RetornaConexao(Online.CaminhoAplicacao)
            Dim sb As New System.Text.StringBuilder

            sb.Length = 0
  
            sb.Append(String.Format("SELECT ID FROM funcionarios_digitais WHERE dedo = {0}", CType(DadosDigital.Dedo, Byte).ToString))
            sb.Append(String.Format(" and funcionario_id = {0}", DadosDigital.FuncionarioID.ToString))
            ' For type 6 the filter becomes "and(tipo_biometria is null or tipo_biometria = 6 Or
            ' tipo_biometria = 0)", so an existing type 0 template blocks enrolling the same
            ' finger as type 6 and vice versa; other types match only themselves.
            If (EhBiometriaSuprema(DadosDigital.TipoBiometria)) Then
                sb.Append(" and(tipo_biometria is null or ")
                sb.Append(String.Format("tipo_biometria = {0} Or ", CByte(DadosDigital.TipoBiometria)))
                sb.Append(String.Format("tipo_biometria = {0})", RetornaFiltro8x7x(DadosDigital.TipoBiometria)))
            Else
                sb.Append(String.Format(" And tipo_biometria = {0}", CByte(DadosDigital.TipoBiometria)))
            End If

            If (Conn.TemRegistros(sb.ToString(), 0)) Then
                Return CadastroDigitais.ResultadoGravacaoDigital.DigitalJaExiste
            End If

            Conn.Inicia_Insert("funcionarios_digitais")
            ' With FuncionarioID 0 the column is left out, so the row is stored without an
            ' employee.
            If DadosDigital.FuncionarioID <> 0 Then Conn.Insere_Campo("funcionario_id", DadosDigital.FuncionarioID, TiposCampos.Int)
            Conn.Insere_Campo("template_codigo", DBNull.Value, TiposCampos.Texto)
            Conn.Insere_Campo("template", DadosDigital.Template, TiposCampos.Blob)
            Conn.Insere_Campo("tipo_biometria", CByte(DadosDigital.TipoBiometria), TiposCampos.Int)
            Conn.Insere_Campo("dedo", CByte(DadosDigital.Dedo), TiposCampos.Int)
            Conn.Insere_Campo("master", DadosDigital.Master, TiposCampos.Boolean)
            Conn.Atualiza()

            ' The id is read back with a separate query after the insert, so it is the highest id
            ' in the table at that moment.
            DadosDigital.ID = RetornaID()
            Return CadastroDigitais.ResultadoGravacaoDigital.OK
        Catch x As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the largest id in funcionarios_digitais by taking the first row of the descending
    ''' list, or 0 when the table is empty.
    ''' </summary>
    Public Function RetornaID() As Integer
        Try
            Dim IDRetornar As Integer = 0

            Dim MeuBanco As New Dados
            Dim Conn As IDBConnection = MeuBanco.RetornaConexao(Online.CaminhoAplicacao)

            Dim Tabela As DataTable
            Tabela = Conn.RetornaTabela("Select id from funcionarios_digitais order by id desc", 1)

            If (Tabela.Rows.Count <> 0) Then
                IDRetornar = Tabela.Rows(0).Item(0)
            End If

            Tabela.Dispose()

            Return IDRetornar
        Catch x As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Rewrites every column of the row identified by DigitalID; DadosDigital.ID plays no part.
    ''' </summary>
    Public Function AlterarDigital(DigitalID As Integer, DadosDigital As CadastroDigitais.stDigital) As ResultadoGravacaoDigital
        ' Starts at its default of 0, which is ResultadoGravacaoDigital.OK, so the update runs
        ' unless the existence check below changes the value.
        Dim Resultado As ResultadoGravacaoDigital
        Try
            Dim MeuBanco As Dados = New Dados
            Dim Conn As IDBConnection = MeuBanco.RetornaConexao(Online.CaminhoAplicacao)
            Dim sBuilder As New StringBuilder

            'verifica se o registro existe
            sBuilder.Append("Select ID FROM funcionarios_digitais WHERE ID = ")
            sBuilder.Append(DigitalID)
            If Not Conn.TemRegistros(sBuilder.ToString(), 0) Then
                Resultado = ResultadoGravacaoDigital.RegistroNaoEncontrado
            End If

            If (ResultadoGravacaoDigital.OK = Resultado) Then
                Conn.Inicia_Update("funcionarios_digitais")
                ' A template with no employee is stored as NULL instead of 0.
                If DadosDigital.FuncionarioID = 0 Then
                    Conn.Insere_Campo("funcionario_id", DBNull.Value, TiposCampos.Int)
                Else
                    Conn.Insere_Campo("funcionario_id", DadosDigital.FuncionarioID, TiposCampos.Int)
                End If
                Conn.Insere_Campo("template_codigo", DBNull.Value, TiposCampos.Texto)
                Conn.Insere_Campo("template", DadosDigital.Template, TiposCampos.Blob)
                Conn.Insere_Campo("tipo_biometria", CByte(DadosDigital.TipoBiometria), TiposCampos.Int)
                Conn.Insere_Campo("dedo", CByte(DadosDigital.Dedo), TiposCampos.Int)
                Conn.Insere_Campo("master", DadosDigital.Master, TiposCampos.Boolean)
                Conn.Insere_Where("id", DigitalID, TiposCampos.Int, "=")
                Conn.Atualiza()
                Resultado = ResultadoGravacaoDigital.OK
            End If

            Return Resultado
        Catch x As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes by id and reports RegistroNaoEncontrado when Atualiza returns 0, treating its result
    ''' as the number of affected rows.
    ''' </summary>
    Public Function ExcluirDigital(DigitalID As Integer) As ResultadoExclusaoDigital
        Try
            Dim MeuBanco As Dados = New Dados
            Dim Conn As IDBConnection = MeuBanco.RetornaConexao(Online.CaminhoAplicacao)
            Dim alteradas As Integer

            Conn.Inicia_Delete("funcionarios_digitais")
            Conn.Insere_Where("id", DigitalID, TiposCampos.Int, "=")
            alteradas = Conn.Atualiza()

            If (alteradas = 0) Then
                Return CadastroDigitais.ResultadoExclusaoDigital.RegistroNaoEncontrado
            End If

            Return CadastroDigitais.ResultadoExclusaoDigital.OK
        Catch x As Exception
            Throw
        End Try
    End Function

#Region "Metodos da Interface IDigitais"

    ''' <summary>
    ''' Removes an employee's templates of one biometric family; dedo 255 removes all fingers and
    ''' any other value removes only that finger. Nothing happens when the registration number
    ''' matches no employee.
    ''' </summary>
    Private Sub Galnelia_Com8x_IDigitais8x_ApagaDigital(ByVal matricula As String, ByVal dedo As Byte, ByVal tipoBiometria As Byte) Implements Galnelia.Com8x.IDigitais8x.ApagaDigital
        Dim meuBanco As Dados = New Dados
        Dim Conn As IDBConnection = meuBanco.RetornaConexao(Online.CaminhoAplicacao)
        Dim Tabela As DataTable
        ' The registration number is compared after stripping leading zeros and doubling single
        ' quotes, so "00012" looks up n_identificador '12'.
        Tabela = Conn.RetornaTabela(String.Format("Select id from funcionarios where n_identificador = '{0}'", Replace(TiraZerosEsquerda(matricula), "'", "''")), 0)
        If Tabela.Rows.Count = 0 Then Exit Sub
        Dim funcionarioId As Integer
        funcionarioId = Tabela.Rows(0)("id")
        Dim biometria As Byte
        ' The device sends its own type code, which is converted to the stored code before
        ' filtering.
        biometria = ConverterTipoBiometriaEquipamentoSistema(tipoBiometria)

        Dim str As New StringBuilder
        str.Append(String.Format("DELETE FROM funcionarios_digitais WHERE funcionario_id = {0}", funcionarioId))
        If dedo <> 255 Then str.Append(String.Format(" AND dedo = {0}", dedo))
        str.Append(String.Format(" AND (tipo_biometria = {0}", biometria))
        ' For the 0/6 family the clause widens to the partner type and to NULL rows, the same
        ' family rule as the duplicate check in IncluirDigital.
        If EhBiometriaSuprema(biometria) Then str.Append(String.Format(" OR tipo_biometria = {0} OR tipo_biometria IS NULL", RetornaFiltro8x7x(biometria)))
        str.Append(")")
        Conn.RetornaTabela(str.ToString(), 0)
    End Sub

    ''' <summary>
    ''' Inserts a template received from the device for the employee with the given registration
    ''' number and returns False when no employee matches; it does not check for duplicates and sets
    ''' neither master nor template_codigo.
    ''' </summary>
    Private Function Galnelia_Com8x_IDigitais8x_SalvaDigital(ByVal matricula As String, ByVal dedo As Byte, ByVal template As Byte(), ByVal tipoBiometria As Byte) As Boolean Implements Galnelia.Com8x.IDigitais8x.SalvaDigital
        Dim Conn As IDBConnection = New Dados().RetornaConexao(Online.CaminhoAplicacao)
        Dim funcionarioId As Integer = 0
        Dim Tabela As DataTable
        Tabela = Conn.RetornaTabela(String.Format("select id from funcionarios where n_identificador = '{0}'", Replace(TiraZerosEsquerda(matricula), "'", "''")), 0)
        If Tabela.Rows.Count > 0 Then
            funcionarioId = Tabela.Rows(0)("id")
        Else
            Return False
        End If

        Conn.Inicia_Insert("funcionarios_digitais")
        Conn.Insere_Campo("funcionario_id", funcionarioId, TiposCampos.Int)
        Conn.Insere_Campo("dedo", dedo, TiposCampos.Int)
        Conn.Insere_Campo("template", template, TiposCampos.Blob)
        Conn.Insere_Campo("tipo_biometria", ConverterTipoBiometriaEquipamentoSistema(tipoBiometria), TiposCampos.Int)
        Conn.Atualiza()
        Return True
    End Function

    ''' <summary>
    ''' Returns template and dedo for the employee's templates of one biometric family, ordered by
    ''' finger.
    ''' </summary>
    Private Function Galnelia_Com8x_IDigitais8x_RetornaDigitaisFuncionario(ByVal matricula As String, ByVal tipoBiometria As Byte) As DataTable Implements Galnelia.Com8x.IDigitais8x.RetornaDigitaisFuncionario
        Dim meuBanco As Dados = New Dados
        Dim Conn As IDBConnection = meuBanco.RetornaConexao(Online.CaminhoAplicacao)
        Dim Tabela As DataTable
        Dim Biometriasql As Byte = ConverterTipoBiometriaEquipamentoSistema(tipoBiometria)
        Dim funcionarioId As Integer = 0
        Tabela = Conn.RetornaTabela(String.Format("select id from funcionarios where n_identificador = '{0}'", Replace(TiraZerosEsquerda(matricula), "'", "''")), 0)
        ' When no employee matches, funcionarioId stays 0 and the query below looks for rows with
        ' funcionario_id = 0.
        If Tabela.Rows.Count > 0 Then
            funcionarioId = Tabela.Rows(0)("id")
        End If

        Dim str As New StringBuilder
        str.Append(String.Format("select template, dedo from funcionarios_digitais where funcionario_id = {0}", funcionarioId))

        If EhBiometriaSuprema(Biometriasql) Then
            str.Append(" and(tipo_biometria is null or ")
            str.Append(String.Format("tipo_biometria = {0} or tipo_biometria = {1}) order by dedo", Biometriasql, RetornaFiltro8x7x(Biometriasql)))
        Else
            str.Append(String.Format(" and tipo_biometria = {0} order by dedo", Biometriasql))
        End If

        Return Conn.RetornaTabela(str.ToString(), 0)
    End Function

#End Region

    ''' <summary>
    ''' Lists each visible employee who has templates of the given family, with the number of stored
    ''' fingers; an empty department list turns off the department filter.
    ''' </summary>
    Public Function RetornaDadosManutencaoDigitais(tipoBiometria As Byte, departamentosId As List(Of Integer)) As DataTable
        Dim str As New StringBuilder()
        Dim Conn As IDBConnection = New Dados().RetornaConexao(Online.CaminhoAplicacao)
        Dim biometriaSql As Byte = ConverterTipoBiometriaEquipamentoSistema(tipoBiometria)

        str.Append("select fd.funcionario_id, f.n_identificador, f.nome, fd.dedos ")
        str.Append("from (select funcionario_id, COUNT(dedo) as dedos from funcionarios_digitais ")
        If EhBiometriaSuprema(biometriaSql) Then
            str.Append("WHERE (tipo_biometria IS NULL OR ")
            str.Append(String.Format("tipo_biometria = {0} OR tipo_biometria = {1}", biometriaSql, RetornaFiltro8x7x(biometriaSql)))
        Else
            str.Append(String.Format("WHERE (tipo_biometria = {0} ", biometriaSql))
        End If
        ' This closing parenthesis ends the WHERE group opened in either branch above.
        str.Append(") group by funcionario_id) fd ")
        str.Append("inner join funcionarios f on f.id = fd.funcionario_id ")
        str.Append(String.Format("where invisivel = {0}", Conn.BooleanSQL(False)))

        If departamentosId.Count > 0 Then
            ' Departments 3 and 7 produce " AND departamento_id IN (3,7)".
            Dim departamentos As String = String.Join(",", departamentosId.Select(Function(x) x.ToString).ToArray())
            str.Append(String.Format(" AND departamento_id IN ({0})", departamentos))
        End If

        str.Append(" order by f.n_identificador")

        Return Conn.RetornaTabela(str.ToString(), 0)
    End Function


    ''' <summary>
    ''' Maps the device's type code (1 to 4) to the stored code; any other code, including 0, gives
    ''' 0.
    ''' </summary>
    Public Function ConverterTipoBiometriaEquipamentoSistema(ByVal tipoBiometria As Byte) As Byte
        Select Case tipoBiometria
            Case 1
                Return 6
            Case 2
                Return 18
            Case 3
                Return 19
            Case 4
                Return 20
            Case Else
                Return 0
        End Select
    End Function

    ' Copia de modPRINCIPAL.TiraZerosEsquerda (parte 001).
    Private Function TiraZerosEsquerda(ByVal texto As String) As String
        ' Trims the text and returns it from the first non-zero character: " 0045 " gives "45",
        ' "000" gives "" and Nothing gives "".
        Dim res As String = ""
        If texto IsNot Nothing Then
            texto = texto.Trim()
            For i As Integer = 0 To texto.Length - 1
                If texto.Chars(i) <> "0"c Then
                    res = texto.Substring(i)
                    Exit For
                End If
            Next
        End If
        Return res
    End Function
End Class
