Imports System.ComponentModel

'''<summary>
''' Splitcontainer mit Ausblendmöglichkeit durch Maus
'''</summary>
'''<remarks></remarks>
<System.Diagnostics.DebuggerStepThrough()>
<DefaultProperty("CollapseStateChanged")>
<Description("Splitcontainer mit Ausblendmöglichkeit durch Maus")>
<ToolboxBitmap("D:\Jonas\Dokumente\Visual Studio 2010\Projects\Controls\Controls\WPSplitContainer.png")>
Public Class WPSplitContainer
    Inherits SplitContainer
    Implements RenraRia.Localization.ILocalizationResource
    Implements RenraRia.Initialization.Initable

    Private Shared ReadOnly _ResourceClassName As String = ""

    Private Shared _Resources As String() = LoadLocalResources()
    Private Shared Function LoadLocalResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim ResClass As INI.Section
        Dim Culture As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then
            ResClass = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
            If ResClass IsNot Nothing Then
                _CurrentCultureName = Culture
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(ResClass, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
            End If
        End If
        Return GetLocalResources(Culture, _CurrentCultureName)
    End Function

    Public Shared Function GetLocalResources(ByVal Culture As String, ByRef CultureName As String) As String()
        Select Case Strings.Left(Culture, 2)
            Case "de"
                Dim Resources As String() = New String(16) {}

                Resources(0) = ""
                Resources(1) = ""
                Resources(2) = ""
                Resources(3) = ""
                Resources(4) = ""
                Resources(5) = ""
                Resources(6) = ""
                Resources(7) = ""
                Resources(8) = ""
                Resources(9) = ""
                Resources(10) = ""
                Resources(11) = ""
                Resources(12) = ""
                Resources(13) = ""
                Resources(14) = ""
                Resources(15) = ""
                Resources(16) = ""
                CultureName = ""
                Return Resources
            Case Else
                Dim Resources As String() = New String(16) {}

                Resources(0) = ""
                Resources(1) = ""
                Resources(2) = ""
                Resources(3) = ""
                Resources(4) = ""
                Resources(5) = ""
                Resources(6) = ""
                Resources(7) = ""
                Resources(8) = ""
                Resources(9) = ""
                Resources(10) = ""
                Resources(11) = ""
                Resources(12) = ""
                Resources(13) = ""
                Resources(14) = ""
                Resources(15) = ""
                Resources(16) = ""
                CultureName = ""
                Return Resources
        End Select
    End Function

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _CurrentCultureName As String

    Public Enum ResourceIndex
        MessageMouseHelpTitle
        MessageQuickCollapse
        MessageCollapseRightPanel
        MessageCollapseLeftPanel
        MessageChangeOrientation
        MessageContextMenu
        MessageExpandAll
        MessageCollapseThisPanel
        ContextCollapsePanelLeft
        ContextCollapsePanelRight
        ContextRotateOrienation90
        ContextMouseInfo
        ContextCollapsePanelTop
        ContextCollapsePanelBottom
        ContextRotateOrienation270
        ContextExpandPanelAll
        ContextExpandPanelOther
    End Enum

    Protected Enum ContextMenuParent
        SplitContainer
        Panel1
        Panel2
    End Enum

    Public Class WPSplitContainerCollapseEventArgs
        Public Panel As SplitterPanel
        Public PanelIndex As Integer
        Public Collapsed As Boolean
    End Class

    ''' <summary>
    ''' Tritt ein, wenn ein Panel aus/eingeblendet wird.
    ''' </summary>
    ''' <remarks></remarks>
    <Category("Behavior")>
    <Description("Tritt ein, wenn ein Panel aus/eingeblendet wird.")>
    Public Event CollapseStateChanged(ByVal Sender As WPSplitContainer, ByVal E As WPSplitContainerCollapseEventArgs)

    Public Event OrientationChanged(sender As WPSplitContainer, e As EventArgs)

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String(1) {"", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith(""), "", ""))
    End Function

    Private Function GetCultureData(CultureName As String, ByRef Names() As String, ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = DirectCast(_Resources.Clone, String())
        End If
        Return True
    End Function

    Private Function SetCultureData(CultureName As String, Names() As String, Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim NewList As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim IList As String() = GetLocalResources(CultureName, Nothing)
        Dim RIndex As ResourceIndex
        Dim I As Int32

        For I = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(I), RIndex) Then
                IList(CInt(RIndex)) = Values(I)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = IList
        Return True
    End Function

    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section

        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Section IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

    Public Shared ReadOnly DefaultSplitterColor As Color = Color.Silver
    Public Shared ReadOnly DefaultHotColor As Color = SystemColors.MenuHighlight
    Public Shared ReadOnly DefaultParkColor As Color = Color.DarkRed

    Public Sub New()
        InitBrushes()
        _PanelNear = Panel1
        _PanelFar = Panel2
        Panel1.TabStop = True
        Panel2.TabStop = True
    End Sub

    Protected Sub InitBrushes()
        Try
            If _BrushNormal IsNot Nothing Then _BrushNormal.Dispose()
            If _BrushFocused IsNot Nothing Then _BrushFocused.Dispose()
            If _BrushHover IsNot Nothing Then _BrushHover.Dispose()
            If _BrushFocusedHover IsNot Nothing Then _BrushFocusedHover.Dispose()
            If _BrushParken IsNot Nothing Then _BrushParken.Dispose()
        Catch
        End Try

        Select Case Orientation
            Case Windows.Forms.Orientation.Horizontal
                _BrushNormal = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _SplitterColor, RotateFlipType.RotateNoneFlipNone)
                _BrushHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _HoverColor, RotateFlipType.RotateNoneFlipNone)
                _BrushParken = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _ParkColor, RotateFlipType.RotateNoneFlipNone)
                _BrushFocused = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _FocusColor, RotateFlipType.RotateNoneFlipNone)
                _BrushFocusedHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _FocusHoverColor, RotateFlipType.RotateNoneFlipNone)
                _PanelSplitterRectangle.Size = New Size(ClientSize.Width, SplitterWidth)
            Case Windows.Forms.Orientation.Vertical
                _BrushNormal = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _SplitterColor, RotateFlipType.Rotate270FlipNone)
                _BrushHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _HoverColor, RotateFlipType.Rotate270FlipNone)
                _BrushParken = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _ParkColor, RotateFlipType.Rotate270FlipNone)
                _BrushFocused = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _FocusColor, RotateFlipType.Rotate270FlipNone)
                _BrushFocusedHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, _FocusHoverColor, RotateFlipType.Rotate270FlipNone)
                _PanelSplitterRectangle.Size = New Size(SplitterWidth, ClientSize.Height)
        End Select
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)

        Select Case Orientation
            Case Windows.Forms.Orientation.Horizontal
                _PanelSplitterRectangle.Size = New Size(ClientSize.Width, SplitterWidth)
            Case Windows.Forms.Orientation.Vertical
                _PanelSplitterRectangle.Size = New Size(SplitterWidth, ClientSize.Height)
        End Select

        Refresh()
        ThreadSafeLostFocus(Me)
    End Sub

    Public Shadows Property Orientation As Orientation
        Get
            Return MyBase.Orientation
        End Get
        Set(value As Orientation)
            If value = MyBase.Orientation Then Exit Property
            Try
                SuspendLayout()
                If FixedPanel <> Windows.Forms.FixedPanel.None Then
                    MyBase.Orientation = value
                    EnforceFixedPanelSize()
                    Exit Property
                End If
                If _OrientationMousePoint.IsEmpty Then
                    Dim FixedSizeFactor As Double

                    Select Case MyBase.Orientation
                        Case Windows.Forms.Orientation.Horizontal
                            FixedSizeFactor = ClientSize.Height / (SplitterDistance + (SplitterWidth / 2))
                        Case Windows.Forms.Orientation.Vertical
                            FixedSizeFactor = ClientSize.Width / (SplitterDistance + (SplitterWidth / 2))
                    End Select
                    MyBase.Orientation = value
                    Try
                        Select Case MyBase.Orientation
                            Case Windows.Forms.Orientation.Horizontal
                                SplitterDistance = CInt(ClientSize.Height / FixedSizeFactor - (SplitterWidth / 2))
                            Case Windows.Forms.Orientation.Vertical
                                SplitterDistance = CInt(ClientSize.Width / FixedSizeFactor - (SplitterWidth / 2))
                        End Select
                    Catch
                    End Try
                Else
                    Try
                        MyBase.Orientation = value
                        Select Case MyBase.Orientation
                            Case Windows.Forms.Orientation.Horizontal
                                SplitterDistance = _OrientationMousePoint.Y
                            Case Windows.Forms.Orientation.Vertical
                                SplitterDistance = _OrientationMousePoint.X
                        End Select
                    Catch
                    End Try
                End If
            Finally
                InitBrushes()
                ResumeLayout()
                RaiseEvent OrientationChanged(Me, EventArgs.Empty)
            End Try
        End Set
    End Property

    Protected Sub InitContextMenu(sender As ContextMenuParent)
        Dim Item As ToolStripMenuItem
        Dim Items As ToolStripItemCollection

        Items = _ContextMenu.Items
        Items.Clear()
        Select Case sender
            Case ContextMenuParent.SplitContainer
                Select Case MyBase.Orientation
                    Case Windows.Forms.Orientation.Horizontal
                        With Items
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextCollapsePanelTop)
                            Item.ShortcutKeys = Keys.Control Or Keys.Up
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextCollapsePanelBottom)
                            Item.ShortcutKeys = Keys.Control Or Keys.Down
                            .Add(Item)
                            If _CanChangeOrientationByMouse Then
                                Item = New ToolStripMenuItem
                                Item.Name = ""
                                Item.Text = _Resources(ResourceIndex.ContextRotateOrienation270)
                                .Add(Item)
                            End If
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextMouseInfo)
                            Item.Image = DirectCast(RenraRia.Resources.Resources.ResImage.Info16(), Image)
                            .Add(Item)
                        End With
                    Case Windows.Forms.Orientation.Vertical
                        With Items
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextCollapsePanelLeft)
                            Item.ShortcutKeys = Keys.Control Or Keys.Left
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextCollapsePanelRight)
                            Item.ShortcutKeys = Keys.Control Or Keys.Right
                            .Add(Item)
                            If _CanChangeOrientationByMouse Then
                                Item = New ToolStripMenuItem
                                Item.Name = ""
                                Item.Text = _Resources(ResourceIndex.ContextRotateOrienation90)
                                .Add(Item)
                            End If
                            .Add(New ToolStripSeparator)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextMouseInfo)
                            Item.Image = DirectCast(RenraRia.Resources.Resources.ResImage.Info16(), Image)
                            .Add(Item)
                        End With
                End Select
            Case ContextMenuParent.Panel2
                With Items
                    Select Case MyBase.Orientation
                        Case Windows.Forms.Orientation.Vertical
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelAll)
                            Item.ShortcutKeys = Keys.Control Or Keys.Right
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelOther)
                            Item.ShortcutKeys = Keys.Shift Or Keys.Control Or Keys.Right
                            .Add(Item)
                        Case Windows.Forms.Orientation.Horizontal
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelAll)
                            Item.ShortcutKeys = Keys.Control Or Keys.Down
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelOther)
                            Item.ShortcutKeys = Keys.Shift Or Keys.Control Or Keys.Down
                            .Add(Item)
                    End Select
                    .Add(New ToolStripSeparator)
                    Item = New ToolStripMenuItem
                    Item.Name = ""
                    Item.Text = _Resources(ResourceIndex.ContextMouseInfo)
                    Item.Image = DirectCast(RenraRia.Resources.Resources.ResImage.Info16(), Image)
                    .Add(Item)
                End With
            Case ContextMenuParent.Panel1
                With Items
                    Select Case MyBase.Orientation
                        Case Windows.Forms.Orientation.Vertical
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelAll)
                            Item.ShortcutKeys = Keys.Control Or Keys.Left
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelOther)
                            Item.ShortcutKeys = Keys.Shift Or Keys.Control Or Keys.Left
                            .Add(Item)
                        Case Windows.Forms.Orientation.Horizontal
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelAll)
                            Item.ShortcutKeys = Keys.Control Or Keys.Up
                            .Add(Item)
                            Item = New ToolStripMenuItem
                            Item.Name = ""
                            Item.Text = _Resources(ResourceIndex.ContextExpandPanelOther)
                            Item.ShortcutKeys = Keys.Shift Or Keys.Control Or Keys.Up
                            .Add(Item)
                    End Select
                    .Add(New ToolStripSeparator)
                    Item = New ToolStripMenuItem
                    Item.Name = ""
                    Item.Text = _Resources(ResourceIndex.ContextMouseInfo)
                    Item.Image = DirectCast(RenraRia.Resources.Resources.ResImage.Info16(), Image)
                    .Add(Item)
                End With
        End Select
    End Sub

    Private Sub ContextMenuClosed(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles _ContextMenu.ItemClicked
        _ContextMenu.Close()

        Select Case e.ClickedItem.Name
            Case ""
                Panel1Collapsed = True
            Case ""
                Panel2Collapsed = True
            Case ""
                Orientation = MyBase.Orientation Xor Windows.Forms.Orientation.Vertical
            Case ""
                RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(ResourceIndex.MessageQuickCollapse) & Environment.NewLine &
                    _Resources(ResourceIndex.MessageCollapseRightPanel) & Environment.NewLine & _Resources(ResourceIndex.MessageCollapseLeftPanel) &
                    CStr(IIf(_CanCollapseByMouse, Environment.NewLine & _Resources(ResourceIndex.MessageChangeOrientation), "")) & "" &
                    _Resources(ResourceIndex.MessageContextMenu), _Resources(ResourceIndex.MessageMouseHelpTitle),
                    RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Case ""
                Me.SuspendLayout()
                Try
                    Panel1Collapsed = False
                    Panel2Collapsed = False
                Finally
                    Me.ResumeLayout()
                End Try
            Case ""
                RenraRia.MessageBox.Message.ShowPopup(Me, 10, _Resources(ResourceIndex.MessageQuickCollapse) & Environment.NewLine & _Resources(ResourceIndex.MessageExpandAll) & Environment.NewLine &
                             _Resources(ResourceIndex.MessageCollapseThisPanel), _Resources(ResourceIndex.MessageMouseHelpTitle),
                             RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Select
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        If Focused = False Then Focus()
    End Sub

    Protected _MouseIn As Boolean = False

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        MyBase.OnMouseClick(e)

        Try
            ' Anzeigefarbe wieder zurücksetzen
            If _MouseIn Then
                _MouseIn = False
                If _CanCollapseByMouse Then
                    Select Case e.Button
                        Case MouseButtons.Left
                            ' Orientierung am Maus-Punkt ausrichten
                            _OrientationMousePoint = e.Location
                            _Thread = New Threading.Thread(AddressOf MouseLeftClick)
                            _Thread.CurrentCulture = My.Application.Culture
                            _Thread.Priority = Threading.ThreadPriority.Normal
                            _Thread.Start(e)
                        Case MouseButtons.Right
                            _OrientationMousePoint = e.Location
                            InitContextMenu(ContextMenuParent.SplitContainer)
                            _ContextMenu.Show(PointToScreen(e.Location))
                        Case Else
                            _OrientationMousePoint = Point.Empty
                    End Select
                End If
            End If
        Finally
        End Try
    End Sub

    Private _Thread As Threading.Thread
    Private _SavePadding As Padding

    Private Delegate Sub MouseClickAction(ByVal e As MouseEventArgs)

    Private Sub MouseLeftClick(ByVal e As Object)
        'https://msdn.microsoft.com/de-de/library/2a9wk629(v=vs.71).aspx
        Threading.Thread.Sleep(100)
        Invoke(New MouseClickAction(AddressOf DoMouseLeftClick), e)
    End Sub

    Private Sub DoMouseLeftClick(ByVal e As MouseEventArgs)
        Try
            SuspendLayout()
            Select Case e.Button
                Case MouseButtons.Left
                    ' Anzeigefarbe wieder zurücksetzen
                    _MouseIn = False

                    Select Case Control.ModifierKeys
                        Case Keys.None
                            Panel1Collapsed = False
                            Panel2Collapsed = True
                            Panel1.Refresh()
                            Panel1.Focus()
                        Case Keys.Shift
                            Panel1Collapsed = True
                            Panel2Collapsed = False
                            Panel2.Refresh()
                            Panel2.Focus()
                        Case Keys.Control
                            If _CanChangeOrientationByMouse Then
                                Orientation = Orientation Xor Windows.Forms.Orientation.Vertical
                            End If
                    End Select
            End Select
        Finally
            Me.ResumeLayout()
        End Try
        Me.Invalidate(SplitterRectangle)
        Me.Update()
    End Sub

    Protected _SplitterColor As Color = Color.LightSteelBlue

    Protected _HoverColor As Color = Color.SteelBlue
    Protected _ParkColor As Color = Color.DarkRed
    Protected _FocusColor As Color = Color.DarkGray
    Protected _FocusHoverColor As Color = Color.Gold

    Protected _BrushNormal As Brush = Nothing
    Protected _BrushFocused As Brush = Nothing
    Protected _BrushHover As Brush = Nothing
    Protected _BrushFocusedHover As Brush = Nothing
    Protected _BrushParken As Brush = Nothing

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        Dim SR As Rectangle = SplitterRectangle

        Try
            If Panel1Collapsed OrElse Panel2Collapsed Then
                _MouseIn = False
                Exit Sub
            End If
            If SR.Contains(e.Location) Then
                ' Mauszeiger über Splitter
                If _MouseIn = False Then
                    If IsSplitterFixed Then Cursor = Cursors.Hand
                    _MouseIn = True
                    Invalidate(SR)
                    Update()
                End If
            Else
                ' Mauszeiger über Contol aber nicht über Splitter
                If _MouseIn Then
                    If IsSplitterFixed Then Cursor = Cursors.Default
                    _MouseIn = False
                    Invalidate(SR)
                    Update()
                End If
            End If
        Finally
            MyBase.OnMouseMove(e)
        End Try
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        If _MouseIn Then
            Cursor = Cursors.Default
            _MouseIn = False
            Invalidate(SplitterRectangle)
            Update()
        End If

        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As Windows.Forms.PaintEventArgs)
        Dim G As Drawing2D.GraphicsState = e.Graphics.Save()

        Try
            MyBase.OnPaint(e)
            Dim SR As Rectangle = SplitterRectangle

            If SR.Size.IsEmpty Then Exit Sub
            e.Graphics.TranslateTransform(SR.X, SR.Y)
            SR.Location = Point.Empty
            Select Case True
                Case Focused AndAlso _MouseIn
                    e.Graphics.FillRectangle(_BrushFocusedHover, SR)
                    Exit Sub
                Case Focused
                    e.Graphics.FillRectangle(_BrushFocused, SR)
                    Exit Sub
                Case _MouseIn
                    e.Graphics.FillRectangle(_BrushHover, SR)
                    Exit Sub
            End Select
            e.Graphics.FillRectangle(_BrushNormal, SR)
        Finally
            e.Graphics.Restore(G)
            G = Nothing
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Try
            If _CanCollapseByMouse = False Then Exit Sub
            Select Case True
                Case Panel1Collapsed
                    Panel2_KeyDown(Panel2, e)
                    Focus()
                    Exit Sub
                Case Panel2Collapsed
                    Panel1_KeyDown(Panel1, e)
                    Focus()
                    Exit Sub
            End Select

            Select Case e.KeyData
                Case Keys.Apps
                    Dim SR As Rectangle = SplitterRectangle

                    InitContextMenu(ContextMenuParent.SplitContainer)
                    _ContextMenu.Tag = ContextMenuParent.SplitContainer
                    _ContextMenu.Show(PointToScreen(New Point(SR.X + (SR.Width >> 1), SR.Y + (SR.Height >> 1))))
                Case Keys.Control Or Keys.Left, Keys.Control Or Keys.Up
                    Panel1Collapsed = True
                Case Keys.Control Or Keys.Right, Keys.Control Or Keys.Down
                    Panel2Collapsed = True
                Case Keys.Tab, Keys.Menu, Keys.Alt

                Case Else
                    Focus()
            End Select
        Finally
            MyBase.OnKeyDown(e)
        End Try
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)

        Invalidate(SplitterRectangle)
        Update()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)

        Invalidate(SplitterRectangle)
        Invalidate(_PanelSplitterRectangle)
        Update()
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        Static LastTick As Int64 = 0

        Dim ThisTick As Int64 = Now.Ticks

        Select Case LastTick
            Case 0
                LastTick = ThisTick
            Case Else
                Select Case ThisTick - LastTick
                    Case Is < 20000
                        Exit Sub
                    Case Else
                        LastTick = ThisTick
                End Select
        End Select
        MyBase.OnLeave(e)
        Invalidate(SplitterRectangle)
        Invalidate(_PanelSplitterRectangle)
        Update()
    End Sub

    Private _PanelSplitterRectangle As Rectangle
    Private _OrientationMousePoint As Point = Point.Empty

    Protected WithEvents _PanelNear As SplitterPanel
    Protected WithEvents _PanelFar As SplitterPanel
    Private WithEvents _ContextMenu As New ContextMenuStrip

    ''' <summary>
    ''' Standardpadding des Controls
    ''' </summary>
    Protected _PaddingNear As Padding = Panel1.Padding
    Protected _PaddingFar As Padding = Panel2.Padding
    Protected _Intern As Boolean = False

    Private Sub Panel1_PaddingChanged(sender As Object, e As System.EventArgs)
        If _Intern Then Exit Sub
        _PaddingNear = Panel1.Padding
        EnforceFixedPanelSize()
    End Sub

    ''' <summary>
    ''' Strg plus Links/Rechts
    '''</summary>
    '''<remarks></remarks>
    Private Sub Panel1_KeyDown(sender As Object, e As KeyEventArgs)
        Dim P As Point

        If _CanCollapseByMouse = False OrElse Panel2Collapsed = False Then Exit Sub
        With DirectCast(sender, SplitterPanel)
            Select Case e.KeyData
                Case Keys.Right, Keys.Up, Keys.Down, Keys.Left
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Keys.Control Or Keys.Left, Keys.Control Or Keys.Up
                    e.SuppressKeyPress = True
                    Try
                        SuspendLayout()
                        Panel1Collapsed = False
                        Panel2Collapsed = False
                        Focus()
                    Finally
                        _MouseIn = False
                        .Cursor = Cursors.Default
                        .Invalidate(_PanelSplitterRectangle)
                        .Update()
                        Me.ResumeLayout()
                    End Try
                Case Keys.Shift Or Keys.Control Or Keys.Left, Keys.Shift Or Keys.Control Or Keys.Up
                    e.SuppressKeyPress = True
                    Try
                        SuspendLayout()
                        Panel1Collapsed = True
                        Panel2.Focus()
                    Finally
                        _MouseIn = False
                        .Cursor = Cursors.Default
                        .Invalidate(_PanelSplitterRectangle)
                        .Update()
                        Me.ResumeLayout()
                    End Try
                Case Keys.Apps
                    P = New Point(_PanelSplitterRectangle.X + (_PanelSplitterRectangle.Width >> 1), _PanelSplitterRectangle.Y + (_PanelSplitterRectangle.Height >> 1))
                    InitContextMenu(ContextMenuParent.Panel1)
                    _ContextMenu.Show(Panel1.PointToScreen(P))
            End Select
        End With
    End Sub

    <DebuggerStepThrough()>
    Private Sub Panel1_Paint(sender As Object, E As PaintEventArgs)
        Dim CR As Rectangle
        Dim PS As SplitterPanel = DirectCast(sender, SplitterPanel)

        If MyBase.Panel2Collapsed Then
            Select Case Orientation
                Case Windows.Forms.Orientation.Horizontal
                    _PanelSplitterRectangle.Y = PS.ClientSize.Height - SplitterWidth
                Case Windows.Forms.Orientation.Vertical
                    _PanelSplitterRectangle.X = PS.ClientSize.Width - SplitterWidth
            End Select
            CR = _PanelSplitterRectangle
            E.Graphics.TranslateTransform(_PanelSplitterRectangle.X, _PanelSplitterRectangle.Y)
            CR.Location = Point.Empty
            Select Case True
                Case PS.Focused AndAlso _MouseIn
                    E.Graphics.FillRectangle(_BrushFocusedHover, CR)
                Case PS.Focused
                    E.Graphics.FillRectangle(_BrushFocused, CR)
                Case _MouseIn
                    E.Graphics.FillRectangle(_BrushHover, CR)
                Case Else
                    E.Graphics.FillRectangle(_BrushParken, CR)
            End Select
            E.Graphics.ResetTransform()
        End If
    End Sub

    Private Sub Panel1_MouseClick(sender As Object, e As MouseEventArgs)
        With DirectCast(sender, SplitterPanel)
            Select Case e.Button
                Case MouseButtons.Left
                    Try
                        .SuspendLayout()
                        If Panel2Collapsed AndAlso _PanelSplitterRectangle.Contains(e.Location) Then
                            Select Case Control.ModifierKeys
                                Case Keys.Shift
                                    Panel1Collapsed = True
                                    Panel2.Focus()
                                Case Else
                                    Panel2Collapsed = False
                                    Focus()
                            End Select
                            _MouseIn = False
                            .Cursor = Cursors.Default
                        End If
                    Finally
                        Invalidate(_PanelSplitterRectangle)
                        Update()
                        .ResumeLayout()
                    End Try
                Case MouseButtons.Right
                    InitContextMenu(ContextMenuParent.Panel1)
                    _ContextMenu.Show(.PointToScreen(e.Location))
            End Select
        End With
    End Sub

    Private Sub Panel1_MouseMove(sender As Object, e As MouseEventArgs)
        With DirectCast(sender, SplitterPanel)
            If Panel2Collapsed Then
                If _PanelSplitterRectangle.Contains(e.Location) Then
                    _MouseIn = True
                    .Cursor = Cursors.Hand
                Else
                    _MouseIn = False
                    .Cursor = Cursors.Default
                End If
                .Invalidate(_PanelSplitterRectangle)
                .Update()
            End If
        End With
    End Sub

    Private Sub Panel1_MouseLeave(sender As Object, e As EventArgs)
        With DirectCast(sender, SplitterPanel)
            If Panel2Collapsed Then
                _MouseIn = False
                .Cursor = Cursors.Default
                .Invalidate(_PanelSplitterRectangle)
                .Update()
            End If
        End With
    End Sub

    Private Sub Panel1_LostFocus(sender As Object, e As EventArgs)
        Static LastTick As Int64 = 0

        Dim ThisTick As Int64 = Now.Ticks

        Select Case LastTick
            Case 0
                LastTick = ThisTick
            Case Else
                Select Case ThisTick - LastTick
                    Case Is < 20000
                        Exit Sub
                    Case Else
                        LastTick = ThisTick
                End Select
        End Select
        With DirectCast(sender, SplitterPanel)
            .Invalidate(_PanelSplitterRectangle)
            .Update()
        End With
    End Sub

    Private Sub Panel1_SizeChanged(sender As Object, e As EventArgs) Handles _PanelNear.SizeChanged, _PanelFar.SizeChanged
        ThreadSafeLostFocus(Me)
    End Sub

    Private Sub Panel2_PaddingChanged(sender As Object, e As System.EventArgs)
        If _Intern Then Exit Sub
        _PaddingFar = Panel2.Padding
        EnforceFixedPanelSize()
    End Sub

    ''' <summary>
    ''' Links/Rechts
    '''</summary>
    '''<remarks></remarks>
    Private Sub Panel2_KeyDown(sender As Object, e As KeyEventArgs)
        Dim R As Rectangle
        Dim P As Point

        If _CanCollapseByMouse = False OrElse Panel1Collapsed = False Then Exit Sub
        With DirectCast(sender, SplitterPanel)
            Select Case e.KeyData
                Case Keys.Right, Keys.Up, Keys.Down, Keys.Left
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Keys.Control Or Keys.Right, Keys.Control Or Keys.Down
                    e.SuppressKeyPress = True
                    Try
                        SuspendLayout()
                        Panel1Collapsed = False
                        Panel2Collapsed = False
                        Focus()
                    Finally
                        _MouseIn = False
                        .Cursor = Cursors.Default
                        .Invalidate(New Rectangle(0, 0, .ClientRectangle.Width, SplitterWidth))
                        .Invalidate(New Rectangle(0, 0, SplitterWidth, .ClientRectangle.Height))
                        .Update()
                        Me.ResumeLayout()
                    End Try
                Case Keys.Shift Or Keys.Control Or Keys.Right, Keys.Shift Or Keys.Control Or Keys.Down
                    e.SuppressKeyPress = True
                    Try
                        SuspendLayout()
                        Panel2Collapsed = True
                        Panel1.Focus()
                    Finally
                        _MouseIn = False
                        .Cursor = Cursors.Default
                        .Invalidate(New Rectangle(0, 0, .ClientRectangle.Width, SplitterWidth))
                        .Invalidate(New Rectangle(0, 0, SplitterWidth, .ClientRectangle.Height))
                        .Update()
                        Me.ResumeLayout()
                    End Try
                Case Keys.Apps
                    Select Case Orientation
                        Case Windows.Forms.Orientation.Horizontal
                            R = New Rectangle(0, 0, .ClientRectangle.Width, SplitterWidth)
                        Case Windows.Forms.Orientation.Vertical
                            R = New Rectangle(0, 0, SplitterWidth, .ClientRectangle.Height)
                    End Select
                    P = New Point(R.X + (R.Width >> 1), R.Y + (R.Height >> 1))
                    InitContextMenu(ContextMenuParent.Panel2)
                    _ContextMenu.Show(.PointToScreen(P))
            End Select
        End With
    End Sub

    <DebuggerStepThrough()>
    Private Sub Panel2_Paint(sender As Object, E As PaintEventArgs)
        Dim PS As SplitterPanel = DirectCast(sender, SplitterPanel)

        If MyBase.Panel1Collapsed Then
            Select Case True
                Case PS.Focused AndAlso _MouseIn
                    E.Graphics.FillRectangle(_BrushFocusedHover, _PanelSplitterRectangle)
                Case PS.Focused
                    E.Graphics.FillRectangle(_BrushFocused, _PanelSplitterRectangle)
                Case _MouseIn
                    E.Graphics.FillRectangle(_BrushHover, _PanelSplitterRectangle)
                Case Else
                    E.Graphics.FillRectangle(_BrushParken, _PanelSplitterRectangle)
            End Select
        End If
    End Sub

    Private Sub Panel2_MouseClick(sender As Object, e As MouseEventArgs)
        With DirectCast(sender, SplitterPanel)
            Select Case e.Button
                Case MouseButtons.Left
                    Try
                        .SuspendLayout()
                        If Panel1Collapsed AndAlso _PanelSplitterRectangle.Contains(e.Location) Then
                            Select Case Control.ModifierKeys
                                Case Keys.Shift
                                    Panel2Collapsed = True
                                    Panel1.Focus()
                                Case Else
                                    Panel1Collapsed = False
                                    Focus()
                            End Select
                            _MouseIn = False
                            .Cursor = Cursors.Default
                        End If
                    Finally
                        Invalidate(_PanelSplitterRectangle)
                        Update()
                        .ResumeLayout()
                    End Try
                Case MouseButtons.Right
                    InitContextMenu(ContextMenuParent.Panel2)
                    _ContextMenu.Show(.PointToScreen(e.Location))
            End Select
        End With
    End Sub

    Private Sub Panel2_MouseMove(sender As Object, e As MouseEventArgs)
        With DirectCast(sender, SplitterPanel)
            If Panel1Collapsed Then
                If _PanelSplitterRectangle.Contains(e.Location) Then
                    _MouseIn = True
                    .Cursor = Cursors.Hand
                Else
                    _MouseIn = False
                    .Cursor = Cursors.Default
                End If
                .Invalidate(_PanelSplitterRectangle)
                .Update()
            End If
        End With
    End Sub

    Private Sub Panel2_MouseLeave(sender As Object, e As EventArgs)
        With DirectCast(sender, SplitterPanel)
            If Panel1Collapsed Then
                _MouseIn = False
                .Cursor = Cursors.Default
                .Invalidate(_PanelSplitterRectangle)
                .Update()
            End If
        End With
    End Sub

    <Description("Farbe des Splitters")>
    <DefaultValue(GetType(Color), "LightSteelBlue")>
    <Category("Appearance")>
    Public Property SplitterColor As Color
        Get
            Return _SplitterColor
        End Get
        Set(value As Color)
            _SplitterColor = value
            If _BrushNormal IsNot Nothing Then
                Try
                    _BrushNormal.Dispose()
                Catch
                End Try
            End If
            If Orientation = Windows.Forms.Orientation.Horizontal Then
                _BrushNormal = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
            Else
                _BrushNormal = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.Rotate270FlipNone)
            End If
            If Panel1Collapsed = False AndAlso Panel2Collapsed = False Then
                Invalidate(SplitterRectangle)
                Update()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "SteelBlue")>
    <Category("Appearance")>
    <Description("Anzeigefarbe, wenn der Mauszeiger über den Splitter ist.")>
    Public Property HotColor As Color
        Get
            Return _HoverColor
        End Get
        Set(value As Color)
            _HoverColor = value
            If _BrushHover IsNot Nothing Then
                Try
                    _BrushHover.Dispose()
                Catch
                End Try
            End If
            If Orientation = Windows.Forms.Orientation.Horizontal Then
                _BrushHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
            Else
                _BrushHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.Rotate270FlipNone)
            End If
            If Panel1Collapsed OrElse Panel2Collapsed Then
                Refresh()
            Else
                Invalidate(SplitterRectangle)
                Update()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "DarkRed")>
    <Description("Anzeigefarbe, wenn der Splitter geparkt ist.")>
    <Category("Appearance")>
    Public Property ParkColor As Color
        Get
            Return _ParkColor
        End Get
        Set(value As Color)
            _ParkColor = value
            If _BrushParken IsNot Nothing Then
                Try
                    _BrushParken.Dispose()
                Catch
                End Try
            End If
            If Orientation = Windows.Forms.Orientation.Horizontal Then
                _BrushParken = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
            Else
                _BrushParken = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.Rotate270FlipNone)
            End If
            If Panel1Collapsed OrElse Panel2Collapsed Then
                Refresh()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "DarkGray")>
    <Description("Anzeigefarbe, wenn der Splitter den Fokus hat.")>
    <Category("Appearance")>
    Public Property FocusColor As Color
        Get
            Return _FocusColor
        End Get
        Set(value As Color)
            _FocusColor = value
            If _BrushFocused IsNot Nothing Then
                Try
                    _BrushFocused.Dispose()
                Catch
                End Try
            End If
            If Orientation = Windows.Forms.Orientation.Horizontal Then
                _BrushFocused = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
            Else
                _BrushFocused = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.Rotate270FlipNone)
            End If
            If Panel1Collapsed OrElse Panel2Collapsed Then
                Refresh()
            End If
        End Set
    End Property

    <Description("Anzeigefarbe, wenn der Splitter den Fokus hat und Maus über Splitter ist.")>
    <DefaultValue(GetType(Color), "Gold")>
    <Category("Appearance")>
    Public Property FocusHoverColor As Color
        Get
            Return _FocusHoverColor
        End Get
        Set(value As Color)
            _FocusHoverColor = value
            If _BrushFocusedHover IsNot Nothing Then
                Try
                    _BrushFocusedHover.Dispose()
                Catch
                End Try
            End If
            If Orientation = Windows.Forms.Orientation.Horizontal Then
                _BrushFocusedHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.RotateNoneFlipNone)
            Else
                _BrushFocusedHover = RenraRia.Dialog.Routinen.Graphics.GetVistaBarBrush(New Size(32, SplitterWidth), RenraRia.Dialog.Routinen.Graphics.BarType.UserDefined, value, RotateFlipType.Rotate270FlipNone)
            End If
            If Panel1Collapsed OrElse Panel2Collapsed Then
                Refresh()
            End If
        End Set
    End Property

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
        Catch
        End Try

        Select Case Orientation
            Case Windows.Forms.Orientation.Horizontal
                _PanelSplitterRectangle.Size = New Size(ClientSize.Width, SplitterWidth)
            Case Windows.Forms.Orientation.Vertical
                _PanelSplitterRectangle.Size = New Size(SplitterWidth, ClientSize.Height)
        End Select
    End Sub

    Private _CanChangeOrientationByMouse As Boolean = False

    <DefaultValue(GetType(Boolean), "False")>
    <Category("Behavior")>
    <Description("Legt fest, ob durch Klick mit der mittleren Maustaste die Orientierung geändert werden kann.")>
    Public Property CanChangeOrientationByMouse As Boolean
        Get
            Return _CanChangeOrientationByMouse
        End Get
        Set(ByVal value As Boolean)
            _CanChangeOrientationByMouse = value
        End Set
    End Property


    Public _CanCollapseByMouse As Boolean = False

    <Description("Legt fest, ob per Mausklick auf den Splitter ein Bereich ausgeblendet werden kann")>
    <DefaultValue(GetType(Boolean), "False")>
    <Category("Behavior")>
    Public Property CanCollapseByMouse As Boolean
        Get
            Return _CanCollapseByMouse
        End Get
        Set(value As Boolean)
            Const IsTrue As Boolean = True
            Dim IsPanel1Collapsed As Boolean
            Dim IsPanel2Collapsed As Boolean

            Try
                SuspendLayout()
                IsPanel1Collapsed = MyBase.Panel1Collapsed
                IsPanel2Collapsed = MyBase.Panel2Collapsed
                Select Case value
                    Case False
                        Panel1Collapsed = False
                        Panel2Collapsed = False
                        RemoveEventHandler()
                        Panel1Collapsed = IsPanel1Collapsed
                        Panel2Collapsed = IsPanel2Collapsed
                    Case IsTrue
                        Panel1Collapsed = False
                        Panel2Collapsed = False
                        AddEventHandler()
                        Panel1Collapsed = IsPanel1Collapsed
                        Panel2Collapsed = IsPanel2Collapsed
                End Select
            Finally
                ResumeLayout()
            End Try
        End Set
    End Property

    Private Sub AddEventHandler()
        Try
            If _CanCollapseByMouse Then Exit Sub

            AddHandler Panel1.MouseClick, AddressOf Panel1_MouseClick
            AddHandler Panel1.Paint, AddressOf Panel1_Paint
            AddHandler Panel1.MouseMove, AddressOf Panel1_MouseMove
            AddHandler Panel1.MouseLeave, AddressOf Panel1_MouseLeave
            AddHandler Panel1.PaddingChanged, AddressOf Panel1_PaddingChanged
            AddHandler Panel1.KeyDown, AddressOf Panel1_KeyDown
            AddHandler Panel1.Enter, AddressOf Panel1_LostFocus
            AddHandler Panel1.GotFocus, AddressOf Panel1_LostFocus
            AddHandler Panel1.Leave, AddressOf Panel1_LostFocus
            AddHandler Panel1.LostFocus, AddressOf Panel1_LostFocus
            AddHandler Panel2.MouseClick, AddressOf Panel2_MouseClick
            AddHandler Panel2.Paint, AddressOf Panel2_Paint
            AddHandler Panel2.MouseMove, AddressOf Panel2_MouseMove
            AddHandler Panel2.MouseLeave, AddressOf Panel2_MouseLeave
            AddHandler Panel2.PaddingChanged, AddressOf Panel2_PaddingChanged
            AddHandler Panel2.KeyDown, AddressOf Panel2_KeyDown
            AddHandler Panel2.Enter, AddressOf Panel1_LostFocus
            AddHandler Panel2.GotFocus, AddressOf Panel1_LostFocus
            AddHandler Panel2.Leave, AddressOf Panel1_LostFocus
            AddHandler Panel2.LostFocus, AddressOf Panel1_LostFocus
            _CanCollapseByMouse = True
        Catch
        End Try
    End Sub

    Private Sub RemoveEventHandler()
        If _CanCollapseByMouse Then
            Try
                RemoveHandler Panel1.MouseClick, AddressOf Panel1_MouseClick
                RemoveHandler Panel1.Paint, AddressOf Panel1_Paint
                RemoveHandler Panel1.MouseMove, AddressOf Panel1_MouseMove
                RemoveHandler Panel1.MouseLeave, AddressOf Panel1_MouseLeave
                RemoveHandler Panel1.PaddingChanged, AddressOf Panel1_PaddingChanged
                RemoveHandler Panel1.KeyDown, AddressOf Panel1_KeyDown
                RemoveHandler Panel1.Enter, AddressOf Panel1_LostFocus
                RemoveHandler Panel1.GotFocus, AddressOf Panel1_LostFocus
                RemoveHandler Panel1.Leave, AddressOf Panel1_LostFocus
                RemoveHandler Panel1.LostFocus, AddressOf Panel1_LostFocus
                RemoveHandler Panel2.MouseClick, AddressOf Panel2_MouseClick
                RemoveHandler Panel2.Paint, AddressOf Panel2_Paint
                RemoveHandler Panel2.MouseMove, AddressOf Panel2_MouseMove
                RemoveHandler Panel2.MouseLeave, AddressOf Panel2_MouseLeave
                RemoveHandler Panel2.PaddingChanged, AddressOf Panel2_PaddingChanged
                RemoveHandler Panel2.KeyDown, AddressOf Panel2_KeyDown
                RemoveHandler Panel2.Enter, AddressOf Panel1_LostFocus
                RemoveHandler Panel2.GotFocus, AddressOf Panel1_LostFocus
                RemoveHandler Panel2.Leave, AddressOf Panel1_LostFocus
                RemoveHandler Panel2.LostFocus, AddressOf Panel1_LostFocus
                _CanCollapseByMouse = False
            Catch
            End Try
        End If
    End Sub

    Public Shadows Property SplitterWidth As Integer
        Get
            Return MyBase.SplitterWidth
        End Get
        Set(value As Integer)
            Dim Diff As Integer = value - MyBase.SplitterWidth

            If Diff = 0 Then Exit Property
            Try
                SuspendLayout()
                If _CanCollapseByMouse Then
                    If Panel1Collapsed Then
                        With _PanelFar
                            Dim P As Padding = .Padding

                            Select Case Orientation
                                Case Windows.Forms.Orientation.Horizontal
                                    .Padding = New Padding(P.Left, P.Top + Diff, P.Right, P.Bottom)
                                Case Windows.Forms.Orientation.Vertical
                                    .Padding = New Padding(P.Left + Diff, P.Top, P.Right, P.Bottom)
                            End Select
                        End With
                    End If
                    If Panel2Collapsed Then
                        With _PanelNear
                            Dim P As Padding = .Padding

                            Select Case Orientation
                                Case Windows.Forms.Orientation.Horizontal
                                    .Padding = New Padding(P.Left, P.Top, P.Right, P.Bottom + Diff)
                                Case Windows.Forms.Orientation.Vertical
                                    .Padding = New Padding(P.Left, P.Top, P.Right + Diff, P.Bottom)
                            End Select
                        End With
                    End If
                End If
            Finally
                MyBase.SplitterWidth = value
                InitBrushes()
                ResumeLayout()
            End Try
        End Set
    End Property

    Public Shadows Property Panel1Collapsed As Boolean
        Get
            Return MyBase.Panel1Collapsed
        End Get
        Set(value As Boolean)
            Const IsTrue As Boolean = True

            If value = MyBase.Panel1Collapsed Then Exit Property
            Try
                SuspendLayoutForce()
                MyBase.Panel1Collapsed = value
                If _CanCollapseByMouse Then
                    With _PanelFar
                        Try
                            _Intern = True
                            Select Case value
                                Case False
                                    Select Case Orientation
                                        Case Windows.Forms.Orientation.Horizontal
                                            .Padding = _PaddingFar
                                        Case Windows.Forms.Orientation.Vertical
                                            .Padding = _PaddingFar
                                    End Select
                                    With _PanelNear
                                        If MyBase.Panel2Collapsed Then
                                            Select Case Orientation
                                                Case Windows.Forms.Orientation.Horizontal
                                                    _PanelSplitterRectangle.Location = New Point(0, .ClientRectangle.Height - SplitterWidth)
                                                    .Padding = New Padding(_PaddingNear.Left, _PaddingNear.Top, _PaddingNear.Right, _PaddingNear.Bottom + SplitterWidth)
                                                Case Windows.Forms.Orientation.Vertical
                                                    _PanelSplitterRectangle.Location = New Point(.ClientRectangle.Width - SplitterWidth, 0)
                                                    .Padding = New Padding(_PaddingNear.Left, _PaddingNear.Top, _PaddingNear.Right + SplitterWidth, _PaddingNear.Bottom)
                                            End Select
                                        Else
                                            Select Case Orientation
                                                Case Windows.Forms.Orientation.Horizontal
                                                    .Padding = _PaddingNear
                                                Case Windows.Forms.Orientation.Vertical
                                                    .Padding = _PaddingNear
                                            End Select
                                        End If
                                    End With
                                Case IsTrue
                                    _PanelSplitterRectangle.Location = Point.Empty
                                    Select Case Orientation
                                        Case Windows.Forms.Orientation.Horizontal
                                            .Padding = New Padding(_PaddingFar.Left, _PaddingFar.Top + SplitterWidth,
                                                                   _PaddingFar.Right, _PaddingFar.Bottom)
                                        Case Windows.Forms.Orientation.Vertical
                                            .Padding = New Padding(_PaddingFar.Left + SplitterWidth, _PaddingFar.Top,
                                                                   _PaddingFar.Right, _PaddingFar.Bottom)
                                    End Select
                            End Select
                        Finally
                            _Intern = False
                        End Try
                    End With
                End If
            Finally
                Select Case True
                    Case MyBase.Panel1Collapsed
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, False)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, True)
                    Case MyBase.Panel2Collapsed
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, True)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, False)
                    Case Else
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, False)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, False)
                End Select
                RefreshControls(Me)
                ResumeLayoutForce()
                RaiseEvent CollapseStateChanged(Me, New WPSplitContainerCollapseEventArgs With {.Panel = Panel1, .PanelIndex = 1, .Collapsed = value})
            End Try
        End Set
    End Property

    Public Overloads Sub SuspendLayoutForce()
        SuspendLayout()
        SuspendControls(Panel1)
        SuspendControls(Panel2)
    End Sub

    Private Sub SuspendControls(ByVal Control As Control)
        Control.SuspendLayout()
        For Each Child As Control In Control.Controls
            SuspendControls(Child)
        Next
    End Sub

    Private Sub LayoutControls(ByVal Control As Control)
        For Each Child As Control In Control.Controls
            LayoutControls(Child)
        Next
        Control.PerformLayout()
    End Sub

    Private Sub InvokeControls(ByVal Control As Control)
        For Each Child As Control In Control.Controls
            InvokeControls(Child)
        Next
        Control.ResumeLayout(False)
    End Sub

    Public Overloads Sub ResumeLayoutForce()
        InvokeControls(Panel1)
        InvokeControls(Panel2)
        ResumeLayout(False)
        LayoutControls(Panel1)
        LayoutControls(Panel2)
        PerformLayout()
    End Sub

    Public Shadows Property Panel2Collapsed As Boolean
        Get
            Return MyBase.Panel2Collapsed
        End Get
        Set(value As Boolean)
            Const IsTrue As Boolean = True

            If value = MyBase.Panel2Collapsed Then Exit Property
            Try
                SuspendLayoutForce()
                MyBase.Panel2Collapsed = value
                If _CanCollapseByMouse Then
                    With _PanelNear
                        Try
                            _Intern = True
                            Select Case value
                                Case False
                                    Select Case Orientation
                                        Case Windows.Forms.Orientation.Horizontal
                                            .Padding = _PaddingNear
                                        Case Windows.Forms.Orientation.Vertical
                                            .Padding = _PaddingNear
                                    End Select
                                    With _PanelFar
                                        If MyBase.Panel1Collapsed Then
                                            _PanelSplitterRectangle.Location = Point.Empty
                                            Select Case Orientation
                                                Case Windows.Forms.Orientation.Horizontal
                                                    .Padding = New Padding(_PaddingFar.Left, _PaddingFar.Top + SplitterWidth,
                                                                           _PaddingFar.Right, _PaddingFar.Bottom)
                                                Case Windows.Forms.Orientation.Vertical
                                                    .Padding = New Padding(_PaddingFar.Left + SplitterWidth, _PaddingFar.Top,
                                                                           _PaddingFar.Right, _PaddingFar.Bottom)
                                            End Select
                                        Else
                                            Select Case Orientation
                                                Case Windows.Forms.Orientation.Horizontal
                                                    .Padding = _PaddingFar
                                                Case Windows.Forms.Orientation.Vertical
                                                    .Padding = _PaddingFar
                                            End Select
                                        End If
                                    End With
                                Case IsTrue
                                    Select Case Orientation
                                        Case Windows.Forms.Orientation.Horizontal
                                            _PanelSplitterRectangle.Location = New Point(0, .ClientRectangle.Height - SplitterWidth)
                                            .Padding = New Padding(_PaddingNear.Left, _PaddingNear.Top, _PaddingNear.Right, _PaddingNear.Bottom + SplitterWidth)
                                        Case Windows.Forms.Orientation.Vertical
                                            _PanelSplitterRectangle.Location = New Point(.ClientRectangle.Width - SplitterWidth, 0)
                                            .Padding = New Padding(_PaddingNear.Left, _PaddingNear.Top, _PaddingNear.Right + SplitterWidth, _PaddingNear.Bottom)
                                    End Select
                            End Select
                        Finally
                            _Intern = False
                        End Try
                    End With
                End If
            Finally
                Select Case True
                    Case MyBase.Panel1Collapsed
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, False)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, True)
                    Case MyBase.Panel2Collapsed
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, True)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, False)
                    Case Else
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel1, ControlStyles.Selectable, False)
                        RenraRia.Dialog.Routinen.Controls.Hack.Style.SetStyle(Panel2, ControlStyles.Selectable, False)
                End Select
                RefreshControls(Me)
                ResumeLayoutForce()
                RaiseEvent CollapseStateChanged(Me, New WPSplitContainerCollapseEventArgs With {.Panel = Panel2, .PanelIndex = 2, .Collapsed = value})
            End Try
        End Set
    End Property

    Protected Property _FixedPanelHeight As Integer = 0

    Protected _FixedPanelWidth As Integer = 0

    <Description("Legt die absolute interne Höhe eines festen Panels fest.")>
    <DefaultValue(GetType(Integer), "0")>
    <Category("Behavior")>
    Public Property FixedPanelHeight As Integer
        Set(value As Integer)
            If value < 0 Then Exit Property
            Me._FixedPanelHeight = value
            EnforceFixedPanelSize()
        End Set
        Get
            Return _FixedPanelHeight
        End Get
    End Property

    <Description("Legt die absolute interne Breite eines festen Panels fest.")>
    <DefaultValue(GetType(Integer), "0")>
    <Category("Behavior")>
    Public Property FixedPanelWidth As Integer
        Set(value As Integer)
            If value < 0 Then Exit Property
            Me._FixedPanelWidth = value
            EnforceFixedPanelSize()
        End Set
        Get
            Return _FixedPanelWidth
        End Get
    End Property

    ''' <summary>
    ''' Erzwingt die Größe des festgelegten Pannels (gilt nicht bei aktuell ausgeblendeten Panele).
    ''' </summary>
    ''' <returns>True, wenn die Größe gesetzt wurde, ansonsten False.</returns>
    ''' <remarks></remarks>
    Public Function EnforceFixedPanelSize() As Boolean
        Select Case FixedPanel
            Case Windows.Forms.FixedPanel.Panel1
                Select Case Orientation
                    Case Windows.Forms.Orientation.Vertical
                        If Me._FixedPanelWidth > 0 Then
                            SplitterDistance = Me._FixedPanelWidth
                            Return True
                        End If
                    Case Windows.Forms.Orientation.Horizontal
                        If _FixedPanelHeight > 0 Then
                            SplitterDistance = _FixedPanelHeight
                            Return True
                        End If
                End Select
            Case Windows.Forms.FixedPanel.Panel2
                Select Case Orientation
                    Case Windows.Forms.Orientation.Vertical
                        If Me._FixedPanelWidth > 0 Then
                            Dim D As Integer = ClientSize.Width - _FixedPanelWidth - SplitterWidth - Panel2.Padding.Size.Width

                            If D >= 0 Then
                                SplitterDistance = D
                                Return True
                            End If
                        End If
                    Case Windows.Forms.Orientation.Horizontal
                        If _FixedPanelHeight > 0 Then
                            Dim D As Integer = ClientSize.Height - _FixedPanelHeight - SplitterWidth - Panel2.Padding.Size.Height

                            If D >= 0 Then
                                SplitterDistance = D
                                Return True
                            End If
                        End If
                End Select
            Case Windows.Forms.FixedPanel.None

        End Select
        Return False
    End Function

    Private Sub ThreadSafeLostFocus(ByVal Control As Control)
        If TypeOf Control Is ComboBox Then
            If Control.Focused = False Then
                DirectCast(Control, ComboBox).Select(0, 0)
                Control.Update()
            End If
        Else
            If Control.HasChildren Then
                For Each C As Control In Control.Controls
                    ThreadSafeLostFocus(C)
                Next
            End If
        End If
    End Sub

    Private Sub RefreshControls(ByVal Control As Control)
        If Not Me.IsDisposed Then
            Try
                If Me.IsHandleCreated Then
                    Dim Th As New Threading.Thread(AddressOf SafeThreadAction)

                    Th.CurrentCulture = My.Application.Culture
                    Th.Start(Control)
                Else
                    ThreadSafeLostFocus(Control)
                End If
            Catch
            End Try
        End If
    End Sub

    Private Delegate Sub CrossThreadAction(ByVal Control As Control)

    Private Sub SafeThreadAction(ByVal Choose As Object)
        Try
            Threading.Thread.Sleep(5)
            Invoke(New CrossThreadAction(AddressOf ThreadSafeLostFocus), Choose)
        Catch
        End Try
    End Sub

    Private _SrcSplitterColor As Color
    Private _SrcHotColor As Color
    Private _SrcParkColor As Color
    Private _SplitterDistance As Integer

    Private _SrcPanel1Collapsed As Boolean = False
    Private _SrcPanel2Collapsed As Boolean = False
    Private _SrcIsSplitterFixed As Boolean = False
    Private _SrcFixedPanel As FixedPanel
    Private _SrcSplitterWidth As Integer
    Private _SrcOrientation As Orientation

    Public Sub InitDefaults() Implements RenraRia.Initialization.Initable.InitDefaults
        _SrcSplitterColor = _SplitterColor
        _SrcHotColor = _HoverColor
        _SrcParkColor = _ParkColor

        Select Case FixedPanel
            Case Windows.Forms.FixedPanel.None
                _SplitterDistance = SplitterDistance
            Case Windows.Forms.FixedPanel.Panel1
                EnforceFixedPanelSize()
                _SplitterDistance = SplitterDistance
            Case Windows.Forms.FixedPanel.Panel2
                EnforceFixedPanelSize()
                Select Case Orientation
                    Case Windows.Forms.Orientation.Vertical
                        If _FixedPanelWidth = 0 Then
                            _SplitterDistance = ClientSize.Width - (SplitterDistance + SplitterWidth + _PaddingFar.Left + _PaddingFar.Right)
                        Else
                            _SplitterDistance = _FixedPanelWidth
                        End If
                    Case Windows.Forms.Orientation.Horizontal
                        If _FixedPanelHeight = 0 Then
                            _SplitterDistance = ClientSize.Height - (SplitterDistance + SplitterWidth + _PaddingFar.Top + _PaddingFar.Bottom)
                        Else
                            _SplitterDistance = _FixedPanelHeight
                        End If
                End Select
        End Select

        _SrcPanel1Collapsed = MyBase.Panel1Collapsed
        _SrcPanel2Collapsed = MyBase.Panel2Collapsed
        _SrcIsSplitterFixed = IsSplitterFixed
        _SrcFixedPanel = FixedPanel
        _SrcSplitterWidth = 6
        _SrcOrientation = MyBase.Orientation
    End Sub

    Public Sub LoadProperties(ByVal Section As INI.Section) Implements RenraRia.Initialization.Initable.LoadProperties
        Try
            SplitterColor = Color.FromName(Section.KeyExt(Name & "Color", _SrcSplitterColor.Name))
            ParkColor = Color.FromName(Section.KeyExt(Name & "ParkColor", _SrcParkColor.Name))
            HotColor = Color.FromName(Section.KeyExt(Name & "HotColor", _SrcHotColor.Name))
            If Section.KeyExists(Name & "SplitterWidth") Then
                SplitterWidth = CInt(DirectCast(Section.Key(Name & "SplitterWidth"), INI.Key).Value)
            End If
            If Section.KeyExists(Name & "Orientation") Then
                Orientation = CType(CInt(DirectCast(Section.Key(Name & "Orientation"), INI.Key).Value), Windows.Forms.Orientation)
            End If
            If Section.KeyExists(Name & "IsSplitterFixed") Then
                IsSplitterFixed = CBool(DirectCast(Section.Key(Name & "IsSplitterFixed"), INI.Key).Value)
            End If
            If Section.KeyExists(Name & "FixedPanel") Then
                FixedPanel = CType(CInt(DirectCast(Section.Key(Name & "FixedPanel"), INI.Key).Value), Windows.Forms.FixedPanel)
            End If
            If Section.KeyExists(Name & "Panel1Collapsed") Then
                Panel1Collapsed = CBool(DirectCast(Section.Key(Name & "Panel1Collapsed"), INI.Key).Value)
            End If
            If Section.KeyExists(Name & "Panel2Collapsed") Then
                Panel2Collapsed = CBool(DirectCast(Section.Key(Name & "Panel2Collapsed"), INI.Key).Value)
            End If
            If EnforceFixedPanelSize() = False Then
                Select Case FixedPanel
                    Case Windows.Forms.FixedPanel.None
                        If Section.KeyExists(Name & "SplitterDistance") = False Then Exit Sub
                        Try
                            Select Case Orientation
                                Case Windows.Forms.Orientation.Horizontal
                                    SplitterDistance = CInt(CDbl(DirectCast(Section.Key(Name & "SplitterDistance"), INI.Key).Value) / 1000000 * Height)
                                Case Else
                                    SplitterDistance = CInt(CDbl(DirectCast(Section.Key(Name & "SplitterDistance"), INI.Key).Value) / 1000000 * Width)
                            End Select
                        Catch
                        End Try
                    Case Windows.Forms.FixedPanel.Panel1
                        If IsSplitterFixed Then Exit Sub
                        SplitterDistance = CInt(Section.KeyExt(Name & "SplitterDistance", SplitterDistance))
                    Case Windows.Forms.FixedPanel.Panel2
                        Try
                            If Tag Is Nothing Then
                                Select Case Orientation
                                    Case Windows.Forms.Orientation.Horizontal
                                        If Not IsSplitterFixed Then
                                            SplitterDistance = ClientSize.Height - (CInt(DirectCast(Section.Key(Name & "FixedPanelSize"), INI.Key).Value) + SplitterWidth + _PaddingFar.Top + _PaddingFar.Bottom)
                                        End If
                                    Case Windows.Forms.Orientation.Vertical
                                        If Not IsSplitterFixed Then
                                            SplitterDistance = ClientSize.Width - (CInt(DirectCast(Section.Key(Name & "FixedPanelSize"), INI.Key).Value) + SplitterWidth + _PaddingFar.Left + _PaddingFar.Right)
                                        End If
                                End Select
                            Else
                                Select Case Orientation
                                    Case Windows.Forms.Orientation.Horizontal
                                        If Not IsSplitterFixed Then
                                            SplitterDistance = ClientSize.Height - (CInt(Tag) + SplitterWidth + _PaddingFar.Top + _PaddingFar.Bottom)
                                        End If
                                    Case Windows.Forms.Orientation.Vertical
                                        If Not IsSplitterFixed Then
                                            SplitterDistance = ClientSize.Width - (CInt(Tag) + SplitterWidth + _PaddingFar.Left + _PaddingFar.Right)
                                        End If
                                End Select
                            End If
                        Catch
                        End Try
                End Select
            End If
        Catch
        End Try
    End Sub

    Public Shadows Property Name As String
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Sub ResetProperties() Implements RenraRia.Initialization.Initable.ResetProperties
        SuspendLayout()
        Try
            SplitterColor = _SrcSplitterColor
            ParkColor = _SrcParkColor
            HotColor = _SrcHotColor
            FixedPanel = _SrcFixedPanel
            Panel1Collapsed = False
            Panel2Collapsed = False
            SplitterWidth = _SrcSplitterWidth
            Panel1Collapsed = _SrcPanel1Collapsed
            Panel2Collapsed = _SrcPanel2Collapsed
            IsSplitterFixed = _SrcIsSplitterFixed
            Orientation = _SrcOrientation
            Try
                If EnforceFixedPanelSize() = False Then
                    Select Case FixedPanel
                        Case Windows.Forms.FixedPanel.None
                            SplitterDistance = _SplitterDistance
                        Case Windows.Forms.FixedPanel.Panel1
                            SplitterDistance = _SplitterDistance
                        Case Windows.Forms.FixedPanel.Panel2
                            Select Case Orientation
                                Case Windows.Forms.Orientation.Horizontal
                                    SplitterDistance = ClientSize.Height - (_SplitterDistance + SplitterWidth + _PaddingFar.Top + _PaddingFar.Bottom)
                                Case Windows.Forms.Orientation.Vertical
                                    SplitterDistance = ClientSize.Width - (_SplitterDistance + SplitterWidth + _PaddingFar.Left + _PaddingFar.Right)
                            End Select
                    End Select
                End If
                ThreadSafeLostFocus(Me)
            Catch
            End Try
        Finally
            ResumeLayout()
        End Try
    End Sub

    Public Sub SaveProperties(ByVal Section As INI.Section) Implements RenraRia.Initialization.Initable.SaveProperties
        Section.Key(Name & "Color") = SplitterColor.Name
        Section.Key(Name & "ParkColor") = ParkColor.Name
        Section.Key(Name & "HotColor") = HotColor.Name
        Select Case FixedPanel
            Case Windows.Forms.FixedPanel.None
                Select Case Orientation
                    Case Windows.Forms.Orientation.Horizontal
                        Section.Key(Name & "SplitterDistance") = CStr((SplitterDistance / Me.Height) * 1000000)
                    Case Else
                        Section.Key(Name & "SplitterDistance") = CStr((SplitterDistance / Me.Width) * 1000000)
                End Select
            Case Windows.Forms.FixedPanel.Panel1
                Section.Key(Name & "FixedPanelSize") = CStr(SplitterDistance)
            Case Windows.Forms.FixedPanel.Panel2
                Select Case Orientation
                    Case Windows.Forms.Orientation.Horizontal
                        Section.Key(Name & "FixedPanelSize") = CStr(ClientSize.Height - SplitterDistance - SplitterWidth - _PaddingFar.Left - _PaddingFar.Right)
                    Case Windows.Forms.Orientation.Vertical
                        Section.Key(Name & "FixedPanelSize") = CStr(ClientSize.Width - SplitterDistance - SplitterWidth - _PaddingFar.Top - _PaddingFar.Bottom)
                End Select
        End Select
        Section.Key(Name & "Panel1Collapsed") = MyBase.Panel1Collapsed
        Section.Key(Name & "Panel2Collapsed") = MyBase.Panel2Collapsed
        Section.Key(Name & "IsSplitterFixed") = IsSplitterFixed
        Section.Key(Name & "FixedPanel") = CStr(FixedPanel)
        Section.Key(Name & "SplitterWidth") = SplitterWidth
        Section.Key(Name & "Orientation") = CStr(Orientation)
    End Sub

    Public ReadOnly Property SourceType As Type Implements RenraRia.Initialization.Initable.SourceType
        Get
            Return Me.GetType
        End Get
    End Property

    Private _DoInit As Boolean = False
    Public Property DoInit As Boolean Implements RenraRia.Initialization.Initable.DoInit
        Get
            Return _DoInit
        End Get
        Set(ByVal value As Boolean)
            _DoInit = value
        End Set
    End Property

End Class
