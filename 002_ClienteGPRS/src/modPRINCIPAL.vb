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

Module modPRINCIPAL
    Public CaminhoAplicacao As String

    Public Operacao As TipoOperacao
    Public CodigoEquipamento As String
    Public TempoSirene As Byte
    Public ColetarNegados As Boolean
    Public FuncaoFixa As Byte
    Public DataAFD As Date

    ''' <summary>
    ''' Any operation not listed falls to 2, so a new operation needing more must get its own case.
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
    ''' Trims, then drops leading zeros, so " 0042 " gives "42". A code that is all zeros, empty or
    ''' Nothing gives "", not "0".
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
