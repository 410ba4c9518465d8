' Gives the image control its zoom and pan handling and its mouse handling for the figures drawn
' over the image. The four transform functions convert between image coordinates and view
' coordinates using _ZoomFaktor and _PositionRectangle, and the rest of the file relies on them.
' ValidateBoundsWork uses the zoom to rebuild _PositionRectangle, _DrawRectangle and
' _SourceRectangle, then syncs the scroll bars. Resize events and the mouse wheel call it through
' ValidateBounds. Click handlers convert the cursor to image coordinates and hit-test _Figures
' from the last entry to the first, so later figures win.
Imports System.Runtime.InteropServices
Imports ZLibNet

Partial Public Class WPImage
    Inherits UserControl


#Region "Ereignisse "



#End Region



#Region "Transformationen"

    ''' <summary>
    ''' Transformiert einen Punkt vom Bild in die Ansicht
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PointToView(ByVal x As Integer, ByVal y As Integer) As Drawing.Point
        ' A zoom of -1 means fit-to-window, so the real factor is taken from the displayed width
        ' over the image width. Example: an image 2000 wide shown 500 wide gives 0.25, so image
        ' point (400,200) becomes (100,50) before the offset is added.
        Dim factor As Double = _ZoomFaktor
        Select Case factor
            Case -1
                Dim item As BaseItem = Me._BaseItem
                ' With no image loaded in fit mode, no factor exists and the point is returned
                ' unchanged.
                If item Is Nothing Then Return New Point(x, y)
                factor = Me._PositionRectangle.Width / Me._BaseItem.Dimensions.Width
        End Select
        ' VB converts each Double product back to Integer by rounding, so view coordinates can be
        ' off by up to half a pixel.
        PointToView = New Point(x * factor, y * factor)
        ' The offset is added after scaling, because _PositionRectangle.Location is already in
        ' view pixels and may be negative when the image is scrolled.
        PointToView.Offset(_PositionRectangle.Location)
    End Function

    ''' <summary>
    ''' Transformiert einen Punkt von der Ansicht auf das Bild
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PointToImage(ByVal Value As Point) As Point
        ' This reverses PointToView in the opposite order: the scroll offset is removed first,
        ' then the scale is divided out.
        Value.Offset(-_PositionRectangle.X, -_PositionRectangle.Y)
        Dim factor As Double = _ZoomFaktor
        Select Case factor
            Case -1
                Dim item As BaseItem = _BaseItem
                If item Is Nothing Then Return Value
                factor = _PositionRectangle.Width / Me._BaseItem.Dimensions.Width
        End Select
        ' If the division result cannot become an Integer, for example when the factor is zero,
        ' the exception is swallowed. The point then comes back with only the offset removed.
        Try
            ' Absicherung
            Value.X = Value.X / factor
            Value.Y = Value.Y / factor
        Catch
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Transformiert ein Rechteck vom Bild in die Ansicht
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RectangleToView(ByVal Value As Rectangle) As Rectangle
        Dim factor As Double = _ZoomFaktor
        Select Case factor
            Case -1
                Dim item As BaseItem = Me._BaseItem
                If item Is Nothing Then Return Value
                factor = Me._PositionRectangle.Width / Me._BaseItem.Dimensions.Width
        End Select
        ' Location and size are scaled separately and each is rounded, so a rectangle converted to
        ' the view and back may differ from the original by a pixel.
        Value.X *= factor
        Value.Y *= factor
        Value.Width *= factor
        Value.Height *= factor
        Value.Offset(_PositionRectangle.Location)
        Return Value
    End Function

    ''' <summary>
    ''' Transformiert ein Rechteck von der Ansicht in das Bild
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RectangleToImage(ByVal Value As Rectangle) As Rectangle
        Dim factor As Double = _ZoomFaktor
        Select Case factor
            Case -1
                Dim item As BaseItem = Me._BaseItem
                If item Is Nothing Then Return Value
                factor = Me._PositionRectangle.Width / Me._BaseItem.Dimensions.Width
        End Select
        ' The offset is removed before dividing, matching PointToImage. ValidateBoundsWork depends
        ' on this to turn the visible area into _SourceRectangle.
        Value.Offset(-_PositionRectangle.X, -_PositionRectangle.Y)
        Value.X /= factor
        Value.Y /= factor
        Value.Width /= factor
        Value.Height /= factor
        Return Value
    End Function

