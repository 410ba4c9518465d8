<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FastDialog
	Inherits System.Windows.Forms.Form

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

	'Wird vom Windows Form-Designer benötigt.
	Private components As ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FastDialog))
		Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
		Me.btnFastLeft = New System.Windows.Forms.Button()
		Me.btnFirst = New System.Windows.Forms.Button()
		Me.btnLeft = New System.Windows.Forms.Button()
		Me.Status = New System.Windows.Forms.TextBox()
		Me.btnLast = New System.Windows.Forms.Button()
		Me.btnFastRight = New System.Windows.Forms.Button()
		Me.btnRight = New System.Windows.Forms.Button()
		Me.btnIxteRio = New System.Windows.Forms.Button()
		Me.PictureInfo = New PictureInfo()
		Me.btnGoTo = New System.Windows.Forms.Button()
		Me.btnClose = New ColorButton()
		Me.staDirty = New System.Windows.Forms.Label()
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.tlpMaster.SuspendLayout()
		Me.SuspendLayout()
		'
		'tlpMaster
		'
		resources.ApplyResources(Me.tlpMaster, "tlpMaster")
		Me.tlpMaster.Controls.Add(Me.btnFastLeft, 1, 1)
		Me.tlpMaster.Controls.Add(Me.btnFirst, 0, 1)
		Me.tlpMaster.Controls.Add(Me.btnLeft, 2, 1)
		Me.tlpMaster.Controls.Add(Me.Status, 4, 1)
		Me.tlpMaster.Controls.Add(Me.btnLast, 8, 1)
		Me.tlpMaster.Controls.Add(Me.btnFastRight, 7, 1)
		Me.tlpMaster.Controls.Add(Me.btnRight, 6, 1)
		Me.tlpMaster.Controls.Add(Me.btnIxteRio, 0, 2)
		Me.tlpMaster.Controls.Add(Me.PictureInfo, 0, 0)
		Me.tlpMaster.Controls.Add(Me.btnGoTo, 5, 1)
		Me.tlpMaster.Controls.Add(Me.btnClose, 5, 2)
		Me.tlpMaster.Controls.Add(Me.staDirty, 3, 1)
		Me.tlpMaster.Name = "tlpMaster"
		Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
		'
		'btnFastLeft
		'
		resources.ApplyResources(Me.btnFastLeft, "btnFastLeft")
		Me.btnFastLeft.Name = "btnFastLeft"
		Me.ToolTip.SetToolTip(Me.btnFastLeft, resources.GetString("btnFastLeft.ToolTip"))
		Me.btnFastLeft.UseVisualStyleBackColor = True
		'
		'btnFirst
		'
		resources.ApplyResources(Me.btnFirst, "btnFirst")
		Me.btnFirst.Name = "btnFirst"
		Me.ToolTip.SetToolTip(Me.btnFirst, resources.GetString("btnFirst.ToolTip"))
		Me.btnFirst.UseVisualStyleBackColor = True
		'
		'btnLeft
		'
		resources.ApplyResources(Me.btnLeft, "btnLeft")
		Me.btnLeft.Name = "btnLeft"
		Me.ToolTip.SetToolTip(Me.btnLeft, resources.GetString("btnLeft.ToolTip"))
		Me.btnLeft.UseVisualStyleBackColor = True
		'
		'Status
		'
		resources.ApplyResources(Me.Status, "Status")
		Me.Status.Name = "Status"
		Me.Status.Tag = "NoTranslation"
		Me.ToolTip.SetToolTip(Me.Status, resources.GetString("Status.ToolTip"))
		'
		'btnLast
		'
		resources.ApplyResources(Me.btnLast, "btnLast")
		Me.btnLast.Name = "btnLast"
		Me.ToolTip.SetToolTip(Me.btnLast, resources.GetString("btnLast.ToolTip"))
		Me.btnLast.UseVisualStyleBackColor = True
		'
		'btnFastRight
		'
		resources.ApplyResources(Me.btnFastRight, "btnFastRight")
		Me.btnFastRight.Name = "btnFastRight"
		Me.ToolTip.SetToolTip(Me.btnFastRight, resources.GetString("btnFastRight.ToolTip"))
		Me.btnFastRight.UseVisualStyleBackColor = True
		'
		'btnRight
		'
		resources.ApplyResources(Me.btnRight, "btnRight")
		Me.btnRight.Name = "btnRight"
		Me.ToolTip.SetToolTip(Me.btnRight, resources.GetString("btnRight.ToolTip"))
		Me.btnRight.UseVisualStyleBackColor = True
		'
		'btnIxteRio
		'
		resources.ApplyResources(Me.btnIxteRio, "btnIxteRio")
		Me.tlpMaster.SetColumnSpan(Me.btnIxteRio, 4)
		Me.btnIxteRio.Image = My.Resources.Resources.WPInfo16
		Me.btnIxteRio.Name = "btnIxteRio"
		Me.ToolTip.SetToolTip(Me.btnIxteRio, resources.GetString("btnIxteRio.ToolTip"))
		Me.btnIxteRio.UseVisualStyleBackColor = True
		'
		'PictureInfo
		'
		resources.ApplyResources(Me.PictureInfo, "PictureInfo")
		Me.tlpMaster.SetColumnSpan(Me.PictureInfo, 9)
		Me.PictureInfo.Dirty = False
		Me.PictureInfo.DoInit = False
		Me.PictureInfo.Name = "PictureInfo"
		Me.PictureInfo.Picture = Nothing
		Me.PictureInfo.ToggleFullRowClick = True
		Me.ToolTip.SetToolTip(Me.PictureInfo, resources.GetString("PictureInfo.ToolTip"))
		'
		'btnGoTo
		'
		resources.ApplyResources(Me.btnGoTo, "btnGoTo")
		Me.btnGoTo.Name = "btnGoTo"
		Me.ToolTip.SetToolTip(Me.btnGoTo, resources.GetString("btnGoTo.ToolTip"))
		Me.btnGoTo.UseVisualStyleBackColor = True
		'
		'btnClose
		'
		resources.ApplyResources(Me.btnClose, "btnClose")
		Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
		Me.tlpMaster.SetColumnSpan(Me.btnClose, 4)
		Me.btnClose.ForeColor = System.Drawing.Color.White
		Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
		Me.btnClose.Name = "btnClose"
		Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
		Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
		Me.ToolTip.SetToolTip(Me.btnClose, resources.GetString("btnClose.ToolTip"))
		Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
		Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
		Me.btnClose.UseVisualStyleBackColor = False
		'
		'staDirty
		'
		resources.ApplyResources(Me.staDirty, "staDirty")
		Me.staDirty.ForeColor = System.Drawing.Color.ForestGreen
		Me.staDirty.Name = "staDirty"
		Me.ToolTip.SetToolTip(Me.staDirty, resources.GetString("staDirty.ToolTip"))
		'
		'FastDialog
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.tlpMaster)
		Me.KeyPreview = True
		Me.Name = "FastDialog"
		Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
		Me.TopMost = True
		Me.tlpMaster.ResumeLayout(False)
		Me.tlpMaster.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents tlpMaster As TableLayoutPanel
	Friend WithEvents ToolTip As ToolTip
	Private WithEvents btnClose As ColorButton
	Private WithEvents btnFirst As Button
	Private WithEvents btnFastLeft As Button
	Private WithEvents btnLeft As Button
	Private WithEvents Status As TextBox
	Private WithEvents btnLast As Button
	Private WithEvents btnFastRight As Button
	Private WithEvents btnRight As Button
	Private WithEvents PictureInfo As PictureInfo
	Private WithEvents btnGoTo As Button
	Friend WithEvents staDirty As Label
	Public WithEvents btnIxteRio As Button
End Class
