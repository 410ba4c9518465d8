' Draws a Windows Forms button in one of four outline styles, with hover, pressed, checked and
' disabled looks and an optional toggle state. CreatePathsAndBrushes builds the geometry and
' brushes together. It calls one path builder per style, which sets the control Region and the
' border, focus and area paths, and it then rebuilds the four state brushes for the current client
' size and skin style. Resize, style changes and several property setters call it, and the first
' paint calls it if nothing has been built yet. OnPaint reads the cached paths and brushes and
' picks a state from the pointer position, the mouse buttons, the Space key flag and Checked. It
' fills the area, draws image and text through a shared helper, then the border, the focus outline
' and, when checked, a sunken frame.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Skin
Imports Dialog = RenraRia.Dialog

''' <summary>
''' Eine Schaltfläche Mit Effekt
''' </summary>
<System.Drawing.ToolboxBitmap("D:\Anwender\Dokumente\Visual Studio 2010\Projects\Controls\Controls\ColorButton.png")>
<DefaultEvent("Click")>
<DebuggerStepThrough>
Public Class ColorButton
    Inherits Button

#Region "Deklarationen"

#Region "Events"

    ''' <summary>
    ''' Tritt ein, wenn die Eigenschaft "Checked" geändert wird.
    ''' </summary>
    <Category("Behavior"), Description("Tritt ein, wenn die Eigenschaft ""Checked"" geändert wird.")>
    Public Event CheckedChanged As CheckedChangedEventHandler

#End Region

