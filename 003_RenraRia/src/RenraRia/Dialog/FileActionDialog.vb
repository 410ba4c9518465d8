' A progress dialog for copying a batch of files, with two pages: a progress page and a page that
' asks whether existing target files are replaced, skipped or chosen one by one. A worker thread
' drives it through the public wrappers StartAction, StartNewElement, IncrementProgress,
' ChangeAction and ShowCheckForOverride, which marshal onto the UI thread with Invoke once the
' window handle exists. CopyStream does the byte copy itself, feeds pbStatus and waits while the
' shared _CurrentAction is Wait. The host learns about state changes, stops and the user's replace
' choice through the Action, StopAction and FileHandling events, and the Windows 7 taskbar button
' mirrors the bar state when supported.
Imports System.ComponentModel

Namespace RenraRia.Dialog
Public Class FileActionDialog

    ''' <summary>
    ''' Default copy buffer size in bytes for CopyStream: 2 ^ 21 gives 2,097,152. CopyStream uses it
    ''' when no BufferSize is passed, capped by the stream length when that is known.
    ''' </summary>
    Public Shared BufferLength As Integer = 2 ^ 21

#Region "Event"

#Region "Action"
    ''' <summary>
    ''' Raised by _StartAction and _ChangeAction after _CurrentAction has been updated, so handlers
    ''' see the new state.
    ''' </summary>
    Public Delegate Sub ActionEventHandler(ByVal Dialog As FileActionDialog, ByRef CurrentAction As WPProgress.ProgressAction)
    Public Event Action As ActionEventHandler
#End Region

#Region "StopAction"
    ''' <summary>
    ''' Raised on every stop path. It carries the close reason: UserClosing from Cancel, None from
    ''' ChangeAction(Stop), and whatever reason the form is closing with from OnFormClosing. Because
    ''' the first two paths then call Close, handlers get it twice for one stop.
    ''' </summary>
    Public Delegate Sub StopActionEventHandler(ByVal Dialog As FileActionDialog, ByRef CurrentAction As WPProgress.ProgressAction, ByVal Reason As Windows.Forms.CloseReason)
    Public Event StopAction As StopActionEventHandler
#End Region

#Region "FileHandling"
    Public Enum FileAction
        Override
        Ignore
        Choice
    End Enum
    ''' <summary>
    ''' Raised by the three buttons of the replace page and by OnFormClosing. When a button handler
    ''' sets Abort, Replace and Ignore close the dialog, while Choice stays on the replace page.
    ''' </summary>
    Public Delegate Sub FileHandlingEventHandler(ByVal Dialog As FileActionDialog, ByVal Action As FileAction, ByRef Abort As Boolean)
    Public Event FileHandling As FileHandlingEventHandler
#End Region

#End Region

#Region "Page"
    Public Enum ePage
        Progress
        ReplaceOrIgnore
    End Enum
    Private _Page As ePage = ePage.Progress
    Public ReadOnly Property Page As ePage
        Get
            Return _Page
        End Get
    End Property
    ''' <summary>
    ''' Swaps the visible table layout between the two pages. On entering the replace page it
    ''' records in _SizeProgressBig whether the dialog was already expanded and forces the maximum
    ''' size. On leaving, it shrinks back to the minimum only if the dialog had been compact before,
    ''' so the user's size choice survives the detour. The size toggle is disabled while the replace
    ''' page is shown.
    ''' </summary>
    Public Sub SetPage(ByVal NewPage As ePage)
        ' Returning early keeps _SizeProgressBig from being overwritten by a second call for the
        ' same page.
        If NewPage = _Page Then
            Exit Sub
        End If
        Select Case NewPage
            Case ePage.ReplaceOrIgnore
                Text = TitleReplacement
                tlpProgress.Visible = False
                tlpReplaceOrIgnore.Visible = True
                If (Size = MaximumSize) Then
                    _SizeProgressBig = True
                Else
                    _SizeProgressBig = False
                    Size = MaximumSize
                End If
                labDetails.Text = _DetailsText(0)
                btnWindowSize.Image = _getImage(aImageDoUp)
                labDetails.Enabled = False
                btnWindowSize.Enabled = False
            Case Else
                Text = staPercent.Text
                If (_SizeProgressBig) Then
                    _SizeProgressBig = False
                Else
                    Size = MinimumSize
                    labDetails.Text = _DetailsText(1)
                    btnWindowSize.Image = _getImage(aImageDoDn)
                End If
                labDetails.Enabled = True
                btnWindowSize.Enabled = True
                tlpReplaceOrIgnore.Visible = False
                tlpProgress.Visible = True
        End Select
        _Page = NewPage
        ' The layouts are notified of both visibility changes and then laid out as a whole, so the
        ' hidden table gives up its space.
        Me.tlpDetails.PerformLayout(Me.tlpProgress, "Visible")
        Me.tlpDetails.PerformLayout(Me.tlpReplaceOrIgnore, "Visible")
        Me.tlpDetails.PerformLayout()
    End Sub

    ''' <summary>
    ''' Any exception from Invoke is swallowed, so a refresh that races with the window being torn
    ''' down does nothing instead of failing on the worker thread.
    ''' </summary>
    Public Sub ThreadSaveRefresh()
        If Me.IsHandleCreated Then
            Try
                Me.Invoke(New Action(AddressOf Refresh))
            Catch
            End Try
        Else
            Refresh()
        End If
    End Sub
