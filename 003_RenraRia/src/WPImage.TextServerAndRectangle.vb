Imports RenraRia.Picture
Imports RenraRia.Drawing
Imports RenraRia.Text

Partial Public Class WPImage
    Inherits Windows.Forms.UserControl

#Region "Public classes"

    Partial Public Class PictureFigure
        Inherits FigureItem
        Implements FigureTextServer

        ' *** Private Properties ***
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Because the condition is the constant False, the compiler drops this block, so these
        ''' lines declare nothing in this class.
        ''' </summary>
        <NonSerialized()> _
        Protected _CreationTime As Date
#End If
#If False Then ' repeat: declared in another file of this class
        Protected _TempSaveAspect As Boolean
#End If
#If False Then ' repeat: declared in another file of this class
        <NonSerialized()> _
        Protected _CloneFrom As FigureTextServer
#End If

        ''' <summary>
        ''' True when either the Scale or the Crop bit is set in _Flags; a nonzero result of the
        ''' bitwise And converts to True, so other bits in _Flags do not matter.
        ''' </summary>
        Public Overrides ReadOnly Property CanScaleWork() As Boolean
            Get
                If _Flags And FrameFlags.Scale Then
                    Return True
                ElseIf _Flags And FrameFlags.Crop Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Expands placeholders in a caption in three passes: print-dialog variables, then metadata
        ''' variables (both only when a picture is available), then the %-delimited tokens handled
        ''' below. Null or empty input returns an empty string without touching the picture.
        ''' </summary>
        Public Function FormattedText(ByVal Text As String) As String Implements FigureTextServer.FormattedText
            If String.IsNullOrEmpty(Text) Then
                Return ""
            Else
                ' Retrieve meta data only if a picture is present
                If (_Picture Is Nothing) Then
                    ' Note: If the Picture object is null, _FileName contains the full path.
                    ' This happens only with an embedded picture (Icons and EPS files),
                    ' or when the picture file couldn't be found.
                    If String.IsNullOrEmpty(_FileName) = False Then
                        ' Loading is tried only while _Picture is Nothing, so repeated calls reuse
                        ' the loaded picture until ClearMemory disposes it and sets it back to
                        ' Nothing.
                        Me.Picture = New Picture(_FileName, False, False)
                    End If
                End If
                If (_Picture Is Nothing) = False Then
                    ' _MetaDataRead is set before reading, so _Exif and _IPTC are read once per
                    ' loaded picture, even when it has no IPTC data; ClearMemory clears the flag
                    ' so the next call reads afresh.
                    If _MetaDataRead = False Then
                        _MetaDataRead = True
                        _Exif = _Picture.ExifObject
                        ' _IPTC is only replaced when IPTC data exists, so otherwise it keeps its
                        ' earlier value.
                        If _Picture.HasIPTC = True Then
                            _IPTC = New IPTC(_Picture.IPTCObject)
                        End If
                    End If
                    ' The metadata pass receives the output of the print-variable pass, so it sees
                    ' any text the first pass produced.
                    Text = RenraRia.Picture.Picture.FormattedTextByMetaData(RenraRia.Picture.Picture.FormattedTextByPrintVariables(Text, _Exif, _Picture.FileName), _Exif, _IPTC, _Picture.FileName) ' the print dialog's variables, then the metadata variables
                End If

                ' Process picture caption variables
                Dim splitarr As String()
                ' Splitting on % puts the text between each pair of percent signs at the odd
                ' indices. For example "Size %w% x %h%" gives ["Size ", "w", " x ", "h", ""]; with
                ' an 800 by 600 picture the join returns "Size 800 x 600".
                splitarr = Text.Split("%"c)
                For i As Integer = 1 To splitarr.GetUpperBound(0) Step 2
                    ' Tokens are compared in lower case, so %W% and %w% both give the width; %$%
                    ' yields a single $, while %+%, an empty %% and any unknown token are removed.
                    Select Case splitarr(i).ToLower
                        Case Is = "$"
                            splitarr(i) = "$"
                        Case Is = "+"
                            splitarr(i) = ""
                        Case Is = "w"
                            ' The loaded picture's size wins over _Bitmap; with neither present
                            ' the token becomes empty.
                            If _Picture Is Nothing = False Then
                                splitarr(i) = _Picture.Width.ToString
                            ElseIf _Bitmap Is Nothing = False Then
                                splitarr(i) = _Bitmap.Width.ToString
                            Else
                                splitarr(i) = ""
                            End If
                        Case Is = "h"
                            If _Picture Is Nothing = False Then
                                splitarr(i) = _Picture.Height.ToString
                            ElseIf _Bitmap Is Nothing = False Then
                                splitarr(i) = _Bitmap.Height.ToString
                            Else
                                splitarr(i) = ""
                            End If
                        Case Else
                            splitarr(i) = ""
                    End Select
                Next
                ' Joining with no separator leaves no percent sign behind, since the split
                ' consumed them.
                Return String.Join("", splitarr)
            End If
        End Function

        ''' <summary>
        ''' Copies the base state through BaseClone and then this type's fields. Only _Bitmap gets
        ''' its own copy via Image.Clone; _Picture, _Exif and _IPTC are assigned by reference, so
        ''' both figures share them, and ClearMemory on either one disposes the shared _Picture.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem
            Dim NewFigure As New PictureFigure
            BaseClone(NewFigure)
            NewFigure._Aspect = _Aspect
            If (_Bitmap Is Nothing) = False Then
                NewFigure._Bitmap = CType(_Bitmap.Clone, Image)
            End If
            NewFigure._Picture = _Picture
            NewFigure._FileName = _FileName
            NewFigure._Flags = _Flags
            NewFigure._TempSaveAspect = _TempSaveAspect
            NewFigure._ImageXDPI = _ImageXDPI
            NewFigure._ImageYDPI = _ImageYDPI
            NewFigure._Angle = _Angle
            NewFigure._CropValue = _CropValue
            ' _MetaDataRead is copied along with _Exif and _IPTC, so the clone does not read the
            ' metadata again.
            NewFigure._MetaDataRead = _MetaDataRead
            NewFigure._Exif = _Exif
            NewFigure._IPTC = _IPTC
            ' The source is kept so CloneFrom can report it; ClearCloneInfo drops the link.
            NewFigure._CloneFrom = Me
            Return NewFigure
        End Function
        Public Sub ClearCloneInfo() Implements FigureTextServer.ClearCloneInfo
            _CloneFrom = Nothing
        End Sub
        Public Function CloneFrom() As FigureTextServer Implements FigureTextServer.CloneFrom
            ' This function returns the figure from which this figure has been copied.
            Return _CloneFrom
        End Function

        ''' <summary>
        ''' Disposes and releases the picture, bitmap and cache bitmap, then resets the metadata
        ''' cache. Because _Picture becomes Nothing and _MetaDataRead False, a later FormattedText
        ''' call reloads the picture from _FileName and rereads its metadata, provided _FileName is
        ''' set.
        ''' </summary>
        Public Overrides Sub ClearMemory() Implements FigureTextServer.ClearMemory
            ' Clear bitmap from memory
            Dim ClearedMemory As Boolean = False
            If (_Picture Is Nothing) = False Then
                _Picture.Dispose()
                _Picture = Nothing
                ClearedMemory = True
            End If
            If (_Bitmap Is Nothing) = False Then
                _Bitmap.Dispose()
                _Bitmap = Nothing
                ClearedMemory = True
            End If
            If (_CacheBitmap Is Nothing) = False Then
                _CacheBitmap.Dispose()
                _CacheBitmap = Nothing
            End If
            _Exif = Nothing
            _IPTC = Nothing
            _MetaDataRead = False
        End Sub

        Public Function CreationTime() As Date Implements FigureTextServer.CreationTime
            Return _CreationTime
        End Function

        ''' <summary>
        ''' Declared Private but bound to the interface member, so it is reachable only through a
        ''' FigureTextServer reference.
        ''' </summary>
        Private ReadOnly Property FigureTextServerName() As String Implements FigureTextServer.Name
            Get
                Return Me.Name
            End Get
        End Property

        Private ReadOnly Property FigureTextServerType() As String Implements FigureTextServer.Type
            Get
                Return Me.Type().ToString()
            End Get
        End Property

        ''' <summary>
        ''' The stored origin is rounded and the size rounded up before Window.RectangleToView maps
        ''' the rectangle into view coordinates; the Graphics argument is not used.
        ''' </summary>
        Public Overloads Overrides Function DrawingRegion(ByVal Window As WPImage, ByVal g As Graphics) As Region
            Dim r As New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))
            Return New Region(Window.RectangleToView(r))
        End Function

        ''' <summary>
        ''' Dreht das Bild auf dem Blatt um 90, 180 oder 270 Grad: die Mitte wandert mit, bei 90/270
        ''' tauschen Breite und Höhe, das Bild selbst dreht über Angle mit.
        ''' </summary>
        Public Overrides Sub Rotate(ViewDimensions As SizeF, Degrees As Integer)
            ' Only quarter turns act; any other value leaves the figure unchanged. The centre
            ' point is rotated within ViewDimensions and the origin rebuilt from it. For example,
            ' a 200 by 100 picture turned by 90 becomes 100 by 200, and an Angle of 270 turned by
            ' 180 becomes (270 + 180) Mod 360 = 90.
            Select Case Degrees
                Case 90, 180, 270
                    Dim relpos As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    relpos = RotatePointRel(ViewDimensions, Degrees, relpos)
                    If Degrees <> 180 Then _Dimensions = New SizeF(_Dimensions.Height, _Dimensions.Width)
                    _Origin = CalcViewPositionToOrigin(relpos)
                    Angle = (_Angle + Degrees) Mod 360
            End Select
        End Sub
    End Class

    <Serializable()> _
    Partial Public Class RectangleFigure
        Inherits FigureItem

        ''' <summary>
        ''' Private, so a parameterless instance can only be made from inside this class.
        ''' </summary>
        Private Sub New()
            ' Base constructor.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' _Dimensions is set before _Origin because, as the Dimensions setter shows, turning a
        ''' view position into a stored origin can depend on the size unless OriginPosition is
        ''' TopLeft.
        ''' </summary>
        Public Sub New(ByVal Origin As Point, ByVal Dimensions As Size, ByVal Pen As Pen, ByVal Name As String, Optional ByVal [ReadOnly] As Boolean = False)
            ' Base constructor.
            MyBase.New()
            Me.ReadOnly = [ReadOnly]
            _Name = Name
            _Dimensions = Dimensions
            _Origin = CalcViewPositionToOrigin(Origin)
            Me.Pen = Pen
        End Sub

        ''' <summary>
        ''' Same as the constructor above, but the new frame is clamped into WorkBounds once its
        ''' origin and size are known.
        ''' </summary>
        Public Sub New(ByVal Origin As Point, ByVal Dimensions As Size, ByVal Pen As Pen, ByVal Name As String, ByVal WorkBounds As RectangleF, Optional ByVal [ReadOnly] As Boolean = False)
            ' Base constructor.
            MyBase.New()
            Me.ReadOnly = [ReadOnly]
            _Name = Name
            _Dimensions = Dimensions
            _Origin = CalcViewPositionToOrigin(Origin)
            _WorkBounds = WorkBounds
            EnforceWorkBounds()
            Me.Pen = Pen
        End Sub

        ' *** Private Properties ***
        Protected _WorkBounds As RectangleF

        ''' <summary>
        ''' Hält den Rahmen innerhalb von _WorkBounds (leer: keine Grenze).
        ''' </summary>
        Protected Sub EnforceWorkBounds()
            ' The size is clamped first so the frame can fit, then the top-left is pushed onto the
            ' left and top edges and pulled back from the right and bottom edges. For example,
            ' with bounds (0, 0, 500, 400), a 600 by 100 frame at X 50 becomes 500 wide, and since
            ' 50 + 500 exceeds 500, X moves to 0.
            If _WorkBounds.IsEmpty Then Return
            If _Dimensions.Width > _WorkBounds.Width Then _Dimensions.Width = _WorkBounds.Width
            If _Dimensions.Height > _WorkBounds.Height Then _Dimensions.Height = _WorkBounds.Height
            If _Origin.X < _WorkBounds.Left Then _Origin.X = _WorkBounds.Left
            If _Origin.Y < _WorkBounds.Top Then _Origin.Y = _WorkBounds.Top
            If _Origin.X + _Dimensions.Width > _WorkBounds.Right Then _Origin.X = _WorkBounds.Right - _Dimensions.Width
            If _Origin.Y + _Dimensions.Height > _WorkBounds.Bottom Then _Origin.Y = _WorkBounds.Bottom - _Dimensions.Height
        End Sub

        ''' <summary>
        ''' Nach dem Setzen von Origin. Figuren haben hier kein Ereignis dafür, niemand hört zu.
        ''' </summary>
        Protected Overridable Sub RaiseOriginChangedEvent()
        End Sub

        ''' <summary>
        ''' Nach dem Setzen von Dimensions. Figuren haben hier kein Ereignis dafür, niemand hört zu.
        ''' </summary>
        Protected Overridable Sub RaiseDimensionChangedEvent()
        End Sub

        ' *** Public Properties ***
        Public Overrides Property Origin() As PointF
            Get
                ' Reports the view position of the anchor chosen by OriginPosition rather than the
                ' stored _Origin.
                Return CalcOriginToViewPosition(_Origin)
            End Get
            Set(ByVal Value As PointF)
                _Origin = CalcViewPositionToOrigin(Value)
                RaiseOriginChangedEvent()
            End Set
        End Property

        Public Overrides Property Dimensions() As SizeF
            Get
                Return _Dimensions
            End Get
            Set(ByVal Value As SizeF)
                ' The anchor's view position is taken before the size changes and written back
                ' after, so the anchor stays still while the frame grows or shrinks around it;
                ' with a TopLeft anchor the stored origin is left as it is.
                Dim CurPosition As PointF = CalcOriginToViewPosition(_Origin)
                _Dimensions = Value

                ' Adjust origin so that the item remains positioned according to its tag alignment.
                Select Case OriginPosition
                    Case ContentAlignment.TopLeft
                    Case Else
                        _Origin = CalcViewPositionToOrigin(CurPosition)
                End Select
                RaiseDimensionChangedEvent()
            End Set
        End Property

        ''' <summary>
        ''' Resizes the frame by dragging to Value, a view point, while the anchor at OriginPosition
        ''' stays fixed. The point is first clamped so it cannot cross the anchor on any axis the
        ''' anchor bounds, then its distances to the anchor give the new size. Always returns True.
        ''' </summary>
        Public Overrides Function SetSizePoint(ByVal Value As System.Drawing.Point, Optional ByVal Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional ByVal Constrained As Boolean = False) As Boolean
            Dim ChangeRect As SizeF
            Dim CurEntPosition, EntPosition As PointF

            CurEntPosition = CalcOriginToViewPosition(_Origin)
            EntPosition = Value
            ' Create constraints depending on tag alignment and movement
            Select Case OriginPosition
                ' A TopLeft anchor keeps the point from moving left of or above it; the other
                ' cases clamp the same way toward their own sides, and MiddleCenter clamps
                ' nothing.
                Case ContentAlignment.TopLeft
                    If EntPosition.X < CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                    If EntPosition.Y < CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
                Case ContentAlignment.TopCenter
                    If EntPosition.Y < CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
                Case ContentAlignment.TopRight
                    If EntPosition.X > CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                    If EntPosition.Y < CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
                Case ContentAlignment.MiddleLeft
                    If EntPosition.X < CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                Case ContentAlignment.MiddleCenter
                Case ContentAlignment.MiddleRight
                    If EntPosition.X > CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                Case ContentAlignment.BottomLeft
                    If EntPosition.X < CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                    If EntPosition.Y > CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
                Case ContentAlignment.BottomCenter
                    If EntPosition.Y > CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
                Case ContentAlignment.BottomRight
                    If EntPosition.X > CurEntPosition.X Then
                        EntPosition.X = CurEntPosition.X
                    End If
                    If EntPosition.Y > CurEntPosition.Y Then
                        EntPosition.Y = CurEntPosition.Y
                    End If
            End Select

            ' Calculate object width and height
            ChangeRect = New SizeF(Math.Abs(EntPosition.X - CurEntPosition.X), Math.Abs(EntPosition.Y - CurEntPosition.Y))

            ' Set object dimensions and origin depending on tag alignment.
            Select Case OriginPosition
                ' Math.Abs keeps the size positive whatever the drag direction. The distance is
                ' doubled where the frame grows on both sides of the anchor: the width for
                ' TopCenter and BottomCenter in ResizeHorizontal, the height for MiddleLeft and
                ' MiddleRight in ResizeVertical, and every changed axis for MiddleCenter. For
                ' example, a MiddleCenter anchor at (100, 100) dragged to (130, 120) in Resize
                ' mode gives 30 by 20 and so a 60 by 40 frame.
                Case ContentAlignment.TopLeft, ContentAlignment.TopRight, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            ' Size.Round gives whole pixels; CInt in the single-axis modes rounds
                            ' halves to even, so 12.5 becomes 12.
                            _Dimensions = Size.Round(ChangeRect)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(ChangeRect.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(ChangeRect.Height)
                    End Select
                Case ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions = Size.Round(ChangeRect)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(ChangeRect.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(ChangeRect.Height)
                    End Select
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions = Size.Round(ChangeRect)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(ChangeRect.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(ChangeRect.Height * 2)
                    End Select
                Case ContentAlignment.MiddleCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(ChangeRect.Width * 2)
                            _Dimensions.Height = CInt(ChangeRect.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(ChangeRect.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(ChangeRect.Height * 2)
                    End Select
            End Select

            ' The origin is rebuilt from the unchanged anchor position with the new size, then
            ' clamped into the work bounds, which can still move the frame.
            _Origin = CalcViewPositionToOrigin(CurEntPosition)
            EnforceWorkBounds()
            Return True
        End Function

        ''' <summary>
        ''' DrawFigure reads these properties through their generated backing fields
        ''' _RelativePenWidth, _FillColor and _FrameType.
        ''' </summary>
        Public Property RelativePenWidth As Boolean = False

        ''' <summary>
        ''' Color.Empty means the interior is not filled.
        ''' </summary>
        Public Property FillColor As Color = Color.Empty

        ''' <summary>
        ''' Window, the default, falls under Case Else in DrawFigure and draws the pen centred on
        ''' the frame line.
        ''' </summary>
        Public Property FrameType As RectangleFrameType = RectangleFrameType.Window

        ' *** Protected Properties ***
        Protected _Angle As Integer
        ''' <summary>
        ''' Both this setter and Rotate pass the value through NormalizeAngle.
        ''' </summary>
        Public Property Angle() As Integer
            Get
                Return _Angle
            End Get
            Set(ByVal value As Integer)
                _Angle = NormalizeAngle(value)
            End Set
        End Property

        ' *** Public Methods ***
        ''' <summary>
        ''' Zeichnet den Rahmen: gedreht um die Mitte (Angle), innen mit FillColor gefüllt, der Stift
        ''' je nach FrameType außen (Flat), auf der Linie (Window) oder außen und innen (Symmetric).
        ''' Mit RelativePenWidth wächst die Stiftbreite mit der Ansicht.
        ''' </summary>
        Public Overrides Sub DrawFigure(ByVal Window As WPImage, ByVal g As Graphics)
            ' The frame is drawn in view coordinates. The graphics state is saved first and
            ' restored in Finally, so the rotation is undone even when Exit Sub leaves early for a
            ' frame with no pen.
            Dim r As Rectangle = Window.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions)))
            Dim state As Drawing2D.GraphicsState = g.Save()
            Try
                If _Angle <> 0 Then
                    ' Rotation about the centre: move the centre to the origin, rotate, then move
                    ' back.
                    Dim c As New PointF(r.X + r.Width / 2.0F, r.Y + r.Height / 2.0F)
                    g.TranslateTransform(c.X, c.Y)
                    g.RotateTransform(_Angle)
                    g.TranslateTransform(-c.X, -c.Y)
                End If
                If Not _FillColor.IsEmpty Then
                    Using FillBrush As New SolidBrush(_FillColor)
                        g.FillRectangle(FillBrush, r)
                    End Using
                End If
                If _Pen Is Nothing Then Exit Sub
                ' The pen is cloned so width changes here never alter the figure's own pen. With
                ' RelativePenWidth the width scales with the zoom: a frame stored 200 wide and
                ' shown 400 wide turns a 2 pixel pen into 4.
                Using FramePen As Pen = CType(_Pen.Pen.Clone(), Pen)
                    If _RelativePenWidth AndAlso _Dimensions.Width > 0 Then FramePen.Width = FramePen.Width * r.Width / _Dimensions.Width
                    Dim w As Single = FramePen.Width
                    Select Case _FrameType
                        Case RectangleFrameType.Flat
                            ' Flat grows the path by the pen width so the whole stroke lies
                            ' outside r: with w = 4 and r at (10, 10, 100, 50) the path runs at
                            ' (8, 8, 104, 54) and the inner edge of the stroke meets r.
                            g.DrawRectangle(FramePen, r.X - w / 2.0F, r.Y - w / 2.0F, r.Width + w, r.Height + w)
                        Case RectangleFrameType.Symmetric
                            ' Symmetric doubles the width on the unchanged path, so the stroke
                            ' reaches w outside and w inside r.
                            FramePen.Width = w * 2
                            g.DrawRectangle(FramePen, r)
                        Case Else
                            g.DrawRectangle(FramePen, r)
                    End Select
                End Using
            Finally
                g.Restore(state)
            End Try
        End Sub

        ''' <summary>
        ''' Angle, FillColor, FrameType and RelativePenWidth play no part here; only the outline is
        ''' printed, with the figure's own pen.
        ''' </summary>
        Public Overrides Sub PrintFigure(ByVal Page As Printing.PageSettings, ByVal g As Graphics)
            ' The stored top-left and size are used directly, with no zoom.
            g.DrawRectangle(_Pen.Pen, _Origin.X, _Origin.Y, _Dimensions.Width, _Dimensions.Height)
        End Sub

        ''' <summary>
        ''' With RelativePenWidth the figure is drawn again before the selection outline; otherwise
        ''' only the outline is drawn. The outline ignores Angle and follows the unrotated view
        ''' rectangle.
        ''' </summary>
        Public Overrides Sub DrawSelectedFigure(ByVal Window As WPImage, ByVal g As Graphics, ByVal SelectedBrush As Brush, ByVal LineWidth As Integer)
            If _RelativePenWidth = True Then
                DrawFigure(Window, g)
                Using SelectPen As New Pen(SelectedBrush, LineWidth)
                    g.DrawRectangle(SelectPen, Window.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                End Using
            Else
                Using SelectPen As New Pen(SelectedBrush, LineWidth)
                    g.DrawRectangle(SelectPen, Window.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                End Using
            End If
        End Sub

        ''' <summary>
        ''' The hit test uses ActionBounds, built from the stored _Origin and _Dimensions with no
        ''' view mapping and no rotation, so Point must be in those same coordinates.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal Point As Point) As Boolean
            Return ActionBounds.Contains(Point)
        End Function

        Public Overrides ReadOnly Property ActionBounds() As RectangleF
            Get
                ' Return the bounds around the frame
                Dim ViewBounds As New RectangleF(_Origin, _Dimensions)
                Return ViewBounds
            End Get
        End Property

        ''' <summary>
        ''' Quarter turns move the centre within ViewDimensions; 90 and 270 also swap width and
        ''' height, while 180 keeps them. _Angle is updated for any Degrees, so a value such as 45
        ''' only changes the angle.
        ''' </summary>
        Public Overrides Sub Rotate(ViewDimensions As SizeF, Degrees As Integer)
            Dim relpos As PointF
            Select Case Degrees
                Case 90
                    ' Rotate frame origin and dimensions
                    relpos = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    relpos = RotatePointRel(ViewDimensions, Degrees, relpos)
                    Dim t As Single = _Dimensions.Width
                    _Dimensions.Width = _Dimensions.Height
                    _Dimensions.Height = t
                    _Origin = CalcViewPositionToOrigin(relpos)
                Case 270
                    ' Rotate frame origin and dimensions
                    relpos = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    relpos = RotatePointRel(ViewDimensions, Degrees, relpos)
                    Dim t As Single = _Dimensions.Width
                    _Dimensions.Width = _Dimensions.Height
                    _Dimensions.Height = t
                    _Origin = CalcViewPositionToOrigin(relpos)
                Case 180
                    ' Rotate frame origin and dimensions
                    relpos = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    relpos = RotatePointRel(ViewDimensions, Degrees, relpos)
                    _Origin = CalcViewPositionToOrigin(relpos)
            End Select
            ' Adjust angle
            _Angle = NormalizeAngle(_Angle + Degrees)
        End Sub

        ''' <summary>
        ''' A cursor is mapped to a change mode only while no change is under way; any other cursor,
        ''' or a change already in progress, is passed to the base class.
        ''' </summary>
        Public Overrides Function WorkMouseDown(ByVal Cursor As Cursor, ByVal ChangeFigure As ChangeFigureMode) As ChangeFigureMode
            Select Case ChangeFigure
                Case ChangeFigureMode.None
                    Select Case Cursor
                        Case Cursors.SizeAll
                            Return ChangeFigureMode.Move
                        Case Cursors.SizeNS
                            Return ChangeFigureMode.ResizeVertical
                        Case Cursors.SizeWE
                            Return ChangeFigureMode.ResizeHorizontal
                        Case Cursors.SizeNESW, Cursors.SizeNWSE
                            Return ChangeFigureMode.Resize
                    End Select
            End Select
            Return MyBase.WorkMouseDown(Cursor, ChangeFigure)
        End Function


    End Class

#End Region

End Class
