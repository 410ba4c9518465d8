Imports System.Threading

''' <summary>
''' Class to show progress state in a progress dialog opening in a new thread.
''' </summary>
Public Class dlgProgress
    ''' <summary>
    ''' Occures if the user want to stop a working operation.
    ''' </summary>
    Public Event StopAction()
    Private _Stop As Boolean = False
    ''' <summary>
    ''' Contains the thread of the working operation.
    ''' </summary>
    Private _Thread As Thread
    Private _Count As Integer
    Private _Del_ProgressPerform As NoParameterDelegate
    Private _Parameter As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
    Private _SaveClose As Boolean = False
    Private _Title As String = ""
    ''' <summary>
    ''' Creates a new instance of ProgressDialog.
    ''' </summary>
    ''' <param name="Parameter">The parameters of the working operation.</param>
    ''' <param name="Text">The text for the title.</param>
    ''' <param name="Left">Left position of the dialog.</param>
    ''' <param name="Top">Top position of the dialog.</param>
    ''' <param name="DockStyle">The renderer for the status bar.</param>
    Public Sub New(Parameter As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter,
                   Optional ByVal Text As String = "",
                   Optional ByVal Left As Integer = -1,
                   Optional ByVal Top As Integer = -1,
                   Optional DockStyle As ToolStripRenderer = Nothing)
        InitializeComponent()
        _Parameter = Parameter
        _Title = Text
        Me.Text = Text
        'Change background color
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(StatusStrip, Color.White)
        'Change renderer for statusstrip
        If DockStyle IsNot Nothing Then Me.StatusStrip.Renderer = DockStyle
        'Set position
        If Left > -1 AndAlso Top > -1 Then
            Me.Left = Left
            Me.Top = Top
            Me.StartPosition = FormStartPosition.Manual
        End If
    End Sub
    ''' <summary>
    ''' Change the height of the form, because StatusStrip is on the bottom of the form.
    ''' </summary>
    ''' <param name="e">Parameter for this method.</param>
    Protected Overrides Sub OnShown(e As EventArgs)
        Dim StatusStripHeight As Integer = StatusStrip.Top
        If StatusStripHeight > 0 Then
            'Change minimum size for form
            Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height - StatusStripHeight)
            'Change maximum size for form
            Me.MaximumSize = New Size(Me.MaximumSize.Width, Me.MaximumSize.Height - StatusStripHeight)
        End If
        MyBase.OnShown(e)
    End Sub
    ''' <summary>
    ''' Returns true, if the user pushes the button 'Stop' and false, if not.
    ''' </summary>
    Public ReadOnly Property IsStopped As Boolean
        Get
            Return _Stop
        End Get
    End Property
#Region "Thread-safe methods"
    Private Delegate Sub NoParameterDelegate()
    Private Delegate Sub IntegerDelegate(Value As Integer)
    Private Delegate Sub StringDelegate(Value As String)
    ''' <summary>
    ''' Closes and disposes the dialog.
    ''' </summary>
    Public Sub ThreadingSave_Close()
        MyBase.Invoke(New NoParameterDelegate(AddressOf _Projektdatei_Save_Close))
    End Sub
    ''' <summary>
    ''' Set the maximum for the progress bar.
    ''' </summary>
    ''' <param name="Value">The maximum for the progress bar.</param>
    Public Sub ThreadingSave_SetProgressMaximum(ByVal Value As Integer)
        Me.Invoke(New IntegerDelegate(AddressOf _Projektdatei_Save_SetProgressMaximum), Value)
    End Sub
    ''' <summary>
    ''' Sets the text in the status bar.
    ''' </summary>
    ''' <param name="Value">The text.</param>
    Public Sub ThreadingSave_SetStatusText(ByVal Value As String)
        Me.Invoke(New StringDelegate(AddressOf _Projektdatei_Save_SetStatusText), Value)
    End Sub
    ''' <summary>
    ''' Executes a progress step.
    ''' </summary>
    Public Sub ThreadingSave_PerformProgress()
        Me.Invoke(_Del_ProgressPerform)
    End Sub

    Private Sub _Projektdatei_Save_Close()
        _SaveClose = True
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub _Projektdatei_Save_SetProgressMaximum(ByVal Value As Integer)
        Me.tsProgressBar.Minimum = 0
        Me.tsProgressBar.Value = 0
        Me.tsProgressBar.Maximum = Value
        _Count = Value
    End Sub

    Private Sub _Projektdatei_Save_SetStatusText(ByVal Value As String)
        Me.tsStatus.Text = Value
    End Sub

    Private Sub _Projektdatei_Save_PerformProgress()
        Me.tsProgressBar.PerformStep()
        Me.tsCounter.Text = Me.tsProgressBar.Value.ToString & ";" & _Count.ToString
        Select Case Me.WindowState
            Case FormWindowState.Minimized
                Me.Text = Me.tsCounter.Text & "%-" & _Title
        End Select
    End Sub
#End Region

    Private Sub dlgProgress_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Me.Opacity = 1
        Me.Refresh()
    End Sub

    Private Sub dlgProgress_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        Me.Opacity = 0.5
        Me.Refresh()
    End Sub

    Private Sub dlgProgress_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Select Case Me.WindowState
            Case FormWindowState.Normal
                Me.Text = _Title
        End Select
    End Sub

    Private Sub dlgProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        _Thread = _Parameter.Thread
        _Del_ProgressPerform = AddressOf _Projektdatei_Save_PerformProgress
        _Projektdatei_Save_SetProgressMaximum(_Parameter.Count)
        _Parameter.ProgressDialog = Me
        If _Thread IsNot Nothing Then _Thread.Start(_Parameter)
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        _Stop = True
        RaiseEvent StopAction()
    End Sub

    Private Sub dlgProgress_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                If Not _SaveClose Then
                    _Stop = True
                    RaiseEvent StopAction()
                    e.Cancel = True
                End If
            Case CloseReason.FormOwnerClosing, CloseReason.TaskManagerClosing
                If _Thread IsNot Nothing Then
                    Dim TMP As Boolean = _Thread.IsAlive
                    If TMP Then _Thread.Abort()
                End If
        End Select
        _Del_ProgressPerform = Nothing
    End Sub

End Class
