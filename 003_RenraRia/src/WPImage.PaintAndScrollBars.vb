' Paints the image control: background, base image, figure frames, optional dimming outside the
' selected figures, and the grid. It also keeps the cursor, scroll bars and keyboard zoom in step
' with the view. A scroll bar change moves _PositionRectangle by the negative scroll value, then
' ValidateBounds recomputes the layout and only _DrawRectangle is invalidated. While _UpdateCount
' is above zero, OnPaint draws nothing and the scroll handlers skip Update, so batched changes
' repaint once. Keys typed on either scroll bar are passed to OnKeyPress, so the zoom keys work
' whichever part has focus.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

#Region "Definitions (Member, Property)"

#End Region

    ''' <summary>
    ''' Returns the direction from initialPoint to targetPoint in degrees, counter-clockwise from
    ''' the positive X axis, with screen Y flipped so that a smaller Y counts as up. Each diagonal
    ''' quadrant takes Atan of a positive ratio and offsets it. From (0,0), target (1,-1) gives 45,
    ''' (-1,-1) gives 135, (-1,1) gives 225 and (1,1) gives 315, so results lie in [0, 360).
    ''' </summary>
    Protected Shared Function GetAngle(initialPoint As Point, targetPoint As Point) As Double
        If targetPoint.X > initialPoint.X AndAlso targetPoint.Y = initialPoint.Y Then
            Return 0 'Right

        ElseIf targetPoint.X > initialPoint.X AndAlso targetPoint.Y < initialPoint.Y Then
            Return Math.Atan((initialPoint.Y - targetPoint.Y) / (targetPoint.X - initialPoint.X)) * 180 / Math.PI 'Up - right

        ElseIf targetPoint.X = initialPoint.X AndAlso targetPoint.Y < initialPoint.Y Then
            Return 90 'Up

        ElseIf targetPoint.X < initialPoint.X AndAlso targetPoint.Y < initialPoint.Y Then
            Return (Math.PI - Math.Atan((initialPoint.Y - targetPoint.Y) / (initialPoint.X - targetPoint.X))) * 180 / Math.PI 'up - left

        ElseIf targetPoint.X < initialPoint.X AndAlso targetPoint.Y = initialPoint.Y Then
            Return 180 'Left

        ElseIf targetPoint.X < initialPoint.X AndAlso targetPoint.Y > initialPoint.Y Then
            Return (Math.Atan((targetPoint.Y - initialPoint.Y) / (initialPoint.X - targetPoint.X)) + Math.PI) * 180 / Math.PI 'down - left

        ElseIf targetPoint.X = initialPoint.X AndAlso targetPoint.Y > initialPoint.Y Then
            Return 270 'Down

        ElseIf targetPoint.X > initialPoint.X AndAlso targetPoint.Y > initialPoint.Y Then
            Return (2 * Math.PI - Math.Atan((targetPoint.Y - initialPoint.Y) / (targetPoint.X - initialPoint.X))) * 180 / Math.PI 'down - right

        End If
        ' Reached only when both points are equal; there is no direction, and 0 is returned, the
        ' same value as "right".
        Return 0
    End Function

    ''' <summary>
    ''' Abstand zweier Punkte.
    ''' </summary>
    Protected Shared Function GetDist(initialPoint As Point, targetPoint As Point) As Double
        ' The differences are stored as Double, so squaring them cannot overflow Integer; (0,0) to
        ' (3,4) gives 5.
        Dim dx As Double = targetPoint.X - initialPoint.X
        Dim dy As Double = targetPoint.Y - initialPoint.Y
        Return Math.Sqrt(dx * dx + dy * dy)
    End Function


    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        MyBase.OnMouseEnter(e)

        ' Only the Move action type changes the cursor; other types leave it as it is.
        Select Case MyClass._ActionType

            ' Only when a scroll bar is visible, an image is loaded and the pointer lies inside
            ' _DrawRectangle does the cursor become Hand; otherwise it is Default. While
            ' _bPictureMove is True the cursor is left untouched.
            Case MouseActionType.Move
                If MyClass._bPictureMove Then Exit Sub
                If HScrollBar.Visible OrElse VScrollBar.Visible Then
                    ' PointToClient converts the screen position into client coordinates, the same
                    ' space as _DrawRectangle.
                    If MyClass._BaseItem IsNot Nothing AndAlso MyClass._DrawRectangle.Contains(PointToClient(MousePosition)) Then
                        If Me.Cursor <> System.Windows.Forms.Cursors.Hand Then
                            Me.Cursor = System.Windows.Forms.Cursors.Hand
                        End If
                    Else
                        If Me.Cursor <> System.Windows.Forms.Cursors.Default Then
                            Me.Cursor = System.Windows.Forms.Cursors.Default
                        End If
                    End If
                Else
                    If Me.Cursor <> System.Windows.Forms.Cursors.Default Then
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                    End If
                End If
        End Select
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)

        Select Case MyClass._ActionType

            Case MouseActionType.Move
                ' Same _bPictureMove guard as OnMouseEnter; otherwise leaving the control restores
                ' the Default cursor.
                If MyClass._bPictureMove Then Exit Sub
                If Me.Cursor <> Cursors.Default Then Me.Cursor = Cursors.Default
        End Select
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' With SourceOver the whole client area is cleared. In the other mode only the area
        ' outside _DrawRectangle is filled, because the image drawn in OnPaint covers the rest. If
        ' the image fills the client area, nothing is painted here.
        Select Case MyClass._CompositeMode
            Case CompositingMode.SourceOver
                e.Graphics.Clear(Me.BackColor)
            Case Else
                If MyClass._DrawRectangle = Me.ClientRectangle Then
                    Exit Sub
                End If
                Using reg As New Drawing.Region(Me.ClientRectangle)
                    reg.Exclude(MyClass._DrawRectangle)
                    Using br As New SolidBrush(Me.BackColor)
                        e.Graphics.FillRegion(br, reg)
                    End Using
                End Using
        End Select
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' While updates are suspended the foreground is not drawn at all; the background may still
        ' be painted.
        If MyClass._UpdateCount > 0 Then Exit Sub
        If Not MyClass._BaseItem Is Nothing Then

            e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.GammaCorrected
            ' The control's compositing and interpolation settings apply to DrawBase, which draws
            ' _SourceRectangle of the image into _DrawRectangle.
            e.Graphics.CompositingMode = _CompositeMode
            e.Graphics.InterpolationMode = _ScaleQuality
            MyClass._BaseItem.DrawBase(e.Graphics, Me, MyClass._DrawRectangle, _SourceRectangle)

            If _ShowFigures Then
                If MyClass._Figures.Count > 0 Then

                    Try
                        ' A single checkerboard brush in the frame fore and back colours is shared
                        ' by all figures and disposed after the loop.
                        Using br As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.LargeCheckerBoard, MyClass._FrameForeColor, MyClass._FrameBackColor)
                            For i As Integer = 0 To MyClass._Figures.Count - 1
                                MyClass._Figures(i).DrawAutoSelectFigure(Me, e.Graphics, br, MyClass._FrameDrawPenWidth)
                            Next i
                        End Using


                        ' Region dem Markierten Figure
                        If Me.HighLightingSelectedFigure Then
                            If MyClass._CurrentFrame IsNot Nothing Then
                                If Not Me._CurrentFrame.Dimensions.IsEmpty Then
                                    ' The dimming region starts infinite. Every other selected
                                    ' figure and the current frame are cut out of it, so the
                                    ' translucent black fill darkens everything except the
                                    ' selected figures.
                                    Using region As New Drawing.Region
                                    'Region löschen
                                    region.MakeInfinite()

                                    'es soll nur der sichtbare Bereich (DrawRectangle) gezeichnet werden
                                    region.Translate(-MyClass._DrawRectangle.X, -MyClass._DrawRectangle.Y)
                                    For Each fi As FigureItem In Me._Figures
                                        If fi.Selected AndAlso Not fi Is MyClass._CurrentFrame Then
                                            region.Exclude(fi.DrawingRegion(Me, e.Graphics))
                                        End If
                                    Next

                                    '.... und auch nicht das aktive Figur
                                    'Region vom Figure
                                    region.Exclude(MyClass._CurrentFrame.DrawingRegion(Me, e.Graphics))

                                    e.Graphics.Clip = region
                                    ' SourceOver is set so the translucent fill blends with the
                                    ' image already drawn instead of replacing its pixels.
                                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                                    ' The alpha comes from HighLightingSelectedFigureTransparency,
                                    ' which its setter keeps within 20..235.
                                    Using dimBrush As New SolidBrush(Color.FromArgb(_HighLightingSelectedFigureTransparency, Color.Black))
                                        e.Graphics.FillRectangle(dimBrush, e.ClipRectangle)
                                    End Using

                                    ' The clip is reset so that the grid drawn next is not limited
                                    ' to the dimming region.
                                    e.Graphics.ResetClip()
                                    End Using
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End If


                ' The grid is drawn after the dimming, so it stays on top and is not darkened.
                If MyClass._ShowFigures AndAlso MyClass._FigureGrid = True Then
                    MyClass._GridFigure.DrawFigure(Me, e.Graphics)
                End If

            End If

        Else
            ' Without an image, only the area to be repainted is filled with BackColor.
            Using sBrush As New SolidBrush(Me.BackColor)
                e.Graphics.Clip.MakeInfinite()
                e.Graphics.FillRectangle(sBrush, e.ClipRectangle)
            End Using

        End If
    End Sub

    ''' <summary>
    ''' Diese Funktion Highlightet die ausgewählte Figure
    ''' </summary>
    <Category("Behavior"), DefaultValue(GetType(Boolean), "False")>
    Public Property HighLightingSelectedFigure As Boolean
        Get
            Return MyClass._HighLightingSelectedFigure
        End Get
        Set(value As Boolean)
            ' The control is repainted only on a real change and only when a current frame exists,
            ' because the dimming is drawn only in that case. Invalidate followed by Update
            ' repaints at once.
            If Not (value = _HighLightingSelectedFigure) Then
                MyClass._HighLightingSelectedFigure = value
                If Not MyClass._CurrentFrame Is Nothing Then
                    Me.Invalidate()
                    Me.Update()
                End If
            End If
        End Set
    End Property


    <Category("Behavior"), DefaultValue(GetType(Integer), "128")>
    Public Property HighLightingSelectedFigureTransparency As Integer
        Get
            Return MyClass._HighLightingSelectedFigureTransparency
        End Get
        Set(value As Integer)
            ' The value is clamped to 20..235 before use as the alpha of the dimming brush; 10
            ' becomes 20 and 300 becomes 235.
            MyClass._HighLightingSelectedFigureTransparency = Math.Min(Math.Max(value, 20), 235)
            If Not MyClass._CurrentFrame Is Nothing Then
                Invalidate()
                Me.Update()
            End If
        End Set
    End Property

    Public ReadOnly Property DoWorkImage As Boolean
        Get
            Return MyClass._DoWorkImage
        End Get
    End Property

    Public Property WorkFont As String
        Get
            Return MyClass._WorkFont
        End Get
        Set(value As String)
            ' A null or empty font name falls back to the fixed value returned by Cleanup.xEnt.
            If String.IsNullOrEmpty(value) Then
                value = Cleanup.xEnt("DŶɪͣѭ")
            End If
            MyClass._WorkFont = value
        End Set
    End Property

    Public Property WorkPenWidth As Single
        Get
            Return MyClass._WorkPenWidth
        End Get
        Set(value As Single)
            ' Pen widths below 1 are raised to 1.
            If value < 1.0 Then
                value = 1.0
            End If
            MyClass._WorkPenWidth = value
        End Set
    End Property

    Public Property WorkFontSize As Single
        Get
            Return MyClass._WorkFontSize
        End Get
        Set(value As Single)
            ' Font sizes below 2 are raised to 2.
            If value < 2.0 Then
                value = 2.0
            End If
            MyClass._WorkFontSize = value
        End Set
    End Property

    ''' <summary>
    ''' Attached to HScrollBar. Up and Down step VScrollBar by one and move focus to it.
    ''' SuppressKeyPress keeps the horizontal bar from also acting on the key. Right falls into an
    ''' empty case.
    ''' </summary>
    Private Sub VScrollBar1_KeyDown(sender As Object, e As KeyEventArgs) Handles HScrollBar.KeyDown
        Select Case e.KeyData
            Case Keys.Right
            Case Keys.Up
                If Me.VScrollBar.Value > 0 Then
                    Me.VScrollBar.Value -= 1
                End If
                Me.VScrollBar.Focus()
                e.SuppressKeyPress = True
            Case Keys.Down
                If Me.VScrollBar.Value < Me.VScrollBar.Maximum Then
                    Me.VScrollBar.Value += 1
                End If
                Me.VScrollBar.Focus()
                e.SuppressKeyPress = True

        End Select
    End Sub


    ''' <summary>
    ''' While _Intern is set, value changes do not move the image. Otherwise a scroll value of 50
    ''' puts the image's left edge at X = -50 before ValidateBounds recomputes the bounds.
    ''' </summary>
    Private Sub _HScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles HScrollBar.ValueChanged
        If _Intern Then Exit Sub
        _PositionRectangle.X = -Me.HScrollBar.Value
        ValidateBounds()
        Invalidate(MyClass._DrawRectangle)
        If MyClass._UpdateCount = 0 Then Me.Update()

    End Sub

    ''' <summary>
    ''' Attached to VScrollBar and the mirror of the handler above: Left and Right step HScrollBar
    ''' by one and focus it, and Up falls into an empty case.
    ''' </summary>
    Private Sub _HScrollBar_KeyDown(sender As Object, e As KeyEventArgs) Handles VScrollBar.KeyDown
        Select Case e.KeyData
            Case Keys.Up
            Case Keys.Left
                If Me.HScrollBar.Value > 0 Then
                    Me.HScrollBar.Value -= 1
                End If
                HScrollBar.Focus()
                e.SuppressKeyPress = True

            Case Keys.Right
                If Me.HScrollBar.Value < Me.HScrollBar.Maximum Then
                    Me.HScrollBar.Value += 1
                End If
                Me.HScrollBar.Focus()
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Vertical counterpart of the horizontal handler: the scroll value becomes the negative Y
    ''' offset of _PositionRectangle.
    ''' </summary>
    Private Sub _VScrollBar_ValueChanged(sender As Object, e As EventArgs) Handles VScrollBar.ValueChanged
        If _Intern Then Exit Sub
        _PositionRectangle.Y = -Me.VScrollBar.Value
        ValidateBounds()
        Invalidate(MyClass._DrawRectangle)
        If MyClass._UpdateCount = 0 Then Me.Update()

    End Sub

    ''' <summary>
    ''' Attached to HScrollBar. Hovering a bar makes it a tab stop and selects it so that it
    ''' receives the keys. Leaving it clears the tab stop and hands focus to btnAktion.
    ''' </summary>
    Private Sub VScrollBar_MouseEnter(sender As Object, e As EventArgs) Handles HScrollBar.MouseEnter
        HScrollBar.TabStop = True
        HScrollBar.Select()
    End Sub

    Private Sub VScrollBar_MouseLeave(sender As Object, e As EventArgs) Handles HScrollBar.MouseLeave
        HScrollBar.TabStop = False
        btnAktion.Select()
    End Sub

    Private Sub HScrollBar_MouseEnter(sender As Object, e As EventArgs) Handles VScrollBar.MouseEnter
        VScrollBar.TabStop = True
        VScrollBar.Select()
    End Sub

    Private Sub HScrollBar_MouseLeave(sender As Object, e As EventArgs) Handles VScrollBar.MouseLeave
        VScrollBar.TabStop = False
        btnAktion.Select()
    End Sub

    ''' <summary>
    ''' btnAktion is shown only while at least one scroll bar is visible. No Handles clause attaches
    ''' this method here.
    ''' </summary>
    Private Sub _UserControl1_Resize(sender As Object, e As EventArgs)

        With btnAktion
            .Visible = HScrollBar.Visible OrElse VScrollBar.Visible

        End With
    End Sub

    ''' <summary>
    ''' Setzt oder gibt die Bildposition zurück
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    Public Property OriginPosition As ContentAlignment
        Get
            Return MyClass._OriginPosition
        End Get
        Set(value As ContentAlignment)
            ' Assigning the current value does nothing. A new value is copied to every figure
            ' before FigureOriginChanged is raised.
            Dim cal As ContentAlignment = MyClass._OriginPosition

            If Not cal = value Then
                MyClass._OriginPosition = value
                For i As Integer = 0 To Me._Figures.Count - 1
                    MyClass._Figures(i).OriginPosition = MyClass._OriginPosition
                Next
                RaiseEvent FigureOriginChanged(Me, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the current origin to every figure again without raising FigureOriginChanged.
    ''' </summary>
    Public Sub UpdateOriginPosition()
        For i As Integer = 0 To Me._Figures.Count - 1
            MyClass._Figures(i).OriginPosition = MyClass._OriginPosition
        Next
    End Sub
    ''' <summary>
    ''' "+" and "-" change the zoom by 0.1. When _ZoomFaktor is -1 (the value the "0" key sets), the
    ''' current factor is first taken as the displayed width over the image width; an 800-pixel
    ''' image shown 400 wide gives 0.5, and "+" then gives 0.6.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        Select Case e.KeyChar
            Case "+"c
                Dim fZoom As Double = MyClass._ZoomFaktor
                If MyClass._ZoomFaktor = -1 Then
                    If _BaseItem Is Nothing Then Exit Select
                    MyClass._ZoomFaktor = _PositionRectangle.Width / _BaseItem.Dimensions.Width
                    fZoom = MyClass._ZoomFaktor
                End If
                fZoom += 0.1F
                ' Adding the Single 0.1F to a Double leaves a small binary error, such as
                ' 0.6000000015; rounding to one decimal removes it.
                ZoomFactor = Math.Round(fZoom, 1)
            Case "-"c
                Dim fZoom As Double = MyClass._ZoomFaktor
                If MyClass._ZoomFaktor = -1 Then
                    If _BaseItem Is Nothing Then Exit Select
                    MyClass._ZoomFaktor = _PositionRectangle.Width / _BaseItem.Dimensions.Width
                    fZoom = MyClass._ZoomFaktor
                End If
                fZoom -= 0.1F
                ZoomFactor = Math.Round(fZoom, 1)
            Case "0"c
                ZoomFactor = -1
            Case "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                ' A digit sets a whole zoom factor directly: "3" has code 51, and 51 - 48 gives 3.
                ZoomFactor = Asc(e.KeyChar) - 48
            Case ","c, "."c, "/"c
            Case Else

        End Select
        MyBase.OnKeyPress(e)

    End Sub
    ''' <summary>
    ''' Key presses on either scroll bar go through the control's own zoom handling.
    ''' </summary>
    Private Sub _SKH_KeyPress(sender As Object, e As KeyPressEventArgs) Handles VScrollBar.KeyPress, HScrollBar.KeyPress
        OnKeyPress(e)
    End Sub


End Class
