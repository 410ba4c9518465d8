<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgProgress))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.tsbStop = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsCounter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.tsStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbStop, Me.tsCounter, Me.tsProgressBar, Me.tsStatus})
        Me.StatusStrip.Name = "StatusStrip"
        '
        'tsbStop
        '
        Me.tsbStop.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbStop.Image = Global.My.Resources.Resources.Cancel
        resources.ApplyResources(Me.tsbStop, "tsbStop")
        Me.tsbStop.Name = "tsbStop"
        Me.tsbStop.ShowDropDownArrow = False
        '
        'tsCounter
        '
        resources.ApplyResources(Me.tsCounter, "tsCounter")
        Me.tsCounter.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsCounter.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsCounter.Name = "tsCounter"
        Me.tsCounter.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        '
        'tsProgressBar
        '
        Me.tsProgressBar.Name = "tsProgressBar"
        Me.tsProgressBar.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.tsProgressBar, "tsProgressBar")
        Me.tsProgressBar.Step = 1
        '
        'tsStatus
        '
        Me.tsStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsStatus.Name = "tsStatus"
        Me.tsStatus.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.tsStatus, "tsStatus")
        '
        'dlgProgress
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.Name = "dlgProgress"
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Private WithEvents tsStatus As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents tsCounter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsProgressBar As System.Windows.Forms.ToolStripProgressBar
    Private WithEvents tsbStop As System.Windows.Forms.ToolStripDropDownButton

End Class
