' Stand-in for the Griaule fingerprint SDK core (GriauleFingerprintLibrary.FingerprintCore): scanners are folders.
Imports GriauleFingerprintLibrary.DataTypes
Imports GriauleFingerprintLibrary.Events

Namespace GriauleFingerprintLibrary

    Public Class FingerprintCore

        Public Event onImage(ByVal source As Object, ByVal ie As ImageEventArgs)
        Public Event onStatus(ByVal source As Object, ByVal se As StatusEventArgs)

        Public Sub Initialize()
        End Sub

        Public Sub CaptureInitialize()
        End Sub

        Public Sub SetIdentifyParameters(ByVal limiar As Integer, ByVal rotacao As Integer)
        End Sub

        Public Sub SetVerifyParameters(ByVal limiar As Integer, ByVal rotacao As Integer)
        End Sub

        Public Function Verify(ByVal t1 As FingerprintTemplate, ByVal t2 As FingerprintTemplate, ByRef score As Integer) As Integer
            Throw New NotImplementedException
        End Function

        Public Sub StartEnroll()
        End Sub

        Public Function Enroll(ByVal imagem As FingerprintRawImage, ByVal template As FingerprintTemplate, ByVal formato As GrTemplateFormat) As GrEnrollState
            Throw New NotImplementedException
        End Function

        Public Sub Extract(ByVal imagem As FingerprintRawImage, ByVal template As FingerprintTemplate)
            Throw New NotImplementedException
        End Sub

        Public Sub StartCapture(ByVal source As Object)
        End Sub

        Public Sub StopCapture(ByVal source As Object)
        End Sub

        Public Sub CaptureFinalize()
        End Sub

        Public Sub Finalizer()
        End Sub

    End Class

End Namespace
