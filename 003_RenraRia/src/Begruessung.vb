Imports System.Drawing.Drawing2D
Imports RenraRia.MessageBox
Imports RenraRia.Dialog.Routinen
Imports System.Timers
Imports System.IO
Imports RenraRia.IPTC

Partial Public Class Begruessung

    ''' <summary>
    ''' Window class style flag that CreateParams adds so the window gets a drop shadow.
    ''' </summary>
    Private Const CS_DROPSHADOW As Integer = &H20000
    Dim WithEvents _Timer As New System.Timers.Timer
    ''' <summary>
    ''' Tick countdown: with a 50 ms interval the fade starts on the eleventh tick, when the count
    ''' drops to 9, about 0.55 s after Ready.
    ''' </summary>
    Dim _TimerCount As Integer = 20
    Dim _FrameRange As GraphicsPath 'Rechteck für Rahmen
    Dim _FramePen As Pen
    Dim _AreaBrush As Brush
    Private disposedValue As Boolean = False
    Private _Ready As Boolean = False
    ''' <summary>
    ''' Cached delegate used by SetState to run SetStateInfo on the UI thread.
    ''' </summary>
    Private __SetState As New StateTextDelegate(AddressOf SetStateInfo)
    ''' <summary>
    ''' Set once license text has been appended, so SetLicDataInfo runs its body at most once even
    ''' though every timer tick may call it.
    ''' </summary>
    Private _bLic As Boolean = False

    Private Delegate Sub StateTextDelegate(Text As String)
    Private Delegate Sub SimpleDelegate()

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Handler for Message.MessageShow: while a message dialog is visible the form drops TopMost so
    ''' the dialog can come to the front, and the Static variable keeps the previous TopMost value
    ''' across calls to restore it afterwards.
    ''' </summary>
    Private Sub MessageDialog(sender As dlgMessage, e As Message.MessageEventArgs)
        Static DialogTopmost As Boolean
        Select Case e.Visible
            Case True
                DialogTopmost = Me.TopMost
                Try
                    If Me.InvokeRequired Then
                        Me.Invoke(New Action(Of Boolean)(AddressOf SetDialog), New Object() {False})
                    Else
                        SetDialog(False)
                    End If
                Catch
                End Try
            Case False
                Try
                    If Me.InvokeRequired Then
                        Me.Invoke(New Action(Of Boolean)(AddressOf SetDialog), New Object() {DialogTopmost})
                    Else
                        SetDialog(DialogTopmost)
                    End If
                Catch
                End Try
        End Select
    End Sub

    Private Sub SetDialog(ByVal Value As Boolean)
        Me.TopMost = Value
    End Sub

    ''' <summary>
    ''' The handler is removed first so no more dialog events reach a closing form; focus then goes
    ''' to the first open CopyCard form, or, if none is open, to the first open frmWPIPTC form.
    ''' </summary>
    Private Sub frmBegr_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Focus auf Kopierfenster setzen
        RemoveHandler Message.MessageShow, AddressOf MessageDialog
        If Me.Visible Then Me.Hide()
        For Each dlg As Form In My.Application.OpenForms
            Dim frm As CopyCard = TryCast(dlg, CopyCard)
            If frm Is Nothing Then Continue For
            dlg.Focus()
            dlg.Activate()
            Exit Sub 'Beim ersten erfolgreichen brechen
        Next
        For Each dlg As Form In My.Application.OpenForms
            Dim frm As frmWPIPTC = TryCast(dlg, frmWPIPTC)
            If frm Is Nothing Then Continue For
            dlg.Focus()
            dlg.Activate()
            Exit Sub 'Beim ersten erfolgreichen brechen
        Next
    End Sub

    Private Sub frmBegr_Load(sender As Object, e As EventArgs) Handles Me.Load

        AddHandler Message.MessageShow, AddressOf MessageDialog 'Dialog in den Vordergrund

        Dim strVersion As String = System.String.Empty
        Try
            ' Appends the process bitness, 8 times the pointer size, so 32 or 64, between fixed
            ' text to the version line.
            strVersion = "#įȡ" & (8 * System.Runtime.InteropServices.Marshal.SizeOf(GetType(IntPtr))).ToString() & "Aūɵ"
        Catch
            Stop
        End Try

        'Version in Titelleiste
        Dim strTitle As String
        ' An empty title falls back to the assembly name without extension.
        If My.Application.Info.Title <> "" Then
            strTitle = My.Application.Info.Title
        Else
            strTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = AboutBox.ResourceString(AboutBox.ResourceIndex.About) & " " & strTitle

        'Version in Programminfo
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = AboutBox.ResourceString(AboutBox.ResourceIndex.Version) & " " & My.Application.Info.Version.ToString() & strVersion
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        'Info-Text
        With TextBoxDescription
            .Text = My.Application.Info.Description
            .AppendText(Environment.NewLine)
            .AppendText(Environment.NewLine)
            .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.OtherCopyrights))
            .AppendText(Environment.NewLine)
            .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.IPTCRights))
            .AppendText(Environment.NewLine)
        End With

        _Timer.Interval = 50

        'Familie Button
        Me.Region = New Region(RenraRia.Dialog.Routinen.Drawing.Button.ButtonProperties.CalculateOldStandardPaths(Me.ClientRectangle))

        'Der Frame
        Dim recFrame As Rectangle = System.Drawing.Rectangle.Inflate(Me.ClientRectangle, -1, -1)
        ' The frame is shrunk so its path stays inside the region; a 400x300 client becomes
        ' (1,1,398,298) after Inflate and 397x297 after these two lines.
        recFrame.Width -= 1
        recFrame.Height -= 1
        _FrameRange = RenraRia.Dialog.Routinen.Drawing.Button.ButtonProperties.CalculateOldStandardPaths(recFrame) 'Rechteck für Rahmen

        _FramePen = New Pen(Color.Gold, 3) 'Standartdicke 3 Punkt

        'Der Rest weiterhin mit einem GradientLinew - Pinsel ausfüllen
        Dim AreaAngle As Single = CSng(Math.Atan(CDbl(Me.Height) / CDbl(Me.Width)))
        _AreaBrush = New LinearGradientBrush(Me.ClientRectangle, Color.Yellow, Color.Goldenrod, AreaAngle)
    End Sub

    ''' <summary>
    ''' Frees the timer and drawing objects once; disposedValue blocks a second run, and any error
    ''' while disposing is swallowed.
    ''' </summary>
    Protected Sub DisposeObjects(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    _Timer.Dispose()
                    _FrameRange.Dispose()
                    _FramePen.Dispose()
                    _AreaBrush.Dispose()
                Catch
                End Try
            End If


        End If
        Me.disposedValue = True
    End Sub

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Starting the timer begins the countdown that leads to the fade and to closing; a disposed
    ''' form is ignored.
    ''' </summary>
    Public Sub Ready()
        If Me.IsDisposed Then Exit Sub
        If _Ready Then Exit Sub
        Me._Timer.Start()
    End Sub

    ''' <summary>
    ''' Can be called from a worker thread: with a handle and a foreign thread the update is
    ''' marshalled through Invoke; without a handle, or if Invoke throws, the label is set directly.
    ''' </summary>
    Public Sub SetState(Text As String)
        If Me.IsDisposed Then Exit Sub
        Try
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                Me.Invoke(Me.__SetState, New Object() {Text})
            Else
                SetStateInfo(Text)
            End If
        Catch ioex As InvalidOperationException
            SetStateInfo(Text)
        Catch
            SetStateInfo(Text)
        End Try

    End Sub

    Private Sub SetStateInfo(Text As String)
        labStatus.Text = Text
        ' Update repaints the label at once, so progress text shows even while the UI thread is
        ' busy.
        labStatus.Update()
    End Sub

    ''' <summary>
    ''' Draws a gradient background, a 3-point gold frame, then a light copy of the frame shifted to
    ''' (-1,-1) and a dark copy shifted to (+1,+1), and finally a thin gold line back at (0,0): the
    ''' translations -1, +2, -1 sum to zero.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Me.IsDisposed Then Exit Sub

        e.Graphics.FillRectangle(Me._AreaBrush, Me.ClientRectangle)
        e.Graphics.DrawPath(Me._FramePen, Me._FrameRange)
        e.Graphics.TranslateTransform(-1, -1)
        Try
            e.Graphics.DrawPath(RenraRia.Dialog.Routinen.Graphics.PenWhiteTransparent, Me._FrameRange)
        Catch ex As InvalidOperationException
        End Try
        e.Graphics.TranslateTransform(2, 2)
        Try
            e.Graphics.DrawPath(RenraRia.Dialog.Routinen.Graphics.PenBlackTransparent, Me._FrameRange)
        Catch
        End Try
        e.Graphics.TranslateTransform(-1, -1)
        e.Graphics.DrawPath(Pens.Gold, Me._FrameRange)

        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Opens the homepage link in the shell; if that throws, the address is copied to the clipboard
    ''' and the error is shown with it.
    ''' </summary>
    Private Sub llabHomepage_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llabHomepage.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.company.example")
            Me.llabHomepage.LinkVisited = True
        Catch ex As Exception
            Clipboard.SetText("http://www.company.example")
            Message.Show(Me, "" & ex.Message, "", eIcon.None, eButton.Ok, eButton.None, " : http://www.company.example")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the homepage link, but for a mail link; on failure the mail address goes to
    ''' the clipboard.
    ''' </summary>
    Private Sub llabeMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llabeMail.LinkClicked
        Try
            System.Diagnostics.Process.Start("mailto:info@company.example")
            Me.llabeMail.LinkVisited = True
        Catch ex As Exception
            Clipboard.SetText("info@company.example")
            Message.Show(Me, "" & ex.Message, "", eIcon.None, eButton.Ok, eButton.None, " : info@company.example")
        End Try
    End Sub

    ''' <summary>
    ''' Stops the timer first so no further ticks arrive, then hides, closes and disposes the form.
    ''' </summary>
    Private Sub frmBegr_Close()
        If Me.IsDisposed Then Exit Sub
        Me._Timer.Stop()
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Thread-safe entry to SetLicDataInfo, marshalled like SetState; if Invoke fails the direct
    ''' call is tried and its errors are swallowed.
    ''' </summary>
    Public Sub SetLicData()
        If Me.IsDisposed Then Exit Sub
        Try
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                Me.Invoke(New SimpleDelegate(AddressOf SetLicDataInfo))
            Else
                SetLicDataInfo()
            End If
        Catch
            Try
                SetLicDataInfo()
            Catch
            End Try
        End Try
    End Sub

    Private Sub SetLicDataInfo()
        If _bLic Then Exit Sub
        _bLic = True
        With TextBoxDescription
            .AppendText(Environment.NewLine)
            .AppendText(Environment.NewLine)
            .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.LicenseHolder) & ": " & AppFunctions.LicName)
            ' Bit 0 of LicState marks the PRO add-on; only when it is clear is LicVersion checked
            ' for a trial.
            If (AppFunctions.LicState And 1) <> 0 Then
                'Lizenz als Zusatz
                .AppendText(Environment.NewLine)
                .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.AdditionalModule) & " " & "PRO")
            ElseIf AppFunctions.LicVersion <> 0 Then 'Testgültigkeitsbefristung ausserhalb der Vollversion
                'Testversion
                Dim lDay As Integer = CInt(30 - Microsoft.VisualBasic.DateDiff(Microsoft.VisualBasic.DateInterval.Day, AppFunctions.InstallDate, Microsoft.VisualBasic.Now.Date))
                If lDay >= 0 Then
                    With LabelProductName
                        .SuspendLayout()
                        .Text = .Text & " " & AboutBox.ResourceString(AboutBox.ResourceIndex.Only) & " " & lDay & " " & AboutBox.ResourceString(AboutBox.ResourceIndex.Days) & " "
                        .ForeColor = System.Drawing.Color.Green
                        .Update()
                        .ResumeLayout()
                    End With
                Else
                    'Testlizenz abgelaufen
                    With LabelProductName
                        .SuspendLayout()
                        .Text = .Text & " " & AboutBox.ResourceString(AboutBox.ResourceIndex.EndOfTrialPeriod) & " "
                        .ForeColor = System.Drawing.Color.Red
                        .Update()
                        .ResumeLayout()
                    End With
                End If
            End If
            Try
                ' Definition file details are appended only when a file object exists; a missing
                ' key yields an empty value, and any error while reading it is swallowed.
                Dim oINI As INI.File = AppFunctions.DefinitionFile
                If Not oINI Is Nothing Then
                    Dim oSec As INI.Section
                    oSec = oINI.Item("", True) 'Aktuellen Wert holen
                    .AppendText(Environment.NewLine)
                    .AppendText(Environment.NewLine)
                    .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.DefinitionFile) & ";" & Environment.NewLine)
                    .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.Version) & ": " & oSec.KeyExt("Version", "") & Environment.NewLine)
                    .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.Update) & ": " & oSec.KeyExt("Updatedate", "") & Environment.NewLine)
                    .AppendText(AboutBox.ResourceString(AboutBox.ResourceIndex.Signature) & ": " & oSec.KeyExt("Signature", "") & Environment.NewLine)
                End If
            Catch
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Elapsed may run off the UI thread, so form changes go through Invoke; once Opacity has
    ''' reached 0 the form is closed, and if that fails the timer is disposed so ticks stop.
    ''' </summary>
    Private Sub _Timer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _Timer.Elapsed
        If Me.IsHandleCreated AndAlso Me.Opacity <= 0 Then
            Try
                If Not Me.IsDisposed AndAlso Me.InvokeRequired Then
                    Me.Invoke(New SimpleDelegate(AddressOf frmBegr_Close))
                Else
                    frmBegr_Close()
                End If
            Catch
                Try
                    Me._Timer.Dispose()
                Catch
                End Try
            End Try
        Else 'Opacity soll verändert werden , Aber nicht die Prozessauswertung
            _TimerCount -= 1
            Try
                If _TimerCount < 10 AndAlso Me.IsHandleCreated Then Me.Invoke(New SimpleDelegate(AddressOf BegrOpacity))
            Catch
            End Try

            ' Each tick retries the license text until it has been added and a license name is
            ' present.
            If _bLic Then Exit Sub
            If String.IsNullOrEmpty(AppFunctions.LicName) Then Exit Sub
            SetLicData()
        End If
    End Sub

    ''' <summary>
    ''' Lowers opacity by 0.1 per call; starting from full opacity the fade takes about ten ticks.
    ''' </summary>
    Private Sub BegrOpacity()
        If Me.IsDisposed Then Exit Sub
        If Me.Opacity = 0 Then Exit Sub
        Me.Opacity -= 0.1
    End Sub

End Class
