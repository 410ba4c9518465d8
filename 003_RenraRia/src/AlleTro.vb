' A tab control that paints its own tab headers, plus a tab page type that carries per-tab
' colours, brushes, font, image and text style. When OnDrawItem runs for a tab, it picks a
' background routine and a text brush from that tab's state. If the page is a WPTabPage its own
' settings are used; otherwise the control's standard colours are used. Mouse moves track which
' tab is under the pointer in _HoverIndex and repaint only the affected tab rectangles. Disabled
' pages are drawn grey and refused as a selection target.
Imports System.ComponentModel
Imports System.Drawing
Imports RenraRia.Dialog.Routinen.Drawing.Button
Imports RenraRia.Dialog.Routinen.Graphics


''' <summary>
''' Tab control whose header painting depends on hover, selection and enabled state, with all text
''' drawn through one shared DrawImageTextContainer.
''' </summary>
<DebuggerStepThrough()>
<DisplayName("AlleTro")>
<ToolboxBitmapAttribute("D:\Benutzer\Dokumente\Visual Studio 2010\Projects\Controls\Controls\AlleTro.png")>
<Description("AlleTro")>
Public Class AlleTro
    Inherits TabControl
    ''' <summary>
    ''' Index of the tab under the mouse, or -1 when none; OnDrawItem compares it with e.Index to
    ''' choose the hover look.
    ''' </summary>
    Private _HoverIndex As Integer = -1
    ''' <summary>
    ''' Shared text and image renderer for every tab; OnDrawItem, Text3D and the ContentDrawing
    ''' getter re-create it whenever it is Nothing.
    ''' </summary>
    Private WithEvents _ContentDrawing As DrawImageTextContainer = New DrawImageTextContainer
    Private _Text3D As Text3DDirection = Text3DDirection.LowerRight
    Protected _TabForeColorStandard As Color = SystemColors.WindowText
    Protected _TabForeColorStandardSelected As Color = Color.Black
    ''' <summary>
    ''' Brushes kept in step with the two fore colours so drawing can pass a ready brush; only the
    ''' property setters replace them.
    ''' </summary>
    Protected _BrushTabForeColorStandard As Brush = New SolidBrush(SystemColors.WindowText)
    Protected _BrushTabForeColorStandardSelected As Brush = New SolidBrush(Color.Black)
    Private _TabColorStandard As Color = SystemColors.Control
    Private _TabColorStandardSelected As Color = Color.Gold
    Public Sub New()
        If _ContentDrawing Is Nothing Then _ContentDrawing = New DrawImageTextContainer
    End Sub
    ''' <summary>
    ''' Setting Nothing is ignored, so the getter and OnDrawItem keep working with the previous
    ''' container.
    ''' </summary>
    <DisplayName("DrawImageTextContainer")>
    <Category("Appearance")>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    <Description("Attribute für TabReiter")>
    Public Property ContentDrawing As DrawImageTextContainer
        Get
            If _ContentDrawing Is Nothing Then _ContentDrawing = New DrawImageTextContainer
            Return _ContentDrawing
        End Get
        Set(ByVal value As DrawImageTextContainer)
            With Me
                If value IsNot Nothing Then ._ContentDrawing = value
            End With
        End Set
    End Property
    ''' <summary>
    ''' Stored locally and also pushed into the container, then the control repaints so the new text
    ''' style shows at once.
    ''' </summary>
    <DefaultValue(GetType(ColorButton.Text3DDirection), "LowerRight")>
    <Category("Appearance")>
    <Description("Schriftanzeigetyp")>
    Public Property Text3D As Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(value As Text3DDirection)
            _Text3D = value
            If _ContentDrawing Is Nothing Then _ContentDrawing = New DrawImageTextContainer
            _ContentDrawing.Text3D = value
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Background for plain TabPage tabs that are neither selected nor hovered; it has no Refresh,
    ''' so a change shows on the next repaint.
    ''' </summary>
    <Category("Appearance")>
    <Description("Standardhintergrundfarbe des TabReiters")>
    <DefaultValue(GetType(Color), "Control")>
    Public Property TabColorStandard As Color
        Get
            Return _TabColorStandard
        End Get
        Set(value As Color)
            _TabColorStandard = value
        End Set
    End Property
    <Description("StandardHintergrundfarbe des aktiven TabReiters")>
    <DefaultValue(GetType(Color), "Gold")>
    <Category("Appearance")>
    Public Property TabColorStandardSelected As Color
        Get
            Return _TabColorStandardSelected
        End Get
        Set(value As Color)
            _TabColorStandardSelected = value
        End Set
    End Property
    <DefaultValue(GetType(Color), "WindowText")>
    <Category("Appearance")>
    <Description("Standardvordergrundfarbe des TabReiters")>
    Public Property TabForeColorStandard As Color
        Get
            Return _TabForeColorStandard
        End Get
        Set(value As Color)
            ' A new SolidBrush is built here because OnDrawItem draws plain tabs with the brush,
            ' not the Color.
            _TabForeColorStandard = value
            _BrushTabForeColorStandard = New SolidBrush(value)
        End Set
    End Property
    <Description("Standardvordergrundfarbe des aktiven TabReiters")>
    <Category("Appearance")>
    <DefaultValue(GetType(Color), "Black")>
    Public Property TabForeColorStandardSelected As Color
        Get
            Return _TabForeColorStandardSelected
        End Get
        Set(value As Color)
            _TabForeColorStandardSelected = value
            _BrushTabForeColorStandardSelected = New SolidBrush(value)
        End Set
    End Property
    ''' <summary>
    ''' Paints one tab header. It first adjusts the bounds, then runs a Select Case True on
    ''' priority: disabled, then hovered, then unselected, then selected. A disabled tab under the
    ''' mouse is therefore still grey, and the selected tab under the mouse gets the hover look.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        Try
            With Me
                Try
                    If ._ContentDrawing Is Nothing Then ._ContentDrawing = New DrawImageTextContainer
                    Dim rectTabItem As Rectangle = e.Bounds
                    ' Unselected tabs grow by one pixel toward the page side; with Top alignment,
                    ' bounds of Y=2, Height=20 become Y=3, Height=21.
                    If (e.State And DrawItemState.Selected) = 0 Then
                        Select Case .Alignment
                            Case TabAlignment.Top
                                rectTabItem.Y += 1
                                rectTabItem.Height += 1
                            Case TabAlignment.Bottom
                                rectTabItem.Y -= 1
                                rectTabItem.Height += 1
                            Case TabAlignment.Left
                                rectTabItem.Width += 1
                            Case TabAlignment.Right
                                rectTabItem.X -= 1
                                rectTabItem.Width += 1
                        End Select
                    End If
                    ' WPTabPage supplies its own colours, brushes, font, image and 3D direction;
                    ' other pages fall back to the control's standard fields.
                    If TypeOf .TabPages(e.Index) Is WPTabPage Then
                        ' **** Ist WPTabPage **** !!!
                        Dim tpTab As WPTabPage = .TabPages(e.Index)
                        ' The measured size is not used by the drawing calls below.
                        Dim szfStringSize As SizeF = e.Graphics.MeasureString(tpTab.Text, tpTab.TabFont)
                        ' The first true case wins, so the order of these cases sets the priority
                        ' of the tab states.
                        Select Case True
                            Case Not tpTab.Enabled
                                ' **** Reiter nicht aktiviert => graue Schrift **** !!!
                                With e
                                    .Graphics.FillRectangle(SystemBrushes.Control, rectTabItem)
                                    ' Disabled tabs get a flat control-coloured fill and grey
                                    ' text, and the last argument disables the 3D effect.
                                    _ContentDrawing.DrawImageText(tpTab.Text, .Graphics, rectTabItem, SystemBrushes.GrayText,
                                                                 tpTab.Image, False, tpTab.TabFont, Text3DDirection.Unknown)
                                End With
                            ' The hover style is fixed (light sky blue glass, black text,
                            ' lower-right 3D) and ignores the page's own colours.
                            Case ._HoverIndex = e.Index ' Mouse Over
                                DrawGlassBarLight(rectTabItem, Color.LightSkyBlue, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, Brushes.Black, tpTab.Image, True, tpTab.TabFont, Text3DDirection.LowerRight)
                            ' Unselected WPTabPage tabs use the page's TabColor, fore brush and
                            ' Text3D; the selected case below uses the Selected variants.
                            Case e.Index <> .SelectedIndex ' ist nicht selektierter Reiter
                                DrawBarOS(rectTabItem, tpTab.TabColor, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, tpTab.BrushTabForeColor, tpTab.Image, True, tpTab.TabFont, tpTab.Text3D)
                            ' Only the selected tab reaches this point, because every earlier case
                            ' failed.
                            Case True
                                DrawBarPressedOS(rectTabItem, tpTab.TabColorSelected, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, tpTab.BrushTabForeColorSelected, tpTab.Image, True, tpTab.TabFont, tpTab.Text3DSelected)
                        End Select
                    Else
                        ' **** Ist kein WPTabPage **** !!!
                        Dim tpTab As TabPage = .TabPages(e.Index)
                        Dim szfStringSize As SizeF = e.Graphics.MeasureString(tpTab.Text, ._ContentDrawing.Font)
                        ' Plain pages pass Nothing for image and font and Unknown for the 3D
                        ' direction in every state, so only colours differ between states.
                        Select Case True
                            Case Not tpTab.Enabled
                                With e
                                    .Graphics.FillRectangle(SystemBrushes.Control, rectTabItem)
                                    _ContentDrawing.DrawImageText(tpTab.Text, .Graphics, rectTabItem, SystemBrushes.GrayText, Nothing, False, Nothing, Text3DDirection.Unknown)
                                End With
                            Case ._HoverIndex = e.Index ' Mouse Over
                                DrawGlassBarLight(rectTabItem, Color.LightSkyBlue, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, Brushes.Black, Nothing, True, Nothing, Text3DDirection.Unknown)
                            Case e.Index <> .SelectedIndex ' ist nicht selektierter Reiter
                                ' Plain tabs take their colours from the control-level standard
                                ' fields.
                                DrawBarOS(rectTabItem, ._TabColorStandard, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, ._BrushTabForeColorStandard, Nothing, True, Nothing, Text3DDirection.Unknown)
                            Case True
                                DrawBarPressedOS(rectTabItem, ._TabColorStandardSelected, e.Graphics)
                                ._ContentDrawing.DrawImageText(tpTab.Text, e.Graphics, rectTabItem, ._BrushTabForeColorStandardSelected, Nothing, True, Nothing, Text3DDirection.Unknown)
                        End Select
                    End If
                    ' Drawn after the content in every state so the focus cue sits on top.
                    e.DrawFocusRectangle()
                Catch ex As NullReferenceException
                Catch ex As Exception
                End Try
            End With
        Finally
            ' The base call runs after painting in every case, so DrawItem handlers still receive
            ' the event.
            MyBase.OnDrawItem(e)
        End Try
    End Sub
    ''' <summary>
    ''' Repaints all tabs so the state-dependent look matches the new enabled value.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        Refresh()
        MyBase.OnEnabledChanged(e)
    End Sub
    ''' <summary>
    ''' Clears the hover look when the pointer leaves the control.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Try
            SuspendLayout()
            If _HoverIndex > -1 Then
                ' The rectangle is invalidated before the index is reset, because GetTabRect needs
                ' the old index.
                Invalidate(GetTabRect(_HoverIndex))
                _HoverIndex = -1
                ' Update paints the invalidated tab now, and with _HoverIndex already -1 it is
                ' drawn in its normal state.
                Update()
            End If
        Finally
            ResumeLayout()
            MyBase.OnMouseLeave(e)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the tab under the pointer and moves the hover highlight to it, repainting only the old
    ''' and new tab rectangles.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            For index As Integer = 0 To TabCount - 1
                If GetTabRect(index).Contains(e.Location) Then
                    ' No repaint while the pointer stays on the same tab; the Finally still calls
                    ' the base handler after Exit Sub.
                    If (_HoverIndex = index) Then Exit Sub
                    Try
                        SuspendLayout()
                        ' The previous hover tab is invalidated so it loses its highlight in the
                        ' same paint pass.
                        If _HoverIndex > -1 Then
                            Invalidate(GetTabRect(_HoverIndex))
                        End If
                        _HoverIndex = index
                        Dim rectTab = GetTabRect(index)
                        Invalidate(rectTab)
                        ' Forces an immediate paint so the highlight follows the mouse without
                        ' waiting for the message queue.
                        Update()
                    Finally
                        ResumeLayout()
                    End Try
                    Exit Sub
                End If
            Next index

            ' The pointer is over no tab; the upper bound check skips GetTabRect when tabs were
            ' removed and the old index no longer exists.
            If _HoverIndex > -1 AndAlso _HoverIndex < TabCount Then Invalidate(GetTabRect(_HoverIndex))
            _HoverIndex = -1
        Finally
            MyBase.OnMouseMove(e)
        End Try
    End Sub
    ''' <summary>
    ''' Cancels selection of any disabled page, so disabled tabs can be shown but not activated.
    ''' </summary>
    Protected Overrides Sub OnSelecting(e As TabControlCancelEventArgs)
        If Not e.TabPage.Enabled Then e.Cancel = True
        MyBase.OnSelecting(e)
    End Sub
