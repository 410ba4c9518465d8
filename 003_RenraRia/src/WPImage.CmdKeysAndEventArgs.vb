' Lets the user nudge or resize the selected frame of a WPImage with the keyboard while the
' control is in frame-resize mode, then repaints it and raises FigureModify and FigureReady. A
' scaled frame is moved through its rectangle in view coordinates, and an unscaled frame is moved
' through its Origin in image units. Two shared helpers flatten a tree of figures into one
' depth-first list. WPImageEventArgs carries zoom, size and two rectangles as read-only values.
' The nested BitmapImageBaseItem pairs a WPF BitmapSource with a GDI+ buffer bitmap; discarding
' that buffer also picks the GDI+ pixel format that matches the source.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

Partial Public Class WPImage ' Weitere relevante Ereignisse, Klassen und Funktionen zu WPImage
    Inherits UserControl



    ''' <summary>
    ''' Arrow keys move the current frame by 1 unit, or by 10 with Ctrl; adding Shift resizes it
    ''' instead. Only keys handled in FrameResize mode reach the repaint and events at the end, and
    ''' every other key returns from the base handler at once.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' With no current frame there is nothing to move or resize, so every key goes straight to
        ' the base handler.
        If _CurrentFrame Is Nothing Then Return MyBase.ProcessCmdKey(msg, keyData)


        ' Outside FrameResize mode the Case Else below hands every key on unchanged.
        Select Case _ActionType
            Case MouseActionType.FrameResize
                Select Case keyData
                    ' Enter and Tab are forwarded to OnKeyDown and then return through the base
                    ' handler, so they skip the repaint and the events at the end.
                    Case Keys.Enter

                        If _CurrentFrame IsNot Nothing Then
                            OnKeyDown(New KeyEventArgs(keyData))
                        End If

                        Return MyBase.ProcessCmdKey(msg, keyData)

                    Case Keys.Tab, Keys.Shift Or Keys.Tab

                        If _CurrentFrame IsNot Nothing Then
                            OnKeyDown(New KeyEventArgs(keyData))
                            ' The base handler below receives this message with WParam zeroed.
                            msg.WParam = IntPtr.Zero

                            ' A focus timer that is still running is stopped and disposed before a
                            ' new one with a 100 ms interval replaces it in _FocusTimer.
                            If _FocusTimer IsNot Nothing AndAlso _FocusTimer.Enabled Then
                                _FocusTimer.Stop()
                                _FocusTimer.Dispose()
                            End If

                            Dim focusTimer As New Timer
                            focusTimer.Interval = 100
                            _FocusTimer = focusTimer
                            Me._FocusTimer.Start()
                        End If

                        Return MyBase.ProcessCmdKey(msg, keyData)

                    Case Keys.Left
                        ' Scaled frames step by one view pixel through ScaledToViewRectangle and
                        ' SetScaledOriginByView, and no bounds are checked here; unscaled frames
                        ' step Origin by one image unit inside the limits below.
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X - 1, prect.Y))
                        Else
                            ' Origin.X must be above 0 before the step, so X = 0 stays at 0 when
                            ' Left is pressed.
                            If _CurrentFrame.Origin.X > 0 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X - 1, _CurrentFrame.Origin.Y)
                        End If


                    Case Keys.Right

                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X + 1, prect.Y))
                        Else
                            ' The right limit allows Origin.X to reach the base image width: with
                            ' width 200, X = 199 moves to 200, and further presses do nothing.
                            If _CurrentFrame.Origin.X < _BaseItem.Dimensions.Width Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X + 1, _CurrentFrame.Origin.Y)

                        End If

                    Case Keys.Up
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X, prect.Y - 1))
                        Else
                            ' Same rule as Left, applied to Y: a frame at Y = 0 does not move up.
                            If _CurrentFrame.Origin.Y > 0 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X, _CurrentFrame.Origin.Y - 1)

                        End If

                    Case Keys.Down
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X, prect.Y + 1))
                        Else

                            ' Y may reach _BaseItem.Dimensions.Height, as X may reach the width.
                            If _CurrentFrame.Origin.Y < _BaseItem.Dimensions.Height Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X, _CurrentFrame.Origin.Y + 1)


                        End If

                    ' Ctrl moves by 10; the guards refuse a step that starts within 9 units of an
                    ' edge, so X = 9 stays put while X = 10 moves to 0.
                    Case Keys.Control Or Keys.Left
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X - 10, prect.Y))
                        Else
                            If _CurrentFrame.Origin.X > 9 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X - 10, _CurrentFrame.Origin.Y)

                        End If

                    Case Keys.Control Or Keys.Right
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X + 10, prect.Y))
                        Else
                            ' With width 100, X = 90 passes 90 < 91 and moves to 100, while X = 91
                            ' does not move.
                            If _CurrentFrame.Origin.X < _BaseItem.Dimensions.Width - 9 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X + 10, _CurrentFrame.Origin.Y)

                        End If

                    Case Keys.Control Or Keys.Up

                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X, prect.Y - 10))
                        Else
                            If _CurrentFrame.Origin.Y > 9 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X, _CurrentFrame.Origin.Y - 10)
                        End If


                    Case Keys.Control Or Keys.Down
                        Dim prect As Rectangle
                        If _CurrentFrame.ScaleWork Then
                            prect = _CurrentFrame.ScaledToViewRectangle(Me)
                            _CurrentFrame.SetScaledOriginByView(Me, New Drawing.Point(prect.X, prect.Y + 10))
                        Else
                            If _CurrentFrame.Origin.Y < _BaseItem.Dimensions.Height - 9 Then _CurrentFrame.Origin = New Drawing.PointF(_CurrentFrame.Origin.X, _CurrentFrame.Origin.Y + 10)

                        End If


                    ' Shift changes Dimensions instead of Origin; shrinking requires a positive
                    ' size, and growing has no upper limit in this handler.
                    Case Keys.Shift Or Keys.Left
                        If _CurrentFrame.Dimensions.Width > 0 Then _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width - 1, _CurrentFrame.Dimensions.Height)

                    Case Keys.Shift Or Keys.Right
                        _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width + 1, _CurrentFrame.Dimensions.Height)

                    Case Keys.Shift Or Keys.Up

                        If _CurrentFrame.Dimensions.Height > 0 Then _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width, _CurrentFrame.Dimensions.Height - 1)

                    Case Keys.Shift Or Keys.Down

                        _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width, _CurrentFrame.Dimensions.Height + 1)

                    Case Keys.Shift Or Keys.Control Or Keys.Left
                        ' A 10-unit shrink requires more than 9, so width 10 becomes 0 and width 9
                        ' is left unchanged.
                        If _CurrentFrame.Dimensions.Width > 9 Then _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width - 10, _CurrentFrame.Dimensions.Height)

                    Case Keys.Shift Or Keys.Control Or Keys.Right

                        _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width + 10, _CurrentFrame.Dimensions.Height)

                    Case Keys.Shift Or Keys.Control Or Keys.Up

                        If _CurrentFrame.Dimensions.Height > 9 Then _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width, _CurrentFrame.Dimensions.Height - 10)

                    Case Keys.Shift Or Keys.Control Or Keys.Down

                        _CurrentFrame.Dimensions = New SizeF(_CurrentFrame.Dimensions.Width, _CurrentFrame.Dimensions.Height + 10)

                    ' Any other key in FrameResize mode passes to the base handler with no repaint
                    ' and no events.
                    Case Else
                        Return MyBase.ProcessCmdKey(msg, keyData)

                End Select

            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)

        End Select


        ' Only the arrow combinations reach this point, including those whose guard blocked the
        ' change, so they still repaint and raise both events.
        msg.WParam = IntPtr.Zero
        Invalidate()

        ' Update paints the invalidated area at once only while _UpdateCount is zero; otherwise
        ' the repaint waits for the normal paint cycle.
        If _UpdateCount = 0 Then
            Update()
        End If

        ' FigureModify is raised before FigureReady, and both carry the same current frame.
        RaiseEvent FigureModify(Me, _CurrentFrame)

        RaiseEvent FigureReady(Me, _CurrentFrame)


        ' The method returns whatever the base handler reports for the key.
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function


    ''' <summary>
    ''' Passes -1 to ZoomFactor; how that value is applied is left to the ZoomFactor property.
    ''' </summary>
    Private Sub btnAktion_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAktion.Click
        ZoomFactor = -1
    End Sub

    ''' <summary>
    ''' Concatenates the flattened list of each root in order. A null sequence gives an empty list,
    ''' and a figure reachable twice appears twice.
    ''' </summary>
    Private Shared Function GetAllFigures(ByVal figures As IEnumerable(Of FigureItem)) As List(Of FigureItem)
        Dim result As New List(Of FigureItem)

        If figures Is Nothing Then
            Return result
        End If


        For Each figure In figures
            result.AddRange(GetAllFigures(figure))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns the figure followed by all its descendants in depth-first pre-order: container A
    ''' holding leaf B and container C with child D yields A, B, C, D. A null figure gives an empty
    ''' list.
    ''' </summary>
    Private Shared Function GetAllFigures(ByVal figure As FigureItem) As List(Of FigureItem)
        Dim result As New List(Of FigureItem)

        If figure Is Nothing Then
            Return result
        End If

        result.Add(figure)


        Dim container As WPImage.FigureContainer = TryCast(figure, WPImage.FigureContainer)

        If container IsNot Nothing Then
            Dim child As FigureItem

            ' A child container recurses, which adds the child itself before its own children; a
            ' leaf is added directly.
            For k As Integer = 0 To container.Figures.Count - 1
                child = container.Figures(k)
                Dim childContainer As WPImage.FigureContainer = TryCast(child, WPImage.FigureContainer)

                If childContainer IsNot Nothing Then
                    result.AddRange(GetAllFigures(child))
                Else
                    result.Add(child)
                End If


            Next
        End If

        container = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Immutable event data: the values are fixed by the constructor and exposed only through
    ''' read-only properties.
    ''' </summary>
    Public Class WPImageEventArgs
        Inherits EventArgs

        Private _Size As Size = Size.Empty
        Private _ZoomFaktor As Double = 0

        Private _ClientRectangle As Rectangle = Rectangle.Empty

        Private _SourceRectangle As Rectangle = Rectangle.Empty

        ''' <summary>
        ''' Leaves the zoom at 0 and the size and both rectangles empty.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The arguments arrive in the order zoom, size, client rectangle, source rectangle, which
        ''' differs from the field order, so callers must pass them in that order.
        ''' </summary>
        Public Sub New(ByVal Zoom As Double, ByVal Size As Size, ByVal ClientRect As Rectangle, ByVal SourceRect As Rectangle)

            MyBase.New()
            _Size = Size
            _ZoomFaktor = Zoom
            _ClientRectangle = ClientRect
            _SourceRectangle = SourceRect
        End Sub

        Public ReadOnly Property Zoomfaktor As Double
            Get
                Return _ZoomFaktor
            End Get
        End Property

        Public ReadOnly Property Size As Size
            Get
                Return _Size
            End Get
        End Property

        Public ReadOnly Property ClientRectangle As Rectangle
            Get
                Return _ClientRectangle
            End Get
        End Property

        Public ReadOnly Property SourceRectangle As Rectangle
            Get
                Return _SourceRectangle
            End Get
        End Property
    End Class


