' Stand-in for the memory of a Dimep / Madis Rodbel clock: the state its commands change, kept in <ip>_<porta>.memoria.txt;
' the punches come from <ip>_<porta>.batidas.txt, which plays what happens at the clock (see README).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports org.cesar.dmplight.watchComm.business

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Galnelia.WatchComm")>

''' <summary>
''' One simulated clock. Batidas file, one event a line: "dd/MM/yyyy HH:mm PIS" is a punch (its NSR is its
''' number among the punches), "bobina N" is a new paper roll good for N receipts (each punch prints one).
''' </summary>
Friend Class Relogio
    Friend Const TAMANHO_LOTE As Integer = 10
    Friend ReadOnly ArquivoBatidas As String, ArquivoMemoria As String
    ' Clock time minus this machine's time.
    Friend AjusteSegundos As Long
    Friend Ponteiro As Integer = 1
    Friend Empresa As String = ""
    Friend ReadOnly Funcionarios As New SortedDictionary(Of String, String)
    Friend ReadOnly Digitais As New List(Of KeyValuePair(Of String, String))
    Friend ReadOnly Configuracoes As New SortedDictionary(Of String, String)
    Friend Papel As Integer

    Friend Sub New(ByVal pasta As String, ByVal ip As String, ByVal porta As Integer)
        ArquivoBatidas = String.Format("{0}{1}_{2}.batidas.txt", pasta, ip, porta)
        ArquivoMemoria = String.Format("{0}{1}_{2}.memoria.txt", pasta, ip, porta)
        If Not File.Exists(ArquivoMemoria) Then Return
        For Each linha As String In File.ReadAllLines(ArquivoMemoria)
            Dim p() As String = linha.Split(New Char() {"="c}, 2)
            If p.Length < 2 Then Continue For
            Dim v() As String = p(1).Split(ControlChars.Tab)
            Select Case p(0)
                Case "Ponteiro" : Ponteiro = CInt(p(1))
                Case "AjusteSegundos" : AjusteSegundos = CLng(p(1))
                Case "Empresa" : Empresa = p(1)
                Case "Funcionario" : Funcionarios(v(0)) = v(1) & ControlChars.Tab & v(2)
                Case "Digital" : Digitais.Add(New KeyValuePair(Of String, String)(v(0), v(1)))
                Case Else : If p(0).StartsWith("Config.") Then Configuracoes(p(0).Substring(7)) = p(1)
            End Select
        Next
    End Sub

    Friend ReadOnly Property DataHora As Date
        Get
            Return Date.Now.AddSeconds(AjusteSegundos)
        End Get
    End Property

    ''' <summary>Writes the clock's memory so that a user sees what reached it (and a restart keeps it).</summary>
    Friend Sub Salvar()
        Dim l As New List(Of String) From {"Ponteiro=" & Ponteiro, "AjusteSegundos=" & AjusteSegundos, "Empresa=" & Empresa}
        For Each f In Funcionarios : l.Add("Funcionario=" & f.Key & ControlChars.Tab & f.Value) : Next
        For Each d In Digitais : l.Add("Digital=" & d.Key & ControlChars.Tab & d.Value) : Next
        For Each c In Configuracoes : l.Add("Config." & c.Key & "=" & c.Value) : Next
        File.WriteAllLines(ArquivoMemoria, l.ToArray())
    End Sub

    ''' <summary>Every punch in the batidas file, NSR 1 upwards; sets Papel to the receipts left on the roll.</summary>
    Friend Function Registros() As List(Of MRPRecord_RegistrationMarkingPoint)
        Dim lista As New List(Of MRPRecord_RegistrationMarkingPoint)
        Papel = 0
        If Not File.Exists(ArquivoBatidas) Then File.WriteAllText(ArquivoBatidas, "")
        For Each linha As String In File.ReadAllLines(ArquivoBatidas)
            Dim p() As String = linha.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim dataHora As Date
            If p.Length = 2 AndAlso p(0).ToLower = "bobina" Then
                Papel = CInt(p(1))
            ElseIf p.Length = 3 AndAlso Date.TryParseExact(p(0) & " " & p(1), "dd/MM/yyyy HH:mm", CultureInfo.InvariantCulture, DateTimeStyles.None, dataHora) Then
                lista.Add(New MRPRecord_RegistrationMarkingPoint With {.NSR = (lista.Count + 1).ToString, .DateTimeMarkingPoint = dataHora, .Pis = p(2).PadLeft(12, "0"c)})
                Papel -= 1
            End If
        Next
        Return lista
    End Function

    ''' <summary>The punches from the pointer on, at most TAMANHO_LOTE of them; Nothing when there are none.</summary>
    Friend Function Lote() As MRPRecord()
        Dim lista = Registros().Skip(Ponteiro - 1).Take(TAMANHO_LOTE).ToArray()
        Return If(lista.Length = 0, Nothing, lista)
    End Function
End Class
