<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgImportIPTCSubjectCodes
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
        Dim cdd_GroupBox1 As System.Windows.Forms.GroupBox
        Dim cdd_GroupBox2 As System.Windows.Forms.GroupBox
        Dim cdd_GroupBox3 As System.Windows.Forms.GroupBox
        Dim cdd_Label1 As System.Windows.Forms.Label
        Dim cdd_Label2 As System.Windows.Forms.Label
        Dim cdd_Label3 As System.Windows.Forms.Label
        Dim cdd_Label4 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgImportIPTCSubjectCodes))
        Dim cdd_TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim cdd_TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
        Dim cdd_TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
        Dim cdd_TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
        Me.Cancel_Button = New ColorButton()
        Me.OK_Button = New ColorButton()
        Me.txtSymbolPath = New System.Windows.Forms.TextBox()
        Me.btnSectionAdd = New System.Windows.Forms.Button()
        Me.btnSectionDel = New System.Windows.Forms.Button()
        Me.cmbSectionList = New WPComboBox()
        Me.btnSymbolOpen = New ColorButton()
        Me.txtPrefix = New System.Windows.Forms.TextBox()
        Me.cmbLanguage = New WPComboBox()
        Me.btnOpenImportFile = New ColorButton()
        Me.txtImportFile = New System.Windows.Forms.TextBox()
        Me.treeData = New System.Windows.Forms.TreeView()
        Me.mnsTreeData = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuWorkItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        cdd_TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        cdd_GroupBox1 = New System.Windows.Forms.GroupBox()
        cdd_TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        cdd_Label3 = New System.Windows.Forms.Label()
        cdd_Label2 = New System.Windows.Forms.Label()
        cdd_Label1 = New System.Windows.Forms.Label()
        cdd_Label4 = New System.Windows.Forms.Label()
        cdd_GroupBox2 = New System.Windows.Forms.GroupBox()
        cdd_TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        cdd_GroupBox3 = New System.Windows.Forms.GroupBox()
        cdd_TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        cdd_TableLayoutPanel1.SuspendLayout()
        cdd_GroupBox1.SuspendLayout()
        cdd_TableLayoutPanel2.SuspendLayout()
        cdd_GroupBox2.SuspendLayout()
        cdd_TableLayoutPanel3.SuspendLayout()
        cdd_GroupBox3.SuspendLayout()
        cdd_TableLayoutPanel4.SuspendLayout()
        Me.mnsTreeData.SuspendLayout()
        Me.SuspendLayout()
        '
        'cdd_TableLayoutPanel1
        '
        resources.ApplyResources(cdd_TableLayoutPanel1, "cdd_TableLayoutPanel1")
        cdd_TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 2, 3)
        cdd_TableLayoutPanel1.Controls.Add(Me.OK_Button, 1, 3)
        cdd_TableLayoutPanel1.Controls.Add(cdd_GroupBox1, 0, 0)
        cdd_TableLayoutPanel1.Controls.Add(cdd_GroupBox2, 0, 1)
        cdd_TableLayoutPanel1.Controls.Add(cdd_GroupBox3, 0, 2)
        cdd_TableLayoutPanel1.Name = "cdd_TableLayoutPanel1"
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
        'cdd_GroupBox1
        '
        resources.ApplyResources(cdd_GroupBox1, "cdd_GroupBox1")
        cdd_TableLayoutPanel1.SetColumnSpan(cdd_GroupBox1, 3)
        cdd_GroupBox1.Controls.Add(cdd_TableLayoutPanel2)
        cdd_GroupBox1.Name = "cdd_GroupBox1"
        cdd_GroupBox1.TabStop = False
        '
        'cdd_TableLayoutPanel2
        '
        resources.ApplyResources(cdd_TableLayoutPanel2, "cdd_TableLayoutPanel2")
        cdd_TableLayoutPanel2.Controls.Add(cdd_Label3, 0, 2)
        cdd_TableLayoutPanel2.Controls.Add(Me.txtSymbolPath, 1, 1)
        cdd_TableLayoutPanel2.Controls.Add(cdd_Label2, 0, 1)
        cdd_TableLayoutPanel2.Controls.Add(Me.btnSectionAdd, 4, 0)
        cdd_TableLayoutPanel2.Controls.Add(Me.btnSectionDel, 5, 0)
        cdd_TableLayoutPanel2.Controls.Add(Me.cmbSectionList, 1, 0)
        cdd_TableLayoutPanel2.Controls.Add(cdd_Label1, 0, 0)
        cdd_TableLayoutPanel2.Controls.Add(Me.btnSymbolOpen, 5, 1)
        cdd_TableLayoutPanel2.Controls.Add(Me.txtPrefix, 1, 2)
        cdd_TableLayoutPanel2.Controls.Add(cdd_Label4, 2, 2)
        cdd_TableLayoutPanel2.Controls.Add(Me.cmbLanguage, 3, 2)
        cdd_TableLayoutPanel2.Name = "cdd_TableLayoutPanel2"
        '
        'cdd_Label3
        '
        resources.ApplyResources(cdd_Label3, "cdd_Label3")
        cdd_Label3.Name = "cdd_Label3"
        '
        'txtSymbolPath
        '
        resources.ApplyResources(Me.txtSymbolPath, "txtSymbolPath")
        Me.txtSymbolPath.BackColor = System.Drawing.Color.White
        cdd_TableLayoutPanel2.SetColumnSpan(Me.txtSymbolPath, 4)
        Me.txtSymbolPath.Name = "txtSymbolPath"
        Me.txtSymbolPath.ReadOnly = True
        '
        'cdd_Label2
        '
        resources.ApplyResources(cdd_Label2, "cdd_Label2")
        cdd_Label2.Name = "cdd_Label2"
        '
        'btnSectionAdd
        '
        resources.ApplyResources(Me.btnSectionAdd, "btnSectionAdd")
        Me.btnSectionAdd.Image = CType(Global.My.Resources.Resources.Add, System.Drawing.Image)
        Me.btnSectionAdd.Name = "btnSectionAdd"
        Me.btnSectionAdd.UseVisualStyleBackColor = True
        '
        'btnSectionDel
        '
        resources.ApplyResources(Me.btnSectionDel, "btnSectionDel")
        Me.btnSectionDel.Name = "btnSectionDel"
        Me.btnSectionDel.TabStop = False
        Me.btnSectionDel.UseVisualStyleBackColor = True
        '
        'cmbSectionList
        '
        resources.ApplyResources(Me.cmbSectionList, "cmbSectionList")
        Me.cmbSectionList.BackColor = System.Drawing.Color.White
        cdd_TableLayoutPanel2.SetColumnSpan(Me.cmbSectionList, 3)
        Me.cmbSectionList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbSectionList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cmbSectionList.ForeColor = System.Drawing.Color.Black
        Me.cmbSectionList.FormattingEnabled = True
        Me.cmbSectionList.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbSectionList.ImagePlaceWidth = 15
        Me.cmbSectionList.ImageSize = New System.Drawing.Size(12, 12)
        Me.cmbSectionList.Name = "cmbSectionList"
        Me.cmbSectionList.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmbSectionList.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'cdd_Label1
        '
        resources.ApplyResources(cdd_Label1, "cdd_Label1")
        cdd_Label1.Name = "cdd_Label1"
        '
        'btnSymbolOpen
        '
        resources.ApplyResources(Me.btnSymbolOpen, "btnSymbolOpen")
        Me.btnSymbolOpen.BackColor = System.Drawing.SystemColors.Control
        Me.btnSymbolOpen.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnSymbolOpen.Image = Global.My.Resources.Resources.Open_file
        Me.btnSymbolOpen.Name = "btnSymbolOpen"
        Me.btnSymbolOpen.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnSymbolOpen.StretchImage = True
        Me.btnSymbolOpen.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnSymbolOpen.UserResize = New System.Drawing.Size(0, 0)
        Me.btnSymbolOpen.UseVisualStyleBackColor = False
        '
        'txtPrefix
        '
        resources.ApplyResources(Me.txtPrefix, "txtPrefix")
        Me.txtPrefix.BackColor = System.Drawing.Color.White
        Me.txtPrefix.Name = "txtPrefix"
        '
        'cdd_Label4
        '
        resources.ApplyResources(cdd_Label4, "cdd_Label4")
        cdd_Label4.Name = "cdd_Label4"
        '
        'cmbLanguage
        '
        resources.ApplyResources(Me.cmbLanguage, "cmbLanguage")
        Me.cmbLanguage.BackColor = System.Drawing.Color.White
        cdd_TableLayoutPanel2.SetColumnSpan(Me.cmbLanguage, 3)
        Me.cmbLanguage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbLanguage.ForeColor = System.Drawing.Color.Black
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbLanguage.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbLanguage.Items.AddRange(New Object() {resources.GetString("cmbLanguage.Items"), resources.GetString("cmbLanguage.Items1"), resources.GetString("cmbLanguage.Items2")})
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cmbLanguage.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'cdd_GroupBox2
        '
        resources.ApplyResources(cdd_GroupBox2, "cdd_GroupBox2")
        cdd_TableLayoutPanel1.SetColumnSpan(cdd_GroupBox2, 3)
        cdd_GroupBox2.Controls.Add(cdd_TableLayoutPanel3)
        cdd_GroupBox2.Name = "cdd_GroupBox2"
        cdd_GroupBox2.TabStop = False
        '
        'cdd_TableLayoutPanel3
        '
        resources.ApplyResources(cdd_TableLayoutPanel3, "cdd_TableLayoutPanel3")
        cdd_TableLayoutPanel3.Controls.Add(Me.btnOpenImportFile, 1, 0)
        cdd_TableLayoutPanel3.Controls.Add(Me.txtImportFile, 0, 0)
        cdd_TableLayoutPanel3.Name = "cdd_TableLayoutPanel3"
        '
        'btnOpenImportFile
        '
        resources.ApplyResources(Me.btnOpenImportFile, "btnOpenImportFile")
        Me.btnOpenImportFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpenImportFile.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnOpenImportFile.Image = Global.My.Resources.Resources.Open_file
        Me.btnOpenImportFile.Name = "btnOpenImportFile"
        Me.btnOpenImportFile.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnOpenImportFile.StretchImage = True
        Me.btnOpenImportFile.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnOpenImportFile.UserResize = New System.Drawing.Size(0, 0)
        Me.btnOpenImportFile.UseVisualStyleBackColor = False
        '
        'txtImportFile
        '
        resources.ApplyResources(Me.txtImportFile, "txtImportFile")
        Me.txtImportFile.BackColor = System.Drawing.Color.White
        Me.txtImportFile.Name = "txtImportFile"
        Me.txtImportFile.ReadOnly = True
        '
        'cdd_GroupBox3
        '
        cdd_TableLayoutPanel1.SetColumnSpan(cdd_GroupBox3, 3)
        cdd_GroupBox3.Controls.Add(cdd_TableLayoutPanel4)
        resources.ApplyResources(cdd_GroupBox3, "cdd_GroupBox3")
        cdd_GroupBox3.Name = "cdd_GroupBox3"
        cdd_GroupBox3.TabStop = False
        '
        'cdd_TableLayoutPanel4
        '
        resources.ApplyResources(cdd_TableLayoutPanel4, "cdd_TableLayoutPanel4")
        cdd_TableLayoutPanel4.Controls.Add(Me.treeData, 0, 0)
        cdd_TableLayoutPanel4.Name = "cdd_TableLayoutPanel4"
        '
        'treeData
        '
        Me.treeData.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.treeData, "treeData")
        Me.treeData.FullRowSelect = True
        Me.treeData.HideSelection = False
        Me.treeData.HotTracking = True
        Me.treeData.Name = "treeData"
        Me.treeData.ShowNodeToolTips = True
        '
        'mnsTreeData
        '
        Me.mnsTreeData.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWorkItem, Me.mnuDelItem})
        Me.mnsTreeData.Name = "mnsTreeData"
        resources.ApplyResources(Me.mnsTreeData, "mnsTreeData")
        '
        'mnuWorkItem
        '
        Me.mnuWorkItem.Image = CType(Global.My.Resources.Resources.write, System.Drawing.Image)
        Me.mnuWorkItem.Name = "mnuWorkItem"
        resources.ApplyResources(Me.mnuWorkItem, "mnuWorkItem")
        '
        'mnuDelItem
        '
        Me.mnuDelItem.Image = CType(Global.My.Resources.Resources.del, System.Drawing.Image)
        Me.mnuDelItem.Name = "mnuDelItem"
        resources.ApplyResources(Me.mnuDelItem, "mnuDelItem")
        '
        'dlgImportIPTCSubjectCodes
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(cdd_TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgImportIPTCSubjectCodes"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        cdd_TableLayoutPanel1.ResumeLayout(False)
        cdd_TableLayoutPanel1.PerformLayout()
        cdd_GroupBox1.ResumeLayout(False)
        cdd_GroupBox1.PerformLayout()
        cdd_TableLayoutPanel2.ResumeLayout(False)
        cdd_TableLayoutPanel2.PerformLayout()
        cdd_GroupBox2.ResumeLayout(False)
        cdd_GroupBox2.PerformLayout()
        cdd_TableLayoutPanel3.ResumeLayout(False)
        cdd_TableLayoutPanel3.PerformLayout()
        cdd_GroupBox3.ResumeLayout(False)
        cdd_TableLayoutPanel4.ResumeLayout(False)
        Me.mnsTreeData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents txtSymbolPath As System.Windows.Forms.TextBox
    Private WithEvents btnSymbolOpen As ColorButton
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Public WithEvents OK_Button As ColorButton
    Public WithEvents Cancel_Button As ColorButton
    Private WithEvents cmbSectionList As WPComboBox
    Private WithEvents btnSectionAdd As System.Windows.Forms.Button
    Private WithEvents btnSectionDel As System.Windows.Forms.Button
    Private WithEvents txtImportFile As System.Windows.Forms.TextBox
    Private WithEvents btnOpenImportFile As ColorButton
    Private WithEvents cmbLanguage As WPComboBox
    Private WithEvents treeData As System.Windows.Forms.TreeView
    Friend WithEvents mnsTreeData As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuWorkItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
End Class
