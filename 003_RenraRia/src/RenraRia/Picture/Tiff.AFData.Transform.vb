Namespace RenraRia.Picture
Partial Public Class Tiff
    Partial Public Structure AFData
        ''' <summary>
        ''' Spiegelung eines Feldes im Bild.
        ''' </summary>
        Public Enum eFlip
            None
            FlipX
            FlipY
        End Enum

        ''' <summary>
        ''' Das Feld für ein Bild der Größe NewSize: Mitte und Größe wachsen im Verhältnis zu PictureSize.
        ''' Ohne PictureSize bleibt das Feld, wie es ist.
        ''' </summary>
        Public Function Scale(ByVal NewSize As Size) As AFData
            Dim r As AFData = Me
            If PictureSize.Width <= 0 OrElse PictureSize.Height <= 0 Then Return r
            Dim fx As Double = NewSize.Width / PictureSize.Width
            Dim fy As Double = NewSize.Height / PictureSize.Height
            r.AFCenter = New Point(CInt(AFCenter.X * fx), CInt(AFCenter.Y * fy))
            r.AFSize = New Size(CInt(AFSize.Width * fx), CInt(AFSize.Height * fy))
            r.PictureSize = NewSize
            Return r
        End Function

        ''' <summary>
        ''' Das Feld im um Degrees im Uhrzeigersinn gedrehten Bild; bei 90 und 270 Grad tauschen
        ''' Breite und Höhe von Feld und Bild.
        ''' </summary>
        Public Function Rotate(ByVal Degrees As JPEG.RotateDegrees) As AFData
            Dim r As AFData = Me
            Dim w As Integer = PictureSize.Width, h As Integer = PictureSize.Height
            Select Case Degrees
                Case JPEG.RotateDegrees.Rotate_90
                    r.AFCenter = New Point(h - AFCenter.Y, AFCenter.X)
                    r.AFSize = New Size(AFSize.Height, AFSize.Width)
                    r.PictureSize = New Size(h, w)
                Case JPEG.RotateDegrees.Rotate_180
                    r.AFCenter = New Point(w - AFCenter.X, h - AFCenter.Y)
                Case JPEG.RotateDegrees.Rotate_270
                    r.AFCenter = New Point(AFCenter.Y, w - AFCenter.X)
                    r.AFSize = New Size(AFSize.Height, AFSize.Width)
                    r.PictureSize = New Size(h, w)
            End Select
            Return r
        End Function

        ''' <summary>
        ''' Das Feld im gespiegelten Bild (FlipX: links und rechts, FlipY: oben und unten).
        ''' </summary>
        Public Function Flip(ByVal Direction As eFlip) As AFData
            Dim r As AFData = Me
            Select Case Direction
                Case eFlip.FlipX
                    r.AFCenter = New Point(PictureSize.Width - AFCenter.X, AFCenter.Y)
                Case eFlip.FlipY
                    r.AFCenter = New Point(AFCenter.X, PictureSize.Height - AFCenter.Y)
            End Select
            Return r
        End Function
    End Structure
End Class
End Namespace