#End Region

#Region "Bilder"
    ''' <summary>
    ''' Embedded image bytes, turned into button images by _getImage. This one is shown while the
    ''' dialog is expanded, and aImageDoDn is shown while it is compact.
    ''' </summary>
    Protected aImageDoUp() As Byte = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82, 0, 0, 0, 10, 0, 0, 0, 7, 8, 6, 0, 0, 1, 70, 171, 236, 245, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 14, 195, 0, 0, 14, 195, 1, 199, 111, 168, 100, 0, 0, 0, 104, 73, 68, 65, 84, 120, 156, 101, 79, 185, 13, 0, 33, 12, 203, 222, 52, 180, 84, 105, 89, 130, 154, 69, 50, 3, 107, 248, 100, 159, 130, 16, 20, 70, 138, 159, 196, 24, 0, 35, 108, 173, 5, 139, 8, 112, 154, 115, 254, 180, 164, 222, 59, 54, 67, 75, 173, 85, 132, 212, 49, 6, 210, 250, 100, 79, 232, 105, 173, 193, 221, 119, 66, 68, 14, 41, 60, 81, 149, 59, 9, 182, 40, 165, 236, 22, 207, 29, 26, 184, 154, 221, 179, 21, 215, 159, 1, 125, 44, 13, 55, 50, 192, 211, 31, 172, 96, 210, 52, 193, 190, 183, 106, 0, 0, 0, 0, 73, 69, 78, 68, 174, 66, 96, 130}
    Protected aImageDoDn() As Byte = {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82, 0, 0, 0, 10, 0, 0, 0, 6, 8, 6, 0, 0, 1, 141, 247, 63, 80, 0, 0, 0, 9, 112, 72, 89, 115, 0, 0, 14, 195, 0, 0, 14, 195, 1, 199, 111, 168, 100, 0, 0, 0, 100, 73, 68, 65, 84, 120, 156, 85, 142, 177, 13, 0, 32, 8, 4, 217, 127, 23, 181, 181, 48, 113, 8, 22, 112, 7, 42, 170, 55, 79, 2, 209, 2, 163, 255, 231, 169, 172, 181, 48, 198, 128, 0, 144, 88, 122, 239, 168, 67, 109, 204, 12, 95, 221, 90, 67, 132, 231, 28, 36, 202, 192, 221, 33, 115, 78, 176, 96, 64, 178, 60, 44, 50, 136, 112, 239, 13, 58, 95, 77, 170, 8, 114, 66, 153, 5, 13, 188, 160, 170, 5, 16, 254, 190, 251, 14, 95, 120, 129, 156, 11, 250, 114, 191, 53, 64, 143, 178, 245, 0, 0, 0, 0, 73, 69, 78, 68, 174, 66, 96, 130}
