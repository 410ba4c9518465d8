Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture.JPEG

''' <summary>
''' Визуальный элемент отображения содержимого WPSave (или изображения)
''' </summary>
''' <remarks>
''' Основное предназначение - отображение WPSave, но можно использовать и как визаульный элемент отображения обычных файлов
''' При передаче в него готового холста
''' </remarks>
Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class BitmapImageBaseItem
        Inherits BaseItem

#Region "Public Properties"

        ''' <summary>
        ''' Битовая карта изображения 
        ''' </summary>
        Public Property BitmapSource As BitmapSource
            Set(value As BitmapSource)

                ' Sixteen-bit-per-channel RGB formats and CMYK are converted to 8-bit BGR
                ' counterparts. Alpha is kept and premultiplied data stays premultiplied. Every
                ' other format is stored unchanged. The value must not be Nothing, because its
                ' Format is read first.
                Select Case value.Format
                    Case System.Windows.Media.PixelFormats.Rgb48
                        Me._BitmapSource = New FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                    Case System.Windows.Media.PixelFormats.Prgba64
                        Me._BitmapSource = New FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Pbgra32, Nothing, 0)
                    Case System.Windows.Media.PixelFormats.Rgba64
                        Me._BitmapSource = New FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Bgra32, Nothing, 0)
                    Case System.Windows.Media.PixelFormats.Cmyk32
                        Me._BitmapSource = New FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                    Case Else
                        Me._BitmapSource = value
                End Select

                ' DPI and pixel size are read from the value as passed, not from the converted
                ' bitmap. So a 1000x800 Rgb48 source still reports Dimensions of 1000x800.
                Me._DPIX = value.DpiX
                Me._DPIY = value.DpiY
                Me._Dimensions = New Size(value.PixelWidth, value.PixelHeight)

                ' Every assignment, whatever the format, resets the buffer state and leaves both
                ' buffer rectangles empty. They never carry values worked out for the previous
                ' source.
                ResetBufferMemory()

                Me._BufferCrop = Rectangle.Empty
                Me._BufferViewRectangle = Rectangle.Empty

            End Set
            Get
                Return Me._BitmapSource
            End Get
        End Property

#End Region

#Region "Protected Properties"

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The copy is built around the same BitmapSource instance this item holds. BaseClone,
        ''' dispatched through the override chain, then copies the resolution and the shared figure
        ''' fields.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem

            Dim result As New BitmapImageBaseItem(Me._BitmapSource)

            BaseClone(result)

            Return result

        End Function

        ''' <summary>
        ''' Поворот изображения (или по часовой стрелке или против в зависимости от значения Me.Degrees)
        ''' </summary>
        Public Overrides Sub Rotate(newSize As SizeF, degrees As Integer)

            ' The base call swaps width and height for 90 and 270, turns the child figures and
            ' adds to Degrees. Here only the rotation flag is recorded; the bitmap pixels are not
            ' turned. The flag holds the angle of the latest call only: two 90-degree calls leave
            ' Rotate_90 while Degrees reaches 180. Any other angle leaves the flag as it was.
            MyBase.Rotate(newSize, degrees)

            Select Case degrees
                Case 90
                    Me._Rotation = RotateDegrees.Rotate_90
                Case 180
                    Me._Rotation = RotateDegrees.Rotate_180
                Case 270
                    Me._Rotation = RotateDegrees.Rotate_270
            End Select

        End Sub

        ''' <summary>
        ''' There is nothing to release for this item type.
        ''' </summary>
        Public Overrides Sub ClearMemory()
        End Sub

        ''' <summary>
        ''' A Region built with no arguments is infinite, so callers receive an unbounded drawing
        ''' region.
        ''' </summary>
        Public Overrides Function DrawingRegion(parent As WPImage, g As Graphics) As Region
            Return New Region
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Базовый объект изображения WPImagePicture
    ''' </summary>
    <Serializable>
    <DebuggerDisplay("PictureBaseItem({Name}): Type={Type.Name}")>
    Public Class PictureBaseItem
        Inherits BaseItem

#Region "Public Properties"


#End Region

#Region "Protected Properties"

        ''' <summary>
        ''' _Image is the reference passed in. _InversColorMatrix is one matrix used by every
        ''' instance, built once in the shared constructor.
        ''' </summary>
        Protected _Image As Image
        Protected Shared _InversColorMatrix As ColorMatrix

#End Region

#Region "Constructors"

        Shared Sub New()

            ' GDI+ multiplies the colour row vector by this matrix and takes the last row as an
            ' offset. Each colour channel becomes 1 minus itself and alpha is kept. For example,
            ' red 0.2 becomes -0.2 + 1 = 0.8, and white turns black.
            _InversColorMatrix = New ColorMatrix(New Single()() {
                                                      New Single() {-1, 0, 0, 0, 0},
                                                      New Single() {0, -1, 0, 0, 0},
                                                      New Single() {0, 0, -1, 0, 0},
                                                      New Single() {0, 0, 0, 1, 0},
                                                      New Single() {1, 1, 1, 0, 1}})

        End Sub

        ''' <summary>
        ''' image must not be Nothing. Resolution and size are taken from it directly, which
        ''' bypasses the clamping in the HorizontalResolution and VerticalResolution setters. So an
        ''' image reporting 0 DPI keeps 0.
        ''' </summary>
        Public Sub New(image As Image)

            Me._Image = image
            Me._DPIX = image.HorizontalResolution
            Me._DPIY = image.VerticalResolution
            Me._Dimensions = image.Size

        End Sub

