Partial Class frmTimeSerialEdit
	Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTimeSerialEdit))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New ColorButton()
        Me.btnCancel = New ColorButton()
        Me.grpReference = New System.Windows.Forms.GroupBox()
        Me.tlpReference = New System.Windows.Forms.TableLayoutPanel()
        Me.labArtistReference = New System.Windows.Forms.Label()
        Me.staArtistReference = New System.Windows.Forms.Label()
        Me.labMakeReference = New System.Windows.Forms.Label()
        Me.staMakeReference = New System.Windows.Forms.Label()
        Me.labModelReference = New System.Windows.Forms.Label()
        Me.staModelReference = New System.Windows.Forms.Label()
        Me.labFileChangeReference = New System.Windows.Forms.Label()
        Me.staFileChangeReference = New System.Windows.Forms.Label()
        Me.btnFileChangeReference = New ColorButton()
        Me.labExifDateTimeReference = New System.Windows.Forms.Label()
        Me.staExifDateTimeReference = New System.Windows.Forms.Label()
        Me.btnExifDateTimeReference = New ColorButton()
        Me.labExifDateTimeOriginalReference = New System.Windows.Forms.Label()
        Me.staExifDateTimeOriginalReference = New System.Windows.Forms.Label()
        Me.btnExifDateTimeOriginalReference = New ColorButton()
        Me.labExifDateTimeDigitizedReference = New System.Windows.Forms.Label()
        Me.staExifDateTimeDigitizedReference = New System.Windows.Forms.Label()
        Me.btnExifDateTimeDigitizedReference = New ColorButton()
        Me.staStatusReference = New System.Windows.Forms.Label()
        Me.staDirReference = New System.Windows.Forms.Label()
        Me.btnUpdateImageSelectionReference = New ColorButton()
        Me.lstImageReference = New VelmeLix()
        Me.btnFilterArtistReference = New ColorButton()
        Me.btnFilterMakeReference = New ColorButton()
        Me.btnFilterModelReference = New ColorButton()
        Me.btnViewReference = New ColorButton()
        Me.btnDialogSize = New ColorButton()
        Me.grpWork = New System.Windows.Forms.GroupBox()
        Me.tlpTimeSet = New System.Windows.Forms.TableLayoutPanel()
        Me.staExifDateTimeOriginal = New System.Windows.Forms.Label()
        Me.dtpNewExifDateTimeOriginal = New WPDateTimePicker()
        Me.labExifDateTimeOriginal = New System.Windows.Forms.Label()
        Me.labNewExifDateTimeOriginal = New System.Windows.Forms.Label()
        Me.staDateTimeDiff = New System.Windows.Forms.Label()
        Me.labTimeDiff = New System.Windows.Forms.Label()
        Me.chkDateTimeOriginalSet = New System.Windows.Forms.CheckBox()
        Me.chkDateTimeDigitizedSet = New System.Windows.Forms.CheckBox()
        Me.chkWriteRelativ = New System.Windows.Forms.CheckBox()
        Me.grpDestination = New System.Windows.Forms.GroupBox()
        Me.tlpDestination = New System.Windows.Forms.TableLayoutPanel()
        Me.btnViewDestination = New ColorButton()
        Me.lstImageDestination = New VelmeLix()
        Me.labArtistDestination = New System.Windows.Forms.Label()
        Me.staArtistDestination = New System.Windows.Forms.Label()
        Me.labMakeDestination = New System.Windows.Forms.Label()
        Me.staMakeDestination = New System.Windows.Forms.Label()
        Me.labModelDestination = New System.Windows.Forms.Label()
        Me.staModelDestination = New System.Windows.Forms.Label()
        Me.labFileChangeDestination = New System.Windows.Forms.Label()
        Me.staFileChangeDestination = New System.Windows.Forms.Label()
        Me.btnFileChangeDestination = New ColorButton()
        Me.labExifDateTimeDestination = New System.Windows.Forms.Label()
        Me.staExifDateTimeDestination = New System.Windows.Forms.Label()
        Me.btnExifDateTimeDestination = New ColorButton()
        Me.labExifDateTimeOriginalDestination = New System.Windows.Forms.Label()
        Me.staExifDateTimeOriginalDestination = New System.Windows.Forms.Label()
        Me.btnExifDateTimeOriginalDestination = New ColorButton()
        Me.labExifDateTimeDigitizedDestination = New System.Windows.Forms.Label()
        Me.staExifDateTimeDigitizedDestination = New System.Windows.Forms.Label()
        Me.btnExifDateTimeDigitizedDestination = New ColorButton()
        Me.staStatusDestination = New System.Windows.Forms.Label()
        Me.staDirDestination = New System.Windows.Forms.Label()
        Me.btnUpdateImageSelectionDestination = New ColorButton()
        Me.btnFilterArtistDestination = New ColorButton()
        Me.btnFilterMakeDestination = New ColorButton()
        Me.btnFilterModelDestination = New ColorButton()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tlpMaster.SuspendLayout()
        Me.grpReference.SuspendLayout()
        Me.tlpReference.SuspendLayout()
        Me.grpWork.SuspendLayout()
        Me.tlpTimeSet.SuspendLayout()
        Me.grpDestination.SuspendLayout()
        Me.tlpDestination.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.btnOK, 1, 3)
        Me.tlpMaster.Controls.Add(Me.btnCancel, 2, 3)
        Me.tlpMaster.Controls.Add(Me.grpReference, 0, 2)
        Me.tlpMaster.Controls.Add(Me.btnDialogSize, 0, 3)
        Me.tlpMaster.Controls.Add(Me.grpWork, 0, 0)
        Me.tlpMaster.Controls.Add(Me.grpDestination, 0, 1)
        Me.HelpProvider.SetHelpKeyword(Me.tlpMaster, resources.GetString("tlpMaster.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpMaster, CType(resources.GetObject("tlpMaster.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpMaster, resources.GetString("tlpMaster.HelpString"))
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpMaster, resources.GetString("tlpMaster.ToolTip"))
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
        'grpReference
        '
        resources.ApplyResources(Me.grpReference, "grpReference")
        Me.tlpMaster.SetColumnSpan(Me.grpReference, 3)
        Me.grpReference.Controls.Add(Me.tlpReference)
        Me.HelpProvider.SetHelpKeyword(Me.grpReference, resources.GetString("grpReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpReference, CType(resources.GetObject("grpReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpReference, resources.GetString("grpReference.HelpString"))
        Me.grpReference.Name = "grpReference"
        Me.HelpProvider.SetShowHelp(Me.grpReference, CType(resources.GetObject("grpReference.ShowHelp"), Boolean))
        Me.grpReference.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpReference, resources.GetString("grpReference.ToolTip"))
        '
        'tlpReference
        '
        resources.ApplyResources(Me.tlpReference, "tlpReference")
        Me.tlpReference.Controls.Add(Me.labArtistReference, 1, 1)
        Me.tlpReference.Controls.Add(Me.staArtistReference, 2, 1)
        Me.tlpReference.Controls.Add(Me.labMakeReference, 1, 2)
        Me.tlpReference.Controls.Add(Me.staMakeReference, 2, 2)
        Me.tlpReference.Controls.Add(Me.labModelReference, 1, 3)
        Me.tlpReference.Controls.Add(Me.staModelReference, 2, 3)
        Me.tlpReference.Controls.Add(Me.labFileChangeReference, 1, 4)
        Me.tlpReference.Controls.Add(Me.staFileChangeReference, 2, 4)
        Me.tlpReference.Controls.Add(Me.btnFileChangeReference, 3, 4)
        Me.tlpReference.Controls.Add(Me.labExifDateTimeReference, 1, 5)
        Me.tlpReference.Controls.Add(Me.staExifDateTimeReference, 2, 5)
        Me.tlpReference.Controls.Add(Me.btnExifDateTimeReference, 3, 5)
        Me.tlpReference.Controls.Add(Me.labExifDateTimeOriginalReference, 1, 6)
        Me.tlpReference.Controls.Add(Me.staExifDateTimeOriginalReference, 2, 6)
        Me.tlpReference.Controls.Add(Me.btnExifDateTimeOriginalReference, 3, 6)
        Me.tlpReference.Controls.Add(Me.labExifDateTimeDigitizedReference, 1, 7)
        Me.tlpReference.Controls.Add(Me.staExifDateTimeDigitizedReference, 2, 7)
        Me.tlpReference.Controls.Add(Me.btnExifDateTimeDigitizedReference, 3, 7)
        Me.tlpReference.Controls.Add(Me.staStatusReference, 0, 0)
        Me.tlpReference.Controls.Add(Me.staDirReference, 1, 0)
        Me.tlpReference.Controls.Add(Me.btnUpdateImageSelectionReference, 3, 0)
        Me.tlpReference.Controls.Add(Me.lstImageReference, 0, 1)
        Me.tlpReference.Controls.Add(Me.btnFilterArtistReference, 3, 1)
        Me.tlpReference.Controls.Add(Me.btnFilterMakeReference, 3, 2)
        Me.tlpReference.Controls.Add(Me.btnFilterModelReference, 3, 3)
        Me.tlpReference.Controls.Add(Me.btnViewReference, 1, 8)
        Me.HelpProvider.SetHelpKeyword(Me.tlpReference, resources.GetString("tlpReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpReference, CType(resources.GetObject("tlpReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpReference, resources.GetString("tlpReference.HelpString"))
        Me.tlpReference.Name = "tlpReference"
        Me.HelpProvider.SetShowHelp(Me.tlpReference, CType(resources.GetObject("tlpReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpReference, resources.GetString("tlpReference.ToolTip"))
        '
        'labArtistReference
        '
        resources.ApplyResources(Me.labArtistReference, "labArtistReference")
        Me.HelpProvider.SetHelpKeyword(Me.labArtistReference, resources.GetString("labArtistReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labArtistReference, CType(resources.GetObject("labArtistReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labArtistReference, resources.GetString("labArtistReference.HelpString"))
        Me.labArtistReference.Name = "labArtistReference"
        Me.HelpProvider.SetShowHelp(Me.labArtistReference, CType(resources.GetObject("labArtistReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labArtistReference, resources.GetString("labArtistReference.ToolTip"))
        '
        'staArtistReference
        '
        resources.ApplyResources(Me.staArtistReference, "staArtistReference")
        Me.staArtistReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staArtistReference, resources.GetString("staArtistReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staArtistReference, CType(resources.GetObject("staArtistReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staArtistReference, resources.GetString("staArtistReference.HelpString"))
        Me.staArtistReference.Name = "staArtistReference"
        Me.HelpProvider.SetShowHelp(Me.staArtistReference, CType(resources.GetObject("staArtistReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staArtistReference, resources.GetString("staArtistReference.ToolTip"))
        '
        'labMakeReference
        '
        resources.ApplyResources(Me.labMakeReference, "labMakeReference")
        Me.HelpProvider.SetHelpKeyword(Me.labMakeReference, resources.GetString("labMakeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labMakeReference, CType(resources.GetObject("labMakeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labMakeReference, resources.GetString("labMakeReference.HelpString"))
        Me.labMakeReference.Name = "labMakeReference"
        Me.HelpProvider.SetShowHelp(Me.labMakeReference, CType(resources.GetObject("labMakeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labMakeReference, resources.GetString("labMakeReference.ToolTip"))
        '
        'staMakeReference
        '
        resources.ApplyResources(Me.staMakeReference, "staMakeReference")
        Me.staMakeReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staMakeReference, resources.GetString("staMakeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staMakeReference, CType(resources.GetObject("staMakeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staMakeReference, resources.GetString("staMakeReference.HelpString"))
        Me.staMakeReference.Name = "staMakeReference"
        Me.HelpProvider.SetShowHelp(Me.staMakeReference, CType(resources.GetObject("staMakeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staMakeReference, resources.GetString("staMakeReference.ToolTip"))
        '
        'labModelReference
        '
        resources.ApplyResources(Me.labModelReference, "labModelReference")
        Me.HelpProvider.SetHelpKeyword(Me.labModelReference, resources.GetString("labModelReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labModelReference, CType(resources.GetObject("labModelReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labModelReference, resources.GetString("labModelReference.HelpString"))
        Me.labModelReference.Name = "labModelReference"
        Me.HelpProvider.SetShowHelp(Me.labModelReference, CType(resources.GetObject("labModelReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labModelReference, resources.GetString("labModelReference.ToolTip"))
        '
        'staModelReference
        '
        resources.ApplyResources(Me.staModelReference, "staModelReference")
        Me.staModelReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staModelReference, resources.GetString("staModelReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staModelReference, CType(resources.GetObject("staModelReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staModelReference, resources.GetString("staModelReference.HelpString"))
        Me.staModelReference.Name = "staModelReference"
        Me.HelpProvider.SetShowHelp(Me.staModelReference, CType(resources.GetObject("staModelReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staModelReference, resources.GetString("staModelReference.ToolTip"))
        '
        'labFileChangeReference
        '
        resources.ApplyResources(Me.labFileChangeReference, "labFileChangeReference")
        Me.HelpProvider.SetHelpKeyword(Me.labFileChangeReference, resources.GetString("labFileChangeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFileChangeReference, CType(resources.GetObject("labFileChangeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFileChangeReference, resources.GetString("labFileChangeReference.HelpString"))
        Me.labFileChangeReference.Name = "labFileChangeReference"
        Me.HelpProvider.SetShowHelp(Me.labFileChangeReference, CType(resources.GetObject("labFileChangeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFileChangeReference, resources.GetString("labFileChangeReference.ToolTip"))
        '
        'staFileChangeReference
        '
        resources.ApplyResources(Me.staFileChangeReference, "staFileChangeReference")
        Me.staFileChangeReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staFileChangeReference, resources.GetString("staFileChangeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFileChangeReference, CType(resources.GetObject("staFileChangeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staFileChangeReference, resources.GetString("staFileChangeReference.HelpString"))
        Me.staFileChangeReference.Name = "staFileChangeReference"
        Me.HelpProvider.SetShowHelp(Me.staFileChangeReference, CType(resources.GetObject("staFileChangeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFileChangeReference, resources.GetString("staFileChangeReference.ToolTip"))
        '
        'btnFileChangeReference
        '
        resources.ApplyResources(Me.btnFileChangeReference, "btnFileChangeReference")
        Me.btnFileChangeReference.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnFileChangeReference, resources.GetString("btnFileChangeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFileChangeReference, CType(resources.GetObject("btnFileChangeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFileChangeReference, resources.GetString("btnFileChangeReference.HelpString"))
        Me.btnFileChangeReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFileChangeReference.Name = "btnFileChangeReference"
        Me.btnFileChangeReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFileChangeReference, CType(resources.GetObject("btnFileChangeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFileChangeReference, resources.GetString("btnFileChangeReference.ToolTip"))
        Me.btnFileChangeReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFileChangeReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFileChangeReference.UseVisualStyleBackColor = False
        '
        'labExifDateTimeReference
        '
        resources.ApplyResources(Me.labExifDateTimeReference, "labExifDateTimeReference")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeReference, resources.GetString("labExifDateTimeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeReference, CType(resources.GetObject("labExifDateTimeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeReference, resources.GetString("labExifDateTimeReference.HelpString"))
        Me.labExifDateTimeReference.Name = "labExifDateTimeReference"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeReference, CType(resources.GetObject("labExifDateTimeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeReference, resources.GetString("labExifDateTimeReference.ToolTip"))
        '
        'staExifDateTimeReference
        '
        resources.ApplyResources(Me.staExifDateTimeReference, "staExifDateTimeReference")
        Me.staExifDateTimeReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeReference, resources.GetString("staExifDateTimeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeReference, CType(resources.GetObject("staExifDateTimeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeReference, resources.GetString("staExifDateTimeReference.HelpString"))
        Me.staExifDateTimeReference.Name = "staExifDateTimeReference"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeReference, CType(resources.GetObject("staExifDateTimeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeReference, resources.GetString("staExifDateTimeReference.ToolTip"))
        '
        'btnExifDateTimeReference
        '
        resources.ApplyResources(Me.btnExifDateTimeReference, "btnExifDateTimeReference")
        Me.btnExifDateTimeReference.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeReference, resources.GetString("btnExifDateTimeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeReference, CType(resources.GetObject("btnExifDateTimeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeReference, resources.GetString("btnExifDateTimeReference.HelpString"))
        Me.btnExifDateTimeReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeReference.Name = "btnExifDateTimeReference"
        Me.btnExifDateTimeReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeReference, CType(resources.GetObject("btnExifDateTimeReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeReference, resources.GetString("btnExifDateTimeReference.ToolTip"))
        Me.btnExifDateTimeReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeReference.UseVisualStyleBackColor = False
        '
        'labExifDateTimeOriginalReference
        '
        resources.ApplyResources(Me.labExifDateTimeOriginalReference, "labExifDateTimeOriginalReference")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeOriginalReference, resources.GetString("labExifDateTimeOriginalReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeOriginalReference, CType(resources.GetObject("labExifDateTimeOriginalReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeOriginalReference, resources.GetString("labExifDateTimeOriginalReference.HelpString"))
        Me.labExifDateTimeOriginalReference.Name = "labExifDateTimeOriginalReference"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeOriginalReference, CType(resources.GetObject("labExifDateTimeOriginalReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeOriginalReference, resources.GetString("labExifDateTimeOriginalReference.ToolTip"))
        '
        'staExifDateTimeOriginalReference
        '
        resources.ApplyResources(Me.staExifDateTimeOriginalReference, "staExifDateTimeOriginalReference")
        Me.staExifDateTimeOriginalReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeOriginalReference, resources.GetString("staExifDateTimeOriginalReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeOriginalReference, CType(resources.GetObject("staExifDateTimeOriginalReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeOriginalReference, resources.GetString("staExifDateTimeOriginalReference.HelpString"))
        Me.staExifDateTimeOriginalReference.Name = "staExifDateTimeOriginalReference"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeOriginalReference, CType(resources.GetObject("staExifDateTimeOriginalReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeOriginalReference, resources.GetString("staExifDateTimeOriginalReference.ToolTip"))
        '
        'btnExifDateTimeOriginalReference
        '
        resources.ApplyResources(Me.btnExifDateTimeOriginalReference, "btnExifDateTimeOriginalReference")
        Me.btnExifDateTimeOriginalReference.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeOriginalReference, resources.GetString("btnExifDateTimeOriginalReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeOriginalReference, CType(resources.GetObject("btnExifDateTimeOriginalReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeOriginalReference, resources.GetString("btnExifDateTimeOriginalReference.HelpString"))
        Me.btnExifDateTimeOriginalReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeOriginalReference.Name = "btnExifDateTimeOriginalReference"
        Me.btnExifDateTimeOriginalReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeOriginalReference, CType(resources.GetObject("btnExifDateTimeOriginalReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeOriginalReference, resources.GetString("btnExifDateTimeOriginalReference.ToolTip"))
        Me.btnExifDateTimeOriginalReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeOriginalReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeOriginalReference.UseVisualStyleBackColor = False
        '
        'labExifDateTimeDigitizedReference
        '
        resources.ApplyResources(Me.labExifDateTimeDigitizedReference, "labExifDateTimeDigitizedReference")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeDigitizedReference, resources.GetString("labExifDateTimeDigitizedReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeDigitizedReference, CType(resources.GetObject("labExifDateTimeDigitizedReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeDigitizedReference, resources.GetString("labExifDateTimeDigitizedReference.HelpString"))
        Me.labExifDateTimeDigitizedReference.Name = "labExifDateTimeDigitizedReference"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeDigitizedReference, CType(resources.GetObject("labExifDateTimeDigitizedReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeDigitizedReference, resources.GetString("labExifDateTimeDigitizedReference.ToolTip"))
        '
        'staExifDateTimeDigitizedReference
        '
        resources.ApplyResources(Me.staExifDateTimeDigitizedReference, "staExifDateTimeDigitizedReference")
        Me.staExifDateTimeDigitizedReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeDigitizedReference, resources.GetString("staExifDateTimeDigitizedReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeDigitizedReference, CType(resources.GetObject("staExifDateTimeDigitizedReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeDigitizedReference, resources.GetString("staExifDateTimeDigitizedReference.HelpString"))
        Me.staExifDateTimeDigitizedReference.Name = "staExifDateTimeDigitizedReference"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeDigitizedReference, CType(resources.GetObject("staExifDateTimeDigitizedReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeDigitizedReference, resources.GetString("staExifDateTimeDigitizedReference.ToolTip"))
        '
        'btnExifDateTimeDigitizedReference
        '
        resources.ApplyResources(Me.btnExifDateTimeDigitizedReference, "btnExifDateTimeDigitizedReference")
        Me.btnExifDateTimeDigitizedReference.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeDigitizedReference, resources.GetString("btnExifDateTimeDigitizedReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeDigitizedReference, CType(resources.GetObject("btnExifDateTimeDigitizedReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeDigitizedReference, resources.GetString("btnExifDateTimeDigitizedReference.HelpString"))
        Me.btnExifDateTimeDigitizedReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeDigitizedReference.Name = "btnExifDateTimeDigitizedReference"
        Me.btnExifDateTimeDigitizedReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeDigitizedReference, CType(resources.GetObject("btnExifDateTimeDigitizedReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeDigitizedReference, resources.GetString("btnExifDateTimeDigitizedReference.ToolTip"))
        Me.btnExifDateTimeDigitizedReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDigitizedReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDigitizedReference.UseVisualStyleBackColor = False
        '
        'staStatusReference
        '
        resources.ApplyResources(Me.staStatusReference, "staStatusReference")
        Me.staStatusReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staStatusReference, resources.GetString("staStatusReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staStatusReference, CType(resources.GetObject("staStatusReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staStatusReference, resources.GetString("staStatusReference.HelpString"))
        Me.staStatusReference.Name = "staStatusReference"
        Me.HelpProvider.SetShowHelp(Me.staStatusReference, CType(resources.GetObject("staStatusReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staStatusReference, resources.GetString("staStatusReference.ToolTip"))
        '
        'staDirReference
        '
        resources.ApplyResources(Me.staDirReference, "staDirReference")
        Me.staDirReference.AutoEllipsis = True
        Me.staDirReference.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpReference.SetColumnSpan(Me.staDirReference, 2)
        Me.HelpProvider.SetHelpKeyword(Me.staDirReference, resources.GetString("staDirReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDirReference, CType(resources.GetObject("staDirReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staDirReference, resources.GetString("staDirReference.HelpString"))
        Me.staDirReference.Name = "staDirReference"
        Me.HelpProvider.SetShowHelp(Me.staDirReference, CType(resources.GetObject("staDirReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDirReference, resources.GetString("staDirReference.ToolTip"))
        '
        'btnUpdateImageSelectionReference
        '
        resources.ApplyResources(Me.btnUpdateImageSelectionReference, "btnUpdateImageSelectionReference")
        Me.btnUpdateImageSelectionReference.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnUpdateImageSelectionReference.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnUpdateImageSelectionReference, resources.GetString("btnUpdateImageSelectionReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnUpdateImageSelectionReference, CType(resources.GetObject("btnUpdateImageSelectionReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnUpdateImageSelectionReference, resources.GetString("btnUpdateImageSelectionReference.HelpString"))
        Me.btnUpdateImageSelectionReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnUpdateImageSelectionReference.Name = "btnUpdateImageSelectionReference"
        Me.btnUpdateImageSelectionReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnUpdateImageSelectionReference, CType(resources.GetObject("btnUpdateImageSelectionReference.ShowHelp"), Boolean))
        Me.btnUpdateImageSelectionReference.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnUpdateImageSelectionReference, resources.GetString("btnUpdateImageSelectionReference.ToolTip"))
        Me.btnUpdateImageSelectionReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnUpdateImageSelectionReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnUpdateImageSelectionReference.UseVisualStyleBackColor = False
        '
        'lstImageReference
        '
        resources.ApplyResources(Me.lstImageReference, "lstImageReference")
        Me.lstImageReference.ChangeEditedItemToPreferred = False
        Me.lstImageReference.Dirty = False
        Me.lstImageReference.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstImageReference.DrawSelectedSeparateLines = True
        Me.HelpProvider.SetHelpKeyword(Me.lstImageReference, resources.GetString("lstImageReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstImageReference, CType(resources.GetObject("lstImageReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstImageReference, resources.GetString("lstImageReference.HelpString"))
        Me.lstImageReference.ImagePlaceWidth = 83
        Me.lstImageReference.ImageSize = New System.Drawing.Size(80, 80)
        Me.lstImageReference.Name = "lstImageReference"
        Me.tlpReference.SetRowSpan(Me.lstImageReference, 8)
        Me.lstImageReference.SelectedBackColor = System.Drawing.Color.Gold
        Me.lstImageReference.SelectedForeColor = System.Drawing.Color.Black
        Me.lstImageReference.SelectedItemTogglePreferredOnDoubleClick = False
        Me.HelpProvider.SetShowHelp(Me.lstImageReference, CType(resources.GetObject("lstImageReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstImageReference, resources.GetString("lstImageReference.ToolTip"))
        '
        'btnFilterArtistReference
        '
        resources.ApplyResources(Me.btnFilterArtistReference, "btnFilterArtistReference")
        Me.btnFilterArtistReference.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterArtistReference.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterArtistReference, resources.GetString("btnFilterArtistReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterArtistReference, CType(resources.GetObject("btnFilterArtistReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterArtistReference, resources.GetString("btnFilterArtistReference.HelpString"))
        Me.btnFilterArtistReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterArtistReference.Name = "btnFilterArtistReference"
        Me.btnFilterArtistReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterArtistReference, CType(resources.GetObject("btnFilterArtistReference.ShowHelp"), Boolean))
        Me.btnFilterArtistReference.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterArtistReference, resources.GetString("btnFilterArtistReference.ToolTip"))
        Me.btnFilterArtistReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterArtistReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterArtistReference.UseVisualStyleBackColor = False
        '
        'btnFiltermakeReference
        '
        resources.ApplyResources(Me.btnFilterMakeReference, "btnFiltermakeReference")
        Me.btnFilterMakeReference.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterMakeReference.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterMakeReference, resources.GetString("btnFilterMakeReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterMakeReference, CType(resources.GetObject("btnFilterMakeReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterMakeReference, resources.GetString("btnFilterMakeReference.HelpString"))
        Me.btnFilterMakeReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterMakeReference.Name = "btnFiltermakeReference"
        Me.btnFilterMakeReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterMakeReference, CType(resources.GetObject("btnFiltermakeReference.ShowHelp"), Boolean))
        Me.btnFilterMakeReference.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterMakeReference, resources.GetString("btnFilterMakeReference.ToolTip"))
        Me.btnFilterMakeReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterMakeReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterMakeReference.UseVisualStyleBackColor = False
        '
        'btnFilterModelReference
        '
        resources.ApplyResources(Me.btnFilterModelReference, "btnFilterModelReference")
        Me.btnFilterModelReference.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterModelReference.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterModelReference, resources.GetString("btnFilterModelReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterModelReference, CType(resources.GetObject("btnFilterModelReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterModelReference, resources.GetString("btnFilterModelReference.HelpString"))
        Me.btnFilterModelReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterModelReference.Name = "btnFilterModelReference"
        Me.btnFilterModelReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterModelReference, CType(resources.GetObject("btnFilterModelReference.ShowHelp"), Boolean))
        Me.btnFilterModelReference.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterModelReference, resources.GetString("btnFilterModelReference.ToolTip"))
        Me.btnFilterModelReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterModelReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterModelReference.UseVisualStyleBackColor = False
        '
        'btnViewReference
        '
        resources.ApplyResources(Me.btnViewReference, "btnViewReference")
        Me.btnViewReference.BackColor = System.Drawing.Color.White
        Me.btnViewReference.CheckOnClick = True
        Me.tlpReference.SetColumnSpan(Me.btnViewReference, 3)
        Me.HelpProvider.SetHelpKeyword(Me.btnViewReference, resources.GetString("btnViewReference.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnViewReference, CType(resources.GetObject("btnViewReference.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnViewReference, resources.GetString("btnViewReference.HelpString"))
        Me.btnViewReference.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnViewReference.Name = "btnViewReference"
        Me.btnViewReference.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnViewReference, CType(resources.GetObject("btnViewReference.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnViewReference, resources.GetString("btnViewReference.ToolTip"))
        Me.btnViewReference.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnViewReference.UserResize = New System.Drawing.Size(0, 0)
        Me.btnViewReference.UseVisualStyleBackColor = False
        '
        'btnDialogSize
        '
        resources.ApplyResources(Me.btnDialogSize, "btnDialogSize")
        Me.btnDialogSize.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnDialogSize.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnDialogSize, resources.GetString("btnDialogSize.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnDialogSize, CType(resources.GetObject("btnDialogSize.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnDialogSize, resources.GetString("btnDialogSize.HelpString"))
        Me.btnDialogSize.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnDialogSize.Name = "btnDialogSize"
        Me.btnDialogSize.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnDialogSize, CType(resources.GetObject("btnDialogSize.ShowHelp"), Boolean))
        Me.btnDialogSize.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnDialogSize, resources.GetString("btnDialogSize.ToolTip"))
        Me.btnDialogSize.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnDialogSize.UserResize = New System.Drawing.Size(0, 0)
        Me.btnDialogSize.UseVisualStyleBackColor = False
        '
        'grpWork
        '
        resources.ApplyResources(Me.grpWork, "grpWork")
        Me.tlpMaster.SetColumnSpan(Me.grpWork, 3)
        Me.grpWork.Controls.Add(Me.tlpTimeSet)
        Me.HelpProvider.SetHelpKeyword(Me.grpWork, resources.GetString("grpWork.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpWork, CType(resources.GetObject("grpWork.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpWork, resources.GetString("grpWork.HelpString"))
        Me.grpWork.Name = "grpWork"
        Me.HelpProvider.SetShowHelp(Me.grpWork, CType(resources.GetObject("grpWork.ShowHelp"), Boolean))
        Me.grpWork.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpWork, resources.GetString("grpWork.ToolTip"))
        '
        'tlpTimeSet
        '
        resources.ApplyResources(Me.tlpTimeSet, "tlpTimeSet")
        Me.tlpTimeSet.Controls.Add(Me.staExifDateTimeOriginal, 2, 0)
        Me.tlpTimeSet.Controls.Add(Me.dtpNewExifDateTimeOriginal, 2, 1)
        Me.tlpTimeSet.Controls.Add(Me.labExifDateTimeOriginal, 1, 0)
        Me.tlpTimeSet.Controls.Add(Me.labNewExifDateTimeOriginal, 1, 1)
        Me.tlpTimeSet.Controls.Add(Me.staDateTimeDiff, 2, 2)
        Me.tlpTimeSet.Controls.Add(Me.labTimeDiff, 1, 2)
        Me.tlpTimeSet.Controls.Add(Me.chkDateTimeOriginalSet, 0, 0)
        Me.tlpTimeSet.Controls.Add(Me.chkDateTimeDigitizedSet, 0, 1)
        Me.tlpTimeSet.Controls.Add(Me.chkWriteRelativ, 0, 2)
        Me.HelpProvider.SetHelpKeyword(Me.tlpTimeSet, resources.GetString("tlpTimeSet.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpTimeSet, CType(resources.GetObject("tlpTimeSet.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpTimeSet, resources.GetString("tlpTimeSet.HelpString"))
        Me.tlpTimeSet.Name = "tlpTimeSet"
        Me.HelpProvider.SetShowHelp(Me.tlpTimeSet, CType(resources.GetObject("tlpTimeSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpTimeSet, resources.GetString("tlpTimeSet.ToolTip"))
        '
        'staExifDateTimeOriginal
        '
        resources.ApplyResources(Me.staExifDateTimeOriginal, "staExifDateTimeOriginal")
        Me.staExifDateTimeOriginal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpTimeSet.SetColumnSpan(Me.staExifDateTimeOriginal, 2)
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeOriginal, resources.GetString("staExifDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeOriginal, CType(resources.GetObject("staExifDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeOriginal, resources.GetString("staExifDateTimeOriginal.HelpString"))
        Me.staExifDateTimeOriginal.Name = "staExifDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeOriginal, CType(resources.GetObject("staExifDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeOriginal, resources.GetString("staExifDateTimeOriginal.ToolTip"))
        '
        'dtpNewExifDateTimeOriginal
        '
        resources.ApplyResources(Me.dtpNewExifDateTimeOriginal, "dtpNewExifDateTimeOriginal")
        Me.dtpNewExifDateTimeOriginal.BackColor = System.Drawing.SystemColors.Window
        Me.dtpNewExifDateTimeOriginal.BaseColor = System.Drawing.SystemColors.ControlText
        Me.dtpNewExifDateTimeOriginal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpTimeSet.SetColumnSpan(Me.dtpNewExifDateTimeOriginal, 2)
        Me.dtpNewExifDateTimeOriginal.Dirty = False
        Me.HelpProvider.SetHelpKeyword(Me.dtpNewExifDateTimeOriginal, resources.GetString("dtpNewExifDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.dtpNewExifDateTimeOriginal, CType(resources.GetObject("dtpNewExifDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.dtpNewExifDateTimeOriginal, resources.GetString("dtpNewExifDateTimeOriginal.HelpString"))
        Me.dtpNewExifDateTimeOriginal.MaxDate = New Date(9999, 12, 31, 23, 59, 59, 999)
        Me.dtpNewExifDateTimeOriginal.Name = "dtpNewExifDateTimeOriginal"
        Me.dtpNewExifDateTimeOriginal.ShowGMTComboBox = False
        Me.HelpProvider.SetShowHelp(Me.dtpNewExifDateTimeOriginal, CType(resources.GetObject("dtpNewExifDateTimeOriginal.ShowHelp"), Boolean))
        Me.dtpNewExifDateTimeOriginal.TimeZone = System.TimeSpan.Parse("-08:00:00")
        Me.ToolTip.SetToolTip(Me.dtpNewExifDateTimeOriginal, resources.GetString("dtpNewExifDateTimeOriginal.ToolTip"))
        '
        'labExifDateTimeOriginal
        '
        resources.ApplyResources(Me.labExifDateTimeOriginal, "labExifDateTimeOriginal")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeOriginal, resources.GetString("labExifDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeOriginal, CType(resources.GetObject("labExifDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeOriginal, resources.GetString("labExifDateTimeOriginal.HelpString"))
        Me.labExifDateTimeOriginal.Name = "labExifDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeOriginal, CType(resources.GetObject("labExifDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeOriginal, resources.GetString("labExifDateTimeOriginal.ToolTip"))
        '
        'labNewExifDateTimeOriginal
        '
        resources.ApplyResources(Me.labNewExifDateTimeOriginal, "labNewExifDateTimeOriginal")
        Me.HelpProvider.SetHelpKeyword(Me.labNewExifDateTimeOriginal, resources.GetString("labNewExifDateTimeOriginal.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labNewExifDateTimeOriginal, CType(resources.GetObject("labNewExifDateTimeOriginal.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labNewExifDateTimeOriginal, resources.GetString("labNewExifDateTimeOriginal.HelpString"))
        Me.labNewExifDateTimeOriginal.Name = "labNewExifDateTimeOriginal"
        Me.HelpProvider.SetShowHelp(Me.labNewExifDateTimeOriginal, CType(resources.GetObject("labNewExifDateTimeOriginal.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labNewExifDateTimeOriginal, resources.GetString("labNewExifDateTimeOriginal.ToolTip"))
        '
        'staDateTimeDiff
        '
        resources.ApplyResources(Me.staDateTimeDiff, "staDateTimeDiff")
        Me.staDateTimeDiff.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpTimeSet.SetColumnSpan(Me.staDateTimeDiff, 2)
        Me.HelpProvider.SetHelpKeyword(Me.staDateTimeDiff, resources.GetString("staDateTimeDiff.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDateTimeDiff, CType(resources.GetObject("staDateTimeDiff.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staDateTimeDiff, resources.GetString("staDateTimeDiff.HelpString"))
        Me.staDateTimeDiff.Name = "staDateTimeDiff"
        Me.HelpProvider.SetShowHelp(Me.staDateTimeDiff, CType(resources.GetObject("staDateTimeDiff.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDateTimeDiff, resources.GetString("staDateTimeDiff.ToolTip"))
        '
        'labTimeDiff
        '
        resources.ApplyResources(Me.labTimeDiff, "labTimeDiff")
        Me.HelpProvider.SetHelpKeyword(Me.labTimeDiff, resources.GetString("labTimeDiff.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labTimeDiff, CType(resources.GetObject("labTimeDiff.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labTimeDiff, resources.GetString("labTimeDiff.HelpString"))
        Me.labTimeDiff.Name = "labTimeDiff"
        Me.HelpProvider.SetShowHelp(Me.labTimeDiff, CType(resources.GetObject("labTimeDiff.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labTimeDiff, resources.GetString("labTimeDiff.ToolTip"))
        '
        'chkDateTimeOriginalSet
        '
        resources.ApplyResources(Me.chkDateTimeOriginalSet, "chkDateTimeOriginalSet")
        Me.chkDateTimeOriginalSet.Checked = True
        Me.chkDateTimeOriginalSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider.SetHelpKeyword(Me.chkDateTimeOriginalSet, resources.GetString("chkDateTimeOriginalSet.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDateTimeOriginalSet, CType(resources.GetObject("chkDateTimeOriginalSet.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkDateTimeOriginalSet, resources.GetString("chkDateTimeOriginalSet.HelpString"))
        Me.chkDateTimeOriginalSet.Name = "chkDateTimeOriginalSet"
        Me.HelpProvider.SetShowHelp(Me.chkDateTimeOriginalSet, CType(resources.GetObject("chkDateTimeOriginalSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDateTimeOriginalSet, resources.GetString("chkDateTimeOriginalSet.ToolTip"))
        Me.chkDateTimeOriginalSet.UseVisualStyleBackColor = True
        '
        'chkDateTimeDigitizedSet
        '
        resources.ApplyResources(Me.chkDateTimeDigitizedSet, "chkDateTimeDigitizedSet")
        Me.chkDateTimeDigitizedSet.Checked = True
        Me.chkDateTimeDigitizedSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider.SetHelpKeyword(Me.chkDateTimeDigitizedSet, resources.GetString("chkDateTimeDigitizedSet.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkDateTimeDigitizedSet, CType(resources.GetObject("chkDateTimeDigitizedSet.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkDateTimeDigitizedSet, resources.GetString("chkDateTimeDigitizedSet.HelpString"))
        Me.chkDateTimeDigitizedSet.Name = "chkDateTimeDigitizedSet"
        Me.HelpProvider.SetShowHelp(Me.chkDateTimeDigitizedSet, CType(resources.GetObject("chkDateTimeDigitizedSet.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkDateTimeDigitizedSet, resources.GetString("chkDateTimeDigitizedSet.ToolTip"))
        Me.chkDateTimeDigitizedSet.UseVisualStyleBackColor = True
        '
        'chkWriteRelativ
        '
        resources.ApplyResources(Me.chkWriteRelativ, "chkWriteRelativ")
        Me.chkWriteRelativ.Checked = True
        Me.chkWriteRelativ.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider.SetHelpKeyword(Me.chkWriteRelativ, resources.GetString("chkWriteRelativ.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.chkWriteRelativ, CType(resources.GetObject("chkWriteRelativ.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.chkWriteRelativ, resources.GetString("chkWriteRelativ.HelpString"))
        Me.chkWriteRelativ.Name = "chkWriteRelativ"
        Me.HelpProvider.SetShowHelp(Me.chkWriteRelativ, CType(resources.GetObject("chkWriteRelativ.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.chkWriteRelativ, resources.GetString("chkWriteRelativ.ToolTip"))
        Me.chkWriteRelativ.UseVisualStyleBackColor = True
        '
        'grpDestination
        '
        resources.ApplyResources(Me.grpDestination, "grpDestination")
        Me.tlpMaster.SetColumnSpan(Me.grpDestination, 3)
        Me.grpDestination.Controls.Add(Me.tlpDestination)
        Me.HelpProvider.SetHelpKeyword(Me.grpDestination, resources.GetString("grpDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.grpDestination, CType(resources.GetObject("grpDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.grpDestination, resources.GetString("grpDestination.HelpString"))
        Me.grpDestination.Name = "grpDestination"
        Me.HelpProvider.SetShowHelp(Me.grpDestination, CType(resources.GetObject("grpDestination.ShowHelp"), Boolean))
        Me.grpDestination.TabStop = False
        Me.ToolTip.SetToolTip(Me.grpDestination, resources.GetString("grpDestination.ToolTip"))
        '
        'tlpDestination
        '
        resources.ApplyResources(Me.tlpDestination, "tlpDestination")
        Me.tlpDestination.Controls.Add(Me.btnViewDestination, 1, 8)
        Me.tlpDestination.Controls.Add(Me.lstImageDestination, 0, 1)
        Me.tlpDestination.Controls.Add(Me.labArtistDestination, 1, 1)
        Me.tlpDestination.Controls.Add(Me.staArtistDestination, 2, 1)
        Me.tlpDestination.Controls.Add(Me.labMakeDestination, 1, 2)
        Me.tlpDestination.Controls.Add(Me.staMakeDestination, 2, 2)
        Me.tlpDestination.Controls.Add(Me.labModelDestination, 1, 3)
        Me.tlpDestination.Controls.Add(Me.staModelDestination, 2, 3)
        Me.tlpDestination.Controls.Add(Me.labFileChangeDestination, 1, 4)
        Me.tlpDestination.Controls.Add(Me.staFileChangeDestination, 2, 4)
        Me.tlpDestination.Controls.Add(Me.btnFileChangeDestination, 3, 4)
        Me.tlpDestination.Controls.Add(Me.labExifDateTimeDestination, 1, 5)
        Me.tlpDestination.Controls.Add(Me.staExifDateTimeDestination, 2, 5)
        Me.tlpDestination.Controls.Add(Me.btnExifDateTimeDestination, 3, 5)
        Me.tlpDestination.Controls.Add(Me.labExifDateTimeOriginalDestination, 1, 6)
        Me.tlpDestination.Controls.Add(Me.staExifDateTimeOriginalDestination, 2, 6)
        Me.tlpDestination.Controls.Add(Me.btnExifDateTimeOriginalDestination, 3, 6)
        Me.tlpDestination.Controls.Add(Me.labExifDateTimeDigitizedDestination, 1, 7)
        Me.tlpDestination.Controls.Add(Me.staExifDateTimeDigitizedDestination, 2, 7)
        Me.tlpDestination.Controls.Add(Me.btnExifDateTimeDigitizedDestination, 3, 7)
        Me.tlpDestination.Controls.Add(Me.staStatusDestination, 0, 0)
        Me.tlpDestination.Controls.Add(Me.staDirDestination, 1, 0)
        Me.tlpDestination.Controls.Add(Me.btnUpdateImageSelectionDestination, 3, 0)
        Me.tlpDestination.Controls.Add(Me.btnFilterArtistDestination, 3, 1)
        Me.tlpDestination.Controls.Add(Me.btnFilterMakeDestination, 3, 2)
        Me.tlpDestination.Controls.Add(Me.btnFilterModelDestination, 3, 3)
        Me.HelpProvider.SetHelpKeyword(Me.tlpDestination, resources.GetString("tlpDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.tlpDestination, CType(resources.GetObject("tlpDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.tlpDestination, resources.GetString("tlpDestination.HelpString"))
        Me.tlpDestination.Name = "tlpDestination"
        Me.HelpProvider.SetShowHelp(Me.tlpDestination, CType(resources.GetObject("tlpDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.tlpDestination, resources.GetString("tlpDestination.ToolTip"))
        '
        'btnViewDestination
        '
        resources.ApplyResources(Me.btnViewDestination, "btnViewDestination")
        Me.btnViewDestination.BackColor = System.Drawing.Color.White
        Me.btnViewDestination.CheckOnClick = True
        Me.tlpDestination.SetColumnSpan(Me.btnViewDestination, 3)
        Me.HelpProvider.SetHelpKeyword(Me.btnViewDestination, resources.GetString("btnViewDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnViewDestination, CType(resources.GetObject("btnViewDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnViewDestination, resources.GetString("btnViewDestination.HelpString"))
        Me.btnViewDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnViewDestination.Name = "btnViewDestination"
        Me.btnViewDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnViewDestination, CType(resources.GetObject("btnViewDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnViewDestination, resources.GetString("btnViewDestination.ToolTip"))
        Me.btnViewDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnViewDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnViewDestination.UseVisualStyleBackColor = False
        '
        'lstImageDestination
        '
        resources.ApplyResources(Me.lstImageDestination, "lstImageDestination")
        Me.lstImageDestination.ChangeEditedItemToPreferred = False
        Me.lstImageDestination.Dirty = False
        Me.lstImageDestination.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstImageDestination.DrawSelectedSeparateLines = True
        Me.HelpProvider.SetHelpKeyword(Me.lstImageDestination, resources.GetString("lstImageDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.lstImageDestination, CType(resources.GetObject("lstImageDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.lstImageDestination, resources.GetString("lstImageDestination.HelpString"))
        Me.lstImageDestination.ImagePlaceWidth = 83
        Me.lstImageDestination.ImageSize = New System.Drawing.Size(80, 80)
        Me.lstImageDestination.Name = "lstImageDestination"
        Me.tlpDestination.SetRowSpan(Me.lstImageDestination, 8)
        Me.lstImageDestination.SelectedBackColor = System.Drawing.Color.Gold
        Me.lstImageDestination.SelectedForeColor = System.Drawing.Color.Black
        Me.lstImageDestination.SelectedItemTogglePreferredOnDoubleClick = False
        Me.HelpProvider.SetShowHelp(Me.lstImageDestination, CType(resources.GetObject("lstImageDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.lstImageDestination, resources.GetString("lstImageDestination.ToolTip"))
        '
        'labArtistDestination
        '
        resources.ApplyResources(Me.labArtistDestination, "labArtistDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labArtistDestination, resources.GetString("labArtistDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labArtistDestination, CType(resources.GetObject("labArtistDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labArtistDestination, resources.GetString("labArtistDestination.HelpString"))
        Me.labArtistDestination.Name = "labArtistDestination"
        Me.HelpProvider.SetShowHelp(Me.labArtistDestination, CType(resources.GetObject("labArtistDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labArtistDestination, resources.GetString("labArtistDestination.ToolTip"))
        '
        'staArtistDestination
        '
        resources.ApplyResources(Me.staArtistDestination, "staArtistDestination")
        Me.staArtistDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staArtistDestination, resources.GetString("staArtistDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staArtistDestination, CType(resources.GetObject("staArtistDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staArtistDestination, resources.GetString("staArtistDestination.HelpString"))
        Me.staArtistDestination.Name = "staArtistDestination"
        Me.HelpProvider.SetShowHelp(Me.staArtistDestination, CType(resources.GetObject("staArtistDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staArtistDestination, resources.GetString("staArtistDestination.ToolTip"))
        '
        'labMakeDestination
        '
        resources.ApplyResources(Me.labMakeDestination, "labMakeDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labMakeDestination, resources.GetString("labMakeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labMakeDestination, CType(resources.GetObject("labMakeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labMakeDestination, resources.GetString("labMakeDestination.HelpString"))
        Me.labMakeDestination.Name = "labMakeDestination"
        Me.HelpProvider.SetShowHelp(Me.labMakeDestination, CType(resources.GetObject("labMakeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labMakeDestination, resources.GetString("labMakeDestination.ToolTip"))
        '
        'staMakeDestination
        '
        resources.ApplyResources(Me.staMakeDestination, "staMakeDestination")
        Me.staMakeDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staMakeDestination, resources.GetString("staMakeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staMakeDestination, CType(resources.GetObject("staMakeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staMakeDestination, resources.GetString("staMakeDestination.HelpString"))
        Me.staMakeDestination.Name = "staMakeDestination"
        Me.HelpProvider.SetShowHelp(Me.staMakeDestination, CType(resources.GetObject("staMakeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staMakeDestination, resources.GetString("staMakeDestination.ToolTip"))
        '
        'labModelDestination
        '
        resources.ApplyResources(Me.labModelDestination, "labModelDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labModelDestination, resources.GetString("labModelDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labModelDestination, CType(resources.GetObject("labModelDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labModelDestination, resources.GetString("labModelDestination.HelpString"))
        Me.labModelDestination.Name = "labModelDestination"
        Me.HelpProvider.SetShowHelp(Me.labModelDestination, CType(resources.GetObject("labModelDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labModelDestination, resources.GetString("labModelDestination.ToolTip"))
        '
        'staModelDestination
        '
        resources.ApplyResources(Me.staModelDestination, "staModelDestination")
        Me.staModelDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staModelDestination, resources.GetString("staModelDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staModelDestination, CType(resources.GetObject("staModelDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staModelDestination, resources.GetString("staModelDestination.HelpString"))
        Me.staModelDestination.Name = "staModelDestination"
        Me.HelpProvider.SetShowHelp(Me.staModelDestination, CType(resources.GetObject("staModelDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staModelDestination, resources.GetString("staModelDestination.ToolTip"))
        '
        'labFileChangeDestination
        '
        resources.ApplyResources(Me.labFileChangeDestination, "labFileChangeDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labFileChangeDestination, resources.GetString("labFileChangeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labFileChangeDestination, CType(resources.GetObject("labFileChangeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labFileChangeDestination, resources.GetString("labFileChangeDestination.HelpString"))
        Me.labFileChangeDestination.Name = "labFileChangeDestination"
        Me.HelpProvider.SetShowHelp(Me.labFileChangeDestination, CType(resources.GetObject("labFileChangeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labFileChangeDestination, resources.GetString("labFileChangeDestination.ToolTip"))
        '
        'staFileChangeDestination
        '
        resources.ApplyResources(Me.staFileChangeDestination, "staFileChangeDestination")
        Me.staFileChangeDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staFileChangeDestination, resources.GetString("staFileChangeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staFileChangeDestination, CType(resources.GetObject("staFileChangeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staFileChangeDestination, resources.GetString("staFileChangeDestination.HelpString"))
        Me.staFileChangeDestination.Name = "staFileChangeDestination"
        Me.HelpProvider.SetShowHelp(Me.staFileChangeDestination, CType(resources.GetObject("staFileChangeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staFileChangeDestination, resources.GetString("staFileChangeDestination.ToolTip"))
        '
        'btnFileChangeDestination
        '
        resources.ApplyResources(Me.btnFileChangeDestination, "btnFileChangeDestination")
        Me.btnFileChangeDestination.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnFileChangeDestination, resources.GetString("btnFileChangeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFileChangeDestination, CType(resources.GetObject("btnFileChangeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFileChangeDestination, resources.GetString("btnFileChangeDestination.HelpString"))
        Me.btnFileChangeDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFileChangeDestination.Name = "btnFileChangeDestination"
        Me.btnFileChangeDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFileChangeDestination, CType(resources.GetObject("btnFileChangeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnFileChangeDestination, resources.GetString("btnFileChangeDestination.ToolTip"))
        Me.btnFileChangeDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFileChangeDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFileChangeDestination.UseVisualStyleBackColor = False
        '
        'labExifDateTimeDestination
        '
        resources.ApplyResources(Me.labExifDateTimeDestination, "labExifDateTimeDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeDestination, resources.GetString("labExifDateTimeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeDestination, CType(resources.GetObject("labExifDateTimeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeDestination, resources.GetString("labExifDateTimeDestination.HelpString"))
        Me.labExifDateTimeDestination.Name = "labExifDateTimeDestination"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeDestination, CType(resources.GetObject("labExifDateTimeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeDestination, resources.GetString("labExifDateTimeDestination.ToolTip"))
        '
        'staExifDateTimeDestination
        '
        resources.ApplyResources(Me.staExifDateTimeDestination, "staExifDateTimeDestination")
        Me.staExifDateTimeDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeDestination, resources.GetString("staExifDateTimeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeDestination, CType(resources.GetObject("staExifDateTimeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeDestination, resources.GetString("staExifDateTimeDestination.HelpString"))
        Me.staExifDateTimeDestination.Name = "staExifDateTimeDestination"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeDestination, CType(resources.GetObject("staExifDateTimeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeDestination, resources.GetString("staExifDateTimeDestination.ToolTip"))
        '
        'btnExifDateTimeDestination
        '
        resources.ApplyResources(Me.btnExifDateTimeDestination, "btnExifDateTimeDestination")
        Me.btnExifDateTimeDestination.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeDestination, resources.GetString("btnExifDateTimeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeDestination, CType(resources.GetObject("btnExifDateTimeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeDestination, resources.GetString("btnExifDateTimeDestination.HelpString"))
        Me.btnExifDateTimeDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeDestination.Name = "btnExifDateTimeDestination"
        Me.btnExifDateTimeDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeDestination, CType(resources.GetObject("btnExifDateTimeDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeDestination, resources.GetString("btnExifDateTimeDestination.ToolTip"))
        Me.btnExifDateTimeDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDestination.UseVisualStyleBackColor = False
        '
        'labExifDateTimeOriginalDestination
        '
        resources.ApplyResources(Me.labExifDateTimeOriginalDestination, "labExifDateTimeOriginalDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeOriginalDestination, resources.GetString("labExifDateTimeOriginalDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeOriginalDestination, CType(resources.GetObject("labExifDateTimeOriginalDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeOriginalDestination, resources.GetString("labExifDateTimeOriginalDestination.HelpString"))
        Me.labExifDateTimeOriginalDestination.Name = "labExifDateTimeOriginalDestination"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeOriginalDestination, CType(resources.GetObject("labExifDateTimeOriginalDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeOriginalDestination, resources.GetString("labExifDateTimeOriginalDestination.ToolTip"))
        '
        'staExifDateTimeOriginalDestination
        '
        resources.ApplyResources(Me.staExifDateTimeOriginalDestination, "staExifDateTimeOriginalDestination")
        Me.staExifDateTimeOriginalDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeOriginalDestination, resources.GetString("staExifDateTimeOriginalDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeOriginalDestination, CType(resources.GetObject("staExifDateTimeOriginalDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeOriginalDestination, resources.GetString("staExifDateTimeOriginalDestination.HelpString"))
        Me.staExifDateTimeOriginalDestination.Name = "staExifDateTimeOriginalDestination"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeOriginalDestination, CType(resources.GetObject("staExifDateTimeOriginalDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeOriginalDestination, resources.GetString("staExifDateTimeOriginalDestination.ToolTip"))
        '
        'btnExifDateTimeOriginalDestination
        '
        resources.ApplyResources(Me.btnExifDateTimeOriginalDestination, "btnExifDateTimeOriginalDestination")
        Me.btnExifDateTimeOriginalDestination.BackColor = System.Drawing.Color.Gold
        Me.btnExifDateTimeOriginalDestination.ForeColor = System.Drawing.Color.Maroon
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeOriginalDestination, resources.GetString("btnExifDateTimeOriginalDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeOriginalDestination, CType(resources.GetObject("btnExifDateTimeOriginalDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeOriginalDestination, resources.GetString("btnExifDateTimeOriginalDestination.HelpString"))
        Me.btnExifDateTimeOriginalDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeOriginalDestination.Image = Global.My.Resources.Resources.Reset12
        Me.btnExifDateTimeOriginalDestination.Name = "btnExifDateTimeOriginalDestination"
        Me.btnExifDateTimeOriginalDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeOriginalDestination, CType(resources.GetObject("btnExifDateTimeOriginalDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeOriginalDestination, resources.GetString("btnExifDateTimeOriginalDestination.ToolTip"))
        Me.btnExifDateTimeOriginalDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeOriginalDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeOriginalDestination.UseVisualStyleBackColor = False
        '
        'labExifDateTimeDigitizedDestination
        '
        resources.ApplyResources(Me.labExifDateTimeDigitizedDestination, "labExifDateTimeDigitizedDestination")
        Me.HelpProvider.SetHelpKeyword(Me.labExifDateTimeDigitizedDestination, resources.GetString("labExifDateTimeDigitizedDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.labExifDateTimeDigitizedDestination, CType(resources.GetObject("labExifDateTimeDigitizedDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.labExifDateTimeDigitizedDestination, resources.GetString("labExifDateTimeDigitizedDestination.HelpString"))
        Me.labExifDateTimeDigitizedDestination.Name = "labExifDateTimeDigitizedDestination"
        Me.HelpProvider.SetShowHelp(Me.labExifDateTimeDigitizedDestination, CType(resources.GetObject("labExifDateTimeDigitizedDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.labExifDateTimeDigitizedDestination, resources.GetString("labExifDateTimeDigitizedDestination.ToolTip"))
        '
        'staExifDateTimeDigitizedDestination
        '
        resources.ApplyResources(Me.staExifDateTimeDigitizedDestination, "staExifDateTimeDigitizedDestination")
        Me.staExifDateTimeDigitizedDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staExifDateTimeDigitizedDestination, resources.GetString("staExifDateTimeDigitizedDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staExifDateTimeDigitizedDestination, CType(resources.GetObject("staExifDateTimeDigitizedDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staExifDateTimeDigitizedDestination, resources.GetString("staExifDateTimeDigitizedDestination.HelpString"))
        Me.staExifDateTimeDigitizedDestination.Name = "staExifDateTimeDigitizedDestination"
        Me.HelpProvider.SetShowHelp(Me.staExifDateTimeDigitizedDestination, CType(resources.GetObject("staExifDateTimeDigitizedDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staExifDateTimeDigitizedDestination, resources.GetString("staExifDateTimeDigitizedDestination.ToolTip"))
        '
        'btnExifDateTimeDigitizedDestination
        '
        resources.ApplyResources(Me.btnExifDateTimeDigitizedDestination, "btnExifDateTimeDigitizedDestination")
        Me.btnExifDateTimeDigitizedDestination.BackColor = System.Drawing.SystemColors.Control
        Me.HelpProvider.SetHelpKeyword(Me.btnExifDateTimeDigitizedDestination, resources.GetString("btnExifDateTimeDigitizedDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnExifDateTimeDigitizedDestination, CType(resources.GetObject("btnExifDateTimeDigitizedDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnExifDateTimeDigitizedDestination, resources.GetString("btnExifDateTimeDigitizedDestination.HelpString"))
        Me.btnExifDateTimeDigitizedDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnExifDateTimeDigitizedDestination.Name = "btnExifDateTimeDigitizedDestination"
        Me.btnExifDateTimeDigitizedDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnExifDateTimeDigitizedDestination, CType(resources.GetObject("btnExifDateTimeDigitizedDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.btnExifDateTimeDigitizedDestination, resources.GetString("btnExifDateTimeDigitizedDestination.ToolTip"))
        Me.btnExifDateTimeDigitizedDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDigitizedDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnExifDateTimeDigitizedDestination.UseVisualStyleBackColor = False
        '
        'staStatusDestination
        '
        resources.ApplyResources(Me.staStatusDestination, "staStatusDestination")
        Me.staStatusDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HelpProvider.SetHelpKeyword(Me.staStatusDestination, resources.GetString("staStatusDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staStatusDestination, CType(resources.GetObject("staStatusDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staStatusDestination, resources.GetString("staStatusDestination.HelpString"))
        Me.staStatusDestination.Name = "staStatusDestination"
        Me.HelpProvider.SetShowHelp(Me.staStatusDestination, CType(resources.GetObject("staStatusDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staStatusDestination, resources.GetString("staStatusDestination.ToolTip"))
        '
        'staDirDestination
        '
        resources.ApplyResources(Me.staDirDestination, "staDirDestination")
        Me.staDirDestination.AutoEllipsis = True
        Me.staDirDestination.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tlpDestination.SetColumnSpan(Me.staDirDestination, 2)
        Me.HelpProvider.SetHelpKeyword(Me.staDirDestination, resources.GetString("staDirDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.staDirDestination, CType(resources.GetObject("staDirDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.staDirDestination, resources.GetString("staDirDestination.HelpString"))
        Me.staDirDestination.Name = "staDirDestination"
        Me.HelpProvider.SetShowHelp(Me.staDirDestination, CType(resources.GetObject("staDirDestination.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me.staDirDestination, resources.GetString("staDirDestination.ToolTip"))
        '
        'btnUpdateImageSelectionDestination
        '
        resources.ApplyResources(Me.btnUpdateImageSelectionDestination, "btnUpdateImageSelectionDestination")
        Me.btnUpdateImageSelectionDestination.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnUpdateImageSelectionDestination.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnUpdateImageSelectionDestination, resources.GetString("btnUpdateImageSelectionDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnUpdateImageSelectionDestination, CType(resources.GetObject("btnUpdateImageSelectionDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnUpdateImageSelectionDestination, resources.GetString("btnUpdateImageSelectionDestination.HelpString"))
        Me.btnUpdateImageSelectionDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnUpdateImageSelectionDestination.Name = "btnUpdateImageSelectionDestination"
        Me.btnUpdateImageSelectionDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnUpdateImageSelectionDestination, CType(resources.GetObject("btnUpdateImageSelectionDestination.ShowHelp"), Boolean))
        Me.btnUpdateImageSelectionDestination.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnUpdateImageSelectionDestination, resources.GetString("btnUpdateImageSelectionDestination.ToolTip"))
        Me.btnUpdateImageSelectionDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnUpdateImageSelectionDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnUpdateImageSelectionDestination.UseVisualStyleBackColor = False
        '
        'btnFilterArtistDestination
        '
        resources.ApplyResources(Me.btnFilterArtistDestination, "btnFilterArtistDestination")
        Me.btnFilterArtistDestination.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterArtistDestination.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterArtistDestination, resources.GetString("btnFilterArtistDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterArtistDestination, CType(resources.GetObject("btnFilterArtistDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterArtistDestination, resources.GetString("btnFilterArtistDestination.HelpString"))
        Me.btnFilterArtistDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterArtistDestination.Name = "btnFilterArtistDestination"
        Me.btnFilterArtistDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterArtistDestination, CType(resources.GetObject("btnFilterArtistDestination.ShowHelp"), Boolean))
        Me.btnFilterArtistDestination.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterArtistDestination, resources.GetString("btnFilterArtistDestination.ToolTip"))
        Me.btnFilterArtistDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterArtistDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterArtistDestination.UseVisualStyleBackColor = False
        '
        'btnFiltermakeDestination
        '
        resources.ApplyResources(Me.btnFilterMakeDestination, "btnFiltermakeDestination")
        Me.btnFilterMakeDestination.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterMakeDestination.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterMakeDestination, resources.GetString("btnFilterMakeDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterMakeDestination, CType(resources.GetObject("btnFilterMakeDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterMakeDestination, resources.GetString("btnFilterMakeDestination.HelpString"))
        Me.btnFilterMakeDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterMakeDestination.Name = "btnFiltermakeDestination"
        Me.btnFilterMakeDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterMakeDestination, CType(resources.GetObject("btnFiltermakeDestination.ShowHelp"), Boolean))
        Me.btnFilterMakeDestination.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterMakeDestination, resources.GetString("btnFiltermakeDestination.ToolTip"))
        Me.btnFilterMakeDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterMakeDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterMakeDestination.UseVisualStyleBackColor = False
        '
        'btnFilterModelDestination
        '
        resources.ApplyResources(Me.btnFilterModelDestination, "btnFilterModelDestination")
        Me.btnFilterModelDestination.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnFilterModelDestination.ForeColor = System.Drawing.Color.White
        Me.HelpProvider.SetHelpKeyword(Me.btnFilterModelDestination, resources.GetString("btnFilterModelDestination.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.btnFilterModelDestination, CType(resources.GetObject("btnFilterModelDestination.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.btnFilterModelDestination, resources.GetString("btnFilterModelDestination.HelpString"))
        Me.btnFilterModelDestination.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnFilterModelDestination.Name = "btnFilterModelDestination"
        Me.btnFilterModelDestination.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.HelpProvider.SetShowHelp(Me.btnFilterModelDestination, CType(resources.GetObject("btnFilterModelDestination.ShowHelp"), Boolean))
        Me.btnFilterModelDestination.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.ToolTip.SetToolTip(Me.btnFilterModelDestination, resources.GetString("btnFilterModelDestination.ToolTip"))
        Me.btnFilterModelDestination.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnFilterModelDestination.UserResize = New System.Drawing.Size(0, 0)
        Me.btnFilterModelDestination.UseVisualStyleBackColor = False
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'frmTimeSerialEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.Name = "frmTimeSerialEdit"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.tlpMaster.ResumeLayout(False)
        Me.grpReference.ResumeLayout(False)
        Me.tlpReference.ResumeLayout(False)
        Me.tlpReference.PerformLayout()
        Me.grpWork.ResumeLayout(False)
        Me.tlpTimeSet.ResumeLayout(False)
        Me.tlpTimeSet.PerformLayout()
        Me.grpDestination.ResumeLayout(False)
        Me.tlpDestination.ResumeLayout(False)
        Me.tlpDestination.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
