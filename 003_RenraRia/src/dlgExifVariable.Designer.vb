<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgExifVariable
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgExifVariable))
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.Grid = New System.Windows.Forms.DataGridView()
        Me.DataName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tlpDlg = New System.Windows.Forms.TableLayoutPanel()
        Me.grpStandard = New System.Windows.Forms.GroupBox()
        Me.TabStandard = New AlleTro()
        Me.TabPageExif = New WPTabPage()
        Me.lstStandardVariable = New System.Windows.Forms.ListBox()
        Me.TabPageIPTC = New WPTabPage()
        Me.lstIPTCVariable = New System.Windows.Forms.ListBox()
        Me.grpExifExtended = New System.Windows.Forms.GroupBox()
        Me.tlpParameter = New System.Windows.Forms.TableLayoutPanel()
        Me.labReplace = New System.Windows.Forms.Label()
        Me.labParameter = New System.Windows.Forms.Label()
        Me.cmbCharManipulate = New System.Windows.Forms.ComboBox()
        Me.txtReplace = New System.Windows.Forms.TextBox()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpDlg.SuspendLayout()
        Me.grpStandard.SuspendLayout()
        Me.TabStandard.SuspendLayout()
        Me.TabPageExif.SuspendLayout()
        Me.TabPageIPTC.SuspendLayout()
        Me.grpExifExtended.SuspendLayout()
        Me.tlpParameter.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.OK_Button, CType(resources.GetObject("OK_Button.ShowHelp"), Boolean))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.OK_Button, resources.GetString("OK_Button.ToolTip"))
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.ShowHelp"), Boolean))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'Grid
        '
        Me.Grid.AllowUserToAddRows = False
        Me.Grid.AllowUserToDeleteRows = False
        Me.Grid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.Grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
        Me.Grid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        resources.ApplyResources(Me.Grid, "Grid")
        Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataName, Me.DataValue})
        Me.tlpParameter.SetColumnSpan(Me.Grid, 2)
        Me.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.HelpProvider.SetHelpKeyword(Me.Grid, resources.GetString("Grid.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.Grid, CType(resources.GetObject("Grid.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Grid.MultiSelect = False
        Me.Grid.Name = "Grid"
        Me.Grid.ReadOnly = True
        Me.Grid.RowHeadersVisible = False
        Me.Grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Grid.ShowCellErrors = False
        Me.Grid.ShowCellToolTips = False
        Me.Grid.ShowEditingIcon = False
        Me.HelpProvider.SetShowHelp(Me.Grid, CType(resources.GetObject("Grid.ShowHelp"), Boolean))
        Me.Grid.ShowRowErrors = False
        Me.ToolTip.SetToolTip(Me.Grid, resources.GetString("Grid.ToolTip"))
        '
        'DataName
        '
        Me.DataName.FillWeight = 33.0!
        resources.ApplyResources(Me.DataName, "DataName")
        Me.DataName.Name = "DataName"
        Me.DataName.ReadOnly = True
        Me.DataName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataValue
        '
        Me.DataValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataValue.DividerWidth = 1
        Me.DataValue.FillWeight = 66.0!
        resources.ApplyResources(Me.DataValue, "DataValue")
        Me.DataValue.Name = "DataValue"
        Me.DataValue.ReadOnly = True
        Me.DataValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'tlpDlg
        '
        resources.ApplyResources(Me.tlpDlg, "tlpDlg")
        Me.tlpDlg.Controls.Add(Me.Cancel_Button, 2, 2)
        Me.tlpDlg.Controls.Add(Me.OK_Button, 1, 2)
        Me.tlpDlg.Controls.Add(Me.grpStandard, 0, 0)
        Me.tlpDlg.Controls.Add(Me.grpExifExtended, 0, 1)
        Me.tlpDlg.Name = "tlpDlg"
        Me.HelpProvider.SetShowHelp(Me.tlpDlg, CType(resources.GetObject("tlpDlg.ShowHelp"), Boolean))
        '
        'grpStandard
        '
        Me.tlpDlg.SetColumnSpan(Me.grpStandard, 3)
        Me.grpStandard.Controls.Add(Me.TabStandard)
        resources.ApplyResources(Me.grpStandard, "grpStandard")
        Me.grpStandard.Name = "grpStandard"
        Me.HelpProvider.SetShowHelp(Me.grpStandard, CType(resources.GetObject("grpStandard.ShowHelp"), Boolean))
        Me.grpStandard.TabStop = False
        '
        'TabStandard
        '
        Me.TabStandard.ContentDrawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabStandard.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabStandard.Controls.Add(Me.TabPageExif)
        Me.TabStandard.Controls.Add(Me.TabPageIPTC)
        resources.ApplyResources(Me.TabStandard, "TabStandard")
        Me.TabStandard.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.HelpProvider.SetHelpKeyword(Me.TabStandard, resources.GetString("TabStandard.HelpKeyword"))
        Me.TabStandard.Name = "TabStandard"
        Me.TabStandard.SelectedIndex = 0
        Me.HelpProvider.SetShowHelp(Me.TabStandard, CType(resources.GetObject("TabStandard.ShowHelp"), Boolean))
        Me.TabStandard.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabStandard.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'TabPageExif
        '
        Me.TabPageExif.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageExif.Controls.Add(Me.lstStandardVariable)
        resources.ApplyResources(Me.TabPageExif, "TabPageExif")
        Me.TabPageExif.Name = "TabPageExif"
        Me.HelpProvider.SetShowHelp(Me.TabPageExif, CType(resources.GetObject("TabPageExif.ShowHelp"), Boolean))
        Me.TabPageExif.TabColor = System.Drawing.Color.Yellow
        Me.TabPageExif.TabColorSelected = System.Drawing.Color.Yellow
        Me.TabPageExif.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageExif.TabForeColor = System.Drawing.Color.Black
        Me.TabPageExif.Tag = ""
        Me.TabPageExif.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabPageExif.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'lstStandardVariable
        '
        Me.lstStandardVariable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstStandardVariable.DisplayMember = ""
        resources.ApplyResources(Me.lstStandardVariable, "lstStandardVariable")
        Me.lstStandardVariable.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstStandardVariable, resources.GetString("lstStandardVariable.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstStandardVariable, CType(resources.GetObject("lstStandardVariable.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstStandardVariable.Name = "lstStandardVariable"
        Me.HelpProvider.SetShowHelp(Me.lstStandardVariable, CType(resources.GetObject("lstStandardVariable.ShowHelp"), Boolean))
        Me.lstStandardVariable.Sorted = True
        Me.lstStandardVariable.Tag = ""
        Me.ToolTip.SetToolTip(Me.lstStandardVariable, resources.GetString("lstStandardVariable.ToolTip"))
        '
        'TabPageIPTC
        '
        Me.TabPageIPTC.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageIPTC.Controls.Add(Me.lstIPTCVariable)
        resources.ApplyResources(Me.TabPageIPTC, "TabPageIPTC")
        Me.TabPageIPTC.Name = "TabPageIPTC"
        Me.HelpProvider.SetShowHelp(Me.TabPageIPTC, CType(resources.GetObject("TabPageIPTC.ShowHelp"), Boolean))
        Me.TabPageIPTC.TabColor = System.Drawing.Color.DeepSkyBlue
        Me.TabPageIPTC.TabColorSelected = System.Drawing.Color.DeepSkyBlue
        Me.TabPageIPTC.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPageIPTC.TabForeColor = System.Drawing.Color.Black
        Me.TabPageIPTC.Tag = ""
        Me.TabPageIPTC.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabPageIPTC.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'lstIPTCVariable
        '
        Me.lstIPTCVariable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstIPTCVariable.DisplayMember = ""
        resources.ApplyResources(Me.lstIPTCVariable, "lstIPTCVariable")
        Me.lstIPTCVariable.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstIPTCVariable, resources.GetString("lstIPTCVariable.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstIPTCVariable, CType(resources.GetObject("lstIPTCVariable.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstIPTCVariable.Name = "lstIPTCVariable"
        Me.HelpProvider.SetShowHelp(Me.lstIPTCVariable, CType(resources.GetObject("lstIPTCVariable.ShowHelp"), Boolean))
        Me.lstIPTCVariable.Sorted = True
        Me.ToolTip.SetToolTip(Me.lstIPTCVariable, resources.GetString("lstIPTCVariable.ToolTip"))
        '
        'grpExifExtended
        '
        Me.tlpDlg.SetColumnSpan(Me.grpExifExtended, 3)
        Me.grpExifExtended.Controls.Add(Me.tlpParameter)
        resources.ApplyResources(Me.grpExifExtended, "grpExifExtended")
        Me.grpExifExtended.Name = "grpExifExtended"
        Me.HelpProvider.SetShowHelp(Me.grpExifExtended, CType(resources.GetObject("grpExifExtended.ShowHelp"), Boolean))
        Me.grpExifExtended.TabStop = False
        '
        'tlpParameter
        '
        resources.ApplyResources(Me.tlpParameter, "tlpParameter")
        Me.tlpParameter.Controls.Add(Me.labReplace, 0, 2)
        Me.tlpParameter.Controls.Add(Me.Grid, 0, 0)
        Me.tlpParameter.Controls.Add(Me.labParameter, 0, 1)
        Me.tlpParameter.Controls.Add(Me.cmbCharManipulate, 1, 1)
        Me.tlpParameter.Controls.Add(Me.txtReplace, 1, 2)
        Me.tlpParameter.Name = "tlpParameter"
        Me.HelpProvider.SetShowHelp(Me.tlpParameter, CType(resources.GetObject("tlpParameter.ShowHelp"), Boolean))
        '
        'labReplace
        '
        resources.ApplyResources(Me.labReplace, "labReplace")
        Me.labReplace.Name = "labReplace"
        Me.HelpProvider.SetShowHelp(Me.labReplace, CType(resources.GetObject("labReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labReplace, resources.GetString("labReplace.ToolTip"))
        '
        'labParameter
        '
        resources.ApplyResources(Me.labParameter, "labParameter")
        Me.labParameter.Name = "labParameter"
        Me.HelpProvider.SetShowHelp(Me.labParameter, CType(resources.GetObject("labParameter.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labParameter, resources.GetString("labParameter.ToolTip"))
        '
        'cmbCharManipulate
        '
        Me.cmbCharManipulate.DisplayMember = ""
        resources.ApplyResources(Me.cmbCharManipulate, "cmbCharManipulate")
        Me.cmbCharManipulate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCharManipulate.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbCharManipulate, resources.GetString("cmbCharManipulate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbCharManipulate, CType(resources.GetObject("cmbCharManipulate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbCharManipulate.Name = "cmbCharManipulate"
        Me.HelpProvider.SetShowHelp(Me.cmbCharManipulate, CType(resources.GetObject("cmbCharManipulate.ShowHelp"), Boolean))
        Me.cmbCharManipulate.Sorted = True
        Me.ToolTip.SetToolTip(Me.cmbCharManipulate, resources.GetString("cmbCharManipulate.ToolTip"))
        '
        'txtReplace
        '
        resources.ApplyResources(Me.txtReplace, "txtReplace")
        Me.HelpProvider.SetHelpKeyword(Me.txtReplace, resources.GetString("txtReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtReplace, CType(resources.GetObject("txtReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtReplace.Name = "txtReplace"
        Me.HelpProvider.SetShowHelp(Me.txtReplace, CType(resources.GetObject("txtReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtReplace, resources.GetString("txtReplace.ToolTip"))
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.FillWeight = 33.0!
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DividerWidth = 1
        Me.DataGridViewTextBoxColumn2.FillWeight = 66.0!
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'dlgExifVariable
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpDlg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgExifVariable"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowIcon = False
        Me.TopMost = True
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpDlg.ResumeLayout(False)
        Me.grpStandard.ResumeLayout(False)
        Me.TabStandard.ResumeLayout(False)
        Me.TabPageExif.ResumeLayout(False)
        Me.TabPageIPTC.ResumeLayout(False)
        Me.grpExifExtended.ResumeLayout(False)
        Me.tlpParameter.ResumeLayout(False)
        Me.tlpParameter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents Grid As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tlpDlg As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpStandard As System.Windows.Forms.GroupBox
    Friend WithEvents lstStandardVariable As System.Windows.Forms.ListBox
    Friend WithEvents grpExifExtended As System.Windows.Forms.GroupBox
    Friend WithEvents tlpParameter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labReplace As System.Windows.Forms.Label
    Friend WithEvents labParameter As System.Windows.Forms.Label
    Friend WithEvents cmbCharManipulate As System.Windows.Forms.ComboBox
    Friend WithEvents txtReplace As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents TabStandard As AlleTro
    Friend WithEvents TabPageExif As WPTabPage
    Friend WithEvents TabPageIPTC As WPTabPage
    Friend WithEvents lstIPTCVariable As System.Windows.Forms.ListBox
    Friend WithEvents DataName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
