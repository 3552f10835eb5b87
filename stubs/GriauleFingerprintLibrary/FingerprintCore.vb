' Stand-in for the Griaule fingerprint SDK core (GriauleFingerprintLibrary.FingerprintCore): scanners are folders of finger samples.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports GriauleFingerprintLibrary.DataTypes
Imports GriauleFingerprintLibrary.Events

Namespace GriauleFingerprintLibrary

    ''' <summary>
    ''' Cada subpasta de GRIAULE_SCANNERS (ou "griaule" ao lado do programa) é um scanner ligado. Pôr um dedo é
    ''' deixar nela um arquivo .txt com uma minúcia por linha ("x y ângulo", imagem 256x320); a amostra lida vai
    ''' para a subpasta "lidas". Extração e comparação são calculadas dessas minúcias.
    ''' </summary>
    Public Class FingerprintCore

        Public Event onImage(ByVal source As Object, ByVal ie As ImageEventArgs)
        Public Event onStatus(ByVal source As Object, ByVal se As StatusEventArgs)

        Private ReadOnly m_trava As New Object
        Private ReadOnly m_ligados As New List(Of String)
        Private ReadOnly m_capturando As New List(Of String)
        Private m_monitor As Thread
        Private m_parar As Boolean
        Private m_iniciado As Boolean
        Private m_limiarVerificacao As Integer = 70
        Private m_rotacaoVerificacao As Integer = 180

        Public Shared ReadOnly Property PastaScanners As String
            Get
                Dim p As String = Environment.GetEnvironmentVariable("GRIAULE_SCANNERS")
                If String.IsNullOrEmpty(p) Then p = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "griaule")
                Return p
            End Get
        End Property

        Public Sub Initialize()
            m_iniciado = True
        End Sub

        Public Sub CaptureInitialize()
            If Not m_iniciado Then Throw New Exceptions.FingerprintException(-2, "Biblioteca não foi inicializada")
            If m_monitor IsNot Nothing Then Return
            m_parar = False
            m_monitor = New Thread(AddressOf Monitorar) With {.IsBackground = True}
            m_monitor.Start()
        End Sub

        ''' <summary>
        ''' The limit and rotation arguments are ignored in this stub, and identification keeps no
        ''' settings. The Griaule SDK stores them as the score threshold and rotation tolerance used
        ''' when identifying.
        ''' </summary>
        Public Sub SetIdentifyParameters(ByVal limiar As Integer, ByVal rotacao As Integer)
        End Sub

        Public Sub SetVerifyParameters(ByVal limiar As Integer, ByVal rotacao As Integer)
            m_limiarVerificacao = limiar
            m_rotacaoVerificacao = rotacao
        End Sub

        ''' <summary>Compara dois templates: score 0-100 (minúcias que coincidem após alinhar); 1 quando score >= limiar.</summary>
        Public Function Verify(ByVal t1 As FingerprintTemplate, ByVal t2 As FingerprintTemplate, ByRef score As Integer) As Integer
            Dim a As List(Of Integer()) = Decodificar(t1.Buffer), b As List(Of Integer()) = Decodificar(t2.Buffer)
            Dim melhor As Integer = 0
            For Each pa As Integer() In a
                For Each pb As Integer() In b
                    Dim giro As Integer = DiferencaAngulo(pb(2), pa(2))
                    If Math.Abs(giro) > m_rotacaoVerificacao Then Continue For
                    melhor = Math.Max(melhor, Coincidentes(a, b, pa, pb, giro))
                Next
            Next
            score = If(a.Count + b.Count = 0, 0, CInt(200 * melhor / (a.Count + b.Count)))
            Return If(score >= m_limiarVerificacao, 1, 0)
        End Function

        Public Sub StartEnroll()
        End Sub

        Public Function Enroll(ByVal imagem As FingerprintRawImage, ByVal template As FingerprintTemplate, ByVal formato As GrTemplateFormat) As GrEnrollState
            Extract(imagem, template)
            Dim n As Integer = imagem.Minucias.Count
            Return If(n < 6, GrEnrollState.GR_ENROLL_NOT_READY, If(n < 10, GrEnrollState.GR_ENROLL_SUFFICIENT, If(n < 15, GrEnrollState.GR_ENROLL_GOOD, GrEnrollState.GR_ENROLL_VERY_GOOD)))
        End Function

        ''' <summary>Template: versão (1), quantidade, e por minúcia x e y (2 bytes cada) e ângulo/2 (1 byte).</summary>
        Public Sub Extract(ByVal imagem As FingerprintRawImage, ByVal template As FingerprintTemplate)
            Dim ms As New MemoryStream
            ms.WriteByte(1)
            ms.WriteByte(CByte(Math.Min(imagem.Minucias.Count, 255)))
            For Each m As Integer() In imagem.Minucias.Take(255)
                ms.Write(BitConverter.GetBytes(CShort(m(0))), 0, 2)
                ms.Write(BitConverter.GetBytes(CShort(m(1))), 0, 2)
                ms.WriteByte(CByte(((m(2) Mod 360 + 360) Mod 360) \ 2))
            Next
            template.Buffer = ms.ToArray()
            template.Size = template.Buffer.Length
            template.Quality = Math.Min(100, imagem.Minucias.Count * 100 \ 20)
        End Sub

        Public Sub StartCapture(ByVal source As Object)
            SyncLock m_trava
                If Not m_capturando.Contains(source.ToString) Then m_capturando.Add(source.ToString)
            End SyncLock
        End Sub

        Public Sub StopCapture(ByVal source As Object)
            SyncLock m_trava
                m_capturando.Remove(source.ToString)
            End SyncLock
        End Sub

        Public Sub CaptureFinalize()
            m_parar = True
            If m_monitor IsNot Nothing AndAlso m_monitor IsNot Thread.CurrentThread Then m_monitor.Join()
            m_monitor = Nothing
            SyncLock m_trava
                m_ligados.Clear()
                m_capturando.Clear()
            End SyncLock
        End Sub

        Public Sub Finalizer()
            m_iniciado = False
        End Sub

        Private Sub Monitorar()
            While Not m_parar
                Try
                    Dim pastas As New List(Of String)
                    If Directory.Exists(PastaScanners) Then pastas.AddRange(Directory.GetDirectories(PastaScanners).Select(Function(p) Path.GetFileName(p)))
                    For Each nome As String In pastas.Except(m_ligados.ToArray).ToList
                        SyncLock m_trava
                            m_ligados.Add(nome)
                        End SyncLock
                        RaiseEvent onStatus(nome, New StatusEventArgs(StatusEventType.SENSOR_PLUG))
                    Next
                    For Each nome As String In m_ligados.ToArray.Except(pastas).ToList
                        SyncLock m_trava
                            m_ligados.Remove(nome)
                        End SyncLock
                        RaiseEvent onStatus(nome, New StatusEventArgs(StatusEventType.SENSOR_UNPLUG))
                    Next
                    Dim capturando As String()
                    SyncLock m_trava
                        capturando = m_capturando.ToArray
                    End SyncLock
                    For Each nome As String In capturando
                        Dim imagem As FingerprintRawImage = LerAmostra(Path.Combine(PastaScanners, nome))
                        If imagem IsNot Nothing Then RaiseEvent onImage(nome, New ImageEventArgs(imagem))
                    Next
                Catch ex As IOException
                End Try
                Thread.Sleep(200)
            End While
        End Sub

        ''' <summary>Lê a primeira amostra (por nome) da pasta do scanner, move-a para "lidas" e desenha a imagem.</summary>
        Private Shared Function LerAmostra(ByVal pasta As String) As FingerprintRawImage
            Dim arquivos As String() = Directory.GetFiles(pasta, "*.txt")
            If arquivos.Length = 0 Then Return Nothing
            Array.Sort(arquivos, StringComparer.Ordinal)
            Dim minucias As New List(Of Integer())
            For Each linha As String In File.ReadAllLines(arquivos(0))
                Dim campos As String() = linha.Split({" "c, vbTab(0), ";"c}, StringSplitOptions.RemoveEmptyEntries)
                If campos.Length >= 3 AndAlso Not linha.TrimStart.StartsWith("#") Then minucias.Add({CInt(campos(0)), CInt(campos(1)), CInt(campos(2))})
            Next
            Directory.CreateDirectory(Path.Combine(pasta, "lidas"))
            Dim destino As String = Path.Combine(pasta, "lidas", Path.GetFileName(arquivos(0)))
            If File.Exists(destino) Then File.Delete(destino)
            File.Move(arquivos(0), destino)
            Dim bmp As New Bitmap(256, 320)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                For Each m As Integer() In minucias
                    Dim rad As Double = m(2) * Math.PI / 180
                    g.DrawEllipse(Pens.Black, m(0) - 3, m(1) - 3, 6, 6)
                    g.DrawLine(Pens.Black, m(0), m(1), CInt(m(0) + 10 * Math.Cos(rad)), CInt(m(1) - 10 * Math.Sin(rad)))
                Next
            End Using
            Return New FingerprintRawImage With {.Image = bmp, .Minucias = minucias}
        End Function

        Private Shared Function Decodificar(ByVal buffer As Byte()) As List(Of Integer())
            Dim lista As New List(Of Integer())
            If buffer Is Nothing OrElse buffer.Length < 2 Then Return lista
            For i As Integer = 0 To buffer(1) - 1
                Dim p As Integer = 2 + i * 5
                If p + 5 > buffer.Length Then Exit For
                lista.Add({BitConverter.ToInt16(buffer, p), BitConverter.ToInt16(buffer, p + 2), buffer(p + 4) * 2})
            Next
            Return lista
        End Function

        Private Shared Function DiferencaAngulo(ByVal a As Integer, ByVal b As Integer) As Integer
            Dim d As Integer = ((a - b) Mod 360 + 360) Mod 360
            Return If(d > 180, d - 360, d)
        End Function

        ''' <summary>Gira "a" em torno de pa pelo ângulo dado, leva pa a pb e conta as minúcias de "a" que caem sobre uma de "b".</summary>
        Private Shared Function Coincidentes(ByVal a As List(Of Integer()), ByVal b As List(Of Integer()), ByVal pa As Integer(), ByVal pb As Integer(), ByVal giro As Integer) As Integer
            Dim rad As Double = -giro * Math.PI / 180, usados As New HashSet(Of Integer), total As Integer = 0
            For Each m As Integer() In a
                Dim dx As Double = m(0) - pa(0), dy As Double = m(1) - pa(1)
                Dim x As Double = pb(0) + dx * Math.Cos(rad) - dy * Math.Sin(rad)
                Dim y As Double = pb(1) + dx * Math.Sin(rad) + dy * Math.Cos(rad)
                For j As Integer = 0 To b.Count - 1
                    If usados.Contains(j) Then Continue For
                    If (b(j)(0) - x) ^ 2 + (b(j)(1) - y) ^ 2 <= 100 AndAlso Math.Abs(DiferencaAngulo(b(j)(2), m(2) + giro)) <= 20 Then
                        usados.Add(j)
                        total += 1
                        Exit For
                    End If
                Next
            Next
            Return total
        End Function

    End Class

End Namespace
