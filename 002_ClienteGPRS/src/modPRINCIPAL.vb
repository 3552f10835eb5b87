' Runs the start of a command-line client: IniciarPrograma finds the application folder, parses
' the arguments into the module's public fields and writes any failure to resultadogprs.txt. The
' chosen operation decides how many arguments are required and which of TempoSirene,
' ColetarNegados, FuncaoFixa and DataAFD get set. TiraZerosEsquerda normalizes the equipment code.
Option Strict On
Option Explicit On

Public Enum TipoOperacao
    DataHora
    ListaAcesso
    Sirenes
    Feriados
    MensagensEspecificas
    Funcoes
    ReceberRegistros
    ListarDigitais
    ApagarDigitaisTodas
    ApagarDigitais
    ReceberDigitais
    EnviarDigitais
    EmpregadorOrion6
    FuncionariosOrion6
    ReceberAFD
End Enum

Public Delegate Sub Callback()

Module modPRINCIPAL
    Public CaminhoAplicacao As String

    Public Operacao As TipoOperacao
    Public CodigoEquipamento As String
    Public TempoSirene As Byte
    Public ColetarNegados As Boolean
    Public FuncaoFixa As Byte
    Public DataAFD As Date

    ''' <summary>
    ''' Total argument count, including the operation and the code; for example, ReceberAFD needs 5:
    ''' operation, code, two values and a date.
    ''' </summary>
    Private Function RetornaQuantidadeParametros(ByVal op As TipoOperacao) As Integer
        Select Case op
            Case TipoOperacao.Sirenes : Return 3
            Case TipoOperacao.ReceberRegistros : Return 4
            Case TipoOperacao.ReceberAFD : Return 5
            Case Else : Return 2
        End Select

    End Function

    ''' <summary>
    ''' Reads the command line "operacao codigo [extra]" (operacao by name or number). A wrong
    ''' command line, and any failure later on, is written to resultadogprs.txt.
    ''' </summary>
    Public Sub IniciarPrograma()
        ' Set first because GravarResultado builds its file path from this value, even for errors
        ' raised while parsing.
        CaminhoAplicacao = Application.StartupPath & IO.Path.DirectorySeparatorChar
        Ponto4Online.Online.CaminhoAplicacao = CaminhoAplicacao
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(s As Object, e As UnhandledExceptionEventArgs) GravarResultado(DirectCast(e.ExceptionObject, Exception).Message)
        Dim args As ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Try
            ' Parse accepts a name in any case or a numeric string, and a number outside the enum
            ' still parses, so IsDefined is checked below; a missing args(0) throws into the
            ' Catch.
            Operacao = CType([Enum].Parse(GetType(TipoOperacao), args(0), True), TipoOperacao)
            If Not [Enum].IsDefined(GetType(TipoOperacao), Operacao) OrElse args.Count <> RetornaQuantidadeParametros(Operacao) Then
                Throw New ArgumentException("Operacao ou quantidade de parametros invalida")
            End If
            CodigoEquipamento = TiraZerosEsquerda(args(1))
            If Operacao = TipoOperacao.Sirenes Then TempoSirene = CByte(args(2))
            ' With four or more arguments, args(2) holds the denied-records flag instead of a
            ' siren time.
            If args.Count >= 4 Then
                ColetarNegados = CBool(args(2))
                FuncaoFixa = CByte(args(3))
            End If
            ' An empty fifth argument leaves DataAFD at its default value.
            If args.Count = 5 AndAlso args(4) <> "" Then DataAFD = Date.ParseExact(args(4), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            GravarResultado("Parametros invalidos: " & String.Join(" ", args) & " (" & ex.Message & ")")
            Environment.Exit(1)
        End Try
    End Sub

    Private Sub GravarResultado(ByVal mensagem As String)
        ' False overwrites any earlier result, written as Windows-1252.
        Using arq As New IO.StreamWriter(CaminhoAplicacao & "resultadogprs.txt", False, System.Text.Encoding.GetEncoding(1252))
            arq.WriteLine(True)
            arq.WriteLine(mensagem)
        End Using
    End Sub

    ''' <summary>
    ''' Trims, then strips leading zeros: " 0070 " gives "70", while all zeros or Nothing give "".
    ''' </summary>
    Function TiraZerosEsquerda(ByVal texto As String) As String
        Dim final As String = ""
        Dim qtde As Integer
        If Not texto Is Nothing Then
            texto = texto.Trim

            For qtde = 0 To texto.Length - 1
                If texto(qtde) <> "0"c Then
                    final = texto.Substring(qtde)
                    Exit For
                End If
            Next
        End If

        Return final
    End Function

End Module