#End Region

#Region "Overrides Methods"

        ''' <summary>
        ''' parent.Inverse decides between a plain draw and a draw through an ImageAttributes
        ''' carrying the inverting colour matrix. Within each, equal source and target sizes take a
        ''' 1:1 path and any other sizes take the scaled path. Child figures are drawn last, on top
        ''' of the image.
        ''' </summary>
        Public Overrides Sub DrawBase(g As Graphics, parent As WPImage, destRect As Rectangle, srcRect As Rectangle)

            ' Обычный рендеринг
            If Not parent.Inverse Then

                ' Нет маштабирования изображения
                If destRect.Size = srcRect.Size Then
                    ' A failing DrawImage does not leave the paint. Instead the target area is
                    ' filled black and the exception text is written in white with the parent's
                    ' font.
                    Try
                        g.DrawImage(Me._Image, destRect, srcRect, GraphicsUnit.Pixel)
                    Catch ex As Exception
                        g.FillRectangle(Brushes.Black, destRect)
                        TextRenderer.DrawText(g, ex.Message, parent.Font, destRect, Color.White)
                    End Try
                Else

                    ' When scaling, the source rectangle is moved half a pixel up and left so GDI+
                    ' samples at pixel centres. For example, srcRect (10,10,200,100) becomes
                    ' (9.5,9.5,200,100) and the size is unchanged. The 1:1 path needs no shift.
                    Dim srect As RectangleF = srcRect

                    srect.Offset(-0.5F, -0.5F)

                    Try
                        g.DrawImage(Me._Image, destRect, srect, GraphicsUnit.Pixel)
                    Catch ex As Exception
                        g.FillRectangle(Brushes.Black, destRect)
                        TextRenderer.DrawText(g, ex.Message, parent.Font, destRect, Color.White)
                    End Try


                End If

            Else

                ' Штирихфигурный рендеринг

                Using attr As New ImageAttributes

                    ' Режим Inverse
                    If parent.Inverse Then
                        attr.SetColorMatrix(_InversColorMatrix)
                    End If

                    ' The ImageAttributes overload of DrawImage takes the source as separate X, Y,
                    ' width and height values, so the rectangle is unpacked.
                    If destRect.Size = srcRect.Size Then
                        Try
                            g.DrawImage(Me._Image, destRect, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, attr)
                        Catch ex As Exception
                            g.FillRectangle(Brushes.Black, destRect)
                            TextRenderer.DrawText(g, ex.Message, parent.Font, destRect, Color.White)
                        End Try
                    Else
                        Dim srect As RectangleF = srcRect

                        ' The same half-pixel shift as the plain scaled path is applied before the
                        ' coordinates are unpacked.
                        srect.Offset(-0.5F, -0.5F)

                        Try
                            g.DrawImage(Me._Image, destRect, srect.X, srect.Y, srect.Width, srect.Height, GraphicsUnit.Pixel, attr)
                        Catch ex As Exception
                            g.FillRectangle(Brushes.Black, destRect)
                            TextRenderer.DrawText(g, ex.Message, parent.Font, destRect, Color.White)
                        End Try

                    End If

                End Using

            End If

            ' This runs after both branches, even when drawing failed and the error text was
            ' painted, so child figures still appear. The rectangles are passed on, although the
            ' base loop does not use them.
            MyBase.DrawBase(g, parent, destRect, srcRect)
        End Sub

