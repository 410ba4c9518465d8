<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShapeView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tscShapeView As System.Windows.Forms.ToolStripContainer
    Friend WithEvents tsShapeView As System.Windows.Forms.ToolStrip
    Friend WithEvents ShapeOpen As System.Windows.Forms.ToolStripButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tscShapeView = New System.Windows.Forms.ToolStripContainer()
        Me.tsShapeView = New System.Windows.Forms.ToolStrip()
        Me.ShapeOpen = New System.Windows.Forms.ToolStripButton()
        Me.tscShapeView.TopToolStripPanel.SuspendLayout()
        Me.tscShapeView.SuspendLayout()
        Me.tsShapeView.SuspendLayout()
        Me.SuspendLayout()
        '
        'tscShapeView
        '
        '
        'tscShapeView.ContentPanel
        '
        Me.tscShapeView.ContentPanel.Size = New System.Drawing.Size(800, 467)
        Me.tscShapeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tscShapeView.Location = New System.Drawing.Point(0, 0)
        Me.tscShapeView.Name = "tscShapeView"
        Me.tscShapeView.Size = New System.Drawing.Size(800, 500)
        Me.tscShapeView.TabIndex = 0
        Me.tscShapeView.Text = "ToolStripContainer1"
        '
        'tscShapeView.TopToolStripPanel
        '
        Me.tscShapeView.TopToolStripPanel.Controls.Add(Me.tsShapeView)
        '
        'tsShapeView
        '
        Me.tsShapeView.Dock = System.Windows.Forms.DockStyle.None
        Me.tsShapeView.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.tsShapeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShapeOpen})
        Me.tsShapeView.Location = New System.Drawing.Point(3, 0)
        Me.tsShapeView.Name = "tsShapeView"
        Me.tsShapeView.Size = New System.Drawing.Size(72, 33)
        Me.tsShapeView.TabIndex = 0
        '
        'ShapeOpen
        '
        Me.ShapeOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShapeOpen.Image = Global.My.Resources.Resources.Open_file
        Me.ShapeOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShapeOpen.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.ShapeOpen.Name = "ShapeOpen"
        Me.ShapeOpen.Size = New System.Drawing.Size(28, 28)
        Me.ShapeOpen.Text = "ToolStripButton1"
        '
        'ShapeView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tscShapeView)
        Me.Name = "ShapeView"
        Me.Size = New System.Drawing.Size(800, 500)
        Me.tscShapeView.TopToolStripPanel.ResumeLayout(False)
        Me.tscShapeView.TopToolStripPanel.PerformLayout()
        Me.tscShapeView.ResumeLayout(False)
        Me.tscShapeView.PerformLayout()
        Me.tsShapeView.ResumeLayout(False)
        Me.tsShapeView.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
