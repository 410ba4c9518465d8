<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgCameraProfiles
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
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
         Me.components = New System.ComponentModel.Container()
         Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgCameraProfiles))
         Me.tlpDialogbuttons = New System.Windows.Forms.TableLayoutPanel()
         Me.OK_Button = New ColorButton()
         Me.Cancel_Button = New ColorButton()
         Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
         Me.GroupBox1 = New System.Windows.Forms.GroupBox()
         Me.tlpGroupProfiles = New System.Windows.Forms.TableLayoutPanel()
         Me.dgvProfiles = New WPSectionGrid()
         Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colMake = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colModel = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colSpecific1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colSpecificValue1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colSpecific2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.colSpecificValue2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.btnCaptionAbstractDel = New System.Windows.Forms.Button()
         Me.grpNewProfile = New System.Windows.Forms.GroupBox()
         Me.tlpNewProfile = New System.Windows.Forms.TableLayoutPanel()
         Me.labModel = New System.Windows.Forms.Label()
         Me.txtMake = New WPTextBox()
         Me.labMake = New System.Windows.Forms.Label()
         Me.txtFile = New WPTextBox()
         Me.labFile = New System.Windows.Forms.Label()
         Me.imgThumbnail = New WPImage()
         Me.labProfile = New System.Windows.Forms.Label()
         Me.txtProfile = New WPTextBox()
         Me.btnProfileEdit = New ColorButton()
         Me.chkModel = New System.Windows.Forms.CheckBox()
         Me.txtModel = New WPTextBox()
         Me.labID1 = New System.Windows.Forms.Label()
         Me.chkID1 = New System.Windows.Forms.CheckBox()
         Me.txtID1 = New WPTextBox()
         Me.btnID1 = New ColorButton()
         Me.labID1Value = New System.Windows.Forms.Label()
         Me.txtID1Value = New WPTextBox()
         Me.labID2 = New System.Windows.Forms.Label()
         Me.chkID2 = New System.Windows.Forms.CheckBox()
         Me.txtID2 = New WPTextBox()
         Me.btnID2 = New ColorButton()
         Me.labID2Value = New System.Windows.Forms.Label()
         Me.txtID2Value = New WPTextBox()
         Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
         Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
         Me.HelpProvider = New System.Windows.Forms.HelpProvider()
         Me.tlpDialogbuttons.SuspendLayout()
         Me.tlpMaster.SuspendLayout()
         Me.GroupBox1.SuspendLayout()
         Me.tlpGroupProfiles.SuspendLayout()
         CType(Me.dgvProfiles, System.ComponentModel.ISupportInitialize).BeginInit()
         Me.grpNewProfile.SuspendLayout()
         Me.tlpNewProfile.SuspendLayout()
         Me.SuspendLayout()
         '
         'tlpDialogbuttons
         '
         resources.ApplyResources(Me.tlpDialogbuttons, "tlpDialogbuttons")
         Me.tlpDialogbuttons.Controls.Add(Me.OK_Button, 0, 0)
         Me.tlpDialogbuttons.Controls.Add(Me.Cancel_Button, 1, 0)
         Me.tlpDialogbuttons.Name = "tlpDialogbuttons"
         '
         'OK_Button
         '
         resources.ApplyResources(Me.OK_Button, "OK_Button")
         Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
         Me.OK_Button.ForeColor = System.Drawing.Color.White
         Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
         Me.OK_Button.Name = "OK_Button"
         Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
         Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
         Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
         Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
         Me.OK_Button.UseVisualStyleBackColor = False
         '
         'Cancel_Button
         '
         resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
         Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
         Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
         Me.Cancel_Button.ForeColor = System.Drawing.Color.White
         Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
         Me.Cancel_Button.Name = "Cancel_Button"
         Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
         Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
         Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
         Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
         Me.Cancel_Button.UseVisualStyleBackColor = False
         '
         'tlpMaster
         '
         resources.ApplyResources(Me.tlpMaster, "tlpMaster")
         Me.tlpMaster.Controls.Add(Me.GroupBox1, 0, 1)
         Me.tlpMaster.Controls.Add(Me.tlpDialogbuttons, 0, 1)
         Me.tlpMaster.Controls.Add(Me.grpNewProfile, 0, 0)
         Me.tlpMaster.Name = "tlpMaster"
         '
         'GroupBox1
         '
         resources.ApplyResources(Me.GroupBox1, "GroupBox1")
         Me.GroupBox1.Controls.Add(Me.tlpGroupProfiles)
         Me.GroupBox1.Name = "GroupBox1"
         Me.GroupBox1.TabStop = False
         '
         'tlpGroupProfiles
         '
         resources.ApplyResources(Me.tlpGroupProfiles, "tlpGroupProfiles")
         Me.tlpGroupProfiles.Controls.Add(Me.dgvProfiles, 0, 0)
         Me.tlpGroupProfiles.Controls.Add(Me.btnCaptionAbstractDel, 1, 0)
         Me.tlpGroupProfiles.Name = "tlpGroupProfiles"
         '
         'dgvProfiles
         '
         Me.dgvProfiles.AllowUserToAddRows = False
         Me.dgvProfiles.AllowUserToResizeRows = False
         resources.ApplyResources(Me.dgvProfiles, "dgvProfiles")
         Me.dgvProfiles.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
         Me.dgvProfiles.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
         Me.dgvProfiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
         Me.dgvProfiles.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colMake, Me.colModel, Me.colSpecific1, Me.colSpecificValue1, Me.colSpecific2, Me.colSpecificValue2})
         Me.dgvProfiles.DoInit = False
         Me.dgvProfiles.Name = "dgvProfiles"
         Me.dgvProfiles.ReadOnly = True
         Me.dgvProfiles.RowHeadersVisible = False
         Me.tlpGroupProfiles.SetRowSpan(Me.dgvProfiles, 2)
         Me.dgvProfiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
         Me.dgvProfiles.UseMouseEvents4Programming = False
         '
         'colName
         '
         Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
         Me.colName.DividerWidth = 2
         resources.ApplyResources(Me.colName, "colName")
         Me.colName.Name = "colName"
         Me.colName.ReadOnly = True
         Me.colName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colMake
         '
         Me.colMake.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colMake, "colMake")
         Me.colMake.Name = "colMake"
         Me.colMake.ReadOnly = True
         Me.colMake.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colModel
         '
         Me.colModel.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colModel, "colModel")
         Me.colModel.Name = "colModel"
         Me.colModel.ReadOnly = True
         Me.colModel.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colSpecific1
         '
         Me.colSpecific1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colSpecific1, "colSpecific1")
         Me.colSpecific1.Name = "colSpecific1"
         Me.colSpecific1.ReadOnly = True
         Me.colSpecific1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colSpecificValue1
         '
         Me.colSpecificValue1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colSpecificValue1, "colSpecificValue1")
         Me.colSpecificValue1.Name = "colSpecificValue1"
         Me.colSpecificValue1.ReadOnly = True
         Me.colSpecificValue1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colSpecific2
         '
         Me.colSpecific2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colSpecific2, "colSpecific2")
         Me.colSpecific2.Name = "colSpecific2"
         Me.colSpecific2.ReadOnly = True
         Me.colSpecific2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'colSpecificValue2
         '
         Me.colSpecificValue2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
         resources.ApplyResources(Me.colSpecificValue2, "colSpecificValue2")
         Me.colSpecificValue2.Name = "colSpecificValue2"
         Me.colSpecificValue2.ReadOnly = True
         Me.colSpecificValue2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'btnCaptionAbstractDel
         '
         resources.ApplyResources(Me.btnCaptionAbstractDel, "btnCaptionAbstractDel")
         Me.btnCaptionAbstractDel.Name = "btnCaptionAbstractDel"
         Me.btnCaptionAbstractDel.TabStop = False
         Me.btnCaptionAbstractDel.UseVisualStyleBackColor = True
         '
         'grpNewProfile
         '
         resources.ApplyResources(Me.grpNewProfile, "grpNewProfile")
         Me.grpNewProfile.Controls.Add(Me.tlpNewProfile)
         Me.grpNewProfile.Name = "grpNewProfile"
         Me.grpNewProfile.TabStop = False
         '
         'tlpNewProfile
         '
         resources.ApplyResources(Me.tlpNewProfile, "tlpNewProfile")
         Me.tlpNewProfile.Controls.Add(Me.labModel, 0, 3)
         Me.tlpNewProfile.Controls.Add(Me.txtMake, 2, 2)
         Me.tlpNewProfile.Controls.Add(Me.labMake, 0, 2)
         Me.tlpNewProfile.Controls.Add(Me.txtFile, 2, 1)
         Me.tlpNewProfile.Controls.Add(Me.labFile, 0, 1)
         Me.tlpNewProfile.Controls.Add(Me.imgThumbnail, 4, 0)
         Me.tlpNewProfile.Controls.Add(Me.labProfile, 0, 0)
         Me.tlpNewProfile.Controls.Add(Me.txtProfile, 2, 0)
         Me.tlpNewProfile.Controls.Add(Me.btnProfileEdit, 3, 0)
         Me.tlpNewProfile.Controls.Add(Me.chkModel, 1, 3)
         Me.tlpNewProfile.Controls.Add(Me.txtModel, 2, 3)
         Me.tlpNewProfile.Controls.Add(Me.labID1, 0, 4)
         Me.tlpNewProfile.Controls.Add(Me.chkID1, 1, 4)
         Me.tlpNewProfile.Controls.Add(Me.txtID1, 2, 4)
         Me.tlpNewProfile.Controls.Add(Me.btnID1, 3, 4)
         Me.tlpNewProfile.Controls.Add(Me.labID1Value, 0, 5)
         Me.tlpNewProfile.Controls.Add(Me.txtID1Value, 2, 5)
         Me.tlpNewProfile.Controls.Add(Me.labID2, 0, 6)
         Me.tlpNewProfile.Controls.Add(Me.chkID2, 1, 6)
         Me.tlpNewProfile.Controls.Add(Me.txtID2, 2, 6)
         Me.tlpNewProfile.Controls.Add(Me.btnID2, 3, 6)
         Me.tlpNewProfile.Controls.Add(Me.labID2Value, 0, 7)
         Me.tlpNewProfile.Controls.Add(Me.txtID2Value, 2, 7)
         Me.tlpNewProfile.Name = "tlpNewProfile"
         '
         'labModel
         '
         resources.ApplyResources(Me.labModel, "labModel")
         Me.labModel.Name = "labModel"
         '
         'txtMake
         '
         resources.ApplyResources(Me.txtMake, "txtMake")
         Me.tlpNewProfile.SetColumnSpan(Me.txtMake, 2)
         Me.txtMake.Dirty = True
         Me.txtMake.ForeColor = System.Drawing.Color.Red
         Me.txtMake.Name = "txtMake"
         Me.txtMake.UseNoteText = True
         '
         'labMake
         '
         resources.ApplyResources(Me.labMake, "labMake")
         Me.labMake.Name = "labMake"
         '
         'txtFile
         '
         resources.ApplyResources(Me.txtFile, "txtFile")
         Me.tlpNewProfile.SetColumnSpan(Me.txtFile, 2)
         Me.txtFile.Dirty = True
         Me.txtFile.ForeColor = System.Drawing.Color.Red
         Me.txtFile.Name = "txtFile"
         Me.txtFile.UseNoteText = True
         '
         'labFile
         '
         resources.ApplyResources(Me.labFile, "labFile")
         Me.labFile.Name = "labFile"
         '
         'imgThumbnail
         '
         Me.imgThumbnail.ActionType = WPImage.MouseActionType.Move
         resources.ApplyResources(Me.imgThumbnail, "imgThumbnail")
         Me.imgThumbnail.BackColor = System.Drawing.SystemColors.AppWorkspace
         Me.imgThumbnail.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
         Me.imgThumbnail.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
         Me.imgThumbnail.Name = "imgThumbnail"
         Me.tlpNewProfile.SetRowSpan(Me.imgThumbnail, 8)
         Me.imgThumbnail.ShowFigures = True
         Me.imgThumbnail.WorkFigures = True
         Me.imgThumbnail.ZoomFactor = -1.0R
         '
         'labProfile
         '
         resources.ApplyResources(Me.labProfile, "labProfile")
         Me.labProfile.Name = "labProfile"
         '
         'txtProfile
         '
         resources.ApplyResources(Me.txtProfile, "txtProfile")
         Me.txtProfile.Dirty = True
         Me.txtProfile.ForeColor = System.Drawing.Color.Red
         Me.txtProfile.Name = "txtProfile"
         Me.txtProfile.UseNoteText = True
         '
         'btnProfileEdit
         '
         resources.ApplyResources(Me.btnProfileEdit, "btnProfileEdit")
         Me.btnProfileEdit.BackColor = System.Drawing.SystemColors.Control
         Me.btnProfileEdit.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
         Me.btnProfileEdit.Image = Global.My.Resources.Resources.write
         Me.btnProfileEdit.Name = "btnProfileEdit"
         Me.btnProfileEdit.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
         Me.btnProfileEdit.UserOffset = New System.Drawing.Size(0, 0)
         Me.btnProfileEdit.UserResize = New System.Drawing.Size(0, 0)
         Me.btnProfileEdit.UseVisualStyleBackColor = False
         '
         'chkModel
         '
         resources.ApplyResources(Me.chkModel, "chkModel")
         Me.chkModel.Name = "chkModel"
         Me.chkModel.UseVisualStyleBackColor = True
         '
         'txtModel
         '
         resources.ApplyResources(Me.txtModel, "txtModel")
         Me.tlpNewProfile.SetColumnSpan(Me.txtModel, 2)
         Me.txtModel.Dirty = True
         Me.txtModel.ForeColor = System.Drawing.Color.Red
         Me.txtModel.Name = "txtModel"
         Me.txtModel.UseNoteText = True
         '
         'labID1
         '
         resources.ApplyResources(Me.labID1, "labID1")
         Me.labID1.Name = "labID1"
         '
         'chkID1
         '
         resources.ApplyResources(Me.chkID1, "chkID1")
         Me.chkID1.Name = "chkID1"
         Me.chkID1.UseVisualStyleBackColor = True
         '
         'txtID1
         '
         resources.ApplyResources(Me.txtID1, "txtID1")
         Me.txtID1.Dirty = True
         Me.txtID1.ForeColor = System.Drawing.Color.Red
         Me.txtID1.Name = "txtID1"
         Me.txtID1.UseNoteText = True
         '
         'btnID1
         '
         resources.ApplyResources(Me.btnID1, "btnID1")
         Me.btnID1.BackColor = System.Drawing.SystemColors.Control
         Me.btnID1.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
         Me.btnID1.Name = "btnID1"
         Me.btnID1.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
         Me.btnID1.UserOffset = New System.Drawing.Size(0, 0)
         Me.btnID1.UserResize = New System.Drawing.Size(0, 0)
         Me.btnID1.UseVisualStyleBackColor = False
         '
         'labID1Value
         '
         resources.ApplyResources(Me.labID1Value, "labID1Value")
         Me.labID1Value.Name = "labID1Value"
         '
         'txtID1Value
         '
         resources.ApplyResources(Me.txtID1Value, "txtID1Value")
         Me.tlpNewProfile.SetColumnSpan(Me.txtID1Value, 2)
         Me.txtID1Value.Dirty = True
         Me.txtID1Value.ForeColor = System.Drawing.Color.Red
         Me.txtID1Value.Name = "txtID1Value"
         Me.txtID1Value.UseNoteText = True
         '
         'labID2
         '
         resources.ApplyResources(Me.labID2, "labID2")
         Me.labID2.Name = "labID2"
         '
         'chkID2
         '
         resources.ApplyResources(Me.chkID2, "chkID2")
         Me.chkID2.Name = "chkID2"
         Me.chkID2.UseVisualStyleBackColor = True
         '
         'txtID2
         '
         resources.ApplyResources(Me.txtID2, "txtID2")
         Me.txtID2.Dirty = True
         Me.txtID2.ForeColor = System.Drawing.Color.Red
         Me.txtID2.Name = "txtID2"
         Me.txtID2.UseNoteText = True
         '
         'btnID2
         '
         resources.ApplyResources(Me.btnID2, "btnID2")
         Me.btnID2.BackColor = System.Drawing.SystemColors.Control
         Me.btnID2.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
         Me.btnID2.Name = "btnID2"
         Me.btnID2.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
         Me.btnID2.UserOffset = New System.Drawing.Size(0, 0)
         Me.btnID2.UserResize = New System.Drawing.Size(0, 0)
         Me.btnID2.UseVisualStyleBackColor = False
         '
         'labID2Value
         '
         resources.ApplyResources(Me.labID2Value, "labID2Value")
         Me.labID2Value.Name = "labID2Value"
         '
         'txtID2Value
         '
         resources.ApplyResources(Me.txtID2Value, "txtID2Value")
         Me.tlpNewProfile.SetColumnSpan(Me.txtID2Value, 2)
         Me.txtID2Value.Dirty = True
         Me.txtID2Value.ForeColor = System.Drawing.Color.Red
         Me.txtID2Value.Name = "txtID2Value"
         Me.txtID2Value.UseNoteText = True
         '
         'DataGridViewTextBoxColumn1
         '
         Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
         resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
         Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
         Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
         Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'DataGridViewTextBoxColumn2
         '
         Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
         resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
         Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
         Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
         Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
         '
         'dlgCameraProfiles
         '
         Me.AcceptButton = Me.OK_Button
         resources.ApplyResources(Me, "$this")
         Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
         Me.CancelButton = Me.Cancel_Button
         Me.Controls.Add(Me.tlpMaster)
         Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
         Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
         Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
         Me.MaximizeBox = False
         Me.MinimizeBox = False
         Me.Name = "dlgCameraProfiles"
         Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
         Me.ShowInTaskbar = False
         Me.tlpDialogbuttons.ResumeLayout(False)
         Me.tlpMaster.ResumeLayout(False)
         Me.tlpMaster.PerformLayout()
         Me.GroupBox1.ResumeLayout(False)
         Me.tlpGroupProfiles.ResumeLayout(False)
         CType(Me.dgvProfiles, System.ComponentModel.ISupportInitialize).EndInit()
         Me.grpNewProfile.ResumeLayout(False)
         Me.tlpNewProfile.ResumeLayout(False)
         Me.tlpNewProfile.PerformLayout()
         Me.ResumeLayout(False)

	End Sub

   Friend WithEvents tlpDialogbuttons As System.Windows.Forms.TableLayoutPanel
   Friend WithEvents OK_Button As ColorButton
   Friend WithEvents Cancel_Button As ColorButton
   Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
   Friend WithEvents GroupBox1 As GroupBox
   Friend WithEvents tlpGroupProfiles As TableLayoutPanel
   Friend WithEvents dgvProfiles As WPSectionGrid
   Friend WithEvents grpNewProfile As GroupBox
   Friend WithEvents btnCaptionAbstractDel As Button
   Friend WithEvents tlpNewProfile As TableLayoutPanel
   Friend WithEvents imgThumbnail As WPImage
   Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
   Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
   Friend WithEvents labModel As Label
   Friend WithEvents txtMake As WPTextBox
   Friend WithEvents labMake As Label
   Friend WithEvents txtFile As WPTextBox
   Friend WithEvents labFile As Label
	Friend WithEvents labProfile As System.Windows.Forms.Label
   Friend WithEvents txtProfile As WPTextBox
   Friend WithEvents btnProfileEdit As ColorButton
   Friend WithEvents chkModel As CheckBox
   Friend WithEvents txtModel As WPTextBox
   Friend WithEvents labID1 As Label
   Friend WithEvents chkID1 As CheckBox
   Friend WithEvents txtID1 As WPTextBox
   Friend WithEvents btnID1 As ColorButton
   Friend WithEvents labID1Value As Label
   Friend WithEvents txtID1Value As WPTextBox
   Friend WithEvents labID2 As Label
   Friend WithEvents chkID2 As CheckBox
   Friend WithEvents txtID2 As WPTextBox
   Friend WithEvents btnID2 As ColorButton
   Friend WithEvents labID2Value As Label
   Friend WithEvents txtID2Value As WPTextBox
	Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colMake As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colModel As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colSpecific1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colSpecificValue1 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colSpecific2 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colSpecificValue2 As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

End Class
