' Builds a custom message box: the constructor turns icon and button flag values into visible
' controls, chooses which buttons answer Enter and Escape and which is the default, sizes the form
' to its layout and announces the open through RenraRia.MessageBox.Message.OnEventMessage. On
' Shown the form centres on its parent form, parent control or the screen, focuses the default
' button, moves the cursor onto it, plays a sound for the icon and starts any countdown. A button
' click or the countdown ending stores _Result, raises Result, announces the close and closes the
' form; a mouse press on an answer button cancels the countdown.
Option Strict On
Option Explicit On

Imports System.Media

Partial Public Class dlgMessage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised on each close path before the close notification: from HandleResult with the clicked
    ''' button's Tag value, or from the timer tick with the Timer flag combined with the default
    ''' button.
    ''' </summary>
    Public Event Result(ByVal buttonResult As RenraRia.MessageBox.eButton)

    ''' <summary>
    ''' Only Message is required. Timeout is in seconds, and a value of 0 or less leaves the dialog
    ''' without a countdown. view_parent decides where the dialog is centred when shown.
    ''' </summary>
    Public Sub New(ByVal Message As String,
                   Optional ByVal Title As String = "",
                   Optional ByVal Icon As RenraRia.MessageBox.eIcon = RenraRia.MessageBox.eIcon.None,
                   Optional ByVal Buttons As RenraRia.MessageBox.eButton = RenraRia.MessageBox.eButton.Ok,
                   Optional ByVal DefaultButton As RenraRia.MessageBox.eButton = RenraRia.MessageBox.eButton.None,
                   Optional ByVal HelpText As String = "",
                   Optional ByVal view_parent As IWin32Window = Nothing,
                   Optional ByVal Timeout As Single = 0.0F)

        ' ViewParent is auto-implemented, so _ViewParent is its backing field; the assignment
        ' below fills it, and Shown and every notification read it.
        ViewParent = Nothing

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Store view parent
        _ViewParent = view_parent

        ' Double buffering is on because txtMessage is drawn by its own Paint handler rather than
        ' by the control.
        DoubleBuffered = True

        ' Adjust label for word wrap, etc.
        txtMessage.Size = TextRenderer.MeasureText(Message, SystemFonts.MessageBoxFont, New Drawing.Size(200, 100), _TextFlags)

        ' Store passed message
        _Message = Message

        ' Adjust title bar
        If String.IsNullOrEmpty(Title) Then
            Me.Text = Application.ProductName
        Else
            Me.Text = Title
        End If

        ' Need to manually control ability to set size
        Symbol.SizeMode = PictureBoxSizeMode.AutoSize

        ' Set the image
        mv_Icon = Icon
        ' Each icon value sets both the picture beside the text and the title-bar icon; Stop
        ' reuses the Error icon. For None the picture collapses to zero width, keeping only
        ' vertical margin, and the form stays out of the taskbar. A value outside these cases
        ' leaves both unchanged.
        Select Case Icon
            Case RenraRia.MessageBox.eIcon.None
                Symbol.Width = 0
                Symbol.Margin = New Padding(0, 10, 0, 10)
                Me.ShowInTaskbar = False
            Case RenraRia.MessageBox.eIcon.Asterisk
                Symbol.Image = SystemIcons.Asterisk.ToBitmap
                Me.Icon = SystemIcons.Asterisk
            Case RenraRia.MessageBox.eIcon.Information
                Symbol.Image = SystemIcons.Information.ToBitmap
                Me.Icon = SystemIcons.Information
            Case RenraRia.MessageBox.eIcon.Error
                Symbol.Image = SystemIcons.Error.ToBitmap
                Me.Icon = SystemIcons.Error
            Case RenraRia.MessageBox.eIcon.Hand
                Symbol.Image = SystemIcons.Hand.ToBitmap
                Me.Icon = SystemIcons.Hand
            Case RenraRia.MessageBox.eIcon.Stop
                Symbol.Image = SystemIcons.Error.ToBitmap
                Me.Icon = SystemIcons.Error
            Case RenraRia.MessageBox.eIcon.Exclamation
                Symbol.Image = SystemIcons.Exclamation.ToBitmap
                Me.Icon = SystemIcons.Exclamation
            Case RenraRia.MessageBox.eIcon.Warning
                Symbol.Image = SystemIcons.Warning.ToBitmap
                Me.Icon = SystemIcons.Warning
            Case RenraRia.MessageBox.eIcon.Question
                Symbol.Image = SystemIcons.Question.ToBitmap
                Me.Icon = SystemIcons.Question
            Case RenraRia.MessageBox.eIcon.Shield
                Symbol.Image = SystemIcons.Shield.ToBitmap
                Me.Icon = SystemIcons.Shield
            Case RenraRia.MessageBox.eIcon.WinLogo
                Symbol.Image = SystemIcons.WinLogo.ToBitmap
                Me.Icon = SystemIcons.WinLogo
            Case RenraRia.MessageBox.eIcon.Application
                Symbol.Image = SystemIcons.Application.ToBitmap
                Me.Icon = SystemIcons.Application
        End Select

        ' Remember what buttons were passed
        _Buttons = Buttons

        ' Display the buttons according to passed enums
        Dim visible_buttons As New List(Of Button)
        ' Each button's Tag holds its own flag value, so a button is shown only when its bit is
        ' set in Buttons. AcceptButton and CancelButton are assigned as the checks run, so later
        ' buttons win: Enter ends as Retry, else Ok, else Yes; Escape ends as Abort, else No, else
        ' Cancel. For example Yes|No|Cancel gives Enter to Yes and Escape to No, and
        ' Abort|Retry|Ignore gives Enter to Retry and Escape to Abort.
        If (Buttons And CInt(cmdYes.Tag)) = 0 Then
            ' Hide Yes button
            cmdYes.Visible = False
        Else
            ' Make Yes the acceptButton
            Me.AcceptButton = cmdYes

            visible_buttons.Add(cmdYes)
        End If

        If (Buttons And CInt(cmdNo.Tag)) = 0 Then
            ' Hide No button
            cmdNo.Visible = False
        Else
            ' Make No the default Cancel button
            Me.CancelButton = cmdNo

            visible_buttons.Add(cmdNo)
        End If

        If (Buttons And CInt(cmdAll.Tag)) = 0 Then
            ' Hide All button
            cmdAll.Visible = False
        Else
            visible_buttons.Add(cmdAll)
        End If

        If (Buttons And CInt(cmdOk.Tag)) = 0 Then
            ' Hide Ok button
            cmdOk.Visible = False
        Else
            ' Make Ok the default button
            Me.AcceptButton = cmdOk

            visible_buttons.Add(cmdOk)
        End If

        If (Buttons And CInt(cmdCancel.Tag)) = 0 Then
            ' Hide Cancel button
            cmdCancel.Visible = False
        Else
            ' Make Cancel the default cancel button unless No is shown
            If visible_buttons.Contains(cmdNo) = False Then
                Me.CancelButton = cmdCancel
            End If
            visible_buttons.Add(cmdCancel)
        End If

        If (Buttons And CInt(cmdAbort.Tag)) = 0 Then
            ' Hide Abort button
            cmdAbort.Visible = False
        Else
            ' Make Abort the default cancel button
            Me.CancelButton = cmdAbort

            visible_buttons.Add(cmdAbort)
        End If

        If (Buttons And CInt(cmdRetry.Tag)) = 0 Then
            ' Hide Retry button
            cmdRetry.Visible = False
        Else
            ' Make Retry the default button
            Me.AcceptButton = cmdRetry

            visible_buttons.Add(cmdRetry)
        End If

        ' Ignore is never made the Accept or Cancel button.
        If (Buttons And CInt(cmdIgnore.Tag)) = 0 Then
            cmdIgnore.Visible = False
        Else
            visible_buttons.Add(cmdIgnore)
        End If

        ' Help is added to visible_buttons, so it can become the default button, but it is not
        ' wired to HandleResult or the timer-stop handler; it only opens the help text.
        If (Buttons And CInt(cmdHelp.Tag)) = 0 Then
            ' Hide Help button
            cmdHelp.Visible = False
        Else
            visible_buttons.Add(cmdHelp)
        End If

        ' When no bit matched any button, Ok is forced visible and answers both Enter and Escape,
        ' and _Buttons is rewritten to Ok so clients are told what is actually shown. This also
        ' keeps visible_buttons non-empty for the default-button search below.
        If visible_buttons.Count = 0 Then
            cmdOk.Visible = True
            Me.AcceptButton = cmdOk
            Me.CancelButton = cmdOk
            visible_buttons.Add(cmdOk)
            _Buttons = RenraRia.MessageBox.eButton.Ok
        ElseIf visible_buttons.Count = 1 Then
            ' A lone Ok also answers Escape, so closing with Escape yields the Ok result.
            If visible_buttons.Contains(cmdOk) Then
                Me.CancelButton = cmdOk
            End If
        End If

        Me.mv_Default = DefaultButton
        ' With no default given, the visible button in the lowest TableLayoutButtons column wins;
        ' the search starts at 100, so only columns below that count, and it stops early at column
        ' 0. For example buttons in columns 2 and 4 make the column-2 button the default. pDefault
        ' stays Nothing only if no visible button sits in a column below 100.
        If mv_Default = RenraRia.MessageBox.eButton.None Then
            ' Make the default button the left-most control
            Dim pDefault As Button = Nothing
            Dim iHorizontal As Integer = 100
            For Each btn As Button In visible_buttons
                If Me.TableLayoutButtons.GetColumn(btn) < iHorizontal Then
                    iHorizontal = Me.TableLayoutButtons.GetColumn(btn)
                    pDefault = btn

                    If iHorizontal = 0 Then Exit For
                End If
            Next

            ' Fix default enum
            mv_Default = CType(pDefault.Tag, RenraRia.MessageBox.eButton)
        End If

        ' Set help text
        Me.mv_HelpText = HelpText

        ' Don't want controls resizing after we start moving things about!
        TableLayoutDialog.PerformLayout()

        ' Tune in the Dialog
        Me.Size = New Drawing.Size(Me.Width - ClientSize.Width + TableLayoutDialog.Width, _
                                   Me.Height - ClientSize.Height + TableLayoutDialog.Height)

        ' The form size just set is the layout's size plus the gap between outer and client size,
        ' that is the border and title bar. The text area is then taken out of auto-sizing and
        ' pinned at its laid-out height and the full client width, so later layout passes leave it
        ' alone.
        Dim width As Integer = TableLayoutText.Width
        Dim height As Integer = TableLayoutText.Height

        TableLayoutText.AutoSize = False
        TableLayoutText.Height = height
        TableLayoutText.Width = ClientSize.Width

        ' Notify our clients of our display request / adjustments
        RenraRia.MessageBox.Message.OnEventMessage(Me, New RenraRia.MessageBox.Message.MessageEventArgs(True, _
                                                                                                            Me.Icon, _
                                                                                                            _Buttons, Me.mv_Default, _
                                                                                                            Me.Text, _
                                                                                                            (Timeout > 0.0F), _
                                                                                                            _ViewParent))

        ' If client specified, activate timeout feature
        If Timeout > 0.0F Then
            ' The Timer setter only creates the timer; it is started in dlgMessage_Shown, so the
            ' countdown begins once the dialog is visible.
            Me.Timer = Timeout
        End If

    End Sub

#Region "Timer Support"

    ''' <summary>
    ''' Exists only while a countdown is pending; each path that stops it also disposes it and sets
    ''' it to Nothing, which is how the other handlers tell that the countdown has ended.
    ''' </summary>
    Private WithEvents _Timer As System.Windows.Forms.Timer


    ''' <param name="seconds">Number of seconds before the boxForm disappears.</param>
    Public WriteOnly Property Timer() As Single
        Set(ByVal seconds As Single)
            ' Values under a tenth of a second create no timer. The interval is in milliseconds,
            ' so 2.5 seconds gives 2500, with any fraction of a millisecond rounded by CType.
            If seconds < 0.1F Then Return

            Me._Timer = New System.Windows.Forms.Timer
            _Timer.Interval = CType(seconds * 1000, Integer)
        End Set
    End Property

    ''' <summary>
    ''' Ends the countdown by answering with the default button: the result is the Timer flag OR'd
    ''' with mv_Default, so a default of Ok gives Timer Or Ok and callers can tell a timed-out
    ''' answer from a click. The timer is stopped and cleared first so it cannot tick again while
    ''' the close runs, and because _Timer is already Nothing, the close notification reports no
    ''' active timer.
    ''' </summary>
    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer.Tick
        ' Disable timer
        _Timer.Stop()
        _Timer.Dispose()
        _Timer = Nothing

        ' Populate Result property
        _Result = CType(RenraRia.MessageBox.eButton.Timer Or mv_Default, RenraRia.MessageBox.eButton)

        ' Raise the Result event
        RaiseEvent Result(_Result)

        ' Notify our clients of our close event
        Global.RenraRia.MessageBox.Message.OnEventMessage(Me, New RenraRia.MessageBox.Message.MessageEventArgs(False, _
                                                                                                                   Icon, _
                                                                                                                   Me._Buttons, Me.mv_Default, Me.Text, _
                                                                                                                   _Timer IsNot Nothing, _
                                                                                                                   _ViewParent))

        ' Kill off the box
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pressing the mouse on any answer button except Help cancels the countdown at once, so the
    ''' dialog cannot time out while the user is mid-click, even if the click is never completed.
    ''' </summary>
    Private Sub _Timer_MouseDown(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles cmdCancel.MouseDown, cmdYes.MouseDown, _
                cmdRetry.MouseDown, cmdOk.MouseDown, _
                cmdNo.MouseDown, cmdIgnore.MouseDown, _
                cmdAll.MouseDown, cmdAbort.MouseDown
        Dim t As System.Windows.Forms.Timer = Me._Timer

        If t IsNot Nothing Then
            ' Disable timer
            _Timer.Stop()
            With Me

                ._Timer.Dispose()
                ._Timer = Nothing
            End With

        End If
    End Sub

#End Region

#Region "Viewer Properties"

    Private mv_HelpText As String
    Private mv_Default As RenraRia.MessageBox.eButton
    Private mv_Icon As RenraRia.MessageBox.eIcon

    ''' <summary>Gets the value, of the Result enumeration assigned to the Dialog.</summary>
    Protected _Result As RenraRia.MessageBox.eButton
    ''' <summary>
    ''' Holds the flag value of the clicked button, or the Timer flag combined with the default
    ''' after a timeout; before either happens it is the enum's default value.
    ''' </summary>
    Public ReadOnly Property DialogResultEx() As RenraRia.MessageBox.eButton
        Get
            Return _Result
        End Get
    End Property

    ''' <summary>
    ''' Handles every answer button except Help. The result comes straight from the clicked button's
    ''' Tag, so Tag values must match eButton flags. Any pending timer is stopped and disposed first
    ''' so it cannot also produce a result, and the close notification is then built with the timer
    ''' already cleared.
    ''' </summary>
    Private Sub HandleResult(ByVal sender As Object, e As System.EventArgs) _
        Handles cmdYes.Click, cmdRetry.Click, _
                cmdOk.Click, cmdNo.Click, _
                cmdIgnore.Click, cmdCancel.Click, _
                cmdAll.Click, cmdAbort.Click
        ' Disable timer
        If _Timer IsNot Nothing Then
            _Timer.Stop()
            With Me
                ._Timer.Dispose()
            End With
            _Timer = Nothing
        End If

        ' Populate Result property
        _Result = CType(CType(sender, Button).Tag, RenraRia.MessageBox.eButton)

        ' Raise the Result event
        RaiseEvent Result(_Result)

        ' Notify our clients of our close event
        Global.RenraRia.MessageBox.Message.OnEventMessage(Me, New Global.RenraRia.MessageBox.Message.MessageEventArgs(False, _
                                                                                                                          Me.Icon, _
                                                                                                                          Me._Buttons, Me.mv_Default, Me.Text, _
                                                                                                                          _Timer IsNot Nothing, _
                                                                                                                          _ViewParent))

        ' Kill off the Dialog
        Me.Close()
    End Sub

    ''' <summary>
    ''' Help does not close the dialog; it opens a separate modal box owned by this dialog, showing
    ''' mv_HelpText under this dialog's caption.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        MessageBox.Show(Me, Me.mv_HelpText, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub
#End Region

    Public Property ViewParent() As System.Windows.Forms.IWin32Window

    ''' <summary>
    ''' Positioning tries the parent form, then the parent control, then the screen, and the first
    ''' that succeeds jumps to SetupButtons. Centring halves sizes with a right shift, so a parent
    ''' at Left 100 and Width 800 with a 300-wide dialog gives X = 400 + 100 - 150 = 350.
    ''' </summary>
    Private Sub dlgMessage_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' What part do we center on, if any?
        If _ViewParent IsNot Nothing Then

            If TypeOf _ViewParent Is Form Then
                ' Center form
                Dim f As Form = CType(_ViewParent, Form)
                Me.Location = New Drawing.Point((f.Width >> 1) + f.Left - (Me.Width >> 1), (f.Height >> 1) + f.Top - (Me.Height >> 1))
                GoTo SetupButtons

            End If

            If TypeOf _ViewParent Is Control Then
                ' Center in control
                Dim ctl As Control = CType(_ViewParent, Control)

                ' The control's location is relative to its Parent, so it is converted to screen
                ' coordinates through that Parent; an InvalidOperationException falls through to
                ' centring on the screen.
                Try
                    Dim control_screen As New Rectangle(ctl.Parent.PointToScreen(ctl.Location), ctl.Size)
                    Me.Location = New Drawing.Point((control_screen.Width >> 1) + control_screen.X - (Me.Width >> 1), (control_screen.Height >> 1) + control_screen.Y - (Me.Height >> 1))
                    GoTo SetupButtons

                Catch ex As InvalidOperationException
                    ' Fall back to centering on the screen
                End Try

            End If

        End If

        ' Center screen
        Dim b As Rectangle = Screen.GetWorkingArea(Me.Location)
        ' Centres within the working area of the screen holding the dialog's current location,
        ' using only that area's width and height.
        Me.Location = New Drawing.Point((b.Width >> 1) - (Me.Width >> 1), (b.Height >> 1) - (Me.Height >> 1))

