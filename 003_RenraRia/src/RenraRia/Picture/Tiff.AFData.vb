Namespace RenraRia.Picture
Partial Public Class Tiff
    Partial Public Structure AFData
        ''' <summary>
        ''' Shape of an autofocus area or region.
        ''' </summary>
        Public Enum DrawType
            Point
            Rectangle
            Circle
        End Enum

        ''' <summary>Centre of the area in pixels of PictureSize.</summary>
        Public AFCenter As Point
        ''' <summary>Size of the area in pixels of PictureSize.</summary>
        Public AFSize As Size
        ''' <summary>Size of the picture the area refers to.</summary>
        Public PictureSize As Size
        ''' <summary>The area was used for focusing.</summary>
        Public Active As Boolean
        ''' <summary>The area was chosen by the photographer.</summary>
        Public Preference As Boolean
        Friend _Type As DrawType
        ''' <summary>The object the area belongs to (e.g. an MWG region).</summary>
        Public Parent As Object

        ''' <summary>The area as a rectangle in pixels of PictureSize.</summary>
        Public ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(AFCenter.X - AFSize.Width \ 2, AFCenter.Y - AFSize.Height \ 2, AFSize.Width, AFSize.Height)
            End Get
        End Property

        ''' <summary>The area in pixels of a picture of another size (unchanged where PictureSize is not known).</summary>
        Public Function Scale(ByVal NewSize As Size) As AFData
            Dim r As AFData = Me
            If PictureSize.IsEmpty OrElse NewSize.IsEmpty Then Return r
            Dim fx As Double = NewSize.Width / PictureSize.Width, fy As Double = NewSize.Height / PictureSize.Height
            r.AFCenter = New Point(CInt(AFCenter.X * fx), CInt(AFCenter.Y * fy))
            r.AFSize = New Size(CInt(AFSize.Width * fx), CInt(AFSize.Height * fy))
            r.PictureSize = NewSize
            Return r
        End Function

        ''' <summary>The area in the picture turned clockwise by the given degrees.</summary>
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
    End Structure
End Class
End Namespace
