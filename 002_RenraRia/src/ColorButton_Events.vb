' Handles the behaviour side of ColorButton: it keeps the foreground brush in step with ForeColor,
' toggles Checked on click and raises CheckedChanged, tracks a held Space key, and requests
' repaints on focus, mouse, resize and style changes. Resize and style changes rerun InitStyle, so
' the cached region, paths and brushes match the new size before OnPaint uses them. OnPaint picks
' a fill brush and text colour from the hover, mouse button, key, checked and enabled state. It
' then draws the border, the focus outline and, when checked, a sunken bevel.
Imports RenraRia.Dialog

Partial Public Class ColorButton
    ''' <summary>
    ''' _ShadowBrush only refers to the shared shadow brushes and is never disposed here. _Wrap is
    ''' passed to the text routine on each paint.
    ''' </summary>
    Private _ShadowBrush As Brush
    Private _Wrap As Boolean

    Private _BrushForeColor As SolidBrush
    Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            ' The old brush is disposed before it is replaced. OnPaint uses this brush only for
            ' the text of an unchecked button while it is hovered or pressed.
            If _BrushForeColor IsNot Nothing Then _BrushForeColor.Dispose()
            _BrushForeColor = New SolidBrush(value)
            MyBase.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Wenn Property Wrap True
    ''' </summary>
    <ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Zeigt an, ob der Schaltflächentext umgebrochen werden soll."), _
    System.ComponentModel.DefaultValue(GetType(Boolean), "True")> _
    Property Wrap As Boolean
        Get
            Return _Wrap
        End Get
        Set(value As Boolean)
            _Wrap = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Wird ausgelöst, wenn die Property Checked verändert wird.
    ''' </summary>
    Protected Overridable Sub OnCheckChanged(e As CheckedEventArgs)
        ' Both the Checked setter and OnClick go through here, so an override sees every change.
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Ist ausgewählt
    ''' </summary>
    Protected Overrides Sub OnClick(e As System.EventArgs)
        ' The field is toggled directly, bypassing the setter, so the event fires once, with
        ' Cause.Click. It fires before MyBase.OnClick, so Click handlers already see the new
        ' state. Invalidate defers the repaint rather than forcing it.
        If _CheckOnClick Then
            _Checked = (_Checked Xor True)
            OnCheckChanged(New CheckedEventArgs(CheckedEventArgs.Cause.Click))
            Invalidate()
        End If
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' CauseFrom tells handlers whether the change came from the Checked property or from a click.
    ''' </summary>
    Public Class CheckedEventArgs
        Inherits EventArgs
        Public Enum Cause
            [Property]
            Click
        End Enum

        Private _Cause As Cause
        Sub New(Cause As Cause)
            _Cause = Cause
        End Sub
        ReadOnly Property CauseFrom As Cause
            Get
                Return _Cause
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Wenn fokussiert
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As System.EventArgs)
        ' The repaint lets the highlight outline and, for Standard, the hover border line show the
        ' focus.
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    ''' <summary>
    ''' Wenn Maus eintritt
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(e As System.EventArgs)
        ' OnPaint tests the live mouse position, so a repaint on entry and on exit is enough to
        ' switch the hot fill on and off.
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    ''' <summary>
    ''' Wenn Maus austritt
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(e As System.EventArgs)
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Wenn Größe geändert
    ''' </summary>
    Protected Overrides Sub OnResize(e As System.EventArgs)
        'Styles neu initialisieren
        InitStyle()
        'Darstellen
        Invalidate()
        ' InitStyle has already run, so Resize subscribers see the rebuilt region.
        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' Wenn sich der Stil geändert hat
    ''' </summary>
    Protected Overrides Sub OnStyleChanged(e As System.EventArgs)
        'Styles neu initialisieren
        InitStyle()
        'Darstellen
        Invalidate()
        MyBase.OnStyleChanged(e)
    End Sub

    ''' <summary>
    ''' Tastendruck Leertaste
    ''' </summary>
    Private _bKeyPress As Boolean
    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        ' KeyData includes modifiers, so Shift+Space or Ctrl+Space leaves the pressed look off.
        ' Refresh repaints at once.
        Select Case e.KeyData
            Case Keys.Space
                _bKeyPress = True
                Refresh()
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' Tastendruck Leertaste
    ''' </summary>
    Protected Overrides Sub OnKeyUp(e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyData
            Case Keys.Space
                ' Releasing Space ends the pressed look with an immediate repaint.
                _bKeyPress = False
                Refresh()
        End Select
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' The fill precedence is: mouse inside (left button pressed, otherwise hot), then Space held,
    ''' then checked, then the standard background. Hover is tested against the whole client
    ''' rectangle, not this paint's clip rectangle.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Dim c As Color
        Dim bMouseOver As Boolean = False
        Dim bMouseClick As Boolean = False
        Dim pn As Pen = Nothing
        Dim FocusRect As Rectangle

        ' This covers a paint that arrives before any resize has built the styles. Below 4 by 4
        ' pixels none are built, and a button never larger than that has nothing to paint with.
        If _ClientRectangle.IsEmpty Then InitStyle()
        If _DrawPathArea Is Nothing Then Exit Sub

        ' FocusRect is used only by the checked bevel at the end. Standard insets it by two
        ' pixels, the other styles by one.
        Select Case _ButtonStyle
            Case ColorButtonStyle.Standard
                FocusRect = Rectangle.Inflate(_ClientRectangle, -2, -2)
            Case Else
                FocusRect = Rectangle.Inflate(_ClientRectangle, -1, -1)
        End Select

        'Client-Rechteck festlegen
        Dim Client As Rectangle = _ClientRectangle

        'a) Client-Rechteck durch Padding-Breite(n) verkleinern
        If Padding.All > -1 Then
            ' Padding.All is -1 when the four sides differ, so equal padding shrinks every side by
            ' that amount; e.g. All 3 turns (0,0,100,30) into (3,3,94,24).
            Client = Rectangle.Inflate(Client, -Padding.All, -Padding.All)
        Else
            'b) Client-Rechteck durch Padding-Seitenabstände verkleinern
            With Padding
                Client.X += .Left
                Client.Y += .Top
                Client.Width -= .Left + .Right
                Client.Height -= .Top + .Bottom
            End With
        End If

        'Enabled-Format anzeigen (unabhängig)
        If Enabled = True Then
            'Aktiviert: Maus über, geklickt, Pressed oder Standard-Hintergrund
            If ClientRectangle.Contains(PointToClient(MousePosition)) Then
                ' The mouse test comes first, so hover or press fills win over a held Space or a
                ' set Checked. Only the left button on its own counts as pressed.
                Select Case MouseButtons
                    Case Windows.Forms.MouseButtons.Left
                        bMouseClick = True
                        c = _PressedColor
                        e.Graphics.FillPath(_BrushPressed, _DrawPathArea)
                    Case Else
                        bMouseOver = True
                        c = _HotColor
                        e.Graphics.FillPath(_BrushHot, _DrawPathArea)
                End Select
            ElseIf _bKeyPress Then
                bMouseClick = True
                c = _PressedColor
                e.Graphics.FillPath(_BrushPressed, _DrawPathArea)
            ElseIf _Checked Then 'Wenn gedrückt, andere Farbe
                c = _CheckedColor
                e.Graphics.FillPath(_BrushChecked, _DrawPathArea)
            Else
                c = BackColor
                e.Graphics.FillPath(_BrushStandard, _DrawPathArea)
            End If

            ' Im is always True, so this branch runs exactly when the button is checked. The text
            ' is then black with a lower-right shadow even while hovered, and the shadow is the
            ' shared lower-right brush unless Text3D is None.
            Dim Im As Boolean = True
            If Im = _Checked Then
                Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, Client, Brushes.Black, Nothing, _Wrap, Text3DDirection.LowerRight, TryCast(IIf(_ShadowBrush Is Nothing, Nothing, _BrushLowerRight), Brush))
            Else
                Select Case True
                    Case bMouseOver, bMouseClick
                        ' Only an unchecked button that is hovered or pressed uses ForeColor and
                        ' the Text3D setting. At rest the text takes the system control text
                        ' colour.
                        Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, Client, _BrushForeColor, Nothing, _Wrap, _Text3D, _ShadowBrush)
                    Case Else
                        Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, Client, SystemBrushes.ControlText, Nothing, _Wrap, Text3DDirection.LowerRight, TryCast(IIf(_ShadowBrush Is Nothing, Nothing, _BrushLowerRight), Brush))
                End Select
            End If
            pn = _FramePen
        Else 'Deaktiviert
            Dim Direction3D As Text3DDirection = Text3DDirection.None
            ' When disabled with an opaque BackColor, the fill takes the first ancestor colour
            ' that is not Transparent, or the system control colour if there is none. The text
            ' gets no 3D effect, and GoTo Ende leaves the loop at the first match.
            Select Case BackColor.A
                Case 255
                    c = SystemColors.Control
                    Dim Par As Control = Parent
                    While Par IsNot Nothing
                        If Par.BackColor <> Color.Transparent Then
                            c = Par.BackColor
                            GoTo Ende
                        End If
                        Par = Par.Parent
                    End While
                Case Else
                    ' When disabled with a see-through BackColor, the checked or back colour is
                    ' drawn at alpha 32 of 255, and the text keeps a lower-right shadow.
                    If _Checked Then 'Wenn gedrückt, andere Farbe
                        c = Color.FromArgb(32, _CheckedColor)
                    Else
                        c = Color.FromArgb(32, BackColor)
                    End If
                    Direction3D = Text3DDirection.LowerRight
            End Select
