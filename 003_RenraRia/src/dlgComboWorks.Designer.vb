<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgComboWorks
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
		Dim LabTopic As System.Windows.Forms.Label
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgComboWorks))
		Me.grpListItems = New System.Windows.Forms.GroupBox()
		Me.TableLayoutListItems = New System.Windows.Forms.TableLayoutPanel()
		Me.btnKeyReplace = New System.Windows.Forms.Button()
		Me.txtcmbKeyWord = New System.Windows.Forms.ComboBox()
		Me.labTextValue = New System.Windows.Forms.Label()
		Me.btnKeyDelete = New System.Windows.Forms.Button()
		Me.txtTextValue = New System.Windows.Forms.TextBox()
		Me.btnKeyNew = New System.Windows.Forms.Button()
		Me.grpProperties = New System.Windows.Forms.GroupBox()
		Me.chkInsert = New System.Windows.Forms.CheckBox()
		Me.TableLayoutButtons = New System.Windows.Forms.TableLayoutPanel()
		Me.btnInsert = New System.Windows.Forms.Button()
		Me.btnReplace = New System.Windows.Forms.Button()
		Me.btnClose = New ColorButton()
		Me.HelpProvider = New System.Windows.Forms.HelpProvider()
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		LabTopic = New System.Windows.Forms.Label()
		Me.grpListItems.SuspendLayout()
		Me.TableLayoutListItems.SuspendLayout()
		Me.grpProperties.SuspendLayout()
		Me.TableLayoutButtons.SuspendLayout()
		Me.SuspendLayout()
		'
		'LabTopic
		'
		resources.ApplyResources(LabTopic, "LabTopic")
		LabTopic.Name = "LabTopic"
		Me.HelpProvider.SetShowHelp(LabTopic, CType(resources.GetObject("LabTopic.ShowHelp"), Boolean))
		'
		'grpListItems
		'
		Me.grpListItems.Controls.Add(Me.TableLayoutListItems)
		resources.ApplyResources(Me.grpListItems, "grpListItems")
		Me.grpListItems.Name = "grpListItems"
		Me.HelpProvider.SetShowHelp(Me.grpListItems, CType(resources.GetObject("grpListItems.ShowHelp"), Boolean))
		Me.grpListItems.TabStop = False
		'
		'TableLayoutListItems
		'
		resources.ApplyResources(Me.TableLayoutListItems, "TableLayoutListItems")
		Me.TableLayoutListItems.Controls.Add(LabTopic, 0, 0)
		Me.TableLayoutListItems.Controls.Add(Me.btnKeyReplace, 0, 6)
		Me.TableLayoutListItems.Controls.Add(Me.txtcmbKeyWord, 0, 1)
		Me.TableLayoutListItems.Controls.Add(Me.labTextValue, 0, 2)
		Me.TableLayoutListItems.Controls.Add(Me.btnKeyDelete, 0, 5)
		Me.TableLayoutListItems.Controls.Add(Me.txtTextValue, 0, 3)
		Me.TableLayoutListItems.Controls.Add(Me.btnKeyNew, 0, 4)
		Me.TableLayoutListItems.Name = "TableLayoutListItems"
		Me.HelpProvider.SetShowHelp(Me.TableLayoutListItems, CType(resources.GetObject("TableLayoutListItems.ShowHelp"), Boolean))
		'
		'btnKeyReplace
		'
		resources.ApplyResources(Me.btnKeyReplace, "btnKeyReplace")
		Me.HelpProvider.SetHelpKeyword(Me.btnKeyReplace, resources.GetString("btnKeyReplace.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.btnKeyReplace, CType(resources.GetObject("btnKeyReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.btnKeyReplace.Name = "btnKeyReplace"
		Me.HelpProvider.SetShowHelp(Me.btnKeyReplace, CType(resources.GetObject("btnKeyReplace.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.btnKeyReplace, resources.GetString("btnKeyReplace.ToolTip"))
		Me.btnKeyReplace.UseVisualStyleBackColor = True
		'
		'txtcmbKeyWord
		'
		resources.ApplyResources(Me.txtcmbKeyWord, "txtcmbKeyWord")
		Me.txtcmbKeyWord.FormattingEnabled = True
		Me.HelpProvider.SetHelpKeyword(Me.txtcmbKeyWord, resources.GetString("txtcmbKeyWord.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.txtcmbKeyWord, CType(resources.GetObject("txtcmbKeyWord.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.txtcmbKeyWord.Name = "txtcmbKeyWord"
		Me.HelpProvider.SetShowHelp(Me.txtcmbKeyWord, CType(resources.GetObject("txtcmbKeyWord.ShowHelp"), Boolean))
		Me.txtcmbKeyWord.Sorted = True
		Me.ToolTip.SetToolTip(Me.txtcmbKeyWord, resources.GetString("txtcmbKeyWord.ToolTip"))
		'
		'labTextValue
		'
		resources.ApplyResources(Me.labTextValue, "labTextValue")
		Me.labTextValue.Name = "labTextValue"
		Me.HelpProvider.SetShowHelp(Me.labTextValue, CType(resources.GetObject("labTextValue.ShowHelp"), Boolean))
		'
		'btnKeyDelete
		'
		resources.ApplyResources(Me.btnKeyDelete, "btnKeyDelete")
		Me.HelpProvider.SetHelpKeyword(Me.btnKeyDelete, resources.GetString("btnKeyDelete.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.btnKeyDelete, CType(resources.GetObject("btnKeyDelete.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.btnKeyDelete.Name = "btnKeyDelete"
		Me.HelpProvider.SetShowHelp(Me.btnKeyDelete, CType(resources.GetObject("btnKeyDelete.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.btnKeyDelete, resources.GetString("btnKeyDelete.ToolTip"))
		Me.btnKeyDelete.UseVisualStyleBackColor = True
		'
		'txtTextValue
		'
		resources.ApplyResources(Me.txtTextValue, "txtTextValue")
		Me.HelpProvider.SetHelpKeyword(Me.txtTextValue, resources.GetString("txtTextValue.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.txtTextValue, CType(resources.GetObject("txtTextValue.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.txtTextValue.Name = "txtTextValue"
		Me.HelpProvider.SetShowHelp(Me.txtTextValue, CType(resources.GetObject("txtTextValue.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.txtTextValue, resources.GetString("txtTextValue.ToolTip"))
		'
		'btnKeyNew
		'
		resources.ApplyResources(Me.btnKeyNew, "btnKeyNew")
		Me.HelpProvider.SetHelpKeyword(Me.btnKeyNew, resources.GetString("btnKeyNew.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.btnKeyNew, CType(resources.GetObject("btnKeyNew.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.btnKeyNew.Name = "btnKeyNew"
		Me.HelpProvider.SetShowHelp(Me.btnKeyNew, CType(resources.GetObject("btnKeyNew.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.btnKeyNew, resources.GetString("btnKeyNew.ToolTip"))
		Me.btnKeyNew.UseVisualStyleBackColor = True
		'
		'grpProperties
		'
		Me.grpProperties.Controls.Add(Me.chkInsert)
		resources.ApplyResources(Me.grpProperties, "grpProperties")
		Me.grpProperties.Name = "grpProperties"
		Me.HelpProvider.SetShowHelp(Me.grpProperties, CType(resources.GetObject("grpProperties.ShowHelp"), Boolean))
		Me.grpProperties.TabStop = False
		'
		'chkInsert
		'
		Me.HelpProvider.SetHelpKeyword(Me.chkInsert, resources.GetString("chkInsert.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.chkInsert, CType(resources.GetObject("chkInsert.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		resources.ApplyResources(Me.chkInsert, "chkInsert")
		Me.chkInsert.Name = "chkInsert"
		Me.HelpProvider.SetShowHelp(Me.chkInsert, CType(resources.GetObject("chkInsert.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.chkInsert, resources.GetString("chkInsert.ToolTip"))
		Me.chkInsert.UseVisualStyleBackColor = True
		'
		'TableLayoutButtons
		'
		resources.ApplyResources(Me.TableLayoutButtons, "TableLayoutButtons")
		Me.TableLayoutButtons.Controls.Add(Me.btnInsert, 0, 0)
		Me.TableLayoutButtons.Controls.Add(Me.btnReplace, 0, 1)
		Me.TableLayoutButtons.Controls.Add(Me.btnClose, 0, 2)
		Me.TableLayoutButtons.Name = "TableLayoutButtons"
		Me.HelpProvider.SetShowHelp(Me.TableLayoutButtons, CType(resources.GetObject("TableLayoutButtons.ShowHelp"), Boolean))
		'
		'btnInsert
		'
		resources.ApplyResources(Me.btnInsert, "btnInsert")
		Me.HelpProvider.SetHelpKeyword(Me.btnInsert, resources.GetString("btnInsert.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.btnInsert, CType(resources.GetObject("btnInsert.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.btnInsert.Name = "btnInsert"
		Me.HelpProvider.SetShowHelp(Me.btnInsert, CType(resources.GetObject("btnInsert.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.btnInsert, resources.GetString("btnInsert.ToolTip"))
		Me.btnInsert.UseVisualStyleBackColor = True
		'
		'btnReplace
		'
		resources.ApplyResources(Me.btnReplace, "btnReplace")
		Me.HelpProvider.SetHelpKeyword(Me.btnReplace, resources.GetString("btnReplace.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me.btnReplace, CType(resources.GetObject("btnReplace.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.btnReplace.Name = "btnReplace"
		Me.HelpProvider.SetShowHelp(Me.btnReplace, CType(resources.GetObject("btnReplace.ShowHelp"), Boolean))
		Me.ToolTip.SetToolTip(Me.btnReplace, resources.GetString("btnReplace.ToolTip"))
		Me.btnReplace.UseVisualStyleBackColor = True
		'
		'btnClose
		'
		resources.ApplyResources(Me.btnClose, "btnClose")
		Me.btnClose.BackColor = System.Drawing.Color.DeepSkyBlue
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
		'dlgComboWorks
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.TableLayoutButtons)
		Me.Controls.Add(Me.grpProperties)
		Me.Controls.Add(Me.grpListItems)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
		Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "dlgComboWorks"
		Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.TopMost = True
		Me.grpListItems.ResumeLayout(False)
		Me.TableLayoutListItems.ResumeLayout(False)
		Me.TableLayoutListItems.PerformLayout()
		Me.grpProperties.ResumeLayout(False)
		Me.TableLayoutButtons.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents grpListItems As System.Windows.Forms.GroupBox
	Friend WithEvents labTextValue As System.Windows.Forms.Label
	Friend WithEvents txtcmbKeyWord As System.Windows.Forms.ComboBox
	Friend WithEvents txtTextValue As System.Windows.Forms.TextBox
	Friend WithEvents btnKeyDelete As System.Windows.Forms.Button
	Friend WithEvents btnKeyNew As System.Windows.Forms.Button
	Friend WithEvents TableLayoutListItems As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents btnKeyReplace As System.Windows.Forms.Button
	Friend WithEvents grpProperties As System.Windows.Forms.GroupBox
	Friend WithEvents chkInsert As System.Windows.Forms.CheckBox
	Friend WithEvents TableLayoutButtons As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents btnInsert As System.Windows.Forms.Button
	Friend WithEvents btnReplace As System.Windows.Forms.Button
	Friend WithEvents btnClose As ColorButton
	Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
	Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