SetupButtons:
        ' Focus the default button and set the fonts
        For Each control As Control In Me.TableLayoutButtons.Controls
            ' Every control in TableLayoutButtons is cast to Button, so only buttons may be placed
            ' there. The button whose Tag equals mv_Default gets focus, becomes AcceptButton in
            ' place of the constructor's choice and draws as default, and the cursor moves to its
            ' centre, converted from TableLayoutButtons coordinates to the screen. All buttons get
            ' the message-box font.
            With CType(control, Button)

                If CInt(.Tag) = CInt(mv_Default) Then
                    .Focus()
                    Me.AcceptButton = CType(control, Button)
                    .NotifyDefault(True)

                    ' Move mouse
                    Dim p As System.Drawing.Point = .Location
                    p.X += .Width >> 1
                    p.Y += .Height >> 1
                    p = Me.TableLayoutButtons.PointToScreen(p)
                    Cursor.Position = p
                End If

                .Font = SystemFonts.MessageBoxFont
            End With

        Next control

        ' Sounds follow the icon: Error and Stop share Hand, Warning shares Exclamation, and
        ' Shield, WinLogo, Application and None all beep.
        Select Case Me.mv_Icon
            Case RenraRia.MessageBox.eIcon.Asterisk, RenraRia.MessageBox.eIcon.Information
                My.Computer.Audio.PlaySystemSound(SystemSounds.Asterisk)

            Case RenraRia.MessageBox.eIcon.Hand
                My.Computer.Audio.PlaySystemSound(SystemSounds.Hand)

            Case RenraRia.MessageBox.eIcon.Error
                My.Computer.Audio.PlaySystemSound(SystemSounds.Hand)

            Case RenraRia.MessageBox.eIcon.Exclamation
                My.Computer.Audio.PlaySystemSound(SystemSounds.Exclamation)

            Case RenraRia.MessageBox.eIcon.Question
                My.Computer.Audio.PlaySystemSound(SystemSounds.Question)

            Case RenraRia.MessageBox.eIcon.Stop
                My.Computer.Audio.PlaySystemSound(SystemSounds.Hand)

            Case RenraRia.MessageBox.eIcon.Warning
                My.Computer.Audio.PlaySystemSound(SystemSounds.Exclamation)

            Case RenraRia.MessageBox.eIcon.None
                My.Computer.Audio.PlaySystemSound(SystemSounds.Beep)

            Case Else
                My.Computer.Audio.PlaySystemSound(SystemSounds.Beep)

        End Select

        ' Starting here rather than in the constructor keeps the time spent before the dialog
        ' appears out of the countdown.
        If Not _Timer Is Nothing Then
            _Timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Draws the message with the same font and flags used to size txtMessage in the constructor,
    ''' so the wrapping matches the measured size. Bounds is moved to 0,0 because drawing happens in
    ''' the control's own coordinates.
    ''' </summary>
    Private Sub txtMessage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles txtMessage.Paint
        Dim clip As Rectangle = txtMessage.Bounds
        clip.Location = Drawing.Point.Empty
        TextRenderer.DrawText(e.Graphics, _Message, SystemFonts.MessageBoxFont, clip, SystemColors.WindowText, SystemColors.Window, _TextFlags)
    End Sub

    ''' <summary>
    ''' Shared by measuring and painting: ExpandTabs expands tab characters and TextBoxControl
    ''' breaks lines as a text box does. Changing the flags for only one of the two would let the
    ''' drawn text overflow or underfill the label, which is measured against a proposed size of 200
    ''' by 100.
    ''' </summary>
    Private _TextFlags As TextFormatFlags = TextFormatFlags.ExpandTabs Or TextFormatFlags.TextBoxControl
    Private _Message As String
    ''' <summary>
    ''' The button flags actually displayed, reported to clients in both the open and the close
    ''' notifications; they differ from the constructor argument only when the Ok fallback applied.
    ''' </summary>
    Private _Buttons As RenraRia.MessageBox.eButton
End Class