Ende:       Using b As New SolidBrush(c)
                e.Graphics.FillPath(b, _DrawPathArea)
            End Using
            Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, Client, SystemBrushes.GrayText, Nothing, _Wrap, Direction3D, _BrushLowerRight)
            pn = _FramePenDisabled
        End If


        ' Flat and UserControl leave no border path. Standard switches to the hover line pen while
        ' focused, hovered or pressed.
        If Not _DrawPathBorder Is Nothing Then
            Select Case ButtonStyle
                Case ColorButtonStyle.Standard
                    If Focused = True OrElse bMouseOver = True OrElse bMouseClick = True Then
                        e.Graphics.DrawPath(_FramePenHoverLine, _DrawPathBorder)
                    Else
                        e.Graphics.DrawPath(pn, _DrawPathBorder)
                    End If
                Case Else
                    e.Graphics.DrawPath(pn, _DrawPathBorder)
            End Select
        End If

        ' Every branch draws the focus path. It uses the highlight pen when focused, hovered or
        ' pressed, otherwise the checked colour or the shared transparent white pen.
        Select Case True
            Case Focused, bMouseOver, bMouseClick
                e.Graphics.DrawPath(SystemPens.Highlight, _DrawPathFocus)
            Case Else
                If _Checked Then
                    Using p As New Pen(_CheckedColor)
                        e.Graphics.DrawPath(p, _DrawPathFocus)
                    End Using
                Else
                    e.Graphics.DrawPath(Routinen.Graphics.PenWhiteTransparent, _DrawPathFocus)
                End If
        End Select

        ' Modern gets no bevel. With the Standard client (0,0,100,30), FocusRect is (2,2,96,26)
        ' and the checked-colour rectangle is (3,3,93,23). Dark lines run along y 3 and x 3 and
        ' light lines along y 26 and x 96, which gives a sunken look.
        If _Checked AndAlso Not _ButtonStyle = ColorButtonStyle.Modern Then
            Dim Recht As Rectangle = FocusRect
            Recht.Offset(1, 1)
            Recht.Width -= 3
            Recht.Height -= 3
            Using p As New Pen(_CheckedColor)
                e.Graphics.DrawRectangle(p, Recht)
            End Using

            Using p As New Pen(Color.FromArgb(128, Color.Black))
                e.Graphics.DrawLine(p, FocusRect.X + 1, FocusRect.Y + 1, FocusRect.Right - 3, FocusRect.Y + 1)
                e.Graphics.DrawLine(p, FocusRect.X + 1, FocusRect.Y + 1, FocusRect.X + 1, FocusRect.Bottom - 3)
            End Using

            Using p As New Pen(Color.FromArgb(128, Color.White))
                e.Graphics.DrawLine(p, FocusRect.X + 1, FocusRect.Bottom - 2, FocusRect.Right - 2, FocusRect.Bottom - 2)
                e.Graphics.DrawLine(p, FocusRect.Right - 2, FocusRect.Y + 1, FocusRect.Right - 2, FocusRect.Bottom - 2)
            End Using
        End If

    End Sub

End Class
