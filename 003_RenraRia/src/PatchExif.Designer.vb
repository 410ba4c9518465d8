<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PatchExif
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PatchExif))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.grpVars = New System.Windows.Forms.GroupBox()
        Me.tlpVars = New System.Windows.Forms.TableLayoutPanel()
        Me.labTag = New System.Windows.Forms.Label()
        Me.cmbTag = New System.Windows.Forms.ComboBox()
        Me.labSearch = New System.Windows.Forms.Label()
        Me.txtSearch = New WPTextBox()
        Me.labReplace = New System.Windows.Forms.Label()
        Me.txtReplace = New WPTextBox()
        Me.btnAdd = New ColorButton()
        Me.grpBatch = New System.Windows.Forms.GroupBox()
        Me.tlpList = New System.Windows.Forms.TableLayoutPanel()
        Me.labPool = New System.Windows.Forms.Label()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.lstBatch = New VelmeLix()
        Me.cmbBatchPool = New System.Windows.Forms.ComboBox()
        Me.btnPoolAdd = New System.Windows.Forms.Button()
        Me.btnPoolDelete = New System.Windows.Forms.Button()
        Me.labEntries = New System.Windows.Forms.Label()
        Me.btnOK = New ColorButton()
        Me.btnCancel = New ColorButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMaster.SuspendLayout()
        Me.grpVars.SuspendLayout()
        Me.tlpVars.SuspendLayout()
        Me.grpBatch.SuspendLayout()
        Me.tlpList.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.grpVars, 0, 0)
        Me.tlpMaster.Controls.Add(Me.grpBatch, 0, 1)
        Me.tlpMaster.Controls.Add(Me.btnOK, 0, 2)
        Me.tlpMaster.Controls.Add(Me.btnCancel, 1, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tlpMaster, resources.GetString("tlpMaster.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpMaster, CType(resources.GetObject("tlpMaster.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpMaster, resources.GetString("tlpMaster.HelpString"))
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
        '
        'grpVars
        '
        resources.ApplyResources(Me.grpVars, "grpVars")
        Me.tlpMaster.SetColumnSpan(Me.grpVars, 2)
        Me.grpVars.Controls.Add(Me.tlpVars)
        Me.HelpProvider.SetHelpKeyword(Me.grpVars, resources.GetString("grpVars.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpVars, CType(resources.GetObject("grpVars.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpVars, resources.GetString("grpVars.HelpString"))
        Me.grpVars.Name = "grpVars"
        Me.HelpProvider.SetShowHelp(Me.grpVars, CType(resources.GetObject("grpVars.ShowHelp"), Boolean))
        Me.grpVars.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpVars, resources.GetString("grpVars.ToolTip"))
        '
        'tlpVars
        '
        resources.ApplyResources(Me.tlpVars, "tlpVars")
        Me.tlpVars.Controls.Add(Me.labTag, 0, 0)
        Me.tlpVars.Controls.Add(Me.cmbTag, 1, 0)
        Me.tlpVars.Controls.Add(Me.labSearch, 0, 1)
        Me.tlpVars.Controls.Add(Me.txtSearch, 1, 1)
        Me.tlpVars.Controls.Add(Me.labReplace, 0, 2)
        Me.tlpVars.Controls.Add(Me.txtReplace, 1, 2)
        Me.tlpVars.Controls.Add(Me.btnAdd, 1, 3)
        Me.HelpProvider.SetHelpKeyword(Me.tlpVars, resources.GetString("tlpVars.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpVars, CType(resources.GetObject("tlpVars.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpVars, resources.GetString("tlpVars.HelpString"))
        Me.tlpVars.Name = "tlpVars"
        Me.HelpProvider.SetShowHelp(Me.tlpVars, CType(resources.GetObject("tlpVars.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpVars, resources.GetString("tlpVars.ToolTip"))
        '
        'labTag
        '
        resources.ApplyResources(Me.labTag, "labTag")
        Me.HelpProvider.SetHelpKeyword(Me.labTag, resources.GetString("labTag.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labTag, CType(resources.GetObject("labTag.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labTag, resources.GetString("labTag.HelpString"))
        Me.labTag.Name = "labTag"
        Me.HelpProvider.SetShowHelp(Me.labTag, CType(resources.GetObject("labTag.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labTag, resources.GetString("labTag.ToolTip"))
        '
        'cmbTag
        '
        resources.ApplyResources(Me.cmbTag, "cmbTag")
        Me.cmbTag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTag.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbTag, resources.GetString("cmbTag.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbTag, CType(resources.GetObject("cmbTag.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbTag, resources.GetString("cmbTag.HelpString"))
        Me.cmbTag.Name = "cmbTag"
        Me.HelpProvider.SetShowHelp(Me.cmbTag, CType(resources.GetObject("cmbTag.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbTag, resources.GetString("cmbTag.ToolTip"))
        '
        'labSearch
        '
        resources.ApplyResources(Me.labSearch, "labSearch")
        Me.HelpProvider.SetHelpKeyword(Me.labSearch, resources.GetString("labSearch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labSearch, CType(resources.GetObject("labSearch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labSearch, resources.GetString("labSearch.HelpString"))
        Me.labSearch.Name = "labSearch"
        Me.HelpProvider.SetShowHelp(Me.labSearch, CType(resources.GetObject("labSearch.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labSearch, resources.GetString("labSearch.ToolTip"))
        '
        'txtSearch
        '
        resources.ApplyResources(Me.txtSearch, "txtSearch")
        Me.txtSearch.Dirty = True
        Me.txtSearch.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtSearch, resources.GetString("txtSearch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtSearch, CType(resources.GetObject("txtSearch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtSearch, resources.GetString("txtSearch.HelpString"))
        Me.txtSearch.Name = "txtSearch"
        Me.HelpProvider.SetShowHelp(Me.txtSearch, CType(resources.GetObject("txtSearch.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtSearch, resources.GetString("txtSearch.ToolTip"))
        Me.txtSearch.UseNoteText = True
        '
        'labReplace
        '
        resources.ApplyResources(Me.labReplace, "labReplace")
        Me.HelpProvider.SetHelpKeyword(Me.labReplace, resources.GetString("labReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labReplace, CType(resources.GetObject("labReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labReplace, resources.GetString("labReplace.HelpString"))
        Me.labReplace.Name = "labReplace"
        Me.HelpProvider.SetShowHelp(Me.labReplace, CType(resources.GetObject("labReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labReplace, resources.GetString("labReplace.ToolTip"))
        '
        'txtReplace
        '
        resources.ApplyResources(Me.txtReplace, "txtReplace")
        Me.txtReplace.Dirty = True
        Me.txtReplace.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtReplace, resources.GetString("txtReplace.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtReplace, CType(resources.GetObject("txtReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtReplace, resources.GetString("txtReplace.HelpString"))
        Me.txtReplace.Name = "txtReplace"
        Me.HelpProvider.SetShowHelp(Me.txtReplace, CType(resources.GetObject("txtReplace.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtReplace, resources.GetString("txtReplace.ToolTip"))
        Me.txtReplace.UseNoteText = True
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.BackColor = System.Drawing.Color.ForestGreen
        Me.btnAdd.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnAdd, resources.GetString("btnAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnAdd, CType(resources.GetObject("btnAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnAdd, resources.GetString("btnAdd.HelpString"))
        Me.btnAdd.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnAdd, CType(resources.GetObject("btnAdd.ShowHelp"), Boolean))
        Me.btnAdd.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnAdd, resources.GetString("btnAdd.ToolTip"))
        Me.btnAdd.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAdd.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAdd.UseVisualStyleBackColor = False
        '
        'grpBatch
        '
        resources.ApplyResources(Me.grpBatch, "grpBatch")
        Me.tlpMaster.SetColumnSpan(Me.grpBatch, 2)
        Me.grpBatch.Controls.Add(Me.tlpList)
        Me.HelpProvider.SetHelpKeyword(Me.grpBatch, resources.GetString("grpBatch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpBatch, CType(resources.GetObject("grpBatch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpBatch, resources.GetString("grpBatch.HelpString"))
        Me.grpBatch.Name = "grpBatch"
        Me.HelpProvider.SetShowHelp(Me.grpBatch, CType(resources.GetObject("grpBatch.ShowHelp"), Boolean))
        Me.grpBatch.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpBatch, resources.GetString("grpBatch.ToolTip"))
        '
        'tlpList
        '
        resources.ApplyResources(Me.tlpList, "tlpList")
        Me.tlpList.Controls.Add(Me.labPool, 0, 0)
        Me.tlpList.Controls.Add(Me.btnDel, 3, 1)
        Me.tlpList.Controls.Add(Me.lstBatch, 1, 1)
        Me.tlpList.Controls.Add(Me.cmbBatchPool, 1, 0)
        Me.tlpList.Controls.Add(Me.btnPoolAdd, 2, 0)
        Me.tlpList.Controls.Add(Me.btnPoolDelete, 3, 0)
        Me.tlpList.Controls.Add(Me.labEntries, 0, 1)
        Me.HelpProvider.SetHelpKeyword(Me.tlpList, resources.GetString("tlpList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpList, CType(resources.GetObject("tlpList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpList, resources.GetString("tlpList.HelpString"))
        Me.tlpList.Name = "tlpList"
        Me.HelpProvider.SetShowHelp(Me.tlpList, CType(resources.GetObject("tlpList.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpList, resources.GetString("tlpList.ToolTip"))
        '
        'labPool
        '
        resources.ApplyResources(Me.labPool, "labPool")
        Me.HelpProvider.SetHelpKeyword(Me.labPool, resources.GetString("labPool.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labPool, CType(resources.GetObject("labPool.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labPool, resources.GetString("labPool.HelpString"))
        Me.labPool.Name = "labPool"
        Me.HelpProvider.SetShowHelp(Me.labPool, CType(resources.GetObject("labPool.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labPool, resources.GetString("labPool.ToolTip"))
        '
        'btnDel
        '
        resources.ApplyResources(Me.btnDel, "btnDel")
        Me.HelpProvider.SetHelpKeyword(Me.btnDel, resources.GetString("btnDel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDel, CType(resources.GetObject("btnDel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnDel, resources.GetString("btnDel.HelpString"))
        Me.btnDel.Name = "btnDel"
        Me.HelpProvider.SetShowHelp(Me.btnDel, CType(resources.GetObject("btnDel.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDel, resources.GetString("btnDel.ToolTip"))
        Me.btnDel.UseVisualStyleBackColor = True
        '
        'lstBatch
        '
        resources.ApplyResources(Me.lstBatch, "lstBatch")
        Me.lstBatch.AttachMouseWheelRedirector = True
        Me.lstBatch.CanUserDeleteAction = True
        Me.lstBatch.CanUserMoveAction = True
        Me.lstBatch.ChangeEditedItemToPreferred = False
        Me.lstBatch.Dirty = False
        Me.lstBatch.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstBatch.DrawSelectedSeparateLines = True
        Me.lstBatch.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstBatch, resources.GetString("lstBatch.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstBatch, CType(resources.GetObject("lstBatch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstBatch, resources.GetString("lstBatch.HelpString"))
        Me.lstBatch.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstBatch.Name = "lstBatch"
        Me.lstBatch.OwnerDrawFocus = False
        Me.lstBatch.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstBatch, CType(resources.GetObject("lstBatch.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstBatch, resources.GetString("lstBatch.ToolTip"))
        '
        'cmbBatchPool
        '
        resources.ApplyResources(Me.cmbBatchPool, "cmbBatchPool")
        Me.cmbBatchPool.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbBatchPool, resources.GetString("cmbBatchPool.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbBatchPool, CType(resources.GetObject("cmbBatchPool.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbBatchPool, resources.GetString("cmbBatchPool.HelpString"))
        Me.cmbBatchPool.Name = "cmbBatchPool"
        Me.HelpProvider.SetShowHelp(Me.cmbBatchPool, CType(resources.GetObject("cmbBatchPool.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbBatchPool, resources.GetString("cmbBatchPool.ToolTip"))
        '
        'btnPoolAdd
        '
        resources.ApplyResources(Me.btnPoolAdd, "btnPoolAdd")
        Me.HelpProvider.SetHelpKeyword(Me.btnPoolAdd, resources.GetString("btnPoolAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPoolAdd, CType(resources.GetObject("btnPoolAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnPoolAdd, resources.GetString("btnPoolAdd.HelpString"))
        Me.btnPoolAdd.Image = Global.My.Resources.Resources.Add
        Me.btnPoolAdd.Name = "btnPoolAdd"
        Me.HelpProvider.SetShowHelp(Me.btnPoolAdd, CType(resources.GetObject("btnPoolAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnPoolAdd, resources.GetString("btnPoolAdd.ToolTip"))
        Me.btnPoolAdd.UseVisualStyleBackColor = True
        '
        'btnPoolDelete
        '
        resources.ApplyResources(Me.btnPoolDelete, "btnPoolDelete")
        Me.HelpProvider.SetHelpKeyword(Me.btnPoolDelete, resources.GetString("btnPoolDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPoolDelete, CType(resources.GetObject("btnPoolDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnPoolDelete, resources.GetString("btnPoolDelete.HelpString"))
        Me.btnPoolDelete.Name = "btnPoolDelete"
        Me.HelpProvider.SetShowHelp(Me.btnPoolDelete, CType(resources.GetObject("btnPoolDelete.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnPoolDelete, resources.GetString("btnPoolDelete.ToolTip"))
        Me.btnPoolDelete.UseVisualStyleBackColor = True
        '
        'labEntries
        '
        resources.ApplyResources(Me.labEntries, "labEntries")
        Me.HelpProvider.SetHelpKeyword(Me.labEntries, resources.GetString("labEntries.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labEntries, CType(resources.GetObject("labEntries.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labEntries, resources.GetString("labEntries.HelpString"))
        Me.labEntries.Name = "labEntries"
        Me.HelpProvider.SetShowHelp(Me.labEntries, CType(resources.GetObject("labEntries.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labEntries, resources.GetString("labEntries.ToolTip"))
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.Color.ForestGreen
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnOK, resources.GetString("btnOK.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnOK, CType(resources.GetObject("btnOK.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnOK, resources.GetString("btnOK.HelpString"))
        Me.btnOK.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnOK.Name = "btnOK"
        Me.btnOK.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnOK, CType(resources.GetObject("btnOK.ShowHelp"), Boolean))
        Me.btnOK.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnOK, resources.GetString("btnOK.ToolTip"))
        Me.btnOK.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOK.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.Color.Maroon
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnCancel, resources.GetString("btnCancel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCancel, CType(resources.GetObject("btnCancel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnCancel, resources.GetString("btnCancel.HelpString"))
        Me.btnCancel.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnCancel, CType(resources.GetObject("btnCancel.ShowHelp"), Boolean))
        Me.btnCancel.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip"))
        Me.btnCancel.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCancel.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'PatchExif
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.Name = "PatchExif"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.grpVars.ResumeLayout(False)
        Me.grpVars.PerformLayout()
        Me.tlpVars.ResumeLayout(False)
        Me.tlpVars.PerformLayout()
        Me.grpBatch.ResumeLayout(False)
        Me.grpBatch.PerformLayout()
        Me.tlpList.ResumeLayout(False)
        Me.tlpList.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents grpVars As GroupBox
    Friend WithEvents tlpVars As TableLayoutPanel
    Friend WithEvents labTag As Label
    Friend WithEvents cmbTag As ComboBox
    Friend WithEvents labSearch As Label
    Friend WithEvents txtSearch As WPTextBox
    Friend WithEvents labReplace As Label
    Friend WithEvents txtReplace As WPTextBox
    Friend WithEvents btnAdd As ColorButton
    Friend WithEvents grpBatch As GroupBox
    Friend WithEvents tlpList As TableLayoutPanel
    Friend WithEvents lstBatch As VelmeLix
    Friend WithEvents btnDel As Button
    Friend WithEvents btnOK As ColorButton
    Friend WithEvents btnCancel As ColorButton
    Friend WithEvents labPool As Label
    Friend WithEvents cmbBatchPool As ComboBox
    Friend WithEvents btnPoolAdd As Button
    Friend WithEvents btnPoolDelete As Button
    Friend WithEvents labEntries As Label
    Friend WithEvents HelpProvider As HelpProvider
    Friend WithEvents ToolTip As ToolTip
End Class
