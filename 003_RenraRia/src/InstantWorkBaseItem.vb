' Draws a bitmap as a figure item. Depending on state, it shows info text, a "no image"
' placeholder, the full image, or a separately supplied crop image inside the figure rectangle.
' When the environment asks for it, the colours are inverted. DrawBase remembers the last view and
' source rectangles, raises ChangeView when either changes, and exposes them through
' GetViewRectangles. Assigning Image keeps the pixel size, dimensions and DPI in step with the
' bitmap. Rotate turns the base figure and the bitmap together, and Clone shares the same bitmap
' object with the copy.
Imports WPImage

<Serializable, System.Diagnostics.DebuggerDisplay("InstantWorkBaseItem({Name}): Type={Type.Name}")>
Public Class InstantWorkBaseItem
    Inherits BaseItem


    ''' <summary>
    ''' Raised from DrawBase only when the figure or source rectangle differs from the previous
    ''' draw, so listeners hear about scroll or zoom changes rather than every repaint.
    ''' </summary>
    Public Event ChangeView(ByVal Sender As InstantWorkBaseItem, ByVal View As Rectangle, ByVal Source As Rectangle)

    Protected _Image As Image
    'Eine Kopie des Originals. Da es sich um eine Referenz handelt, kann die Cropp-Grafik erstellt und über das Original erstellt werden.
    Protected _CropImage As Image
    Protected _ImageSize As Size
    ''' <summary>
    ''' Both rectangles start empty and are filled by DrawBase; GetViewRectangles and the Image
    ''' setter read them.
    ''' </summary>
    Protected _LastViewRectangle As Rectangle
    Protected _LastSourceRectangle As Rectangle
    ''' <summary>
    ''' Read once per instance when the object is created, so switching the resource language later
    ''' does not change an existing item.
    ''' </summary>
    Protected _NoImageText As String = frmWorkImage.Resources(frmWorkImage.ResourceIndex.NoImageLoaded)
    ''' <summary>
    ''' Maps each colour channel to 1 minus its value while alpha passes unchanged. For example, red
    ''' 0.2 becomes -0.2 + 1 = 0.8, so white turns black and black turns white.
    ''' </summary>
    Protected Shared _InversColorMatrix As New Drawing.Imaging.ColorMatrix(New Single()() {
        New Single() {-1, 0, 0, 0, 0},
        New Single() {0, -1, 0, 0, 0},
        New Single() {0, 0, -1, 0, 0},
        New Single() {0, 0, 0, 1, 0},
        New Single() {1, 1, 1, 0, 1}})

    ''' <summary>
    ''' A Size left at Nothing becomes an empty Size, giving zero dimensions until an Image is
    ''' assigned.
    ''' </summary>
    Public Sub New(Optional ByVal Size As Size = Nothing, Optional ByVal DPIX As Double = 96, Optional ByVal DPIY As Double = 96)
        MyBase.New()
        _ImageSize = Size
        _DPIX = DPIX
        _DPIY = DPIY
        _Dimensions = CType(_ImageSize, SizeF)
    End Sub


    ''' <summary>
    ''' Returns False while either cached rectangle is still empty, for example before the first
    ''' DrawBase. The ByRef arguments are overwritten even when False is returned.
    ''' </summary>
    Public Function GetViewRectangles(ByRef View As Rectangle, ByRef Source As Rectangle) As Boolean
        View = _LastViewRectangle
        Source = _LastSourceRectangle
        If View.IsEmpty Then Return False
        If Source.IsEmpty Then Return False
        Return True
    End Function

    Private _InfoText As String
    Public Property InfoText As String
        Get
            Return _InfoText
        End Get
        Set(value As String)
            _InfoText = value
        End Set
    End Property

    Public Overrides Sub DrawBase(ByVal g As Graphics, ByVal Environment As WPImage, ByVal FigureRectangle As Rectangle, ByVal Source As Rectangle)
        ' The cache is updated before the event is raised, so a handler that calls
        ' GetViewRectangles already sees the new values.
        If (FigureRectangle <> _LastViewRectangle) OrElse (Source <> _LastSourceRectangle) Then
            _LastSourceRectangle = Source
            _LastViewRectangle = FigureRectangle
            RaiseEvent ChangeView(Me, FigureRectangle, Source)
        End If
        ' Non-empty info text replaces all image drawing and returns early, which also skips
        ' MyBase.DrawBase for this paint.
        If Not String.IsNullOrEmpty(InfoText) Then
            g.FillRectangle(Brushes.Black, FigureRectangle)
            TextRenderer.DrawText(g, InfoText, Environment.Font, FigureRectangle, Color.White)
            Return
        End If
        If Not Environment.Inverse Then
            ' The unscaled path runs when view and source have equal size, or whenever a crop
            ' image exists. A crop image is always stretched whole into the figure rectangle and
            ' ignores Source.
            If FigureRectangle.Size = Source.Size OrElse (_CropImage IsNot Nothing) Then
                Try
                    If (_Image Is Nothing) AndAlso (_CropImage Is Nothing) Then
                        g.FillRectangle(Brushes.Gray, FigureRectangle)
                        TextRenderer.DrawText(g, _NoImageText, Environment.Font, FigureRectangle, Color.White)
                    ElseIf (_CropImage Is Nothing) Then
                        g.DrawImage(_Image, FigureRectangle, Source, GraphicsUnit.Pixel)
                    Else
                        g.DrawImage(_CropImage, FigureRectangle, New Rectangle(Point.Empty, CropImage.Size), GraphicsUnit.Pixel)
                    End If
                Catch ex As Exception
                    g.FillRectangle(Brushes.Black, FigureRectangle)
                    TextRenderer.DrawText(g, ex.Message, Environment.Font, FigureRectangle, Color.White)
                End Try
            Else 'Resizing
                ' Reached only when the sizes differ and there is no crop image. The source is
                ' shifted half a pixel up and left, and the RectangleF overload is used so the
                ' fractional offset survives scaling.
                Dim _Source As RectangleF = Source
                _Source.Offset(-0.5F, -0.5F)
                Try
                    If (_Image IsNot Nothing) Then
                        g.DrawImage(_Image, FigureRectangle, _Source, GraphicsUnit.Pixel)
                    Else
                        g.FillRectangle(Brushes.Gray, FigureRectangle)
                        TextRenderer.DrawText(g, _NoImageText, Environment.Font, FigureRectangle, Color.White)
                    End If
                Catch ex As Exception
                    g.FillRectangle(Brushes.Black, FigureRectangle)
                    TextRenderer.DrawText(g, ex.Message, Environment.Font, FigureRectangle, Color.White)
                End Try
            End If
        Else
            ' The ImageAttributes carries the inversion matrix and is disposed in the Finally
            ' block whichever branch runs.
            Dim Att As New Drawing.Imaging.ImageAttributes
            Try

                If Environment.Inverse Then Att.SetColorMatrix(_InversColorMatrix)
                ' Here the size test comes first, so with inversion a crop image is used only when
                ' view and source sizes match. Otherwise the main image is scaled.
                If (FigureRectangle.Size <> Source.Size) Then 'Resize
                    Dim _Source As RectangleF = Source
                    _Source.Offset(-0.5F, -0.5F)
                    Try
                        If (_Image IsNot Nothing) Then
                            g.DrawImage(_Image, FigureRectangle, _Source.X, _Source.Y, _Source.Width, _Source.Height, GraphicsUnit.Pixel, Att)
                        Else
                            g.FillRectangle(Brushes.Gray, FigureRectangle)
                            TextRenderer.DrawText(g, _NoImageText, Environment.Font, FigureRectangle, Color.White)
                        End If
                    Catch ex As Exception
                        g.FillRectangle(Brushes.Black, FigureRectangle)
                        TextRenderer.DrawText(g, ex.Message, Environment.Font, FigureRectangle, Color.White)
                    End Try
                Else
                    Try
                        If (_Image Is Nothing) AndAlso (_CropImage Is Nothing) Then
                            g.FillRectangle(Brushes.Gray, FigureRectangle)
                            TextRenderer.DrawText(g, _NoImageText, Environment.Font, FigureRectangle, Color.White)
                        ElseIf (_CropImage Is Nothing) Then
                            g.DrawImage(_Image, FigureRectangle, Source.X, Source.Y, Source.Width, Source.Height, GraphicsUnit.Pixel, Att)
                        Else
                            g.DrawImage(_CropImage, FigureRectangle, 0, 0, _CropImage.Width, _CropImage.Height, GraphicsUnit.Pixel, Att)
                        End If
                    Catch ex As Exception
                        g.FillRectangle(Brushes.Black, FigureRectangle)
                        TextRenderer.DrawText(g, ex.Message, Environment.Font, FigureRectangle, Color.White)
                    End Try
                End If
            Finally
                If (Att IsNot Nothing) Then
                    Att.Dispose()
                End If
            End Try
        End If
        ' The base drawing runs after the image, so anything it paints sits on top.
        MyBase.DrawBase(g, Environment, FigureRectangle, Source)
    End Sub

    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(value As Image)
            ' With a null image, the sizes fall back to the last drawn source and view rectangles
            ' and the DPI is set to 1.
            _Image = value
            If (_Image IsNot Nothing) Then
                _ImageSize = value.Size
                _Dimensions = value.Size
                _DPIX = value.HorizontalResolution
                _DPIY = value.VerticalResolution
                _Dimensions = value.Size
            Else
                _ImageSize = _LastSourceRectangle.Size
                _Dimensions = _LastViewRectangle.Size
                _DPIX = 1
                _DPIY = 1
            End If
        End Set
    End Property

    Public Property CropImage As Image
        Get
            Return _CropImage
        End Get
        Set(value As Image)
            _CropImage = value

        End Set
    End Property

    ''' <summary>
    ''' The base geometry is rotated even without a bitmap. Direction values other than 90, 180 or
    ''' 270 leave the pixels untouched. 90 maps to Rotate270FlipNone, and RotateFlip changes the
    ''' shared Image object in place.
    ''' </summary>
    Public Overrides Sub Rotate(ByVal Center As SizeF, ByVal Direction As Integer)
        MyBase.Rotate(Center, Direction)
        If (_Image Is Nothing) Then Return
        Select Case Direction
            Case 90
                _Image.RotateFlip(Drawing.RotateFlipType.Rotate270FlipNone)
            Case 180
                _Image.RotateFlip(Drawing.RotateFlipType.Rotate180FlipNone)
            Case 270
                _Image.RotateFlip(Drawing.RotateFlipType.Rotate90FlipNone)
        End Select
    End Sub

    Public Overrides Function Clone() As FigureItem
        Dim it As New InstantWorkBaseItem(_ImageSize, _DPIX, _DPIY)
        ' Only the reference is copied, so a rotation on either item turns the pixels seen by
        ' both.
        it._Image = _Image
        BaseClone(it)
        Return it
    End Function

    Public Overrides Sub ClearMemory()
    End Sub

    ''' <summary>
    ''' The parameterless Region constructor yields an infinite region in GDI+. Neither argument is
    ''' used.
    ''' </summary>
    Public Overrides Function DrawingRegion(ByVal Environment As WPImage, ByVal g As Graphics) As Region
        Return New Region
    End Function




End Class