#Region "Felder"

    ''' <summary>
    ''' OnPaint reads this when it picks the hover state, but the hover fill itself is drawn with
    ''' _BrushHot, which CreatePathsAndBrushes builds from the skin and not from this colour. The
    ''' setter does not repaint, so a change shows on the next paint.
    ''' </summary>
    Private _HotColor As Color = Color.FromArgb(190, 230, 253)
    ''' <summary>
    ''' OnPaint reads this when it picks the pressed state, but the pressed fill is drawn with
    ''' _BrushPressed, which comes from the skin.
    ''' </summary>
    Private _PressedColor As Color = Color.FromArgb(152, 209, 239)
    ''' <summary>
    ''' Feeds the checked glass brush, the checked focus outline, the sunken checked frame and, when
    ''' the button is disabled, a 32-alpha tint.
    ''' </summary>
    Private _CheckedColor As Color = Color.Gold
    Private _CheckOnClick As Boolean = False
    Private _Checked As Boolean = False
    ''' <summary>
    ''' Corner radius for the Modern style. The Radius setter keeps it at 3 or more, so the area
    ''' path's radius of _Radius - 2 stays at least 1.
    ''' </summary>
    Protected _Radius As Integer = 8
    Private _Text3D As Text3DDirection = Text3DDirection.LowerRight
    ''' <summary>
    ''' Replaced by a fresh pen of the same colour on every rebuild. The Modern style uses width 2.
    ''' </summary>
    Private _FramePen As Pen = New Pen(Color.FromArgb(112, 112, 112))
    Private _FramePenDisabled As Pen = New Pen(Color.FromArgb(173, 178, 181))
    ''' <summary>
    ''' Starts as the shared lower-right brush to match the default Text3D value. It is Nothing when
    ''' Text3D is None, and it only ever points at shared brushes.
    ''' </summary>
    Private _ShadowBrush As Brush = _BrushLowerRight
    Private _Wrap As Boolean = True
    ''' <summary>
    ''' Cached text brush, replaced whenever the foreground colour changes.
    ''' </summary>
    Private _BrushForeColor As SolidBrush = New SolidBrush(MyBase.ForeColor)
    ''' <summary>
    ''' Nothing in the Flat and UserControl styles, so no border is drawn there.
    ''' </summary>
    Private _DrawPathBorder As GraphicsPath
    Private _DrawPathFocus As GraphicsPath
    Private _DrawPathArea As GraphicsPath
    ''' <summary>
    ''' Rectangle the paths were last built for. It stays empty until the first build, which is how
    ''' OnPaint detects that nothing exists yet. In UserControl style it is the shifted and resized
    ''' rectangle grown by 1 on each side.
    ''' </summary>
    Private _ClientRectangle As Rectangle
    Private _ButtonStyle As ColorButtonStyle = ColorButtonStyle.Standard
    Private _Stretch As Boolean = False
    ''' <summary>
    ''' The four state brushes are sized to ClientSize when built. They stay Nothing until the
    ''' client area has first reached 4 by 4 pixels.
    ''' </summary>
    Private _BrushHot As Brush
    Private _BrushPressed As Brush
    Private _BrushChecked As Brush
    Private _BrushStandard As Brush
    ''' <summary>
    ''' Only read by CreateUserControlPaths.
    ''' </summary>
    Private _UserOffset As Size
    Private _UserResize As Size
    ''' <summary>
    ''' True while a bare Space key is held. It gives the pressed look when the pointer is outside
    ''' the button.
    ''' </summary>
    Private _bKeyPress As Boolean = False

    ''' <summary>
    ''' Shared by every instance, so these brushes and pens must not be disposed per instance. The
    ''' two brushes are half-transparent white and black text shadows.
    ''' </summary>
    Protected Shared _BrushLowerRight As SolidBrush = New SolidBrush(Color.FromArgb(128, Color.White))
    Protected Shared _BrushUpperLeft As SolidBrush = New SolidBrush(Color.FromArgb(128, Color.Black))
    Protected Shared _FramePenHover As Pen = New Pen(Color.FromArgb(183, 217, 237))
    Protected Shared _FramePenHoverLine As Pen = New Pen(Color.FromArgb(60, 127, 177))

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Each self-assignment runs that property's setter again with its current value.
    ''' </summary>
    Public Sub New()
        Me.AutoEllipsis = Me.AutoEllipsis
        Me.TextAlign = MyBase.TextAlign
        ' Writing through MyBase skips this class's BackColor override, so no brush is built and
        ' no control style is changed at construction.
        MyBase.BackColor = Color.Transparent
    End Sub

#End Region

#End Region

#Region "Eigenschaften"

#Region "Public"

    ''' <summary>
    ''' Anzeigefarbe, wenn der Mauszeiger in der Schaltfläche ist.
    ''' </summary>
    <Category("Appearance"), Description("Anzeigefarbe, wenn der Mauszeiger in der Schaltfläche ist."), DefaultValue(GetType(Color), "190; 230; 253")>
    Public Property HotColor As Color
        Get
            Return _HotColor
        End Get
        Set(value As Color)
            _HotColor = value
        End Set
    End Property

    ''' <summary>
    ''' Farbe, die anzeigt, dass die Schaltfläche gerade gedrückt wird.
    ''' </summary>
    <Category("Appearance"), Description("Farbe, die anzeigt, dass die Schaltfläche gerade gedrückt wird."), DefaultValue(GetType(Color), "152; 209; 239")>
    Public Property PressedColor As Color
        Get
            Return _PressedColor
        End Get
        Set(value As Color)
            _PressedColor = value
        End Set
    End Property

    ''' <summary>
    ''' Farbe, die anzeigt, dass die Schaltfläche gedrückt ist.
    ''' </summary>
    <Category("Appearance"), Description("Farbe, die anzeigt, dass die Schaltfläche gedrückt ist."), DefaultValue(GetType(Color), "Gold")>
    Public Property CheckedColor As Color
        Get
            Return _CheckedColor
        End Get
        Set(value As Color)
            _CheckedColor = value
            ' The old brush is disposed inside Try so that a failing Dispose does not stop the
            ' replacement brush from being assigned.
            If _BrushChecked IsNot Nothing Then
                Try
                    _BrushChecked.Dispose()
                Catch
                End Try
            End If
            ' Built at the current ClientSize. A later resize rebuilds it through
            ' CreatePathsAndBrushes.
            _BrushChecked = Dialog.Routinen.Graphics.GetGlassBarLightBrush(ClientSize, value, RotateFlipType.RotateNoneFlipNone)
        End Set
    End Property

    ''' <summary>
    ''' Die Hintergrundfarbe der Komponente.
    ''' </summary>
    <Category("Appearance"), Description("Die Hintergrundfarbe der Komponente."), DefaultValue(GetType(Color), "Transparent")>
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            If _BrushStandard IsNot Nothing Then
                Try
                    _BrushStandard.Dispose()
                Catch
                End Try
            End If
            ' Color equality also compares the known-colour identity, so only SystemColors.Control
            ' itself selects BarType.Standard. A custom colour with the same ARGB value goes
            ' through BarType.UserDefined.
            Select Case Skin.SkinStyle
                Case Skin.SkinStyleMember.Windows8
                    Select Case value
                        Case SystemColors.Control
                            _BrushStandard = Dialog.Routinen.Graphics.GetWin8BarBrush(ClientSize, Dialog.Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Dialog.Routinen.Graphics.GetWin8BarBrush(ClientSize, Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
                    End Select
                Case Else
                    Select Case value
                        Case SystemColors.Control
                            _BrushStandard = Dialog.Routinen.Graphics.GetVistaBarBrush(ClientSize, Dialog.Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Dialog.Routinen.Graphics.GetVistaBarBrush(ClientSize, Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
                    End Select
            End Select
            ' A fully opaque colour switches Opaque on, and the control paints its whole
            ' background itself. Any alpha below 255 (for example 128) turns transparency support
            ' on and Opaque off.
            Select Case value.A
                Case 255
                    SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                    SetStyle(ControlStyles.Opaque, True)
                Case Else
                    SetStyle(ControlStyles.SupportsTransparentBackColor, True)
                    SetStyle(ControlStyles.Opaque, False)
            End Select
            ' The base is assigned last because Control rejects a colour with alpha below 255
            ' unless SupportsTransparentBackColor is already set.
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob das Element seinen ausgewählten Zustand ändern sollte, wenn darauf geklickt wird.
    ''' </summary>
    <Category("Behavior"), Description("Gibt an, ob das Element seinen ausgewählten Zustand ändern sollte, wenn darauf geklickt wird."), DefaultValue(GetType(Boolean), "False")>
    Public Property CheckOnClick As Boolean
        Get
            Return _CheckOnClick
        End Get
        Set(value As Boolean)
            ' Only read in OnClick. Setting Checked directly works whatever this value is.
            _CheckOnClick = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob ColorButton gedrückt wurde oder nicht.
    ''' </summary>
    <Category("Behavior"), Description("Gibt an, ob ColorButton gedrückt wurde oder nicht."), DefaultValue(GetType(Boolean), "False")>
    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            ' The event is raised only on a real change, and its cause is Property. Refresh
            ' repaints at once, unlike the Invalidate used in OnClick.
            If value <> _Checked Then
                _Checked = value
                OnCheckChanged(New CheckedEventArgs(CheckedEventArgs.Cause.[Property]))
                Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Radius für moderne Darstellung.
    ''' </summary>
    <Category("Appearance"), Description("Radius für moderne Darstellung."), DefaultValue(GetType(Integer), "8")>
    Public Property Radius As Integer
        Get
            Return _Radius
        End Get
        Set(value As Integer)
            ' The value is stored but no paths are rebuilt, so a new radius shows after the next
            ' resize or style change. Setting 1 stores 3.
            _Radius = value
            If _Radius < 3 Then _Radius = 3
        End Set
    End Property

    ''' <summary>
    ''' Schriftanzeigetyp
    ''' </summary>
    <Category("Appearance"), Description("Schriftanzeigetyp"), DefaultValue(GetType(Text3DDirection), "LowerRight")>
    Public Property Text3D As Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(value As Text3DDirection)
            _Text3D = value
            ' A value outside the three members leaves _ShadowBrush as it was.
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

    ''' <summary>
    ''' Versatz des Schaltflächenbereichs im Stil UserControl.
    ''' </summary>
    Public Property UserOffset As Size
        Get
            Return _UserOffset
        End Get
        Set(value As Size)
            _UserOffset = value
            ' In the other styles the value is only stored, and it takes effect once ButtonStyle
            ' becomes UserControl.
            If _ButtonStyle = ColorButtonStyle.UserControl Then
                CreatePathsAndBrushes()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Größenänderung des Schaltflächenbereichs im Stil UserControl.
    ''' </summary>
    Public Property UserResize As Size
        Get
            Return _UserResize
        End Get
        Set(value As Size)
            _UserResize = value
            ' Same rule as UserOffset: only the UserControl style rebuilds at once.
            If _ButtonStyle = ColorButtonStyle.UserControl Then
                CreatePathsAndBrushes()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Zeigt an, ob der Schaltflächentext umgebrochen werden soll.
    ''' </summary>
    <Category("Behavior"), Description("Zeigt an, ob der Schaltflächentext umgebrochen werden soll."), DefaultValue(GetType(Boolean), "True")>
    Public Property Wrap As Boolean
        Get
            Return _Wrap
        End Get
        Set(value As Boolean)
            _Wrap = value
            Refresh()
        End Set
    End Property