#End Region

#Region "Public Propertues"

        ''' <summary>
        ''' Изображение
        ''' </summary>
        Public Property Image As Image
            Set(value As Image)

                ' The image is replaced by reference and DPI and size are refreshed from it, so
                ' value must not be Nothing. Degrees and the child figures are left as they were.
                Me._Image = value

                Me._DPIX = value.HorizontalResolution
                Me._DPIY = value.VerticalResolution
                Me._Dimensions = value.Size

            End Set
            Get
                Return Me._Image
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Поворот изображения (или по часовой стрелке или против в зависимости от значения Me.Degrees)
        ''' </summary>
        Public Overrides Sub Rotate(newSize As SizeF, degrees As Integer)

            ' RotateFlipType turns clockwise, so 90 maps to Rotate270 and 270 maps to Rotate90. A
            ' positive angle here therefore turns the picture counterclockwise. For example, a
            ' 400x300 image becomes 300x400, which agrees with the swapped Dimensions. The Image
            ' object is changed in place.
            MyBase.Rotate(newSize, degrees)

            Select Case degrees
                Case 90
                    Me._Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
                Case 180
                    Me._Image.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 270
                    Me._Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
            End Select

        End Sub

        ''' <summary>
        ''' Клонирование базового объекта
        ''' </summary>
        Public Overrides Function Clone() As FigureItem

            ' The clone receives the same Image instance. An in-place change such as RotateFlip in
            ' Rotate therefore shows in both items.
            Dim result As New PictureBaseItem(Me._Image)

            BaseClone(result)

            Return result

        End Function

        ''' <summary>
        ''' Nothing is released here; the image stays alive.
        ''' </summary>
        Public Overrides Sub ClearMemory()

        End Sub

        ''' <summary>
        ''' This returns an infinite region, as the bitmap item does.
        ''' </summary>
        Public Overrides Function DrawingRegion(parent As WPImage, g As Graphics) As Region

            Return New Region

        End Function

#End Region

    End Class

    <DebuggerDisplay("BaseItem({Name}): Type={Type.Name}")>
    <Serializable>
    Partial Public MustInherit Class BaseItem

        Inherits FigureItem
        Implements FigureContainer

#Region "Protected Properties"

        ''' <summary>
        ''' The resolution per axis is written directly by derived constructors and setters, and
        ''' through the clamping properties below.
        ''' </summary>
        Protected _DPIX As Double
        Protected _DPIY As Double
        ''' <summary>
        ''' Child figures are drawn and rotated in list order, and each base item gets its own list.
        ''' </summary>
        Protected _Figures As New List(Of FigureItem)
        ''' <summary>
        ''' This is the sum of the rotations applied, kept in the range 0 to 359 by Rotate.
        ''' </summary>
        Protected _Degrees As Integer = 0

#End Region

#Region "Constructors"

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' The live list is returned, so callers add and remove child figures on it directly.
        ''' </summary>
        Public Overridable ReadOnly Property Figures As List(Of FigureItem) Implements FigureContainer.Figures
            Get
                Return _Figures
            End Get
        End Property

        ''' <summary>
        ''' Values of 1.0 or less are replaced by 300. So 0 or 1 becomes 300, while 1.5 is kept.
        ''' </summary>
        Public Overridable Property HorizontalResolution As Double
            Get
                Return Me._DPIX
            End Get
            Set(value As Double)

                Select Case value
                    Case Is <= 1.0
                        value = 300.0
                End Select

                Me._DPIX = value

            End Set
        End Property

        ''' <summary>
        ''' The same rule as HorizontalResolution applies: a vertical DPI of 1.0 or below is stored
        ''' as 300.
        ''' </summary>
        Public Overridable Property VerticalResolution As Double
            Get
                Return Me._DPIY
            End Get
            Set(value As Double)

                Select Case value
                    Case Is <= 1.0
                        value = 300.0
                End Select

                Me._DPIY = value

            End Set
        End Property

#End Region

#Region "Overrides Methods"

        ''' <summary>
        ''' The base item never reports a hit, so point tests against it always fail. Its child
        ''' figures are not asked.
        ''' </summary>
        Public Overrides Function ContainsPoint(p As Point) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' This version ignores both rectangles and only draws the children in list order. Derived
        ''' items draw their image first and then call this, so the figures land on top.
        ''' </summary>
        Public Overridable Sub DrawBase(g As Graphics, parent As WPImage, destRect As Rectangle, srcRect As Rectangle)

            For i As Integer = 0 To _Figures.Count - 1
                _Figures(i).DrawFigure(parent, g)
            Next

        End Sub

        ''' <summary>
        ''' Only the child figures are drawn here; the underlying image is drawn by DrawBase.
        ''' </summary>
        Public Overrides Sub DrawFigure(parent As WPImage, ByVal g As Graphics)

            For i As Integer = 0 To _Figures.Count - 1
                _Figures(i).DrawFigure(parent, g)
            Next

        End Sub

        ''' <summary>
        ''' The selection brush and width are passed unchanged to every child.
        ''' </summary>
        Public Overrides Sub DrawSelectedFigure(parent As WPImage, ByVal g As Graphics, ByVal brush As Brush, width As Integer)

            For i As Integer = 0 To _Figures.Count - 1
                _Figures(i).DrawSelectedFigure(parent, g, brush, width)
            Next

        End Sub

        ''' <summary>
        ''' Dreht das Basisobjekt um 90, 180 oder 270 Grad: bei 90/270 tauschen Breite und Höhe,
        ''' die eigenen Figuren drehen mit, Degrees zählt die Drehung mit.
        ''' </summary>
        Public Overrides Sub Rotate(newSize As SizeF, degrees As Integer)

            ' Only 90, 180 and 270 are accepted. Any other angle, including 0, 360 or -90, returns
            ' before anything changes. 90 and 270 swap width and height; 180 keeps them.
            Select Case degrees
                Case 90, 270
                    _Dimensions = New SizeF(_Dimensions.Height, _Dimensions.Width)
                Case 180
                Case Else
                    Exit Sub
            End Select

            For i As Integer = 0 To _Figures.Count - 1
                ' Children receive the same target size and angle, so they turn with the base.
                _Figures(i).Rotate(newSize, degrees)
            Next

            ' The angle is accumulated modulo 360. For example, 270 followed by 180 gives 450 mod
            ' 360 = 90.
            _Degrees = (_Degrees + degrees) Mod 360

        End Sub

#End Region

#Region "Public Methods"

        Public ReadOnly Property Degrees As Integer
            Get
                Return _Degrees
            End Get
        End Property

        ''' <summary>
        ''' In the container interface, the base item is its own figure.
        ''' </summary>
        Public ReadOnly Property Figure As FigureItem Implements FigureContainer.Figure
            Get
                Return Me
            End Get
        End Property

