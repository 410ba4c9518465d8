Imports System.ComponentModel
Imports System.Windows.Forms

Partial Class frmReplaceEdit
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplaceEdit))
        Me.grpBereich = New System.Windows.Forms.GroupBox()
        Me.TableLayoutBereich = New System.Windows.Forms.TableLayoutPanel()
        Me.btnRen = New System.Windows.Forms.Button()
        Me.labActive = New System.Windows.Forms.Label()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.lstBereich = New System.Windows.Forms.ComboBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.grpInhalt = New System.Windows.Forms.GroupBox()
        Me.TableDialog = New System.Windows.Forms.TableLayoutPanel()
        Me.labKey = New System.Windows.Forms.Label()
        Me.lstKey = New System.Windows.Forms.ListBox()
        Me.txtKey = New System.Windows.Forms.TextBox()
        Me.btnAddKey = New System.Windows.Forms.Button()
        Me.btnRenKey = New System.Windows.Forms.Button()
        Me.btnDelKey = New System.Windows.Forms.Button()
        Me.labValue = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.btnClose = New ColorButton()
        Me.TableLayoutPanelDialog = New System.Windows.Forms.TableLayoutPanel()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpBereich.SuspendLayout()
        Me.TableLayoutBereich.SuspendLayout()
        Me.grpInhalt.SuspendLayout()
        Me.TableDialog.SuspendLayout()
        Me.TableLayoutPanelDialog.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpBereich
        '
        Me.TableLayoutPanelDialog.SetColumnSpan(Me.grpBereich, 2)
        Me.grpBereich.Controls.Add(Me.TableLayoutBereich)
        resources.ApplyResources(Me.grpBereich, "grpBereich")
        Me.HelpProvider.SetHelpKeyword(Me.grpBereich, resources.GetString("grpBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpBereich, CType(resources.GetObject("grpBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpBereich.Name = "grpBereich"
        Me.HelpProvider.SetShowHelp(Me.grpBereich, CType(resources.GetObject("grpBereich.ShowHelp"), Boolean))
        Me.grpBereich.TabStop = False
        '
        'TableLayoutBereich
        '
        resources.ApplyResources(Me.TableLayoutBereich, "TableLayoutBereich")
        Me.TableLayoutBereich.Controls.Add(Me.btnRen, 4, 0)
        Me.TableLayoutBereich.Controls.Add(Me.labActive, 0, 0)
        Me.TableLayoutBereich.Controls.Add(Me.btnDel, 3, 0)
        Me.TableLayoutBereich.Controls.Add(Me.lstBereich, 1, 0)
        Me.TableLayoutBereich.Controls.Add(Me.btnAdd, 2, 0)
        Me.TableLayoutBereich.Name = "TableLayoutBereich"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutBereich, CType(resources.GetObject("TableLayoutBereich.ShowHelp"), Boolean))
        '
        'btnRen
        '
        resources.ApplyResources(Me.btnRen, "btnRen")
        Me.HelpProvider.SetHelpKeyword(Me.btnRen, resources.GetString("btnRen.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRen, CType(resources.GetObject("btnRen.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRen.Name = "btnRen"
        Me.HelpProvider.SetShowHelp(Me.btnRen, CType(resources.GetObject("btnRen.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRen, resources.GetString("btnRen.ToolTip"))
        Me.btnRen.UseVisualStyleBackColor = True
        '
        'labActive
        '
        resources.ApplyResources(Me.labActive, "labActive")
        Me.labActive.Name = "labActive"
        Me.HelpProvider.SetShowHelp(Me.labActive, CType(resources.GetObject("labActive.ShowHelp"), Boolean))
        '
        'btnDel
        '
        resources.ApplyResources(Me.btnDel, "btnDel")
        Me.HelpProvider.SetHelpKeyword(Me.btnDel, resources.GetString("btnDel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDel, CType(resources.GetObject("btnDel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnDel.Name = "btnDel"
        Me.HelpProvider.SetShowHelp(Me.btnDel, CType(resources.GetObject("btnDel.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDel, resources.GetString("btnDel.ToolTip"))
        Me.btnDel.UseVisualStyleBackColor = True
        '
        'lstBereich
        '
        resources.ApplyResources(Me.lstBereich, "lstBereich")
        Me.lstBereich.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstBereich, resources.GetString("lstBereich.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstBereich, CType(resources.GetObject("lstBereich.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstBereich.Name = "lstBereich"
        Me.HelpProvider.SetShowHelp(Me.lstBereich, CType(resources.GetObject("lstBereich.ShowHelp"), Boolean))
        Me.lstBereich.Sorted = True
        Me.ToolTip.SetToolTip(Me.lstBereich, resources.GetString("lstBereich.ToolTip"))
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.HelpProvider.SetHelpKeyword(Me.btnAdd, resources.GetString("btnAdd.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnAdd, CType(resources.GetObject("btnAdd.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnAdd.Image = Global.My.Resources.Resources.Add
        Me.btnAdd.Name = "btnAdd"
        Me.HelpProvider.SetShowHelp(Me.btnAdd, CType(resources.GetObject("btnAdd.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnAdd, resources.GetString("btnAdd.ToolTip"))
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'grpInhalt
        '
        Me.TableLayoutPanelDialog.SetColumnSpan(Me.grpInhalt, 2)
        Me.grpInhalt.Controls.Add(Me.TableDialog)
        resources.ApplyResources(Me.grpInhalt, "grpInhalt")
        Me.HelpProvider.SetHelpKeyword(Me.grpInhalt, resources.GetString("grpInhalt.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpInhalt, CType(resources.GetObject("grpInhalt.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.grpInhalt.Name = "grpInhalt"
        Me.HelpProvider.SetShowHelp(Me.grpInhalt, CType(resources.GetObject("grpInhalt.ShowHelp"), Boolean))
        Me.grpInhalt.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpInhalt, resources.GetString("grpInhalt.ToolTip"))
        '
        'TableDialog
        '
        resources.ApplyResources(Me.TableDialog, "TableDialog")
        Me.TableDialog.Controls.Add(Me.labKey, 0, 0)
        Me.TableDialog.Controls.Add(Me.lstKey, 0, 2)
        Me.TableDialog.Controls.Add(Me.txtKey, 0, 1)
        Me.TableDialog.Controls.Add(Me.btnAddKey, 1, 1)
        Me.TableDialog.Controls.Add(Me.btnRenKey, 2, 1)
        Me.TableDialog.Controls.Add(Me.btnDelKey, 1, 2)
        Me.TableDialog.Controls.Add(Me.labValue, 3, 0)
        Me.TableDialog.Controls.Add(Me.txtValue, 3, 1)
        Me.TableDialog.Name = "TableDialog"
        Me.HelpProvider.SetShowHelp(Me.TableDialog, CType(resources.GetObject("TableDialog.ShowHelp"), Boolean))
        '
        'labKey
        '
        resources.ApplyResources(Me.labKey, "labKey")
        Me.labKey.Name = "labKey"
        Me.HelpProvider.SetShowHelp(Me.labKey, CType(resources.GetObject("labKey.ShowHelp"), Boolean))
        '
        'lstKey
        '
        resources.ApplyResources(Me.lstKey, "lstKey")
        Me.lstKey.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.lstKey, resources.GetString("lstKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstKey, CType(resources.GetObject("lstKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lstKey.Name = "lstKey"
        Me.HelpProvider.SetShowHelp(Me.lstKey, CType(resources.GetObject("lstKey.ShowHelp"), Boolean))
        Me.lstKey.Sorted = True
        '
        'txtKey
        '
        resources.ApplyResources(Me.txtKey, "txtKey")
        Me.HelpProvider.SetHelpKeyword(Me.txtKey, resources.GetString("txtKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtKey, CType(resources.GetObject("txtKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtKey.Name = "txtKey"
        Me.HelpProvider.SetShowHelp(Me.txtKey, CType(resources.GetObject("txtKey.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtKey, resources.GetString("txtKey.ToolTip"))
        '
        'btnAddKey
        '
        resources.ApplyResources(Me.btnAddKey, "btnAddKey")
        Me.HelpProvider.SetHelpKeyword(Me.btnAddKey, resources.GetString("btnAddKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnAddKey, CType(resources.GetObject("btnAddKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnAddKey.Image = Global.My.Resources.Resources.Add
        Me.btnAddKey.Name = "btnAddKey"
        Me.HelpProvider.SetShowHelp(Me.btnAddKey, CType(resources.GetObject("btnAddKey.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnAddKey, resources.GetString("btnAddKey.ToolTip"))
        Me.btnAddKey.UseVisualStyleBackColor = True
        '
        'btnRenKey
        '
        resources.ApplyResources(Me.btnRenKey, "btnRenKey")
        Me.HelpProvider.SetHelpKeyword(Me.btnRenKey, resources.GetString("btnRenKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnRenKey, CType(resources.GetObject("btnRenKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnRenKey.Name = "btnRenKey"
        Me.HelpProvider.SetShowHelp(Me.btnRenKey, CType(resources.GetObject("btnRenKey.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnRenKey, resources.GetString("btnRenKey.ToolTip"))
        Me.btnRenKey.UseVisualStyleBackColor = True
        '
        'btnDelKey
        '
        resources.ApplyResources(Me.btnDelKey, "btnDelKey")
        Me.HelpProvider.SetHelpKeyword(Me.btnDelKey, resources.GetString("btnDelKey.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDelKey, CType(resources.GetObject("btnDelKey.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnDelKey.Name = "btnDelKey"
        Me.HelpProvider.SetShowHelp(Me.btnDelKey, CType(resources.GetObject("btnDelKey.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnDelKey, resources.GetString("btnDelKey.ToolTip"))
        Me.btnDelKey.UseVisualStyleBackColor = True
        '
        'labValue
        '
        resources.ApplyResources(Me.labValue, "labValue")
        Me.labValue.Name = "labValue"
        Me.HelpProvider.SetShowHelp(Me.labValue, CType(resources.GetObject("labValue.ShowHelp"), Boolean))
        '
        'txtValue
        '
        resources.ApplyResources(Me.txtValue, "txtValue")
        Me.HelpProvider.SetHelpKeyword(Me.txtValue, resources.GetString("txtValue.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtValue, CType(resources.GetObject("txtValue.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtValue.Name = "txtValue"
        Me.TableDialog.SetRowSpan(Me.txtValue, 2)
        Me.HelpProvider.SetShowHelp(Me.txtValue, CType(resources.GetObject("txtValue.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtValue, resources.GetString("txtValue.ToolTip"))
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnClose, resources.GetString("btnClose.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnClose, CType(resources.GetObject("btnClose.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnClose.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnClose.Name = "btnClose"
        Me.btnClose.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnClose, CType(resources.GetObject("btnClose.ShowHelp"), Boolean))
        Me.btnClose.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnClose, resources.GetString("btnClose.ToolTip"))
        Me.btnClose.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnClose.UserResize = New System.Drawing.Size(0, 0)
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'TableLayoutPanelDialog
        '
        resources.ApplyResources(Me.TableLayoutPanelDialog, "TableLayoutPanelDialog")
        Me.TableLayoutPanelDialog.Controls.Add(Me.grpBereich, 0, 0)
        Me.TableLayoutPanelDialog.Controls.Add(Me.grpInhalt, 0, 1)
        Me.TableLayoutPanelDialog.Controls.Add(Me.btnClose, 1, 2)
        Me.TableLayoutPanelDialog.Controls.Add(Me.btnImport, 0, 2)
        Me.TableLayoutPanelDialog.Name = "TableLayoutPanelDialog"
        Me.HelpProvider.SetShowHelp(Me.TableLayoutPanelDialog, CType(resources.GetObject("TableLayoutPanelDialog.ShowHelp"), Boolean))
        '
        'btnImport
        '
        Me.HelpProvider.SetHelpKeyword(Me.btnImport, resources.GetString("btnImport.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnImport, CType(resources.GetObject("btnImport.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.HelpProvider.SetShowHelp(Me.btnImport, CType(resources.GetObject("btnImport.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnImport, resources.GetString("btnImport.ToolTip"))
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'frmReplaceEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.TableLayoutPanelDialog)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplaceEdit"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.grpBereich.ResumeLayout(False)
        Me.grpBereich.PerformLayout()
        Me.TableLayoutBereich.ResumeLayout(False)
        Me.TableLayoutBereich.PerformLayout()
        Me.grpInhalt.ResumeLayout(False)
        Me.TableDialog.ResumeLayout(False)
        Me.TableDialog.PerformLayout()
        Me.TableLayoutPanelDialog.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpBereich As GroupBox
    Friend WithEvents labActive As Label
    Friend WithEvents btnDel As Button
    Friend WithEvents btnAdd As Button
    Friend WithEvents lstBereich As ComboBox
    Friend WithEvents btnRen As Button
    Friend WithEvents grpInhalt As GroupBox
    Friend WithEvents txtKey As TextBox
    Friend WithEvents labKey As Label
    Friend WithEvents btnDelKey As Button
    Friend WithEvents lstKey As ListBox
    Friend WithEvents btnRenKey As Button
    Friend WithEvents btnAddKey As Button
    Friend WithEvents TableDialog As TableLayoutPanel
    Friend WithEvents labValue As Label
    Friend WithEvents txtValue As TextBox
    Friend WithEvents btnClose As ColorButton
    Friend WithEvents TableLayoutPanelDialog As TableLayoutPanel
    Friend WithEvents TableLayoutBereich As TableLayoutPanel
    Friend WithEvents HelpProvider As HelpProvider
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents btnImport As Button
End Class
