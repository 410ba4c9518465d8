<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GeoField
	Inherits UserControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Erforderlich für den Windows Form-Designer
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GeoField))
		Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
		Me.cmEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.tsmCut = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmCopy = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmCopyDouble = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmCopyPart = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmPaste = New System.Windows.Forms.ToolStripMenuItem()
		Me.tsmDelete = New System.Windows.Forms.ToolStripMenuItem()
		Me.labSecond = New System.Windows.Forms.Label()
		Me.labMinute = New System.Windows.Forms.Label()
		Me.numDegrees = New System.Windows.Forms.NumericUpDown()
		Me.numMinutes = New System.Windows.Forms.NumericUpDown()
		Me.numSeconds = New System.Windows.Forms.NumericUpDown()
		Me.labDegrees = New System.Windows.Forms.Label()
		Me.btnSphere = New ColorButton()
		Me.tlpMaster.SuspendLayout()
		Me.cmEdit.SuspendLayout()
		CType(Me.numDegrees, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.numMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.numSeconds, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'tlpMaster
		'
		Me.tlpMaster.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.tlpMaster.BackColor = System.Drawing.Color.Transparent
		Me.tlpMaster.ColumnCount = 7
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 42.0!))
		Me.tlpMaster.ContextMenuStrip = Me.cmEdit
		Me.tlpMaster.Controls.Add(Me.labSecond, 5, 0)
		Me.tlpMaster.Controls.Add(Me.labMinute, 3, 0)
		Me.tlpMaster.Controls.Add(Me.numDegrees, 0, 0)
		Me.tlpMaster.Controls.Add(Me.numMinutes, 2, 0)
		Me.tlpMaster.Controls.Add(Me.numSeconds, 4, 0)
		Me.tlpMaster.Controls.Add(Me.labDegrees, 1, 0)
		Me.tlpMaster.Controls.Add(Me.btnSphere, 6, 0)
		Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tlpMaster.Location = New System.Drawing.Point(0, 0)
		Me.tlpMaster.Margin = New System.Windows.Forms.Padding(0)
		Me.tlpMaster.Name = "tlpMaster"
		Me.tlpMaster.RowCount = 1
		Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.tlpMaster.Size = New System.Drawing.Size(195, 24)
		Me.tlpMaster.TabIndex = 0
		'
		'cmEdit
		'
		Me.cmEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCut, Me.tsmCopy, Me.tsmCopyDouble, Me.tsmCopyPart, Me.tsmPaste, Me.tsmDelete})
		Me.cmEdit.Name = ""
		Me.cmEdit.Size = New System.Drawing.Size(172, 136)
		'
		'tsmCut
		'
		Me.tsmCut.Image = CType(resources.GetObject(""), System.Drawing.Image)
		Me.tsmCut.Name = ""
		Me.tsmCut.Size = New System.Drawing.Size(171, 22)
		Me.tsmCut.Text = ""
		'
		'tsmCopy
		'
		Me.tsmCopy.Image = CType(resources.GetObject(""), System.Drawing.Image)
		Me.tsmCopy.Name = ""
		Me.tsmCopy.Size = New System.Drawing.Size(171, 22)
		Me.tsmCopy.Text = ""
		'
		'tsmCopyDouble
		'
		Me.tsmCopyDouble.Image = CType(resources.GetObject(""), System.Drawing.Image)
		Me.tsmCopyDouble.Name = ""
		Me.tsmCopyDouble.Size = New System.Drawing.Size(171, 22)
		Me.tsmCopyDouble.Text = ""
		'
		'tsmCopyPart
		'
		Me.tsmCopyPart.Name = ""
		Me.tsmCopyPart.Size = New System.Drawing.Size(171, 22)
		Me.tsmCopyPart.Text = ""
		'
		'tsmPaste
		'
		Me.tsmPaste.Image = CType(resources.GetObject(""), System.Drawing.Image)
		Me.tsmPaste.Name = ""
		Me.tsmPaste.Size = New System.Drawing.Size(171, 22)
		Me.tsmPaste.Text = ""
		'
		'tsmDelete
		'
		Me.tsmDelete.Image = CType(resources.GetObject(""), System.Drawing.Image)
		Me.tsmDelete.Name = ""
		Me.tsmDelete.Size = New System.Drawing.Size(171, 22)
		Me.tsmDelete.Text = ""
		'
		'labSecond
		'
		Me.labSecond.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labSecond.AutoSize = True
		Me.labSecond.BackColor = System.Drawing.Color.Transparent
		Me.labSecond.ContextMenuStrip = Me.cmEdit
		Me.labSecond.Location = New System.Drawing.Point(137, 4)
		Me.labSecond.Margin = New System.Windows.Forms.Padding(0, 0, 2, 2)
		Me.labSecond.Name = ""
		Me.labSecond.Size = New System.Drawing.Size(12, 13)
		Me.labSecond.TabIndex = 6
		Me.labSecond.Text = ""
		'
		'labMinute
		'
		Me.labMinute.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labMinute.AutoSize = True
		Me.labMinute.BackColor = System.Drawing.Color.Transparent
		Me.labMinute.ContextMenuStrip = Me.cmEdit
		Me.labMinute.Location = New System.Drawing.Point(79, 4)
		Me.labMinute.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
		Me.labMinute.Name = ""
		Me.labMinute.Size = New System.Drawing.Size(9, 13)
		Me.labMinute.TabIndex = 5
		Me.labMinute.Text = ""
		'
		'numDegrees
		'
		Me.numDegrees.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.numDegrees.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.numDegrees.ContextMenuStrip = Me.cmEdit
		Me.numDegrees.Enabled = False
		Me.numDegrees.Location = New System.Drawing.Point(0, 4)
		Me.numDegrees.Margin = New System.Windows.Forms.Padding(0)
		Me.numDegrees.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
		Me.numDegrees.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
		Me.numDegrees.Name = ""
		Me.numDegrees.Size = New System.Drawing.Size(39, 16)
		Me.numDegrees.TabIndex = 0
		Me.numDegrees.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.numDegrees.Value = New Decimal(New Integer() {0, 0, 0, 0})
		'
		'numMinutes
		'
		Me.numMinutes.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.numMinutes.AutoSize = True
		Me.numMinutes.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.numMinutes.ContextMenuStrip = Me.cmEdit
		Me.numMinutes.Enabled = False
		Me.numMinutes.Location = New System.Drawing.Point(50, 4)
		Me.numMinutes.Margin = New System.Windows.Forms.Padding(0)
		Me.numMinutes.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
		Me.numMinutes.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
		Me.numMinutes.Name = ""
		Me.numMinutes.Size = New System.Drawing.Size(29, 16)
		Me.numMinutes.TabIndex = 1
		Me.numMinutes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.numMinutes.Value = New Decimal(New Integer() {0, 0, 0, 0})
		'
		'numSeconds
		'
		Me.numSeconds.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.numSeconds.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.numSeconds.ContextMenuStrip = Me.cmEdit
		Me.numSeconds.DecimalPlaces = 6
		Me.numSeconds.Enabled = False
		Me.numSeconds.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
		Me.numSeconds.Location = New System.Drawing.Point(88, 4)
		Me.numSeconds.Margin = New System.Windows.Forms.Padding(0)
		Me.numSeconds.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
		Me.numSeconds.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
		Me.numSeconds.Name = ""
		Me.numSeconds.Size = New System.Drawing.Size(49, 16)
		Me.numSeconds.TabIndex = 2
		Me.numSeconds.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.numSeconds.Value = New Decimal(New Integer() {0, 0, 0, 0})
		'
		'labDegrees
		'
		Me.labDegrees.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labDegrees.AutoSize = True
		Me.labDegrees.BackColor = System.Drawing.Color.Transparent
		Me.labDegrees.ContextMenuStrip = Me.cmEdit
		Me.labDegrees.Location = New System.Drawing.Point(39, 4)
		Me.labDegrees.Margin = New System.Windows.Forms.Padding(0, 0, 0, 2)
		Me.labDegrees.Name = ""
		Me.labDegrees.Size = New System.Drawing.Size(11, 13)
		Me.labDegrees.TabIndex = 4
		Me.labDegrees.Text = "±"
		'
		'btnSphere
		'
		Me.btnSphere.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnSphere.BackColor = System.Drawing.SystemColors.Control
		Me.btnSphere.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
		Me.btnSphere.ContextMenuStrip = Me.cmEdit
		Me.btnSphere.HotColor = System.Drawing.Color.LightCyan
		Me.btnSphere.Image = Nothing
		Me.btnSphere.Location = New System.Drawing.Point(152, 0)
		Me.btnSphere.Margin = New System.Windows.Forms.Padding(1, 0, 0, 0)
		Me.btnSphere.Name = ""
		Me.btnSphere.PressedColor = System.Drawing.Color.LightSkyBlue
		Me.btnSphere.Size = New System.Drawing.Size(43, 24)
		Me.btnSphere.TabIndex = 7
		Me.btnSphere.UserOffset = New System.Drawing.Size(0, 0)
		Me.btnSphere.UserResize = New System.Drawing.Size(0, 0)
		Me.btnSphere.UseVisualStyleBackColor = False
		Me.btnSphere.Wrap = False
		'
		'GeoField
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoSize = True
		Me.BackColor = System.Drawing.Color.White
		Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Controls.Add(Me.tlpMaster)
		Me.Name = ""
		Me.Size = New System.Drawing.Size(195, 24)
		Me.tlpMaster.ResumeLayout(False)
		Me.tlpMaster.PerformLayout()
		Me.cmEdit.ResumeLayout(False)
		CType(Me.numDegrees, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.numMinutes, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.numSeconds, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Private WithEvents numDegrees As System.Windows.Forms.NumericUpDown
	Private WithEvents numMinutes As System.Windows.Forms.NumericUpDown
	Private WithEvents numSeconds As System.Windows.Forms.NumericUpDown
	Friend WithEvents labSecond As System.Windows.Forms.Label
	Friend WithEvents labMinute As System.Windows.Forms.Label
	Friend WithEvents labDegrees As System.Windows.Forms.Label
	Private WithEvents btnSphere As ColorButton
	Friend WithEvents tlpMaster As TableLayoutPanel
	Friend WithEvents cmEdit As ContextMenuStrip
	Friend WithEvents tsmCut As ToolStripMenuItem
	Friend WithEvents tsmCopy As ToolStripMenuItem
	Friend WithEvents tsmPaste As ToolStripMenuItem
	Friend WithEvents tsmDelete As ToolStripMenuItem
	Friend WithEvents tsmCopyDouble As ToolStripMenuItem
	Friend WithEvents tsmCopyPart As ToolStripMenuItem
End Class