#End Region

    Protected _FormatPercent As String
    Protected _FormatFileName As String
    Protected _FormatRemainTime As String
    Protected _FormatRemainSize As String
    Protected _FormatStatementOverride As String
    Private _SizeProgressBig As Boolean = False

    ''' <summary>
    ''' _CurrentElement starts at -1 and _StartNewElement raises it by one per file, so it is 0
    ''' while the first file is running. The remaining-count text shows _ElementsCount minus this
    ''' value: with 10 elements it reads 10 during the first file.
    ''' </summary>
    Protected _ElementsCount As Integer = 0
    Protected _CurrentElement As Integer = -1

    ''' <summary>
    ''' Two label captions taken from one designer string split at "|". Index 0 is shown while
    ''' expanded and index 1 while compact.
    ''' </summary>
    Protected _DetailsText() As String
    ''' <summary>
    ''' Shared between the UI thread and the copying thread. It starts as Stop, so StartNewElement
    ''' and IncrementProgress do nothing until StartAction has run.
    ''' </summary>
    Protected _CurrentAction As WPProgress.ProgressAction = WPProgress.ProgressAction.Stop

    Public Sub New()
        InitializeComponent()
        btnWindowSize.Image = _getImage(aImageDoUp)
        ' The Tag holds the action the next click of the pause button will request. It starts as
        ' Wait, so the first click pauses.
        btnPAUSE_CONTINUE.Tag = WPProgress.ProgressAction.Wait
        ' The designer texts of these controls are kept as String.Format templates and are later
        ' filled with live values.
        _FormatPercent = staPercent.Text
        _FormatFileName = txtName.Text
        _FormatRemainTime = txtRestDauer.Text
        _FormatRemainSize = txtRestElemente.Text
        _FormatStatementOverride = staStatement.Text
        ' Appending "|" makes sure index 1 exists even if the caption has no separator: "Details"
        ' becomes {"Details", ""}, and "More|Less" becomes {"More", "Less", ""}.
        _DetailsText = (labDetails.Text & "|").Split("|"c)
        labDetails.Text = _DetailsText(1)
        ' Runs the size toggle once, so the dialog starts in the other of its two layouts from the
        ' one the designer size implies, and the controls match it.
        btnWindowSize_Click(btnWindowSize, New EventArgs())

        ' Taskbar progress is only used when the API reports support and the system is Windows 7
        ' or later. Otherwise _tba stays Nothing and every taskbar call is skipped.
        If (Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported AndAlso Routinen.OperatingSystem.WhichOS() >= Routinen.OS.Windows7) Then
            _tba = Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.Instance
        End If
        AddHandler btnPAUSE_CONTINUE.Click, AddressOf btnPAUSE_CONTINUE_Click
    End Sub

    ' Pause/Weiter: löst die im Tag vermerkte Aktion aus und merkt die Gegenaktion für den nächsten Klick vor.
    Private Sub btnPAUSE_CONTINUE_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim NextAction As WPProgress.ProgressAction = CType(btnPAUSE_CONTINUE.Tag, WPProgress.ProgressAction)
        ChangeAction(NextAction)
        btnPAUSE_CONTINUE.Tag = If(NextAction = WPProgress.ProgressAction.Wait, WPProgress.ProgressAction.Run, WPProgress.ProgressAction.Wait)
    End Sub

    Public ReadOnly Property CurrentAction As WPProgress.ProgressAction
        Get
            Return _CurrentAction
        End Get
    End Property

    ''' <summary>
    ''' Decodes an encoded image held in a byte array into an Image. The caller owns the result, and
    ''' btnWindowSize_Click disposes the old one before assigning a new one.
    ''' </summary>
    Protected Function _getImage(ByVal bytes As Byte()) As Image
        Using Ms As IO.MemoryStream = New IO.MemoryStream(bytes)
            Return System.Drawing.Image.FromStream(Ms)
        End Using
    End Function

    Private Sub btnCANCEL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCANCEL.Click
        _CurrentAction = WPProgress.ProgressAction.Stop
        ' The Stop literal is passed to the ByRef parameter, so a handler that changes it has no
        ' effect here. Close then runs OnFormClosing, which raises StopAction again.
        RaiseEvent StopAction(Me, WPProgress.ProgressAction.Stop, CloseReason.UserClosing)
        Close()
    End Sub

    ''' <summary>
    ''' Any window close ends up here, including those from Cancel and ChangeAction(Stop). If the
    ''' replace question is still open, it is answered as Ignore with Abort set to True first. That
    ''' flag is also a literal, so handler changes to it are lost. The host is then told about the
    ''' stop with the real close reason, and the taskbar progress is cleared unless the close was
    ''' cancelled.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        Dim aktiver As WPProgress.ProgressAction = WPProgress.ProgressAction.Stop
        If (_Page = ePage.ReplaceOrIgnore) Then
            RaiseEvent FileHandling(Me, FileAction.Ignore, True)
        End If
        RaiseEvent StopAction(Me, aktiver, e.CloseReason)

        Select Case e.CloseReason
            Case CloseReason.ApplicationExitCall
                If (aktiver <> WPProgress.ProgressAction.Stop) Then
                    e.Cancel = True
                End If
            Case CloseReason.FormOwnerClosing
                If (aktiver <> WPProgress.ProgressAction.Stop) Then
                    e.Cancel = True
                End If
            Case CloseReason.MdiFormClosing
                If (aktiver <> WPProgress.ProgressAction.Stop) Then
                    e.Cancel = True
                End If
            Case CloseReason.None
                If (aktiver <> WPProgress.ProgressAction.Stop) Then
                    e.Cancel = True
                End If
            Case CloseReason.TaskManagerClosing
            Case CloseReason.UserClosing
                If (aktiver <> WPProgress.ProgressAction.Stop) Then
                    e.Cancel = True
                End If
            Case CloseReason.WindowsShutDown
        End Select
        If (Not e.Cancel) AndAlso (_tba IsNot Nothing) Then
            _tba.SetProgressState(Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.NoProgress, Me.Handle)
        End If
        ' The state is reset before the base call, so a copy loop on another thread sees Stop and
        ' no longer waits or reports progress.
        _CurrentAction = WPProgress.ProgressAction.Stop
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Toggles between a compact layout and an expanded one. The compact layout has a 15-pixel bar,
    ''' hides the name and remaining-time/remaining-size lines, and uses MinimumSize. The expanded
    ''' layout has a 75-pixel bar, shows those lines, and uses MaximumSize. Which way it goes is
    ''' decided only by comparing Size with MaximumSize. SuspendLayout and ResumeLayout in Finally
    ''' keep the form from relayouting after each property change, even if one of them throws.
    ''' </summary>
    Private Sub btnWindowSize_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWindowSize.Click
        Try
            SuspendLayout()
            Dim OldImage As Image = btnWindowSize.Image
            btnWindowSize.Image = Nothing
            ' The previous button image is disposed before a new one is decoded, so repeated
            ' toggling does not pile up undisposed images.
            OldImage.Dispose()
            If (Size = MaximumSize) Then
                txtName.Visible = False
                txtRestDauer.Visible = False
                txtRestElemente.Visible = False
                pbStatus.Height = 15
                pbStatus.Margin = New Padding(3, 3, 0, 3)
                tlpProgress.PerformLayout(pbStatus, "Margin")
                tlpProgress.PerformLayout(pbStatus, "Height")
                tlpProgress.PerformLayout(txtName, "Visible")
                tlpProgress.PerformLayout(txtRestDauer, "Visible")
                tlpProgress.PerformLayout(txtRestElemente, "Visible")
                tlpProgress.PerformLayout()
                labDetails.Text = _DetailsText(1)
                Size = MinimumSize
                btnWindowSize.Image = _getImage(aImageDoDn)
            Else
                Size = MaximumSize
                pbStatus.Height = 75
                txtName.Visible = True
                txtRestDauer.Visible = True
                txtRestElemente.Visible = True
                pbStatus.Margin = New Padding(3, 10, 0, 10)
                tlpProgress.PerformLayout(pbStatus, "Margin")
                tlpProgress.PerformLayout(pbStatus, "Height")
                tlpProgress.PerformLayout(txtName, "Visible")
                tlpProgress.PerformLayout(txtRestDauer, "Visible")
                tlpProgress.PerformLayout(txtRestElemente, "Visible")
                tlpProgress.PerformLayout()
                labDetails.Text = _DetailsText(0)
                btnWindowSize.Image = _getImage(aImageDoUp)
            End If
        Finally
            ResumeLayout()
        End Try
    End Sub