#Region "Überschriebene"

#Region "Hidden"

    ''' <summary>
    ''' Overloads shadows the base property with a plain pass-through.
    ''' </summary>
    Public Overloads Property Image As Image
        Get
            Return MyBase.Image
        End Get
        Set(value As Image)
            MyBase.Image = value
        End Set
    End Property

    <Browsable(False), DefaultValue(GetType(FlatStyle), "Standard")>
    Public Overloads Property FlatStyle As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(value As FlatStyle)
            ' Every value other than System is stored as Standard, so Flat and Popup never reach
            ' the base button.
            Select Case value
                Case FlatStyle.System
                    MyBase.FlatStyle = value
                Case Else
                    MyBase.FlatStyle = FlatStyle.Standard
            End Select
        End Set
    End Property

#End Region

    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            ' OnForeColorChanged rebuilds the brush again. That also covers changes that reach the
            ' base without this setter, such as a colour inherited from the parent.
            _BrushForeColor.Dispose()
            _BrushForeColor = New SolidBrush(value)
            MyBase.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob ein Bild auf die Schaltfläche gestreckt wird.
    ''' </summary>
    <Category("Appearance"), Description("Gibt an, ob ein Bild auf die Schaltfläche gestreckt wird."), DefaultValue(GetType(Boolean), "False")>
    Public Property StretchImage As Boolean
        Get
            Return _Stretch
        End Get
        Set(value As Boolean)
            ' Stored and followed by an immediate repaint.
            _Stretch = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Schaltflächenstil
    ''' </summary>
    <Category("Appearance"), Description("Schaltflächenstil"), DefaultValue(GetType(ColorButtonStyle), "Standard")>
    Public Property ButtonStyle As ColorButtonStyle
        Get
            Return _ButtonStyle
        End Get
        Set(value As ColorButtonStyle)
            ' Paths, Region and brushes are rebuilt before the repaint, so the first paint in the
            ' new style already uses the new geometry.
            _ButtonStyle = value
            CreatePathsAndBrushes()
            Refresh()
        End Set
    End Property

#End Region

#End Region

#End Region

#Region "Methoden"

#Region "Private"

    ''' <summary>
    ''' Rebuilds the style's paths and Region, the frame pen and the four state brushes from the
    ''' current client size, BackColor, CheckedColor and skin style.
    ''' </summary>
    Private Sub CreatePathsAndBrushes()
        ' The snapshot is taken before the size test. A 3-pixel-wide control therefore gets a
        ' non-empty rectangle, so OnPaint stops retrying the build and exits because the area path
        ' is Nothing. A 0 by 0 control keeps an empty rectangle and retries on each paint.
        _ClientRectangle = ClientRectangle
        ' Below 4 by 4 pixels, the previous paths, Region, pen and brushes are kept unchanged.
        If Me.ClientSize.Width >= 4 AndAlso Me.ClientSize.Height >= 4 Then
            ' The old pen is kept so it can be disposed after its colour has been copied into the
            ' new one. If the style value matches no case, _FramePen is unchanged, and the
            ' identity test stops the pen that is still in use from being disposed.
            Dim oldFramePen As Pen = _FramePen
            Select Case _ButtonStyle
                Case ColorButtonStyle.Standard
                    CreateStandardPaths()
                    _FramePen = New Pen(_FramePen.Color)
                Case ColorButtonStyle.Flat
                    CreateFlatPaths()
                    _FramePen = New Pen(_FramePen.Color)
                Case ColorButtonStyle.UserControl
                    CreateUserControlPaths()
                    _FramePen = New Pen(_FramePen.Color)
                Case ColorButtonStyle.Modern
                    CreateModernPaths()
                    ' Only the Modern style uses a 2-pixel frame.
                    _FramePen = New Pen(_FramePen.Color, 2)
            End Select
            If oldFramePen IsNot _FramePen Then oldFramePen.Dispose()
            If _BrushStandard IsNot Nothing Then
                Try
                    _BrushStandard.Dispose()
                Catch
                End Try
            End If
            If _BrushChecked IsNot Nothing Then
                Try
                    _BrushChecked.Dispose()
                Catch
                End Try
            End If
            If _BrushHot IsNot Nothing Then
                Try
                    _BrushHot.Dispose()
                Catch
                End Try
            End If
            If _BrushPressed IsNot Nothing Then
                Try
                    _BrushPressed.Dispose()
                Catch
                End Try
            End If
            ' The Windows8 skin takes its standard, hover and pressed brushes from
            ' GetWin8BarBrush. Every other skin takes them from GetVistaBarBrush. Both use
            ' GetGlassBarLightBrush for the checked brush.
            Select Case Skin.SkinStyle
                Case Skin.SkinStyleMember.Windows8
                    ' Same known-colour rule as in the BackColor setter: only SystemColors.Control
                    ' itself selects BarType.Standard.
                    Select Case Me.BackColor
                        Case SystemColors.Control
                            _BrushStandard = Dialog.Routinen.Graphics.GetWin8BarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Dialog.Routinen.Graphics.GetWin8BarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.UserDefined, Me.BackColor, RotateFlipType.RotateNoneFlipNone)
                    End Select
                    _BrushChecked = Dialog.Routinen.Graphics.GetGlassBarLightBrush(Me.ClientSize, _CheckedColor, RotateFlipType.RotateNoneFlipNone)
                    _BrushHot = Dialog.Routinen.Graphics.GetWin8BarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)
                    _BrushPressed = Dialog.Routinen.Graphics.GetWin8BarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
                Case Else
                    Select Case Me.BackColor
                        Case SystemColors.Control
                            _BrushStandard = Dialog.Routinen.Graphics.GetVistaBarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Standard, Nothing, RotateFlipType.RotateNoneFlipNone)
                        Case Else
                            _BrushStandard = Dialog.Routinen.Graphics.GetVistaBarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.UserDefined, Me.BackColor, RotateFlipType.RotateNoneFlipNone)
                    End Select
                    _BrushChecked = Dialog.Routinen.Graphics.GetGlassBarLightBrush(Me.ClientSize, _CheckedColor, RotateFlipType.RotateNoneFlipNone)
                    _BrushHot = Dialog.Routinen.Graphics.GetVistaBarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Hover, Nothing, RotateFlipType.RotateNoneFlipNone)
                    _BrushPressed = Dialog.Routinen.Graphics.GetVistaBarBrush(Me.ClientSize, Dialog.Routinen.Graphics.BarType.Pressed, Nothing, RotateFlipType.RotateNoneFlipNone)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' For a 100x30 client and radius 8: Region is the rect (-2,-2,104,34) with radius 12, border
    ''' (0,0,100,30) r8, focus (1,1,98,28) r7, area (1,1,100,30) r6. The larger Region leaves room
    ''' for the 2-pixel antialiased frame.
    ''' </summary>
    Private Sub CreateModernPaths()
        DisposeDrawPaths()
        _ClientRectangle = ClientRectangle
        Region = New Region(GetRoundedRectanglePath(Rectangle.Inflate(_ClientRectangle, 2, 2), _Radius + 4))
        _DrawPathBorder = GetRoundedRectanglePath(_ClientRectangle, _Radius)
        _DrawPathFocus = GetRoundedRectanglePath(Rectangle.Inflate(_ClientRectangle, -1, -1), _Radius - 1)
        Dim rc As Rectangle = _ClientRectangle
        rc.X += 1
        rc.Y += 1
        _DrawPathArea = GetRoundedRectanglePath(rc, _Radius - 2)
    End Sub

    ''' <summary>
    ''' Adds four quarter arcs clockwise from the top left, each inside a square of side 2 x radius,
    ''' then closes the figure. For rc (0,0,100,30) with radius 8, the right arcs sit at x =
    ''' 100-1-16 = 83 and the bottom arcs at y = 30-1-16 = 13. The -1 keeps them inside the last
    ''' pixel column and row.
    ''' </summary>
    Private Function GetRoundedRectanglePath(rc As Rectangle, Optional nRadius As Integer = 4) As GraphicsPath

        Dim rcArc As Rectangle
        Dim GP As GraphicsPath = New GraphicsPath

        rcArc = New Rectangle(rc.X, rc.Y, nRadius * 2, nRadius * 2)
        GP.AddArc(rcArc, 180, 90)

        rcArc.X = rc.X + rc.Width - 1 - nRadius * 2
        GP.AddArc(rcArc, 270, 90)

        rcArc.Y = rc.Y + rc.Height - 1 - nRadius * 2
        GP.AddArc(rcArc, 0, 90)

        rcArc.X = rc.X
        GP.AddArc(rcArc, 90, 90)

        GP.CloseFigure()
        Return GP

    End Function

    ''' <summary>
    ''' For a client (0,0,80,24) with offset (4,2) and resize (-8,-4), rc becomes (4,2,72,20) and
    ''' the Region clips to it. _ClientRectangle becomes (3,1,74,22), so OnPaint's brushRect, which
    ''' shrinks it by 1, equals rc again.
    ''' </summary>
    Private Sub CreateUserControlPaths()
        DisposeDrawPaths()
        Dim rc As Rectangle = ClientRectangle
        rc.Offset(_UserOffset.Width, _UserOffset.Height)
        rc.Width += _UserResize.Width
        rc.Height += _UserResize.Height
        Region = New Region(rc)
        _DrawPathBorder = Nothing
        _DrawPathArea = GetRectanglePath(rc)
        _ClientRectangle = Rectangle.Inflate(rc, 1, 1)
        _DrawPathFocus = GetRectanglePath(Rectangle.Inflate(rc, -1, -1))
    End Sub

    ''' <summary>
    ''' The Region is 2 pixels wider and taller than the client. Focus and area share one inset
    ''' rectangle: for an 80x24 client, (2,2,76,20) becomes the path (1,1,77,21).
    ''' </summary>
    Private Sub CreateFlatPaths()
        DisposeDrawPaths()
        _ClientRectangle = ClientRectangle
        Dim rc As Rectangle = ClientRectangle
        rc.Width += 2
        rc.Height += 2
        Region = New Region(rc)
        _DrawPathBorder = Nothing
        _DrawPathFocus = GetRectanglePath(Rectangle.Inflate(ClientRectangle, -2, -2))
        _DrawPathArea = GetRectanglePath(Rectangle.Inflate(ClientRectangle, -2, -2))
    End Sub

    ''' <summary>
    ''' Moves the top-left corner up and left by 1 while growing the size by 1. The right and bottom
    ''' edges therefore stay put and only the left and top edges grow: (2,2,76,20) becomes
    ''' (1,1,77,21).
    ''' </summary>
    Private Function GetRectanglePath(rc As Rectangle) As GraphicsPath
        Dim res As New GraphicsPath()
        rc.Width += 1
        rc.Height += 1
        rc.X -= 1
        rc.Y -= 1
        res.AddRectangle(rc)
        Return res
    End Function

    ''' <summary>
    ''' The fields are not cleared. Every caller assigns new paths right after, and Flat and
    ''' UserControl set the border to Nothing.
    ''' </summary>
    Private Sub DisposeDrawPaths()
        If _DrawPathBorder IsNot Nothing Then _DrawPathBorder.Dispose()
        If _DrawPathFocus IsNot Nothing Then _DrawPathFocus.Dispose()
        If _DrawPathArea IsNot Nothing Then _DrawPathArea.Dispose()
    End Sub

    ''' <summary>
    ''' Non-Windows8 skins get the stepped-corner outline, with a Region one pixel larger so the
    ''' right and bottom edges are not clipped. Windows8 gets plain rectangles inset by 1.
    ''' </summary>
    Private Sub CreateStandardPaths()
        Dim rc As Rectangle = ClientRectangle
        ' Every skin style but Windows8 gets the Vista outline, as it gets the Vista brushes.
        Select Case Skin.SkinStyle
            Case Is <> Skin.SkinStyleMember.Windows8
                DisposeDrawPaths()
                rc.Width += 1
                rc.Height += 1
                Region = New Region(GetStandardBorderPath(rc))
                _DrawPathBorder = GetStandardBorderPath(ClientRectangle)
                rc = Rectangle.Inflate(ClientRectangle, -1, -1)
                _DrawPathFocus = GetStandardBorderPath(rc)
                rc.Width += 1
                rc.Height += 1
                _DrawPathArea = GetStandardBorderPath(rc)
            Case Skin.SkinStyleMember.Windows8
                DisposeDrawPaths()
                rc.Inflate(-1, -1)
                Region = New Region(rc)
                rc.Width -= 1
                rc.Height -= 1
                _DrawPathBorder = New Drawing2D.GraphicsPath()
                _DrawPathBorder.AddRectangle(rc)
                ' A clone rather than a second reference, so DisposeDrawPaths can dispose border
                ' and focus separately.
                _DrawPathFocus = _DrawPathBorder.Clone()
                rc.Width += 1
                rc.Height += 1
                _DrawPathArea = New Drawing2D.GraphicsPath()
                _DrawPathArea.AddRectangle(rc)
        End Select
    End Sub

    ''' <summary>
    ''' Traces a 12-point outline that cuts each corner by one pixel. For rc (0,0,75,23) the points
    ''' are (2,1) (72,1) (72,2) (73,2) (73,20) (72,20) (72,21) (2,21) (2,20) (1,20) (1,2) (2,2).
    ''' </summary>
    Private Function GetStandardBorderPath(rc As Rectangle) As GraphicsPath
        Dim points(11) As Point
        points(0).X = rc.X + 2
        points(0).Y = rc.Y + 1
        points(1).X = rc.Right - 3
        points(1).Y = points(0).Y
        points(2).X = points(1).X
        points(2).Y = points(1).Y + 1
        points(3).X = points(2).X + 1
        points(3).Y = points(2).Y
        points(4).X = points(3).X
        points(4).Y = rc.Bottom - 3
        points(5).X = points(1).X
        points(5).Y = points(4).Y
        points(6).X = points(5).X
        points(6).Y = points(5).Y + 1
        points(7).X = points(0).X
        points(7).Y = points(6).Y
        points(8).X = points(7).X
        points(8).Y = points(4).Y
        points(9).X = points(0).X - 1
        points(9).Y = points(8).Y
        points(10).X = points(9).X
        points(10).Y = points(3).Y
        points(11).X = points(8).X
        points(11).Y = points(2).Y
        ' Each point gets type 1, the line-point value in the PathPointType enumeration.
        Dim types(points.GetUpperBound(0)) As Byte
        For i As Integer = 0 To types.GetUpperBound(0)
            types(i) = 1
        Next
        Return New GraphicsPath(points, types)
    End Function

