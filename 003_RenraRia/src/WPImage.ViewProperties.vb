' Exposes the view settings of an image control: zoom, the shown picture, figure overlays, grid
' snapping and batched redraws. The shown content lives in _BaseItem, which can come from a GDI+
' Image, a WPF BitmapSource or a BaseItem. Setters share _ZoomFaktor, _PositionRectangle, _Figures
' and _UpdateCount. Most setters end with ValidateBounds, a repaint and a change event. While
' BeginUpdate has raised _UpdateCount above zero, those setters skip that tail, and the matching
' EndUpdate later validates and redraws. Unit conversion turns physical measures into pixels
' through a resolution in dots per inch, and back again.
Option Strict On
Option Explicit On
Option Infer On

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Public Class WPImage
    Inherits UserControl

    ''' <summary>
    ''' The setter keeps the image point under the mouse fixed while zooming. If the mouse is
    ''' outside _DrawRectangle, the centre of the view stays fixed instead. It then reports the
    ''' stored value through ZoomFactorChanged.
    ''' </summary>
    <Category("Data")>
    <DefaultValue(GetType(Single), "-1")>
    Public Overridable Property ZoomFactor As Double
        Get
            Return _ZoomFaktor
        End Get
        Set(value As Double)
            ' Exactly -1 is tested first, so it is stored unchanged even when it lies below
            ' MinZoomFaktor. Every other value is clamped to the range MinZoomFaktor to
            ' MaxZoomFaktor.
            Select Case value
                Case = -1
                Case < MinZoomFaktor
                    value = MinZoomFaktor
                Case > MaxZoomFaktor
                    value = MaxZoomFaktor
                Case Else
            End Select
            ' Center
            Dim _ViewRectangle As Rectangle = Me._DrawRectangle
            Dim _Center As Point = Me.PointToClient(MousePosition)
            If _ViewRectangle.Contains(_Center) = False Then
                ' The shift halves the size, so a rectangle with X=10 and Width=200 gives an
                ' anchor X of 10 + 100 = 110.
                _Center.X = _ViewRectangle.X + (_ViewRectangle.Width >> 1)
                _Center.Y = _ViewRectangle.Y + (_ViewRectangle.Height >> 1)
            End If
            ' The anchor is mapped into image coordinates before the zoom changes, so it uses the
            ' old mapping.
            Dim _ImageCenter As Point = Me.PointToImage(_Center)

            SuspendLayout()

            _ZoomFaktor = value

            ValidateBounds()

            ' The same image point is mapped back with the new zoom. The difference is the shift
            ' needed: an anchor of (110,60) that now maps to (150,80) offsets _PositionRectangle
            ' by (-40,-20). ValidateBounds runs again after the offset because the shifted
            ' rectangle may break the bounds it enforces.
            Dim _CenterResult As Point = PointToView(_ImageCenter)
            ' ImageCenter und _Center sollten identisch sein
            _PositionRectangle.Offset(_Center - CType(_CenterResult, Size))

            ValidateBounds()
            Me.Refresh()

            ResumeLayout()

            ' Without a base item _Size keeps its default of zero, so the event reports an empty
            ' size.
            Dim _Size As SizeF
            If Me._BaseItem IsNot Nothing Then
                _Size = _BaseItem.Dimensions
            End If
            RaiseEvent ZoomFactorChanged(Me, New WPImageEventArgs(value, Size.Truncate(_Size), Me._DrawRectangle, _SourceRectangle))
        End Set
    End Property

    ''' <summary>
    ''' Derives the scale actually shown from the displayed width over the image width: 400 pixels
    ''' shown for a 200-pixel-wide image gives 2. Returns 0 without an item or when any exception
    ''' occurs.
    ''' </summary>
    Public Function GetZoomFactor() As Double
        Try
            If _BaseItem Is Nothing Then Return 0
            Return _PositionRectangle.Width / _BaseItem.Dimensions.Width
        Catch
            Return 0
        End Try
    End Function

    Public Property Inverse As Boolean
        Get
            Return _Inverse
        End Get
        Set(value As Boolean)
            ' The repaint happens at once, even inside a BeginUpdate batch.
            _Inverse = value
            Me.Refresh()
        End Set
    End Property

    <Category("Data")>
    <DefaultValue(GetType(Image), "Nothing")>
    Public Overridable Property Image() As Image
        Get
            ' Only a PictureBaseItem yields an image, so a different BaseItem set through
            ' BaseFigure reads back as Nothing.
            Dim _PictureItem As PictureBaseItem = TryCast(_BaseItem, PictureBaseItem)
            If _PictureItem IsNot Nothing Then
                Return _PictureItem.Image
            Else
                Return Nothing
            End If
        End Get
        Set(value As Image)
            ' Runs before the item is replaced, the same way turning WorkFigures off does.
            EndFrameWork()
            If value IsNot Nothing Then
                _BaseItem = New PictureBaseItem(value)
                ' Images with alpha get SourceOver so transparent pixels blend with what is behind
                ' them. Opaque ones get SourceCopy, which overwrites destination pixels directly.
                If Me._BaseItem IsNot Nothing AndAlso Image.IsAlphaPixelFormat(value.PixelFormat) Then
                    _CompositeMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                Else
                    _CompositeMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                End If
            Else
                _BaseItem = Nothing
            End If
            ' Figures belong to the previous picture and are dropped even inside a batch. Inside a
            ' batch the setter returns here, so no ImageChanged is raised for this change, and
            ' EndUpdate only validates and redraws.
            _Figures.Clear()
            If _UpdateCount > 0 Then Return

            ValidateBounds()
            Me.Refresh()

            If value IsNot Nothing Then
                Dim _Size As SizeF = _BaseItem.Dimensions
                RaiseEvent ImageChanged(Me, New WPImageEventArgs(_ZoomFaktor, Size.Truncate(_Size), Me._DrawRectangle, _SourceRectangle))
            Else
                ' Clearing the image reports an empty size and empty rectangles.
                RaiseEvent ImageChanged(Me, New WPImageEventArgs(_ZoomFaktor, Size.Empty, Rectangle.Empty, Rectangle.Empty))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies a WPF bitmap into a new GDI+ Bitmap wrapped in a PictureBaseItem, so the rest of the
    ''' control only deals with GDI+ images.
    ''' </summary>
    <DefaultValue(GetType(Image), "Nothing")>
    <Category("Data")>
    Public Overridable WriteOnly Property BitmapSource() As System.Windows.Media.Imaging.BitmapSource
        Set(value As System.Windows.Media.Imaging.BitmapSource)
            EndFrameWork()

            If value IsNot Nothing Then
                ' These four formats take the 32-bit path and are converted to Bgra32. Its memory
                ' layout (B, G, R, A per pixel) matches GDI+ Format32bppArgb, so bytes can be
                ' copied without reordering. Every other format is converted to Bgr24, whose B, G,
                ' R layout matches Format24bppRgb.
                If {System.Windows.Media.PixelFormats.Bgra32, System.Windows.Media.PixelFormats.Pbgra32, System.Windows.Media.PixelFormats.Prgba64, System.Windows.Media.PixelFormats.Rgba64}.Contains(value.Format) Then
                    _CompositeMode = CompositingMode.SourceOver
                    Dim _ConvertBitmap As System.Windows.Media.Imaging.BitmapSource
                    If value.Format = System.Windows.Media.PixelFormats.Bgra32 Then
                        _ConvertBitmap = value
                    Else
                        _ConvertBitmap = New System.Windows.Media.Imaging.FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Bgra32, Nothing, 0)
                    End If
                    Dim _Bitmap As New Bitmap(_ConvertBitmap.PixelWidth, _ConvertBitmap.PixelHeight, Imaging.PixelFormat.Format32bppArgb)
                    ' The DPI of the source is carried over to the new bitmap.
                    _Bitmap.SetResolution(CSng(value.DpiX), CSng(value.DpiY))
                    ' LockBits exposes the GDI+ pixel buffer, and CopyPixels writes straight into
                    ' it using the bitmap's own stride. For example, a 3-pixel-wide Bgr24 row
                    ' needs 9 bytes but is padded to a stride of 12, so a height of 2 gives a
                    ' 24-byte buffer. Math.Abs guards against a negative stride on bottom-up
                    ' bitmaps.
                    Dim _BitmapData As Imaging.BitmapData = _Bitmap.LockBits(New Rectangle(Point.Empty, _Bitmap.Size), Imaging.ImageLockMode.ReadWrite, _Bitmap.PixelFormat)
                    Try
                        _ConvertBitmap.CopyPixels(New System.Windows.Int32Rect(0, 0, _BitmapData.Width, _BitmapData.Height), _BitmapData.Scan0, Math.Abs(_BitmapData.Stride * _BitmapData.Height), _BitmapData.Stride)
                    Finally
                        ' Unlocking in Finally releases the buffer even if the copy throws.
                        If _BitmapData IsNot Nothing Then _Bitmap.UnlockBits(_BitmapData)
                    End Try
                    _BaseItem = New PictureBaseItem(_Bitmap)
                Else
                    Dim _ConvertBitmap As System.Windows.Media.Imaging.BitmapSource
                    If value.Format = System.Windows.Media.PixelFormats.Bgr24 Then
                        _ConvertBitmap = value
                    Else
                        _ConvertBitmap = New System.Windows.Media.Imaging.FormatConvertedBitmap(value, System.Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                    End If
                    Dim _Bitmap As New Bitmap(_ConvertBitmap.PixelWidth, _ConvertBitmap.PixelHeight, Imaging.PixelFormat.Format24bppRgb)
                    _Bitmap.SetResolution(CSng(value.DpiX), CSng(value.DpiY))
                    Dim _BitmapData As Imaging.BitmapData = _Bitmap.LockBits(New Rectangle(Point.Empty, _Bitmap.Size), Imaging.ImageLockMode.ReadWrite, _Bitmap.PixelFormat)
                    Try
                        _ConvertBitmap.CopyPixels(New System.Windows.Int32Rect(0, 0, _BitmapData.Width, _BitmapData.Height), _BitmapData.Scan0, Math.Abs(_BitmapData.Stride * _BitmapData.Height), _BitmapData.Stride)
                    Finally
                        If _BitmapData IsNot Nothing Then _Bitmap.UnlockBits(_BitmapData)
                    End Try
                    _BaseItem = New PictureBaseItem(_Bitmap)
                    ' Without alpha the 24-bit bitmap is drawn with SourceCopy.
                    _CompositeMode = CompositingMode.SourceCopy
                End If
            Else
                _BaseItem = Nothing
            End If
            ' Follows the same batch rule as the Image setter: figures are cleared, but redraw and
            ' event wait while _UpdateCount is above zero.
            _Figures.Clear()
            If _UpdateCount > 0 Then Return
            ValidateBounds()
            Me.Refresh()

            If value IsNot Nothing Then
                Dim _Size As SizeF = _BaseItem.Dimensions
                RaiseEvent ImageChanged(Me, New WPImageEventArgs(_ZoomFaktor, Size.Truncate(_Size), Me._DrawRectangle, _SourceRectangle))
            Else
                RaiseEvent ImageChanged(Me, New WPImageEventArgs(_ZoomFaktor, Size.Empty, Rectangle.Empty, Rectangle.Empty))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer. Setting Nothing only stores it, with no figure clearing, repaint
    ''' or event. A non-null item always uses SourceOver regardless of its pixel format.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overridable Property BaseFigure As BaseItem
        Get
            Return _BaseItem
        End Get
        Set(value As BaseItem)
            _BaseItem = value
            If Me._BaseItem IsNot Nothing Then
                _CompositeMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                _Figures.Clear()
                If _UpdateCount > 0 Then Return
                ValidateBounds()
                Me.Refresh()

                Dim _Size As SizeF = _BaseItem.Dimensions
                RaiseEvent BaseItemChanged(Me, New WPImageEventArgs(_ZoomFaktor, Size.Truncate(_Size), Me._DrawRectangle, _SourceRectangle))
            End If
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "True")>
    <Category("Behavior")>
    Public Shadows Property TabStop() As Boolean
        Get
            Return MyBase.TabStop
        End Get
        Set(value As Boolean)
            MyBase.TabStop = value
            ' Selectable is tied to TabStop, so the control can take focus only while tab stops
            ' are enabled.
            SetStyle(ControlStyles.Selectable, value)
        End Set
    End Property

    ''' <summary>
    ''' refresh the view
    ''' </summary>
    Public Sub UpdateView()
        ' Refresh and ResumeLayout sit in Finally, so layout resumes even if ValidateBounds
        ' throws.
        Try
            SuspendLayout()

            ValidateBounds()

        Finally
            Me.Refresh()
            ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the display off
    ''' </summary>
    Public Sub BeginUpdate()
        ' Calls nest. Only the outermost call suspends layout, and each call must be paired with
        ' EndUpdate.
        If _UpdateCount = 0 Then
            SuspendLayout()
        End If
        _UpdateCount += 1
    End Sub

    ''' <summary>
    ''' Turns the display on again
    ''' </summary>
    ''' <param name="Redraw">True to update the control; otherwise, false.</param>
    Public Sub EndUpdate(Optional Redraw As Boolean = True)
        ' The counter is clamped at zero, and only the call that brings it back to zero does any
        ' work. For example, Begin, Begin, End leaves 1 and returns; the next End reaches 0 and
        ' validates. An unpaired EndUpdate at zero also reaches this point and validates again.
        _UpdateCount -= 1
        If _UpdateCount < 0 Then
            _UpdateCount = 0
        End If
        If _UpdateCount <> 0 Then Return

        ValidateBounds()
        ResumeLayout()

        ' With a handle, Refresh is marshalled through Invoke, which runs it on the control's
        ' thread and waits for it. Without Redraw, Update only paints regions that are already
        ' invalid.
        If Redraw Then
            If IsHandleCreated Then
                Invoke(New System.Action(AddressOf Me.Refresh))
            Else
                Me.Refresh()
            End If
        Else
            Me.Update()
        End If
    End Sub

    ''' <summary>
    ''' Resolution is in dots per inch, so each unit is first turned into inches. For example, 10 mm
    ''' at 300 dpi gives 10 * 300 / 25.4 = 118.11, which CInt rounds to 118 (halves go to the even
    ''' number). Unknown units are treated as pixels.
    ''' </summary>
    Public Shared Function ConvertToPixel(ByVal Value As Double, ByVal Unit As Unit, ByVal Resolution As Double) As Integer
        Select Case Unit
            Case WPImage.Unit.Pixel : Return CInt(Value)
            Case WPImage.Unit.mm : Return CInt(Value * Resolution / 25.4)
            Case WPImage.Unit.cm : Return CInt(Value * Resolution / 2.54)
            Case WPImage.Unit.dm : Return CInt(Value * Resolution / 0.254)
            Case WPImage.Unit.m : Return CInt(Value * Resolution / 0.0254)
            Case WPImage.Unit.inch : Return CInt(Value * Resolution)
            Case WPImage.Unit.inchDivide100 : Return CInt(Value * Resolution / 100.0)
            Case WPImage.Unit.inchDivide1000 : Return CInt(Value * Resolution / 1000.0)
            Case WPImage.Unit.pt : Return CInt(Value * Resolution / 72.0)
            Case WPImage.Unit.Twips : Return CInt(Value * Resolution / 1440.0)
            Case Else : Return CInt(Value)
        End Select
    End Function

    ''' <summary>
    ''' Uses the item's horizontal and vertical resolution separately for X and Y. Without an item,
    ''' the value is taken as pixels and rounded.
    ''' </summary>
    Public Function ConvertToPixel(ByVal Value As System.Drawing.PointF, ByVal Unit As Unit) As Point
        If _BaseItem Is Nothing Then Return Point.Round(Value)
        Select Case Unit
            Case WPImage.Unit.Pixel : Return Point.Round(Value)
            Case WPImage.Unit.mm : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 25.4), CInt(Value.Y * _BaseItem.VerticalResolution / 25.4))
            Case WPImage.Unit.cm : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 2.54), CInt(Value.Y * _BaseItem.VerticalResolution / 2.54))
            Case WPImage.Unit.dm : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 0.254), CInt(Value.Y * _BaseItem.VerticalResolution / 0.254))
            Case WPImage.Unit.m : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 0.0254), CInt(Value.Y * _BaseItem.VerticalResolution / 0.0254))
            Case WPImage.Unit.inch : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution), CInt(Value.Y * _BaseItem.VerticalResolution))
            Case WPImage.Unit.inchDivide100 : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 100.0), CInt(Value.Y * _BaseItem.VerticalResolution / 100.0))
            Case WPImage.Unit.inchDivide1000 : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 1000.0), CInt(Value.Y * _BaseItem.VerticalResolution / 1000.0))
            Case WPImage.Unit.pt : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 72.0), CInt(Value.Y * _BaseItem.VerticalResolution / 72.0))
            Case WPImage.Unit.Twips : Return New Point(CInt(Value.X * _BaseItem.HorizontalResolution / 1440.0), CInt(Value.Y * _BaseItem.VerticalResolution / 1440.0))
            Case Else : Return Point.Round(Value)
        End Select
    End Function

    ''' <summary>
    ''' The inverse of the shared ConvertToPixel: 118 pixels at 300 dpi in mm is 118 / 300 * 25.4 =
    ''' 9.99. Unknown units return the pixel value unchanged.
    ''' </summary>
    Public Shared Function ConvertToUnit(ByVal Value As Integer, ByVal Unit As Unit, ByVal Resolution As Double) As Double
        Select Case Unit
            Case WPImage.Unit.Pixel : Return Value
            Case WPImage.Unit.mm : Return Value / Resolution * 25.4
            Case WPImage.Unit.cm : Return Value / Resolution * 2.54
            Case WPImage.Unit.dm : Return Value / Resolution * 0.254
            Case WPImage.Unit.m : Return Value / Resolution * 0.0254
            Case WPImage.Unit.inch : Return Value / Resolution
            Case WPImage.Unit.inchDivide100 : Return Value / Resolution * 100.0
            Case WPImage.Unit.inchDivide1000 : Return Value / Resolution * 1000.0
            Case WPImage.Unit.pt : Return Value / Resolution * 72.0
            Case WPImage.Unit.Twips : Return Value / Resolution * 1440.0
            Case Else : Return Value
        End Select
    End Function

    Public Function ConvertToUnit(ByVal Value As Point, ByVal Unit As Unit) As PointF
        ' Without an item, the pixel point is returned unchanged through the widening conversion
        ' from Point to PointF.
        If _BaseItem Is Nothing Then Return Value
        Select Case Unit
            Case WPImage.Unit.Pixel : Return Value
            Case WPImage.Unit.mm : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 25.4), CSng(Value.Y / _BaseItem.VerticalResolution * 25.4))
            Case WPImage.Unit.cm : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 2.54), CSng(Value.Y / _BaseItem.VerticalResolution * 2.54))
            Case WPImage.Unit.dm : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 0.254), CSng(Value.Y / _BaseItem.VerticalResolution * 0.254))
            Case WPImage.Unit.m : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 0.0254), CSng(Value.Y / _BaseItem.VerticalResolution * 0.0254))
            Case WPImage.Unit.inch : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution), CSng(Value.Y / _BaseItem.VerticalResolution))
            Case WPImage.Unit.inchDivide100 : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 100.0), CSng(Value.Y / _BaseItem.VerticalResolution * 100.0))
            Case WPImage.Unit.inchDivide1000 : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 1000.0), CSng(Value.Y / _BaseItem.VerticalResolution * 1000.0))
            Case WPImage.Unit.pt : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 72.0), CSng(Value.Y / _BaseItem.VerticalResolution * 72.0))
            Case WPImage.Unit.Twips : Return New System.Drawing.PointF(CSng(Value.X / _BaseItem.HorizontalResolution * 1440.0), CSng(Value.Y / _BaseItem.VerticalResolution * 1440.0))
            Case Else : Return Value
        End Select
    End Function

    Public Property ShowFigures As Boolean
        Get
            Return _ShowFigures
        End Get
        Set(value As Boolean)
            ' Only stores the flag; no repaint is triggered here.
            _ShowFigures = value
        End Set
    End Property

    Public Property WorkFigures As Boolean
        Get
            Return _WorkFigures
        End Get
        Set(value As Boolean)
            Select Case value
                ' Turning figure work off ends the current frame work before the flag is cleared.
                ' Turning it on needs nothing extra.
                Case False : EndFrameWork()
                Case True
                Case Else
            End Select
            _WorkFigures = value
        End Set
    End Property

    Public Function ValidateGridPoint(ByVal Point As Point) As Point
        ' With the grid off, points pass unchanged. Otherwise snapping is delegated to the grid
        ' figure.
        Select Case _FigureGrid
            Case False : Return Point
            Case Else : Return _GridFigure.ValidatePoint(Me, Point)
        End Select
    End Function

    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Overridable Property FigureGrid As Boolean
        Get
            Return _FigureGrid
        End Get
        Set(value As Boolean)
            Select Case value
                ' Listed first, so setting the current value returns without a repaint. The grid
                ' figure is built from _FigureGridSize when the grid is enabled, so size changes
                ' made while it was off take effect then.
                Case _FigureGrid
                    Return
                Case False
                    _FigureGrid = False
                    _GridFigure = Nothing
                Case True
                    _FigureGrid = True
                    _GridFigure = New GridFigure(_FigureGridSize)
                Case Else
            End Select
            ' Invalidate always marks the control, but the synchronous Update is deferred while a
            ' batch is open.
            Me.Invalidate()
            If _UpdateCount <> 0 Then Return
            Me.Update()
        End Set
    End Property

    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "0")>
    Public Overridable Property FigureGridSize As Measure
        Get
            Return _FigureGridSize
        End Get
        Set(value As Measure)
            ' The size is always stored, but it is pushed into the grid figure only while the grid
            ' is on.
            _FigureGridSize = value
            If _FigureGrid Then
                _GridFigure.GridSize = value.Value
                _GridFigure.Unit = value.Unit
                Me.Invalidate()
                If _UpdateCount <> 0 Then Return
                Me.Update()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Das Bild mit den eingezeichneten sichtbaren Figuren in Originalgröße (Nothing ohne Bild).
    ''' </summary>
    Public Function WorkedImage() As Bitmap
        If _BaseItem Is Nothing Then Return Nothing
        ' Renders at zoom 1 into a 32-bit bitmap sized by rounding the dimensions up, with at
        ' least 1x1. For example, 100.4 x 50 gives 101 x 50. The caller receives a new bitmap on
        ' every call.
        Dim ImageSize As Size = Drawing.Size.Ceiling(_BaseItem.Dimensions)
        Dim Result As New Bitmap(Math.Max(1, ImageSize.Width), Math.Max(1, ImageSize.Height), Imaging.PixelFormat.Format32bppArgb)
        ' Zoom and position are swapped temporarily so drawing maps one image pixel to one bitmap
        ' pixel. The Finally block restores them even if drawing throws.
        Dim SavedZoom As Double = _ZoomFaktor, SavedPosition As Rectangle = _PositionRectangle
        Try
            _ZoomFaktor = 1
            _PositionRectangle = New Rectangle(Point.Empty, ImageSize)
            Using g As Graphics = Graphics.FromImage(Result)
                _BaseItem.DrawBase(g, Me, _PositionRectangle, _PositionRectangle)
                ' Figures are drawn in list order, so later entries cover earlier ones, and hidden
                ' figures are left out.
                For Each Figure As FigureItem In _Figures
                    If Figure.Visible Then Figure.DrawFigure(Me, g)
                Next
            End Using
        Finally
            _ZoomFaktor = SavedZoom
            _PositionRectangle = SavedPosition
        End Try
        Return Result
    End Function


    Public Function AddFigure(ByVal Figure As FigureItem) As FigureItem
        ' Creates the list on demand. A Nothing figure is returned without being added, and
        ' duplicates are not checked, so the same figure can appear twice. No repaint happens
        ' here.
        If _Figures Is Nothing Then _Figures = New List(Of FigureItem)
        If Figure Is Nothing Then
        Else
            ' New figures take over the control's current OriginPosition.
            Figure.OriginPosition = OriginPosition
            _Figures.Add(Figure)
        End If
        Return Figure
    End Function

    ''' <summary>
    ''' List order is drawing order, so the end of the list is the top. Without a figure argument
    ''' the current frame is moved. A figure not in the list is appended for Top or Up and inserted
    ''' at index 0 for Down or Bottom.
    ''' </summary>
    Public Sub FigureZOrder(ByVal Order As ZOrder, Optional ByVal Figure As FigureItem = Nothing)
        Dim _Index As Integer
        If _Figures IsNot Nothing Then
            ' An empty or missing list returns before any repaint or event.
            If _Figures.Count = 0 Then Return
            If Figure Is Nothing Then
                Figure = _CurrentFrame
            End If
            If Figure Is Nothing Then Return
            _Index = _Figures.IndexOf(Figure)
            Select Case Order
                Case WPImage.ZOrder.Top
                    Select Case _Index
                        Case -1 : _Figures.Add(Figure)
                        Case _Figures.Count - 1
                        Case Else
                            _Figures.RemoveAt(_Index)
                            _Figures.Add(Figure)
                    End Select
                Case WPImage.ZOrder.Up
                    Select Case _Index
                        Case -1 : _Figures.Add(Figure)
                        Case _Figures.Count - 1
                        Case Else
                            _Figures.RemoveAt(_Index)
                            ' Removing first shifts later items left, so inserting at the old
                            ' index + 1 swaps the figure with its successor: in [A,B,C], moving A
                            ' up gives [B,A,C].
                            _Figures.Insert(_Index + 1, Figure)
                    End Select
                Case WPImage.ZOrder.Down
                    Select Case _Index
                        Case -1 : _Figures.Insert(0, Figure)
                        Case 0
                        Case Else
                            _Figures.RemoveAt(_Index)
                            ' Here the figure swaps with its predecessor: in [A,B,C], moving C
                            ' down gives [A,C,B].
                            _Figures.Insert(_Index - 1, Figure)
                    End Select
                Case WPImage.ZOrder.Bottom
                    Select Case _Index
                        Case -1 : _Figures.Insert(0, Figure)
                        Case Else
                            ' Bottom also removes and reinserts a figure that is already first;
                            ' the order stays the same, but the repaint and event still follow.
                            _Figures.RemoveAt(_Index)
                            _Figures.Insert(0, Figure)
                    End Select
                Case Else
            End Select
            ' The repaint and FigureModify happen for every order request, even when the list
            ' order did not change.
            Me.Invalidate()
            If _UpdateCount = 0 Then
                Me.Update()
            End If

            RaiseEvent FigureModify(Me, Figure)
        End If
    End Sub

End Class