#Region "DialogTitleReplacement"
    <Category("Appearance"), Localizable(True), DefaultValue(GetType(String), "Dateien ersetzen oder überspringen"), Description("Titel für Dateien ersetzen vs. überspringen")>
    Public Property TitleReplacement As String = ""

#End Region
#Region "CheckForOverride"
    ''' <summary>
    ''' Callable from any thread. Count is formatted into the statement template, and CountI is
    ''' shown as plain text next to the two directories.
    ''' </summary>
    Public Sub ShowCheckForOverride(ByVal Count As Integer, ByVal CountI As Integer, ByVal SourceDir As String, ByVal DestDir As String)
        If (IsHandleCreated) Then
            Me.Invoke(New Action(Of Integer, Integer, String, String)(AddressOf _ShowCheckForOverride),
                      {Count, CountI, SourceDir, DestDir})
        Else
            _ShowCheckForOverride(Count, CountI, SourceDir, DestDir)
        End If
    End Sub
    Public Overridable Sub _ShowCheckForOverride(ByVal Count As Integer, ByVal CountI As Integer, ByVal SourceDir As String, ByVal DestDir As String)
        SetPage(ePage.ReplaceOrIgnore)
        staStatement.Text = String.Format(_FormatStatementOverride, Count)
        staCount.Text = CountI.ToString()
        staSourceDir.Text = SourceDir
        staDestDir.Text = DestDir
        staStatement.Update()
        staCount.Update()
        staSourceDir.Update()
        staDestDir.Update()
    End Sub
    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReplace.Click
        Dim _Abort As Boolean
        RaiseEvent FileHandling(Me, FileAction.Override, _Abort)
        If (_Abort) Then
            Close()
        Else
            SetPage(ePage.Progress)
        End If
    End Sub

    Private Sub btnIgnore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnIgnore.Click
        Dim _Abort As Boolean
        RaiseEvent FileHandling(Me, FileAction.Ignore, _Abort)
        If (_Abort) Then
            Close()
        Else
            SetPage(ePage.Progress)
        End If
    End Sub

    ''' <summary>
    ''' Unlike Replace and Ignore, an Abort from Choice leaves the dialog open on the replace page
    ''' instead of closing it.
    ''' </summary>
    Private Sub btnChoice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChoice.Click
        Dim _Abort As Boolean
        RaiseEvent FileHandling(Me, FileAction.Choice, _Abort)
        If (_Abort) Then
            Return
        Else
            SetPage(ePage.Progress)
        End If
    End Sub
