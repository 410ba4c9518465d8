' A GroupBox that draws its own header bar with a toggle icon and title, and collapses to header
' height or expands back when the header is clicked or Shift+Space is pressed. Collapsing records
' the expanded height, each child's Enabled flag, AutoSize and some Dock styles, and expanding
' restores them. The Collapsed setter wraps this work in recursive layout suspension and calls
' hooks that ask a TableLayoutPanel4Groups parent to redistribute space, except while _DoInitNow
' is set during loading or resetting. Mouse handling drives hover and pressed header painting,
' edge resizing according to Sizeable, and dragging the whole control as a data object with a
' translucent preview form. Through the Initable members, InitDefaults snapshots the current look,
' and the load, reset and save methods move size, colours and flags to and from INI keys prefixed
' with the control's Name.
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen
Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' The header height doubles as the collapsed height, the click zone and the drag-start zone, so
''' changing _HeaderHeight affects all three.
''' </summary>
<System.Diagnostics.DebuggerDisplay("WPGroupControl: Name = {Name} Größe = {Size.toString}")>
<Description("Gruppencontrol mit Header zum Einklappen")>
Public Class WPGroupControl
    Inherits GroupBox
    Implements RenraRia.Initialization.Initable

    Private _ClipRectangle As Rectangle
    ''' <summary>
    ''' Set while AdjustPadding writes MyBase.Padding, so that OnPaddingChanged ignores the change
    ''' it caused instead of feeding the enlarged value back into Padding.
    ''' </summary>
    Private _Intern As Boolean

    '-- Expand und Collapse
    Private Shared ReadOnly _ListMinus As Image = MinusImage(), _ListPlus As Image = PlusImage()
    Private _Collapsed As Boolean
    ''' <summary>
    ''' Expanded height remembered while collapsed. The Size setter also writes it, so a size set
    ''' while collapsed becomes the height that expand restores.
    ''' </summary>
    Private _NormalHeight As Integer
    ''' <summary>
    ''' Enabled flags of the children in Controls order, taken at collapse and restored by position
    ''' on expand, so the list only fits if the child order is unchanged.
    ''' </summary>
    Private _CollapseEnableState As New List(Of Boolean)
    Private _CollapseVisibleState As New List(Of Boolean)

    ''' <summary>
    ''' Width in pixels of the strip along the right and bottom edges that acts as a resize handle.
    ''' BorderWidth keeps it at 4 or more.
    ''' </summary>
    Private _ActionSize As Integer

    ''' <summary>
    ''' Set by OnParentChanged to the parent when it is a TableLayoutPanel4Groups, otherwise
    ''' Nothing. The collapse and expand hooks call into it only when it is set.
    ''' </summary>
    Protected _Parent As TableLayoutPanel4Groups

#Region "Plus-/Minus-Image"
    ''' <summary>
    ''' Builds an Image from the embedded byte array with Image.FromStream. The shared _ListPlus
    ''' field calls it once, and OnPaint draws the result at 9x9 while the control is collapsed.
    ''' </summary>
    Public Shared Function PlusImage() As Image
        Using s As New IO.MemoryStream(New Byte() {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82, 0,
                 0, 0, 9, 0, 0, 0, 9, 8, 2, 0, 0, 0, 111, 243, 145, 71, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46,
                 35, 0, 0, 46, 35, 1, 120, 165, 63, 118, 0, 0, 0, 107, 73, 68, 65, 84, 8, 153, 99, 220, 181, 123,
                 207, 245, 107, 87, 25, 48, 128, 166, 150, 54, 195, 196, 137, 19, 255, 96, 3, 19, 39, 78, 100, 66,
                 86, 171, 235, 86, 134, 204, 101, 97, 96, 96, 248, 247, 255, 63, 156, 143, 204, 102, 129, 80, 129, 25,
                 107, 24, 24, 24, 148, 20, 77, 33, 140, 245, 51, 66, 160, 114, 159, 63, 125, 92, 212, 229, 202, 192,
                 192, 96, 19, 218, 118, 100, 117, 21, 68, 4, 42, 247, 237, 219, 119, 184, 57, 200, 108, 20, 183, 236,
                 90, 88, 136, 204, 101, 196, 227, 63, 0, 187, 33, 63, 248, 253, 214, 220, 102, 0, 0, 0, 0, 73, 69, 78,
                 68, 174, 66, 96, 130})
            Try
                Return Image.FromStream(s)
            Finally
                s.Close()
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Same construction as PlusImage, used for the shared _ListMinus field that OnPaint draws
    ''' while the control is expanded.
    ''' </summary>
    Public Shared Function MinusImage() As Image
        Using s As New IO.MemoryStream(New Byte() {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82, 0,
                   0, 0, 9, 0, 0, 0, 9, 8, 2, 0, 0, 0, 111, 243, 145, 71, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 46, 35,
                   0, 0, 46, 35, 1, 120, 165, 63, 118, 0, 0, 0, 71, 73, 68, 65, 84, 8, 153, 99, 220, 181, 123, 207,
                   245, 107, 87, 25, 48, 128, 166, 150, 54, 203, 245, 107, 87, 51, 179, 178, 48, 229, 166, 79, 155,
                   198, 132, 41, 10, 7, 248, 228, 88, 24, 24, 24, 62, 127, 250, 24, 87, 182, 27, 89, 116, 81, 151, 43,
                   84, 14, 206, 193, 162, 239, 219, 183, 239, 36, 219, 199, 136, 199, 127, 0, 137, 95, 26, 39, 68, 191,
                   213, 184, 0, 0, 0, 0, 73, 69, 78, 68, 174, 66, 96, 130})
            Try
                Return Image.FromStream(s)
            Finally
                s.Close()
            End Try
        End Using
    End Function
#End Region