#End Region

#Region "Protected Methods"

        Protected Overrides Sub BaseClone(fig As FigureItem)
            ' fig must be a BaseItem, or DirectCast throws InvalidCastException. The resolution is
            ' copied before the common figure fields. The child list and Degrees are not copied
            ' here.
            With DirectCast(fig, BaseItem)
                ._DPIX = Me._DPIX
                ._DPIY = Me._DPIY
            End With
            MyBase.BaseClone(fig)
        End Sub

        Public Overrides Sub ClearMemory() Implements FigureContainer.ClearMemory

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Объект, увеличивающий возможности Pen 
    ''' - для сериализации
    ''' - для более удобной работы для геометрических фигур
    ''' </summary>
    <Serializable>
    Public Class PenSerializeable

#Region "Serializeable Structures"

        ''' <summary>
        ''' Only the six Elements values are serialized. The live Matrix is rebuilt from them when
        ''' it is first requested.
        ''' </summary>
        <Serializable>
        Public Class MatrixSerializeable

#Region "Protected Properties"

            ''' <summary>
            ''' After deserialization this field is Nothing, which makes the Matrix property rebuild
            ''' it.
            ''' </summary>
            <NonSerialized>
            Protected _Matrix As Matrix = Nothing

#End Region

#Region "Constructors"

            ''' <summary>
            ''' Clone uses this constructor and fills Elements itself.
            ''' </summary>
            Private Sub New()
            End Sub

            Public Sub New(matrix As Matrix)
                Me._Matrix = matrix
                ' matrix must not be Nothing. Both the given Matrix and its elements are kept, so
                ' the Matrix property returns the original object until it is rebuilt.
                Me.Elements = matrix.Elements
            End Sub

