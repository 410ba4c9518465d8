Partial Class dlgFigureHelper
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgFigureHelper))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New ColorButton
        Me.Cancel_Button = New ColorButton
        Me.tabControl = New AlleTro
        Me.tabPicture = New WPTabPage
        Me.labFontColor = New System.Windows.Forms.TableLayoutPanel
        Me.labCount = New System.Windows.Forms.Label
        Me.radOrienationPortrait = New System.Windows.Forms.RadioButton
        Me.numCount = New System.Windows.Forms.NumericUpDown
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.chkFormatImageOrElement = New System.Windows.Forms.CheckBox
        Me.labArrange = New System.Windows.Forms.Label
        Me.cmbArrange = New System.Windows.Forms.ComboBox
        Me.chkFrame = New System.Windows.Forms.CheckBox
        Me.chkPasspartout = New System.Windows.Forms.CheckBox
        Me.chkDateTimeOriginal = New System.Windows.Forms.CheckBox
        Me.chkDateWithShadow = New System.Windows.Forms.CheckBox
        Me.chkCopyrightText = New System.Windows.Forms.CheckBox
        Me.tlpOrientation = New System.Windows.Forms.TableLayoutPanel
        Me.radOrientationLandscape = New System.Windows.Forms.RadioButton
        Me.labInsertion = New System.Windows.Forms.Label
        Me.cmbImageFormat = New System.Windows.Forms.ComboBox
        Me.labDistance = New System.Windows.Forms.Label
        Me.numDistance = New System.Windows.Forms.NumericUpDown
        Me.labDateFontSize = New System.Windows.Forms.Label
        Me.numDateFontSize = New System.Windows.Forms.NumericUpDown
        Me.labCopyrightFontSize = New System.Windows.Forms.Label
        Me.numCopyrightFontSize = New System.Windows.Forms.NumericUpDown
        Me.labDateTimeFont = New System.Windows.Forms.Label
        Me.cmbDateFont = New WPComboBox
        Me.labCopyrightFont = New System.Windows.Forms.Label
        Me.cmbCopyrightFont = New WPComboBox
        Me.labDateColor = New System.Windows.Forms.Label
        Me.cmbDateColor = New WPColorComboBox
        Me.labCopyrightColor = New System.Windows.Forms.Label
        Me.cmbCopyrightColor = New WPColorComboBox
        Me.labFormat = New System.Windows.Forms.Label
        Me.chkPrintByEmptyElement = New System.Windows.Forms.CheckBox
        Me.tabFrame = New WPTabPage
        Me.tlpFrame = New System.Windows.Forms.TableLayoutPanel
        Me.labColor = New System.Windows.Forms.Label
        Me.cmbFrameColor = New WPColorComboBox
        Me.labFrameType = New System.Windows.Forms.Label
        Me.cmbFrameType = New System.Windows.Forms.ComboBox
        Me.labFrameWidth = New System.Windows.Forms.Label
        Me.numFrameWidth = New System.Windows.Forms.NumericUpDown
        Me.labPassepartoutcolor = New System.Windows.Forms.Label
        Me.cmbPassepartoutColor = New WPColorComboBox
        Me.labPassepartoutWidth = New System.Windows.Forms.Label
        Me.numPassepartoutWidth = New System.Windows.Forms.NumericUpDown
        Me.labFrameSubType = New System.Windows.Forms.Label
        Me.cmbFrameSubType = New System.Windows.Forms.ComboBox
        Me.labUnit = New System.Windows.Forms.Label
        Me.cmbUnit = New System.Windows.Forms.ComboBox
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMaster.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.tabControl.SuspendLayout()
        Me.tabPicture.SuspendLayout()
        Me.labFontColor.SuspendLayout()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpOrientation.SuspendLayout()
        CType(Me.numDistance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDateFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCopyrightFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFrame.SuspendLayout()
        Me.tlpFrame.SuspendLayout()
        CType(Me.numFrameWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPassepartoutWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.tlpButtons, 0, 3)
        Me.tlpMaster.Controls.Add(Me.tabControl, 0, 2)
        Me.tlpMaster.Controls.Add(Me.labUnit, 0, 0)
        Me.tlpMaster.Controls.Add(Me.cmbUnit, 1, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpMaster, resources.GetString("tlpMaster.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpMaster, CType(resources.GetObject("tlpMaster.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpMaster, resources.GetString("tlpMaster.HelpString"))
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
        '
        'tlpButtons
        '
        resources.ApplyResources(Me.tlpButtons, "tlpButtons")
        Me.tlpMaster.SetColumnSpan(Me.tlpButtons, 2)
        Me.tlpButtons.Controls.Add(Me.OK_Button, 0, 0)
        Me.tlpButtons.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpButtons, resources.GetString("tlpButtons.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpButtons, CType(resources.GetObject("tlpButtons.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpButtons, resources.GetString("tlpButtons.HelpString"))
        Me.tlpButtons.Name = "tlpButtons"
        Me.HelpProvider.SetShowHelp(Me.tlpButtons, CType(resources.GetObject("tlpButtons.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpButtons, resources.GetString("tlpButtons.ToolTip"))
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
        'tabControl
        '
        resources.ApplyResources(Me.tabControl, "tabControl")
        Me.tlpMaster.SetColumnSpan(Me.tabControl, 2)
        Me.tabControl.ContentDrawing.Font = New System.Drawing.Font(resources.GetString("tabControl.ContentDrawing.Font"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControl.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabControl.Controls.Add(Me.tabPicture)
        Me.tabControl.Controls.Add(Me.tabFrame)
        Me.tabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.HelpProvider.SetHelpKeyword(Me.tabControl, resources.GetString("tabControl.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tabControl, CType(resources.GetObject("tabControl.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tabControl, resources.GetString("tabControl.HelpString"))
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.HelpProvider.SetShowHelp(Me.tabControl, CType(resources.GetObject("tabControl.ShowHelp"), Boolean))
        Me.tabControl.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tabControl, resources.GetString("tabControl.ToolTip"))
        '
        'tabPicture
        '
        resources.ApplyResources(Me.tabPicture, "tabPicture")
        Me.tabPicture.BackColor = System.Drawing.SystemColors.Control
        Me.tabPicture.Controls.Add(Me.labFontColor)
        Me.HelpProvider.SetHelpKeyword(Me.tabPicture, resources.GetString("tabPicture.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tabPicture, CType(resources.GetObject("tabPicture.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tabPicture, resources.GetString("tabPicture.HelpString"))
        Me.tabPicture.Name = "tabPicture"
        Me.HelpProvider.SetShowHelp(Me.tabPicture, CType(resources.GetObject("tabPicture.ShowHelp"), Boolean))
        Me.tabPicture.TabColor = System.Drawing.Color.Gold
        Me.tabPicture.TabFont = New System.Drawing.Font(resources.GetString("tabPicture.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPicture.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabPicture.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.tabPicture, resources.GetString("tabPicture.ToolTip"))
        '
        'labFontColor
        '
        resources.ApplyResources(Me.labFontColor, "labFontColor")
        Me.labFontColor.ColumnCount = 4 ' the .resx lacks the table's layout; its cells and spans take four columns
        Me.labFontColor.Controls.Add(Me.labCount, 0, 0)
        Me.labFontColor.Controls.Add(Me.radOrienationPortrait, 2, 4)
        Me.labFontColor.Controls.Add(Me.numCount, 1, 0)
        Me.labFontColor.Controls.Add(Me.cmbFormat, 1, 2)
        Me.labFontColor.Controls.Add(Me.chkFormatImageOrElement, 0, 6)
        Me.labFontColor.Controls.Add(Me.labArrange, 0, 1)
        Me.labFontColor.Controls.Add(Me.cmbArrange, 1, 1)
        Me.labFontColor.Controls.Add(Me.chkFrame, 0, 9)
        Me.labFontColor.Controls.Add(Me.chkPasspartout, 0, 10)
        Me.labFontColor.Controls.Add(Me.chkDateTimeOriginal, 0, 11)
        Me.labFontColor.Controls.Add(Me.chkDateWithShadow, 0, 14)
        Me.labFontColor.Controls.Add(Me.chkCopyrightText, 0, 15)
        Me.labFontColor.Controls.Add(Me.tlpOrientation, 0, 4)
        Me.labFontColor.Controls.Add(Me.labInsertion, 0, 5)
        Me.labFontColor.Controls.Add(Me.cmbImageFormat, 1, 5)
        Me.labFontColor.Controls.Add(Me.labDistance, 0, 7)
        Me.labFontColor.Controls.Add(Me.numDistance, 1, 7)
        Me.labFontColor.Controls.Add(Me.labDateFontSize, 2, 11)
        Me.labFontColor.Controls.Add(Me.numDateFontSize, 3, 11)
        Me.labFontColor.Controls.Add(Me.labCopyrightFontSize, 2, 15)
        Me.labFontColor.Controls.Add(Me.numCopyrightFontSize, 3, 15)
        Me.labFontColor.Controls.Add(Me.labDateTimeFont, 1, 12)
        Me.labFontColor.Controls.Add(Me.cmbDateFont, 2, 12)
        Me.labFontColor.Controls.Add(Me.labCopyrightFont, 1, 16)
        Me.labFontColor.Controls.Add(Me.cmbCopyrightFont, 2, 16)
        Me.labFontColor.Controls.Add(Me.labDateColor, 1, 13)
        Me.labFontColor.Controls.Add(Me.cmbDateColor, 2, 13)
        Me.labFontColor.Controls.Add(Me.labCopyrightColor, 1, 17)
        Me.labFontColor.Controls.Add(Me.cmbCopyrightColor, 2, 17)
        Me.labFontColor.Controls.Add(Me.labFormat, 0, 2)
        Me.labFontColor.Controls.Add(Me.chkPrintByEmptyElement, 0, 3)
        Me.HelpProvider.SetHelpKeyword(Me.labFontColor, resources.GetString("labFontColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFontColor, CType(resources.GetObject("labFontColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFontColor, resources.GetString("labFontColor.HelpString"))
        Me.labFontColor.Name = "labFontColor"
        Me.HelpProvider.SetShowHelp(Me.labFontColor, CType(resources.GetObject("labFontColor.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFontColor, resources.GetString("labFontColor.ToolTip"))
        '
        'labCount
        '
        resources.ApplyResources(Me.labCount, "labCount")
        Me.HelpProvider.SetHelpKeyword(Me.labCount, resources.GetString("labCount.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labCount, CType(resources.GetObject("labCount.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labCount, resources.GetString("labCount.HelpString"))
        Me.labCount.Name = "labCount"
        Me.HelpProvider.SetShowHelp(Me.labCount, CType(resources.GetObject("labCount.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCount, resources.GetString("labCount.ToolTip"))
        '
        'radOrienationPortrait
        '
        resources.ApplyResources(Me.radOrienationPortrait, "radOrienationPortrait")
        Me.labFontColor.SetColumnSpan(Me.radOrienationPortrait, 2)
        Me.HelpProvider.SetHelpKeyword(Me.radOrienationPortrait, resources.GetString("radOrienationPortrait.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radOrienationPortrait, CType(resources.GetObject("radOrienationPortrait.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.radOrienationPortrait, resources.GetString("radOrienationPortrait.HelpString"))
        Me.radOrienationPortrait.Name = "radOrienationPortrait"
        Me.HelpProvider.SetShowHelp(Me.radOrienationPortrait, CType(resources.GetObject("radOrienationPortrait.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.radOrienationPortrait, resources.GetString("radOrienationPortrait.ToolTip"))
        Me.radOrienationPortrait.UseVisualStyleBackColor = True
        '
        'numCount
        '
        resources.ApplyResources(Me.numCount, "numCount")
        Me.labFontColor.SetColumnSpan(Me.numCount, 3)
        Me.HelpProvider.SetHelpKeyword(Me.numCount, resources.GetString("numCount.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCount, CType(resources.GetObject("numCount.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numCount, resources.GetString("numCount.HelpString"))
        Me.numCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCount.Name = "numCount"
        Me.HelpProvider.SetShowHelp(Me.numCount, CType(resources.GetObject("numCount.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCount, resources.GetString("numCount.ToolTip"))
        Me.numCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cmbFormat
        '
        resources.ApplyResources(Me.cmbFormat, "cmbFormat")
        Me.labFontColor.SetColumnSpan(Me.cmbFormat, 3)
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFormat, resources.GetString("cmbFormat.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFormat, CType(resources.GetObject("cmbFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbFormat, resources.GetString("cmbFormat.HelpString"))
        Me.cmbFormat.Items.AddRange(New Object() {resources.GetString("cmbFormat.Items"), resources.GetString("cmbFormat.Items1"), resources.GetString("cmbFormat.Items2"), resources.GetString("cmbFormat.Items3"), resources.GetString("cmbFormat.Items4"), resources.GetString("cmbFormat.Items5"), resources.GetString("cmbFormat.Items6"), resources.GetString("cmbFormat.Items7"), resources.GetString("cmbFormat.Items8"), resources.GetString("cmbFormat.Items9"), resources.GetString("cmbFormat.Items10"), resources.GetString("cmbFormat.Items11"), resources.GetString("cmbFormat.Items12"), resources.GetString("cmbFormat.Items13")})
        Me.cmbFormat.Name = "cmbFormat"
        Me.HelpProvider.SetShowHelp(Me.cmbFormat, CType(resources.GetObject("cmbFormat.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbFormat, resources.GetString("cmbFormat.ToolTip"))
        '
        'chkFormatImageOrElement
        '
        resources.ApplyResources(Me.chkFormatImageOrElement, "chkFormatImageOrElement")
        Me.labFontColor.SetColumnSpan(Me.chkFormatImageOrElement, 4)
        Me.HelpProvider.SetHelpKeyword(Me.chkFormatImageOrElement, resources.GetString("chkFormatImageOrElement.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkFormatImageOrElement, CType(resources.GetObject("chkFormatImageOrElement.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkFormatImageOrElement, resources.GetString("chkFormatImageOrElement.HelpString"))
        Me.chkFormatImageOrElement.Name = "chkFormatImageOrElement"
        Me.HelpProvider.SetShowHelp(Me.chkFormatImageOrElement, CType(resources.GetObject("chkFormatImageOrElement.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkFormatImageOrElement, resources.GetString("chkFormatImageOrElement.ToolTip"))
        Me.chkFormatImageOrElement.UseVisualStyleBackColor = True
        '
        'labArrange
        '
        resources.ApplyResources(Me.labArrange, "labArrange")
        Me.HelpProvider.SetHelpKeyword(Me.labArrange, resources.GetString("labArrange.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labArrange, CType(resources.GetObject("labArrange.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labArrange, resources.GetString("labArrange.HelpString"))
        Me.labArrange.Name = "labArrange"
        Me.HelpProvider.SetShowHelp(Me.labArrange, CType(resources.GetObject("labArrange.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labArrange, resources.GetString("labArrange.ToolTip"))
        '
        'cmbArrange
        '
        resources.ApplyResources(Me.cmbArrange, "cmbArrange")
        Me.labFontColor.SetColumnSpan(Me.cmbArrange, 3)
        Me.cmbArrange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbArrange.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbArrange, resources.GetString("cmbArrange.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbArrange, CType(resources.GetObject("cmbArrange.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbArrange, resources.GetString("cmbArrange.HelpString"))
        Me.cmbArrange.Items.AddRange(New Object() {resources.GetString("cmbArrange.Items"), resources.GetString("cmbArrange.Items1"), resources.GetString("cmbArrange.Items2")})
        Me.cmbArrange.Name = "cmbArrange"
        Me.HelpProvider.SetShowHelp(Me.cmbArrange, CType(resources.GetObject("cmbArrange.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbArrange, resources.GetString("cmbArrange.ToolTip"))
        '
        'chkFrame
        '
        resources.ApplyResources(Me.chkFrame, "chkFrame")
        Me.labFontColor.SetColumnSpan(Me.chkFrame, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkFrame, resources.GetString("chkFrame.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkFrame, CType(resources.GetObject("chkFrame.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkFrame, resources.GetString("chkFrame.HelpString"))
        Me.chkFrame.Name = "chkFrame"
        Me.HelpProvider.SetShowHelp(Me.chkFrame, CType(resources.GetObject("chkFrame.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkFrame, resources.GetString("chkFrame.ToolTip"))
        Me.chkFrame.UseVisualStyleBackColor = True
        '
        'chkPasspartout
        '
        resources.ApplyResources(Me.chkPasspartout, "chkPasspartout")
        Me.labFontColor.SetColumnSpan(Me.chkPasspartout, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkPasspartout, resources.GetString("chkPasspartout.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkPasspartout, CType(resources.GetObject("chkPasspartout.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkPasspartout, resources.GetString("chkPasspartout.HelpString"))
        Me.chkPasspartout.Name = "chkPasspartout"
        Me.HelpProvider.SetShowHelp(Me.chkPasspartout, CType(resources.GetObject("chkPasspartout.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkPasspartout, resources.GetString("chkPasspartout.ToolTip"))
        Me.chkPasspartout.UseVisualStyleBackColor = True
        '
        'chkDateTimeOriginal
        '
        resources.ApplyResources(Me.chkDateTimeOriginal, "chkDateTimeOriginal")
        Me.labFontColor.SetColumnSpan(Me.chkDateTimeOriginal, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkDateTimeOriginal, resources.GetString("chkDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDateTimeOriginal, CType(resources.GetObject("chkDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkDateTimeOriginal, resources.GetString("chkDateTimeOriginal.HelpString"))
        Me.chkDateTimeOriginal.Name = "chkDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.chkDateTimeOriginal, CType(resources.GetObject("chkDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDateTimeOriginal, resources.GetString("chkDateTimeOriginal.ToolTip"))
        Me.chkDateTimeOriginal.UseVisualStyleBackColor = True
        '
        'chkDateWithShadow
        '
        resources.ApplyResources(Me.chkDateWithShadow, "chkDateWithShadow")
        Me.labFontColor.SetColumnSpan(Me.chkDateWithShadow, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkDateWithShadow, resources.GetString("chkDateWithShadow.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDateWithShadow, CType(resources.GetObject("chkDateWithShadow.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkDateWithShadow, resources.GetString("chkDateWithShadow.HelpString"))
        Me.chkDateWithShadow.Name = "chkDateWithShadow"
        Me.HelpProvider.SetShowHelp(Me.chkDateWithShadow, CType(resources.GetObject("chkDateWithShadow.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDateWithShadow, resources.GetString("chkDateWithShadow.ToolTip"))
        Me.chkDateWithShadow.UseVisualStyleBackColor = True
        '
        'chkCopyrightText
        '
        resources.ApplyResources(Me.chkCopyrightText, "chkCopyrightText")
        Me.labFontColor.SetColumnSpan(Me.chkCopyrightText, 2)
        Me.HelpProvider.SetHelpKeyword(Me.chkCopyrightText, resources.GetString("chkCopyrightText.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkCopyrightText, CType(resources.GetObject("chkCopyrightText.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkCopyrightText, resources.GetString("chkCopyrightText.HelpString"))
        Me.chkCopyrightText.Name = "chkCopyrightText"
        Me.HelpProvider.SetShowHelp(Me.chkCopyrightText, CType(resources.GetObject("chkCopyrightText.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkCopyrightText, resources.GetString("chkCopyrightText.ToolTip"))
        Me.chkCopyrightText.UseVisualStyleBackColor = True
        '
        'tlpOrientation
        '
        resources.ApplyResources(Me.tlpOrientation, "tlpOrientation")
        Me.labFontColor.SetColumnSpan(Me.tlpOrientation, 2)
        Me.tlpOrientation.Controls.Add(Me.radOrientationLandscape, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpOrientation, resources.GetString("tlpOrientation.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpOrientation, CType(resources.GetObject("tlpOrientation.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpOrientation, resources.GetString("tlpOrientation.HelpString"))
        Me.tlpOrientation.Name = "tlpOrientation"
        Me.HelpProvider.SetShowHelp(Me.tlpOrientation, CType(resources.GetObject("tlpOrientation.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpOrientation, resources.GetString("tlpOrientation.ToolTip"))
        '
        'radOrientationLandscape
        '
        resources.ApplyResources(Me.radOrientationLandscape, "radOrientationLandscape")
        Me.radOrientationLandscape.Checked = True
        Me.tlpOrientation.SetColumnSpan(Me.radOrientationLandscape, 2)
        Me.HelpProvider.SetHelpKeyword(Me.radOrientationLandscape, resources.GetString("radOrientationLandscape.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.radOrientationLandscape, CType(resources.GetObject("radOrientationLandscape.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.radOrientationLandscape, resources.GetString("radOrientationLandscape.HelpString"))
        Me.radOrientationLandscape.Name = "radOrientationLandscape"
        Me.HelpProvider.SetShowHelp(Me.radOrientationLandscape, CType(resources.GetObject("radOrientationLandscape.ShowHelp"), Boolean))
        Me.radOrientationLandscape.TabStop = True
        Me.ToolTip.SetToolTip(Me.radOrientationLandscape, resources.GetString("radOrientationLandscape.ToolTip"))
        Me.radOrientationLandscape.UseVisualStyleBackColor = True
        '
        'labInsertion
        '
        resources.ApplyResources(Me.labInsertion, "labInsertion")
        Me.HelpProvider.SetHelpKeyword(Me.labInsertion, resources.GetString("labInsertion.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labInsertion, CType(resources.GetObject("labInsertion.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labInsertion, resources.GetString("labInsertion.HelpString"))
        Me.labInsertion.Name = "labInsertion"
        Me.HelpProvider.SetShowHelp(Me.labInsertion, CType(resources.GetObject("labInsertion.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labInsertion, resources.GetString("labInsertion.ToolTip"))
        '
        'cmbImageFormat
        '
        resources.ApplyResources(Me.cmbImageFormat, "cmbImageFormat")
        Me.labFontColor.SetColumnSpan(Me.cmbImageFormat, 3)
        Me.cmbImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbImageFormat.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbImageFormat, resources.GetString("cmbImageFormat.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbImageFormat, CType(resources.GetObject("cmbImageFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbImageFormat, resources.GetString("cmbImageFormat.HelpString"))
        Me.cmbImageFormat.Name = "cmbImageFormat"
        Me.HelpProvider.SetShowHelp(Me.cmbImageFormat, CType(resources.GetObject("cmbImageFormat.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbImageFormat, resources.GetString("cmbImageFormat.ToolTip"))
        '
        'labDistance
        '
        resources.ApplyResources(Me.labDistance, "labDistance")
        Me.HelpProvider.SetHelpKeyword(Me.labDistance, resources.GetString("labDistance.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labDistance, CType(resources.GetObject("labDistance.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labDistance, resources.GetString("labDistance.HelpString"))
        Me.labDistance.Name = "labDistance"
        Me.HelpProvider.SetShowHelp(Me.labDistance, CType(resources.GetObject("labDistance.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDistance, resources.GetString("labDistance.ToolTip"))
        '
        'numDistance
        '
        resources.ApplyResources(Me.numDistance, "numDistance")
        Me.labFontColor.SetColumnSpan(Me.numDistance, 3)
        Me.numDistance.DecimalPlaces = 1
        Me.HelpProvider.SetHelpKeyword(Me.numDistance, resources.GetString("numDistance.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numDistance, CType(resources.GetObject("numDistance.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numDistance, resources.GetString("numDistance.HelpString"))
        Me.numDistance.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numDistance.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numDistance.Name = "numDistance"
        Me.HelpProvider.SetShowHelp(Me.numDistance, CType(resources.GetObject("numDistance.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numDistance, resources.GetString("numDistance.ToolTip"))
        '
        'labDateFontSize
        '
        resources.ApplyResources(Me.labDateFontSize, "labDateFontSize")
        Me.HelpProvider.SetHelpKeyword(Me.labDateFontSize, resources.GetString("labDateFontSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labDateFontSize, CType(resources.GetObject("labDateFontSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labDateFontSize, resources.GetString("labDateFontSize.HelpString"))
        Me.labDateFontSize.Name = "labDateFontSize"
        Me.HelpProvider.SetShowHelp(Me.labDateFontSize, CType(resources.GetObject("labDateFontSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDateFontSize, resources.GetString("labDateFontSize.ToolTip"))
        '
        'numDateFontSize
        '
        resources.ApplyResources(Me.numDateFontSize, "numDateFontSize")
        Me.numDateFontSize.DecimalPlaces = 1
        Me.HelpProvider.SetHelpKeyword(Me.numDateFontSize, resources.GetString("numDateFontSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numDateFontSize, CType(resources.GetObject("numDateFontSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numDateFontSize, resources.GetString("numDateFontSize.HelpString"))
        Me.numDateFontSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numDateFontSize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numDateFontSize.Name = "numDateFontSize"
        Me.HelpProvider.SetShowHelp(Me.numDateFontSize, CType(resources.GetObject("numDateFontSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numDateFontSize, resources.GetString("numDateFontSize.ToolTip"))
        Me.numDateFontSize.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'labCopyrightFontSize
        '
        resources.ApplyResources(Me.labCopyrightFontSize, "labCopyrightFontSize")
        Me.HelpProvider.SetHelpKeyword(Me.labCopyrightFontSize, resources.GetString("labCopyrightFontSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labCopyrightFontSize, CType(resources.GetObject("labCopyrightFontSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labCopyrightFontSize, resources.GetString("labCopyrightFontSize.HelpString"))
        Me.labCopyrightFontSize.Name = "labCopyrightFontSize"
        Me.HelpProvider.SetShowHelp(Me.labCopyrightFontSize, CType(resources.GetObject("labCopyrightFontSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCopyrightFontSize, resources.GetString("labCopyrightFontSize.ToolTip"))
        '
        'numCopyrightFontSize
        '
        resources.ApplyResources(Me.numCopyrightFontSize, "numCopyrightFontSize")
        Me.numCopyrightFontSize.DecimalPlaces = 1
        Me.HelpProvider.SetHelpKeyword(Me.numCopyrightFontSize, resources.GetString("numCopyrightFontSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numCopyrightFontSize, CType(resources.GetObject("numCopyrightFontSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numCopyrightFontSize, resources.GetString("numCopyrightFontSize.HelpString"))
        Me.numCopyrightFontSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCopyrightFontSize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numCopyrightFontSize.Name = "numCopyrightFontSize"
        Me.HelpProvider.SetShowHelp(Me.numCopyrightFontSize, CType(resources.GetObject("numCopyrightFontSize.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numCopyrightFontSize, resources.GetString("numCopyrightFontSize.ToolTip"))
        Me.numCopyrightFontSize.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'labDateTimeFont
        '
        resources.ApplyResources(Me.labDateTimeFont, "labDateTimeFont")
        Me.HelpProvider.SetHelpKeyword(Me.labDateTimeFont, resources.GetString("labDateTimeFont.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labDateTimeFont, CType(resources.GetObject("labDateTimeFont.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labDateTimeFont, resources.GetString("labDateTimeFont.HelpString"))
        Me.labDateTimeFont.Name = "labDateTimeFont"
        Me.HelpProvider.SetShowHelp(Me.labDateTimeFont, CType(resources.GetObject("labDateTimeFont.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDateTimeFont, resources.GetString("labDateTimeFont.ToolTip"))
        '
        'cmbDateFont
        '
        resources.ApplyResources(Me.cmbDateFont, "cmbDateFont")
        Me.cmbDateFont.BackColor = System.Drawing.SystemColors.Control
        Me.labFontColor.SetColumnSpan(Me.cmbDateFont, 2)
        Me.cmbDateFont.DisplayMember = resources.GetString("cmbDateFont.DisplayMember")
        Me.cmbDateFont.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbDateFont.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbDateFont, resources.GetString("cmbDateFont.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbDateFont, CType(resources.GetObject("cmbDateFont.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbDateFont, resources.GetString("cmbDateFont.HelpString"))
        Me.cmbDateFont.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbDateFont.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbDateFont.Name = "cmbDateFont"
        Me.cmbDateFont.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbDateFont, CType(resources.GetObject("cmbDateFont.ShowHelp"), Boolean))
        Me.cmbDateFont.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbDateFont, resources.GetString("cmbDateFont.ToolTip"))
        '
        'labCopyrightFont
        '
        resources.ApplyResources(Me.labCopyrightFont, "labCopyrightFont")
        Me.HelpProvider.SetHelpKeyword(Me.labCopyrightFont, resources.GetString("labCopyrightFont.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labCopyrightFont, CType(resources.GetObject("labCopyrightFont.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labCopyrightFont, resources.GetString("labCopyrightFont.HelpString"))
        Me.labCopyrightFont.Name = "labCopyrightFont"
        Me.HelpProvider.SetShowHelp(Me.labCopyrightFont, CType(resources.GetObject("labCopyrightFont.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCopyrightFont, resources.GetString("labCopyrightFont.ToolTip"))
        '
        'cmbCopyrightFont
        '
        resources.ApplyResources(Me.cmbCopyrightFont, "cmbCopyrightFont")
        Me.cmbCopyrightFont.BackColor = System.Drawing.SystemColors.Control
        Me.labFontColor.SetColumnSpan(Me.cmbCopyrightFont, 2)
        Me.cmbCopyrightFont.DisplayMember = resources.GetString("cmbCopyrightFont.DisplayMember")
        Me.cmbCopyrightFont.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbCopyrightFont.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbCopyrightFont, resources.GetString("cmbCopyrightFont.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbCopyrightFont, CType(resources.GetObject("cmbCopyrightFont.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbCopyrightFont, resources.GetString("cmbCopyrightFont.HelpString"))
        Me.cmbCopyrightFont.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbCopyrightFont.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbCopyrightFont.Name = "cmbCopyrightFont"
        Me.cmbCopyrightFont.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbCopyrightFont, CType(resources.GetObject("cmbCopyrightFont.ShowHelp"), Boolean))
        Me.cmbCopyrightFont.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbCopyrightFont, resources.GetString("cmbCopyrightFont.ToolTip"))
        '
        'labDateColor
        '
        resources.ApplyResources(Me.labDateColor, "labDateColor")
        Me.HelpProvider.SetHelpKeyword(Me.labDateColor, resources.GetString("labDateColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labDateColor, CType(resources.GetObject("labDateColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labDateColor, resources.GetString("labDateColor.HelpString"))
        Me.labDateColor.Name = "labDateColor"
        Me.HelpProvider.SetShowHelp(Me.labDateColor, CType(resources.GetObject("labDateColor.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labDateColor, resources.GetString("labDateColor.ToolTip"))
        '
        'cmbDateColor
        '
        resources.ApplyResources(Me.cmbDateColor, "cmbDateColor")
        Me.cmbDateColor.BackColor = System.Drawing.SystemColors.Control
        Me.labFontColor.SetColumnSpan(Me.cmbDateColor, 2)
        Me.cmbDateColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbDateColor.DefaultColor = System.Drawing.Color.White
        Me.cmbDateColor.DisplayMember = resources.GetString("cmbDateColor.DisplayMember")
        Me.cmbDateColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbDateColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbDateColor, resources.GetString("cmbDateColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbDateColor, CType(resources.GetObject("cmbDateColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbDateColor, resources.GetString("cmbDateColor.HelpString"))
        Me.cmbDateColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbDateColor.ImagePlaceWidth = 25
        Me.cmbDateColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbDateColor.Name = "cmbDateColor"
        Me.cmbDateColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbDateColor, CType(resources.GetObject("cmbDateColor.ShowHelp"), Boolean))
        Me.cmbDateColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbDateColor, resources.GetString("cmbDateColor.ToolTip"))
        Me.cmbDateColor.ViewboxAsBar = False
        '
        'labCopyrightColor
        '
        resources.ApplyResources(Me.labCopyrightColor, "labCopyrightColor")
        Me.HelpProvider.SetHelpKeyword(Me.labCopyrightColor, resources.GetString("labCopyrightColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labCopyrightColor, CType(resources.GetObject("labCopyrightColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labCopyrightColor, resources.GetString("labCopyrightColor.HelpString"))
        Me.labCopyrightColor.Name = "labCopyrightColor"
        Me.HelpProvider.SetShowHelp(Me.labCopyrightColor, CType(resources.GetObject("labCopyrightColor.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labCopyrightColor, resources.GetString("labCopyrightColor.ToolTip"))
        '
        'cmbCopyrightColor
        '
        resources.ApplyResources(Me.cmbCopyrightColor, "cmbCopyrightColor")
        Me.cmbCopyrightColor.BackColor = System.Drawing.SystemColors.Control
        Me.labFontColor.SetColumnSpan(Me.cmbCopyrightColor, 2)
        Me.cmbCopyrightColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbCopyrightColor.DefaultColor = System.Drawing.Color.White
        Me.cmbCopyrightColor.DisplayMember = resources.GetString("cmbCopyrightColor.DisplayMember")
        Me.cmbCopyrightColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbCopyrightColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbCopyrightColor, resources.GetString("cmbCopyrightColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbCopyrightColor, CType(resources.GetObject("cmbCopyrightColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbCopyrightColor, resources.GetString("cmbCopyrightColor.HelpString"))
        Me.cmbCopyrightColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbCopyrightColor.ImagePlaceWidth = 25
        Me.cmbCopyrightColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbCopyrightColor.Name = "cmbCopyrightColor"
        Me.cmbCopyrightColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbCopyrightColor, CType(resources.GetObject("cmbCopyrightColor.ShowHelp"), Boolean))
        Me.cmbCopyrightColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbCopyrightColor, resources.GetString("cmbCopyrightColor.ToolTip"))
        Me.cmbCopyrightColor.ViewboxAsBar = False
        '
        'labFormat
        '
        resources.ApplyResources(Me.labFormat, "labFormat")
        Me.HelpProvider.SetHelpKeyword(Me.labFormat, resources.GetString("labFormat.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFormat, CType(resources.GetObject("labFormat.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFormat, resources.GetString("labFormat.HelpString"))
        Me.labFormat.Name = "labFormat"
        Me.HelpProvider.SetShowHelp(Me.labFormat, CType(resources.GetObject("labFormat.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFormat, resources.GetString("labFormat.ToolTip"))
        '
        'chkPrintByEmptyElement
        '
        resources.ApplyResources(Me.chkPrintByEmptyElement, "chkPrintByEmptyElement")
        Me.labFontColor.SetColumnSpan(Me.chkPrintByEmptyElement, 4)
        Me.HelpProvider.SetHelpKeyword(Me.chkPrintByEmptyElement, resources.GetString("chkPrintByEmptyElement.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkPrintByEmptyElement, CType(resources.GetObject("chkPrintByEmptyElement.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkPrintByEmptyElement, resources.GetString("chkPrintByEmptyElement.HelpString"))
        Me.chkPrintByEmptyElement.Name = "chkPrintByEmptyElement"
        Me.HelpProvider.SetShowHelp(Me.chkPrintByEmptyElement, CType(resources.GetObject("chkPrintByEmptyElement.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkPrintByEmptyElement, resources.GetString("chkPrintByEmptyElement.ToolTip"))
        Me.chkPrintByEmptyElement.UseVisualStyleBackColor = True
        '
        'tabFrame
        '
        resources.ApplyResources(Me.tabFrame, "tabFrame")
        Me.tabFrame.BackColor = System.Drawing.SystemColors.Control
        Me.tabFrame.Controls.Add(Me.tlpFrame)
        Me.HelpProvider.SetHelpKeyword(Me.tabFrame, resources.GetString("tabFrame.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tabFrame, CType(resources.GetObject("tabFrame.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tabFrame, resources.GetString("tabFrame.HelpString"))
        Me.tabFrame.Name = "tabFrame"
        Me.HelpProvider.SetShowHelp(Me.tabFrame, CType(resources.GetObject("tabFrame.ShowHelp"), Boolean))
        Me.tabFrame.TabColor = System.Drawing.Color.Maroon
        Me.tabFrame.TabColorSelected = System.Drawing.Color.Maroon
        Me.tabFrame.TabFont = New System.Drawing.Font(resources.GetString("tabFrame.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabFrame.TabForeColor = System.Drawing.Color.White
        Me.tabFrame.TabForeColorSelected = System.Drawing.Color.White
        Me.tabFrame.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabFrame.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.tabFrame, resources.GetString("tabFrame.ToolTip"))
        '
        'tlpFrame
        '
        resources.ApplyResources(Me.tlpFrame, "tlpFrame")
        Me.tlpFrame.Controls.Add(Me.labColor, 0, 0)
        Me.tlpFrame.Controls.Add(Me.cmbFrameColor, 1, 0)
        Me.tlpFrame.Controls.Add(Me.labFrameType, 0, 2)
        Me.tlpFrame.Controls.Add(Me.cmbFrameType, 1, 2)
        Me.tlpFrame.Controls.Add(Me.labFrameWidth, 0, 1)
        Me.tlpFrame.Controls.Add(Me.numFrameWidth, 1, 1)
        Me.tlpFrame.Controls.Add(Me.labPassepartoutcolor, 0, 6)
        Me.tlpFrame.Controls.Add(Me.cmbPassepartoutColor, 1, 6)
        Me.tlpFrame.Controls.Add(Me.labPassepartoutWidth, 0, 5)
        Me.tlpFrame.Controls.Add(Me.numPassepartoutWidth, 1, 5)
        Me.tlpFrame.Controls.Add(Me.labFrameSubType, 0, 3)
        Me.tlpFrame.Controls.Add(Me.cmbFrameSubType, 1, 3)
        Me.HelpProvider.SetHelpKeyword(Me.tlpFrame, resources.GetString("tlpFrame.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpFrame, CType(resources.GetObject("tlpFrame.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpFrame, resources.GetString("tlpFrame.HelpString"))
        Me.tlpFrame.Name = "tlpFrame"
        Me.HelpProvider.SetShowHelp(Me.tlpFrame, CType(resources.GetObject("tlpFrame.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpFrame, resources.GetString("tlpFrame.ToolTip"))
        '
        'labColor
        '
        resources.ApplyResources(Me.labColor, "labColor")
        Me.HelpProvider.SetHelpKeyword(Me.labColor, resources.GetString("labColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labColor, CType(resources.GetObject("labColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labColor, resources.GetString("labColor.HelpString"))
        Me.labColor.Name = "labColor"
        Me.HelpProvider.SetShowHelp(Me.labColor, CType(resources.GetObject("labColor.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labColor, resources.GetString("labColor.ToolTip"))
        '
        'cmbFrameColor
        '
        resources.ApplyResources(Me.cmbFrameColor, "cmbFrameColor")
        Me.cmbFrameColor.BackColor = System.Drawing.SystemColors.Control
        Me.cmbFrameColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbFrameColor.DefaultColor = System.Drawing.Color.DodgerBlue
        Me.cmbFrameColor.DisplayMember = resources.GetString("cmbFrameColor.DisplayMember")
        Me.cmbFrameColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbFrameColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFrameColor, resources.GetString("cmbFrameColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFrameColor, CType(resources.GetObject("cmbFrameColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbFrameColor, resources.GetString("cmbFrameColor.HelpString"))
        Me.cmbFrameColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbFrameColor.ImagePlaceWidth = 25
        Me.cmbFrameColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbFrameColor.Name = "cmbFrameColor"
        Me.cmbFrameColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbFrameColor, CType(resources.GetObject("cmbFrameColor.ShowHelp"), Boolean))
        Me.cmbFrameColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbFrameColor, resources.GetString("cmbFrameColor.ToolTip"))
        Me.cmbFrameColor.ViewboxAsBar = False
        '
        'labFrameType
        '
        resources.ApplyResources(Me.labFrameType, "labFrameType")
        Me.HelpProvider.SetHelpKeyword(Me.labFrameType, resources.GetString("labFrameType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFrameType, CType(resources.GetObject("labFrameType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFrameType, resources.GetString("labFrameType.HelpString"))
        Me.labFrameType.Name = "labFrameType"
        Me.HelpProvider.SetShowHelp(Me.labFrameType, CType(resources.GetObject("labFrameType.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFrameType, resources.GetString("labFrameType.ToolTip"))
        '
        'cmbFrameType
        '
        resources.ApplyResources(Me.cmbFrameType, "cmbFrameType")
        Me.cmbFrameType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrameType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFrameType, resources.GetString("cmbFrameType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFrameType, CType(resources.GetObject("cmbFrameType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbFrameType, resources.GetString("cmbFrameType.HelpString"))
        Me.cmbFrameType.Name = "cmbFrameType"
        Me.HelpProvider.SetShowHelp(Me.cmbFrameType, CType(resources.GetObject("cmbFrameType.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbFrameType, resources.GetString("cmbFrameType.ToolTip"))
        '
        'labFrameWidth
        '
        resources.ApplyResources(Me.labFrameWidth, "labFrameWidth")
        Me.HelpProvider.SetHelpKeyword(Me.labFrameWidth, resources.GetString("labFrameWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFrameWidth, CType(resources.GetObject("labFrameWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFrameWidth, resources.GetString("labFrameWidth.HelpString"))
        Me.labFrameWidth.Name = "labFrameWidth"
        Me.HelpProvider.SetShowHelp(Me.labFrameWidth, CType(resources.GetObject("labFrameWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFrameWidth, resources.GetString("labFrameWidth.ToolTip"))
        '
        'numFrameWidth
        '
        resources.ApplyResources(Me.numFrameWidth, "numFrameWidth")
        Me.numFrameWidth.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numFrameWidth, resources.GetString("numFrameWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numFrameWidth, CType(resources.GetObject("numFrameWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numFrameWidth, resources.GetString("numFrameWidth.HelpString"))
        Me.numFrameWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numFrameWidth.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numFrameWidth.Name = "numFrameWidth"
        Me.HelpProvider.SetShowHelp(Me.numFrameWidth, CType(resources.GetObject("numFrameWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numFrameWidth, resources.GetString("numFrameWidth.ToolTip"))
        '
        'labPassepartoutcolor
        '
        resources.ApplyResources(Me.labPassepartoutcolor, "labPassepartoutcolor")
        Me.HelpProvider.SetHelpKeyword(Me.labPassepartoutcolor, resources.GetString("labPassepartoutcolor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labPassepartoutcolor, CType(resources.GetObject("labPassepartoutcolor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labPassepartoutcolor, resources.GetString("labPassepartoutcolor.HelpString"))
        Me.labPassepartoutcolor.Name = "labPassepartoutcolor"
        Me.HelpProvider.SetShowHelp(Me.labPassepartoutcolor, CType(resources.GetObject("labPassepartoutcolor.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labPassepartoutcolor, resources.GetString("labPassepartoutcolor.ToolTip"))
        '
        'cmbPassepartoutColor
        '
        resources.ApplyResources(Me.cmbPassepartoutColor, "cmbPassepartoutColor")
        Me.cmbPassepartoutColor.BackColor = System.Drawing.SystemColors.Control
        Me.cmbPassepartoutColor.CurrentColor = System.Drawing.Color.Empty
        Me.cmbPassepartoutColor.DefaultColor = System.Drawing.Color.LightSkyBlue
        Me.cmbPassepartoutColor.DisplayMember = resources.GetString("cmbPassepartoutColor.DisplayMember")
        Me.cmbPassepartoutColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cmbPassepartoutColor.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbPassepartoutColor, resources.GetString("cmbPassepartoutColor.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbPassepartoutColor, CType(resources.GetObject("cmbPassepartoutColor.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbPassepartoutColor, resources.GetString("cmbPassepartoutColor.HelpString"))
        Me.cmbPassepartoutColor.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.cmbPassepartoutColor.ImagePlaceWidth = 25
        Me.cmbPassepartoutColor.ImageSize = New System.Drawing.Size(0, 0)
        Me.cmbPassepartoutColor.Name = "cmbPassepartoutColor"
        Me.cmbPassepartoutColor.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.cmbPassepartoutColor, CType(resources.GetObject("cmbPassepartoutColor.ShowHelp"), Boolean))
        Me.cmbPassepartoutColor.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.ToolTip.SetToolTip(Me.cmbPassepartoutColor, resources.GetString("cmbPassepartoutColor.ToolTip"))
        Me.cmbPassepartoutColor.ViewboxAsBar = False
        '
        'labPassepartoutWidth
        '
        resources.ApplyResources(Me.labPassepartoutWidth, "labPassepartoutWidth")
        Me.HelpProvider.SetHelpKeyword(Me.labPassepartoutWidth, resources.GetString("labPassepartoutWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labPassepartoutWidth, CType(resources.GetObject("labPassepartoutWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labPassepartoutWidth, resources.GetString("labPassepartoutWidth.HelpString"))
        Me.labPassepartoutWidth.Name = "labPassepartoutWidth"
        Me.HelpProvider.SetShowHelp(Me.labPassepartoutWidth, CType(resources.GetObject("labPassepartoutWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labPassepartoutWidth, resources.GetString("labPassepartoutWidth.ToolTip"))
        '
        'numPassepartoutWidth
        '
        resources.ApplyResources(Me.numPassepartoutWidth, "numPassepartoutWidth")
        Me.numPassepartoutWidth.DecimalPlaces = 2
        Me.HelpProvider.SetHelpKeyword(Me.numPassepartoutWidth, resources.GetString("numPassepartoutWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numPassepartoutWidth, CType(resources.GetObject("numPassepartoutWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.numPassepartoutWidth, resources.GetString("numPassepartoutWidth.HelpString"))
        Me.numPassepartoutWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numPassepartoutWidth.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numPassepartoutWidth.Name = "numPassepartoutWidth"
        Me.HelpProvider.SetShowHelp(Me.numPassepartoutWidth, CType(resources.GetObject("numPassepartoutWidth.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.numPassepartoutWidth, resources.GetString("numPassepartoutWidth.ToolTip"))
        '
        'labFrameSubType
        '
        resources.ApplyResources(Me.labFrameSubType, "labFrameSubType")
        Me.HelpProvider.SetHelpKeyword(Me.labFrameSubType, resources.GetString("labFrameSubType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFrameSubType, CType(resources.GetObject("labFrameSubType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFrameSubType, resources.GetString("labFrameSubType.HelpString"))
        Me.labFrameSubType.Name = "labFrameSubType"
        Me.HelpProvider.SetShowHelp(Me.labFrameSubType, CType(resources.GetObject("labFrameSubType.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFrameSubType, resources.GetString("labFrameSubType.ToolTip"))
        '
        'cmbFrameSubType
        '
        resources.ApplyResources(Me.cmbFrameSubType, "cmbFrameSubType")
        Me.cmbFrameSubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrameSubType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbFrameSubType, resources.GetString("cmbFrameSubType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbFrameSubType, CType(resources.GetObject("cmbFrameSubType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbFrameSubType, resources.GetString("cmbFrameSubType.HelpString"))
        Me.cmbFrameSubType.Name = "cmbFrameSubType"
        Me.HelpProvider.SetShowHelp(Me.cmbFrameSubType, CType(resources.GetObject("cmbFrameSubType.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbFrameSubType, resources.GetString("cmbFrameSubType.ToolTip"))
        '
        'labUnit
        '
        resources.ApplyResources(Me.labUnit, "labUnit")
        Me.HelpProvider.SetHelpKeyword(Me.labUnit, resources.GetString("labUnit.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labUnit, CType(resources.GetObject("labUnit.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labUnit, resources.GetString("labUnit.HelpString"))
        Me.labUnit.Name = "labUnit"
        Me.HelpProvider.SetShowHelp(Me.labUnit, CType(resources.GetObject("labUnit.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labUnit, resources.GetString("labUnit.ToolTip"))
        '
        'cmbUnit
        '
        resources.ApplyResources(Me.cmbUnit, "cmbUnit")
        Me.cmbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnit.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbUnit, resources.GetString("cmbUnit.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbUnit, CType(resources.GetObject("cmbUnit.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.cmbUnit, resources.GetString("cmbUnit.HelpString"))
        Me.cmbUnit.Items.AddRange(New Object() {resources.GetString("cmbUnit.Items"), resources.GetString("cmbUnit.Items1"), resources.GetString("cmbUnit.Items2"), resources.GetString("cmbUnit.Items3")})
        Me.cmbUnit.Name = "cmbUnit"
        Me.HelpProvider.SetShowHelp(Me.cmbUnit, CType(resources.GetObject("cmbUnit.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbUnit, resources.GetString("cmbUnit.ToolTip"))
        '
        'dlgFigureHelper
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFigureHelper"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tabControl.ResumeLayout(False)
        Me.tabPicture.ResumeLayout(False)
        Me.labFontColor.ResumeLayout(False)
        Me.labFontColor.PerformLayout()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpOrientation.ResumeLayout(False)
        Me.tlpOrientation.PerformLayout()
        CType(Me.numDistance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDateFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCopyrightFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFrame.ResumeLayout(False)
        Me.tlpFrame.ResumeLayout(False)
        Me.tlpFrame.PerformLayout()
        CType(Me.numFrameWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPassepartoutWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
