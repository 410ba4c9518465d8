Partial Class dlgMWGRegion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgMWGRegion))
        Me.btnReset = New ColorButton()
        Me.btnCancel = New ColorButton()
        Me.tlpMWG = New System.Windows.Forms.TableLayoutPanel()
        Me.txtBarCodeValue = New WPTextBox()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.txtDescription = New WPTextBox()
        Me.txtTitle = New WPTextBox()
        Me.txtName = New WPTextBox()
        Me.tlpNavigation = New System.Windows.Forms.TableLayoutPanel()
        Me.btnPrev = New ColorButton()
        Me.btnNext = New ColorButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tlpCoord = New System.Windows.Forms.TableLayoutPanel()
        Me.labX = New System.Windows.Forms.Label()
        Me.numX = New System.Windows.Forms.NumericUpDown()
        Me.labY = New System.Windows.Forms.Label()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        Me.labWidth = New System.Windows.Forms.Label()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.labHeight = New System.Windows.Forms.Label()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.labOrigin = New System.Windows.Forms.Label()
        Me.tlbOrigin = New System.Windows.Forms.TableLayoutPanel()
        Me.radOL = New System.Windows.Forms.RadioButton()
        Me.radOM = New System.Windows.Forms.RadioButton()
        Me.radOR = New System.Windows.Forms.RadioButton()
        Me.RadML = New System.Windows.Forms.RadioButton()
        Me.radMM = New System.Windows.Forms.RadioButton()
        Me.radMR = New System.Windows.Forms.RadioButton()
        Me.radUL = New System.Windows.Forms.RadioButton()
        Me.radUM = New System.Windows.Forms.RadioButton()
        Me.radUR = New System.Windows.Forms.RadioButton()
        Me.TabControl = New AlleTro()
        Me.tabMWG = New WPTabPage()
        Me.tabCoordinate = New WPTabPage()
        Me.tabAF = New WPTabPage()
        Me.tlpAF = New System.Windows.Forms.TableLayoutPanel()
        Me.chkAFActive = New System.Windows.Forms.CheckBox()
        Me.chkAFFieldLock = New System.Windows.Forms.CheckBox()
        Me.btnAFFieldAdd = New ColorButton()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tlpMWG.SuspendLayout()
        Me.tlpNavigation.SuspendLayout()
        Me.tlpCoord.SuspendLayout()
        CType(Me.numX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlbOrigin.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tabMWG.SuspendLayout()
        Me.tabCoordinate.SuspendLayout()
        Me.tabAF.SuspendLayout()
        Me.tlpAF.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnReset
        '
        resources.ApplyResources(Me.btnReset, "btnReset")
        Me.btnReset.BackColor = System.Drawing.Color.Yellow
        Me.btnReset.ForeColor = System.Drawing.Color.Black
        Me.HelpProvider.SetHelpKeyword(Me.btnReset, resources.GetString("btnReset.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnReset, CType(resources.GetObject("btnReset.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnReset.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnReset.Name = "btnReset"
        Me.btnReset.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnReset, CType(resources.GetObject("btnReset.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnReset, resources.GetString("btnReset.ToolTip"))
        Me.btnReset.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReset.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnCancel, resources.GetString("btnCancel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnCancel, CType(resources.GetObject("btnCancel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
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
        'tlpMWG
        '
        resources.ApplyResources(Me.tlpMWG, "tlpMWG")
        Me.tlpMWG.ColumnCount = 1
        Me.tlpMWG.RowCount = 7
        Me.tlpMWG.Controls.Add(Me.txtBarCodeValue, 0, 2)
        Me.tlpMWG.Controls.Add(Me.cmbType, 0, 3)
        Me.tlpMWG.Controls.Add(Me.txtDescription, 0, 4)
        Me.tlpMWG.Controls.Add(Me.btnReset, 0, 6)
        Me.tlpMWG.Controls.Add(Me.txtTitle, 0, 1)
        Me.tlpMWG.Controls.Add(Me.txtName, 0, 0)
        Me.HelpProvider.SetHelpKeyword(Me.tlpMWG, resources.GetString("tlpMWG.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpMWG, CType(resources.GetObject("tlpMWG.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tlpMWG.Name = "tlpMWG"
        Me.HelpProvider.SetShowHelp(Me.tlpMWG, CType(resources.GetObject("tlpMWG.ShowHelp"), Boolean))
        '
        'txtBarCodeValue
        '
        resources.ApplyResources(Me.txtBarCodeValue, "txtBarCodeValue")
        Me.txtBarCodeValue.Dirty = True
        Me.txtBarCodeValue.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtBarCodeValue, resources.GetString("txtBarCodeValue.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtBarCodeValue, CType(resources.GetObject("txtBarCodeValue.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtBarCodeValue.Name = "txtBarCodeValue"
        Me.HelpProvider.SetShowHelp(Me.txtBarCodeValue, CType(resources.GetObject("txtBarCodeValue.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtBarCodeValue, resources.GetString("txtBarCodeValue.ToolTip"))
        Me.txtBarCodeValue.UseNoteText = True
        '
        'cmbType
        '
        resources.ApplyResources(Me.cmbType, "cmbType")
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FormattingEnabled = True
        Me.HelpProvider.SetHelpKeyword(Me.cmbType, resources.GetString("cmbType.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.cmbType, CType(resources.GetObject("cmbType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.cmbType.Items.AddRange(New Object() {resources.GetString("cmbType.Items"), resources.GetString("cmbType.Items1"), resources.GetString("cmbType.Items2"), resources.GetString("cmbType.Items3"), resources.GetString("cmbType.Items4")})
        Me.cmbType.Name = "cmbType"
        Me.HelpProvider.SetShowHelp(Me.cmbType, CType(resources.GetObject("cmbType.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.cmbType, resources.GetString("cmbType.ToolTip"))
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.AcceptsTab = True
        resources.ApplyResources(Me.txtDescription, "txtDescription")
        Me.txtDescription.Dirty = True
        Me.txtDescription.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtDescription, resources.GetString("txtDescription.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtDescription, CType(resources.GetObject("txtDescription.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtDescription.Name = "txtDescription"
        Me.HelpProvider.SetShowHelp(Me.txtDescription, CType(resources.GetObject("txtDescription.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtDescription, resources.GetString("txtDescription.ToolTip"))
        Me.txtDescription.UseNoteText = True
        '
        'txtTitle
        '
        resources.ApplyResources(Me.txtTitle, "txtTitle")
        Me.txtTitle.Dirty = True
        Me.txtTitle.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtTitle, resources.GetString("txtTitle.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtTitle, CType(resources.GetObject("txtTitle.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtTitle.Name = "txtTitle"
        Me.HelpProvider.SetShowHelp(Me.txtTitle, CType(resources.GetObject("txtTitle.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtTitle, resources.GetString("txtTitle.ToolTip"))
        Me.txtTitle.UseNoteText = True
        '
        'txtName
        '
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Dirty = True
        Me.txtName.ForeColor = System.Drawing.Color.Red
        Me.HelpProvider.SetHelpKeyword(Me.txtName, resources.GetString("txtName.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.txtName, CType(resources.GetObject("txtName.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.txtName.Name = "txtName"
        Me.HelpProvider.SetShowHelp(Me.txtName, CType(resources.GetObject("txtName.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.txtName, resources.GetString("txtName.ToolTip"))
        Me.txtName.UseNoteText = True
        '
        'tlpNavigation
        '
        resources.ApplyResources(Me.tlpNavigation, "tlpNavigation")
        Me.tlpNavigation.ColumnCount = 2 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlpNavigation.RowCount = 1
        Me.tlpNavigation.Controls.Add(Me.btnPrev, 0, 0)
        Me.tlpNavigation.Controls.Add(Me.btnNext, 1, 0)
        Me.tlpNavigation.Name = "tlpNavigation"
        Me.HelpProvider.SetShowHelp(Me.tlpNavigation, CType(resources.GetObject("tlpNavigation.ShowHelp"), Boolean))
        '
        'btnPrev
        '
        resources.ApplyResources(Me.btnPrev, "btnPrev")
        Me.btnPrev.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnPrev, resources.GetString("btnPrev.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnPrev, CType(resources.GetObject("btnPrev.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnPrev.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPrev.Image = Global.My.Resources.Resources.Back
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnPrev, CType(resources.GetObject("btnPrev.ShowHelp"), Boolean))
        Me.btnPrev.Text3D = ColorButton.Text3DDirection.None
        Me.ToolTip.SetToolTip(Me.btnPrev, resources.GetString("btnPrev.ToolTip"))
        Me.btnPrev.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPrev.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPrev.UseVisualStyleBackColor = False
        '
        'btnNext
        '
        resources.ApplyResources(Me.btnNext, "btnNext")
        Me.btnNext.BackColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnNext, resources.GetString("btnNext.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnNext, CType(resources.GetObject("btnNext.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.btnNext.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnNext.Image = Global.My.Resources.Resources.Forward
        Me.btnNext.Name = "btnNext"
        Me.btnNext.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnNext, CType(resources.GetObject("btnNext.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnNext, resources.GetString("btnNext.ToolTip"))
        Me.btnNext.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnNext.UserResize = New System.Drawing.Size(0, 0)
        Me.btnNext.UseVisualStyleBackColor = False
        '
        'tlpCoord
        '
        resources.ApplyResources(Me.tlpCoord, "tlpCoord")
        Me.tlpCoord.ColumnCount = 2
        Me.tlpCoord.RowCount = 5
        Me.tlpCoord.Controls.Add(Me.labX, 0, 0)
        Me.tlpCoord.Controls.Add(Me.numX, 1, 0)
        Me.tlpCoord.Controls.Add(Me.labY, 0, 1)
        Me.tlpCoord.Controls.Add(Me.numY, 1, 1)
        Me.tlpCoord.Controls.Add(Me.labWidth, 0, 2)
        Me.tlpCoord.Controls.Add(Me.numWidth, 1, 2)
        Me.tlpCoord.Controls.Add(Me.labHeight, 0, 3)
        Me.tlpCoord.Controls.Add(Me.numHeight, 1, 3)
        Me.tlpCoord.Controls.Add(Me.labOrigin, 0, 4)
        Me.tlpCoord.Controls.Add(Me.tlbOrigin, 1, 4)
        Me.HelpProvider.SetHelpKeyword(Me.tlpCoord, resources.GetString("tlpCoord.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpCoord, CType(resources.GetObject("tlpCoord.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tlpCoord.Name = "tlpCoord"
        Me.HelpProvider.SetShowHelp(Me.tlpCoord, CType(resources.GetObject("tlpCoord.ShowHelp"), Boolean))
        '
        'labX
        '
        resources.ApplyResources(Me.labX, "labX")
        Me.labX.Name = "labX"
        Me.HelpProvider.SetShowHelp(Me.labX, CType(resources.GetObject("labX.ShowHelp"), Boolean))
        '
        'numX
        '
        resources.ApplyResources(Me.numX, "numX")
        Me.numX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider.SetHelpKeyword(Me.numX, resources.GetString("numX.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numX, CType(resources.GetObject("numX.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numX.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numX.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.numX.Name = "numX"
        Me.HelpProvider.SetShowHelp(Me.numX, CType(resources.GetObject("numX.ShowHelp"), Boolean))
        '
        'labY
        '
        resources.ApplyResources(Me.labY, "labY")
        Me.labY.Name = "labY"
        Me.HelpProvider.SetShowHelp(Me.labY, CType(resources.GetObject("labY.ShowHelp"), Boolean))
        '
        'numY
        '
        resources.ApplyResources(Me.numY, "numY")
        Me.numY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider.SetHelpKeyword(Me.numY, resources.GetString("numY.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numY, CType(resources.GetObject("numY.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numY.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numY.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.numY.Name = "numY"
        Me.HelpProvider.SetShowHelp(Me.numY, CType(resources.GetObject("numY.ShowHelp"), Boolean))
        '
        'labWidth
        '
        resources.ApplyResources(Me.labWidth, "labWidth")
        Me.labWidth.Name = "labWidth"
        Me.HelpProvider.SetShowHelp(Me.labWidth, CType(resources.GetObject("labWidth.ShowHelp"), Boolean))
        '
        'numWidth
        '
        resources.ApplyResources(Me.numWidth, "numWidth")
        Me.numWidth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider.SetHelpKeyword(Me.numWidth, resources.GetString("numWidth.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numWidth, CType(resources.GetObject("numWidth.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numWidth.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numWidth.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.numWidth.Name = "numWidth"
        Me.HelpProvider.SetShowHelp(Me.numWidth, CType(resources.GetObject("numWidth.ShowHelp"), Boolean))
        '
        'labHeight
        '
        resources.ApplyResources(Me.labHeight, "labHeight")
        Me.labHeight.Name = "labHeight"
        Me.HelpProvider.SetShowHelp(Me.labHeight, CType(resources.GetObject("labHeight.ShowHelp"), Boolean))
        '
        'numHeight
        '
        resources.ApplyResources(Me.numHeight, "numHeight")
        Me.numHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HelpProvider.SetHelpKeyword(Me.numHeight, resources.GetString("numHeight.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.numHeight, CType(resources.GetObject("numHeight.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.numHeight.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.numHeight.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.numHeight.Name = "numHeight"
        Me.HelpProvider.SetShowHelp(Me.numHeight, CType(resources.GetObject("numHeight.ShowHelp"), Boolean))
        '
        'labOrigin
        '
        resources.ApplyResources(Me.labOrigin, "labOrigin")
        Me.labOrigin.Name = "labOrigin"
        Me.HelpProvider.SetShowHelp(Me.labOrigin, CType(resources.GetObject("labOrigin.ShowHelp"), Boolean))
        '
        'tlbOrigin
        '
        resources.ApplyResources(Me.tlbOrigin, "tlbOrigin")
        Me.tlbOrigin.ColumnCount = 3 ' the table's layout (LayoutSettings) stands in no resource
        Me.tlbOrigin.RowCount = 3
        Me.tlbOrigin.Controls.Add(Me.radOL, 0, 0)
        Me.tlbOrigin.Controls.Add(Me.radOM, 1, 0)
        Me.tlbOrigin.Controls.Add(Me.radOR, 2, 0)
        Me.tlbOrigin.Controls.Add(Me.RadML, 0, 1)
        Me.tlbOrigin.Controls.Add(Me.radMM, 1, 1)
        Me.tlbOrigin.Controls.Add(Me.radMR, 2, 1)
        Me.tlbOrigin.Controls.Add(Me.radUL, 0, 2)
        Me.tlbOrigin.Controls.Add(Me.radUM, 1, 2)
        Me.tlbOrigin.Controls.Add(Me.radUR, 2, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tlbOrigin, resources.GetString("tlbOrigin.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlbOrigin, CType(resources.GetObject("tlbOrigin.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tlbOrigin.Name = "tlbOrigin"
        Me.HelpProvider.SetShowHelp(Me.tlbOrigin, CType(resources.GetObject("tlbOrigin.ShowHelp"), Boolean))
        '
        'radOL
        '
        resources.ApplyResources(Me.radOL, "radOL")
        Me.radOL.Name = "radOL"
        Me.HelpProvider.SetShowHelp(Me.radOL, CType(resources.GetObject("radOL.ShowHelp"), Boolean))
        Me.radOL.UseVisualStyleBackColor = True
        '
        'radOM
        '
        resources.ApplyResources(Me.radOM, "radOM")
        Me.radOM.Name = "radOM"
        Me.HelpProvider.SetShowHelp(Me.radOM, CType(resources.GetObject("radOM.ShowHelp"), Boolean))
        Me.radOM.UseVisualStyleBackColor = True
        '
        'radOR
        '
        resources.ApplyResources(Me.radOR, "radOR")
        Me.radOR.Name = "radOR"
        Me.HelpProvider.SetShowHelp(Me.radOR, CType(resources.GetObject("radOR.ShowHelp"), Boolean))
        Me.radOR.UseVisualStyleBackColor = True
        '
        'RadML
        '
        resources.ApplyResources(Me.RadML, "RadML")
        Me.RadML.Name = "RadML"
        Me.HelpProvider.SetShowHelp(Me.RadML, CType(resources.GetObject("RadML.ShowHelp"), Boolean))
        Me.RadML.UseVisualStyleBackColor = True
        '
        'radMM
        '
        resources.ApplyResources(Me.radMM, "radMM")
        Me.radMM.Checked = True
        Me.radMM.Name = "radMM"
        Me.HelpProvider.SetShowHelp(Me.radMM, CType(resources.GetObject("radMM.ShowHelp"), Boolean))
        Me.radMM.TabStop = True
        Me.radMM.UseVisualStyleBackColor = True
        '
        'radMR
        '
        resources.ApplyResources(Me.radMR, "radMR")
        Me.radMR.Name = "radMR"
        Me.HelpProvider.SetShowHelp(Me.radMR, CType(resources.GetObject("radMR.ShowHelp"), Boolean))
        Me.radMR.UseVisualStyleBackColor = True
        '
        'radUL
        '
        resources.ApplyResources(Me.radUL, "radUL")
        Me.radUL.Name = "radUL"
        Me.HelpProvider.SetShowHelp(Me.radUL, CType(resources.GetObject("radUL.ShowHelp"), Boolean))
        Me.radUL.UseVisualStyleBackColor = True
        '
        'radUM
        '
        resources.ApplyResources(Me.radUM, "radUM")
        Me.radUM.Name = "radUM"
        Me.HelpProvider.SetShowHelp(Me.radUM, CType(resources.GetObject("radUM.ShowHelp"), Boolean))
        Me.radUM.UseVisualStyleBackColor = True
        '
        'radUR
        '
        resources.ApplyResources(Me.radUR, "radUR")
        Me.radUR.Name = "radUR"
        Me.HelpProvider.SetShowHelp(Me.radUR, CType(resources.GetObject("radUR.ShowHelp"), Boolean))
        Me.radUR.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.ContentDrawing.Font = New System.Drawing.Font(resources.GetString("TabControl.ContentDrawing.Font"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabControl.Controls.Add(Me.tabMWG)
        Me.TabControl.Controls.Add(Me.tabCoordinate)
        Me.TabControl.Controls.Add(Me.tabAF)
        Me.TabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.HelpProvider.SetHelpKeyword(Me.TabControl, resources.GetString("TabControl.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.TabControl, CType(resources.GetObject("TabControl.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.TabControl.HotTrack = True
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.HelpProvider.SetShowHelp(Me.TabControl, CType(resources.GetObject("TabControl.ShowHelp"), Boolean))
        Me.TabControl.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tabMWG
        '
        Me.tabMWG.BackColor = System.Drawing.SystemColors.Control
        Me.tabMWG.Controls.Add(Me.tlpMWG)
        Me.HelpProvider.SetHelpKeyword(Me.tabMWG, resources.GetString("tabMWG.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tabMWG, CType(resources.GetObject("tabMWG.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabMWG, "tabMWG")
        Me.tabMWG.Name = "tabMWG"
        Me.HelpProvider.SetShowHelp(Me.tabMWG, CType(resources.GetObject("tabMWG.ShowHelp"), Boolean))
        Me.tabMWG.TabColor = System.Drawing.Color.YellowGreen
        Me.tabMWG.TabColorSelected = System.Drawing.Color.YellowGreen
        Me.tabMWG.TabFont = New System.Drawing.Font(resources.GetString("tabMWG.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMWG.TabForeColor = System.Drawing.Color.Black
        Me.tabMWG.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabMWG.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tabCoordinate
        '
        Me.tabCoordinate.BackColor = System.Drawing.SystemColors.Control
        Me.tabCoordinate.Controls.Add(Me.tlpCoord)
        Me.HelpProvider.SetHelpKeyword(Me.tabCoordinate, resources.GetString("tabCoordinate.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tabCoordinate, CType(resources.GetObject("tabCoordinate.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabCoordinate, "tabCoordinate")
        Me.tabCoordinate.Name = "tabCoordinate"
        Me.HelpProvider.SetShowHelp(Me.tabCoordinate, CType(resources.GetObject("tabCoordinate.ShowHelp"), Boolean))
        Me.tabCoordinate.TabColor = System.Drawing.Color.White
        Me.tabCoordinate.TabFont = New System.Drawing.Font(resources.GetString("tabCoordinate.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabCoordinate.TabForeColor = System.Drawing.Color.Black
        Me.tabCoordinate.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabCoordinate.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tabAF
        '
        Me.tabAF.Controls.Add(Me.tlpAF)
        resources.ApplyResources(Me.tabAF, "tabAF")
        Me.tabAF.Name = "tabAF"
        Me.HelpProvider.SetShowHelp(Me.tabAF, CType(resources.GetObject("tabAF.ShowHelp"), Boolean))
        Me.tabAF.TabColor = System.Drawing.Color.Lime
        Me.tabAF.TabColorSelected = System.Drawing.Color.LimeGreen
        Me.tabAF.TabFont = New System.Drawing.Font(resources.GetString("tabAF.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabAF.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabAF.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabAF.UseVisualStyleBackColor = True
        '
        'tlpAF
        '
        resources.ApplyResources(Me.tlpAF, "tlpAF")
        Me.tlpAF.ColumnCount = 1
        Me.tlpAF.RowCount = 3
        Me.tlpAF.Controls.Add(Me.chkAFActive, 0, 0)
        Me.tlpAF.Controls.Add(Me.chkAFFieldLock, 0, 2)
        Me.tlpAF.Controls.Add(Me.btnAFFieldAdd, 0, 1)
        Me.tlpAF.Name = "tlpAF"
        Me.HelpProvider.SetShowHelp(Me.tlpAF, CType(resources.GetObject("tlpAF.ShowHelp"), Boolean))
        '
        'chkAFActive
        '
        resources.ApplyResources(Me.chkAFActive, "chkAFActive")
        Me.chkAFActive.Name = "chkAFActive"
        Me.HelpProvider.SetShowHelp(Me.chkAFActive, CType(resources.GetObject("chkAFActive.ShowHelp"), Boolean))
        Me.chkAFActive.UseVisualStyleBackColor = True
        '
        'chkAFFieldLock
        '
        resources.ApplyResources(Me.chkAFFieldLock, "chkAFFieldLock")
        Me.chkAFFieldLock.Checked = True
        Me.chkAFFieldLock.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAFFieldLock.Name = "chkAFFieldLock"
        Me.HelpProvider.SetShowHelp(Me.chkAFFieldLock, CType(resources.GetObject("chkAFFieldLock.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkAFFieldLock, resources.GetString("chkAFFieldLock.ToolTip"))
        Me.chkAFFieldLock.UseVisualStyleBackColor = True
        '
        'btnAFFieldAdd
        '
        resources.ApplyResources(Me.btnAFFieldAdd, "btnAFFieldAdd")
        Me.btnAFFieldAdd.BackColor = System.Drawing.Color.Gold
        Me.btnAFFieldAdd.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnAFFieldAdd.Name = "btnAFFieldAdd"
        Me.btnAFFieldAdd.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnAFFieldAdd, CType(resources.GetObject("btnAFFieldAdd.ShowHelp"), Boolean))
        Me.btnAFFieldAdd.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnAFFieldAdd.UserResize = New System.Drawing.Size(0, 0)
        Me.btnAFFieldAdd.UseVisualStyleBackColor = False
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.ColumnCount = 1
        Me.tlpMaster.RowCount = 3
        Me.tlpMaster.Controls.Add(Me.btnCancel, 0, 2)
        Me.tlpMaster.Controls.Add(Me.tlpNavigation, 0, 1)
        Me.tlpMaster.Controls.Add(Me.TabControl, 0, 0)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'dlgMWGRegion
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tlpMaster)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgMWGRegion"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.tlpMWG.ResumeLayout(False)
        Me.tlpMWG.PerformLayout()
        Me.tlpNavigation.ResumeLayout(False)
        Me.tlpCoord.ResumeLayout(False)
        Me.tlpCoord.PerformLayout()
        CType(Me.numX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlbOrigin.ResumeLayout(False)
        Me.tlbOrigin.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.tabMWG.ResumeLayout(False)
        Me.tabCoordinate.ResumeLayout(False)
        Me.tabCoordinate.PerformLayout()
        Me.tabAF.ResumeLayout(False)
        Me.tlpAF.ResumeLayout(False)
        Me.tlpAF.PerformLayout()
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As ColorButton
    Friend WithEvents tlpMWG As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtTitle As WPTextBox
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents txtBarCodeValue As WPTextBox
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents txtDescription As WPTextBox
    Friend WithEvents btnReset As ColorButton
    Friend WithEvents txtName As WPTextBox
    Friend WithEvents tlpNavigation As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnPrev As ColorButton
    Friend WithEvents btnNext As ColorButton
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TabControl As AlleTro
    Friend WithEvents tabMWG As WPTabPage
    Friend WithEvents tabCoordinate As WPTabPage
    Friend WithEvents tlpCoord As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labX As System.Windows.Forms.Label
    Friend WithEvents numX As System.Windows.Forms.NumericUpDown
    Friend WithEvents labY As System.Windows.Forms.Label
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
    Friend WithEvents labWidth As System.Windows.Forms.Label
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents labHeight As System.Windows.Forms.Label
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents labOrigin As System.Windows.Forms.Label
    Friend WithEvents tlbOrigin As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents radOL As System.Windows.Forms.RadioButton
    Friend WithEvents radOM As System.Windows.Forms.RadioButton
    Friend WithEvents radOR As System.Windows.Forms.RadioButton
    Friend WithEvents RadML As System.Windows.Forms.RadioButton
    Friend WithEvents radMM As System.Windows.Forms.RadioButton
    Friend WithEvents radMR As System.Windows.Forms.RadioButton
    Friend WithEvents radUL As System.Windows.Forms.RadioButton
    Friend WithEvents radUM As System.Windows.Forms.RadioButton
    Friend WithEvents radUR As System.Windows.Forms.RadioButton
    Friend WithEvents tabAF As WPTabPage
    Friend WithEvents tlpAF As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkAFActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkAFFieldLock As System.Windows.Forms.CheckBox
    Friend WithEvents btnAFFieldAdd As ColorButton
End Class
