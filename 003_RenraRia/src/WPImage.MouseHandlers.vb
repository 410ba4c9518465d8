' Handles mouse input for the image control: hit-testing figures, panning the picture and drawing,
' resizing or moving one figure (_CurrentFrame). The _ActionType field decides what each mouse
' event does. A press in FrameDraw mode adds the frame, moves size it, and the release finishes it
' and switches to FrameResize. Later moves in that mode resize or move the frame as _FigureWork
' says, and the release resets _FigureWork to zero. _MouseDownPoint and _MouseOrigin, shared
' across the handlers, anchor the Ctrl axis lock and the step-by-step offsets of panning and
' moving.
Imports System.Drawing.Drawing2D

Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns Nothing unless _WorkFigures and _ShowFigures are set and _FigureWork is zero, so no
    ''' hit is found while a change is in progress. The scan runs from the last index down, so the
    ''' highest-indexed match wins: if figures 0 and 2 both contain the point, figure 2 is returned.
    ''' ReadOnly figures are skipped, so a read-only figure on top does not hide an editable one
    ''' below it.
    ''' </summary>
    Public Function GetFigureAtPointOfView(ByVal cP As System.Drawing.Point) As FigureItem
        If Me._WorkFigures Then
            If Me._ShowFigures Then
                If Me._FigureWork = 0 Then
                    Dim j As Integer
                    ' The view point is converted only after the guards pass, and ContainsPoint
                    ' tests the converted value.
                    cP = Me.PointToImage(cP)
                    For j = Me._Figures.Count - 1 To 0 Step -1
                        Dim liFigure As FigureItem = Me._Figures.Item(j)
                        If (liFigure.ContainsPoint(cP)) AndAlso (Not liFigure.ReadOnly) Then
                            Return Me._Figures.Item(j)
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same guards and top-down scan as GetFigureAtPointOfView, but with no filter, so ReadOnly,
    ''' unselected and template figures can all be returned.
    ''' </summary>
    Public Function GetAnyFigureAtPointOfView(ByVal cP As System.Drawing.Point) As FigureItem
        If Me._WorkFigures Then
            If Me._ShowFigures Then
                If Me._FigureWork = 0 Then
                    Dim j As Integer
                    cP = Me.PointToImage(cP)
                    For j = Me._Figures.Count - 1 To 0 Step -1
                        Dim liFigure As FigureItem = Me._Figures.Item(j)
                        If (liFigure.ContainsPoint(cP)) Then
                            Return Me._Figures.Item(j)
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only Selected figures match, so an unselected figure above a selected one does not block it.
    ''' </summary>
    Public Function GetAnySelectedFigureAtPointOfView(ByVal cP As System.Drawing.Point) As FigureItem
        If Me._WorkFigures Then
            If Me._ShowFigures Then
                If Me._FigureWork = 0 Then
                    Dim j As Integer
                    cP = Me.PointToImage(cP)
                    For j = Me._Figures.Count - 1 To 0 Step -1
                        Dim liFigure As FigureItem = Me._Figures.Item(j)
                        If (liFigure.ContainsPoint(cP)) AndAlso (liFigure.Selected) Then
                            Return Me._Figures.Item(j)
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only figures whose IsTemplate is set match, scanned from the highest index down.
    ''' </summary>
    Public Function GetTemplateFigureAtPointOfView(ByVal cP As System.Drawing.Point) As FigureItem
        If Me._WorkFigures Then
            If Me._ShowFigures Then
                If Me._FigureWork = 0 Then
                    Dim j As Integer
                    cP = Me.PointToImage(cP)
                    For j = Me._Figures.Count - 1 To 0 Step -1
                        Dim liFigure As FigureItem = Me._Figures.Item(j)
                        If (liFigure.ContainsPoint(cP)) AndAlso (liFigure.IsTemplate) Then
                            Return Me._Figures.Item(j)
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes a point already in image coordinates, so no PointToImage call is made; OnMouseMove
    ''' passes it the converted pointer position.
    ''' </summary>
    Public Function GetFigureAtPointOfImage(ByVal cP As System.Drawing.Point) As FigureItem
        If Me._WorkFigures Then
            If Me._ShowFigures Then
                If Me._FigureWork = 0 Then
                    Dim j As Integer
                    For j = Me._Figures.Count - 1 To 0 Step -1
                        Dim liFigure As FigureItem = Me._Figures.Item(j)
                        If (liFigure.ContainsPoint(cP)) AndAlso (Not liFigure.ReadOnly) Then
                            Return Me._Figures.Item(j)
                        End If
                    Next
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Begins the gesture: a figure handed to DrawFigure is placed at the press point and shown, so that
    ''' OnMouseMove sizes it and OnMouseUp completes it.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Recorded on every press; both OnMouseMove and OnMouseUp use it as the anchor for the
        ' Ctrl axis lock.
        _MouseDownPoint = e.Location
        ' The _DrawFigureStarted guard keeps a second press from adding the same frame to _Figures
        ' twice before the release clears the flag.
        If _ActionType = MouseActionType.FrameDraw AndAlso _CurrentFrame IsNot Nothing AndAlso Not _DrawFigureStarted Then
            ' The origin is snapped with ValidateGridPoint, the same snapping the later size
            ' points get.
            _CurrentFrame.Origin = ValidateGridPoint(PointToImage(e.Location))
            _Figures.Add(_CurrentFrame)
            _DrawFigureStarted = True
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        Select Case _ActionType
            Case MouseActionType.Move
                If Me._bPictureMove Then
                    Me._bPictureMove = False
                    ' After panning, the hand cursor returns only when there is a base item and
                    ' the release point lies inside _DrawRectangle.
                    If (Not Me._BaseItem Is Nothing) AndAlso (Me._DrawRectangle.Contains(e.Location)) Then
                        If Me.Cursor <> Cursors.Hand Then
                            Me.Cursor = Cursors.Hand
                        End If
                    Else
                        If Me.Cursor <> Cursors.Default Then
                            Me.Cursor = Cursors.Default
                        End If
                    End If

                    ' OnMouseMove moves _MouseOrigin after each step, so only the movement since
                    ' the last step is applied here. For example, last origin (100,100) and
                    ' release at (103,98) shift the picture by (3,-2).
                    Dim iOffset As System.Drawing.Size = e.Location - _MouseOrigin
                    _PositionRectangle.Location += iOffset
                    Me.ValidateBounds()
                    Me.Invalidate(Me.iGetFrame())

                    ' i is never assigned, so it stays 0, and Update runs only when _UpdateCount
                    ' is zero; otherwise the invalidated area is left to repaint later.
                    Dim iUpdateCount As Integer = Me._UpdateCount
                    Dim i As Integer
                    If ((1 = 1) AndAlso (iUpdateCount = i)) Then
                        Me.Update()
                    End If
                End If
            Case MouseActionType.FrameDraw
                ' Captured before any event fires, so FigureDrawed receives the frame that was
                ' drawn.
                Dim inewFrame As FigureItem = _CurrentFrame
                If Not (_CurrentFrame Is Nothing) Then
                    ' The release point gets the same Ctrl axis lock and ValidateGridPoint as the
                    ' drag updates in OnMouseMove.
                    Dim iPointB As Point = e.Location
                    If (Control.ModifierKeys And Keys.Control) <> 0 Then
                        ' For example, a press at (10,10) and release at (14,30) give |dy| 20 >
                        ' |dx| 4, so X is pinned to 10 and the frame stays vertical.
                        If Math.Abs(e.Y - _MouseDownPoint.Y) > Math.Abs(e.X - _MouseDownPoint.X) Then iPointB.X = _MouseDownPoint.X Else iPointB.Y = _MouseDownPoint.Y
                    End If
                    _CurrentFrame.SetSizePoint(ValidateGridPoint(PointToImage(iPointB)), ChangeFigureMode.Resize, False)

                    RaiseEvent FigureReady(Me, _CurrentFrame)

                    ' Checked again because _CurrentFrame is a field that can change while the
                    ' FigureReady handlers run.
                    If Not (_CurrentFrame Is Nothing) Then
                        _CurrentFrame.Selected = True
                    End If
                    ' After the switch, moves resize or move the new figure instead of drawing
                    ' another one.
                    Me._ActionType = MouseActionType.FrameResize

                    Me.Invalidate()

                    Dim iUpdateCount As Integer = Me._UpdateCount
                    Dim i As Integer
                    If ((1 = 1) AndAlso (iUpdateCount = i)) Then
                        Me.Update()
                    End If
                    ' Cleared so that the next press in FrameDraw mode can start a new figure.
                    Me._DrawFigureStarted = False
                Else
                    ' With no frame set, the mode falls back to panning, but both events below
                    ' still fire, carrying Nothing.
                    Me._ActionType = MouseActionType.Move
                End If
                RaiseEvent FigureDrawed(Me, inewFrame)
                RaiseEvent FigureSelected(Me, _CurrentFrame, Nothing, EventSource.FigureDrawed)
            Case MouseActionType.FrameResize
                Me._bPictureMove = False
                ' The resize modes need no final step here because OnMouseMove already applied
                ' each size point.
                Select Case _FigureWork
                    Case ChangeFigureMode.Resize

                    Case ChangeFigureMode.ResizeHorizontal

                    Case ChangeFigureMode.ResizeVertical

                    Case ChangeFigureMode.Move
                        If Not (Me._CurrentFrame.ScaleWork) Then
                            ' Origin is rounded to whole pixels and snapped to the grid once, at
                            ' release, unless ScaleWork is set.
                            Me._CurrentFrame.Origin = ValidateGridPoint(System.Drawing.Point.Round(_CurrentFrame.Origin))
                            Me.Invalidate()

                            Dim iUpdateCount = Me._UpdateCount
                            Dim i As Integer
                            If ((1 = 1) AndAlso (iUpdateCount = i)) Then
                                Me.Update()
                            End If
                            RaiseEvent FigureMove(Me, _CurrentFrame, False)
                        End If
                    Case Else
                End Select
                ' Resetting to zero lets the GetFigureAt… hit-tests find figures again.
                Me._FigureWork = 0
                RaiseEvent FigureReady(Me, _CurrentFrame)

            Case Else
        End Select
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        Dim iPointB As Point = e.Location
        ' The Ctrl lock is applied before the mode switch, so panning, drawing and resizing are
        ' all limited to the axis with the larger movement.
        Dim lICtrl As Boolean = (Control.ModifierKeys And Keys.Control) <> 0
        If lICtrl Then
            Dim iDelta As Point = e.Location - _MouseDownPoint
            Dim iDX As Integer = Math.Abs(iDelta.X)
            Dim iDY As Integer = Math.Abs(iDelta.Y)

            If iDY > iDX Then
                iPointB.X = _MouseDownPoint.X
            Else
                iPointB.Y = _MouseDownPoint.Y
            End If
        End If

        ' Derived from the locked point, so every image-space operation below sees the axis lock.
        Dim iImagePoint As Point = PointToImage(iPointB)
        Select Case _ActionType
            Case MouseActionType.Move
                If Me._bPictureMove Then
                    ' The picture moves incrementally: each step adds the offset from _MouseOrigin
                    ' and then resets it to the current point.
                    Dim iOffset As System.Drawing.Size = iPointB - _MouseOrigin
                    _PositionRectangle.Location += iOffset

                    _MouseOrigin = iPointB
                    Me.ValidateBounds()
                    Me.Invalidate(Me.iGetFrame())

                    Dim lPictureUpdateCount As Integer = Me._UpdateCount
                    Dim lPictureFirst As Integer
                    ' lPictureFirst is left at its default 0, so Update runs only when
                    ' _UpdateCount is zero.
                    If (lPictureUpdateCount = lPictureFirst) Then
                        Me.Update()
                    End If
                    ' Leaving here skips the MousePositionAtPicture event while panning.
                    Exit Sub
                Else
                    ' The hand cursor is offered only when a scroll bar is visible, meaning there
                    ' is something to pan.
                    If ((Me.HScrollBar.Visible) OrElse (Me.VScrollBar.Visible)) AndAlso (Not Me._BaseItem Is Nothing) Then
                        If (Me._DrawRectangle.Contains(iPointB)) Then
                            If Me.Cursor <> Cursors.Hand Then
                                Me.Cursor = Cursors.Hand
                            End If
                        Else
                            If Me.Cursor <> Cursors.Default Then
                                Me.Cursor = Cursors.Default
                            End If
                        End If
                    Else
                        If Me.Cursor <> Cursors.Default Then
                            Me.Cursor = Cursors.Default
                        End If
                    End If
                End If
            Case MouseActionType.FrameDraw
                If Not _CurrentFrame Is Nothing Then
                    Dim bResult As Boolean = _DrawFigureStarted

                    ' Sizing happens only after OnMouseDown has set _DrawFigureStarted; moves
                    ' before the press only report the position.
                    If (bResult AndAlso _DrawFigureStarted) Then
                        If (_CurrentFrame.SetSizePoint(ValidateGridPoint(iImagePoint), ChangeFigureMode.Resize, False)) Then
                            Me.Invalidate()

                            Dim iUpdateCount As Integer = Me._UpdateCount
                            Dim i As Integer
                            If (1 = 1) AndAlso (iUpdateCount = i) Then
                                Me.Update()
                            End If
                        Else
                            ' When SetSizePoint reports no change, the sub returns early, skipping
                            ' both the repaint and the position event.
                            Exit Sub
                        End If
                    End If
                End If

            Case MouseActionType.FrameResize
                If Not _CurrentFrame Is Nothing Then
                    ' The frame's ActionBounds are turned into a view rectangle so that
                    ' WorkMouseCursor can compare them with the view-space pointer.
                    Dim iRect As Rectangle = RectangleToView(Rectangle.Truncate(_CurrentFrame.ActionBounds))
                    Dim iMoveRectangle As Rectangle = iRect
                    Dim Punkt As Point = iPointB
                    Dim i As Integer = Me._MouseSensitivity >> 1
                    ' Returns Nothing while _FigureWork is nonzero, so the first case below can
                    ' match only when no change is in progress.
                    Dim iMoveFrame As FigureItem = GetFigureAtPointOfImage(iImagePoint)

                    Select Case True
                        ' Select Case True runs the first true case. When idle, with the pointer
                        ' off the current frame and Alt not held, the default cursor is shown;
                        ' holding Alt keeps the frame's own cursor lookup.
                        Case (Me._FigureWork = 0) AndAlso (Not _CurrentFrame Is iMoveFrame) AndAlso (Not ((Control.ModifierKeys And Keys.Alt) <> 0))
                            If Me.Cursor <> Cursors.Default Then
                                Me.Cursor = Cursors.Default
                            End If
                        ' Always true at this point because the enclosing If already checked it,
                        ' so it catches every case the first one rejects.
                        Case Not _CurrentFrame Is Nothing
                            Select Case Me._FigureWork
                                Case ChangeFigureMode.None
                                    'poszukiwanie zestawu kursorw myszy
                                    Dim iMoveCursor As Cursor = _CurrentFrame.WorkMouseCursor(iPointB, iMoveRectangle, e)
                                    If iMoveCursor <> Me.Cursor Then
                                        Me.Cursor = iMoveCursor
                                    End If

                                Case ChangeFigureMode.Resize
                                    ' The third argument is True unless Shift is held.
                                    If (Me._CurrentFrame.SetSizePoint(ValidateGridPoint(iImagePoint), Me._FigureWork, Not ((Control.ModifierKeys And Keys.Shift) <> 0))) Then
                                        Me.Invalidate()

                                        Dim iUpdateCount As Integer = Me._UpdateCount
                                        Dim iSingle As Integer
                                        If ((1 = 1) AndAlso (iUpdateCount = iSingle)) Then
                                            Me.Update()
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                    RaiseEvent FigureResize(Me, _CurrentFrame)

                                Case ChangeFigureMode.ResizeHorizontal
                                    ' Only X is snapped to the grid; Y follows the raw image
                                    ' point.
                                    If (_CurrentFrame.SetSizePoint(New System.Drawing.Point(ValidateGridPoint(iImagePoint).X, iImagePoint.Y), Me._FigureWork, Not ((Control.ModifierKeys And Keys.Shift) <> 0))) Then
                                        Me.Invalidate()

                                        Dim iUpdateCount As Integer = Me._UpdateCount
                                        Dim iSingle As Integer
                                        If ((1 = 1) AndAlso (iUpdateCount = iSingle)) Then
                                            Me.Update()
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                    RaiseEvent FigureResize(Me, _CurrentFrame)

                                Case ChangeFigureMode.ResizeVertical
                                    ' Only Y is snapped to the grid; X follows the raw image
                                    ' point.
                                    If (_CurrentFrame.SetSizePoint(New System.Drawing.Point(iImagePoint.X, ValidateGridPoint(iImagePoint).Y), Me._FigureWork, Not ((Control.ModifierKeys And Keys.Shift) <> 0))) Then
                                        Me.Invalidate()

                                        Dim iUpdateCount As Integer = Me._UpdateCount
                                        Dim iSingle As Integer
                                        If ((1 = 1) AndAlso (iUpdateCount = iSingle)) Then
                                            Me.Update()
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                    RaiseEvent FigureResize(Me, _CurrentFrame)

                                Case ChangeFigureMode.Move
                                    'przesunicie punktw
                                    Dim iMoveFigure As Boolean = Me._CurrentFrame.WorkMouseMove(iImagePoint - PointToImage(_MouseOrigin), Me)

                                    _MouseOrigin = iPointB

                                    Me.Invalidate()

                                    Dim iUpdateCount As Integer = Me._UpdateCount
                                    Dim iSingle As Integer
                                    If (1 = 1) AndAlso (iUpdateCount = iSingle) Then
                                        Me.Update()
                                    End If
                                    RaiseEvent FigureMove(Me, _CurrentFrame, iMoveFigure)
                                Case Else

                            End Select
                    End Select

                    ' Raised on every move in FrameResize mode, even when only the cursor changed,
                    ' unless an earlier Exit Sub returned.
                    RaiseEvent FigureModify(Me, _CurrentFrame)
                End If

            Case Else
        End Select

        ' Forwards the button, clicks and wheel delta unchanged, but with the pointer given in
        ' image coordinates after the Ctrl lock.
        RaiseEvent MousePositionAtPicture(Me, New MouseEventArgs(e.Button, e.Clicks, iImagePoint.X, iImagePoint.Y, e.Delta))
    End Sub

    ''' <summary>
    ''' Straight-line distance, the square root of the summed squared differences; (0,0) and (3,4)
    ''' give 5.
    ''' </summary>
    Protected Shared Function GetPointDistance(ByVal a As Point, ByVal b As Point) As Double
        Return Math.Pow(Math.Pow(Math.Abs(a.X - b.X), 2) + Math.Pow(Math.Abs(a.Y - b.Y), 2), 0.5)
    End Function

End Class
