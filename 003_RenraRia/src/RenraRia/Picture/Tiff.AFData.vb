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
        ''' <summary>PictureSize is the saved picture's own size (not that of the sensor or a preview).</summary>
        Public OriginalPictureSize As Boolean
        ''' <summary>The area was used for focusing.</summary>
        Public Active As Boolean
        ''' <summary>The area was chosen by the photographer.</summary>
        Public Preference As Boolean
        Friend _Type As DrawType
        ''' <summary>The region (MWGRegion, MPRegion) this area belongs to.</summary>
        Public Parent As Object
        ''' <summary>The area as a rectangle around AFCenter.</summary>
        Public ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(AFCenter.X - AFSize.Width \ 2, AFCenter.Y - AFSize.Height \ 2, AFSize.Width, AFSize.Height)
            End Get
        End Property
    End Structure
End Class
End Namespace
