' Stand-in for the Henry 7x SDK (Kernel7x): class Hamster, the fingerprint record the module takes.
''' <summary>A record is "H", master 0/1, the identifier, Chr(0), then the template characters.</summary>
Public Class Hamster
    Public Function Item(ByVal pTemplate As String, ByVal pNIdentificador As String, ByVal pMaster As Boolean) As String
        Return "H" & If(pMaster, "1", "0") & pNIdentificador & ChrW(0) & pTemplate
    End Function

    Friend Shared Function Ler(ByVal registro As String) As Digital7x
        Dim fim As Integer = If(registro Is Nothing, -1, registro.IndexOf(ChrW(0)))
        If fim < 2 OrElse registro(0) <> "H"c Then Return Nothing
        Return New Digital7x With {.Master = registro(1) = "1"c, .Codigo = registro.Substring(2, fim - 2), .Dedo = 1, .Dados = registro.Substring(fim + 1)}
    End Function
End Class