#End Region

#Region "Public Methods"

            Public Function Clone() As MatrixSerializeable
                ' Elements must not be Nothing. Only the array is copied, so the clone builds its
                ' own Matrix from that copy on first access.
                Dim result As New MatrixSerializeable
                result.Elements = DirectCast(Me.Elements.Clone, Single())
                Return result
            End Function

#End Region

#Region "Public Proerties"

            Public ReadOnly Property Matrix As Matrix
                Get

                    If Me._Matrix Is Nothing Then
                        With Me
                            ' Elements are in the order m11, m12, m21, m22, dx, dy, which is the
                            ' constructor's argument order, so the rebuilt matrix equals the
                            ' stored one.
                            Me._Matrix = New Matrix(.Elements(0), .Elements(1), .Elements(2), .Elements(3), .Elements(4), .Elements(5))
                        End With
                    End If

                    Return Me._Matrix

                End Get
            End Property

            Public Elements() As Single

#End Region

        End Class

        ''' <summary>
        ''' The same scheme applies to a Blend: Factors and Positions are serialized and the Blend
        ''' object is rebuilt when needed.
        ''' </summary>
        <Serializable>
        Public Class BlendSerializeable

#Region "Protected Properties"

            <NonSerialized>
            Protected _Blend As Blend

#End Region

#Region "Constructors"

            Private Sub New()
            End Sub

            Public Sub New(blend As Blend)
                Me._Blend = blend
                ' blend must not be Nothing.
                Me.Factors = blend.Factors
                Me.Positions = blend.Positions
            End Sub

#End Region

#Region "Public Properties"

            Public ReadOnly Property Blend As Blend
                Get

                    ' After deserialization or Clone, a new Blend is assembled from the stored
                    ' arrays.
                    If Me._Blend Is Nothing Then
                        Me._Blend = New Blend
                        With Me
                            Me._Blend.Factors = .Factors
                            Me._Blend.Positions = .Positions
                        End With
                    End If

                    Return Me._Blend

                End Get
            End Property

#End Region

#Region "Public Methos"

            ''' <summary>
            ''' Both arrays are copied, so neither may be Nothing. The clone's Blend is built on
            ''' first access.
            ''' </summary>
            Public Function Clone() As BlendSerializeable
                Dim result As New BlendSerializeable
                result.Factors = DirectCast(Me.Factors.Clone, Single())
                result.Positions = DirectCast(Me.Positions.Clone, Single())
                Return result
            End Function