#Region "Properties"

#Region "Protected Fields"

#End Region

#End Region

    <Serializable>
    <DebuggerDisplay("BitmapImageBaseItem({Name}): Type={Type.Name}")>
    Partial Public Class BitmapImageBaseItem ' Bildklasse

        Inherits BaseItem

#Region "Protected Fields"

        ''' <summary>
        ''' The WPF source image; UpdateBufferPixelFormat reads its Format to choose the GDI+ format
        ''' of the buffer.
        ''' </summary>
        Protected _BitmapSource As BitmapSource

        Protected _Rotation As RenraRia.Picture.JPEG.RotateDegrees

#End Region

#Region "Internal Fields"


        ''' <summary>
        ''' Bitmap für Bufferinhalt
        ''' </summary>
        Protected _BufferBitmap As Bitmap

        ''' <summary>
        ''' Crop-Rechteck
        ''' </summary>
        Protected _BufferCrop As Rectangle

        ''' <summary>
        ''' Rechteck für Versatz im Bufferinhalt
        ''' </summary>
        Protected _BufferViewRectangle As Rectangle

        ''' <summary>
        ''' The GDI+ pixel format that matches _BitmapSource.Format, set by UpdateBufferPixelFormat.
        ''' </summary>
        Protected _BufferPixelFormat As PixelFormat

        ''' <summary>
        ''' Rechteck mit den skalierten Abmessungen des in _BaseItem.Bitmap.Bitmap gespeicherten Bildes
        ''' </summary>
        Protected _BufferImageRectangle As Rectangle

        ''' <summary>
        ''' Set to Default by the constructor before any image is assigned.
        ''' </summary>
        Protected _Interpolationmode As InterpolationMode

