    ' Holds two figure kinds nested in the WPImage control: an ellipse figure and a picture frame
    ' figure, each overriding FigureItem members. Both keep their geometry in _Origin and
    ' _Dimensions, and CalcOriginToViewPosition and CalcViewPositionToOrigin translate between
    ' that stored origin and a view position. Drawing turns the rounded geometry into view space
    ' through sender.RectangleToView. Mouse handling runs in two steps: WorkMouseCursor picks a
    ' cursor from where the pointer sits on the ellipse, then WorkMouseDown turns that cursor into
    ' a ChangeFigureMode. For the picture frame, SetSizePoint resizes around the point named by
    ' OriginPosition and keeps that point fixed.
    Partial Public Class WPImage
        Inherits UserControl

        Partial Public Class CircleFigure
            Inherits FigureItem

#If False Then ' repeat: declared in another file of this class (backing field of the auto property)
            Dim _IsCircle As Boolean
#End If

            ''' <summary>
            ''' Point.Round takes the origin to the nearest pixel and Size.Ceiling rounds the size
            ''' up, so a width of 10.2 becomes 11 and the outline is never drawn narrower than the
            ''' stored size.
            ''' </summary>
            Public Overrides Sub DrawFigure(sender As WPImage, g As Graphics)
                g.DrawEllipse(_Pen.Pen, sender.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
            End Sub

            ''' <summary>
            ''' The selection outline uses the same rectangle as DrawFigure, but draws it with a
            ''' temporary pen made from the given brush, dotSize pixels wide; Using disposes that
            ''' pen after the draw.
            ''' </summary>
            Public Overrides Sub DrawSelectedFigure(sender As WPImage, g As Graphics, brush As Brush, dotSize As Integer)
                Using pen As Pen = New Pen(brush, dotSize)
                    g.DrawEllipse(pen, sender.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                End Using
            End Sub

            ''' <summary>
            ''' The hit test uses the whole bounding rectangle in stored coordinates rather than the
            ''' ellipse, so points in the corners outside the curve also count as inside.
            ''' </summary>
            Public Overrides Function ContainsPoint(Point As Point) As Boolean
                Dim p As RectangleF = New RectangleF(_Origin, _Dimensions)
                Return p.Contains(Point)
            End Function

            ''' <summary>
            ''' Only 90, 180 and 270 change anything; any other degree leaves the figure untouched.
            ''' The centre is rotated relative to CroppingSize and then turned back into a stored
            ''' origin. For 90 and 270 the width and height swap first, so the conversion back sees
            ''' the new size: a 40x20 ellipse becomes 20x40 around the rotated centre.
            ''' </summary>
            Public Overrides Sub Rotate(CroppingSize As SizeF, degree As Integer)
                If degree = 90 OrElse degree = 270 Then
                    Dim t As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    t = RotatePointRel(CroppingSize, degree, t)
                    Dim Width As Single = _Dimensions.Width
                    _Dimensions.Width = _Dimensions.Height
                    _Dimensions.Height = Width
                    _Origin = CalcViewPositionToOrigin(t)
                ElseIf degree = 180 Then
                    Dim t As PointF = CalcOriginToViewPosition(_Origin, ContentAlignment.MiddleCenter)
                    t = RotatePointRel(CroppingSize, degree, t)
                    _Origin = CalcViewPositionToOrigin(t)
                End If
            End Sub

            ''' <summary>
            ''' Mapping applies only when no change is in progress. All four resize cursors give the
            ''' same plain Resize mode, because an ellipse drag does not tell horizontal from
            ''' vertical. Every other case falls through to the base class.
            ''' </summary>
            Public Overrides Function WorkMouseDown(cursor As Cursor, WorkMode As ChangeFigureMode) As ChangeFigureMode
                Select Case WorkMode
                    Case ChangeFigureMode.None
                        If cursor = Cursors.SizeAll Then
                            Return ChangeFigureMode.Move
                        End If
                        If cursor = Cursors.SizeNS OrElse cursor = Cursors.SizeWE OrElse cursor = Cursors.SizeNESW OrElse cursor = Cursors.SizeNWSE Then
                            Return ChangeFigureMode.Resize
                        End If
                End Select
                Return MyBase.WorkMouseDown(cursor, WorkMode)
            End Function

            Public Overrides Function WorkMouseCursor(ptClicked As Point, rectOutRectangle As Rectangle, e As MouseEventArgs) As Cursor
                ' Half the sensitivity widens the hit box on each side. With MouseSensitivity 8
                ' the rectangle grows by 4 pixels all round, and clicks outside it go to the base
                ' class.
                Dim Sensitivitaet As Integer = MouseSensitivity >> 1
                Dim r As Rectangle = Rectangle.Inflate(rectOutRectangle, Sensitivitaet, Sensitivitaet)
                If Not r.Contains(ptClicked) Then Return MyBase.WorkMouseCursor(ptClicked, rectOutRectangle, e)
                ' The centre uses integer halves, and the radius comes from the width alone. For a
                ' rectangle (0,0,100,60) the centre is (50,30) and the radius 50, even though the
                ' height is 60.
                Dim ptCenter As Point = New Point(rectOutRectangle.X + (rectOutRectangle.Width >> 1), rectOutRectangle.Y + (rectOutRectangle.Height >> 1))
                Dim Nearest As Integer = CInt(GetDist(ptClicked, ptCenter))
                Dim Radius As Integer = rectOutRectangle.Width >> 1
                ' Select Case True runs the first Case whose expression is True, so the edge band
                ' is tested before the interior. A point inside the ellipse but near its edge
                ' therefore gets a resize cursor, not a move cursor.
                Dim WorkMouseCursorDown As Boolean = True
                Select Case WorkMouseCursorDown
                    ' The edge band covers distances within MouseSensitivity of the radius. With
                    ' radius 50 and sensitivity 8, distances 43 to 57 pick a resize cursor.
                    Case Math.Abs(Nearest - Radius) < MouseSensitivity
                        ' Sectors are 45 degrees wide and share their limits, so the earlier
                        ' branch wins a tie: 22.5 gives SizeWE, not SizeNESW. The last range
                        ' overlaps the bottom-centre one, so only 292.5 to 337.5 reaches it. An
                        ' angle outside 0 to 360 matches no branch and falls through to the base
                        ' class below.
                        Dim dblTangenAngle As Double = GetAngle(ptCenter, ptClicked)
                        If dblTangenAngle >= 0 AndAlso dblTangenAngle <= 22.5 Then
                            Return Cursors.SizeWE ' right middle
                        ElseIf dblTangenAngle >= 337.5 AndAlso dblTangenAngle <= 360 Then
                            Return Cursors.SizeWE ' right middle
                        ElseIf dblTangenAngle >= 157.5 AndAlso dblTangenAngle <= 202.5 Then
                            Return Cursors.SizeWE ' left middle
                        ElseIf dblTangenAngle >= 67.5 AndAlso dblTangenAngle <= 112.5 Then
                            Return Cursors.SizeNS ' top center
                        ElseIf dblTangenAngle >= 247.5 AndAlso dblTangenAngle <= 292.5 Then
                            Return Cursors.SizeNS ' bottom center
                        ElseIf dblTangenAngle >= 22.5 AndAlso dblTangenAngle <= 67.5 Then
                            Return Cursors.SizeNESW ' right top
                        ElseIf dblTangenAngle >= 202.5 AndAlso dblTangenAngle <= 247.5 Then
                            Return Cursors.SizeNESW ' lower left
                        ElseIf dblTangenAngle >= 112.5 AndAlso dblTangenAngle <= 157.5 Then
                            Return Cursors.SizeNWSE 'top left 
                        ElseIf dblTangenAngle >= 247.5 AndAlso dblTangenAngle <= 337.5 Then
                            Return Cursors.SizeNWSE 'right bottom
                        End If
                    ' Inside the radius but outside the edge band, the whole figure moves.
                    Case Nearest < Radius
                        Return Cursors.SizeAll
                End Select
                Return MyBase.WorkMouseCursor(ptClicked, rectOutRectangle, e)
            End Function

            ''' <summary>
            ''' BaseClone copies the shared FigureItem state into the new instance; only the field
            ''' this class adds is copied by hand.
            ''' </summary>
            Public Overrides Function Clone() As FigureItem
                Dim d As CircleFigure = New CircleFigure
                BaseClone(d)
                d._IsCircle = _IsCircle
                Return d
            End Function

            ''' <summary>
            ''' The ellipse holds no cached images or other resources, so there is nothing to
            ''' release.
            ''' </summary>
            Public Overrides Sub ClearMemory()
            End Sub

            ''' <summary>
            ''' The region uses the same rounded view rectangle as DrawFigure, and it is built
            ''' before the Using block disposes the path.
            ''' </summary>
            Public Overrides Function DrawingRegion(sender As WPImage, g As Graphics) As Region
                Using Pfad As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
                    Pfad.AddEllipse(sender.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                    Return New Region(Pfad)
                End Using
            End Function

        End Class

        <Serializable>
        Partial Public Class PictureFigure
            Inherits FigureItem
            Implements FigureTextServer

            ''' <summary>
            ''' Width divided by height, used by ratio resizing in SetSizePoint. With aspect 1.5, a
            ''' width of 300 gives a height of 200.
            ''' </summary>
            Protected _Aspect As Double = 1
            Protected _Bitmap As Image = Nothing
            ''' <summary>
            ''' Cached data is left out of serialization, so after binary deserialization these
            ''' fields hold default values until rebuilt.
            ''' </summary>
            <NonSerialized>
            Protected _CacheBitmap As Image = Nothing
            <NonSerialized>
            Protected _CacheBitmapSize As Size

            <NonSerialized>
            Protected _Picture As Global.RenraRia.Picture.Picture = Nothing

            ''' <summary>
            ''' Binary deserialization does not run field initializers, so after a load these scale
            ''' factors are 0, not 1, until something assigns them.
            ''' </summary>
            <NonSerialized>
            Protected _ParentDPIX As Double = 1, _ParentDPIY As Double = 1
            <NonSerialized>
            Protected _CreationTime As DateTime = Now

            Protected _FileName As String

            Protected _Flags As FrameFlags

            Protected _TempSaveAspect As Boolean
            Public MarkSelection As Boolean = True
            Protected _ImageXDPI As Single = 300, _ImageYDPI As Single = 300, _Angle As Integer = 0
            Public Property CropValue As Integer = 0
            ''' <summary>
            ''' True only while the Angle setter reassigns Image. The Finally block resets it even
            ''' if that assignment throws.
            ''' </summary>
            Protected _Intern As Boolean = False
            <NonSerialized>
            Protected _MetaDataRead As Boolean = False
            <NonSerialized>
            Protected _IPTC As IPTC = Nothing
            <NonSerialized>
            Protected _Exif As RenraRia.Picture.Tiff = Nothing
            <NonSerialized>
            Protected _CloneFrom As FigureTextServer

            ''' <summary>
            ''' Setting the same value does nothing. Without a bitmap, the angle is only stored for
            ''' later. With a bitmap, the angle is stored first and the same bitmap is then passed
            ''' back through the Image setter, so the new angle takes effect.
            ''' </summary>
            Public Overridable Property Angle As Integer
                Get
                    Return _Angle
                End Get
                Set(value As Integer)
                    If value = _Angle Then Exit Property
                    If _Bitmap Is Nothing Then
                        _Angle = value
                        Exit Property
                    End If
                    _Angle = value
                    Try
                        _Intern = True
                        Me.Image = _Bitmap
                    Finally
                        _Intern = False
                    End Try
                End Set
            End Property

            ''' <summary>
            ''' The name is stored before ClearMemory runs, and any exception from ClearMemory is
            ''' swallowed, so the new name sticks even when clearing fails.
            ''' </summary>
            Public Property ImageFile As String
                Get
                    Return _FileName
                End Get
                Set(value As String)
                    Try
                        _FileName = value
                        ClearMemory()
                    Catch ex As Exception
                    End Try
                End Set
            End Property

            ''' <summary>
            ''' Being private, this parameterless constructor can only be used by code inside the
            ''' class.
            ''' </summary>
            Private Sub New()
            End Sub

            ''' <summary>
            ''' The view point is converted into the stored origin after the size is assigned, the
            ''' same order the Dimensions setter uses. New frames start with FrameFlags.Fit, and the
            ''' pen is wrapped so it can be serialized.
            ''' </summary>
            Public Sub New(Point As Point, size As Size, pen As Pen, name As String, Optional defReadOnly As Boolean = False)
                Me.ReadOnly = defReadOnly
                _Name = name
                _Dimensions = size
                _Origin = CalcViewPositionToOrigin(Point)
                _Pen = New PenSerializeable(pen)
                _Flags = FrameFlags.Fit
            End Sub

            Public Property Flags As FrameFlags
                Get
                    Return _Flags
                End Get
                Set(value As FrameFlags)
                    _Flags = value
                End Set
            End Property

            Public ReadOnly Property Aspect As Double
                Get
                    Return _Aspect
                End Get
            End Property

            ''' <summary>
            ''' Deselecting also clears _ScaleWork; selecting leaves it as it is.
            ''' </summary>
            Public Overrides Property Selected As Boolean
                Get
                    Return _Selected
                End Get
                Set(value As Boolean)
                    _Selected = value
                    If value Then Exit Property
                    If Not _ScaleWork Then Exit Property
                    _ScaleWork = False
                End Set
            End Property

            ''' <summary>
            ''' Callers read and write view positions, while the field keeps the converted origin.
            ''' </summary>
            Public Overrides Property Origin As PointF
                Get
                    Return CalcOriginToViewPosition(_Origin)
                End Get
                Set(value As PointF)
                    _Origin = CalcViewPositionToOrigin(value)
                End Set
            End Property

            ''' <summary>
            ''' The view position of the origin is captured before the size changes. For every
            ''' anchor except TopLeft, the stored origin is then rebuilt from that position so the
            ''' anchor point stays where it was; TopLeft keeps the stored origin unchanged.
            ''' </summary>
            Public Overrides Property Dimensions As SizeF
                Get
                    Return _Dimensions
                End Get
                Set(value As SizeF)
                    Dim ptHohe As PointF = CalcOriginToViewPosition(_Origin)
                    _Dimensions = value
                    Select Case OriginPosition
                        Case ContentAlignment.TopLeft
                        Case Else
                            _Origin = CalcViewPositionToOrigin(ptHohe)
                    End Select
                End Set
            End Property

            ''' <summary>
            ''' Value is the dragged point in view coordinates. It is first clamped so it cannot
            ''' cross the anchor named by OriginPosition, and its distance from the anchor becomes
            ''' PlanSize. The size is then set from PlanSize and Type, and the anchor is restored at
            ''' the end. The method returns True in every case.
            ''' </summary>
            Public Overloads Overrides Function SetSizePoint(Value As Point, Optional Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional ratio As Boolean = False) As Boolean
                ' The ratio request is recorded as well as used directly below.
                _TempSaveAspect = ratio
                Dim PlanSize As SizeF
                Dim ptOldOriginPosition As PointF = CalcOriginToViewPosition(_Origin)
                Dim TempPoint As PointF = Value
                Select Case OriginPosition
                    Case ContentAlignment.TopLeft
                        ' Clamping stops the drag from crossing the anchor. With a TopLeft anchor
                        ' at (50,50), a drag to (30,80) becomes (50,80), which gives a PlanSize of
                        ' 0x30.
                        If TempPoint.X < ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                        If TempPoint.Y < ptOldOriginPosition.Y Then
                            TempPoint.Y = ptOldOriginPosition.Y
                        End If
                    Case ContentAlignment.TopCenter
                        If TempPoint.Y < ptOldOriginPosition.Y Then TempPoint.Y = ptOldOriginPosition.Y
                    Case ContentAlignment.TopRight
                        If TempPoint.X > ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                        If TempPoint.Y < ptOldOriginPosition.Y Then TempPoint.Y = ptOldOriginPosition.Y
                    Case ContentAlignment.MiddleLeft
                        If TempPoint.X < ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                    ' No clamp is applied for a centre anchor, because the absolute distance is
                    ' doubled for both sides below.
                    Case ContentAlignment.MiddleCenter
                    Case ContentAlignment.MiddleRight
                        If TempPoint.X > ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                    Case ContentAlignment.BottomLeft
                        If TempPoint.X < ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                        If TempPoint.Y > ptOldOriginPosition.Y Then TempPoint.Y = ptOldOriginPosition.Y
                    Case ContentAlignment.BottomCenter
                        If TempPoint.Y > ptOldOriginPosition.Y Then TempPoint.Y = ptOldOriginPosition.Y
                    Case ContentAlignment.BottomRight
                        If TempPoint.X > ptOldOriginPosition.X Then TempPoint.X = ptOldOriginPosition.X
                        If TempPoint.Y > ptOldOriginPosition.Y Then TempPoint.Y = ptOldOriginPosition.Y
                End Select

                PlanSize = New SizeF(Math.Abs(TempPoint.X - ptOldOriginPosition.X), Math.Abs(TempPoint.Y - ptOldOriginPosition.Y))

                Select Case OriginPosition
                    ' With a corner anchor, the distance is the full size. Ratio mode derives the
                    ' height from the width for Resize and ResizeHorizontal, and the width from
                    ' the height for ResizeVertical.
                    Case ContentAlignment.TopLeft, ContentAlignment.TopRight, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                        Select Case Type
                            Case ChangeFigureMode.Resize
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Width)
                                    _Dimensions.Height = CInt(PlanSize.Width / _Aspect)
                                Else
                                    _Dimensions = Size.Round(PlanSize)
                                End If
                            Case ChangeFigureMode.ResizeHorizontal
                                _Dimensions.Width = CInt(PlanSize.Width)
                                If ratio Then
                                    _Dimensions.Height = CInt(PlanSize.Width / _Aspect)
                                End If
                            Case ChangeFigureMode.ResizeVertical
                                _Dimensions.Height = CInt(PlanSize.Height)
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Height * _Aspect)
                                End If
                        End Select
                    ' With a centre anchor, the distance covers only half the figure, so it is
                    ' doubled. With the anchor at (100,100) and a drag to (160,130), the size
                    ' becomes 120x60; with ratio on and aspect 2, the height is 120/2 = 60.
                    Case ContentAlignment.MiddleCenter
                        Select Case Type
                            Case ChangeFigureMode.Resize
                                _Dimensions.Width = CInt(PlanSize.Width * 2)
                                If ratio Then
                                    _Dimensions.Height = CInt(PlanSize.Width * 2 / _Aspect)
                                Else
                                    _Dimensions.Height = CInt(PlanSize.Height * 2)
                                End If
                            Case ChangeFigureMode.ResizeHorizontal
                                _Dimensions.Width = CInt(PlanSize.Width * 2)
                                If ratio Then
                                    _Dimensions.Height = CInt(PlanSize.Width * 2 / _Aspect)
                                End If
                            Case ChangeFigureMode.ResizeVertical
                                _Dimensions.Height = CInt(PlanSize.Height * 2)
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Height * 2 * _Aspect)
                                End If
                        End Select
                    ' The anchor sits on a vertical edge, so the width is the full distance while
                    ' the height extends both ways and is doubled.
                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                        Select Case Type
                            Case ChangeFigureMode.Resize
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Width)
                                    _Dimensions.Height = CInt(PlanSize.Width / _Aspect)
                                Else
                                    _Dimensions.Width = CInt(PlanSize.Width)
                                    _Dimensions.Height = CInt(PlanSize.Height * 2)
                                End If
                            Case ChangeFigureMode.ResizeHorizontal
                                _Dimensions.Width = CInt(PlanSize.Width)
                                If ratio Then
                                    _Dimensions.Height = CInt(PlanSize.Width / _Aspect)
                                End If
                            Case ChangeFigureMode.ResizeVertical
                                _Dimensions.Height = CInt(PlanSize.Height * 2)
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Height * 2 * _Aspect)
                                End If
                        End Select
                    ' The anchor sits on a horizontal edge, so the height is the full distance
                    ' while the width extends both ways and is doubled.
                    Case ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                        Select Case Type
                            Case ChangeFigureMode.Resize
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Width * 2)
                                    _Dimensions.Height = CInt(PlanSize.Width * 2 / _Aspect)
                                Else
                                    _Dimensions.Width = CInt(PlanSize.Width * 2)
                                    _Dimensions.Height = CInt(PlanSize.Height)
                                End If
                            Case ChangeFigureMode.ResizeHorizontal
                                _Dimensions.Width = CInt(PlanSize.Width * 2)
                                If ratio Then
                                    _Dimensions.Height = CInt(PlanSize.Width * 2 / _Aspect)
                                End If
                            Case ChangeFigureMode.ResizeVertical
                                _Dimensions.Height = CInt(PlanSize.Height)
                                If ratio Then
                                    _Dimensions.Width = CInt(PlanSize.Height * _Aspect)
                                End If
                        End Select
                End Select
                ' The stored origin is rebuilt from the anchor's view position captured before
                ' resizing, so the anchor point stays in place whatever the new size is.
                _Origin = CalcViewPositionToOrigin(ptOldOriginPosition)
                Return True
            End Function

        End Class

    End Class
