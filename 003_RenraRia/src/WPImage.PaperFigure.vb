Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class GroupFigure
        Inherits FigureItem
        Implements FigureContainer

#Region "Properties"
        ''' <summary>
        ''' Moves the dragged point onto the side of Origin that OriginPosition allows, then turns
        ''' the span between the two into Dimensions. A centred axis measures only half the figure,
        ''' so that span is doubled there. For example, with MiddleCenter, Origin (100,100) and
        ''' Value (130,120), the span is 30 x 20 and Resize sets 60 x 40. ResizeHorizontal and
        ''' ResizeVertical change only one axis and keep the current value of the other. The result
        ''' is True in every case.
        ''' </summary>
        Public Overrides Function SetSizePoint(ByVal Value As Drawing.Point, Optional ByVal Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional ByVal Constrained As Boolean = False) As Boolean
            Dim O As PointF = Origin
            Dim P As PointF = Value
            Dim tOP = OriginPosition
            ' With a left alignment the point cannot go left of the origin, and with a right
            ' alignment it cannot go right of it. Top alignments stop it above the origin and
            ' bottom alignments stop it below. MiddleCenter leaves both axes free.
            Select Case tOP
                Case Drawing.ContentAlignment.BottomLeft
                    If P.X < O.X Then P.X = O.X
                    If P.Y > O.Y Then P.Y = O.Y
                Case Drawing.ContentAlignment.BottomCenter
                    If P.Y > O.Y Then P.Y = O.Y
                Case Drawing.ContentAlignment.BottomRight
                    If P.X > O.X Then P.X = O.X
                    If P.Y > O.Y Then P.Y = O.Y
                Case Drawing.ContentAlignment.MiddleLeft
                    If P.X < O.X Then P.X = O.X
                Case Drawing.ContentAlignment.MiddleCenter
                Case Drawing.ContentAlignment.MiddleRight
                    If P.X > O.X Then P.X = O.X
                Case Drawing.ContentAlignment.TopLeft
                    If P.X < O.X Then P.X = O.X
                    If P.Y < O.Y Then P.Y = O.Y
                Case Drawing.ContentAlignment.TopCenter
                    If P.Y < O.Y Then P.Y = O.Y
                Case Drawing.ContentAlignment.TopRight
                    If P.X > O.X Then P.X = O.X
                    If P.Y < O.Y Then P.Y = O.Y
            End Select
            ' Abs makes the span positive whichever way the point lies from the origin.
            Dim size As New SizeF(Math.Abs(P.X - O.X), Math.Abs(P.Y - O.Y))
            Select Case OriginPosition
                Case Drawing.ContentAlignment.TopLeft, Drawing.ContentAlignment.TopRight, Drawing.ContentAlignment.BottomLeft, Drawing.ContentAlignment.BottomRight
                    Select Case Type
                        Case ChangeFigureMode.Resize : Dimensions = size
                        Case ChangeFigureMode.ResizeHorizontal : Dimensions = New SizeF(size.Width, Dimensions.Height)
                        Case ChangeFigureMode.ResizeVertical : Dimensions = New SizeF(Dimensions.Width, size.Height)
                    End Select
                Case Drawing.ContentAlignment.TopCenter, Drawing.ContentAlignment.BottomCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize : Dimensions = size
                        Case ChangeFigureMode.ResizeHorizontal : Dimensions = New SizeF(size.Width * 2, Dimensions.Height)
                        Case ChangeFigureMode.ResizeVertical : Dimensions = New SizeF(Dimensions.Width, size.Height)
                    End Select
                Case Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.MiddleRight
                    Select Case Type
                        Case ChangeFigureMode.Resize : Dimensions = size
                        Case ChangeFigureMode.ResizeHorizontal : Dimensions = New SizeF(size.Width, Dimensions.Height)
                        Case ChangeFigureMode.ResizeVertical : Dimensions = New SizeF(Dimensions.Width, size.Height * 2)
                    End Select
                Case Drawing.ContentAlignment.MiddleCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize : Dimensions = New SizeF(size.Width * 2, size.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal : Dimensions = New SizeF(size.Width * 2, Dimensions.Height)
                        Case ChangeFigureMode.ResizeVertical : Dimensions = New SizeF(Dimensions.Width, size.Height * 2)
                    End Select
            End Select
            Return True
        End Function

        ''' <summary>
        ''' The group acts as its own container figure.
        ''' </summary>
        Public ReadOnly Property Figure As FigureItem Implements FigureContainer.Figure
            Get
                Return Me
            End Get
        End Property
        ''' <summary>
        ''' The group's own geometry is converted first, then each child, with the same factors, so
        ''' the children stay in step with the group.
        ''' </summary>
        Public Overrides Sub ConvertToPixel(ByVal rx As Double, ByVal ry As Double)
            MyBase.ConvertToPixel(rx, ry)
            For index = 0 To _Figures.Count - 1
                _Figures(index).ConvertToPixel(rx, ry)
            Next
        End Sub
        Public Overrides Sub ConvertToWorld(ByVal rx As Double, ByVal ry As Double)
            MyBase.ConvertToWorld(rx, ry)
            For index = 0 To _Figures.Count - 1
                _Figures(index).ConvertToWorld(rx, ry)
            Next
        End Sub
        ''' <summary>
        ''' Makes a deep copy. Each child is cloned, and then the links between children are rebuilt
        ''' inside the copy, so the copy does not point back into the source group.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem
            Dim Figure As New GroupFigure
            BaseClone(Figure)
            With Figure
                For index = 0 To _Figures.Count - 1
                    ._Figures.Add(_Figures(index).Clone)
                Next
                ._Figures.TrimExcess()
                ' Both lists are built the same way from trees of the same shape, so one index
                ' names the same figure in the source and in the copy. The primary-item mapping
                ' below relies on this.
                Dim figures1 = GetAllFigures(_Figures)
                Dim figures2 = GetAllFigures(Figure._Figures)
                ' A text client in the copy is pointed at the cloned server whose CloneFrom is the
                ' same object as the client's current TextServer. This links clients to servers
                ' inside the copy.
                For index = 0 To figures2.Count - 1
                    Dim fi2 As Object = figures2(index)
                    If TypeOf fi2 Is FigureTextClient Then
                        Dim ftc As FigureTextClient = fi2
                        For i2 = 0 To figures2.Count - 1
                            Dim fs2 As Object = figures2(i2)
                            If TypeOf fs2 Is FigureTextServer Then
                                Dim fts As FigureTextServer = fs2
                                Dim ftz = ftc.TextServer
                                Dim fcz = fts.CloneFrom
                                If ftz Is fcz Then
                                    ftc.TextServer = fts
                                    Exit For
                                End If
                            End If
                        Next
                        ftc = Nothing
                    End If
                Next
                ' The primary item is found by its position in the source list, and the figure at
                ' the same position in the copy becomes the copy's primary item.
                Dim item = PrimaryFigureItem
                If item IsNot Nothing Then
                    For index = 0 To figures1.Count - 1
                        Dim item1 = figures1(index)
                        If item Is item1 Then
                            .PrimaryFigureItem = figures2(index)
                        End If
                    Next
                End If
                ' CloneFrom is cleared only after all clients have been relinked, because the
                ' relinking compares against it.
                For index = 0 To figures2.Count - 1
                    Dim FTS As Object = figures2(index)
                    If TypeOf FTS Is FigureTextServer Then
                        CType(FTS, FigureTextServer).ClearCloneInfo()
                    End If
                Next
                .PrintByEmptyElement = PrintByEmptyElement
                figures2.Clear()
                figures1.Clear()
            End With
            Return Figure
        End Function
        ''' <summary>
        ''' The request is passed on to each child.
        ''' </summary>
        Public Overrides Sub ClearMemory() Implements FigureContainer.ClearMemory
            For Each fi In _Figures
                fi.ClearMemory()
            Next
        End Sub
        ''' <summary>
        ''' Joins the regions of the visible children. An empty or infinite child region is skipped,
        ''' so one such child cannot turn the whole union infinite. With no children the result
        ''' stays empty.
        ''' </summary>
        Public Overrides Function DrawingRegion(ByVal Parent As WPImage, ByVal Graphics As Graphics) As Region
            Dim r As New Region
            r.MakeEmpty()
            With _Figures
                If _Figures IsNot Nothing AndAlso Not _Figures.Count = 0 Then
                    For index = 0 To _Figures.Count - 1
                        Dim Figure As FigureItem = _Figures(index)
                        If Figure.Visible Then
                            Dim rr = Figure.DrawingRegion(Parent, Graphics)
                            If Not rr.IsEmpty(Graphics) AndAlso Not rr.IsInfinite(Graphics) Then r.Union(rr)
                        End If
                    Next
                End If
            End With
            Return r
        End Function
#End Region
    End Class
    ''' <summary>
    ''' A printed page drawn as the base image. The page size and the margin frames come from
    ''' PageSettings in pixels at the printer's DPI.
    ''' </summary>
    <Serializable()> Public Class PaperFigure
        Inherits BaseItem
#Region "Properties"
        Protected _PageSettings As PageSettings
        ''' <summary>
        ''' Used by Clone. The colours are set through the fields, and PageSettings is left unset,
        ''' so no margin frames are built here.
        ''' </summary>
        Private Sub New()
            _PageColor = Color.White
            _MarginColor = Color.LightGray
            _HardMarginColor = Color.Red
        End Sub
        ''' <summary>
        ''' The colours must be set before PageSettings, because the PageSettings setter creates the
        ''' margin frames with pens in _MarginColor and _HardMarginColor.
        ''' </summary>
        Public Sub New(ByVal PageSettings As PageSettings)
            PageColor = Color.White
            MarginColor = Color.LightGray
            HardMarginColor = Color.Red
            Me.PageSettings = PageSettings
        End Sub
        ''' <summary>
        ''' Uses the printer resolution when both axes are zero or more. A negative value is not
        ''' usable as dots per inch, so the DPI is then read from a measurement Graphics for these
        ''' settings.
        ''' </summary>
        Private Sub GetDPI()
            With _PageSettings.PrinterResolution
                _DPIX = .X
                _DPIY = .Y
                If _DPIX >= 0 AndAlso _DPIY >= 0 Then Exit Sub
            End With
            Using Graphics As Graphics = _PageSettings.PrinterSettings.CreateMeasurementGraphics(_PageSettings)
                _DPIX = Graphics.DpiX
                _DPIY = Graphics.DpiY
            End Using
        End Sub
        Public Property PageSettings As PageSettings
            Get
                Return _PageSettings
            End Get
            Set(ByVal Value As PageSettings)
                ' The old frames are removed first, so Nothing leaves the page with no frames and
                ' a new value never adds to stale ones.
                _Figures.Clear()
                _PageSettings = Value
                If _PageSettings Is Nothing Then Exit Property
                GetDPI()
                _OriginPosition = Drawing.ContentAlignment.TopLeft
                ' Landscape with a paper size that still reports portrait (width not greater than
                ' height) is turned by hand. Height becomes width, and Top and Left swap roles.
                ' For example, at 100 DPI a 850 x 1100 sheet with margins of 100 gives Dimensions
                ' 1100 x 850 and a margin frame at (100,100) sized 900 x 650.
                If Value.Landscape AndAlso Not (Value.PaperSize.Width > Value.PaperSize.Height) Then
                    _Dimensions = Drawing.Size.Round(convertInch100ToPixel(New Drawing.Size(Value.PaperSize.Height, Value.PaperSize.Width)))
                    Dim R As Rectangle = convertInch100ToPixel(New Rectangle(Value.Margins.Top, Value.Margins.Left, Value.PaperSize.Height - Value.Margins.Bottom - Value.Margins.Top, Value.PaperSize.Width - Value.Margins.Right - Value.Margins.Left))
                    Dim figure As FigureItem = New RectangleFigure(R.Location, R.Size, New Pen(_MarginColor), "", True)
                    figure.OriginPosition = Drawing.ContentAlignment.TopLeft
                    figure.Origin = R.Location
                    _Figures.Add(figure)
                    ' The printable area is given in portrait axes, so X with Y and Width with
                    ' Height are swapped to match the turned page.
                    R = convertInch100ToPixel(Value.PrintableArea)
                    Dim xx = R.X
                    R.X = R.Y
                    R.Y = xx
                    xx = R.Width
                    R.Width = R.Height
                    R.Height = xx
                    ' A hard-margin frame is added only when the printable area does not start at
                    ' the page corner.
                    If Not R.Location = Point.Empty Then
                        figure = New RectangleFigure(R.Location, R.Size, New Pen(_HardMarginColor), "", True)
                        figure.OriginPosition = Drawing.ContentAlignment.TopLeft
                        figure.Origin = R.Location
                        _Figures.Add(figure)
                    End If
                Else
                    ' Portrait, or landscape where the paper size already reports the wider side
                    ' as width. The margins map directly, and the frame size is the paper size
                    ' minus both opposite margins.
                    _Dimensions = Drawing.Size.Round(convertInch100ToPixel(New Drawing.Size(Value.PaperSize.Width, Value.PaperSize.Height)))
                    With Value
                        Dim R As Rectangle = convertInch100ToPixel(New Rectangle(.Margins.Left, .Margins.Top, .PaperSize.Width - .Margins.Right - .Margins.Left, .PaperSize.Height - .Margins.Bottom - .Margins.Top))
                        Dim figure As FigureItem = New RectangleFigure(R.Location, R.Size, New Pen(_MarginColor), "", True)
                        figure.OriginPosition = Drawing.ContentAlignment.TopLeft
                        figure.Origin = R.Location
                        _Figures.Add(figure)
                        ' A failure while reading or converting the printable area is shown to the
                        ' user. The margin frame already added stays in place.
                        Try
                            R = convertInch100ToPixel(.PrintableArea)
                            If Not R.Location = Point.Empty Then
                                figure = New RectangleFigure(R.Location, R.Size, New Pen(_HardMarginColor), "", True)
                                figure.OriginPosition = Drawing.ContentAlignment.TopLeft
                                figure.Origin = R.Location
                                _Figures.Add(figure)
                            End If
                        Catch E As Exception
                            RenraRia.MessageBox.Message.Show(E.Message, "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End Try
                    End With
                End If
            End Set
        End Property
        ''' <summary>
        ''' Draws a drop shadow, the page and its border, then hands over to the base drawing. The
        ''' shadow offset grows with the drawn width in 100-pixel steps up to 5, so a width of 250
        ''' gives a 3-pixel offset.
        ''' </summary>
        Public Overrides Sub DrawBase(ByVal Graphics As System.Drawing.Graphics, ParentImage As WPImage, ByVal drawRegion As System.Drawing.Rectangle, ByVal ParentDraw As System.Drawing.Rectangle)
            Dim r As Rectangle = drawRegion
            Select Case r.Width
                Case Is < 100 : r.Offset(1, 1)
                Case Is < 200 : r.Offset(2, 2)
                Case Is < 300 : r.Offset(3, 3)
                Case Is < 400 : r.Offset(4, 4)
                Case Else : r.Offset(5, 5)
            End Select
            ' SourceOver is set so the half-transparent shadow blends with what lies under it.
            Graphics.CompositingMode = CompositingMode.SourceOver
            Graphics.FillRectangle(New SolidBrush(Color.FromArgb(128, Color.Black)), r)
            ' The page is filled over the shadow rectangle, so only the offset strip at the right
            ' and bottom stays dark.
            Graphics.FillRectangle(New SolidBrush(_PageColor), drawRegion)
            Graphics.DrawRectangle(New Pen(Color.FromArgb(192, Color.Black)), drawRegion)
            MyBase.DrawBase(Graphics, ParentImage, drawRegion, ParentDraw)
        End Sub
        Public Overrides Sub DrawFigure(ByVal Parent As WPImage, ByVal Graphics As Graphics)
            MyBase.DrawFigure(Parent, Graphics)
        End Sub
        Public Overrides Sub DrawSelectedFigure(ByVal Parent As WPImage, ByVal Graphics As Graphics, ByVal BackBrush As Brush, ByVal BrushSize As Integer)
            MyBase.DrawSelectedFigure(Parent, Graphics, BackBrush, BrushSize)
        End Sub
        Private _PageColor As Color
        Public Property PageColor As Color
            Get
                Return _PageColor
            End Get
            Set(ByVal Value As Color)
                _PageColor = Value
            End Set
        End Property
        Private _MarginColor As Color
        Public Property MarginColor As Color
            Get
                Return _MarginColor
            End Get
            Set(ByVal Value As Color)
                _MarginColor = Value
            End Set
        End Property
        Private _HardMarginColor As Color
        Public Property HardMarginColor As Color
            Get
                Return _HardMarginColor
            End Get
            Set(ByVal Value As Color)
                _HardMarginColor = Value
            End Set
        End Property
        ''' <summary>
        ''' Hundredths of an inch become pixels as value / 100 * DPI. For example, 850 at 300 DPI
        ''' gives 2550. The Double results are rounded to whole pixels when the Point and Size are
        ''' built.
        ''' </summary>
        Public Function convertInch100ToPixel(rect As Rectangle) As Rectangle
            Dim Location As New Point(rect.X / 100 * _DPIX, rect.Y / 100 * _DPIY)
            Dim Size As New Size(rect.Width / 100 * _DPIX, rect.Height / 100 * _DPIY)
            Return New Rectangle(Location, Size)
        End Function
        ''' <summary>
        ''' Any failure, for example a result too large for Integer, gives Rectangle.Empty instead
        ''' of an exception.
        ''' </summary>
        Public Function convertInch100ToPixel(rect As RectangleF) As Rectangle
            Try
                Dim Location As New Point(rect.X / 100 * _DPIX, rect.Y / 100 * _DPIY)
                Dim Size As New Size(rect.Width / 100 * _DPIX, rect.Height / 100 * _DPIY)
                Return New Rectangle(Location, Size)
            Catch
                Return Rectangle.Empty
            End Try
        End Function
        ''' <summary>
        ''' These overloads keep fractional pixels, because they return PointF or SizeF.
        ''' </summary>
        Public Function convertInch100ToPixel(Point As System.Drawing.Point) As PointF
            Return New PointF(Point.X / 100 * _DPIX, Point.Y / 100 * _DPIY)
        End Function
        Public Function convertInch100ToPixel(Point As System.Drawing.PointF) As PointF
            Return New PointF(Point.X / 100 * _DPIX, Point.Y / 100 * _DPIY)
        End Function
        Public Function convertInch100ToPixel(Size As System.Drawing.Size) As SizeF
            Return New SizeF(Size.Width / 100 * _DPIX, Size.Height / 100 * _DPIY)
        End Function
        Public Function convertInch100ToPixel(Size As System.Drawing.SizeF) As SizeF
            Return New SizeF(Size.Width / 100 * _DPIX, Size.Height / 100 * _DPIY)
        End Function
        ''' <summary>
        ''' The private constructor is used, so the PageSettings setter does not run and no frames
        ''' are rebuilt. Base state comes from BaseClone, and the page settings are cloned so the
        ''' copy does not share them.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem
            Dim Figure As New PaperFigure
            BaseClone(Figure)
            With Figure
                ._PageSettings = _PageSettings.Clone
                .PageColor = PageColor
                .MarginColor = MarginColor
                .HardMarginColor = HardMarginColor
            End With
            Return Figure
        End Function
        Public Overrides Sub ClearMemory()

        End Sub
        ''' <summary>
        ''' A Region made with no arguments is infinite. GroupFigure.DrawingRegion skips such
        ''' regions when it joins its children.
        ''' </summary>
        Public Overrides Function DrawingRegion(ByVal Parent As WPImage, ByVal Graphics As Graphics) As Region
            Return New Region
        End Function
#End Region
    End Class
    <Serializable()> Partial Public Class Page
        Public Printer As BaseItem
        ''' <summary>
        ''' Starts as an empty array, so a new Page has no figures and the field is not Nothing.
        ''' </summary>
        Public Figures() As FigureItem = {}
    End Class
End Class