#End Region


#Region "Größeneinstellungen"


    ''' <summary>
    ''' Stellt die Grenzen der Anzeige ein.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ValidateBounds()
        ' Once the window handle exists, the work is marshalled to the UI thread through Invoke.
        ' Before that, it runs directly on the caller.
        If Me.IsHandleCreated Then
            Invoke(New MethodInvoker(AddressOf ValidateBoundsWork))
        Else
            ValidateBoundsWork()
        End If
    End Sub

#End Region


    Private Sub ValidateBoundsWork()
        ' During a batch update (_UpdateCount > 0), recalculation is deferred. _Intern blocks
        ' re-entry while the scroll bar values are being changed at the end of this method.
        If _UpdateCount > 0 Then Return
        If _Intern = True Then Return
        ' Kein Bild, alles undefiniert
        If _BaseItem Is Nothing Then
            RepaintGUI()
            ' Without an image, only the scroll bars are positioned and the source area is
            ' emptied.
            _SourceRectangle = Rectangle.Empty
            Return
        End If
        ' Angepasst
        If _ZoomFaktor = -1 Then
            ' The old position is kept so ZoomFactorChanged fires only when the fitted layout
            ' really changes.
            Dim save As Rectangle = _PositionRectangle
            RepaintGUI()
            HScrollBar.Visible = False
            VScrollBar.Visible = False
            Dim r As Rectangle = Me.ClientRectangle
            _DrawRectangle = r
            ' Auffüllen
            _SourceRectangle.Location = Point.Empty
            _SourceRectangle.Size = Drawing.Size.Truncate(_BaseItem.Dimensions)
            Dim Ratio As Double = _BaseItem.Dimensions.Width / _BaseItem.Dimensions.Height
            Dim w As Integer = 0
            ' Größter der Zoomfaktoren
            w = _DrawRectangle.Width / Ratio
            Select Case w
                Case Is > _DrawRectangle.Height
                    w = _DrawRectangle.Height * Ratio
                    _DrawRectangle.X = (r.Width - w) >> 1
                    _DrawRectangle.Width = w
                Case Else
                    _DrawRectangle.Y = (r.Height - w) >> 1
                    _DrawRectangle.Height = w
            End Select
            _PositionRectangle = _DrawRectangle
            If _PositionRectangle.Equals(save) Then Return
            RaiseEvent ZoomFactorChanged(Me, New WPImageEventArgs(-1, Drawing.Size.Truncate(_BaseItem.Dimensions), _DrawRectangle, _SourceRectangle))
            Return
        End If
        ' Normal
        _PositionRectangle.Size = New Size(_BaseItem.Dimensions.Width * _ZoomFaktor, _BaseItem.Dimensions.Height * _ZoomFaktor)
        ' Anzeigerechteck putzen
        Dim viewArea As Rectangle = GetPositionRectangle()
        _DrawRectangle = GetTwipsRectangle(viewArea)
        ' auf Anzeigegröße
        If Not _DrawRectangle.Width = _PositionRectangle.Width Then
            ' The X offset is clamped so the image never leaves a gap at the right or left edge.
            ' Example: draw width 800, image width 1200, X = -600 gives a right edge of 600 < 800,
            ' so X becomes -400. An image narrower than the view ends up at X = 0.
            If _PositionRectangle.X + _PositionRectangle.Width < _DrawRectangle.Width Then _PositionRectangle.X = _DrawRectangle.Width - _PositionRectangle.Width
            If _PositionRectangle.X > 0 Then _PositionRectangle.X = 0
        End If
        If Not _DrawRectangle.Height = _PositionRectangle.Height Then
            If _PositionRectangle.Y + _PositionRectangle.Height < _DrawRectangle.Height Then _PositionRectangle.Y = _DrawRectangle.Height - _PositionRectangle.Height
            If _PositionRectangle.Y > 0 Then _PositionRectangle.Y = 0
        End If
        ' The visible part of the image in image coordinates. On an axis where the whole image
        ' fits, the origin is forced to 0 so rounding or a leftover offset cannot shift it.
        _SourceRectangle = RectangleToImage(_DrawRectangle)
        If _DrawRectangle.Height >= _PositionRectangle.Height Then _SourceRectangle.Y = 0
        If _DrawRectangle.Width >= _PositionRectangle.Width Then _SourceRectangle.X = 0
        ' Schiebeleisten angleichen
        _Intern = True
        Try
            HScrollBar.LargeChange = _DrawRectangle.Width >> 1
            ' Maximum includes LargeChange because a WinForms scroll bar can only reach Maximum -
            ' LargeChange + 1. The usable range then roughly covers the hidden width of the image.
            HScrollBar.Maximum = _PositionRectangle.Width - _DrawRectangle.Width + HScrollBar.LargeChange
            VScrollBar.LargeChange = _DrawRectangle.Height >> 1
            VScrollBar.Maximum = _PositionRectangle.Height - _DrawRectangle.Height + VScrollBar.LargeChange
        Catch
        End Try
        Try
            ' The scroll value is the negated offset. A value outside the bar's range throws, and
            ' the Catch leaves the bar unchanged.
            If _PositionRectangle.X <= 0 Then HScrollBar.Value = -_PositionRectangle.X
            If _PositionRectangle.Y <= 0 Then VScrollBar.Value = -_PositionRectangle.Y
        Catch
        Finally
            _Intern = False
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Both resize overrides skip recalculation during batch updates. Otherwise they lay out
        ' again and repaint right away.
        If _UpdateCount > 0 Then Return
        Try
            SuspendLayout()
            ValidateBounds()
        Finally
            ResumeLayout()
            Update()
        End Try
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        If _UpdateCount > 0 Then Return
        Try
            SuspendLayout()
            ValidateBounds()
        Finally
            ResumeLayout()
            Invalidate()
            Update()
        End Try
    End Sub

    ''' <summary>
    ''' Stellt Position und Größe der Schiebeleisten ein
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RepaintGUI()
        ' The horizontal bar is pinned to the bottom edge and the vertical bar to the right edge.
        ' btnAktion takes the top of one and the left of the other, so it sits in the bottom-right
        ' corner. Each property is assigned only when it differs, which avoids needless moves.
        Dim newValue As Integer = ClientSize.Height - HScrollBar.Height
        If HScrollBar.Top <> newValue Then
            HScrollBar.Top = newValue
            btnAktion.Top = newValue
        End If
        newValue = ClientSize.Width - VScrollBar.Width
        If VScrollBar.Left <> newValue Then
            VScrollBar.Left = newValue
            btnAktion.Left = newValue
        End If
        newValue = ClientSize.Width - VScrollBar.Width
        If HScrollBar.Width <> newValue Then HScrollBar.Width = newValue
        newValue = ClientSize.Height - HScrollBar.Height
        If VScrollBar.Height <> newValue Then VScrollBar.Height = newValue
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        ' Focus is taken explicitly on entry so the control receives keyboard and wheel input.
        Focus()
    End Sub

    Public Sub EndFrameWork()
        ' Resets figure editing to its idle state: no figure operation, and mouse drags move the
        ' picture.
        _FigureWork = ChangeFigureMode.None
        _ActionType = MouseActionType.Move
        If _CurrentFrame IsNot Nothing Then
            _CurrentFrame.Selected = False
            Dim c As FigureItem = _CurrentFrame
            ' The field is cleared before FigureDeSelected is raised, so handlers already see no
            ' current frame.
            _CurrentFrame = Nothing
            RaiseEvent FigureDeSelected(Me, c, EventSource.EndFrameWork)
        End If
        If _UpdateCount <> 0 Then Return
        Invalidate()
        Update()
    End Sub


    ''' <summary>
    ''' Zeichenrechteck vergrößern oder verkleinern
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        Try
            Dim FigureScale As Boolean = True
            ' FigureScale is always True, so each comparison simply tests its right-hand
            ' condition. Ctrl+wheel over a selected frame resizes the frame itself.
            If FigureScale = ((_CurrentFrame IsNot Nothing) AndAlso (Control.ModifierKeys And Keys.Control) <> 0) Then
                Dim FigureRatio As Double = _CurrentFrame.Dimensions.Width / _CurrentFrame.Dimensions.Height
                Select Case Math.Sign(e.Delta)
                    Case Is = 1
                        ' The frame grows or shrinks by 10% in width, and the height is derived
                        ' from the saved aspect ratio. Example: 200x100 (ratio 2) becomes 220x110
                        ' on wheel up, and about 182x91 on wheel down after rounding.
                        _CurrentFrame.Dimensions = New Size(_CurrentFrame.Dimensions.Width * 1.1, _CurrentFrame.Dimensions.Width * 1.1 / FigureRatio)
                    Case Else
                        _CurrentFrame.Dimensions = New Size(_CurrentFrame.Dimensions.Width / 1.1, _CurrentFrame.Dimensions.Width / 1.1 / FigureRatio)
                End Select
                Invalidate()
                If _UpdateCount = 0 Then Update()
                RaiseEvent FigureResize(Me, _CurrentFrame)
                RaiseEvent FigureReady(Me, _CurrentFrame)
                Return
            End If
            ' When the current frame is in scale mode, which a double-click toggles, the wheel
            ' changes the frame's ScaleFactor instead of the picture zoom.
            If FigureScale = ((_CurrentFrame IsNot Nothing) AndAlso _CurrentFrame.ScaleWork) Then
                Dim BildSichtRechteck As Rectangle = RectangleToView(Rectangle.Truncate(_CurrentFrame.Bounds))
                Dim neuGrößeSichtRechteck As Rectangle = _CurrentFrame.ScaledToViewRectangle(Me)
                Dim FaktorenSicht As PointF = _CurrentFrame.ScaleCalcFactors(Me)
                ' phuu... 
                Dim AlteLageAuswahl As New PointF(
                                                            ((e.Location.X - BildSichtRechteck.X) * FaktorenSicht.X),
                                                            ((e.Location.Y - BildSichtRechteck.Y) * FaktorenSicht.Y))
                ' Faktor
                Select Case _CurrentFrame.ScaleFactor
                    ' The step size grows with the current factor: 0.01 up to 0.19, 0.1 up to 1.1,
                    ' 0.2 up to 3, and 1 above that. Rounding removes float drift. Example: 0.5
                    ' goes to 0.6 on wheel up.
                    Case Is <= 0.19F
                        _CurrentFrame.ScaleFactor = Math.Round(_CurrentFrame.ScaleFactor + Math.Sign(e.Delta) / 100.0F, 2)
                    Case Is <= 1.1F
                        _CurrentFrame.ScaleFactor = Math.Round(_CurrentFrame.ScaleFactor + Math.Sign(e.Delta) / 10.0F, 1)
                    Case Is <= 3
                        _CurrentFrame.ScaleFactor = Math.Round(_CurrentFrame.ScaleFactor + Math.Sign(e.Delta) / 5.0F, 1)
                    Case Else
                        _CurrentFrame.ScaleFactor = Math.Round(_CurrentFrame.ScaleFactor + Math.Sign(e.Delta), 0)
                End Select
                Dim aktSichtRechteck As Rectangle = _CurrentFrame.ScaledToViewRectangle(Me)
                FaktorenSicht = _CurrentFrame.ScaleCalcFactors(Me)
                Dim NeueLageAuswahl As New PointF(((e.Location.X - BildSichtRechteck.X) * FaktorenSicht.X), ((e.Location.Y - BildSichtRechteck.Y) * FaktorenSicht.Y))
                ' The new origin moves against the shift of the scaled rectangle and against the
                ' change in the pointer's scaled offset, so content near the pointer stays roughly
                ' in place.
                aktSichtRechteck.Location = New Point(aktSichtRechteck.X - (neuGrößeSichtRechteck.X - aktSichtRechteck.X) - NeueLageAuswahl.X + AlteLageAuswahl.X, aktSichtRechteck.Y - (neuGrößeSichtRechteck.Y - aktSichtRechteck.Y) - NeueLageAuswahl.Y + AlteLageAuswahl.Y)
                ' innerhalb des Bildes?
                If aktSichtRechteck.X > 0 AndAlso aktSichtRechteck.X + aktSichtRechteck.Width > BildSichtRechteck.Width Then
                    If aktSichtRechteck.X > BildSichtRechteck.Width - aktSichtRechteck.Width Then
                        aktSichtRechteck.X = BildSichtRechteck.Width - aktSichtRechteck.Width
                    Else
                        aktSichtRechteck.X = 0
                    End If
                End If
                If aktSichtRechteck.Y > 0 AndAlso aktSichtRechteck.Y + aktSichtRechteck.Height > BildSichtRechteck.Height Then
                    If aktSichtRechteck.Y > BildSichtRechteck.Height - aktSichtRechteck.Height Then
                        aktSichtRechteck.Y = BildSichtRechteck.Height - aktSichtRechteck.Height
                    Else
                        aktSichtRechteck.Y = 0
                    End If
                End If
                ' When the scaled rectangle fits inside but is shifted left, it snaps to whichever
                ' side is closer. Example: width 300, rectangle width 200 at X = -20 leaves a
                ' right gap of 120, and since 20 < 120, X becomes 0.
                If aktSichtRechteck.X + aktSichtRechteck.Width < BildSichtRechteck.Width AndAlso aktSichtRechteck.X < 0 Then
                    If Math.Abs(aktSichtRechteck.X) < (BildSichtRechteck.Width - (aktSichtRechteck.X + aktSichtRechteck.Width)) Then
                        aktSichtRechteck.X = 0
                    Else
                        aktSichtRechteck.X = BildSichtRechteck.Width - aktSichtRechteck.Width
                    End If
                End If
                If aktSichtRechteck.Y + aktSichtRechteck.Height < BildSichtRechteck.Height AndAlso aktSichtRechteck.Y < 0 Then
                    If Math.Abs(aktSichtRechteck.Y) < (BildSichtRechteck.Height - (aktSichtRechteck.Y + aktSichtRechteck.Height)) Then
                        aktSichtRechteck.Y = 0
                    Else
                        aktSichtRechteck.Y = BildSichtRechteck.Height - aktSichtRechteck.Height
                    End If
                End If
                ' Aktion
                _CurrentFrame.SetScaledOriginByView(Me, aktSichtRechteck.Location)
                ' neuzeichnen
                Invalidate()
                If _UpdateCount = 0 Then Update()
                RaiseEvent FigureScaled(Me, _CurrentFrame)
                Return
            End If
            ' Das Bild bewegen
            Try
                SuspendLayout()
                ' Aktion
                If _ZoomFaktor = -1 Then _ZoomFaktor = _PositionRectangle.Width / _BaseItem.Dimensions.Width
                ' The same step ladder as for frames. Example: 1.0 becomes 1.1, then 1.2; 3.0
                ' becomes 3.2, then round(4.2) = 4; going down, 0.2 becomes 0.1, then 0.09.
                Select Case _ZoomFaktor
                    Case Is <= 0.19
                        ZoomFactor = Math.Round((_ZoomFaktor + Math.Sign(e.Delta) / 100), 2)
                    Case Is <= 1.1
                        ZoomFactor = Math.Round((_ZoomFaktor + Math.Sign(e.Delta) / 10), 1)
                    Case Is <= 3
                        ZoomFactor = Math.Round((_ZoomFaktor + Math.Sign(e.Delta) / 5), 1)
                    Case Else
                        ZoomFactor = Math.Round((_ZoomFaktor + Math.Sign(e.Delta)), 0)
                End Select
                ' Errors during zooming are swallowed so the wheel never throws. The outer Finally
                ' still calls the base handler on every path, including the early returns.
                ValidateBounds()
            Catch
            Finally
                ResumeLayout()
            End Try
        Finally
            MyBase.OnMouseWheel(e)
        End Try
    End Sub


    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
        Dim FigureScale As Boolean = True
        MyBase.OnDoubleClick(e)
        If (_CurrentFrame IsNot Nothing) AndAlso _CurrentFrame.CanScaleWork Then
            With _CurrentFrame
                ' Xor True flips ScaleWork, but only for frames whose CanScaleWork allows it.
                .ScaleWork = .ScaleWork Xor FigureScale
            End With
            Invalidate()
            If _UpdateCount = 0 Then Update()

        End If
    End Sub

    ''' <summary>
    ''' Auffinden der ersten Zeichnung unter dem Mauszeiger, kann vom Client-Code überlagert werden
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Try
            ' Only a click inside _MouseClickArea is handled. The area and _MouseDownPoint are
            ' reset on every path, even on the early return, so each stored area serves only one
            ' click.
            If Not _MouseClickArea.Contains(e.Location) Then Return
        Finally
            _MouseClickArea = Rectangle.Empty
            _MouseDownPoint = Point.Empty
        End Try
        ' Uses the current cursor position rather than e.Location.
        Dim bildPunkt As Point = PointToImage(Me.PointToClient(Control.MousePosition))
        Dim Index As Integer
        Select Case _ActionType
            Case MouseActionType.Move, MouseActionType.FrameResize
                ' Bedingung für Aufheben Aktivieren
                If _WorkFigures AndAlso _ShowFigures AndAlso (_FigureWork = 0 OrElse ((Control.ModifierKeys And Keys.Control) <> 0 AndAlso _FigureWork = 4)) Then
                    ' aufheben?
                    If (Control.ModifierKeys And Keys.Control) <> 0 Then
                        Dim zeichnung As FigureItem = _CurrentFrame
                        If zeichnung IsNot Nothing Then
                            Index = _Figures.IndexOf(zeichnung)
                            If Index <> -1 Then
                                For i As Integer = Index - 1 To 0 Step -1
                                    Dim ZTufen As FigureItem = _Figures(i)
                                    If ZTufen.ContainsPoint(bildPunkt) AndAlso Not ZTufen.ReadOnly Then
                                        _bPictureMove = False
                                        SelectFigure(ZTufen.Self, True)
                                        RaiseEvent FigureClicked(Me, ZTufen.Self, e)
                                        Return
                                    End If
                                Next
                                Return
                            End If
                        End If
                    End If
                    ' Without Ctrl, or when the current frame is not in the list, the last
                    ' matching non-read-only figure is selected. Clicking empty image area clears
                    ' the selection.
                    For i As Integer = _Figures.Count - 1 To 0 Step -1
                        Dim Zeichnung As FigureItem = _Figures.Item(i)
                        If Zeichnung.ContainsPoint(bildPunkt) AndAlso Not Zeichnung.ReadOnly Then
                            _bPictureMove = False
                            SelectFigure(Zeichnung.Self, True)
                            RaiseEvent FigureClicked(Me, Zeichnung.Self, e)
                            Return
                        End If
                    Next
                    SetCurrentFrameToNothing(True, EventSource.MouseClick)
                    Return
                End If
                ' When selection is not allowed, a hit still raises FigureClicked, but nothing
                ' gets selected.
                For i As Integer = _Figures.Count - 1 To 0 Step -1
                    Dim Zeichnung As FigureItem = _Figures.Item(i)
                    If Zeichnung.ContainsPoint(bildPunkt) AndAlso Not Zeichnung.ReadOnly Then
                        RaiseEvent FigureClicked(Me, Zeichnung.Self, e)
                        Return
                    End If
                Next

            Case Else
                ' Neuer Rahmen
                For i As Integer = _Figures.Count - 1 To 0 Step -1
                    Dim Zeichnung As FigureItem = _Figures.Item(i)
                    If Zeichnung.ContainsPoint(bildPunkt) Then
                        RaiseEvent FigureClicked(Me, _Figures(i), e)
                        Return
                    End If
                Next

        End Select
    End Sub


    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim _MousePosition As Point = PointToImage(PointToClient(Control.MousePosition))
        ' Read-only figures are included, and only the last figure in the list that contains the
        ' point is reported.
        For i As Integer = _Figures.Count - 1 To 0 Step -1
            Dim Rahmen As FigureItem = _Figures(i)
            If Rahmen.ContainsPoint(_MousePosition) Then
                RaiseEvent FigureDoubleClicked(Me, _Figures(i))
                Return
            End If
        Next
    End Sub

End Class