#Region "Suspend-/Resume-Layout vor und nach Collapse und an eigene Control-Collection weitergeben"
    ''' <summary>
    ''' Suspends layout on this control and every descendant, each parent before its children. Every
    ''' call must be balanced by ResumeLayoutForce, because each SuspendLayout raises that control's
    ''' suspend count.
    ''' </summary>
    Public Sub SuspendLayoutForce()
        SuspendLayout(Me)
    End Sub
    ''' <summary>
    ''' Depth-first recursion over the whole subtree. Controls nested inside containers are also
    ''' frozen, so their AutoSize or Dock logic does not react to the intermediate heights.
    ''' </summary>
    Private Overloads Sub SuspendLayout(C As Control)
        C.SuspendLayout()
        For Each c2 As Control In C.Controls
            SuspendLayout(c2)
        Next c2
    End Sub
    ''' <summary>
    ''' Resumes children before their parent and passes False, so nothing is laid out yet. The
    ''' actual layout pass is left to PerformLayout.
    ''' </summary>
    Private Overloads Sub ResumeLayout(C As Control)
        For Each c2 As Control In C.Controls
            ResumeLayout(c2)
        Next c2
        C.ResumeLayout(False)
    End Sub
    ''' <summary>
    ''' Lays out the innermost controls first, so each parent sees its children's final sizes when
    ''' its own layout runs.
    ''' </summary>
    Private Overloads Sub PerformLayout(C As Control)
        For Each c2 As Control In C.Controls
            PerformLayout(c2)
        Next c2
        C.PerformLayout()
    End Sub
    ''' <summary>
    ''' Two passes: first every suspend count is lowered, then layout runs bottom-up over the same
    ''' subtree.
    ''' </summary>
    Public Sub ResumeLayoutForce()
        ResumeLayout(Me)
        PerformLayout(Me)
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' The Before events are raised before any state changes. The After events are raised once
    ''' height, Dock and child Enabled flags are applied and the parent has been asked to rearrange.
    ''' </summary>
    Public Event BeforeCollapse As EventHandler
    Public Event AfterCollapse As EventHandler
    Public Event BeforeExpand As EventHandler
    Public Event AfterExpand As EventHandler
#End Region

#Region "Optik"
    ''' <summary>
    ''' Selects which edges react to dragging: Horizontal uses the right-edge strip, Vertical the
    ''' bottom strip, and All also uses the bottom-right corner. None switches off every resize
    ''' cursor and resize action.
    ''' </summary>
    Enum eSizeable
        None
        Horizontal
        Vertical
        All
    End Enum
    Private _Sizeable As eSizeable
    <DefaultValue(GetType(eSizeable), "None")>
    <System.ComponentModel.Category("Behavior")>
    <Description("Überschrift: Schriftfarbe")>
    Public Property Sizeable() As eSizeable
        Get
            Return _Sizeable
        End Get
        Set(ByVal value As eSizeable)
            _Sizeable = value
        End Set
    End Property

    ''' <summary>
    ''' Dock value from before collapsing. It is written back on expand only if _SavedDock is set.
    ''' </summary>
    Private _SaveDock As Windows.Forms.DockStyle
    ''' <summary>
    ''' True only when collapsing actually changed Dock, for Fill, Left or Right. Top, Bottom and
    ''' None are left unchanged and are not restored.
    ''' </summary>
    Private _SavedDock As Boolean
    Private _ManagerMinimumSize As Size
    <Category("Layout")>
    <Description("Kleinstmögliche Größe, auf die der Manager verkleinern darf")>
    <DefaultValue(GetType(Size), "0; 0")>
    Public Property ManagerMinimumSize As Size
        Get
            Return _ManagerMinimumSize
        End Get
        Set(value As Size)
            _ManagerMinimumSize = value
        End Set
    End Property

    ''' <summary>
    ''' AutoSize value held while collapsed. During that time the base AutoSize is forced off so the
    ''' control can shrink to header height, and expanding writes this value back to the base.
    ''' </summary>
    Private _AutoSize As Boolean
    ''' <summary>
    ''' While collapsed, get and set only touch _AutoSize. For example, setting True on a collapsed
    ''' control keeps it at header height until it expands, and only then does the base AutoSize
    ''' grow it to fit its children.
    ''' </summary>
    Public Overrides Property AutoSize() As Boolean
        Get
            If _Collapsed Then
                Return _AutoSize
            Else
                Return MyBase.AutoSize
            End If
        End Get
        Set(value As Boolean)
            If _Collapsed Then
                _AutoSize = value
            Else
                _AutoSize = value
                MyBase.AutoSize = value
            End If
        End Set
    End Property

    <Category("Layout")>
    <Description("Gefaltet")>
    <DefaultValue(GetType(Boolean), "False")>
    Public Property Collapsed As Boolean
        Get
            Return _Collapsed
        End Get
        Set(value As Boolean)
            ' An unchanged value does nothing, so the events and the parent rearrangement only
            ' happen on a real state change.
            If _Collapsed.Equals(value) Then Exit Property
            Try
                SuspendLayoutForce()
                ' Branches on the old value: False means the control is about to collapse, True
                ' means it is about to expand.
                Select Case _Collapsed
                    Case False    '-- Aus
                        OnBeforeCollapse()
                        _Collapsed = value
                        ' Captured before the height shrinks. It becomes the target height on
                        ' expand and the height that Size reports while collapsed.
                        _NormalHeight = Height
                        _CollapseEnableState.Clear()
                        _CollapseVisibleState.Clear()
                        'Ohne dieses suspendlayout geht AutoSize im Container falsch, GroupBox eventuell auch
                        If MyBase.AutoSize Then
                            ' Without this, the base AutoSize would grow the control back to fit
                            ' its children right after Height is set to the header height.
                            _AutoSize = MyBase.AutoSize
                            MyBase.AutoSize = False
                        End If
                        Try
                            SuspendLayout()
                            ' Each child's Enabled flag is saved in Controls order and the child
                            ' is then disabled, so hidden children cannot take focus while the
                            ' body is folded away.
                            For Each c As Control In Controls
                                _CollapseEnableState.Add(c.Enabled)
                                c.Enabled = False
                            Next c
                            ' Fill would stretch the height and Left or Right would span the
                            ' parent's full height, overriding the header height. Fill is
                            ' therefore switched to Top, which keeps the width but lets Height be
                            ' set, and Left or Right to None.
                            If Dock <> DockStyle.None Then
                                _SaveDock = Dock
                                Select Case Dock
                                    Case DockStyle.Fill
                                        Dock = DockStyle.Top
                                        _SavedDock = True
                                    Case DockStyle.Left, DockStyle.Right
                                        Dock = DockStyle.None
                                        _SavedDock = True
                                End Select
                            End If
                            ' With the default header height of 20, the collapsed control ends up
                            ' 20 pixels tall.
                            Height = _HeaderHeight
                        Finally
                            ResumeLayout()
                        End Try
                        OnAfterCollapse()
                    Case True    '-- Ein
                        ' OnBeforeExpand asks the parent to make room before the height grows
                        ' back.
                        OnBeforeExpand()
                        Try
                            SuspendLayout()
                            ' _Collapsed is cleared before Height is assigned, so that the Size
                            ' and AutoSize overrides already behave as expanded.
                            _Collapsed = value
                            Height = _NormalHeight
                            ' Dock is restored after the height is set. A restored Fill then takes
                            ' over sizing from the parent again.
                            If _SavedDock Then
                                _SavedDock = False
                                Dock = _SaveDock
                            End If
                            Try
                                ' Skips restoration when nothing was recorded, for example when
                                ' the control had no children at collapse time.
                                If _CollapseEnableState.Count <= 0 Then Exit Try
                                ' Restores by index into the saved list, pairing the i-th child
                                ' with the i-th recorded flag.
                                For i As Integer = 0 To Controls.Count - 1
                                    Controls(i).Enabled = _CollapseEnableState.Item(i)
                                Next i
                                _CollapseEnableState.Clear()
                            Catch
                            End Try
                        Finally
                            ' Placed in Finally so the base AutoSize gets its remembered value
                            ' back even if restoring the children throws.
                            If _AutoSize <> MyBase.AutoSize Then
                                MyBase.AutoSize = _AutoSize
                            End If
                            ResumeLayout()
                        End Try
                        OnAfterExpand()
                End Select
            Finally
                ' Balances SuspendLayoutForce from the start of the setter and then runs the
                ' bottom-up layout over the whole subtree.
                ResumeLayoutForce()
            End Try
            ' Repaints immediately, so the toggle icon and the frame reflect the new state without
            ' waiting for the message queue.
            Update()
        End Set
    End Property
    ''' <summary>
    ''' Returns the height last recorded by a collapse, by the Size setter or by LoadProperties. It
    ''' is 0 if none of these has run yet.
    ''' </summary>
    Public Function CoreHeight() As Integer
        Return _NormalHeight
    End Function


    ''' <summary>
    ''' Used both for the frame pen and as the colour of the header bar in its normal, untracked
    ''' state.
    ''' </summary>
    Private _BorderColor As Color
    <Category("Appearance")>
    <Description("Rahmenfarbe")>
    <DefaultValue(GetType(Color), "Window")>
    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal value As Color)
            ' Repaints only on a real change. This pattern is repeated by HeaderAlignment and
            ' HeaderTextColor.
            If _BorderColor.Equals(value) Then Exit Property
            _BorderColor = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Horizontal alignment of the title within the part of the header to the right of the icon.
    ''' </summary>
    Private _Alignment As System.Drawing.StringAlignment
    <DefaultValue(GetType(StringAlignment), "Near")>
    <Description("Überschrift: Ausrichtung")>
    <Category("Appearance")>
    Public Property HeaderAlignment() As StringAlignment
        Get
            Return _Alignment
        End Get
        Set(ByVal value As System.Drawing.StringAlignment)
            If _Alignment.Equals(value) Then Exit Property
            _Alignment = value
            Refresh()
        End Set
    End Property

    Private _HeaderTextColor As Color
    <DefaultValue(GetType(Color), "WindowText")>
    <Description("Überschrift: Schriftfarbe")>
    <Category("Appearance")>
    Public Property HeaderTextColor() As Color
        Get
            Return _HeaderTextColor
        End Get
        Set(ByVal value As Color)
            If _HeaderTextColor.Equals(value) Then Exit Property
            _HeaderTextColor = value
            Refresh()
        End Set
    End Property

    Private _HeaderHeight As Integer
    <DefaultValue(GetType(Integer), "20")>
    <Description("Überschrift: Höhe")>
    <Category("Appearance")>
    Public Property HeaderHeight() As Integer
        Get
            Return _HeaderHeight
        End Get
        Set(value As Integer)
            ' There is no equality check here, so every assignment recomputes the base padding
            ' from the stored user padding and repaints. The top inset therefore always follows
            ' the header height.
            _HeaderHeight = value
            AdjustPadding(_PrivatePadding)
            Refresh()
        End Set
    End Property

    Private _BorderWidth As Integer
    <Category("Appearance")>
    <DefaultValue(GetType(Integer), "1")>
    <Description("Rahmenbreite")>
    Public Property BorderWidth() As Integer
        Get
            Return _BorderWidth
        End Get
        Set(value As Integer)
            ' Clamps the border width to at least 1, while the resize strip stays at least 4
            ' pixels wide. For example, 2 gives a strip of 4, and 7 gives 7.
            If value < 1 Then
                value = 1
            End If
            If value < 5 Then
                _ActionSize = 4
            Else
                _ActionSize = value
            End If
            _BorderWidth = value
            AdjustPadding(_PrivatePadding)
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Padding as the user set it, without the border and header additions. The base Padding holds
    ''' the enlarged value that the children are actually laid out with.
    ''' </summary>
    Private _PrivatePadding As Padding
    ''' <summary>
    ''' Shadows the base Padding, so the getter returns the user value and not the enlarged one.
    ''' </summary>
    Public Overloads Property Padding As Padding
        Get
            Return _PrivatePadding
        End Get
        Set(value As Padding)
            If _PrivatePadding.Equals(value) Then Exit Property
            AdjustPadding(value)
        End Set
    End Property
    ''' <summary>
    ''' Worked example with user padding 3 on all sides, border 1 and header 20: the base padding
    ''' becomes Left 4, Right 4, Top 3+20-13+1=11 and Bottom 4.
    ''' </summary>
    Private Sub AdjustPadding(pad As Padding)
        _PrivatePadding = pad
        pad.Left += _BorderWidth
        pad.Right += _BorderWidth
        pad.Top += _HeaderHeight - 13 + _BorderWidth
        pad.Bottom += _BorderWidth
        Try
            ' Guards the base assignment, whose PaddingChanged notification would otherwise
            ' re-enter Padding.
            _Intern = True
            MyBase.Padding = pad
        Finally
            _Intern = False
        End Try
    End Sub
    ''' <summary>
    ''' Internal changes return early, so they do not raise PaddingChanged. An external change to
    ''' the base Padding is treated as new user padding: it is stored, enlarged again, and the event
    ''' is raised once.
    ''' </summary>
    Protected Overrides Sub OnPaddingChanged(e As System.EventArgs)
        If _Intern Then Exit Sub
        Padding = MyBase.Padding
        MyBase.OnPaddingChanged(e)
    End Sub

    ''' <summary>
    ''' Selects a 1-pixel shadow copy drawn under the title: UpperLeft draws a dark copy up and to
    ''' the left, LowerRight a light copy down and to the right, and None draws no shadow.
    ''' </summary>
    Enum Text3DDirection
        None
        UpperLeft
        LowerRight
    End Enum
    Private _Text3D As Text3DDirection
    <DefaultValue(GetType(Boolean), "True")>
    <Category("Appearance")>
    <Description("Schriftanzeigetyp")>
    Public Property Text3D() As Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(ByVal value As Text3DDirection)
            _Text3D = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' When True, a click anywhere on the header toggles the state. When False, only the square of
    ''' header height at the left, where the icon sits, toggles it.
    ''' </summary>
    Private _ToggleFullRowClick As Boolean
    <Category("Behavior")>
    <Description("Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten.")>
    <DefaultValue(GetType(Boolean), "True")>
    Public Overridable Property ToggleFullRowClick As Boolean
        Get
            Return _ToggleFullRowClick
        End Get

        Set(ByVal value As Boolean)
            _ToggleFullRowClick = value
        End Set
    End Property

    ''' <summary>
    ''' Enables the pressed and hover header styles and the hover text rendering in OnPaint.
    ''' </summary>
    Private _HotTracking As Boolean
    <Description("Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird.")>
    <DefaultValue(GetType(Boolean), "True")>
    <Category("Behavior")>
    Public Overridable Property HotTracking As Boolean
        Get
            Return _HotTracking
        End Get

        Set(ByVal value As Boolean)
            _HotTracking = value
        End Set
    End Property

