' A progress window for a batch run over a list of files, with start, pause, stop and speed
' controls, an output text box, and a status strip holding a progress bar. The constructor builds
' the designer layout, stores the files, tasks and parent view, sizes the progress bar, and fills
' the speed list. It then creates a high-priority thread on Run, shows the form, and only after
' that starts the thread, so the window is on screen before the background work begins.
Imports System.Threading
Imports RenraRia.File
Imports RenraRia.Localization
Imports System.ComponentModel
Imports RenraRia
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Windows

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmProcess
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose, not when called from a
            ' finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProcess))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.TSB_Start = New System.Windows.Forms.ToolStripButton()
        Me.TSC_Pause = New System.Windows.Forms.ToolStripButton()
        Me.TSC_Stop = New System.Windows.Forms.ToolStripButton()
        Me.TSC_Speed = New ToolStripWPComboBox()
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.txtAusgabe = New System.Windows.Forms.TextBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.Progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip.SuspendLayout()
        Me.TableLayoutPanel.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.HelpProvider.SetHelpKeyword(Me.ToolStrip, resources.GetString("ToolStrip.HelpKeyword"))
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSB_Start, Me.TSC_Pause, Me.TSC_Stop, Me.TSC_Speed})
        resources.ApplyResources(Me.ToolStrip, "ToolStrip")
        Me.ToolStrip.Name = "ToolStrip"
        Me.HelpProvider.SetShowHelp(Me.ToolStrip, CType(resources.GetObject("ToolStrip.ShowHelp"), Boolean))
        Me.ToolStrip.Stretch = True
        '
        'TSB_Start
        '
        Me.TSB_Start.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.TSB_Start, "TSB_Start")
        Me.TSB_Start.ForeColor = System.Drawing.Color.Lime
        Me.TSB_Start.Image = Global.My.Resources.Resources.Play
        Me.TSB_Start.Name = "TSB_Start"
        '
        'TSC_Pause
        '
        Me.TSC_Pause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.TSC_Pause, "TSC_Pause")
        Me.TSC_Pause.ForeColor = System.Drawing.Color.DodgerBlue
        Me.TSC_Pause.Image = Global.My.Resources.Resources.Pause
        Me.TSC_Pause.Name = "TSC_Pause"
        '
        'TSC_Stop
        '
        Me.TSC_Stop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.TSC_Stop, "TSC_Stop")
        Me.TSC_Stop.Image = Global.My.Resources.Resources.StopPlaying
        Me.TSC_Stop.Name = "TSC_Stop"
        '
        'TSC_Speed
        '
        Me.TSC_Speed.BackColor = System.Drawing.Color.White
        Me.TSC_Speed.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.TSC_Speed.DefaultHeight = 28
        Me.TSC_Speed.DrawSelectedSeparateLines = True
        resources.ApplyResources(Me.TSC_Speed, "TSC_Speed")
        Me.TSC_Speed.ForeColor = System.Drawing.Color.Black
        Me.TSC_Speed.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.TSC_Speed.ImageSize = New System.Drawing.Size(0, 0)
        Me.TSC_Speed.Name = "TSC_Speed"
        Me.TSC_Speed.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.TSC_Speed.StringItems = New String() {"TSC_Speed.StringItems", "TSC_Speed.StringItems1", "TSC_Speed.StringItems2", "TSC_Speed.StringItems3", "TSC_Speed.StringItems4"}
        Me.TSC_Speed.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.txtAusgabe, 0, 0)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanel, CType(resources.GetObject("TableLayoutPanel.ShowHelp"), Boolean))
        '
        'txtAusgabe
        '
        resources.ApplyResources(Me.txtAusgabe, "txtAusgabe")
        Me.HelpProvider.SetHelpKeyword(Me.txtAusgabe, resources.GetString("txtAusgabe.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtAusgabe, CType(resources.GetObject("txtAusgabe.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtAusgabe.Name = "txtAusgabe"
        Me.txtAusgabe.ReadOnly = True
        Me.HelpProvider.SetShowHelp(Me.txtAusgabe, CType(resources.GetObject("txtAusgabe.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtAusgabe, resources.GetString("txtAusgabe.ToolTip"))
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Progress, Me.Status})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.HelpProvider.SetShowHelp(Me.StatusStrip, CType(resources.GetObject("StatusStrip.ShowHelp"), Boolean))
        '
        'Progress
        '
        Me.Progress.Name = "Progress"
        resources.ApplyResources(Me.Progress, "Progress")
        '
        'Status
        '
        Me.Status.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Status.Name = "Status"
        Me.Status.Overflow = System.Windows.Forms.ToolStripItemOverflow.Always
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.Spring = True
        '
        'frmProcess
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.Controls.Add(Me.ToolStrip)
        Me.MaximizeBox = False
        Me.Name = "frmProcess"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtAusgabe As System.Windows.Forms.TextBox
    Friend WithEvents TSB_Start As ToolStripButton
    Friend WithEvents TSC_Pause As ToolStripButton
    Friend WithEvents TSC_Stop As ToolStripButton
    Friend WithEvents TSC_Speed As ToolStripWPComboBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents Progress As ToolStripProgressBar
    Friend WithEvents Status As ToolStripStatusLabel
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once per type by the shared initializer and indexed by ResourceIndex when the speed
    ''' list is built.
    ''' </summary>
    Private Shared _Resources() As String = LoadResources()

    Private mv_aBatchTask() As Batch.BatchListItem
    Private mv_Files() As FileInfo
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so code that reads it before any assignment
    ''' sees zero sequences.
    ''' </summary>
    Private mv_Sequences() As EscapeSequence = {}
    Private mv_INIProperty As INI.FileBase
    Private mv_Wait As Boolean = False
    Private mv_Stop As Boolean = False
    Public [Error] As New ErrorContainer("Fehlermeldung")

    Public WithEvents mv_Parent As Batch.View

    Public Event Ready As ReadyEventHandler
    Protected _Ready As Boolean
    Private mv_Thread As Thread

    Private _IPTCEscapeSequenz As EscapeSequence = Nothing
    Private _ExifTranslate As ExifTranslateTags = Nothing

    ' Taskleiste in Windows 7
    Private _tbm As Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager = Nothing

    ''' <summary>
    ''' Shared, so every instance of this form uses the same localization object and its events.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String

    Private mv_FindArrayString As String = ""

    Public Sub New(ByVal Files() As FileInfo, ByVal aBatchTask() As Batch.BatchListItem, ByVal Prop As INI.File, Optional ByVal Parent As Batch.View = Nothing, Optional ByVal IPTCEscapeSequenz As EscapeSequence = Nothing)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' In Windows 7 Symbol in der Taskleiste durch Fortschrittsanzeigebalken ersetzen
        If Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.IsPlatformSupported Then
            If OperatingSystem.WhichOS() >= OS.Windows7 Then
                Me._tbm = Microsoft.WindowsAPICodePack.Taskbar.TaskbarManager.Instance()
                ' Me.Handle forces the window handle to exist. A timestamp string as the
                ' application id makes this window's taskbar entry separate from the main
                ' program's.
                Me._tbm.SetApplicationIdForSpecificWindow(Me.Handle, Now.ToString)
            End If
        End If

        _IPTCEscapeSequenz = IPTCEscapeSequenz
        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        ' Get Program properties
        mv_INIProperty = PropertyFile()

        ' Load LocalizationBase
        LoadLanguage()

        ' Insert code required on object creation below this point.

        Me.mv_aBatchTask = aBatchTask
        ' The progress bar maximum is set from this array's upper bound, so five files give a
        ' maximum of 4, the index of the last file.
        Me.mv_Files = Files

        ' Set maximum of progressbar
        Me.Progress.Maximum = Me.mv_Files.GetUpperBound(0)

        Me.mv_Parent = Parent

        ' Add BoundsSpeeds
        With Me.TSC_Speed.WPComboBoxControl
            Try
                .BeginUpdate()
                With .Items
                    .Clear()
                    ' The order fixes the indexes: VeryHigh is 0 and VeryLow is 4, so the default
                    ' index 2 set below selects Normal.
                    .Add(_Resources(ResourceIndex.VeryHigh))
                    .Add(_Resources(ResourceIndex.High))
                    .Add(_Resources(ResourceIndex.Normal))
                    .Add(_Resources(ResourceIndex.Low))
                    .Add(_Resources(ResourceIndex.VeryLow))
                End With
            Finally
                ' In Finally, so the list repaints again even if adding an item fails.
                .EndUpdate()
            End Try
        End With

        ' The start button begins disabled because the worker thread is started directly at the
        ' end of the constructor.
        Me.TSB_Start.Enabled = False ' Starttaste deaktivieren

        ' Standardeinstellung sichern
        Me.TSC_Speed.SelectedIndex = 2

        Me.mv_Thread = New Thread(AddressOf Run)
        ' The thread is created here but not started until the form has been shown.
        Me.mv_Thread.Priority = ThreadPriority.Highest

        ' Attribute Prüfen
        If Prop IsNot Nothing Then
            ' Without a property file, _ExifTranslate stays Nothing.
            Me._ExifTranslate = New ExifTranslateTags(Prop)
        End If

        Me.Show()

        Try
            ' Any exception from starting the thread is caught and ignored, so the constructor
            ' still returns with the form visible.
            mv_Thread.Start()
        Catch tae As ThreadAbortException
        Catch ex As System.Exception
        End Try
    End Sub

End Class
