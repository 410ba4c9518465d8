' Defines a WinForms button that paints itself from cached pens, brushes and graphics paths.
' InitStyle is the hub: it picks one of four shape builders by ButtonStyle, each of which sets the
' control Region and the border, focus and area paths, and then it rebuilds the fill brushes for
' the current skin and ClientSize. The property setters for colour, style and shape feed these
' cached objects, and OnPaint reads them. The cached objects reflect the size and skin at the last
' InitStyle call, so a size or ButtonStyle change must rebuild them.
Imports System.Drawing.Drawing2D
Imports RenraRia.Dialog
Imports RenraRia.Skin

''' <summary>
''' Farbige Schaltfläche
''' </summary>
<Drawing.ToolboxBitmap("D:\Developer\Dokumente\Visual Studio 2010\Projects\Controls\Controls\ColorButton.png")> _
<System.ComponentModel.DefaultEvent("Click")>
Public Class ColorButton
    Inherits Button
    ''' <summary>
    ''' Rand, wenn Maus drüber
    ''' </summary>
    Protected Shared _FramePenHover As New Pen(Color.FromArgb(&HFFB7D9ED))
    ''' <summary>
    ''' Inner-Rand, wenn Maus drüber
    ''' </summary>
    Protected Shared _FramePenHoverLine As New Pen(Color.FromArgb(&HFF3C7FB1))
    ''' <summary>
    ''' Quasitransparenter weißer Pinsel
    ''' </summary>
    Protected Shared _BrushLowerRight As New SolidBrush(Color.FromArgb(128, Color.White))
    ''' <summary>
    ''' Quasitransparenter schwarzer Pinsel
    ''' </summary>
    Protected Shared _BrushUpperLeft As New SolidBrush(Color.FromArgb(128, Color.Black))

    ''' <summary>
    ''' Each InitStyle call replaces _FramePen with a new pen of the same colour. _FramePenDisabled
    ''' is created once, in the constructor.
    ''' </summary>
    Private _FramePen As Pen
    Private _FramePenDisabled As Pen
    ''' <summary>
    ''' These paths come from the shape builders. InitStyle disposes a previous path only when a
    ''' builder put a different object in its place. _DrawPathBorder is Nothing for Flat and
    ''' UserControl, and OnPaint then skips the border.
    ''' </summary>
    Private _DrawPathBorder As GraphicsPath
    Private _DrawPathFocus As GraphicsPath
    Private _DrawPathArea As GraphicsPath
    ''' <summary>
    ''' OnPaint derives its focus and padding rectangles from this one. It stays empty until the
    ''' first InitStyle, and OnPaint treats an empty value as its cue to initialise.
    ''' </summary>
    Private _ClientRectangle As Rectangle
    ''' <summary>
    ''' These fill brushes are sized to ClientSize at the moment they were built. InitStyle disposes
    ''' and rebuilds all four.
    ''' </summary>
    Private _BrushHot As Brush
    Private _BrushPressed As Brush
    Private _BrushChecked As Brush
    Private _BrushStandard As Brush

    ''' <summary>
    ''' Eventtakteur
    ''' </summary>
    <ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Tritt ein, wenn die Eigenschaft ""Checked"" geändert wird.")> _
    Event CheckedChanged(sender As Object, e As CheckedEventArgs)

    Private _HotColor As Color
    ''' <summary>
    ''' Anzeigefarbe, wenn Maus drüber
    ''' </summary>
    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Anzeigefarbe, wenn der Mauszeiger in der Schaltfläche ist."), _
    System.ComponentModel.DefaultValue(GetType(Color), "190; 230; 253")> _
    Property HotColor As Color
        Get
            Return _HotColor
        End Get
        Set(value As Color)
            ' The value is only stored: no brush is rebuilt and no repaint is requested.
            _HotColor = value
        End Set
    End Property

    Private _PressedColor As Color
    ''' <summary>
    ''' Anzeigefarbe, wenn Maus gedrückt
    ''' </summary>
    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Farbe, die anzeigt, dass die Schaltfläche gerade gedrückt wird."), _
    System.ComponentModel.DefaultValue(GetType(Color), "152; 209; 239")> _
    Property PressedColor As Color
        Get
            Return _PressedColor
        End Get
        Set(value As Color)
            ' The value is only stored, as with HotColor.
            _PressedColor = value
        End Set
    End Property

    Private _CheckedColor As Color
    ''' <summary>
    ''' Farbe, wenn gedrückt
    ''' </summary>
    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Farbe, die anzeigt, dass die Schaltfläche gedrückt ist."), _
    System.ComponentModel.DefaultValue(GetType(Color), "Gold")> _
    Property CheckedColor As Color
        Get
            Return _CheckedColor
        End Get
        Set(value As Color)
            _CheckedColor = value
            ' Unlike HotColor, this rebuilds the checked brush at once, at the current ClientSize.
            ' The old brush is disposed first, and any exception from that is swallowed.
            Try
                If _BrushChecked IsNot Nothing Then _BrushChecked.Dispose()
            Catch
            End Try
            _BrushChecked = Routinen.Graphics.GetGlassBarLightBrush(ClientSize, value, RotateFlipType.RotateNoneFlipNone)
        End Set
    End Property

    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Die Hintergrundfarbe der Komponente."), _
    System.ComponentModel.DefaultValue(GetType(Color), "Transparent")> _
    Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(Value As Color)
            ' Rebuilding the standard brush here lets a colour change take effect without a resize
            ' or style change.
            Try
                If _BrushStandard IsNot Nothing Then _BrushStandard.Dispose()
            Catch
            End Try
            ' Every skin other than Windows8 uses the Vista bar brush. The system control colour
            ' selects the Standard bar type with Color.Empty, and any other colour, Transparent
            ' included, is passed on as UserDefined.
            Select Case Skin.SkinStyle
                Case Is <> Skin.SkinStyleMember.Windows8
                    Select Case Value
                        Case SystemColors.Control
                            _BrushStandard = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.Standard, Color.Empty, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.UserDefined, Value, RotateFlipType.RotateNoneFlipNone)
                    End Select
                Case Skin.SkinStyleMember.Windows8
                    Select Case Value
                        Case SystemColors.Control
                            _BrushStandard = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.Standard, Color.Empty, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.UserDefined, Value, RotateFlipType.RotateNoneFlipNone)
                    End Select
            End Select
            ' A fully opaque colour makes the control opaque, and any alpha below 255 enables
            ' transparent background support. The styles are set before the base setter because
            ' WinForms rejects a transparent BackColor unless SupportsTransparentBackColor is on.
            Select Case Value.A
                Case 255
                    SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                    SetStyle(ControlStyles.Opaque, True)
                Case Else
                    SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                    SetStyle(ControlStyles.Opaque, False)
            End Select
            MyBase.BackColor = Value
        End Set
    End Property

    Private _CheckOnClick As Boolean
    ''' <summary>
    ''' Gibt an, ob die Schaltfläche selbst in den gedrückten Zustand wechseln soll
    ''' </summary>
    <ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Gibt an, ob das Element seinen ausgewählten Zustand ändern sollte, wenn darauf geklickt wird."), _
    System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Shadows Property CheckOnClick As Boolean
        Get
            Return _CheckOnClick
        End Get
        Set(value As Boolean)
            _CheckOnClick = value
        End Set
    End Property

    Private _Checked As Boolean
    ''' <summary>
    ''' Gibt an, ob die Schaltfläche gedrückt ist
    ''' </summary>
    <ComponentModel.Category("Behavior"), _
    System.ComponentModel.Description("Gibt an, ob ColorButton gedrückt wurde oder nicht."), _
    System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' Assigning the current value does nothing, so CheckedChanged fires only on a real
            ' change, tagged Cause.Property. Refresh then repaints synchronously.
            If value = _Checked Then Return
            _Checked = value
            OnCheckChanged(New CheckedEventArgs(CheckedEventArgs.Cause.Property))
            Refresh()
        End Set
    End Property

    Protected _Radius As Integer
    ''' <summary>
    ''' Radius für ModernStyle
    ''' </summary>
    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Radius für moderne Darstellung."), _
    System.ComponentModel.DefaultValue(GetType(Integer), "8")> _
    Property Radius() As Integer
        Get
            Return _Radius
        End Get
        Set(value As Integer)
            ' Values below 3 are raised to 3, e.g. 1 becomes 3, so the Modern focus and area paths
            ' keep radii of at least 2 and 1. The new radius takes effect at the next InitStyle,
            ' which runs on resize or style change.
            _Radius = value
            If _Radius < 3 Then _Radius = 3
        End Set
    End Property

    Public Enum Text3DDirection
        None
        UpperLeft
        LowerRight
    End Enum

    Private _Text3D As Text3DDirection
    ''' <summary>
    ''' 3D-Text-Eigenschaft
    ''' </summary>
    <ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Schriftanzeigetyp"), _
    System.ComponentModel.DefaultValue(GetType(Text3DDirection), "LowerRight")> _
    Property Text3D As Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(value As Text3DDirection)
            _Text3D = value

            ' This picks one of the two shared brushes as the text shadow. None clears it, and
            ' OnPaint then passes Nothing on to the text routine.
            Select Case value
                Case Text3DDirection.None
                    _ShadowBrush = Nothing
                Case Text3DDirection.LowerRight
                    _ShadowBrush = _BrushLowerRight
                Case Text3DDirection.UpperLeft
                    _ShadowBrush = _BrushUpperLeft
            End Select

            Refresh()
        End Set
    End Property

    Public Enum ColorButtonStyle
        Standard
        Flat
        UserControl
        Modern
    End Enum

    Public Sub New()

        ' The colour properties go through their setters. _CheckedColor is set on the field, which
        ' skips the brush build in the CheckedColor setter; InitStyle builds that brush later.
        HotColor = Color.FromArgb(190, 230, 253)
        PressedColor = Color.FromArgb(152, 209, 239)
        _CheckedColor = Color.Gold
        CheckOnClick = False
        _Checked = False
        _Radius = 8
        _Text3D = Text3DDirection.LowerRight
        _FramePen = New Pen(Color.FromArgb(112, 112, 112))
        _FramePenDisabled = New Pen(Color.FromArgb(173, 178, 181))
        ' The Text3D setter is bypassed here, so the shadow brush is set by hand to match _Text3D
        ' = LowerRight.
        _ShadowBrush = _BrushLowerRight
        _Wrap = True
        _BrushForeColor = New SolidBrush(MyBase.ForeColor)
        _ButtonStyle = ColorButtonStyle.Standard
        _Stretch = False
        _bKeyPress = False
        AutoEllipsis = AutoEllipsis
        TextAlign = MyBase.TextAlign
        ' Writing MyBase.BackColor skips the override above, so no standard brush and no control
        ' styles are set here. InitStyle builds the brushes.
        MyBase.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Bild
    ''' </summary>
    Public Shadows Property Image() As Image
        Get
            Return MyBase.Image
        End Get
        Set(value As Image)
            MyBase.Image = value
        End Set
    End Property

    ''' <summary>
    ''' Anzeigestil
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.DefaultValue(GetType(FlatStyle), "Standard")> _
    Public Shadows Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(value As FlatStyle)
            ' Only System is passed through; every other value is stored as Standard.
            Select Case value
                Case FlatStyle.System
                    MyBase.FlatStyle = value
                Case Else
                    MyBase.FlatStyle = FlatStyle.Standard
            End Select
        End Set
    End Property

    Private _Stretch As Boolean
    ''' <summary>
    ''' Gibt an, ob ein Bild auf die Schaltfläche gestreckt wird.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Gibt an, ob ein Bild auf die Schaltfläche gestreckt wird."), _
    System.ComponentModel.DefaultValue(GetType(Boolean), "False")> _
    Public Property StretchImage() As Boolean
        Get
            Return _Stretch
        End Get
        Set(value As Boolean)
            _Stretch = value
            Refresh()
        End Set
    End Property

    Private _ButtonStyle As ColorButtonStyle
    ''' <summary>
    ''' Gibt den Stil an
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("Schaltflächenstil"), _
    System.ComponentModel.DefaultValue(GetType(ColorButtonStyle), "Standard")> _
    Public Property ButtonStyle() As ColorButtonStyle
        Get
            Return _ButtonStyle
        End Get
        Set(value As ColorButtonStyle)
            ' InitStyle rebuilds the region, paths and brushes for the new shape before the
            ' synchronous repaint.
            _ButtonStyle = value
            InitStyle()
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Farben, Pinsel und Pfade initialisieren
    ''' </summary>
    Private Sub InitStyle()
        ' The rectangle is cached even for a tiny control. Below 4 by 4 pixels nothing else is
        ' rebuilt, and the previous paths, pen and brushes stay in use.
        _ClientRectangle = ClientRectangle
        If ClientSize.Width < 4 OrElse ClientSize.Height < 4 Then _
            Exit Sub
        ' The old pen and paths are kept so they can be disposed after the builder has replaced
        ' them. The identity checks skip any object a builder left in place.
        Dim oldPen As Pen = _FramePen
        Dim oldBorder As GraphicsPath = _DrawPathBorder
        Dim oldFocus As GraphicsPath = _DrawPathFocus
        Dim oldArea As GraphicsPath = _DrawPathArea
        Select Case _ButtonStyle
            Case ColorButtonStyle.Standard
                '3D
                InitStyleEmb3D()
                ' Each style gets a fresh pen of the same colour. Modern draws its border 2 pixels
                ' wide.
                _FramePen = New Pen(_FramePen.Color)
            Case ColorButtonStyle.Flat
                InitStyleFlat()
                _FramePen = New Pen(_FramePen.Color)
            Case ColorButtonStyle.UserControl
                InitStyleUserControl()
                _FramePen = New Pen(_FramePen.Color)
            Case ColorButtonStyle.Modern
                InitStyleModern()
                _FramePen = New Pen(_FramePen.Color, 2)
        End Select
        If oldPen IsNot Nothing AndAlso oldPen IsNot _FramePen Then oldPen.Dispose()
        If oldBorder IsNot Nothing AndAlso oldBorder IsNot _DrawPathBorder Then oldBorder.Dispose()
        If oldFocus IsNot Nothing AndAlso oldFocus IsNot _DrawPathFocus Then oldFocus.Dispose()
        If oldArea IsNot Nothing AndAlso oldArea IsNot _DrawPathArea Then oldArea.Dispose()

        'Alte Brushes kacken
        Try
            If _BrushStandard IsNot Nothing Then _BrushStandard.Dispose()
        Catch
        End Try
        Try
            If _BrushChecked IsNot Nothing Then _BrushChecked.Dispose()
        Catch
        End Try
        Try
            If _BrushHot IsNot Nothing Then _BrushHot.Dispose()
        Catch
        End Try
        Try
            If _BrushPressed IsNot Nothing Then _BrushPressed.Dispose()
        Catch
        End Try

        'Neue, passende Brushes
        'Color.Empty = Auto-Color
        Select Case Skin.SkinStyle
            ' Nothing passed for a Color argument is Color.Empty. The hover and pressed brushes
            ' take no colour, and both skins use the glass bar for the checked brush.
            Case Is <> Skin.SkinStyleMember.Windows8
                Select Case BackColor
                    Case SystemColors.Control
                        _BrushStandard = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                    Case Else
                        _BrushStandard = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.UserDefined, BackColor, RotateFlipType.RotateNoneFlipNone)
                End Select
                _BrushChecked = Routinen.Graphics.GetGlassBarLightBrush(ClientSize, _CheckedColor, RotateFlipType.RotateNoneFlipNone)
                _BrushHot = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)
                _BrushPressed = Routinen.Graphics.GetVistaBarBrush(ClientSize, Routinen.Graphics.BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
            Case Skin.SkinStyleMember.Windows8
                Select Case BackColor
                    Case SystemColors.Control
                        _BrushStandard = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                    Case Else
                        _BrushStandard = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.UserDefined, BackColor, RotateFlipType.RotateNoneFlipNone)
                End Select
                _BrushChecked = Routinen.Graphics.GetGlassBarLightBrush(ClientSize, _CheckedColor, RotateFlipType.RotateNoneFlipNone)
                _BrushHot = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)
                _BrushPressed = Routinen.Graphics.GetWin8BarBrush(ClientSize, Routinen.Graphics.BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
        End Select

    End Sub

    ''' <summary>
    ''' Autodeler und Autoinitialisierer für InitStyleModern
    ''' </summary>
    Private Sub InitStyleModern()
        ' For the default radius 8, the region uses radius 10 on a rectangle one pixel larger all
        ' round. The border uses 8 on the client, and the focus uses 7 one pixel inside. The area
        ' uses 6 on the client moved one pixel right and down, with its size unchanged.
        _ClientRectangle = ClientRectangle
        Region = New Region(GetModernPath(Rectangle.Inflate(_ClientRectangle, 1, 1), _Radius + 2))
        _DrawPathBorder = GetModernPath(_ClientRectangle, _Radius)
        _DrawPathFocus = GetModernPath(Rectangle.Inflate(_ClientRectangle, -1, -1), _Radius - 1)
        Dim Area As Rectangle = _ClientRectangle
        Area.X += 1
        Area.Y += 1
        _DrawPathArea = GetModernPath(Area, _Radius - 2)
    End Sub

    ''' <summary>
    ''' Pfad für Modern erstellen
    ''' </summary>
    Private Function GetModernPath(rc As Rectangle, Optional radius As Integer = 4) As GraphicsPath
        ' Four quarter arcs are joined clockwise from the top-left, and GraphicsPath links
        ' consecutive arcs with straight lines. For rc (0,0,100,30) and radius 8, the arc squares
        ' are 16 wide at (0,0), (83,0), (83,13) and (0,13), because 0+100-1-16 is 83 and 0+30-1-16
        ' is 13, so the right and bottom arcs end on the last pixel column and row.
        Dim pa As New GraphicsPath
        Dim rcRadius As New Rectangle(rc.X, rc.Y, radius * 2, radius * 2)
        pa.AddArc(rcRadius, 180, 90)
        rcRadius.X = rc.X + rc.Width - 1 - radius * 2
        pa.AddArc(rcRadius, 270, 90)
        rcRadius.Y = rc.Y + rc.Height - 1 - radius * 2
        pa.AddArc(rcRadius, 0, 90)
        rcRadius.X = rc.X
        pa.AddArc(rcRadius, 90, 90)
        pa.CloseFigure()
        Return pa
    End Function

    Private _UserOffset As Size
    ''' <summary>
    ''' Versatz der Auto-Fensterbreite
    ''' </summary>
    Property UserOffset As Size
        Get
            Return _UserOffset
        End Get
        Set(value As Size)
            _UserOffset = value
            ' The value applies at once only under the UserControl style. Otherwise it is used the
            ' next time InitStyle runs with UserControl.
            If _ButtonStyle = ColorButtonStyle.UserControl Then InitStyle()
        End Set
    End Property

    Private _UserResize As Size
    ''' <summary>
    ''' Größenänderung der Auto-Fensterbreite
    ''' </summary>
    Property UserResize As Size
        Get
            Return _UserResize
        End Get
        Set(value As Size)
            _UserResize = value
            If _ButtonStyle = ColorButtonStyle.UserControl Then InitStyle()
        End Set
    End Property

    ''' <summary>
    ''' Rundung ausprobieren
    ''' </summary>
    Private Sub InitStyleUserControl()
        ' The region is the client rectangle moved by UserOffset and grown by UserResize. For
        ' example, offset (2,2) and resize (-4,-4) turn a 100 by 30 client into region
        ' (2,2,96,26).
        Dim r As Rectangle = ClientRectangle
        r.Offset(_UserOffset.Width, _UserOffset.Height)
        r.Width += _UserResize.Width
        r.Height += _UserResize.Height
        Region = New Region(r)
        _DrawPathBorder = Nothing
        _DrawPathArea = AutoPath(r)
        ' _ClientRectangle lies one pixel outside the shifted rectangle, so OnPaint's focus
        ' rectangle and padding follow the offset shape rather than the client area.
        _ClientRectangle = Rectangle.Inflate(r, 1, 1)
        _DrawPathFocus = AutoPath(Rectangle.Inflate(r, -1, -1))
    End Sub

    ''' <summary>
    ''' Autodeler und Autoinitialisierer für InitStyleFlat
    ''' </summary>
    Private Sub InitStyleFlat()
        'Region setzen, damit der Rand nicht sichtbar ist
        _ClientRectangle = ClientRectangle
        ' Growing only the width and height pushes the region 2 pixels past the right and bottom
        ' edges, while the left and top stay at the client edge. The area and focus paths share
        ' one rectangle two pixels inside the client.
        Dim r As Rectangle = ClientRectangle
        r.Width += 2
        r.Height += 2
        Region = New Region(r)
        _DrawPathBorder = Nothing
        _DrawPathFocus = AutoPath(Rectangle.Inflate(ClientRectangle, -2, -2))
        _DrawPathArea = AutoPath(Rectangle.Inflate(ClientRectangle, -2, -2))
    End Sub

    ''' <summary>
    ''' Pfad für Flat erstellen
    ''' </summary>
    Private Function AutoPath(ClientRect As Rectangle) As GraphicsPath
        ' The rectangle moves one pixel up and left while growing by one, so its right and bottom
        ' edges stay put. For example, (2,2,96,26) becomes (1,1,97,27), and both end at x 98 and y
        ' 28.
        Dim p As New GraphicsPath
        ClientRect.Width += 1
        ClientRect.Height += 1
        ClientRect.X -= 1
        ClientRect.Y -= 1
        p.AddRectangle(ClientRect)
        Return p
    End Function

    ''' <summary>
    ''' Autodnitialiserer für InitStyleStandard
    ''' </summary>
    Private Sub InitStyleEmb3D()

        Dim r As Rectangle = ClientRectangle

        Select Case Skin.SkinStyle
            ' Skins other than Windows8 use the notched outline from InitStyleVista. The region is
            ' one pixel larger than the client, the border sits on the client, and the focus sits
            ' one pixel inside. The area is that inner rectangle grown back by one pixel to the
            ' right and bottom.
            Case Is <> Skin.SkinStyleMember.Windows8
                r.Width += 1
                r.Height += 1
                Region = New Region(InitStyleVista(r))
                _DrawPathBorder = InitStyleVista(ClientRectangle)
                r = Rectangle.Inflate(ClientRectangle, -1, -1)
                _DrawPathFocus = InitStyleVista(r)
                r.Width += 1
                r.Height += 1
                _DrawPathArea = InitStyleVista(r)
            Case Skin.SkinStyleMember.Windows8
                ' Windows8 uses plain rectangles, and the region is inset one pixel. Border and
                ' focus are one pixel narrower and shorter than the region, because DrawPath also
                ' colours the pixels on the right and bottom edge. The area returns to the inset
                ' size.
                r.Inflate(-1, -1)
                Region = New Region(r)
                r.Width -= 1
                r.Height -= 1
                _DrawPathBorder = New GraphicsPath
                _DrawPathBorder.AddRectangle(r)
                ' Clone gives the focus path its own object, since InitStyle disposes the border
                ' and focus paths separately.
                _DrawPathFocus = CType(_DrawPathBorder.Clone, GraphicsPath)
                r.Width += 1
                r.Height += 1
                _DrawPathArea = New GraphicsPath
                _DrawPathArea.AddRectangle(r)
        End Select

    End Sub

    Private Function InitStyleVista(r As Rectangle) As GraphicsPath
        ' This builds a closed 12-point outline whose corners are cut by a one-pixel step. For r
        ' (0,0,100,30), the points run (2,1), (97,1), (97,2), (98,2), (98,27), (97,27), (97,28),
        ' (2,28), (2,27), (1,27), (1,2), (2,2).
        Dim rgnCorners(11) As Point
        rgnCorners(0).X = r.X + 2
        rgnCorners(0).Y = r.Y + 1
        rgnCorners(1).X = r.Right - 3
        rgnCorners(1).Y = rgnCorners(0).Y
        rgnCorners(2).X = rgnCorners(1).X
        rgnCorners(2).Y = rgnCorners(1).Y + 1
        rgnCorners(3).X = rgnCorners(2).X + 1
        rgnCorners(3).Y = rgnCorners(2).Y
        rgnCorners(4).X = rgnCorners(3).X
        rgnCorners(4).Y = r.Bottom - 3
        rgnCorners(5).X = rgnCorners(1).X
        rgnCorners(5).Y = rgnCorners(4).Y
        rgnCorners(6).X = rgnCorners(5).X
        rgnCorners(6).Y = rgnCorners(5).Y + 1
        rgnCorners(7).X = rgnCorners(0).X
        rgnCorners(7).Y = rgnCorners(6).Y
        rgnCorners(8).X = rgnCorners(7).X
        rgnCorners(8).Y = rgnCorners(4).Y
        rgnCorners(9).X = rgnCorners(0).X - 1
        rgnCorners(9).Y = rgnCorners(8).Y
        rgnCorners(10).X = rgnCorners(9).X
        rgnCorners(10).Y = rgnCorners(3).Y
        rgnCorners(11).X = rgnCorners(8).X
        rgnCorners(11).Y = rgnCorners(2).Y

        ' Each type byte is 1, the GDI+ line point type, so every point is joined by a straight
        ' segment. The type array has one entry per point, 12 in all.
        Dim ab(rgnCorners.GetUpperBound(0)) As Byte
        For j As Integer = 0 To ab.GetUpperBound(0)
            ab(j) = 1
        Next

        Return New GraphicsPath(rgnCorners, ab)
    End Function

End Class