#End Region

#Region "Collapse und Expand"
    Protected Overridable Sub OnBeforeCollapse()
        RaiseEvent BeforeCollapse(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' After collapsing, the parent can hand the freed height to other groups. This is skipped
    ''' while _DoInitNow is set, so loading or resetting does not rearrange the container.
    ''' </summary>
    Protected Overridable Sub OnAfterCollapse()
        If _Parent IsNot Nothing AndAlso Not _DoInitNow Then
            _Parent.ManageGroupsFreeSpace(Me)
        End If
        RaiseEvent AfterCollapse(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Runs before the height grows, so the parent can shrink other groups to make space first.
    ''' </summary>
    Protected Overridable Sub OnBeforeExpand()
        If _Parent IsNot Nothing AndAlso Not _DoInitNow Then
            _Parent.ManageGroupsMakeFreeSpace(Me)
        End If
        RaiseEvent BeforeExpand(Me, New EventArgs)
    End Sub
    Protected Overridable Sub OnAfterExpand()
        If _Parent IsNot Nothing AndAlso Not _DoInitNow Then
            _Parent.ManageGroupsFreeSpace(Me)
        End If
        RaiseEvent AfterExpand(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Lets outside code trigger the same free-space redistribution that the collapse and expand
    ''' hooks use.
    ''' </summary>
    Public Sub Manage()
        If _Parent IsNot Nothing AndAlso Not _DoInitNow Then
            _Parent.ManageGroupsFreeSpace(Me)
        End If
    End Sub

    ''' <summary>
    ''' Shadows the base Size. While collapsed it reports the expanded height: a control collapsed
    ''' to 200x20 with 150 remembered returns 200x150.
    ''' </summary>
    Public Overloads Property Size As Size
        Get
            If _Collapsed Then
                Return New Size(Width, _NormalHeight)
            Else
                Return MyBase.Size
            End If
        End Get
        Set(value As Size)
            ' The height is always recorded. While collapsed, only the width is applied, so the
            ' control stays at header height until it expands.
            _NormalHeight = value.Height
            If _Collapsed Then
                Width = value.Width
            Else
                MyBase.Size = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Caches the typed parent whenever the parent changes. Moving the control out of a
    ''' TableLayoutPanel4Groups clears the reference.
    ''' </summary>
    Protected Overrides Sub OnParentChanged(e As System.EventArgs)
        If TypeOf Me.Parent Is TableLayoutPanel4Groups Then
            _Parent = DirectCast(Me.Parent, TableLayoutPanel4Groups)
        Else
            _Parent = Nothing
        End If
        MyBase.OnParentChanged(e)
    End Sub
#End Region

#Region "Paint-Ereignis"
    ''' <summary>
    ''' The frame is drawn only while expanded, below the header. It is inset by half the border
    ''' width because the pen is centred on the line. Border 3, header 20 and client 200x100 give a
    ''' frame rectangle of X 1, Y 21, W 197, H 77.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        With e.Graphics
            If Not _Collapsed Then
                Dim bmpBorderRect As Rectangle = ClientRectangle
                bmpBorderRect.X += _BorderWidth >> 1
                bmpBorderRect.Y += _HeaderHeight + (_BorderWidth >> 1)
                bmpBorderRect.Width -= _BorderWidth
                bmpBorderRect.Height -= _HeaderHeight + _BorderWidth
                Using pen As New Pen(_BorderColor, _BorderWidth)
                    .DrawRectangle(pen, bmpBorderRect)
                End Using
            End If
            ' The header strip spans the full client width and _HeaderHeight pixels in height.
            Dim bmpRect As Rectangle = ClientRectangle
            bmpRect.Height = _HeaderHeight

            '-- Header
            Select Case RenraRia.Skin.Skin.SkinStyle
                ' A SkinStyle value of 1 uses DrawWin8Bar, and every other value uses
                ' DrawVistaBar. Both branches pick the same bar type.
                Case 1
                    ' Select Case True takes the first matching case: pressed beats hover, which
                    ' beats the normal bar tinted with _BorderColor. With HotTracking off, the
                    ' normal bar is always drawn.
                    Dim bMesoOpt As Boolean = True
                    Select Case bMesoOpt
                        Case (_HotTracking AndAlso _MouseDown)
                            Routinen.Graphics.DrawWin8Bar(bmpRect, e.Graphics, Routinen.Graphics.BarType.Pressed, Nothing)
                        Case (_HotTracking AndAlso _MouseIn)
                            Routinen.Graphics.DrawWin8Bar(bmpRect, e.Graphics, Routinen.Graphics.BarType.Hover, Nothing)
                        Case Else
                            Routinen.Graphics.DrawWin8Bar(bmpRect, e.Graphics, Routinen.Graphics.BarType.UserDefined, _BorderColor)
                    End Select
                Case Else
                    Dim bMesoOpt As Boolean = True
                    Select Case bMesoOpt
                        Case _HotTracking AndAlso _MouseDown
                            Routinen.Graphics.DrawVistaBar(bmpRect, e.Graphics, Routinen.Graphics.BarType.Pressed, Nothing)
                        Case _HotTracking AndAlso _MouseIn
                            Routinen.Graphics.DrawVistaBar(bmpRect, e.Graphics, Routinen.Graphics.BarType.Hover, Nothing)
                        Case Else
                            Routinen.Graphics.DrawVistaBar(bmpRect, e.Graphics, Routinen.Graphics.BarType.UserDefined, _BorderColor)
                    End Select
            End Select

            ' Centres the 9-pixel icon vertically and uses the same gap from the left. A 20-pixel
            ' header gives (20-9)>>1 = 5, so the icon is drawn at (5,5).
            Dim iGap As Integer = (_HeaderHeight - 9) >> 1
            If _Collapsed Then
                .DrawImage(_ListPlus, iGap, iGap, 9, 9)
            Else
                .DrawImage(_ListMinus, iGap, iGap, 9, 9)
            End If

            ' The title starts after the icon plus a gap on each side of it. With a gap of 5 that
            ' is 19 pixels, and the text rectangle narrows by the same amount.
            Dim iTxtOffset As Integer = iGap + iGap + 9
            bmpRect.X += iTxtOffset
            bmpRect.Width -= iTxtOffset
            ' A TextContrast of 12 is the top of the GDI+ range of 0 to 12.
            .TextContrast = 12
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Using brush As New SolidBrush(_HeaderTextColor)
                Using SF As New StringFormat()
                    SF.Alignment = _Alignment
                    SF.FormatFlags = StringFormatFlags.NoWrap
                    SF.LineAlignment = StringAlignment.Center
                    SF.Trimming = StringTrimming.EllipsisCharacter
                    ' On hover, a light shadow is drawn 1 pixel down-right and the title itself
                    ' uses the system ControlText brush instead of HeaderTextColor. Text3D is
                    ' ignored in this case.
                    If _HotTracking AndAlso _MouseIn Then
                        bmpRect.Offset(1, 1)
                        .DrawString(Text, Font, Routinen.Graphics.PenWhiteTransparent.Brush, bmpRect, SF)
                        bmpRect.Offset(-1, -1)
                        .DrawString(Text, Font, SystemBrushes.ControlText, bmpRect, SF)
                    Else
                        ' Draws the shadow copy first and then the main text at the original
                        ' position on top of it.
                        Select Case _Text3D
                            Case Text3DDirection.UpperLeft
                                bmpRect.Offset(-1, -1)
                                .DrawString(Text, Font, Routinen.Graphics.PenBlackTransparent.Brush, bmpRect, SF)
                                bmpRect.Offset(1, 1)
                            Case Text3DDirection.LowerRight
                                bmpRect.Offset(1, 1)
                                .DrawString(Text, Font, Routinen.Graphics.PenWhiteTransparent.Brush, bmpRect, SF)
                                bmpRect.Offset(-1, -1)
                        End Select
                        .DrawString(Text, Font, brush, bmpRect, SF)
                    End If
                End Using
            End Using
        End With
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        'Dummy, damit Zustände auch neu gezeichnet werden
        Invalidate_And_Update()
        MyBase.OnEnabledChanged(e)
    End Sub
#End Region

#Region "MouseMove- und KeyHandlings"
    ''' <summary>
    ''' Pointer-over-header and pressed flags. OnPaint reads them to choose the hover or pressed
    ''' header style.
    ''' </summary>
    Private _MouseIn As Boolean
    Private _MouseDown As Boolean
    Private Shared ReadOnly MousePosEmpty As Point
    Private _MouseDownPos As Point
    ''' <summary>
    ''' Set by OnMouseDown when a left press lands on a resize strip, and cleared in OnMouseUp.
    ''' While it is set, OnMouseMove resizes the control instead of updating the cursor.
    ''' </summary>
    Private _MouseResize As Boolean

    ''' <summary>
    ''' Shift+Space toggles the state, but only while this control has keyboard focus.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        Select Case e.KeyData
            Case Keys.Shift + Keys.Space
                Collapsed = Not _Collapsed
                e.Handled = True
        End Select
        MyBase.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' Handles three jobs in order: starting a drag, header hover and cursor updates, then edge
    ''' resizing.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As System.Windows.Forms.MouseEventArgs)
        ' A drag starts only once the pointer leaves the small box armed in OnMouseDown. The box
        ' is cleared first, so later move messages do not enter this block again.
        If _dragBoxFromMouseDown <> Rectangle.Empty AndAlso
            _dragBoxFromMouseDown.Contains(e.X, e.Y) = False Then
            _dragBoxFromMouseDown = Rectangle.Empty

            'Proceed with the drag and drop.
            Dim data As New DataObject(Sessionvariables.DataFormatWPGroupControl, Me)

            ' The hover and pressed flags are cleared and the control repainted, so the snapshot
            ' shows the header in its normal state. The flags are set again afterwards.
            Using bmp As New Bitmap(Width, Height, Imaging.PixelFormat.Format24bppRgb)
                _MouseDown = False
                _MouseIn = False
                Update()
                DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
                _MouseDown = True
                _MouseIn = True

                _DragForm = New Form With {.BackgroundImage = bmp}
                If Not _DragForm.BackgroundImage.Size.IsEmpty Then
                    With _DragForm
                        .BackgroundImageLayout = ImageLayout.None
                        .FormBorderStyle = Windows.Forms.FormBorderStyle.None
                        .Size = .BackgroundImage.Size
                        If bmp.Height < 50 Then
                            .Region = New Region(New Rectangle(Point.Empty, bmp.Size))
                        End If
                        .Opacity = 0.85
                        .TopMost = True
                        .StartPosition = FormStartPosition.Manual
                        Dim p As Point = PointToScreen(e.Location)
                        ' Places the preview half a cursor size down and to the right of the
                        ' pointer. OnQueryContinueDrag repeats the same offset while the drag
                        ' runs.
                        .Location = New Point(p.X + (Cursor.Size.Width >> 1), p.Y + (Cursor.Size.Height >> 1))
                    End With
                    ' Showing the preview form activates it, so the owning form is activated again
                    ' afterwards to keep focus.
                    With FindForm()
                        Try
                            .SuspendLayout()
                            _DragForm.Show()
                        Finally
                            .Activate()
                            .ResumeLayout()
                        End Try
                    End With
                End If
                ' The shared flag is raised only for the duration of DoDragDrop. That call blocks
                ' until the drop or cancel, after which the flag is reset.
                TableLayoutPanel4Groups.OpenDropArea = True
                Dim dropEffect As DragDropEffects = DoDragDrop(data, DragDropEffects.Move)
                TableLayoutPanel4Groups.OpenDropArea = False
                ' The preview form is dropped here. The bitmap it displayed is disposed when the
                ' Using block ends.
                _DragForm.BackgroundImage = Nothing
                _DragForm.Dispose()
                _DragForm = Nothing
            End Using
            ' Repaints the control and skips the hover and resize handling for this move.
            Refresh()
            Exit Sub
        End If

        '-- Mauszeiger verändern und Hover-Annimationen behandeln
        Dim rect As Rectangle = ClientRectangle
        rect.Height = _HeaderHeight

        If rect.Contains(e.Location) Then
            ' When full-row click is off, the hot zone narrows to the left square, for example
            ' 20x20. Hover highlighting still uses the whole header; only the hand cursor is
            ' limited.
            If _ToggleFullRowClick = False Then
                rect.Width = rect.Height
            End If

            If rect.Contains(e.Location) Then
                If Not Cursor.Equals(Cursors.Hand) Then Cursor = Cursors.Hand
            Else
                If Not Cursor.Equals(Cursors.Default) Then Cursor = Cursors.Default
            End If

            '-- Header Hover
            If Not _MouseIn Then
                _MouseIn = True
                Invalidate_And_Update()
            End If
            ' The pressed look is shown only while the left button is held during a move inside
            ' the header.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Not _MouseDown Then
                    _MouseDown = True
                    Invalidate_And_Update()
                End If
            End If
        Else
            If _MouseIn Then
                _MouseIn = False
                Invalidate_And_Update()
            End If
            If _MouseDown Then
                _MouseDown = False
                Invalidate_And_Update()
            End If
            ' Only a Hand cursor is reset here, so resize cursors set in the block below remain in
            ' place.
            If Cursor.Equals(Cursors.Hand) Then Cursor = Cursors.Default
        End If

        ' Resizing is handled after hover, so an edge cursor chosen here overrides the hand or
        ' default cursor set above.
        Select Case _Sizeable
            Case eSizeable.None
            Case Else
                ' During a resize, the new size is the pointer's screen position minus the
                ' control's screen origin. Widths clamp at 40 and heights at _HeaderHeight. For
                ' example, an origin x of 100 with the pointer at 130 gives 30, which is raised to
                ' 40.
                If _MouseResize Then
                    Try
                        SuspendLayout()
                        Dim p1 As Point = Parent.PointToScreen(Location)
                        Dim p2 As Point = PointToScreen(e.Location)
                        ' The cursor set when the press started decides which dimension changes.
                        ' Height is never changed while the control is collapsed.
                        Select Case True
                            Case Cursor.Equals(Cursors.SizeNWSE)
                                Dim dNewValue As Integer = p2.X - p1.X
                                If dNewValue < 40 Then
                                    dNewValue = 40
                                End If
                                If dNewValue <> Width Then
                                    Width = dNewValue
                                End If

                                If _Collapsed Then Exit Select
                                dNewValue = p2.Y - p1.Y
                                If dNewValue < _HeaderHeight Then
                                    dNewValue = _HeaderHeight
                                End If
                                If dNewValue <> Height Then
                                    Height = dNewValue
                                End If

                            Case Cursor.Equals(Cursors.SizeWE)
                                Dim dNewValue As Integer = p2.X - p1.X
                                If dNewValue < 40 Then
                                    dNewValue = 40
                                End If
                                If dNewValue <> Width Then
                                    Width = dNewValue
                                End If

                            Case Cursor.Equals(Cursors.SizeNS)
                                If _Collapsed Then Exit Select
                                Dim dNewValue As Integer = p2.Y - p1.Y
                                If dNewValue < _HeaderHeight Then
                                    dNewValue = _HeaderHeight
                                End If
                                If dNewValue <> Height Then
                                    Height = dNewValue
                                End If
                        End Select
                    Finally
                        ResumeLayout()
                    End Try
                Else
                    ' Without an active resize, the cursor is set for the edge strip: corner
                    ' first, then right edge, then bottom. With a width of 200 and a strip of 4, X
                    ' values of 197 to 199 count as the right edge. The corner and bottom are
                    ' ignored while collapsed.
                    Select Case True
                        Case _Sizeable = eSizeable.All AndAlso
                             e.X > ClientSize.Width - _ActionSize AndAlso
                             e.Y > ClientSize.Height - _ActionSize AndAlso
                             Not _Collapsed
                            If Not Cursor.Equals(Cursors.SizeNWSE) Then
                                Cursor = Cursors.SizeNWSE
                            End If
                        Case (_Sizeable = eSizeable.All OrElse _Sizeable = eSizeable.Horizontal) AndAlso
                             e.X > ClientSize.Width - _ActionSize
                            If Not Cursor.Equals(Cursors.SizeWE) Then
                                Cursor = Cursors.SizeWE
                            End If
                        Case (_Sizeable = eSizeable.All OrElse _Sizeable = eSizeable.Vertical) AndAlso
                             e.Y > ClientSize.Height - _ActionSize AndAlso
                             Not _Collapsed
                            If Not Cursor.Equals(Cursors.SizeNS) Then
                                Cursor = Cursors.SizeNS
                            End If
                        Case Else
                            ' A Hand cursor from header hover is kept. Any other cursor reverts to
                            ' Default.
                            If Not Cursor.Equals(Cursors.Default) AndAlso
                               Not Cursor.Equals(Cursors.Hand) Then
                                Cursor = Cursors.Default
                            End If
                    End Select
                End If
        End Select
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Clears both flags together and restores the default cursor, including any resize cursor.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        If _MouseIn Then
            _MouseIn = False
            _MouseDown = False
            Invalidate_And_Update()
        End If
        If Not Cursor.Equals(Cursors.Default) Then
            Cursor = Cursors.Default
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Invalidates only the header strip and paints it synchronously. The frame below the header is
    ''' not redrawn by this call.
    ''' </summary>
    Private Sub Invalidate_And_Update()
        Dim bmpRect As Rectangle = ClientRectangle
        bmpRect.Height = _HeaderHeight
        Invalidate(bmpRect)
        Update()
    End Sub

    ''' <summary>
    ''' Clearing the drag box here means a small move after the release cannot start a drag.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        _dragBoxFromMouseDown = Rectangle.Empty

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                _MouseDown = False
                Dim rect As Rectangle = ClientRectangle
                rect.Height = _HeaderHeight
                If _ToggleFullRowClick = False Then
                    rect.Width = _HeaderHeight
                End If
                ' The toggle happens on release of the left button, using the same click zone rule
                ' as the hand cursor.
                If rect.Contains(e.Location) Then
                    Collapsed = Not _Collapsed
                End If
                Invalidate_And_Update()
        End Select

        If _MouseResize Then
            _MouseResize = False
        End If
        MyBase.OnMouseUp(e)
    End Sub

    ''' <summary>
    ''' Exists only while DoDragDrop runs in OnMouseMove, and is disposed and set to Nothing right
    ''' after it returns.
    ''' </summary>
    Protected WithEvents _DragForm As Form
    ''' <summary>
    ''' Called repeatedly during DoDragDrop. Each call moves the preview to follow the pointer with
    ''' the same offset used when it was shown.
    ''' </summary>
    Protected Overrides Sub OnQueryContinueDrag(ByVal e As System.Windows.Forms.QueryContinueDragEventArgs)
        If _DragForm IsNot Nothing Then
            Dim p As Point = Control.MousePosition
            _DragForm.Location = New Point(p.X + (Cursor.Size.Width >> 1), p.Y + (Cursor.Size.Height >> 1))
        End If
        MyBase.OnQueryContinueDrag(e)
    End Sub

    ''' <summary>
    ''' Returns an empty rectangle for presses below the header. Otherwise it returns a box of the
    ''' system drag size centred on the press: with a drag size of 4x4 and a press at (50,10), the
    ''' box is (48,8,4,4).
    ''' </summary>
    Private Function GetDragBoxFromMouseDown(e As MouseEventArgs) As Rectangle
        If e.Y > _HeaderHeight Then Return Rectangle.Empty
        Dim dragSize As Size = SystemInformation.DragSize
        Dim p = New Point(e.X - (dragSize.Width >> 1), e.Y - (dragSize.Height >> 1))
        Return New Rectangle(p, dragSize)
    End Function
    Private _lMouseDown As Integer
    Private _dragBoxFromMouseDown As Rectangle ' size of the drop region
    ''' <summary>
    ''' A drag is armed only when the cursor is Default or Hand, which excludes presses on a resize
    ''' strip, and only when a TableLayoutPanel4Groups parent allows drag and drop.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                If Cursor.Equals(Cursors.Default) OrElse
                   Cursor.Equals(Cursors.Hand) Then
                    If TryCast(Me.Parent, TableLayoutPanel4Groups) IsNot Nothing AndAlso
                       DirectCast(Me.Parent, TableLayoutPanel4Groups).CanDragDrop Then
                        _lMouseDown = 1
                        '-- Prepare for drag-n-drop
                        _dragBoxFromMouseDown = GetDragBoxFromMouseDown(e)
                    End If
                End If
                '-- Mauszeiger verändern und Hover-Annimationen behandeln
                If e.Y < _HeaderHeight Then
                    ' A press inside the header shows the pressed look immediately, without
                    ' waiting for a mouse move.
                    _MouseIn = True
                    _MouseDown = True
                End If
        End Select
        ' Repaints the header after every button press.
        Invalidate_And_Update()

        ' Uses the same edge tests as OnMouseMove. Only the left button starts a resize; other
        ' buttons just set the cursor.
        Select Case _Sizeable
            Case eSizeable.None
            Case Else
                Select Case True
                    Case _Sizeable = eSizeable.All AndAlso
                         e.X > ClientSize.Width - _ActionSize AndAlso
                         e.Y > ClientSize.Height - _ActionSize AndAlso
                         Not _Collapsed
                        If Not Cursor.Equals(Cursors.SizeNWSE) Then Cursor = Cursors.SizeNWSE
                        Select Case e.Button
                            Case Windows.Forms.MouseButtons.Left
                                _MouseResize = True
                        End Select

                    Case (_Sizeable = eSizeable.All OrElse _Sizeable = eSizeable.Horizontal) AndAlso
                         e.X > ClientSize.Width - _ActionSize
                        If Not Cursor.Equals(Cursors.SizeWE) Then Cursor = Cursors.SizeWE
                        Select Case e.Button
                            Case Windows.Forms.MouseButtons.Left
                                _MouseResize = True
                        End Select

                    Case (_Sizeable = eSizeable.All OrElse _Sizeable = eSizeable.Vertical) AndAlso
                         e.Y > ClientSize.Height - _ActionSize AndAlso
                         Not _Collapsed
                        If Not Cursor.Equals(Cursors.SizeNS) Then Cursor = Cursors.SizeNS
                        Select Case e.Button
                            Case Windows.Forms.MouseButtons.Left
                                _MouseResize = True
                        End Select

                    Case Else
                        If Not Cursor.Equals(DefaultCursor) Then
                            Cursor = Cursors.Default
                        End If
                End Select
                Select Case e.Button
                    Case Windows.Forms.MouseButtons.Left
                        Select Case _MouseResize
                            Case True
                                _MouseDownPos = PointToScreen(e.Location)
                        End Select
                End Select
        End Select
        MyBase.OnMouseDown(e)
    End Sub

#End Region

#Region "Initialization, Persistens, Serialization"

    ''' <summary>
    ''' Snapshot taken by InitDefaults. It supplies fallback values for LoadProperties and targets
    ''' for ResetProperties, and holds type defaults until InitDefaults runs.
    ''' </summary>
    Private _InitSize As Size
    Private _InitBorderWidth As Integer
    Private _InitHeaderHeight As Integer
    Private _InitBorderColor As Color
    Private _InitHeaderTextColor As Color
    Private _InitCollapsed As Boolean
    Private _InitHotTracking As Boolean
    Private _InitToggleFullRowClick As Boolean
    ' Schlüsselnamen, wie SaveProperties sie schreibt
    Private Const Ini_Width As String = "Width", Ini_Height As String = "Height", Ini_BorderWidth As String = "BorderWidth"
    ''' <summary>
    ''' A key is the control's Name followed by one of these strings, so a control named grpFilter
    ''' stores its width under grpFilterWidth.
    ''' </summary>
    Private Const Ini_HeaderHeight As String = "HeaderHeight", Ini_BorderColor As String = "BorderColor", Ini_HeaderTextColor As String = "HeaderTextColor"
    Private Const Ini_Collapsed As String = "Collapsed", Ini_ToggleFullRowClick As String = "ToggleFullRowClick", Ini_HotTracking As String = "HotTracking"
    ''' <summary>
    ''' Must run before LoadProperties or ResetProperties. Size here is the shadowing property, so a
    ''' collapsed control records its expanded height.
    ''' </summary>
    Public Overloads Sub InitDefaults() Implements RenraRia.Initialization.Initable.InitDefaults
        _InitSize = Size
        _InitBorderWidth = _BorderWidth
        _InitHeaderHeight = _HeaderHeight
        _InitBorderColor = _BorderColor
        _InitHeaderTextColor = _HeaderTextColor
        _InitCollapsed = _Collapsed
        _InitToggleFullRowClick = _ToggleFullRowClick
        _InitHotTracking = _HotTracking
    End Sub

    ''' <summary>
    ''' Set during loading and resetting so the collapse and expand hooks do not call the parent.
    ''' </summary>
    Private _DoInitNow As Boolean
    Public Property DoInitNow() As Boolean
        Get
            Return _DoInitNow
        End Get
        Set(ByVal value As Boolean)
            _DoInitNow = value
        End Set
    End Property
    ''' <summary>
    ''' Collapsed is applied first, then header and border, then size, so the height step already
    ''' knows the final state. Colours are looked up by name with Color.FromName.
    ''' </summary>
    Public Overloads Sub LoadProperties(ByVal inifile As INI.Section) Implements RenraRia.Initialization.Initable.LoadProperties
        Try
            _DoInitNow = True
            SuspendLayout()
            Collapsed = inifile.KeyExt(Name & Ini_Collapsed, _InitCollapsed)
            HeaderHeight = inifile.KeyExt(Name & Ini_HeaderHeight, _InitHeaderHeight)
            BorderWidth = inifile.KeyExt(Name & Ini_BorderWidth, _InitBorderWidth)
            Width = inifile.KeyExt(Name & Ini_Width, _InitSize.Width)
            If _Collapsed Then
                ' Height here is the plain control height, so a collapsed control is set to header
                ' height directly while its stored expanded height goes into _NormalHeight.
                Height = _HeaderHeight
                _NormalHeight = inifile.KeyExt(Name & Ini_Height, _InitSize.Height)
            Else
                Height = inifile.KeyExt(Name & Ini_Height, _InitSize.Height)
            End If
            BorderColor = Color.FromName(inifile.KeyExt(Name & Ini_BorderColor, _BorderColor.Name))
            HeaderTextColor = Color.FromName(inifile.KeyExt(Name & Ini_HeaderTextColor, _HeaderTextColor.Name))
            ' These two flags are assigned to fields directly, without a repaint.
            _ToggleFullRowClick = inifile.KeyExt(Name & Ini_ToggleFullRowClick, _InitToggleFullRowClick)
            _HotTracking = inifile.KeyExt(Name & Ini_HotTracking, _InitHotTracking)
        Finally
            ' Runs even if reading fails, so layout is resumed and the parent hooks are enabled
            ' again.
            ResumeLayout()
            _DoInitNow = False
        End Try
    End Sub

    Private ReadOnly Property InitableName As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Size is set first through the shadowing property, so _NormalHeight holds the initial height.
    ''' Collapsed comes last: a collapsed control reset to expanded then grows to that initial
    ''' height.
    ''' </summary>
    Public Overloads Sub ResetProperties() Implements RenraRia.Initialization.Initable.ResetProperties
        Try
            _DoInitNow = True
            SuspendLayout()
            Size = _InitSize
            BorderColor = _InitBorderColor
            HeaderTextColor = _InitHeaderTextColor
            BorderWidth = _InitBorderWidth
            HeaderHeight = _InitHeaderHeight
            Collapsed = _InitCollapsed
            _HotTracking = _InitHotTracking
            _ToggleFullRowClick = _InitToggleFullRowClick
        Finally
            ResumeLayout()
            _DoInitNow = False
        End Try
    End Sub

    ''' <summary>
    ''' While collapsed, the remembered height is written, so the expanded height is persisted. A
    ''' group collapsed to 20 with 150 remembered saves 150.
    ''' </summary>
    Public Overloads Sub SaveProperties(ByVal inifile As INI.Section) Implements RenraRia.Initialization.Initable.SaveProperties
        inifile.Key(Name & "Width") = Size.Width
        If _Collapsed Then
            inifile.Key(Name & "Height") = _NormalHeight
        Else
            inifile.Key(Name & "Height") = Size.Height
        End If
        inifile.Key(Name & "BorderWidth") = _BorderWidth
        inifile.Key(Name & "HeaderHeight") = _HeaderHeight
        inifile.Key(Name & "BorderColor") = _BorderColor.Name
        inifile.Key(Name & "HeaderTextColor") = _HeaderTextColor.Name
        inifile.Key(Name & "Collapsed") = _Collapsed
        inifile.Key(Name & "ToggleFullRowClick") = _ToggleFullRowClick
        inifile.Key(Name & "HotTracking") = _HotTracking
    End Sub

    ''' <summary>
    ''' Reports the runtime type, so a derived class reports itself.
    ''' </summary>
    Public ReadOnly Property SourceType As Type Implements RenraRia.Initialization.Initable.SourceType
        Get
            Return [GetType]()
        End Get
    End Property

    ''' <summary>
    ''' Stored only for the Initable interface. It is separate from DoInitNow, which suppresses the
    ''' parent calls.
    ''' </summary>
    Private _DoInit As Boolean
    Public Property DoInit As Boolean Implements RenraRia.Initialization.Initable.DoInit
        Get
            Return _DoInit
        End Get
        Set(value As Boolean)
            _DoInit = value
        End Set
    End Property

#End Region

End Class

' Werte, die für die ganze Sitzung gelten: das Drag&Drop-Format einer Gruppe, das TableLayoutPanel4Groups annimmt
Public Module Sessionvariables
    ''' <summary>
    ''' Format name under which OnMouseMove wraps the control in its DataObject. A drop target has
    ''' to ask for this same name to get the control back.
    ''' </summary>
    Public Const DataFormatWPGroupControl As String = "WindowsForms10PersistentObject"
End Module
