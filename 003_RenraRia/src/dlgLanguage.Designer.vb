<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgLanguage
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgLanguage))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.grdLanguage = New WPSectionGrid()
        Me.colVar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGerman = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEnglish = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUser = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.labCulture = New System.Windows.Forms.Label()
        Me.cmbCulture = New System.Windows.Forms.ComboBox()
        Me.btnClose = New ColorButton()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.staPosition = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtAction = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tsbGridExpand = New System.Windows.Forms.ToolStripButton()
        Me.tsbGridExpandFilled = New System.Windows.Forms.ToolStripButton()
        Me.tsbGridCollapse = New System.Windows.Forms.ToolStripButton()
        Me.tsbSearch = New System.Windows.Forms.ToolStripButton()
        Me.contStripGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctsmCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctsmCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctsmPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctsmDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlpMaster.SuspendLayout()
        CType(Me.grdLanguage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.contStripGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.grdLanguage, 0, 2)
        Me.tlpMaster.Controls.Add(Me.labCulture, 0, 1)
        Me.tlpMaster.Controls.Add(Me.cmbCulture, 1, 1)
        Me.tlpMaster.Controls.Add(Me.btnClose, 2, 3)
        Me.tlpMaster.Controls.Add(Me.StatusStrip, 0, 4)
        Me.tlpMaster.Controls.Add(Me.ToolStrip, 0, 0)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'grdLanguage
        '
        Me.grdLanguage.AllowUserToAddRows = False
        Me.grdLanguage.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.grdLanguage, "grdLanguage")
        Me.grdLanguage.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.grdLanguage.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdLanguage.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colVar, Me.colGerman, Me.colEnglish, Me.colUser})
        Me.tlpMaster.SetColumnSpan(Me.grdLanguage, 3)
        Me.grdLanguage.DoInit = False
        Me.grdLanguage.Name = "grdLanguage"
        Me.grdLanguage.SaveState = WPSectionGrid.InitSaveState.All
        Me.grdLanguage.ShowCellToolTips = False
        Me.grdLanguage.ShowFocusedRow = False
        Me.grdLanguage.ShowRowErrors = False
        Me.grdLanguage.ToggleFullRowClick = True
        Me.grdLanguage.UseMouseEvents4Programming = True
        '
        'colVar
        '
        Me.colVar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        resources.ApplyResources(Me.colVar, "colVar")
        Me.colVar.Name = "colVar"
        Me.colVar.ReadOnly = True
        Me.colVar.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colGerman
        '
        Me.colGerman.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colGerman, "colGerman")
        Me.colGerman.Name = "colGerman"
        Me.colGerman.ReadOnly = True
        Me.colGerman.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colEnglish
        '
        Me.colEnglish.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colEnglish, "colEnglish")
        Me.colEnglish.Name = "colEnglish"
        Me.colEnglish.ReadOnly = True
        Me.colEnglish.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colUser
        '
        Me.colUser.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colUser, "colUser")
        Me.colUser.Name = "colUser"
        Me.colUser.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'labCulture
        '
        resources.ApplyResources(Me.labCulture, "labCulture")
        Me.labCulture.Name = "labCulture"
        '
        'cmbCulture
        '
        resources.ApplyResources(Me.cmbCulture, "cmbCulture")
        Me.tlpMaster.SetColumnSpan(Me.cmbCulture, 2)
        Me.cmbCulture.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCulture.FormattingEnabled = True
        Me.cmbCulture.Name = "cmbCulture"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'StatusStrip
        '
        Me.tlpMaster.SetColumnSpan(Me.StatusStrip, 3)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staPosition, Me.txtAction, Me.ProgressBar})
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.Name = "StatusStrip"
        '
        'staPosition
        '
        resources.ApplyResources(Me.staPosition, "staPosition")
        Me.staPosition.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staPosition.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.staPosition.Name = "staPosition"
        '
        'txtAction
        '
        Me.txtAction.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.txtAction.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.txtAction.Name = "txtAction"
        resources.ApplyResources(Me.txtAction, "txtAction")
        Me.txtAction.Spring = True
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = "ProgressBar"
        resources.ApplyResources(Me.ProgressBar, "ProgressBar")
        '
        'ToolStrip
        '
        Me.tlpMaster.SetColumnSpan(Me.ToolStrip, 3)
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbGridExpand, Me.tsbGridExpandFilled, Me.tsbGridCollapse, Me.tsbSearch})
        resources.ApplyResources(Me.ToolStrip, "ToolStrip")
        Me.ToolStrip.Name = "ToolStrip"
        '
        'tsbGridExpand
        '
        Me.tsbGridExpand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridExpand.Image = Global.My.Resources.Resources.Expand
        resources.ApplyResources(Me.tsbGridExpand, "tsbGridExpand")
        Me.tsbGridExpand.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbGridExpand.Name = "tsbGridExpand"
        '
        'tsbGridExpandFilled
        '
        Me.tsbGridExpandFilled.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridExpandFilled.Image = Global.My.Resources.Resources.ExpandTile
        resources.ApplyResources(Me.tsbGridExpandFilled, "tsbGridExpandFilled")
        Me.tsbGridExpandFilled.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbGridExpandFilled.Name = "tsbGridExpandFilled"
        '
        'tsbGridCollapse
        '
        Me.tsbGridCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGridCollapse.Image = Global.My.Resources.Resources.Collapse
        resources.ApplyResources(Me.tsbGridCollapse, "tsbGridCollapse")
        Me.tsbGridCollapse.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbGridCollapse.Name = "tsbGridCollapse"
        '
        'tsbSearch
        '
        Me.tsbSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSearch.Image = Global.My.Resources.Resources.Search
        resources.ApplyResources(Me.tsbSearch, "tsbSearch")
        Me.tsbSearch.Name = "tsbSearch"
        '
        'contStripGrid
        '
        Me.contStripGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctsmCut, Me.ctsmCopy, Me.ctsmPaste, Me.ctsmDelete})
        Me.contStripGrid.Name = "contStripGrid"
        resources.ApplyResources(Me.contStripGrid, "contStripGrid")
        '
        'ctsmCut
        '
        Me.ctsmCut.Image = Global.My.Resources.Resources.Cut
        Me.ctsmCut.Name = "ctsmCut"
        resources.ApplyResources(Me.ctsmCut, "ctsmCut")
        '
        'ctsmCopy
        '
        Me.ctsmCopy.Image = Global.My.Resources.Resources.Copy
        Me.ctsmCopy.Name = "ctsmCopy"
        resources.ApplyResources(Me.ctsmCopy, "ctsmCopy")
        '
        'ctsmPaste
        '
        Me.ctsmPaste.Image = Global.My.Resources.Resources.Paste
        Me.ctsmPaste.Name = "ctsmPaste"
        resources.ApplyResources(Me.ctsmPaste, "ctsmPaste")
        '
        'ctsmDelete
        '
        Me.ctsmDelete.Image = Global.My.Resources.Resources.del
        Me.ctsmDelete.Name = "ctsmDelete"
        resources.ApplyResources(Me.ctsmDelete, "ctsmDelete")
        '
        'dlgLanguage
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMaster)
        Me.Name = "dlgLanguage"
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        CType(Me.grdLanguage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.contStripGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grdLanguage As WPSectionGrid
    Friend WithEvents labCulture As System.Windows.Forms.Label
    Friend WithEvents cmbCulture As System.Windows.Forms.ComboBox
    Friend WithEvents btnClose As ColorButton
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbGridExpand As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbGridCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbGridExpandFilled As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtAction As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents contStripGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctsmCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctsmCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctsmPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctsmDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents staPosition As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents colVar As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGerman As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEnglish As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUser As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
