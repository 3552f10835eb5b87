' Stand-in for the Griaule fingerprint SDK's data, event and exception types (GriauleFingerprintLibrary).
Namespace GriauleFingerprintLibrary.DataTypes

    ''' <summary>Template extraído de uma digital: lista de minúcias (x, y, ângulo) em bytes.</summary>
    Public Class FingerprintTemplate
        Public Property Buffer As Byte()
        Public Property Size As Integer
        Public Property Quality As Integer
    End Class

    ''' <summary>Imagem lida pelo scanner: as minúcias da amostra e a imagem desenhada a partir delas.</summary>
    Public Class FingerprintRawImage
        Public Property Image As System.Drawing.Image
        Friend Property Minucias As List(Of Integer())
    End Class

    ''' <summary>Estado do cadastramento (mesma escala da qualidade: insuficiente, baixa, média, alta, limite).</summary>
    Public Enum GrEnrollState
        GR_ENROLL_NOT_READY = 0
        GR_ENROLL_SUFFICIENT = 1
        GR_ENROLL_GOOD = 2
        GR_ENROLL_VERY_GOOD = 3
        GR_ENROLL_MAX_LIMIT_REACHED = 4
    End Enum

    Public Enum GrTemplateFormat
        GR_FORMAT_DEFAULT = 0
    End Enum

End Namespace

Namespace GriauleFingerprintLibrary.Events

    Public Enum StatusEventType
        SENSOR_PLUG = 0
        SENSOR_UNPLUG = 1
    End Enum

    Public Class StatusEventArgs
        Inherits EventArgs
        Public Sub New(ByVal tipo As StatusEventType)
            StatusEventType = tipo
        End Sub
        Public ReadOnly Property StatusEventType As StatusEventType
    End Class

    Public Class ImageEventArgs
        Inherits EventArgs
        Public Sub New(ByVal imagem As DataTypes.FingerprintRawImage)
            RawImage = imagem
        End Sub
        Public ReadOnly Property RawImage As DataTypes.FingerprintRawImage
    End Class

End Namespace

Namespace GriauleFingerprintLibrary.Exceptions

    Public Class FingerprintException
        Inherits Exception
        Public Sub New(ByVal codigo As Integer, ByVal mensagem As String)
            MyBase.New(mensagem)
            ErrorCode = codigo
        End Sub
        Public ReadOnly Property ErrorCode As Integer
    End Class

End Namespace
