' Reads and writes fingerprint rows in the funcionarios_digitais table through BancoDeDados,
' mapping each row to stDigital. Every operation opens its own BancoDeDados, builds its SQL or
' field list, and rethrows any exception unchanged to the caller. Insert rejects a second template
' for the same finger of the same employee and then sets the new row's id by reading the highest
' id back with RetornaID. Update and delete first learn whether the id exists and report
' RegistroNaoEncontrado otherwise.
Imports Galnelia.DBA

Public Class PrimeAcessoDigitais

    ''' <summary>
    ''' No explicit values, so members count from 0: MinimoDireito is 0 and MinimoEsquerdo is 9. The
    ''' dedo column stores these numbers through CByte, so PolegarEsquerdo is written as 5.
    ''' </summary>
    Public Enum TiposDeDedos As Integer
        MinimoDireito
        AnelarDireito
        MedioDireito
        IndicadorDireito
        PolegarDireito
        PolegarEsquerdo
        IndicacorEsquerdo
        MedioEsquerdo
        AnelarEsquerdo
        MinimoEsquerdo
    End Enum

    Public Structure stDigital
        Public ID As Integer
        Public FuncionarioID As Integer
        Public Template() As Byte
        Public Dedo As TiposDeDedos
        Public Master As Boolean
    End Structure

    Public Enum ResultadoGravacaoDigital As Byte
        OK = 0
        DigitalJaExiste = 1
        TemplateCodigoCaracsInvalidos = 2
        RegistroNaoEncontrado = 3
    End Enum


    ''' <summary>
    ''' Returns True and fills DadosDigital from the first matching row, or False with DadosDigital
    ''' left as passed. The row count is used as a Boolean, so any non-zero count means found.
    ''' </summary>
    Public Function LocalizarDigital(ByVal DigitalID As Integer, ByRef DadosDigital As stDigital) As Boolean

        Try

            Dim Banco As New BancoDeDados()
            Dim Tabela = Banco.RetornaConexao.RetornaTabela("SELECT * FROM funcionarios_digitais WHERE ID = " & DigitalID, 0)
            If Tabela.Rows.Count Then

                LoadData(Tabela.Rows(0), DadosDigital)
                LocalizarDigital = True

                Tabela.Dispose()

            Else

                LocalizarDigital = False

            End If

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Copies one row into the structure. A null funcionario_id leaves FuncionarioID at whatever
    ''' value the caller's structure already held; the other columns are converted directly, so a
    ''' null in them makes the assignment fail.
    ''' </summary>
    Private Sub LoadData(ByRef linha As DataRow, ByRef Data As stDigital)

        With linha

            Data.ID = .Item("id")
            If IsDBNull(.Item("funcionario_id")) = False Then Data.FuncionarioID = .Item("funcionario_id")
            Data.Template = .Item("template")
            Data.Dedo = .Item("dedo")
            Data.Master = .Item("master")

        End With

    End Sub

    Public Function IncluirDigital(ByRef DadosDigital As stDigital) As ResultadoGravacaoDigital

        Try

            Dim Banco As New BancoDeDados()

            With Banco.RetornaConexao

                ' The duplicate test looks only at the finger and employee pair, not at the
                ' template bytes.
                If .TemRegistros("SELECT ID FROM funcionarios_digitais WHERE dedo = " & CByte(DadosDigital.Dedo) & " and funcionario_id = " & DadosDigital.FuncionarioID, 0) Then

                    Return ResultadoGravacaoDigital.DigitalJaExiste

                End If

                .Inicia_Insert("funcionarios_digitais")
                ' A FuncionarioID of 0 converts to False, so the column is left out of the insert.
                If DadosDigital.FuncionarioID Then .Insere_Campo("funcionario_id", DadosDigital.FuncionarioID, TiposCampos.Int)
                .Insere_Campo("template_codigo", DBNull.Value, TiposCampos.Texto)
                .Insere_Campo("template", DadosDigital.Template, TiposCampos.Blob)
                .Insere_Campo("dedo", CByte(DadosDigital.Dedo), TiposCampos.Int)
                .Insere_Campo("master", DadosDigital.Master, TiposCampos.Boolean)
                .Atualiza()

                ' Written through ByRef so the caller's structure receives the id, taken as the
                ' highest id in the table right after the insert.
                DadosDigital.ID = RetornaID()

                Return ResultadoGravacaoDigital.OK

            End With

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns the largest id in funcionarios_digitais, or 0 when the table is empty, by sorting
    ''' ids in descending order and taking the first row's first column.
    ''' </summary>
    Public Function RetornaID() As Integer

        Try

            Dim Retorno As Integer = 0
            Dim Banco As New BancoDeDados()
            Dim Tabela = Banco.RetornaConexao.RetornaTabela("select id from funcionarios_digitais order by id desc", 1)
            If Tabela.Rows.Count Then Retorno = Tabela.Rows(0).Item(0)

            Tabela.Dispose()

            Return Retorno

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' DadosDigital is ByVal here, so the caller's copy is untouched. Unlike IncluirDigital, there
    ''' is no check for another row with the same finger and employee.
    ''' </summary>
    Public Function AlterarDigital(DigitalID As Integer, DadosDigital As stDigital) As ResultadoGravacaoDigital

        Try

            Dim Banco As New BancoDeDados()

            With Banco.RetornaConexao

                If .TemRegistros("SELECT ID FROM funcionarios_digitais WHERE ID = " & DigitalID, 0) = False Then

                    Return ResultadoGravacaoDigital.RegistroNaoEncontrado

                End If

                .Inicia_Update("funcionarios_digitais")
                ' An employee id of 0 is written as a database null.
                If DadosDigital.FuncionarioID = 0 Then
                    .Insere_Campo("funcionario_id", DBNull.Value, TiposCampos.Int)
                Else
                    .Insere_Campo("funcionario_id", DadosDigital.FuncionarioID, TiposCampos.Int)
                End If
                .Insere_Campo("template_codigo", DBNull.Value, TiposCampos.Texto)
                .Insere_Campo("template", DadosDigital.Template, TiposCampos.Blob)
                .Insere_Campo("dedo", CByte(DadosDigital.Dedo), TiposCampos.Int)
                .Insere_Campo("master", DadosDigital.Master, TiposCampos.Boolean)
                .Insere_Where("id", DigitalID, TiposCampos.Int, "=")
                .Atualiza()

                Return ResultadoGravacaoDigital.OK

            End With

        Catch ex As Exception

            Throw

        End Try

    End Function

    Public Enum ResultadoExclusaoDigital As Byte
        OK = 0
        RegistroNaoEncontrado = 1
    End Enum
    Public Function ExcluirDigital(ByVal DigitalID As Integer) As ResultadoExclusaoDigital

        Try

            Dim Banco As New BancoDeDados()

            With Banco.RetornaConexao

                .Inicia_Delete("funcionarios_digitais")
                .Insere_Where("id", DigitalID, TiposCampos.Int, "=")
                ' A result of 0 from Atualiza is taken to mean no row had this id; any other value
                ' reports OK.
                If .Atualiza() = 0 Then Return ResultadoExclusaoDigital.RegistroNaoEncontrado

            End With

            Return ResultadoExclusaoDigital.OK

        Catch ex As Exception

            Throw

        End Try

    End Function

End Class
