' TextFigure works out how a text figure is resized, hit-tested, rotated and dragged, relative to
' an anchor point chosen by OriginPosition. WorkMouseCursor picks a cursor from where the pointer
' sits against the figure's edges and where the anchor lies. WorkMouseDown turns that cursor into
' a ChangeFigureMode. SetSizePoint takes that kind of mode and a dragged point and resizes the
' figure around the anchor. All of them share _Origin, _Dimensions and _OriginPosition, and
' SetSizePoint reads _Origin before changing _Dimensions, then writes _Origin back.
Partial Public Class WPImage : Inherits UserControl
    Partial Public Class TextFigure : Inherits FigureItem : Implements FigureTextClient
        ''' <summary>
        ''' The anchor's view position is read first. The dragged point is clamped so it cannot
        ''' cross the anchor on a side where the anchor sits on an edge, and the absolute offsets
        ''' become the new size. An axis where the anchor is centred gets a doubled offset, because
        ''' that offset covers only half the extent. The result is True on every path.
        ''' </summary>
        Public Overrides Function SetSizePoint(Value As Point, Optional Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional Constrained As Boolean = False) As Boolean
            Dim inBounds = CalcOriginToViewPosition(_Origin)
            Dim sizePreliminary As SizeF
            Dim newLocation As PointF = Value
            Select Case OriginPosition
                Case ContentAlignment.TopLeft
                    ' Example: with the anchor at view (100,100) and the pointer at (90,150), X is
                    ' clamped to 100, so the offset is 0 by 50 and Resize gives 0 by 50 rather
                    ' than a box flipped past the anchor.
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.TopCenter
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.TopRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.MiddleLeft
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                ' There is no clamping here because the anchor is the centre: crossing it only
                ' mirrors the offset, and Math.Abs absorbs that.
                Case ContentAlignment.MiddleCenter
                Case ContentAlignment.MiddleRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                Case ContentAlignment.BottomLeft
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.BottomCenter
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.BottomRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
            End Select
            ' Math.Abs makes both offsets non-negative whichever side of the anchor the pointer is
            ' on.
            sizePreliminary = New SizeF(Math.Abs(newLocation.X - inBounds.X), Math.Abs(newLocation.Y - inBounds.Y))
            Select Case Me.OriginPosition
                ' For corner anchors the offset is the whole extent. Resize sets both axes, while
                ' the one-axis modes keep the other axis. Any other mode leaves _Dimensions
                ' unchanged.
                Case ContentAlignment.TopLeft, ContentAlignment.TopRight, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions = Size.Round(sizePreliminary)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height)
                    End Select
                ' The anchor is centred horizontally, so the width is twice the horizontal offset.
                ' Example: anchor (100,100) and pointer (130,160) give an offset of 30 by 60, and
                ' Resize makes the figure 60 by 60.
                Case ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                            _Dimensions.Height = CInt(sizePreliminary.Height)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height)
                    End Select
                ' This mirrors the top/bottom-centre case with the axes swapped: the height is
                ' twice the vertical offset and the width is the plain horizontal offset.
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(sizePreliminary.Width)
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                    End Select
                ' Example: anchor (100,100) and pointer (130,80) give an offset of 30 by 20, and
                ' Resize makes the figure 60 by 40.
                Case ContentAlignment.MiddleCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                    End Select
            End Select
            ' The view point captured before the size change is converted back into _Origin now
            ' that _Dimensions holds the new size, so this step must stay after the size update.
            ' It runs for every mode, including those that left the size as it was.
            _Origin = CalcViewPositionToOrigin(inBounds)
            Return True
        End Function
        ''' <summary>
        ''' This has the same clamping and sizing as SetSizePoint. The differences are in Resize:
        ''' with a TopCenter or BottomCenter anchor it here doubles both width and height, and
        ''' with a MiddleLeft or MiddleRight anchor it here does not double the height.
        ''' </summary>
        Public Function SetSizePointOld(Value As Point, Optional Type As ChangeFigureMode = ChangeFigureMode.Resize, Optional Constrained As Boolean = False) As Boolean
            Dim inBounds = CalcOriginToViewPosition(_Origin)
            Dim sizePreliminary As SizeF
            Dim newLocation As PointF = Value
            Select Case OriginPosition
                Case ContentAlignment.TopLeft
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.TopCenter
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.TopRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y < inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.MiddleLeft
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                Case ContentAlignment.MiddleCenter
                Case ContentAlignment.MiddleRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                Case ContentAlignment.BottomLeft
                    If newLocation.X < inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.BottomCenter
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
                Case ContentAlignment.BottomRight
                    If newLocation.X > inBounds.X Then newLocation.X = inBounds.X
                    If newLocation.Y > inBounds.Y Then newLocation.Y = inBounds.Y
            End Select
            sizePreliminary = New SizeF(Math.Abs(newLocation.X - inBounds.X), Math.Abs(newLocation.Y - inBounds.Y))
            Select Case Me.OriginPosition
                Case ContentAlignment.TopLeft, ContentAlignment.TopRight, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions = Size.Round(sizePreliminary)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height)
                    End Select
                Case ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height)
                    End Select
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions = Size.Round(sizePreliminary)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                    End Select
                Case ContentAlignment.MiddleCenter
                    Select Case Type
                        Case ChangeFigureMode.Resize
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                        Case ChangeFigureMode.ResizeHorizontal
                            _Dimensions.Width = CInt(sizePreliminary.Width * 2)
                        Case ChangeFigureMode.ResizeVertical
                            _Dimensions.Height = CInt(sizePreliminary.Height * 2)
                    End Select
            End Select
            ' As in SetSizePoint, _Origin is re-derived from the earlier view point only after
            ' _Dimensions has been changed.
            _Origin = CalcViewPositionToOrigin(inBounds)
            Return True
        End Function
        ''' <summary>
        ''' The hit test uses only the rectangle from Bounds. Rectangle.Contains counts the left and
        ''' top edges as inside and the right and bottom edges as outside.
        ''' </summary>
        Public Overrides Function ContainsPoint(p As Point) As Boolean
            Return Me.Bounds.Contains(p)
        End Function

        ''' <summary>
        ''' Degrees is added to _Degrees and wrapped with Mod 360, so 300 plus 90 gives 30. VB Mod
        ''' keeps the sign of the left operand, so a negative sum stays negative: 0 plus -90 gives
        ''' -90. The origin is turned about center by the step Degrees, not by the total.
        ''' </summary>
        Public Overrides Sub Rotate(center As SizeF, Degrees As Integer)
            _Degrees = (_Degrees + Degrees) Mod 360
            _Origin = RotatePointRel(center, Degrees, _Origin)
        End Sub
        ''' <summary>
        ''' When no mode is active, the cursor chosen by WorkMouseCursor becomes an edit mode:
        ''' SizeAll moves, the one-axis arrows resize one dimension, and the diagonal arrows resize
        ''' both. Any other cursor, or an already active mode, goes to the base class.
        ''' </summary>
        Public Overrides Function WorkMouseDown(mouseCursor As Cursor, mode As ChangeFigureMode) As ChangeFigureMode
            Select Case mode
                Case ChangeFigureMode.None
                    Select Case mouseCursor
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
            Return MyBase.WorkMouseDown(mouseCursor, mode)
        End Function
        ''' <summary>
        ''' The cursor is chosen from where the pointer lies against FigureBounds and which side
        ''' holds the anchor. A band of half MouseSensitivity on either side of each edge counts as
        ''' a hit; a sensitivity of 8 gives 4 pixels each way through the shift. An edge or corner
        ''' that touches the anchor returns SizeAll, because resizing there would have to move the
        ''' anchor.
        ''' </summary>
        Public Overrides Function WorkMouseCursor(MouseLocation As Point, FigureBounds As Rectangle, e As System.Windows.Forms.MouseEventArgs) As Cursor
            Dim SensitivityHalf As Integer = MouseSensitivity >> 1
            ' Edges are hit-tested only when _Angle is a multiple of 180. Any other angle skips
            ' straight to the SizeAll at the end.
            Select Case _Angle Mod 180
                Case 0
                    ' Inflating by the half band lets points just outside the bounds still hit an
                    ' edge. Points beyond that band are handed to the base class.
                    If Rectangle.Inflate(FigureBounds, SensitivityHalf, SensitivityHalf).Contains(MouseLocation) Then
                        ' Select Case True takes the first case that holds, so the four corners
                        ' must be tested before the plain edges, which a corner point would also
                        ' satisfy.
                        Select Case True
                            Case Math.Abs(MouseLocation.X - FigureBounds.Left) < SensitivityHalf AndAlso Math.Abs(MouseLocation.Y - FigureBounds.Y) < SensitivityHalf
                                ' TopLeft, TopCenter and TopRight are the three lowest
                                ' ContentAlignment flags, so <= TopRight means the anchor is in
                                ' the top row. And with the three Left flags means the anchor is
                                ' in the left column. Either way this corner touches the anchor,
                                ' so it moves the figure instead of resizing it.
                                If _OriginPosition <= ContentAlignment.TopRight OrElse (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNWSE
                            Case Math.Abs(MouseLocation.X - FigureBounds.Right) < SensitivityHalf AndAlso Math.Abs(MouseLocation.Y - FigureBounds.Bottom) < SensitivityHalf
                                ' >= BottomLeft means the anchor is in the bottom row, since
                                ' BottomLeft, BottomCenter and BottomRight are the three highest
                                ' flags.
                                If _OriginPosition >= ContentAlignment.BottomLeft OrElse (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNWSE
                            Case Math.Abs(MouseLocation.X - FigureBounds.X) < SensitivityHalf AndAlso Math.Abs(MouseLocation.Y - FigureBounds.Bottom) < SensitivityHalf
                                If Me._OriginPosition >= ContentAlignment.BottomLeft OrElse (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNESW
                            Case Math.Abs(MouseLocation.X - FigureBounds.Right) < SensitivityHalf AndAlso Math.Abs(MouseLocation.Y - FigureBounds.Y) < SensitivityHalf
                                If _OriginPosition <= ContentAlignment.TopRight OrElse (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNESW
                            ' Example: with bounds X at 50, a pointer X of 47 and a half band of
                            ' 4, |47-50| is 3, which is less than 4, so the left edge is hit. With
                            ' a MiddleLeft anchor this returns SizeAll; with any other anchor it
                            ' returns SizeWE.
                            Case Math.Abs(MouseLocation.X - FigureBounds.X) < SensitivityHalf
                                If (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeWE
                            Case Math.Abs(MouseLocation.X - FigureBounds.Right) < SensitivityHalf
                                If (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeWE
                            ' The top edge moves the figure when the anchor is in the top row;
                            ' otherwise it resizes vertically.
                            Case Math.Abs(MouseLocation.Y - FigureBounds.Y) < SensitivityHalf
                                If _OriginPosition <= ContentAlignment.TopRight Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNS
                            Case Math.Abs(MouseLocation.Y - FigureBounds.Bottom) < SensitivityHalf
                                If _OriginPosition >= ContentAlignment.BottomLeft Then
                                    Return Cursors.SizeAll
                                End If
                                Return Cursors.SizeNS
                        End Select
                    Else
                        Return MyBase.WorkMouseCursor(MouseLocation, FigureBounds, e)
                    End If
            End Select
            ' This is reached for points inside the band-inflated rectangle that hit no edge, such
            ' as the interior, and for angles that are not a multiple of 180.
            Return Cursors.SizeAll
        End Function
    End Class
End Class