#End Region

            Public Factors() As Single
            Public Positions() As Single

        End Class

        ''' <summary>
        ''' The same scheme applies to a ColorBlend, storing Colors and Positions.
        ''' </summary>
        <Serializable>
        Public Class ColorBlendSerializeable

#Region "Protected Properties"

            <NonSerialized>
            Protected _Blend As ColorBlend

#End Region

#Region "Constructors"

            Private Sub New()
            End Sub

            Public Sub New(blend As ColorBlend)
                Me._Blend = blend
                Me.Colors = blend.Colors
                Me.Positions = blend.Positions
            End Sub

#End Region

#Region "Public Properties"

            Public ReadOnly Property Blend As ColorBlend
                Get

                    ' When no live object exists, a ColorBlend is assembled from the stored
                    ' arrays.
                    If Me._Blend Is Nothing Then
                        Me._Blend = New ColorBlend
                        With Me
                            Me._Blend.Colors = .Colors
                            Me._Blend.Positions = .Positions
                        End With
                    End If

                    Return Me._Blend

                End Get
            End Property

            ''' <summary>
            ''' Colors and Positions are copied and must not be Nothing. The clone's ColorBlend is
            ''' rebuilt lazily.
            ''' </summary>
            Public Function Clone() As ColorBlendSerializeable
                Dim result As New ColorBlendSerializeable
                result.Colors = DirectCast(Me.Colors.Clone, Color())
                result.Positions = DirectCast(Me.Positions.Clone, Single())
                Return result
            End Function

#End Region

            Public Colors() As Color
            Public Positions() As Single

        End Class

#End Region

#Region "Pubic Enums"

        ''' <summary>
        ''' None and PathGradientBrush have no rebuild of their own in the Pen property. Both end up
        ''' as a solid brush of ForeColor.
        ''' </summary>
        Public Enum BrushType
            None
            SolidBrush
            TextureBrush
            HatchBrush
            LinearGradientBrush
            PathGradientBrush
        End Enum

#End Region

#Region "Protected Propertues"

        ''' <summary>
        ''' The live Pen is excluded from serialization and rebuilt by the Pen property from the
        ''' public fields.
        ''' </summary>
        <NonSerialized>
        Protected _Pen As Pen

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Clone uses this constructor and sets every field itself.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' pen must not be Nothing. The cases are tested in order and the first match wins. A brush
        ''' of any other kind leaves Type at None, so the rebuilt pen is a solid ForeColor pen. Only
        ''' the width and brush settings are read; dash style and caps are not stored.
        ''' </summary>
        Public Sub New(pen As Pen)
            Me._Pen = pen
            Me.Width = pen.Width

            Select Case True
                Case TypeOf pen.Brush Is SolidBrush
                    Me.Type = BrushType.SolidBrush
                    With DirectCast(pen.Brush, SolidBrush)
                        Me.ForeColor = .Color
                    End With
                Case TypeOf pen.Brush Is TextureBrush
                    Me.Type = BrushType.TextureBrush
                    With DirectCast(pen.Brush, TextureBrush)
                        Me.Image = .Image
                        Me.WrapMode = .WrapMode
                        ' The texture's image reference, wrap mode and transform elements are
                        ' stored.
                        Me.Matrix = New MatrixSerializeable(.Transform)
                    End With
                Case TypeOf pen.Brush Is HatchBrush
                    Me.Type = BrushType.HatchBrush
                    With DirectCast(pen.Brush, Drawing2D.HatchBrush)
                        Me.BackColor = .BackgroundColor
                        Me.ForeColor = .ForegroundColor
                        Me.HatchStyle = .HatchStyle
                    End With
                Case TypeOf pen.Brush Is LinearGradientBrush
                    Me.Type = BrushType.LinearGradientBrush
                    With DirectCast(pen.Brush, Drawing2D.LinearGradientBrush)
                        ' Blend, interpolation colours, the linear colours and the rectangle are
                        ' all captured. The Pen property rebuilds from Rectangle, Colors, Blend,
                        ' Matrix, GammaCorrection and WrapMode only.
                        Me.Blend = New BlendSerializeable(.Blend)
                        Me.GammaCorrection = .GammaCorrection
                        Me.InterpolationColors = New ColorBlendSerializeable(.InterpolationColors)
                        Me.Colors = .LinearColors
                        Me.Rectangle = .Rectangle
                        Me.Matrix = New MatrixSerializeable(.Transform)
                        Me.WrapMode = .WrapMode
                    End With
                Case TypeOf pen.Brush Is PathGradientBrush
                    Me.Type = BrushType.LinearGradientBrush
                    ' A PathGradientBrush stops construction with NotSupportedException.
                    Throw New NotSupportedException("Тип LinearGradientBrush пока не поддерживается")
            End Select

        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The cached pen is dropped, and the next Pen access rebuilds it from the fields. Call
        ''' this after changing a field such as Width, as ConvertToWorld does; otherwise the old pen
        ''' keeps being returned.
        ''' </summary>
        Public Sub Update()

            Me._Pen = Nothing

        End Sub

        ''' <summary>
        ''' Image, Matrix, Blend, InterpolationColors and Colors are duplicated and the value fields
        ''' are copied. _Pen is not copied, so the clone builds its own pen on first access.
        ''' </summary>
        Public Function Clone() As PenSerializeable

            Dim result As New PenSerializeable

            With result

                .Type = Me.Type
                .Width = Me.Width
                .ForeColor = Me.ForeColor
                .BackColor = Me.BackColor

                If Me.Image IsNot Nothing Then
                    .Image = DirectCast(Me.Image.Clone(), Image)
                End If

                .WrapMode = Me.WrapMode

                If Me.Matrix IsNot Nothing Then
                    .Matrix = Me.Matrix.Clone()
                End If

                .HatchStyle = Me.HatchStyle

                If Me.Blend IsNot Nothing Then
                    .Blend = Me.Blend.Clone()
                End If

                .GammaCorrection = Me.GammaCorrection

                If Me.InterpolationColors IsNot Nothing Then
                    .InterpolationColors = Me.InterpolationColors.Clone()
                End If

                If Me.Colors IsNot Nothing Then
                    .Colors = DirectCast(Me.Colors.Clone(), Color())
                End If

                .Rectangle = Me.Rectangle
                .CenterPoint = Me.CenterPoint
                .FocusScales = Me.FocusScales

            End With

            Return result

        End Function

#End Region

        ''' <summary>
        ''' Der Stift. Nach Update oder nach dem Laden (der Stift wird nicht serialisiert) wird er
        ''' aus den gespeicherten Feldern neu gebaut.
        ''' </summary>
        Public ReadOnly Property Pen As Pen
            Get
                ' The pen is built once and cached until Update. A texture needs Image set. A
                ' linear gradient needs at least two Colors, uses angle 0 and takes only the first
                ' two. Any other Type, including None and PathGradientBrush, gives a SolidBrush of
                ' ForeColor.
                If _Pen Is Nothing Then
                    Dim b As Brush
                    Select Case Me.Type
                        Case BrushType.TextureBrush
                            Dim tb As New TextureBrush(Me.Image, Me.WrapMode)
                            If Me.Matrix IsNot Nothing Then tb.Transform = Me.Matrix.Matrix
                            b = tb
                        Case BrushType.HatchBrush
                            b = New HatchBrush(Me.HatchStyle, Me.ForeColor, Me.BackColor)
                        Case BrushType.LinearGradientBrush
                            Dim lb As New LinearGradientBrush(Me.Rectangle, Me.Colors(0), Me.Colors(1), 0.0F)
                            lb.GammaCorrection = Me.GammaCorrection
                            If Me.Blend IsNot Nothing Then lb.Blend = Me.Blend.Blend
                            If Me.Matrix IsNot Nothing Then lb.Transform = Me.Matrix.Matrix
                            lb.WrapMode = Me.WrapMode
                            b = lb
                        Case Else
                            b = New SolidBrush(Me.ForeColor)
                    End Select
                    _Pen = New Pen(b, Me.Width)
                End If
                Return _Pen
            End Get
        End Property

#Region "Public Properties"

        ''' <summary>
        ''' These public fields are the serialized state the pen is rebuilt from; Width defaults to
        ''' 1.
        ''' </summary>
        Public Type As BrushType = BrushType.None
        Public Width As Single = 1.0
        Public ForeColor As Color
        Public BackColor As Color
        Public Image As Image = Nothing
        Public WrapMode As WrapMode
        Public Matrix As MatrixSerializeable
        Public HatchStyle As HatchStyle
        Public Blend As BlendSerializeable
        Public GammaCorrection As Boolean
        Public InterpolationColors As ColorBlendSerializeable
        Public Colors() As Color
        Public Rectangle As RectangleF
        Public CenterPoint As PointF
        Public FocusScales As PointF

#End Region

    End Class

    <Serializable>
    <DebuggerDisplay("FigureItem({Name}): Type={Type.Name}")>
    Partial Public MustInherit Class FigureItem

#Region "Shared Fields"

        <NonSerialized>
        Public Shared MouseSensitivity As Integer = 6

        <NonSerialized>
        Public Shared IsPreviewPrint As Boolean = False
#End Region

#Region "Protected Properties"

        Protected _Name As String
        Protected _Origin As PointF
        Protected _Dimensions As SizeF
        ''' <summary>
        ''' This may be Nothing, so BaseClone and ConvertToWorld check it before use.
        ''' </summary>
        Protected _Pen As PenSerializeable

        Protected _ReadOnly As Boolean

        ''' <summary>
        ''' This is not serialized, so a loaded figure comes back unselected. BaseClone does not
        ''' copy it either.
        ''' </summary>
        <NonSerialized>
        Protected _Selected As Boolean = False

        ''' <summary>
        ''' Видимый данного объекта
        ''' </summary>
        Public Overridable Property Visible As Boolean = True

        Protected _OriginPosition As ContentAlignment = ContentAlignment.MiddleCenter

        Protected _ScaleWork As Boolean
        Protected _ScaleFactor As Single = 1.0
        Protected _ScaleOrigin As New Point

        ''' <summary>
        ''' This is not serialized, so after loading it reads False and ConvertToWorld will scale
        ''' the loaded values again.
        ''' </summary>
        <NonSerialized>
        Protected _IsWorld As Boolean = False

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Only derived classes construct figures.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

#Region "Overrides Methods"

        ''' <summary>
        ''' Клонирует объект
        ''' </summary>
        Public MustOverride Function Clone() As FigureItem

        Public MustOverride Function DrawingRegion(parent As WPImage, g As Graphics) As Region

        Public MustOverride Sub DrawFigure(parent As WPImage, g As Graphics)

        Public MustOverride Sub DrawSelectedFigure(parent As WPImage, g As Graphics, brush As Brush, width As Integer)

        Public MustOverride Sub ClearMemory()

        Public MustOverride Function ContainsPoint(p As Point) As Boolean

        Public MustOverride Sub Rotate(newSize As SizeF, degrees As Integer)

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Common state is copied into an already constructed figure; derived overrides copy their
        ''' own fields and then call this. A pen whose Clone throws is skipped without notice, which
        ''' leaves the copy's _Pen unset. Visible and the selection flag are not copied.
        ''' </summary>
        Protected Overridable Sub BaseClone(fig As FigureItem)

            With fig

                ._Name = Me._Name
                ._Origin = Me._Origin
                ._Dimensions = Me._Dimensions

                If Me._Pen IsNot Nothing Then
                    Try
                        ._Pen = Me._Pen.Clone
                    Catch
                    End Try
                End If

                ' The value goes through the overridable ReadOnly setter rather than the field.
                .[ReadOnly] = Me._ReadOnly

                ._OriginPosition = Me._OriginPosition

                ._ScaleWork = Me._ScaleWork
                ._ScaleFactor = Me._ScaleFactor
                ._ScaleOrigin = Me._ScaleOrigin
                ._IsWorld = Me._IsWorld
                ._IsTemplate = Me._IsTemplate

            End With

        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Pen width, size and origin are multiplied by 1440 and divided by the given screen value,
        ''' once per object. With scrW 96, a width of 48 becomes 720 and origin X 10 becomes 150.
        ''' The pen width uses scrW only. A zero scrW or scrH gives infinite values.
        ''' </summary>
        Public Overridable Sub ConvertToWorld(scrW As Double, scrH As Double)

            If Not Me._IsWorld Then

                If Me._Pen IsNot Nothing Then
                    ' Update must follow the width change, otherwise the cached Pen keeps the old
                    ' width.
                    Me._Pen.Width = Me._Pen.Width * 1440 / scrW
                    Me._Pen.Update()
                End If

                Me._Dimensions.Width = Me._Dimensions.Width * 1440 / scrW
                Me._Dimensions.Height = Me._Dimensions.Height * 1440 / scrH

                Me._Origin.X = Me._Origin.X * 1440 / scrW
                Me._Origin.Y = Me._Origin.Y * 1440 / scrH

                ' This marks the object so a second call does nothing.
                Me._IsWorld = True

            End If

        End Sub

#End Region

        Public Overridable Property [ReadOnly] As Boolean
            Get
                ' A hidden figure always reports read-only, while the setter only stores
                ' _ReadOnly, so hiding and showing a figure keeps its own flag. For example,
                ' _ReadOnly False with Visible False gives True; with Visible True again it gives
                ' False.
                Return Me._ReadOnly Or (Not Me._Visible)
            End Get
            Set(value As Boolean)
                Me._ReadOnly = value
            End Set
        End Property

    End Class

End Class