#End Region

        ''' <summary>
        ''' Sets the interpolation mode first and then assigns the image through the BitmapSource
        ''' property rather than the field, so the setter also runs for the initial image.
        ''' </summary>
        Public Sub New(ByVal Image As BitmapSource)

            _Interpolationmode = InterpolationMode.Default

            BitmapSource = Image

        End Sub

        ''' <summary>
        ''' Verwirft den Bufferinhalt nach einem neuen Quellbild.
        ''' </summary>
        Private Sub ResetBufferMemory()
            ' Disposing frees the GDI+ memory of the old buffer, and clearing the reference keeps
            ' the disposed bitmap from being reused.
            If _BufferBitmap IsNot Nothing Then
                _BufferBitmap.Dispose()
                _BufferBitmap = Nothing
            End If
            _BufferImageRectangle = Rectangle.Empty
            ' With no source, _BufferPixelFormat keeps its previous value, because
            ' UpdateBufferPixelFormat reads _BitmapSource.Format and needs a source.
            If _BitmapSource IsNot Nothing Then UpdateBufferPixelFormat()
        End Sub

        ''' <summary>
        ''' Maps each listed WPF format to the GDI+ format with the same bit layout. A format with
        ''' no case here, such as Gray8, leaves _BufferPixelFormat unchanged.
        ''' </summary>
        Private Sub UpdateBufferPixelFormat()

            ' Each Case compares with the WPF PixelFormat equality operator, so a match depends on
            ' the format value and not on object identity.
            Select Case _BitmapSource.Format

                Case Windows.Media.PixelFormats.Indexed1
                    _BufferPixelFormat = PixelFormat.Format1bppIndexed

                Case Windows.Media.PixelFormats.Indexed4
                    _BufferPixelFormat = PixelFormat.Format4bppIndexed

                Case Windows.Media.PixelFormats.Indexed8
                    _BufferPixelFormat = PixelFormat.Format8bppIndexed

                Case Windows.Media.PixelFormats.Bgr555
                    _BufferPixelFormat = PixelFormat.Format16bppRgb555

                Case Windows.Media.PixelFormats.Bgr565
                    _BufferPixelFormat = PixelFormat.Format16bppRgb565

                Case Windows.Media.PixelFormats.Bgr24
                    _BufferPixelFormat = PixelFormat.Format24bppRgb

                Case Windows.Media.PixelFormats.Bgr32
                    _BufferPixelFormat = PixelFormat.Format32bppRgb

                Case Windows.Media.PixelFormats.Bgra32
                    _BufferPixelFormat = PixelFormat.Format32bppArgb

                Case Windows.Media.PixelFormats.Pbgra32
                    _BufferPixelFormat = PixelFormat.Format32bppPArgb

                Case Windows.Media.PixelFormats.Cmyk32
                    _BufferPixelFormat = CType(&H200F, PixelFormat) ' GDI+ 32-bit CMYK (PixelFormat32bppCMYK), which the enum does not name

                Case Windows.Media.PixelFormats.Rgb48
                    _BufferPixelFormat = PixelFormat.Format48bppRgb

                Case Windows.Media.PixelFormats.Rgba64
                    _BufferPixelFormat = PixelFormat.Format64bppArgb

                Case Windows.Media.PixelFormats.Prgba64
                    _BufferPixelFormat = PixelFormat.Format64bppPArgb
            End Select
        End Sub

    End Class


End Class
