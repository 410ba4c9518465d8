' Stand-in for the Accord.NET face detector (Accord.Vision.Detection), which no package source here serves.
' It holds the detector's settings that RenraRia.Picture.FaceDetection.FaceDetection sets and reads, so the
' code runs; it finds no faces (it has no Haar cascade data and runs no detection).
Namespace Accord.Vision.Detection

    Public Enum ObjectDetectorSearchMode
        [Default] = 0
        [Single] = 1
        NoOverlap = 2
        Average = 3
    End Enum

    Public Enum ObjectDetectorScalingMode
        GreaterToSmaller = 0
        SmallerToGreater = 1
    End Enum

    Public Class HaarCascade
    End Class

    Public Class HaarObjectDetector
        Public Sub New(ByVal cascade As HaarCascade, ByVal minSize As Integer)
            Me.MinSize = New Drawing.Size(minSize, minSize)
        End Sub

        Public Property ScalingFactor As Single = 1.2F
        Public Property Suppression As Integer = 2
        Public Property UseParallelProcessing As Boolean
        Public Property SearchMode As ObjectDetectorSearchMode = ObjectDetectorSearchMode.NoOverlap
        Public Property ScalingMode As ObjectDetectorScalingMode = ObjectDetectorScalingMode.SmallerToGreater
        Public Property MinSize As Drawing.Size
        Public Property MaxSize As Drawing.Size

        ' The faces found in the picture: none, as this stand-in runs no detection.
        Public Function ProcessFrame(ByVal Image As Drawing.Bitmap) As Drawing.Rectangle()
            Return New Drawing.Rectangle() {}
        End Function
    End Class

End Namespace

Namespace Accord.Vision.Detection.Cascades
    Public Class FaceHaarCascade
        Inherits HaarCascade
    End Class
End Namespace