#End Region

#Region "Progress"

#Region "Win 7 Taskbarbutton-progress"
    Private _tba As Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager
#End Region

#Region "Event"
    ''' <summary>
    ''' Mirrors state changes reported by the bar itself onto the taskbar button. Stop is ignored
    ''' here because _ChangeAction and OnFormClosing already clear the taskbar state. Without a
    ''' window handle there is nothing to attach the state to.
    ''' </summary>
    Private Sub pbStatus_ActionChanged(ByVal sender As WPProgress, ByVal NewAction As WPProgress.ProgressAction) Handles pbStatus.ActionChanged
        Dim _Reaction As Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState
        Select Case NewAction
            Case WPProgress.ProgressAction.Stop
                Return
        End Select
        If (Not IsHandleCreated) Then
            Return
        End If
        If (_tba IsNot Nothing) Then
            Select Case NewAction
                Case WPProgress.ProgressAction.Run
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Normal
                Case WPProgress.ProgressAction.Wait
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Paused
                Case WPProgress.ProgressAction.Error
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Error
            End Select
            _tba.SetProgressState(_Reaction, Me.Handle)
        End If
    End Sub

    Private Sub pbStatus_FilePercentChange(ByVal sender As WPProgress, ByVal Percent As Double) Handles pbStatus.FilePercentChange
        staPercent.Text = String.Format(_FormatPercent, Percent)
        staPercent.Update()
        Me.Text = staPercent.Text
        ' The remaining text combines the number of elements still to go with the bytes still to
        ' copy, which are FileMaximum minus FileProgressValue, formatted by pbStatus.FormatBytes.
        txtRestElemente.Text = String.Format(_FormatRemainSize, _ElementsCount - _CurrentElement, pbStatus.FormatBytes(pbStatus.FileMaximum - pbStatus.FileProgressValue))
        txtRestElemente.Update()
        If (_tba IsNot Nothing) Then
            ' The taskbar range is 10000, so a percent value with two decimals is kept: 42.57
            ' becomes 4257 of 10000.
            _tba.SetProgressValue(CInt(Percent * 100), 10000, Me.Handle)
        End If
    End Sub

    Private Sub pbStatus_FileSpeedChange(ByVal sender As WPProgress, ByVal Value As WPProgress.SpeedValueEventArgs) Handles pbStatus.FileSpeedChange
        Try
            ' Remaining seconds are the remaining bytes divided by the current speed, with 0.5
            ' added to round to the nearest second. For example, 10,000,000 bytes at 4,000,000
            ' bytes per second gives 2.5 + 0.5 = 3 s, shown as "03". A speed of zero makes the
            ' quotient infinite or NaN, TimeSpan.FromSeconds throws, and the catch shows "--".
            Dim RestDur As TimeSpan = TimeSpan.FromSeconds(CDbl(pbStatus.FileMaximum - pbStatus.FileProgressValue) / CDbl(Value.BytesPerSecond) + 0.5)
            ' Only the largest unit that is present picks the format. For example, 3,725 s has
            ' Hours = 1 and shows "01:02:05".
            If (RestDur.Days > 0) Then
                txtRestDauer.Text = String.Format(_FormatRemainTime, RestDur.ToString("dd\:hh\:mm\:ss"))
            ElseIf (RestDur.Hours > 0) Then
                txtRestDauer.Text = String.Format(_FormatRemainTime, RestDur.ToString("hh\:mm\:ss"))
            ElseIf (RestDur.Minutes > 0) Then
                txtRestDauer.Text = String.Format(_FormatRemainTime, RestDur.ToString("mm\:ss"))
            Else
                txtRestDauer.Text = String.Format(_FormatRemainTime, RestDur.ToString("ss"))
            End If
        Catch
            txtRestDauer.Text = String.Format(_FormatRemainTime, "--")
        End Try
        txtRestDauer.Update()
    End Sub
#End Region

#Region "Changes"

    ''' <summary>
    ''' Callable from any thread. Before the handle exists the change is applied directly on the
    ''' calling thread.
    ''' </summary>
    Public Sub ChangeAction(ByVal NewAction As WPProgress.ProgressAction)
        If (IsHandleCreated) Then
            Me.Invoke(New Action(Of WPProgress.ProgressAction)(AddressOf _ChangeAction), {NewAction})
        Else
            _ChangeAction(NewAction)
        End If
    End Sub

    ''' <summary>
    ''' Applies a state change in a fixed order: the bar first, then the taskbar button, then
    ''' _CurrentAction, then the Action event. On Stop it also raises StopAction with
    ''' CloseReason.None and closes the dialog. Because this runs on the UI thread, a CopyStream
    ''' loop waiting on Wait is released as soon as _CurrentAction changes.
    ''' </summary>
    Public Overridable Sub _ChangeAction(ByVal NewAction As WPProgress.ProgressAction)
        Dim _Reaction As Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState
        Select Case NewAction
            Case WPProgress.ProgressAction.Run
                pbStatus.FileProgressContinue()
            Case WPProgress.ProgressAction.Wait
                pbStatus.FileProgressWait()
            Case WPProgress.ProgressAction.Stop
                pbStatus.FileProgressEnd()
            Case WPProgress.ProgressAction.Error
                pbStatus.FileProgressError()
        End Select
        If (_tba IsNot Nothing) Then
            Select Case NewAction
                Case WPProgress.ProgressAction.Run
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Normal
                Case WPProgress.ProgressAction.Wait
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Paused
                Case WPProgress.ProgressAction.Error
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Error
                Case WPProgress.ProgressAction.Stop
                    _Reaction = Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.NoProgress
            End Select
            _tba.SetProgressState(_Reaction, Me.Handle)
        End If
        _CurrentAction = NewAction
        RaiseEvent Action(Me, _CurrentAction)
        If (NewAction = WPProgress.ProgressAction.Stop) Then
            RaiseEvent StopAction(Me, NewAction, CloseReason.None)
            If (NewAction = WPProgress.ProgressAction.Stop) Then
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog from any thread. If marshalling fails, it falls back to a direct Close,
    ''' and errors from that are swallowed as well.
    ''' </summary>
    Public Sub ThreadSaveClose()
        If Me.IsHandleCreated Then
            Try
                Me.Invoke(New Action(AddressOf Close))
            Catch
                Try
                    Me.Close()
                Catch
                End Try
            End Try
        Else
            Me.Close()
        End If
    End Sub

#End Region

#End Region

#Region "Verarbeitung"
    ''' <summary>
    ''' Starts a run with the element count and the total byte count, and must be called before
    ''' StartNewElement, IncrementProgress or CopyStream report anything.
    ''' </summary>
    Public Sub StartAction(ByVal AnzahlElemente As Integer, ByVal GesamtSize As Long)
        If Me.IsHandleCreated Then
            Me.Invoke(New Action(Of Integer, Long)(AddressOf _StartAction), {AnzahlElemente, GesamtSize})
        Else
            _StartAction(AnzahlElemente, GesamtSize)
        End If
    End Sub
    ''' <summary>
    ''' Initialises the bar with the total size, switches to Run, and starts the taskbar button at 0
    ''' of 100 in the normal state. The Action event is raised last, after all of this is set up.
    ''' </summary>
    Protected Overridable Sub _StartAction(ByVal AnzahlElemente As Integer, ByVal GesamtSize As Long)
        staCount.Text = AnzahlElemente.ToString
        _ElementsCount = AnzahlElemente
        txtRestElemente.Text = String.Format(_FormatRemainSize, _ElementsCount - _CurrentElement, pbStatus.FormatBytes(pbStatus.FileMaximum - pbStatus.FileProgressValue))
        pbStatus.FileProgressStart(GesamtSize)
        _CurrentAction = WPProgress.ProgressAction.Run
        If (_tba IsNot Nothing) Then
            _tba.SetProgressState(Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Normal, Me.Handle)
            _tba.SetProgressValue(0, 100, Me.Handle)
        End If
        RaiseEvent Action(Me, _CurrentAction)
    End Sub
#Region "Driver"
    ''' <summary>
    ''' Announces the next file and its destination from the worker thread. It returns silently when
    ''' the run is stopped or the window has no handle yet. If Invoke throws, the call is retried.
    ''' </summary>
    Public Sub StartNewElement(ByVal Source As RenraRia.File.FileInfo, ByVal NewPath As String)
        If (_CurrentAction = WPProgress.ProgressAction.Stop) Then
            Return
        End If
        Try
            If Me.IsHandleCreated Then
                Me.Invoke(New Action(Of RenraRia.File.FileInfo, String)(AddressOf _StartNewElement), {Source, NewPath})
            End If
        Catch
            StartNewElement(Source, NewPath)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the file's display name, its directory and the target path, then advances the element
    ''' counter used for the remaining-count text.
    ''' </summary>
    Protected Overridable Sub _StartNewElement(ByVal Source As RenraRia.File.FileInfo, ByVal NewPath As String)
        txtName.Text = String.Format(_FormatFileName, Source.DisplayName)
        txtName.Update()
        staSourceDir.Text = Source.Directory.DisplayName
        staSourceDir.Update()
        staDestDir.Text = NewPath
        staDestDir.Update()
        flpStatus.PerformLayout()
        _CurrentElement += 1
    End Sub

    ''' <summary>
    ''' Adds bytes to the bar from any thread. It does nothing when stopped or before the window
    ''' handle exists.
    ''' </summary>
    Public Sub IncrementProgress(ByVal Value As Long)
        If (_CurrentAction = WPProgress.ProgressAction.Stop) Then
            Return
        End If
        If Me.IsHandleCreated Then
            Me.Invoke(New Action(Of Long)(AddressOf _IncrementProgress), {Value})
        End If
    End Sub
    Protected Overridable Sub _IncrementProgress(ByVal Value As Long)
        pbStatus.FileProgressIncrementValue(Value)
    End Sub
#End Region

    ''' <summary>
    ''' Copies from Quelle to Ziel and closes both streams in every case. With Laenge &gt; 0 it
    ''' reads at most the bytes still left; with Laenge = -1 it reads until Read returns 0; any
    ''' other length copies nothing. The result is True unless a stream was Nothing or the copy
    ''' threw. While the state is Wait it polls every 50 ms, so it must run off the UI thread, or
    ''' the pause button could never be handled.
    ''' </summary>
    Public Function CopyStream(ByVal Quelle As IO.Stream, ByVal Laenge As Long, ByVal Ziel As IO.Stream, Optional ByVal BufferSize As Integer = -1) As Boolean
        ' Without an explicit size, a known length caps the buffer: Laenge 5000 gives a 5000-byte
        ' buffer, while an unknown length (negative) uses BufferLength.
        If (BufferSize = -1) Then
            If (Laenge < 0) Then
                BufferSize = BufferLength
            Else
                BufferSize = Math.Min(BufferLength, Laenge)
            End If
        End If
        ' If either stream is missing, the other one is still closed, so the caller never has to
        ' clean up after a False result.
        If (Quelle Is Nothing) Then
            If (Ziel IsNot Nothing) Then
                Ziel.Close()
                Try
                    Ziel.Dispose()
                Catch
                End Try
            End If
            Return False
        End If
        If (Ziel Is Nothing) Then
            Quelle.Close()
            Try
                Quelle.Dispose()
            Catch
            End Try
            Return False
        End If
        Dim Buffer(BufferSize - 1) As Byte
        Dim Len As Integer = 0
        Try
            If (Laenge > 0) Then
                Do
                    While (_CurrentAction = WPProgress.ProgressAction.Wait)
                        System.Threading.Thread.Sleep(50)
                    End While
                    Len = Quelle.Read(Buffer, 0, Math.Min(BufferSize, Laenge))
                    Ziel.Write(Buffer, 0, Len)
                    ' Every chunk is reported to the bar, which drives the percent, remaining-size
                    ' and speed texts.
                    pbStatus.FileProgressIncrementValue(Len)
                    Laenge -= Len
                    ' Stopping once the requested length is reached keeps the copy from reading
                    ' past it when the source is longer.
                    If (Laenge <= 0) Then
                        Exit Do
                    End If
                Loop Until Len = 0
            ElseIf (Laenge = -1) Then
                Do
                    While (_CurrentAction = WPProgress.ProgressAction.Wait)
                        System.Threading.Thread.Sleep(50)
                    End While
                    Len = Quelle.Read(Buffer, 0, BufferSize)
                    Ziel.Write(Buffer, 0, Len)
                    pbStatus.FileProgressIncrementValue(Len)
                Loop Until (Len = 0)
            End If
            Return True
        Catch
            Return False
        Finally
            Try
                Quelle.Close()
                Quelle.Dispose()
            Catch
            End Try
            Try
                Ziel.Close()
                Ziel.Dispose()
            Catch
            End Try
            Buffer = Nothing
        End Try
    End Function
#End Region

End Class
End Namespace