#End Region

#Region "Protected"

    ''' <summary>
    ''' The field is toggled directly, not through Checked, so the event reports Click. Since it
    ''' fires before MyBase.OnClick, Click handlers already see the new state.
    ''' </summary>
    Protected Overrides Sub OnClick(e As EventArgs)
        If _CheckOnClick = True Then
            _Checked = Not _Checked
            OnCheckChanged(New CheckedEventArgs(CheckedEventArgs.Cause.Click))
            Invalidate()
        End If
        MyBase.OnClick(e)
    End Sub

    ''' <summary>
    ''' Overrides must call this base method, or CheckedChanged is never raised.
    ''' </summary>
    Protected Overridable Sub OnCheckChanged(e As CheckedEventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Repaints so the focus outline appears.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    ''' <summary>
    ''' Hover is read from the pointer position during paint, so these repaints make the change
    ''' visible on entry and exit.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Paths, Region and brushes are rebuilt before the base raises Resize, so handlers see the new
    ''' geometry.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        CreatePathsAndBrushes()
        Invalidate()
        MyBase.OnResize(e)
    End Sub

    Protected Overrides Sub OnStyleChanged(e As EventArgs)
        CreatePathsAndBrushes()
        Invalidate()
        MyBase.OnStyleChanged(e)
    End Sub

    Protected Overrides Sub OnForeColorChanged(e As EventArgs)
        _BrushForeColor.Dispose()
        _BrushForeColor = New SolidBrush(ForeColor)
        MyBase.OnForeColorChanged(e)
    End Sub

    Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
        ' KeyData includes modifier keys, so only a bare Space matches. Shift+Space leaves the
        ' flag alone.
        Select Case kevent.KeyData
            Case Keys.Space
                _bKeyPress = True
                Refresh()
        End Select
        MyBase.OnKeyDown(kevent)
    End Sub

    Protected Overrides Sub OnKeyUp(kevent As KeyEventArgs)
        Select Case kevent.KeyData
            Case Keys.Space
                _bKeyPress = False
                Refresh()
        End Select
        MyBase.OnKeyUp(kevent)
    End Sub

    <DebuggerStepThrough>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        Dim pen As Pen = Nothing
        Dim isHot As Boolean = False
        Dim isPressed As Boolean = False
        Dim brushRect As Rectangle
        Dim upperLeftColor As Color

        ' An empty rectangle means paths and brushes have not been built yet, so they are created
        ' on first paint. Below 4 by 4 pixels none are built, and a button never larger than that
        ' has nothing to paint with.
        If _ClientRectangle.IsEmpty Then
            CreatePathsAndBrushes()
        End If
        If _DrawPathArea Is Nothing Then Exit Sub

        ' brushRect only positions the sunken frame drawn for a checked button.
        Select Case _ButtonStyle
            Case ColorButtonStyle.Standard
                brushRect = Rectangle.Inflate(_ClientRectangle, -2, -2)
            Case ColorButtonStyle.Modern
                brushRect = Rectangle.Inflate(_ClientRectangle, -1, -1)
                With e.Graphics
                    ' The parent background is painted first because the Region extends past the
                    ' rounded corners and the smoothed edges blend with whatever lies behind them.
                    ButtonRenderer.DrawParentBackground(e.Graphics, e.ClipRectangle, Me)
                    .SmoothingMode = SmoothingMode.HighQuality
                End With
            Case ColorButtonStyle.Flat, ColorButtonStyle.UserControl
                brushRect = Rectangle.Inflate(_ClientRectangle, -1, -1)
            Case Else
                brushRect = Rectangle.Inflate(_ClientRectangle, -1, -1)
        End Select

        Dim rc As Rectangle = _ClientRectangle
        ' Padding.All is -1 when the four sides differ. Padding(4) shrinks rc by 4 on every side,
        ' while Padding(2,0,2,0) moves X by 2 and cuts the width by 4.
        If Me.Padding.All > -1 Then
            rc = Rectangle.Inflate(rc, -Padding.All, -Padding.All)
        Else
            With Me.Padding
                rc.X += .Left
                rc.Y += .Top
                rc.Width -= .Left + .Right
                rc.Height -= .Top + .Bottom
            End With
        End If

        Select Case Me.Enabled
            Case True
                ' Hot and pressed are decided by whether the current pointer position lies inside
                ' the client rectangle. The left mouse button alone selects the pressed look over
                ' the hover look.
                If ClientRectangle.Contains(PointToClient(MousePosition)) Then
                    ' MouseButtons is the global button state at paint time. Only the left button
                    ' alone counts as pressed, and any other state gives the hover look.
                    Select Case MouseButtons
                        Case MouseButtons.Left
                            isPressed = True
                            upperLeftColor = _PressedColor
                            e.Graphics.FillPath(_BrushPressed, _DrawPathArea)
                        Case Else
                            isHot = True
                            upperLeftColor = _HotColor
                            e.Graphics.FillPath(_BrushHot, _DrawPathArea)
                    End Select
                Else
                    If _bKeyPress Then
                        isPressed = True
                        upperLeftColor = _PressedColor
                        e.Graphics.FillPath(_BrushPressed, _DrawPathArea)
                    Else
                        If _Checked Then
                            upperLeftColor = _CheckedColor
                            e.Graphics.FillPath(_BrushChecked, _DrawPathArea)
                        Else
                            upperLeftColor = BackColor
                            ' For a partly transparent BackColor, the walk looks for the first
                            ' ancestor with a non-transparent background. If one exists, the clip
                            ' area is pre-filled with the button's own colour at full alpha, and
                            ' otherwise with the colour unchanged. For BackColor (128,255,0,0)
                            ' under a form this fills opaque red, then draws the parent background
                            ' over it.
                            Select Case BackColor.A
                                Case 255
                                Case Else
                                    Dim mc As Control = Parent
                                    Dim c As Color = upperLeftColor
                                    Do While mc IsNot Nothing
                                        If mc.BackColor = Color.Transparent Then
                                            mc = mc.Parent
                                        Else
                                            c = Color.FromArgb(255, upperLeftColor)
                                            Exit Do
                                        End If
                                    Loop
                                    Using cb As SolidBrush = New SolidBrush(c)
                                        e.Graphics.FillRectangle(cb, e.ClipRectangle)
                                    End Using
                            End Select
                            Select Case BackColor.A
                                Case 255
                                Case Else
                                    ButtonRenderer.DrawParentBackground(e.Graphics, e.ClipRectangle, Me)
                            End Select
                            e.Graphics.FillPath(_BrushStandard, _DrawPathArea)
                        End If
                    End If
                End If
                ' A checked button gets black text. A hot or pressed one gets ControlText, and
                ' both of these use the lower-right shadow whenever any shadow is on. The normal
                ' state uses ForeColor and the chosen Text3D direction.
                Select Case True
                    Case _Checked
                        Dialog.Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, rc, Brushes.Black, Nothing, _Wrap, Text3DDirection.LowerRight, TryCast(IIf(_ShadowBrush Is Nothing, Nothing, _BrushLowerRight), Brush))
                    Case Not isHot AndAlso Not isPressed
                        Dialog.Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, rc, _BrushForeColor, Nothing, _Wrap, _Text3D, _ShadowBrush)
                    Case Else
                        Dialog.Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, rc, SystemBrushes.ControlText, Nothing, _Wrap, Text3DDirection.LowerRight, TryCast(IIf(_ShadowBrush Is Nothing, Nothing, _BrushLowerRight), Brush))
                End Select
                pen = _FramePen
            Case False
                Dim disabledDirection As Text3DDirection = Text3DDirection.None
                ' Disabled fill: an opaque or fully transparent BackColor uses the first
                ' non-transparent ancestor's colour, or Control if there is none, and alpha 0 also
                ' fills the clip area. Any other alpha uses a 32-alpha tint of the checked or back
                ' colour and a lower-right text shadow.
                Select Case BackColor.A
                    Case 255
                        Dim mc As Control = Parent
                        upperLeftColor = SystemColors.Control
                        Do While mc IsNot Nothing
                            If mc.BackColor = Color.Transparent Then
                                mc = mc.Parent
                            Else
                                upperLeftColor = mc.BackColor
                                Exit Do
                            End If
                        Loop
                    Case 0
                        Dim mc As Control = Parent
                        upperLeftColor = SystemColors.Control
                        Do While mc IsNot Nothing
                            If mc.BackColor = Color.Transparent Then
                                mc = mc.Parent
                            Else
                                upperLeftColor = mc.BackColor
                                Exit Do
                            End If
                        Loop
                        Using ub As SolidBrush = New SolidBrush(upperLeftColor)
                            e.Graphics.FillRectangle(ub, e.ClipRectangle)
                        End Using
                    Case Else
                        If _Checked Then
                            upperLeftColor = Color.FromArgb(32, _CheckedColor)
                        Else
                            upperLeftColor = Color.FromArgb(32, BackColor)
                        End If
                        disabledDirection = Text3DDirection.LowerRight
                End Select
                Using sb As SolidBrush = New SolidBrush(upperLeftColor)
                    e.Graphics.FillPath(sb, _DrawPathArea)
                End Using
                Dialog.Routinen.Drawing.Button.DrawImageText(Me, e.Graphics, rc, SystemBrushes.GrayText, Nothing, _Wrap, disabledDirection, _BrushLowerRight)
                pen = _FramePenDisabled
        End Select

        ' Only the Standard and Modern styles have a border path. Standard swaps in the hover line
        ' pen while it is focused, hot or pressed.
        If _DrawPathBorder IsNot Nothing Then
            Select Case ButtonStyle
                Case ColorButtonStyle.Standard
                    If Focused OrElse isHot OrElse isPressed Then
                        e.Graphics.DrawPath(_FramePenHoverLine, _DrawPathBorder)
                    Else
                        e.Graphics.DrawPath(pen, _DrawPathBorder)
                    End If
                Case Else
                    e.Graphics.DrawPath(pen, _DrawPathBorder)
            End Select
        End If

        ' Cases are tested in order: focused and not hovered draws the highlight, then checked
        ' draws the checked colour, and anything else draws PenWhiteTransparent.
        Select Case True
            Case Not isHot AndAlso Focused
                e.Graphics.DrawPath(SystemPens.Highlight, _DrawPathFocus)
            Case _Checked
                Using p = New Pen(_CheckedColor)
                    e.Graphics.DrawPath(p, _DrawPathFocus)
                End Using
            Case Else
                e.Graphics.DrawPath(Dialog.Routinen.Graphics.PenWhiteTransparent, _DrawPathFocus)
        End Select
        ' For a Standard 75x23 client, brushRect is (2,2,71,19). The frame is drawn at
        ' (3,3,68,16), dark lines run along y=3 and x=3, and light lines run along y=19 and x=71.
        If _Checked AndAlso _ButtonStyle <> ColorButtonStyle.Modern Then
            Dim rect As Rectangle = brushRect
            rect.Offset(1, 1)
            rect.Width -= 3
            rect.Height -= 3
            Using p = New Pen(_CheckedColor)
                e.Graphics.DrawRectangle(p, rect)
            End Using
            Using p = New Pen(Color.FromArgb(128, Color.Black))
                e.Graphics.DrawLine(p, brushRect.X + 1, brushRect.Y + 1, brushRect.Right - 3, brushRect.Y + 1)
                e.Graphics.DrawLine(p, brushRect.X + 1, brushRect.Y + 1, brushRect.X + 1, brushRect.Bottom - 3)
            End Using
            Using p = New Pen(Color.FromArgb(128, Color.White))
                e.Graphics.DrawLine(p, brushRect.X + 1, brushRect.Bottom - 2, brushRect.Right - 2, brushRect.Bottom - 2)
                e.Graphics.DrawLine(p, brushRect.Right - 2, brushRect.Y + 1, brushRect.Right - 2, brushRect.Bottom - 2)
            End Using
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Format für eine ColorButtonStyle-Schaltfläche.
    ''' </summary>
    Public Enum ColorButtonStyle As Integer
        ''' <summary>
        ''' Standard follows the skin outline, Flat and UserControl have no border, and Modern draws
        ''' antialiased rounded corners with a 2-pixel frame.
        ''' </summary>
        Standard = 0
        Flat = 1
        UserControl = 2
        Modern = 3
    End Enum

    ''' <summary>
    ''' Richtung zum versetzen des Textes.
    ''' </summary>
    Public Enum Text3DDirection As Integer
        ''' <summary>
        ''' None removes the text shadow. The other two pick one of the shared shadow brushes.
        ''' </summary>
        None = 0
        UpperLeft = 1
        LowerRight = 2
    End Enum

    ''' <summary>
    ''' Informationen über das Eintreten des Checked-Ereignisses.
    ''' </summary>
    Public Class CheckedEventArgs
        Inherits EventArgs

#Region "Konstruktor"

        ''' <summary>
        ''' The cause is fixed here and only read through CauseFrom.
        ''' </summary>
        Public Sub New(c As Cause)
            _Cause = c
        End Sub

#End Region

#Region "Felder"

        Private _Cause As Cause

        Public Enum Cause As Integer
            ''' <summary>
            ''' Wurde ausgelöst, weil die Checked-Eigenschaft geändert wurde.
            ''' </summary>
            [Property] = 0
            ''' <summary>
            ''' Wurde ausgelöst, weil die CheckOnClick-Eigenschaft gesetzt ist und ein Anwender auf die Schaltfläche geklickt hat.
            ''' </summary>
            Click = 1
        End Enum

#End Region

#Region "Eigenschaften"

        ''' <summary>
        ''' Gibt die Ursache an, warum ein Checked-Ereignis ausgelöst wurde.
        ''' </summary>
        Public ReadOnly Property CauseFrom As Cause
            Get
                Return _Cause
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Signature of the CheckedChanged event, which passes the cause in its arguments.
    ''' </summary>
    Public Delegate Sub CheckedChangedEventHandler(sender As Object, e As CheckedEventArgs)

End Class
