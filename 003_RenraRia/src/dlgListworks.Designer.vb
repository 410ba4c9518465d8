<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgListworks
    Inherits System.Windows.Forms.Form

#Region "Vom Windows Form Designer generierter Code"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgListworks))
        Me.TLPButton = New System.Windows.Forms.TableLayoutPanel()
        Me.btnClipBoard = New ColorButton()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.TLPMain = New System.Windows.Forms.TableLayoutPanel()
        Me.grpMain = New System.Windows.Forms.GroupBox()
        Me.TLPList = New System.Windows.Forms.TableLayoutPanel()
        Me.labListBox = New System.Windows.Forms.Label()
        Me.lstListBox = New VelmeLix()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdUp = New System.Windows.Forms.Button()
        Me.cmdDown = New System.Windows.Forms.Button()
        Me.lstDefaultValues = New VelmeLix()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.txtTextItem = New System.Windows.Forms.TextBox()
        Me.btnItemEnter = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.TLPButton.SuspendLayout()
        Me.TLPMain.SuspendLayout()
        Me.grpMain.SuspendLayout()
        Me.TLPList.SuspendLayout()
        Me.SuspendLayout()
        '
        'TLPButton
        '
        resources.ApplyResources(Me.TLPButton, "TLPButton")
        Me.TLPButton.Controls.Add(Me.btnClipBoard, 0, 0)
        Me.TLPButton.Controls.Add(Me.OK_Button, 1, 0)
        Me.TLPButton.Controls.Add(Me.Cancel_Button, 2, 0)
        Me.HelpProvider.SetHelpKeyword(Me.TLPButton, resources.GetString("TLPButton.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TLPButton, CType(resources.GetObject("TLPButton.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.TLPButton, resources.GetString("TLPButton.HelpString"))
        Me.TLPButton.Name = "TLPButton"
        Me.HelpProvider.SetShowHelp(Me.TLPButton, CType(resources.GetObject("TLPButton.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.TLPButton, resources.GetString("TLPButton.ToolTip"))
        '
        'btnClipBoard
        '
        resources.ApplyResources(Me.btnClipBoard, "btnClipBoard")
        Me.btnClipBoard.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnClipBoard.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnClipBoard, resources.GetString("btnClipBoard.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnClipBoard, CType(resources.GetObject("btnClipBoard.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnClipBoard, resources.GetString("btnClipBoard.HelpString"))
        Me.btnClipBoard.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnClipBoard.Name = "btnClipBoard"
        Me.btnClipBoard.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnClipBoard, CType(resources.GetObject("btnClipBoard.ShowHelp"), Boolean))
        Me.btnClipBoard.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnClipBoard, resources.GetString("btnClipBoard.ToolTip"))
        Me.btnClipBoard.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClipBoard.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClipBoard.UseVisualStyleBackColor = False
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.OK_Button, resources.GetString("OK_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.OK_Button, CType(resources.GetObject("OK_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.OK_Button, resources.GetString("OK_Button.HelpString"))
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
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
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.Cancel_Button, resources.GetString("Cancel_Button.HelpString"))
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.Cancel_Button, CType(resources.GetObject("Cancel_Button.ShowHelp"), Boolean))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.Cancel_Button, resources.GetString("Cancel_Button.ToolTip"))
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'TLPMain
        '
        resources.ApplyResources(Me.TLPMain, "TLPMain")
        Me.TLPMain.Controls.Add(Me.TLPButton, 0, 1)
        Me.TLPMain.Controls.Add(Me.grpMain, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.TLPMain, resources.GetString("TLPMain.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TLPMain, CType(resources.GetObject("TLPMain.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.TLPMain, resources.GetString("TLPMain.HelpString"))
        Me.TLPMain.Name = "TLPMain"
        Me.HelpProvider.SetShowHelp(Me.TLPMain, CType(resources.GetObject("TLPMain.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.TLPMain, resources.GetString("TLPMain.ToolTip"))
        '
        'grpMain
        '
        resources.ApplyResources(Me.grpMain, "grpMain")
        Me.grpMain.Controls.Add(Me.TLPList)
        Me.HelpProvider.SetHelpKeyword(Me.grpMain, resources.GetString("grpMain.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpMain, CType(resources.GetObject("grpMain.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpMain, resources.GetString("grpMain.HelpString"))
        Me.grpMain.Name = "grpMain"
        Me.HelpProvider.SetShowHelp(Me.grpMain, CType(resources.GetObject("grpMain.ShowHelp"), Boolean))
        Me.grpMain.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpMain, resources.GetString("grpMain.ToolTip"))
        '
        'TLPList
        '
        resources.ApplyResources(Me.TLPList, "TLPList")
        Me.TLPList.ColumnCount = 2
        Me.TLPList.RowCount = 6
        For Each rowHeight As Single In New Single() {0, 0, 50, 0, 0, 50} : Me.TLPList.RowStyles.Add(New RowStyle(If(rowHeight = 0, SizeType.AutoSize, SizeType.Percent), rowHeight)) : Next
        Me.TLPList.Controls.Add(Me.labListBox, 0, 0)
        Me.TLPList.Controls.Add(Me.lstListBox, 0, 2)
        Me.TLPList.Controls.Add(Me.cmdDelete, 1, 2)
        Me.TLPList.Controls.Add(Me.cmdUp, 1, 3)
        Me.TLPList.Controls.Add(Me.cmdDown, 1, 4)
        Me.TLPList.Controls.Add(Me.lstDefaultValues, 0, 5)
        Me.TLPList.Controls.Add(Me.cmdAdd, 1, 5)
        Me.TLPList.Controls.Add(Me.txtTextItem, 0, 1)
        Me.TLPList.Controls.Add(Me.btnItemEnter, 1, 1)
        Me.HelpProvider.SetHelpKeyword(Me.TLPList, resources.GetString("TLPList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TLPList, CType(resources.GetObject("TLPList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.TLPList, resources.GetString("TLPList.HelpString"))
        Me.TLPList.Name = "TLPList"
        Me.HelpProvider.SetShowHelp(Me.TLPList, CType(resources.GetObject("TLPList.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.TLPList, resources.GetString("TLPList.ToolTip"))
        '
        'labListBox
        '
        resources.ApplyResources(Me.labListBox, "labListBox")
        Me.HelpProvider.SetHelpKeyword(Me.labListBox, resources.GetString("labListBox.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labListBox, CType(resources.GetObject("labListBox.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labListBox, resources.GetString("labListBox.HelpString"))
        Me.labListBox.Name = "labListBox"
        Me.HelpProvider.SetShowHelp(Me.labListBox, CType(resources.GetObject("labListBox.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labListBox, resources.GetString("labListBox.ToolTip"))
        '
        'lstListBox
        '
        resources.ApplyResources(Me.lstListBox, "lstListBox")
        Me.lstListBox.CanUserDeleteAction = True
        Me.lstListBox.CanUserMoveAction = True
        Me.lstListBox.ChangeEditedItemToPreferred = False
        Me.lstListBox.Dirty = False
        Me.lstListBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstListBox.DrawSelectedSeparateLines = True
        Me.lstListBox.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstListBox, resources.GetString("lstListBox.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstListBox, CType(resources.GetObject("lstListBox.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstListBox, resources.GetString("lstListBox.HelpString"))
        Me.lstListBox.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstListBox.Name = "lstListBox"
        Me.lstListBox.OnlyOncePreferredItem = False
        Me.lstListBox.OwnerDrawFocus = False
        Me.TLPList.SetRowSpan(Me.lstListBox, 3)
        Me.lstListBox.SelectedItemTogglePreferredOnDoubleClick = False
        Me.lstListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstListBox, CType(resources.GetObject("lstListBox.ShowHelp"), Boolean))
        Me.lstListBox.Tag = "DropSource"
        Me.ToolTip.SetToolTip(Me.lstListBox, resources.GetString("lstListBox.ToolTip"))
        '
        'cmdDelete
        '
        resources.ApplyResources(Me.cmdDelete, "cmdDelete")
        Me.HelpProvider.SetHelpKeyword(Me.cmdDelete, resources.GetString("cmdDelete.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdDelete, CType(resources.GetObject("cmdDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmdDelete, resources.GetString("cmdDelete.HelpString"))
        Me.cmdDelete.Image = Global.My.Resources.ListworksImages.KreuzRot
        Me.cmdDelete.Name = "cmdDelete"
        Me.HelpProvider.SetShowHelp(Me.cmdDelete, CType(resources.GetObject("cmdDelete.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmdDelete, resources.GetString("cmdDelete.ToolTip"))
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'cmdUp
        '
        resources.ApplyResources(Me.cmdUp, "cmdUp")
        Me.HelpProvider.SetHelpKeyword(Me.cmdUp, resources.GetString("cmdUp.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdUp, CType(resources.GetObject("cmdUp.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmdUp, resources.GetString("cmdUp.HelpString"))
        Me.cmdUp.Image = Global.My.Resources.ListworksImages.BlackUp
        Me.cmdUp.Name = "cmdUp"
        Me.HelpProvider.SetShowHelp(Me.cmdUp, CType(resources.GetObject("cmdUp.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmdUp, resources.GetString("cmdUp.ToolTip"))
        Me.cmdUp.UseVisualStyleBackColor = True
        '
        'cmdDown
        '
        resources.ApplyResources(Me.cmdDown, "cmdDown")
        Me.HelpProvider.SetHelpKeyword(Me.cmdDown, resources.GetString("cmdDown.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdDown, CType(resources.GetObject("cmdDown.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmdDown, resources.GetString("cmdDown.HelpString"))
        Me.cmdDown.Image = Global.My.Resources.ListworksImages.BlackDn
        Me.cmdDown.Name = "cmdDown"
        Me.HelpProvider.SetShowHelp(Me.cmdDown, CType(resources.GetObject("cmdDown.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmdDown, resources.GetString("cmdDown.ToolTip"))
        Me.cmdDown.UseVisualStyleBackColor = True
        '
        'lstDefaultValues
        '
        resources.ApplyResources(Me.lstDefaultValues, "lstDefaultValues")
        Me.lstDefaultValues.ChangeEditedItemToPreferred = False
        Me.lstDefaultValues.Dirty = False
        Me.lstDefaultValues.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstDefaultValues.DrawSelectedSeparateLines = True
        Me.lstDefaultValues.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstDefaultValues, resources.GetString("lstDefaultValues.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstDefaultValues, CType(resources.GetObject("lstDefaultValues.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstDefaultValues, resources.GetString("lstDefaultValues.HelpString"))
        Me.lstDefaultValues.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstDefaultValues.Name = "lstDefaultValues"
        Me.lstDefaultValues.OnlyOncePreferredItem = False
        Me.lstDefaultValues.OwnerDrawFocus = False
        Me.lstDefaultValues.SelectedItemTogglePreferredOnDoubleClick = False
        Me.lstDefaultValues.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.HelpProvider.SetShowHelp(Me.lstDefaultValues, CType(resources.GetObject("lstDefaultValues.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstDefaultValues, resources.GetString("lstDefaultValues.ToolTip"))
        '
        'cmdAdd
        '
        resources.ApplyResources(Me.cmdAdd, "cmdAdd")
        Me.HelpProvider.SetHelpKeyword(Me.cmdAdd, resources.GetString("cmdAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmdAdd, CType(resources.GetObject("cmdAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmdAdd, resources.GetString("cmdAdd.HelpString"))
        Me.cmdAdd.Image = Global.My.Resources.ListworksImages.GreenUp
        Me.cmdAdd.Name = "cmdAdd"
        Me.HelpProvider.SetShowHelp(Me.cmdAdd, CType(resources.GetObject("cmdAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmdAdd, resources.GetString("cmdAdd.ToolTip"))
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'txtTextItem
        '
        resources.ApplyResources(Me.txtTextItem, "txtTextItem")
        Me.txtTextItem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider.SetHelpKeyword(Me.txtTextItem, resources.GetString("txtTextItem.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTextItem, CType(resources.GetObject("txtTextItem.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.txtTextItem, resources.GetString("txtTextItem.HelpString"))
        Me.txtTextItem.Name = "txtTextItem"
        Me.HelpProvider.SetShowHelp(Me.txtTextItem, CType(resources.GetObject("txtTextItem.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTextItem, resources.GetString("txtTextItem.ToolTip"))
        '
        'btnItemEnter
        '
        resources.ApplyResources(Me.btnItemEnter, "btnItemEnter")
        Me.HelpProvider.SetHelpKeyword(Me.btnItemEnter, resources.GetString("btnItemEnter.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnItemEnter, CType(resources.GetObject("btnItemEnter.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnItemEnter, resources.GetString("btnItemEnter.HelpString"))
        Me.btnItemEnter.Image = Global.My.Resources.ListworksImages.Add
        Me.btnItemEnter.Name = "btnItemEnter"
        Me.HelpProvider.SetShowHelp(Me.btnItemEnter, CType(resources.GetObject("btnItemEnter.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnItemEnter, resources.GetString("btnItemEnter.ToolTip"))
        Me.btnItemEnter.UseVisualStyleBackColor = True
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'dlgListworks
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.TLPMain)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgListworks"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TLPButton.ResumeLayout(False)
        Me.TLPButton.PerformLayout()
        Me.TLPMain.ResumeLayout(False)
        Me.TLPMain.PerformLayout()
        Me.grpMain.ResumeLayout(False)
        Me.TLPList.ResumeLayout(False)
        Me.TLPList.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region
    Friend WithEvents TLPButton As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents TLPMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents TLPList As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labListBox As System.Windows.Forms.Label
    Friend WithEvents lstListBox As VelmeLix
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents lstDefaultValues As VelmeLix
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents txtTextItem As System.Windows.Forms.TextBox
    Friend WithEvents btnItemEnter As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As ColorButton
End Class
