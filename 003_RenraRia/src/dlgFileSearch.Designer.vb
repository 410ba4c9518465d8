<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgFileSearch
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgFileSearch))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.labFile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtSearchText = New System.Windows.Forms.ToolStripTextBox()
        Me.tsbBack = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsbForward = New System.Windows.Forms.ToolStripDropDownButton()
        Me.StatusText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsbStop = New System.Windows.Forms.ToolStripDropDownButton()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.labFile, Me.txtSearchText, Me.tsbBack, Me.tsbForward, Me.StatusText, Me.tsbStop})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        '
        'labFile
        '
        Me.labFile.Name = "labFile"
        resources.ApplyResources(Me.labFile, "labFile")
        '
        'txtSearchText
        '
        Me.txtSearchText.AcceptsTab = True
        Me.txtSearchText.Name = "txtSearchText"
        resources.ApplyResources(Me.txtSearchText, "txtSearchText")
        '
        'tsbBack
        '
        Me.tsbBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBack.Image = Global.My.Resources.Resources.Back
        resources.ApplyResources(Me.tsbBack, "tsbBack")
        Me.tsbBack.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.tsbBack.Name = "tsbBack"
        Me.tsbBack.ShowDropDownArrow = False
        '
        'tsbForward
        '
        Me.tsbForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbForward.Image = Global.My.Resources.Resources.Forward
        resources.ApplyResources(Me.tsbForward, "tsbForward")
        Me.tsbForward.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.tsbForward.Name = "tsbForward"
        Me.tsbForward.ShowDropDownArrow = False
        '
        'StatusText
        '
        Me.StatusText.ForeColor = System.Drawing.Color.Red
        Me.StatusText.Name = "StatusText"
        resources.ApplyResources(Me.StatusText, "StatusText")
        '
        'tsbStop
        '
        Me.tsbStop.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbStop.Image = Global.My.Resources.Resources.Close
        resources.ApplyResources(Me.tsbStop, "tsbStop")
        Me.tsbStop.Margin = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.ShowDropDownArrow = False
        '
        'dlgFileSearch
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFileSearch"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents labFile As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents txtSearchText As System.Windows.Forms.ToolStripTextBox
    Private WithEvents tsbStop As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbBack As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbForward As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents StatusText As System.Windows.Forms.ToolStripStatusLabel
End Class
