' Shows a custom message box as a Windows Forms dialog. The constructor sizes the message area
' from the measured text, picks the icon, taskbar state and visible buttons from flag values, and
' settles the default button. When shown, the dialog places itself over its view parent or the
' screen, focuses the default button and moves the mouse onto it, plays a system sound and starts
' an optional auto-close timer. A button click or the timer tick stores an eButton result
' (readable through DialogResultEx), raises Result, reports to the shared OnEventMessage hook and
' closes the form.
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.MessageBox

Public Class dlgMessage
    Private _Message As String
    ''' <summary>
    ''' Used both to measure the text in the constructor and to draw it in txtMessage_Paint, so the
    ''' two must stay identical or the drawn text will no longer fit the measured size.
    ''' </summary>
    Private _TextFlags As TextFormatFlags = TextFormatFlags.TextBoxControl Or TextFormatFlags.ExpandTabs Or TextFormatFlags.WordBreak
    ''' <summary>
    ''' Holds the requested button flags, or Ok when none of the requested flags matched a button,
    ''' and is passed on in every OnEventMessage notification.
    ''' </summary>
    Private _Buttons As RenraRia.MessageBox.eButton
    ''' <summary>
    ''' Stays Nothing unless the taskbar API is supported and the OS check passes, so every taskbar
    ''' call below is guarded by a null test.
    ''' </summary>
    Private _tba As TaskbarManager
    Public Event Result(ByVal Result As RenraRia.MessageBox.eButton)
    Public Sub New(ByVal Message As String, Optional Title As String = "", Optional ByVal Icon As eIcon = eIcon.None, Optional Buttons As eButton = eButton.Ok, Optional DefaultButton As eButton = eButton.None, Optional HelpText As String = "", Optional ByVal ViewParent As System.Windows.Forms.IWin32Window = Nothing, Optional ByVal Timer As Single = 0)
        Me.ViewParent = Nothing
        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._ViewParent = ViewParent
        Me.DoubleBuffered = True

        If TaskbarManager.IsPlatformSupported Then
            ' Taskbar progress and overlay features are only used when the OS helper reports
            ' Windows 7 or later.
            If RenraRia.Dialog.Routinen.OperatingSystem.WhichOS >= RenraRia.Dialog.Routinen.OS.Windows7 Then
                _tba = TaskbarManager.Instance
            End If
        End If

        Dim ProbeScreen As Rectangle = System.Windows.Forms.Screen.GetWorkingArea(Point.Empty)
        Dim ProbeScreenWindowRect As Rectangle = System.Windows.Forms.Screen.GetWorkingArea(Point.Empty)
        ' The text is measured with a width limit of half the working area of the screen at (0,0),
        ' minus the border width and the space the dialog layout adds around the text, so long
        ' messages wrap instead of widening the dialog; the height limit is the full working-area
        ' height.
        Me.txtMessage.Size = TextRenderer.MeasureText(Message, System.Drawing.SystemFonts.MessageBoxFont, New Size((ProbeScreenWindowRect.Width \ 2) - System.Windows.Forms.SystemInformation.BorderSize.Width - (ClientSize.Width - Me.TableLayoutDialog.Width), ProbeScreenWindowRect.Height), _TextFlags)
        Me._Message = Message

        ' An empty or missing title falls back to the application's product name.
        If String.IsNullOrEmpty(Title) Then
            Me.Text = Application.ProductName
        Else
            Me.Text = Title
        End If

        Me.Symbol.SizeMode = PictureBoxSizeMode.Zoom

        Me.mv_Icon = Icon
        ' Each icon sets the picture, the form icon and a taskbar progress state (Normal, Error or
        ' Paused), which only shows as a coloured bar once Shown fills the bar; calling Me.Handle
        ' here creates the window handle early.
        Select Case Icon
            Case eIcon.None
                ' With no icon the picture box collapses to zero width and the dialog is hidden
                ' from the taskbar.
                Me.Symbol.Width = 0
                Me.Symbol.Margin = New Padding(0, 10, 0, 10)
                Me.ShowInTaskbar = False
            Case eIcon.Asterisk
                Symbol.Image = System.Drawing.SystemIcons.Asterisk.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Asterisk
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Case eIcon.Information
                Symbol.Image = System.Drawing.SystemIcons.Information.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Information
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Case eIcon.Hand
                Symbol.Image = System.Drawing.SystemIcons.Error.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Error
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Error, Me.Handle)
            Case eIcon.[Stop]
                Symbol.Image = System.Drawing.SystemIcons.Hand.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Hand
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Paused, Me.Handle)
            Case eIcon.Error
                Symbol.Image = System.Drawing.SystemIcons.Error.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Error
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Error, Me.Handle)
            Case eIcon.Exclamation
                Symbol.Image = System.Drawing.SystemIcons.Exclamation.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Exclamation
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Paused, Me.Handle)
            Case eIcon.Warning
                Symbol.Image = System.Drawing.SystemIcons.Warning.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Warning
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Paused, Me.Handle)
            Case eIcon.Question
                Symbol.Image = System.Drawing.SystemIcons.Question.ToBitmap()
                Me.Icon = System.Drawing.SystemIcons.Question
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Case eIcon.Shield
                Symbol.Image = System.Drawing.SystemIcons.Shield.ToBitmap
                Me.Icon = System.Drawing.SystemIcons.Shield
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Paused, Me.Handle)
            Case eIcon.WinLogo
                Symbol.Image = System.Drawing.SystemIcons.WinLogo.ToBitmap
                Me.Icon = System.Drawing.SystemIcons.WinLogo
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Case eIcon.MyApplication
                Symbol.Image = System.Drawing.SystemIcons.Application.ToBitmap
                Me.Icon = System.Drawing.SystemIcons.Application
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Case eIcon.Application
                Me.Icon = RenraRia.MessageBox.Message.ApplicationIcon
                Symbol.Image = Me.Icon.ToBitmap
                If _tba IsNot Nothing Then _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
        End Select

        _Buttons = Buttons

        ' Each button's Tag holds its numeric eButton flag; a button is kept visible only when
        ' that flag is set in Buttons. Later matches override earlier Accept/Cancel choices, so
        ' Yes|No|Cancel gives Accept=Yes and Cancel=No, while Abort|Retry|Ignore gives
        ' Accept=Retry and Cancel=Abort.
        Dim ButtonCollection As New Generic.List(Of Button)
        If Buttons And CInt(Me.cmdYes.Tag) Then
            Me.AcceptButton = Me.cmdYes
            ButtonCollection.Add(cmdYes)
        Else
            Me.cmdYes.Visible = False
        End If
        If Buttons And CInt(Me.cmdNo.Tag) Then
            Me.CancelButton = Me.cmdNo
            ButtonCollection.Add(cmdNo)
        Else
            Me.cmdNo.Visible = False
        End If
        If Buttons And CInt(Me.cmdAll.Tag) Then
            ButtonCollection.Add(cmdAll)
        Else
            Me.cmdAll.Visible = False
        End If
        If Buttons And CInt(Me.cmdOk.Tag) Then
            Me.AcceptButton = Me.cmdOk
            ButtonCollection.Add(cmdOk)
        Else
            Me.cmdOk.Visible = False
        End If
        If Buttons And CInt(Me.cmdCancel.Tag) Then
            ' Cancel becomes the Escape button only when No is not also shown.
            If Not ButtonCollection.Contains(cmdNo) Then Me.CancelButton = Me.cmdCancel
            ButtonCollection.Add(cmdCancel)
        Else
            Me.cmdCancel.Visible = False
        End If
        If Buttons And CInt(Me.cmdAbort.Tag) Then
            Me.CancelButton = Me.cmdAbort
            ButtonCollection.Add(cmdAbort)
        Else
            Me.cmdAbort.Visible = False
        End If
        If Buttons And CInt(Me.cmdRetry.Tag) Then
            Me.AcceptButton = Me.cmdRetry
            ButtonCollection.Add(cmdRetry)
        Else
            Me.cmdRetry.Visible = False
        End If
        If Buttons And CInt(Me.cmdIgnore.Tag) Then
            ButtonCollection.Add(cmdIgnore)
        Else
            Me.cmdIgnore.Visible = False
        End If
        If Buttons And CInt(Me.cmdHelp.Tag) Then
            ButtonCollection.Add(cmdHelp)
        Else
            Me.cmdHelp.Visible = False
        End If

        ' If no requested flag matched, a lone Ok button is shown and answers both Enter and
        ' Escape; a single Ok also closes on Escape.
        Select Case ButtonCollection.Count
            Case 0
                Me.cmdOk.Visible = True
                Me.AcceptButton = Me.cmdOk
                Me.CancelButton = Me.cmdOk
                ButtonCollection.Add(cmdOk)
                _Buttons = eButton.Ok
            Case 1 'Only used for one Button (like Ok, Cancel or Help)
                If ButtonCollection.Contains(cmdOk) Then
                    Me.CancelButton = Me.cmdOk
                End If
        End Select

        'Default Button
        Me.mv_Default = DefaultButton
        ' Without an explicit default, the shown button in the lowest column of the button panel
        ' becomes the default; 100 is only a starting value above any column, and the search stops
        ' early at column 0. The collection is never empty here, because the zero-button case adds
        ' Ok.
        If mv_Default = eButton.None Then
            Dim MinButton As Button = Nothing
            Dim ColumnID As Integer = 100
            For Each Button As Button In ButtonCollection
                If Me.TableLayoutButtons.GetColumn(Button) < ColumnID Then
                    ColumnID = Me.TableLayoutButtons.GetColumn(Button)
                    MinButton = Button
                    If ColumnID = 0 Then Exit For
                End If
            Next
            mv_Default = CInt(MinButton.Tag)
        End If

        Me.mv_HelpText = HelpText

        ' The layout must be computed first, so the form can be resized to wrap it exactly.
        Me.TableLayoutDialog.PerformLayout()

        ' The outer size minus the client size is the frame thickness, so adding the layout
        ' panel's size makes the client area match the panel; for example an outer width of 416
        ' with client width 400 and a panel width of 350 gives 366.
        Me.Size = New Size(Me.Width - Me.ClientSize.Width + Me.TableLayoutDialog.Width, Me.Height - Me.ClientSize.Height + Me.TableLayoutDialog.Height)
        Dim TextWidth As Integer = Me.TableLayoutText.Width
        Dim TextHeight As Integer = Me.TableLayoutText.Height

        ' The text panel keeps its measured height but stops auto-sizing and is stretched to the
        ' full client width.
        Me.TableLayoutText.AutoSize = False
        Me.TableLayoutText.Height = TextHeight
        Me.TableLayoutText.Width = ClientSize.Width

        ' Announces the opening dialog (first argument True) to the shared message hook, including
        ' whether a timer was requested.
        RenraRia.MessageBox.Message.OnEventMessage(Me, New RenraRia.MessageBox.Message.MessageEventArgs(True, Me.Icon, _Buttons, Me.mv_Default, Me.Text, Timer > 0, Me._ViewParent))

        If Timer > 0.0 Then
            ' The timer is only created here; it does not run until the dialog is shown.
            Me.Timer = Timer
        End If
    End Sub
    ''' <summary>
    ''' Auto-close timer; Nothing means no countdown is pending, and every path that ends the
    ''' countdown stops, disposes and clears it.
    ''' </summary>
    Private WithEvents _Timer As System.Windows.Forms.Timer

    Public WriteOnly Property Timer As Single
        Set(value As Single)
            ' Values below 0.1 seconds create no timer; seconds become milliseconds, so 2.5 gives
            ' an interval of 2500.
            If value >= 0.1F Then
                Me._Timer = New System.Windows.Forms.Timer
                Me._Timer.Interval = CInt(value * 1000)
            End If
        End Set
    End Property

    Private Sub TimerExecute(sender As Object, e As EventArgs) Handles _Timer.Tick
        Me._Timer.Stop()
        Me._Timer.Dispose()
        Me._Timer = Nothing
        ' The timeout result combines the Timer flag with the default button, so with default Ok
        ' the caller receives Timer|Ok and can tell an automatic close from a click.
        Me._Result = eButton.Timer Or Me.mv_Default
        If Me._tba IsNot Nothing Then Me._tba.SetProgressState(TaskbarProgressBarState.NoProgress)
        RaiseEvent Result(Me._Result)
        RenraRia.MessageBox.Message.OnEventMessage(Me, New RenraRia.MessageBox.Message.MessageEventArgs(False, Icon, _Buttons, Me.mv_Default, Me.Text, If(Me._Timer Is Nothing, False, True), Me._ViewParent))
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pressing the mouse on any answer button cancels the countdown at once, even if the click is
    ''' later released elsewhere and never fires.
    ''' </summary>
    Private Sub DialogMouseDown(sender As Object, e As MouseEventArgs) Handles cmdOk.MouseDown, cmdAbort.MouseDown, cmdYes.MouseDown, cmdNo.MouseDown, cmdAll.MouseDown, cmdCancel.MouseDown, cmdRetry.MouseDown, cmdIgnore.MouseDown
        If Me._Timer IsNot Nothing Then
            Me._Timer.Stop()
            Me._Timer.Dispose()
            Me._Timer = Nothing
        End If
    End Sub

    Protected _Result As eButton

    Public ReadOnly Property DialogResultEx As eButton
        Get
            Return Me._Result
        End Get
    End Property

    ''' <summary>
    ''' The timer is stopped first so a tick cannot produce a second result after the click.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As EventArgs) Handles cmdOk.Click, cmdCancel.Click, cmdAbort.Click, cmdYes.Click, cmdNo.Click, cmdAll.Click, cmdRetry.Click, cmdIgnore.Click
        If Me._Timer IsNot Nothing Then
            Me._Timer.Stop()
            Me._Timer.Dispose()
            Me._Timer = Nothing
        End If
        ' The result is the clicked button's Tag flag, the same value used to decide its
        ' visibility.
        Me._Result = CInt(DirectCast(sender, Button).Tag)
        If Me._tba IsNot Nothing Then
            Try
                ' An InvalidOperationException from clearing the taskbar state is ignored so the
                ' click still completes.
                Me._tba.SetProgressState(TaskbarProgressBarState.NoProgress)
            Catch ex As InvalidOperationException
            End Try
        End If
        ' Result is raised before the closing notification and Close, so handlers can read
        ' DialogResultEx while the form is still open.
        RaiseEvent Result(Me._Result)
        RenraRia.MessageBox.Message.OnEventMessage(Me, New RenraRia.MessageBox.Message.MessageEventArgs(False, Icon, _Buttons, Me.mv_Default, Me.Text, If(Me._Timer Is Nothing, False, True), Me._ViewParent))
        Me.Close()
    End Sub

    Private mv_HelpText As String
    Private Sub HelpClick(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' Help opens a standard message box owned by this dialog and leaves the dialog open, so no
        ' result is set.
        System.Windows.Forms.MessageBox.Show(Me, Me.mv_HelpText, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' The eButton flag of the default button, chosen in the constructor and used by Shown for
    ''' focus and by the timer for the timeout result.
    ''' </summary>
    Private mv_Default As eButton

    Public Property ViewParent As System.Windows.Forms.IWin32Window

    ''' <summary>
    ''' Wired to the form and every button because key presses go to the focused button.
    ''' </summary>
    Private Sub Help(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, cmdOk.KeyDown, cmdAbort.KeyDown, cmdYes.KeyDown, cmdNo.KeyDown, cmdAll.KeyDown, cmdHelp.KeyDown, cmdCancel.KeyDown, cmdRetry.KeyDown, cmdIgnore.KeyDown
        Select Case CType(e.KeyData, Keys)
            ' Ctrl+C or Ctrl+Insert copies the title, the message and the visible button captions
            ' to the clipboard, each block separated by a rule of 27 '=' characters; the captions
            ' are tab-separated with their '&' mnemonic markers removed.
            Case Keys.Control + Keys.C, Keys.Control + Keys.Insert
                Dim Buttons As New Generic.List(Of String)
                For Each CurButton As Control In Me.TableLayoutButtons.Controls

                    If CurButton.Visible = False Then Continue For

                    Buttons.Add(CurButton.Text)
                Next
                System.Windows.Forms.Clipboard.SetText(New String(ChrW(61), 27) & vbNewLine & Me.Text & vbNewLine & New String(ChrW(61), 27) & vbNewLine & _Message & vbNewLine & New String(ChrW(61), 27) & vbNewLine & (String.Join(ChrW(9) & vbNullString, Buttons)).Replace("&", "") & vbNewLine & New String(ChrW(61), 27))
        End Select
    End Sub

    Private mv_Icon As eIcon

    Private Sub dlgMessage_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Without a view parent, the dialog is centred using the size of the working area of the
        ' screen it is on; every other path that cannot position itself jumps back to this label.
        If _ViewParent Is Nothing Then
CenterScreen:
            Dim Bounds As Rectangle = Screen.GetWorkingArea(Me.Location)
            Me.Location = New Point((Bounds.Width >> 1) - (Me.Width >> 1), (Bounds.Height >> 1) - (Me.Height >> 1))
        Else
            If TypeOf _ViewParent Is System.Windows.Forms.Form Then
                Dim _ViewParent2 As Form = DirectCast(_ViewParent, Form)
                ' For an MDI child, the centre is computed in the MDI parent's client coordinates,
                ' converted to screen coordinates and pushed down by twice the height of the
                ' parent's main menu strip.
                If _ViewParent2.IsMdiChild Then
                    Dim WindowRect As Point = New Point((_ViewParent2.Width >> 1) + _ViewParent2.Left - (Me.Width >> 1), (_ViewParent2.Height >> 1) + _ViewParent2.Top - (Me.Height >> 1))
                    WindowRect = _ViewParent2.MdiParent.PointToScreen(WindowRect)

                    If _ViewParent2.MdiParent.MainMenuStrip IsNot Nothing Then
                        WindowRect.Y += _ViewParent2.MdiParent.MainMenuStrip.Height << 1
                    End If

                    Me.Location = WindowRect
                Else
                    Me.Location = New Point((_ViewParent2.Width >> 1) + _ViewParent2.Left - (Me.Width >> 1), (_ViewParent2.Height >> 1) + _ViewParent2.Top - (Me.Height >> 1))
                End If
                _ViewParent2 = Nothing
            Else
                If TypeOf _ViewParent Is System.Windows.Forms.Control Then
                    Dim _ViewParent2 As Control = DirectCast(_ViewParent, Control)
                    Try
                        ' A plain control's location is relative to its parent, so it is converted
                        ' to screen coordinates through Parent; an InvalidOperationException falls
                        ' back to screen centring.
                        Dim WindowRect As Rectangle = New Rectangle(_ViewParent2.Parent.PointToScreen(_ViewParent2.Location), _ViewParent2.Size)
                        Me.Location = New Point((WindowRect.Width >> 1) + WindowRect.X - (Me.Width >> 1), (WindowRect.Height >> 1) + WindowRect.Y - (Me.Height >> 1))
                    Catch ex As InvalidOperationException
                        GoTo CenterScreen
                    End Try
                    _ViewParent2 = Nothing
                Else
                    GoTo CenterScreen
                End If
            End If
        End If
        ' The button whose Tag matches the default flag gets focus, becomes the AcceptButton, is
        ' drawn as the default and receives the mouse cursor at its centre; for example a button
        ' at (80,4) sized 75x23 puts the cursor at (117,15) in panel coordinates before conversion
        ' to screen coordinates.
        For Each tCurButton As Button In Me.TableLayoutButtons.Controls
            If CInt(tCurButton.Tag) = mv_Default Then
                tCurButton.Focus()
                Me.AcceptButton = tCurButton
                tCurButton.NotifyDefault(True)
                Dim Location As Point = tCurButton.Location
                Location.X += tCurButton.Width >> 1
                Location.Y += tCurButton.Height >> 1
                Location = Me.TableLayoutButtons.PointToScreen(Location)
                Cursor.Position = Location
            End If
            ' Every button in the panel gets the system message-box font, whether or not it is
            ' visible.
            tCurButton.Font = System.Drawing.SystemFonts.MessageBoxFont
        Next

        ' Stop and Error both play the Hand sound, Warning plays Exclamation, and icons without
        ' their own case (Shield, WinLogo and both application icons) fall through to Beep.
        Select Case mv_Icon
            Case eIcon.Asterisk, eIcon.Information
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
            Case eIcon.Hand
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
            Case eIcon.Error
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
            Case eIcon.Exclamation
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
            Case eIcon.Question
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Question)
            Case eIcon.[Stop]
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
            Case eIcon.Warning
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
            Case eIcon.None
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
            Case Else
                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
        End Select

        If _tba IsNot Nothing Then
            ' A full bar (1 of 1) makes the progress state chosen in the constructor visible as a
            ' solid coloured bar; the overlay icon is only set when the dialog appears in the
            ' taskbar.
            Me._tba.SetProgressValue(1, 1, Me.Handle)
            If ShowInTaskbar Then _tba.SetOverlayIcon(Me.Handle, Me.Icon, Me.Text)
        End If

        ' Starting the countdown last means it only begins once the dialog has been placed and
        ' shown.
        If Not Me._Timer Is Nothing Then
            Me._Timer.Start()
        End If
    End Sub

    Private Sub txtMessage_Paint(sender As Object, e As PaintEventArgs) Handles txtMessage.Paint
        ' The control's Bounds are in its parent's coordinates, so the location is reset to the
        ' origin before drawing the message with the same font and flags used for measuring.
        Dim ProbeRect As Rectangle = txtMessage.Bounds
        ProbeRect.Location = Point.Empty
        TextRenderer.DrawText(e.Graphics, _Message, System.Drawing.SystemFonts.MessageBoxFont, ProbeRect, SystemColors.WindowText, SystemColors.Window, _TextFlags)
    End Sub
End Class