End Class

''' <summary>
''' Tab page that holds the appearance settings AlleTro reads when it paints this page's header.
''' </summary>
<Description("Spezialisierte Tab-Seite")>
<ToolboxBitmap("D:\Benutzer\Dokumente\Visual Studio 2010\Projects\Controls\Controls\WPTabPage.png")>
Public Class WPTabPage
    Inherits TabPage
    ''' <summary>
    ''' Brushes matching the two fore colours; the getters re-create them if they are Nothing, and
    ''' the setters replace them on each colour change.
    ''' </summary>
    Protected _BrushForeColor As Brush = New SolidBrush(SystemColors.WindowText)
    Protected _BrushForeColorSelected As Brush = New SolidBrush(Color.Black)
    Protected _TabForeColor As Color = SystemColors.WindowText
    Protected _TabForeColorSelected As Color = Color.Black
    Private _TabColor As Color = SystemColors.Control
    Private _TabColorSelected As Color = Color.Gold
    Private _Image As Image = Nothing
    ''' <summary>
    ''' Font used to measure and draw the tab text; the constructor and the TabFont getter both fall
    ''' back to Control.DefaultFont.
    ''' </summary>
    Protected _TabFont As Drawing.Font = Control.DefaultFont
    Private _Text3D As Text3DDirection = Text3DDirection.LowerRight
    Private _Text3DSelected As Text3DDirection = Text3DDirection.LowerRight
    Public Sub New()
        If _TabFont Is Nothing Then _TabFont = Control.DefaultFont
    End Sub
    ''' <summary>
    ''' Hidden from the property grid because it is derived from TabForeColor and read only by the
    ''' painting code.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property BrushTabForeColor As Brush
        Get
            If _BrushForeColor Is Nothing Then _BrushForeColor = New SolidBrush(SystemColors.WindowText)
            Return _BrushForeColor
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property BrushTabForeColorSelected As Brush
        Get
            If _BrushForeColorSelected Is Nothing Then _BrushForeColorSelected = New SolidBrush(Color.Black)
            Return _BrushForeColorSelected
        End Get
    End Property
    <Category("Appearance")>
    <Description("Vordergrundfarbe des TabReiters")>
    <DefaultValue(GetType(Color), "WindowText")>
    Public Property TabForeColor As Color
        Get
            Return _TabForeColor
        End Get
        Set(value As Color)
            _TabForeColor = value
            ' Replaces the brush so the next header paint uses the new colour.
            _BrushForeColor = New SolidBrush(value)
        End Set
    End Property

    <Description("Hintergrundfarbe des TabReiters")>
    <Category("Appearance")>
    <DefaultValue(GetType(Color), "Control")>
    Public Property TabColor As Color
        Get
            Return _TabColor
        End Get
        Set(value As Color)
            _TabColor = value
        End Set
    End Property
    <Category("Appearance")>
    <Description("Vordergrundfarbe des aktiven TabReiters")>
    <DefaultValue(GetType(Color), "Black")>
    Public Property TabForeColorSelected As Color
        Get
            Return _TabForeColorSelected
        End Get
        Set(value As Color)
            _TabForeColorSelected = value
            _BrushForeColorSelected = New SolidBrush(value)
        End Set
    End Property
    <DefaultValue(GetType(Color), "Gold")>
    <Category("Appearance")>
    <Description("Hintergrundfarbe des aktiven TabReiters")>
    Public Property TabColorSelected As Color
        Get
            Return _TabColorSelected
        End Get
        Set(value As Color)
            _TabColorSelected = value
        End Set
    End Property
    ''' <summary>
    ''' Shadows TabPage.Enabled so the property appears in the designer under Behavior; reads and
    ''' writes go straight to the base property.
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    <Browsable(True)>
    <Description("Schaltet die Verfügbarkeit der Seite an/aus")>
    <Category("Behavior")>
    <DefaultValue(GetType(Boolean), "True")>
    Public Shadows Property Enabled As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' A page's Enabled change does not repaint its own header, which the parent draws, so the
    ''' parent tab rectangle is invalidated here.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Only a TabControl parent can be asked for a tab rectangle; a page not yet added to one
        ' skips the repaint.
        Dim tbTabControl As TabControl = TryCast(Me.Parent, TabControl)
        If tbTabControl IsNot Nothing Then
            With tbTabControl
                ' Finds this page's index to get its header rectangle, and Update paints it at
                ' once in the new grey or normal look.
                .Invalidate(.GetTabRect(.TabPages.IndexOf(Me)))
                .Update()
            End With
        End If
    End Sub
    <Category("Appearance")>
    <Description("Bild beim TabReiter")>
    <DefaultValue(GetType(Image), "Nothing")>
    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(value As Image)
            _Image = value
        End Set
    End Property
    ''' <summary>
    ''' The getter never returns Nothing: it tries the field, then Control.DefaultFont, then a newly
    ''' built 8.25 point font, and setting Nothing is ignored.
    ''' </summary>
    <DefaultValue(GetType(Font), "Microsoft Sans Serif; 8.25pt")>
    <Description("Font für TabReiter")>
    <Category("Appearance")>
    Public Property TabFont As Drawing.Font
        Get
            If _TabFont Is Nothing Then _TabFont = Control.DefaultFont
            If _TabFont Is Nothing Then _TabFont = New Drawing.Font("", 8.25F)
            Return _TabFont
        End Get
        Set(value As Drawing.Font)
            With Me
                If value IsNot Nothing Then ._TabFont = value
            End With
        End Set
    End Property
    ''' <summary>
    ''' Used by AlleTro for this page's unselected header; Text3DSelected is used when the page is
    ''' selected.
    ''' </summary>
    <Category("Appearance")>
    <Description("Schriftanzeigetyp")>
    <DefaultValue(GetType(ColorButton.Text3DDirection), "LowerRight")>
    Public Property Text3D As Text3DDirection
        Get
            Return _Text3D
        End Get
        Set(value As Text3DDirection)
            _Text3D = value
            ' Refresh repaints this page control.
            Refresh()
        End Set
    End Property
    <Category("Appearance")>
    <DefaultValue(GetType(ColorButton.Text3DDirection), "LowerRight")>
    <Description("Schriftanzeigetyp markiert")>
    Public Property Text3DSelected As Text3DDirection
        Get
            Return _Text3DSelected
        End Get
        Set(value As Text3DDirection)
            _Text3DSelected = value
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' Compares by reference identity, so a TabPage equals a WPTabPage only when both are the same
    ''' object, and two Nothing values are equal.
    ''' </summary>
    Public Overloads Shared Operator =(value1 As TabPage, value2 As WPTabPage) As Boolean
        Return value1 Is value2
    End Operator
    Public Overloads Shared Operator <>(value1 As TabPage, value2 As WPTabPage) As Boolean
        Return Not value1 Is value2
    End Operator
End Class
