' Holds three helpers: a fixed-state IAsyncResult that carries a captured fingerprint template, a
' shared writer for error and text logs, and a per-instance communication log. Every write opens
' the target file under Online.CaminhoAplicacao in append mode with code page 1252 and closes it
' again, inside a lock on the class's type. LogComunicacao fixes its file name once, when it is
' constructed. Every line it writes goes through the first SalvarLinha, which adds a timestamp and
' a direction tag; the second overload formats a punch record and passes it on as received.
Imports System.ServiceModel
Imports System.Text
Imports System.IO
Imports System.Threading
Imports Ponto4Online.BiometriaGalnelia

''' <summary>
''' Only ResultadoCaptura carries data; the IAsyncResult members return fixed values, reporting the
''' operation as already completed, synchronously, with no state and no wait handle.
''' </summary>
Public Class ResultadoCapturarDigitalAsync
    Implements IAsyncResult

    Public Property ResultadoCaptura() As TemplateScanner

#Region "Não Utilizados"

    Public ReadOnly Property AsyncState() As Object Implements System.IAsyncResult.AsyncState
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AsyncWaitHandle() As System.Threading.WaitHandle Implements System.IAsyncResult.AsyncWaitHandle
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property CompletedSynchronously() As Boolean Implements System.IAsyncResult.CompletedSynchronously
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements System.IAsyncResult.IsCompleted
        Get
            Return True
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Classe que controla o arquivo de log.
''' </summary>
Friend Class Log

#Region "Publicos"

    ''' <summary>
    ''' Each entry starts with a line of 30 dashes, then the time and the message. The full ToString
    ''' is written only when there is an inner exception; otherwise a blank line takes its place, so
    ''' each block keeps the same layout before Source and StackTrace.
    ''' </summary>
    Public Shared Sub GravaLog(ByVal Erro As Exception)
        SyncLock GetType(Log)
            Using sw As New StreamWriter(Online.CaminhoAplicacao & "Log-Erros.txt", True, Encoding.GetEncoding(1252))

                sw.WriteLine(StrDup(30, "-"c))
                sw.WriteLine(Now.ToString)
                sw.WriteLine(Erro.Message)
                If Erro.InnerException IsNot Nothing Then
                    sw.WriteLine(Erro.ToString)
                Else
                    sw.WriteLine()
                End If
                sw.WriteLine(Erro.Source)
                sw.WriteLine(Erro.StackTrace)

            End Using
        End SyncLock
    End Sub

    Public Shared Sub GravaLogSimples(ByVal texto As String)
        SyncLock GetType(Log)
            Using sw As New StreamWriter(Online.CaminhoAplicacao & "Log.txt", True, Encoding.GetEncoding(1252))
                sw.WriteLine(Now.ToString & " - " & texto)
            End Using
        End SyncLock
    End Sub

#End Region

End Class

Public Class LogComunicacao
    Private nome_arquivo As String

    Public Enum TipoRegistro
        Recebidos = 0
        Enviados = 1
        Evento = 2
    End Enum

#Region "Publicos"

    Public Sub New()
        ' Takes the same type-wide lock that SalvarLinha uses around its writes.
        SyncLock GetType(LogComunicacao)
            If Not Directory.Exists(Online.CaminhoAplicacao + "LogComunicacao\") Then
                Directory.CreateDirectory(Online.CaminhoAplicacao + "LogComunicacao\")
            End If
        End SyncLock

        ' The name has minute resolution, so instances created in the same minute share one file.
        ' The name is never refreshed, so a long-lived instance keeps appending to the file named
        ' at construction.
        Me.nome_arquivo = "log-comu " & DateAndTime.Now.ToString("dd-MM-yyyy HH-mm") & ".txt"
    End Sub

    Public Sub SalvarLinha(ByVal tipo As TipoRegistro, ByVal dados As String)

        Dim linha As New StringBuilder
        linha.Append(DateAndTime.Now.ToString("dd/MM/yyyy HH:mm:ss"))

        ' A value outside the three members gets no tag: the line is just the timestamp followed
        ' by the data.
        Select Case tipo
            Case TipoRegistro.Recebidos
                linha.Append(" - IN  > ")
            Case TipoRegistro.Enviados
                linha.Append(" - OUT > ")
            Case TipoRegistro.Evento
                linha.Append(" - EVT > ")
        End Select

        linha.Append(dados)

        ' The lock is on the type, not the instance, because separate instances can share a file
        ' name; appends from all of them are serialized.
        SyncLock GetType(LogComunicacao)
            Using sw As New StreamWriter(Online.CaminhoAplicacao + "LogComunicacao\" & Me.nome_arquivo, True, Encoding.GetEncoding(1252))
                sw.WriteLine(linha)
                sw.Close()
            End Using
        End SyncLock

    End Sub

    ''' <summary>
    ''' Builds one fixed-width record line for a punch. The identifier is right-aligned in 20
    ''' columns, padded with zeros when IsNumeric accepts it and with spaces otherwise: "123"
    ''' becomes 17 zeros then "123", and "AB12" becomes 16 spaces then "AB12". Identifiers longer
    ''' than 20 characters give StrDup a negative count.
    ''' </summary>
    Public Sub SalvarLinha(ByVal n_identificador As String, ByVal data As Date, ByVal hora As String, ByVal equipamento As Byte, ByVal master As Boolean, ByVal funcao As Byte, ByVal negado As Boolean, ByVal saida As Boolean, ByVal confirmado As Boolean)

        Dim linha As New StringBuilder

        If IsNumeric(n_identificador) Then
            linha.Append(StrDup(20 - n_identificador.Length, "0"c))
        Else
            linha.Append(StrDup(20 - n_identificador.Length, " "c))
        End If

        linha.Append(n_identificador)

        linha.Append(" "c)
        linha.Append(data.ToString("dd/MM/yyyy"))

        linha.Append(" "c)
        linha.Append(hora)

        linha.Append(" "c)

        If saida = True Then
            linha.Append("S ")
        Else
            linha.Append("E ")
        End If

        ' A Byte with format "000" always gives three digits, for example 7 becomes "007".
        linha.Append(equipamento.ToString("000"))
        linha.Append(" "c)

        ' Function 255 is written as four spaces, the width of three digits plus the separator, so
        ' the columns that follow stay aligned.
        If funcao = 255 Then
            linha.Append(StrDup(4, " "c))
        Else
            linha.Append(funcao.ToString("000"))
            linha.Append(" "c)
        End If

        If master = True Then
            linha.Append("1 ")
        Else
            linha.Append("0 ")
        End If

        If negado Then
            linha.Append("N ")
        Else
            linha.Append("L ")
        End If

        If confirmado Then
            linha.Append("1")
        Else
            linha.Append("0")
        End If

        ' Logged as Recebidos, so the record gets the " - IN  > " prefix and the timestamp.
        Me.SalvarLinha(TipoRegistro.Recebidos, linha.ToString)

    End Sub

#End Region

End Class
