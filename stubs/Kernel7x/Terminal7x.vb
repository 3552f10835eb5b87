' Stand-in for the Henry 7x SDK (Kernel7x): the state of one simulated Henry 7x terminal (card).
Imports System.IO
Imports System.Text

Friend Class Registro7x
    Public Data As Date
    Public Cracha As String = ""
    Public Saida As Boolean
    Public Funcao As Byte = 255
    Public Negado As Boolean
    Public Master As Boolean
    Public Flag As SFlagRegistro = SFlagRegistro.sfrNaoGirou
    Public Fonte As SFonteEntrada = SFonteEntrada.cfeCartao
End Class

Friend Class Digital7x
    Public Codigo As String
    Public Dedo As Byte
    Public Master As Boolean
    Public Dados As String
End Class

Friend Class UsuarioRep7x
    Public Matriculas As String
    Public Pis As String
    Public Nome As String
    Public Digital As Boolean
End Class

''' <summary>
''' One terminal: what was sent to it (Memoria, by section), what it holds (punches, fingerprints,
''' REP users, AFD) and what happened at it. Arquivo(".txt") is the file the user writes to play the
''' terminal; Arquivo("_memoria.txt") is rewritten with the whole state after every change.
''' </summary>
Friend Class Terminal7x
    Public Nome As String
    Public Conexao As String
    Public Numero As Byte = 1
    Public Online As Boolean
    Public Conectado As Boolean
    Public Ligado As Boolean = True
    Public ConectadoEm As Date
    Public StatusInformado As Integer = -1
    Public AvisouOff As Integer
    Public Erro As Integer
    Public Transferindo As Boolean
    Public Relogio As TimeSpan
    Public ReadOnly Pendentes As New Dictionary(Of String, List(Of String))
    Public ReadOnly Memoria As New Dictionary(Of String, List(Of String))
    Public ReadOnly Registros As New List(Of Registro7x)
    Public Pacote As New List(Of Registro7x)
    Public PosPacote As Integer
    Public Atual As New Registro7x
    Public ReadOnly Digitais As New List(Of Digital7x)
    Public ListaBio As New List(Of Digital7x)
    Public ReadOnly Usuarios As New List(Of UsuarioRep7x)
    Public ListaRep As New List(Of UsuarioRep7x)
    Public PosLista As Integer
    Public ReadOnly Afd As New List(Of String)
    Public Nsr As Integer
    Public Empregador As String() = {"1", "", "", "", ""}
    Public ReadOnly Eventos As New List(Of String)
    Public Cancelar As Boolean
    Public Sujo As Boolean

    Public Function Arquivo(ByVal final As String) As String
        Return Path.Combine(Alternativo.Pasta(), Nome & final)
    End Function

    Public Function Agora() As Date
        Dim d As Date = Date.Now + Relogio
        Return d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

    ''' <summary>The PIS of a badge, from the REP users held by the terminal (12 digits).</summary>
    Public Function Pis(ByVal cracha As String) As String
        For Each u As UsuarioRep7x In Usuarios
            If Iguais(u.Matriculas, cracha) Then Return u.Pis.Trim.PadLeft(12, "0"c)
        Next
        Return cracha.Trim.PadLeft(12, "0"c)
    End Function

    ''' <summary>A punch made at the terminal: kept until collected, and written to the AFD when allowed.</summary>
    Public Sub Guarda(ByVal r As Registro7x)
        Registros.Add(r)
        If Not r.Negado Then
            Nsr += 1
            Afd.Add(Nsr.ToString("000000000") & "3" & r.Data.ToString("ddMMyyyyHHmm") & Pis(r.Cracha))
        End If
    End Sub

    ''' <summary>Offline decision from the access list sent to the terminal (no list: everyone passes).</summary>
    Public Function Permitido(ByVal cracha As String) As Boolean
        If Not Memoria.ContainsKey("lista_acesso") OrElse Memoria("lista_acesso").Count = 0 Then Return True
        For Each item As String In Memoria("lista_acesso")
            Dim c() As String = item.Split(";"c)
            If Iguais(c(0), cracha) Then Return c(2) <> SAcessoOffline.cafNegado.ToString
        Next
        Return False
    End Function

    Public Shared Function Iguais(ByVal a As String, ByVal b As String) As Boolean
        Return a.Trim.TrimStart("0"c) = b.Trim.TrimStart("0"c)
    End Function

    Public Shared Function Hexa(ByVal dados As String) As String
        Dim sb As New StringBuilder
        For Each ch As Char In dados
            sb.Append(Asc(ch).ToString("X2"))
        Next
        Return sb.ToString
    End Function

    Public Shared Function DeHexa(ByVal hexa As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To hexa.Length - 2 Step 2
            sb.Append(Chr(Convert.ToByte(hexa.Substring(i, 2), 16)))
        Next
        Return sb.ToString
    End Function

    Public Sub Gravar(ByVal servidor As List(Of Digital7x))
        Sujo = False
        Directory.CreateDirectory(Alternativo.Pasta())
        Using sw As New StreamWriter(Arquivo("_memoria.txt"), False, Encoding.GetEncoding(1252))
            sw.WriteLine("[terminal]")
            sw.WriteLine("numero=" & Numero & Environment.NewLine & "conexao=" & Conexao & Environment.NewLine & "modo=" & If(Online, "online", "offline"))
            sw.WriteLine("conectado=" & (Conectado And Ligado) & Environment.NewLine & "relogio=" & Agora.ToString("dd/MM/yyyy HH:mm:ss"))
            For Each secao As KeyValuePair(Of String, List(Of String)) In Memoria
                sw.WriteLine("[" & secao.Key & "]")
                secao.Value.ForEach(AddressOf sw.WriteLine)
            Next
            sw.WriteLine("[digitais]")
            For Each d As Digital7x In Digitais
                sw.WriteLine(d.Codigo & ";" & d.Dedo & ";" & If(d.Master, "1", "0") & ";" & Hexa(d.Dados))
            Next
            sw.WriteLine("[digitais_servidor]")
            For Each d As Digital7x In servidor
                sw.WriteLine(d.Codigo & ";" & If(d.Master, "1", "0") & ";" & Hexa(d.Dados))
            Next
            sw.WriteLine("[usuarios_rep]")
            For Each u As UsuarioRep7x In Usuarios
                sw.WriteLine(u.Pis & ";" & u.Matriculas.Trim & ";" & u.Nome.Trim & ";" & If(u.Digital, "1", "0"))
            Next
            sw.WriteLine("[registros]")
            For Each r As Registro7x In Registros
                sw.WriteLine(r.Data.ToString("dd/MM/yyyy HH:mm:ss") & ";" & r.Cracha & ";" & If(r.Saida, "S", "E") & ";" & r.Funcao & ";" & If(r.Negado, "N", "L"))
            Next
            sw.WriteLine("[afd]")
            Afd.ForEach(AddressOf sw.WriteLine)
            sw.WriteLine("[eventos]")
            Eventos.ForEach(AddressOf sw.WriteLine)
        End Using
    End Sub
End Class
