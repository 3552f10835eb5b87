' Stand-in for the Suprema BioMini scanner SDK (UFScannerManager, UFScanner, UFMatcher): the "scanner" is a folder of samples the user fills.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO

Public Enum UFS_STATUS
    OK = 0
    [ERROR] = -1
    NO_SAMPLE = -111
    CORE_NOT_DETECTED = -351
End Enum

Public Enum UFM_STATUS
    OK = 0
    [ERROR] = -1
End Enum

''' <summary>
''' Encontra o "scanner": a pasta de amostras (variável SUPREMA_AMOSTRAS, ou "scanner" ao lado do programa).
''' Cada amostra é um par nome.bmp (imagem do dedo) e nome.tpl (template); a captura lê a primeira por nome e a move para "lidas".
''' </summary>
Public Class UFScannerManager
    Private ReadOnly _scanners As New List(Of UFScanner)

    Public Sub New(ByVal sincronizador As ISynchronizeInvoke)
    End Sub

    Public Shared ReadOnly Property PastaAmostras As String
        Get
            Dim p As String = Environment.GetEnvironmentVariable("SUPREMA_AMOSTRAS")
            If String.IsNullOrEmpty(p) Then p = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scanner")
            Return p
        End Get
    End Property

    Public Function Init() As UFS_STATUS
        _scanners.Clear()
        If Directory.Exists(PastaAmostras) Then _scanners.Add(New UFScanner(PastaAmostras))
        Return UFS_STATUS.OK
    End Function

    Public ReadOnly Property Scanners As List(Of UFScanner)
        Get
            Return _scanners
        End Get
    End Property

    Public Function Uninit() As UFS_STATUS
        For Each s As UFScanner In _scanners
            s.ClearCaptureImageBuffer()
        Next
        _scanners.Clear()
        Return UFS_STATUS.OK
    End Function
End Class

Public Class UFScanner
    Private ReadOnly _pasta As String
    Private _imagem As Bitmap
    Private _template As Byte()

    Public nTemplateType As Integer
    Public DetectCore As Boolean

    Friend Sub New(ByVal pasta As String)
        _pasta = pasta
    End Sub

    Public Sub ClearCaptureImageBuffer()
        _imagem = Nothing
        _template = Nothing
    End Sub

    ''' <summary>Lê a próxima amostra da pasta (o dedo posto no scanner).</summary>
    Public Function CaptureSingleImage() As UFS_STATUS
        ClearCaptureImageBuffer()
        Dim imagens As String() = Directory.GetFiles(_pasta, "*.bmp")
        If imagens.Length = 0 Then Return UFS_STATUS.NO_SAMPLE
        Array.Sort(imagens, StringComparer.Ordinal)
        Dim arqImagem As String = imagens(0)
        Dim arqTemplate As String = Path.ChangeExtension(arqImagem, ".tpl")
        Using fs As New FileStream(arqImagem, FileMode.Open, FileAccess.Read)
            _imagem = New Bitmap(Image.FromStream(fs))
        End Using
        If File.Exists(arqTemplate) Then _template = File.ReadAllBytes(arqTemplate)
        Dim lidas As String = Path.Combine(_pasta, "lidas")
        Directory.CreateDirectory(lidas)
        For Each arq As String In {arqImagem, arqTemplate}
            If File.Exists(arq) Then
                Dim destino As String = Path.Combine(lidas, Path.GetFileName(arq))
                If File.Exists(destino) Then File.Delete(destino)
                File.Move(arq, destino)
            End If
        Next
        If DetectCore AndAlso Contraste(_imagem, True) < 10 Then Return UFS_STATUS.CORE_NOT_DETECTED
        Return UFS_STATUS.OK
    End Function

    ''' <summary>Copia o template da amostra; a qualidade (0-100) é o contraste da imagem capturada.</summary>
    Public Function Extract(ByVal template As Byte(), ByRef tamanho As Integer, ByRef qualidade As Integer) As UFS_STATUS
        If _imagem Is Nothing OrElse _template Is Nothing OrElse _template.Length = 0 Then Return UFS_STATUS.ERROR
        tamanho = Math.Min(_template.Length, template.Length)
        Array.Copy(_template, template, tamanho)
        qualidade = Contraste(_imagem, False)
        Return UFS_STATUS.OK
    End Function

    Public Function GetCaptureImageBuffer(ByRef imagem As Bitmap, ByRef resolucao As Integer) As UFS_STATUS
        If _imagem Is Nothing Then Return UFS_STATUS.ERROR
        imagem = New Bitmap(_imagem)
        resolucao = 500
        Return UFS_STATUS.OK
    End Function

    ''' <summary>Desvio padrão dos tons de cinza (0-100), na imagem toda ou só no terço central.</summary>
    Private Shared Function Contraste(ByVal img As Bitmap, ByVal soCentro As Boolean) As Integer
        Dim x0 As Integer = 0, y0 As Integer = 0, x1 As Integer = img.Width, y1 As Integer = img.Height
        If soCentro Then x0 = img.Width \ 3 : y0 = img.Height \ 3 : x1 = 2 * img.Width \ 3 : y1 = 2 * img.Height \ 3
        Dim soma As Double = 0, soma2 As Double = 0, n As Integer = 0
        For y As Integer = y0 To y1 - 1
            For x As Integer = x0 To x1 - 1
                Dim c As Color = img.GetPixel(x, y)
                Dim g As Double = (CInt(c.R) + c.G + c.B) / 3.0
                soma += g : soma2 += g * g : n += 1
            Next
        Next
        If n = 0 Then Return 0
        Dim media As Double = soma / n
        Return CInt(Math.Min(100, Math.Sqrt(Math.Max(0, soma2 / n - media * media)) * 100 / 128))
    End Function
End Class

Public Class UFMatcher
    ''' <summary>Os templates conferem quando ao menos 80% dos bytes comparados são iguais.</summary>
    Public Function Verify(ByVal t1 As Byte(), ByVal tam1 As Integer, ByVal t2 As Byte(), ByVal tam2 As Integer, ByRef verificado As Boolean) As UFM_STATUS
        verificado = False
        If t1 Is Nothing OrElse t2 Is Nothing Then Return UFM_STATUS.ERROR
        Dim n As Integer = Math.Min(Math.Min(tam1, tam2), Math.Min(t1.Length, t2.Length))
        If n = 0 Then Return UFM_STATUS.ERROR
        Dim iguais As Integer = 0
        For i As Integer = 0 To n - 1
            If t1(i) = t2(i) Then iguais += 1
        Next
        verificado = iguais * 5 >= n * 4
        Return UFM_STATUS.OK
    End Function
End Class
