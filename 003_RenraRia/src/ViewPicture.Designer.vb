Partial Class ViewPicture
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ViewPicture))
        Me.ToolStripPicture = New System.Windows.Forms.ToolStrip()
        Me.DropDownZoom = New System.Windows.Forms.ToolStripDropDownButton()
        Me.InFensterEinpassenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom_Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.Zoom1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtStatus = New WPToolstripTextBox()
        Me.tscImagePage = New ToolStripWPComboBox()
        Me.tsbRotate = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmRotateRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmRotateLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbFaceDetectMaster = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmFDStandard = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFDSmallGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFDLargeGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFDBigGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFDIndividual = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSaveSpecial = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuSaveViewPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveViewPictureWithAreas = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepSave1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSaveSelectedAreaAsPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAllFacesAsPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAllPetAreasAsPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbCopy = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuCopyPicture = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopySep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyFigures = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyFacialAreas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyPetAreas = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssCopyUser = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopySelectedAreas = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsbPaste = New System.Windows.Forms.ToolStripButton()
        Me.Rating = New ToolstripRating()
        Me.tsbTopMost = New System.Windows.Forms.ToolStripButton()
        Me.tscRenderQuality = New ToolStripWPComboBox()
        Me.tsbInverse = New System.Windows.Forms.ToolStripButton()
        Me.ImageView = New WPImage()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.staFile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staMousePos = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staFigure = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staSize = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslSelection = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmSelectionDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmSelectionProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmHighlightingSelectedFigure = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscHighLightingValue = New System.Windows.Forms.ToolStripComboBox()
        Me.tsmViewAllFiguresInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepSelection1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewSubjectArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRectangleSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCircleSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepSelection2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewAFFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewActiveAFFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewFaceDetect = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepSelection3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAFDataMirrorVertical = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAFDataRotate180Degrees = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepSelection4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewMWGAFFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertAllAFFieldstoXMP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertActiveAFFieldstoXMP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAFFieldsXMPDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewMWGActiveAFFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewMWGFaceFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMWGFaceDrawRect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMWGFaceDrawCircle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFaceAreaXMPDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewMWGPetFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMWGPetDrawRect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMWGPetDrawCircle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPetAreaXMPDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewMWGBarCodeFields = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMWGBarCodeDrawRect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBarCodeXMPDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tslSelectionAdd = New System.Windows.Forms.ToolStripSplitButton()
        Me.tsmCircleSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmRectSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepAdd1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmAddExifSubjectArea = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmAddMWGFace = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmAddMWGPet = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmAddMWGBarcode = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepAdd2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmFaceAutomatic = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFaceAutomaticProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmFaceDefault = New System.Windows.Forms.ToolStripMenuItem()
        Me.SepFaceSplitStart = New System.Windows.Forms.ToolStripSeparator()
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.ImageViewContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctsmStartDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepContext1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctsmDeleteSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctsmSaveSelection2ImageFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctsmSaveSelectionImage2Clipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ToolStripPicture.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.tlpMaster.SuspendLayout()
        Me.ImageViewContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripPicture
        '
        resources.ApplyResources(Me.ToolStripPicture, "ToolStripPicture")
        Me.ToolStripPicture.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripPicture.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStripPicture.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DropDownZoom, Me.txtStatus, Me.tscImagePage, Me.tsbRotate, Me.tsbFaceDetectMaster, Me.btnSaveSpecial, Me.tsbCopy, Me.tsbPaste, Me.Rating, Me.tsbTopMost, Me.tscRenderQuality, Me.tsbInverse})
        Me.ToolStripPicture.Name = "ToolStripPicture"
        Me.HelpProvider.SetShowHelp(Me.ToolStripPicture, CType(resources.GetObject("ToolStripPicture.ShowHelp"), Boolean))
        Me.ToolStripPicture.Stretch = True
        '
        'DropDownZoom
        '
        Me.DropDownZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DropDownZoom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InFensterEinpassenToolStripMenuItem, Me.Zoom_Separator, Me.Zoom1, Me.Zoom2, Me.Zoom3, Me.Zoom4, Me.Zoom5})
        Me.DropDownZoom.Image = Global.My.Resources.Graphics.Zoom
        resources.ApplyResources(Me.DropDownZoom, "DropDownZoom")
        Me.DropDownZoom.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.DropDownZoom.Name = "DropDownZoom"
        '
        'InFensterEinpassenToolStripMenuItem
        '
        Me.InFensterEinpassenToolStripMenuItem.Checked = True
        Me.InFensterEinpassenToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.InFensterEinpassenToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.InFensterEinpassenToolStripMenuItem.Name = "InFensterEinpassenToolStripMenuItem"
        resources.ApplyResources(Me.InFensterEinpassenToolStripMenuItem, "InFensterEinpassenToolStripMenuItem")
        '
        'Zoom_Separator
        '
        Me.Zoom_Separator.Name = "Zoom_Separator"
        resources.ApplyResources(Me.Zoom_Separator, "Zoom_Separator")
        '
        'Zoom1
        '
        Me.Zoom1.Name = "Zoom1"
        resources.ApplyResources(Me.Zoom1, "Zoom1")
        '
        'Zoom2
        '
        Me.Zoom2.Name = "Zoom2"
        resources.ApplyResources(Me.Zoom2, "Zoom2")
        '
        'Zoom3
        '
        Me.Zoom3.Name = "Zoom3"
        resources.ApplyResources(Me.Zoom3, "Zoom3")
        '
        'Zoom4
        '
        Me.Zoom4.Name = "Zoom4"
        resources.ApplyResources(Me.Zoom4, "Zoom4")
        '
        'Zoom5
        '
        Me.Zoom5.Name = "Zoom5"
        resources.ApplyResources(Me.Zoom5, "Zoom5")
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtStatus, "txtStatus")
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.txtStatus.Name = "txtStatus"
        '
        'tscImagePage
        '
        Me.tscImagePage.AutoToolTip = True
        Me.tscImagePage.BackColor = System.Drawing.Color.Silver
        Me.tscImagePage.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscImagePage.DefaultHeight = 28
        Me.tscImagePage.DrawSelectedSeparateLines = True
        resources.ApplyResources(Me.tscImagePage, "tscImagePage")
        Me.tscImagePage.ForeColor = System.Drawing.Color.White
        Me.tscImagePage.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.tscImagePage.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscImagePage.IntegralHeight = False
        Me.tscImagePage.ItemHeight = 16
        Me.tscImagePage.ListSelectedBackColor = System.Drawing.Color.Silver
        Me.tscImagePage.ListSelectedForeColor = System.Drawing.Color.Black
        Me.tscImagePage.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tscImagePage.Name = "tscImagePage"
        Me.tscImagePage.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tscImagePage.StringItems = New String(-1) {}
        Me.tscImagePage.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        '
        'tsbRotate
        '
        Me.tsbRotate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRotate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmRotateRight, Me.tsmRotateLeft})
        Me.tsbRotate.Image = Global.My.Resources.Graphics.RotateRight
        resources.ApplyResources(Me.tsbRotate, "tsbRotate")
        Me.tsbRotate.Name = "tsbRotate"
        '
        'tsmRotateRight
        '
        Me.tsmRotateRight.Image = Global.My.Resources.Graphics.RotateRight
        Me.tsmRotateRight.Name = "tsmRotateRight"
        resources.ApplyResources(Me.tsmRotateRight, "tsmRotateRight")
        '
        'tsmRotateLeft
        '
        Me.tsmRotateLeft.Image = Global.My.Resources.Graphics.RotateLeft
        Me.tsmRotateLeft.Name = "tsmRotateLeft"
        resources.ApplyResources(Me.tsmRotateLeft, "tsmRotateLeft")
        '
        'tsbFaceDetectMaster
        '
        Me.tsbFaceDetectMaster.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFaceDetectMaster.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFDStandard, Me.tsmFDSmallGroup, Me.tsmFDLargeGroup, Me.tsmFDBigGroup, Me.tsmFDIndividual})
        Me.tsbFaceDetectMaster.Image = Global.My.Resources.Graphics.SearchPaar
        Me.tsbFaceDetectMaster.Name = "tsbFaceDetectMaster"
        resources.ApplyResources(Me.tsbFaceDetectMaster, "tsbFaceDetectMaster")
        '
        'tsmFDStandard
        '
        Me.tsmFDStandard.Image = Global.My.Resources.Graphics.SearchPaar
        Me.tsmFDStandard.Name = "tsmFDStandard"
        resources.ApplyResources(Me.tsmFDStandard, "tsmFDStandard")
        '
        'tsmFDSmallGroup
        '
        Me.tsmFDSmallGroup.Image = Global.My.Resources.Graphics.SearchKlGruppe
        Me.tsmFDSmallGroup.Name = "tsmFDSmallGroup"
        resources.ApplyResources(Me.tsmFDSmallGroup, "tsmFDSmallGroup")
        '
        'tsmFDLargeGroup
        '
        Me.tsmFDLargeGroup.Image = Global.My.Resources.Graphics.SearchGruppe
        Me.tsmFDLargeGroup.Name = "tsmFDLargeGroup"
        resources.ApplyResources(Me.tsmFDLargeGroup, "tsmFDLargeGroup")
        '
        'tsmFDBigGroup
        '
        Me.tsmFDBigGroup.Image = Global.My.Resources.Graphics.SearchGrGruppe
        Me.tsmFDBigGroup.Name = "tsmFDBigGroup"
        resources.ApplyResources(Me.tsmFDBigGroup, "tsmFDBigGroup")
        '
        'tsmFDIndividual
        '
        Me.tsmFDIndividual.Image = Global.My.Resources.Graphics.SearchPerson
        Me.tsmFDIndividual.Name = "tsmFDIndividual"
        resources.ApplyResources(Me.tsmFDIndividual, "tsmFDIndividual")
        '
        'btnSaveSpecial
        '
        Me.btnSaveSpecial.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveSpecial.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSaveViewPicture, Me.mnuSaveViewPictureWithAreas, Me.SepSave1, Me.mnuSaveSelectedAreaAsPicture, Me.mnuSaveAllFacesAsPicture, Me.mnuSaveAllPetAreasAsPicture})
        Me.btnSaveSpecial.Image = Global.My.Resources.Graphics.SaveAs
        resources.ApplyResources(Me.btnSaveSpecial, "btnSaveSpecial")
        Me.btnSaveSpecial.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.btnSaveSpecial.Name = "btnSaveSpecial"
        '
        'mnuSaveViewPicture
        '
        Me.mnuSaveViewPicture.Name = "mnuSaveViewPicture"
        resources.ApplyResources(Me.mnuSaveViewPicture, "mnuSaveViewPicture")
        '
        'mnuSaveViewPictureWithAreas
        '
        Me.mnuSaveViewPictureWithAreas.Name = "mnuSaveViewPictureWithAreas"
        resources.ApplyResources(Me.mnuSaveViewPictureWithAreas, "mnuSaveViewPictureWithAreas")
        '
        'SepSave1
        '
        Me.SepSave1.Name = "SepSave1"
        resources.ApplyResources(Me.SepSave1, "SepSave1")
        '
        'mnuSaveSelectedAreaAsPicture
        '
        Me.mnuSaveSelectedAreaAsPicture.Name = "mnuSaveSelectedAreaAsPicture"
        resources.ApplyResources(Me.mnuSaveSelectedAreaAsPicture, "mnuSaveSelectedAreaAsPicture")
        '
        'mnuSaveAllFacesAsPicture
        '
        Me.mnuSaveAllFacesAsPicture.Name = "mnuSaveAllFacesAsPicture"
        resources.ApplyResources(Me.mnuSaveAllFacesAsPicture, "mnuSaveAllFacesAsPicture")
        '
        'mnuSaveAllPetAreasAsPicture
        '
        Me.mnuSaveAllPetAreasAsPicture.Name = "mnuSaveAllPetAreasAsPicture"
        resources.ApplyResources(Me.mnuSaveAllPetAreasAsPicture, "mnuSaveAllPetAreasAsPicture")
        '
        'tsbCopy
        '
        Me.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCopy.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyPicture, Me.mnuCopySep1, Me.mnuCopyFigures, Me.mnuCopyFacialAreas, Me.mnuCopyPetAreas, Me.tssCopyUser, Me.mnuCopySelectedAreas})
        Me.tsbCopy.Image = Global.My.Resources.Graphics.PicCopy
        resources.ApplyResources(Me.tsbCopy, "tsbCopy")
        Me.tsbCopy.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbCopy.Name = "tsbCopy"
        '
        'mnuCopyPicture
        '
        Me.mnuCopyPicture.Image = Global.My.Resources.Graphics.PicCopy
        Me.mnuCopyPicture.Name = "mnuCopyPicture"
        resources.ApplyResources(Me.mnuCopyPicture, "mnuCopyPicture")
        '
        'mnuCopySep1
        '
        Me.mnuCopySep1.Name = "mnuCopySep1"
        resources.ApplyResources(Me.mnuCopySep1, "mnuCopySep1")
        '
        'mnuCopyFigures
        '
        Me.mnuCopyFigures.Image = Global.My.Resources.Graphics.RectCopy
        Me.mnuCopyFigures.Name = "mnuCopyFigures"
        resources.ApplyResources(Me.mnuCopyFigures, "mnuCopyFigures")
        '
        'mnuCopyFacialAreas
        '
        Me.mnuCopyFacialAreas.Image = Global.My.Resources.Graphics.FaceCopy
        Me.mnuCopyFacialAreas.Name = "mnuCopyFacialAreas"
        resources.ApplyResources(Me.mnuCopyFacialAreas, "mnuCopyFacialAreas")
        '
        'mnuCopyPetAreas
        '
        Me.mnuCopyPetAreas.Image = Global.My.Resources.Graphics.PetCopy
        Me.mnuCopyPetAreas.Name = "mnuCopyPetAreas"
        resources.ApplyResources(Me.mnuCopyPetAreas, "mnuCopyPetAreas")
        '
        'tssCopyUser
        '
        Me.tssCopyUser.Name = "tssCopyUser"
        resources.ApplyResources(Me.tssCopyUser, "tssCopyUser")
        '
        'mnuCopySelectedAreas
        '
        Me.mnuCopySelectedAreas.Image = Global.My.Resources.Graphics.CopyDetail
        Me.mnuCopySelectedAreas.Name = "mnuCopySelectedAreas"
        resources.ApplyResources(Me.mnuCopySelectedAreas, "mnuCopySelectedAreas")
        '
        'tsbPaste
        '
        Me.tsbPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPaste.Image = Global.My.Resources.Graphics.Paste
        resources.ApplyResources(Me.tsbPaste, "tsbPaste")
        Me.tsbPaste.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbPaste.Name = "tsbPaste"
        '
        'Rating
        '
        resources.ApplyResources(Me.Rating, "Rating")
        Me.Rating.BackColor = System.Drawing.Color.Silver
        Me.Rating.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.Rating.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.Rating.Name = "Rating"
        Me.Rating.Rating = CType(0, Short)
        Me.Rating.RatingPercent = 0R
        Me.Rating.StarColor = System.Drawing.Color.Gold
        '
        'tsbTopMost
        '
        Me.tsbTopMost.Checked = True
        Me.tsbTopMost.CheckOnClick = True
        Me.tsbTopMost.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbTopMost.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTopMost.Image = Global.My.Resources.Graphics.YellowPin
        resources.ApplyResources(Me.tsbTopMost, "tsbTopMost")
        Me.tsbTopMost.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbTopMost.Name = "tsbTopMost"
        '
        'tscRenderQuality
        '
        Me.tscRenderQuality.AutoToolTip = True
        Me.tscRenderQuality.BackColor = System.Drawing.Color.Silver
        Me.tscRenderQuality.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscRenderQuality.DefaultHeight = 28
        Me.tscRenderQuality.DrawSelectedSeparateLines = True
        resources.ApplyResources(Me.tscRenderQuality, "tscRenderQuality")
        Me.tscRenderQuality.ForeColor = System.Drawing.Color.White
        Me.tscRenderQuality.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.tscRenderQuality.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscRenderQuality.IntegralHeight = False
        Me.tscRenderQuality.ItemHeight = 16
        Me.tscRenderQuality.ListSelectedBackColor = System.Drawing.Color.Silver
        Me.tscRenderQuality.ListSelectedForeColor = System.Drawing.Color.Black
        Me.tscRenderQuality.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tscRenderQuality.Name = "tscRenderQuality"
        Me.tscRenderQuality.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tscRenderQuality.StringItems = New String(-1) {}
        Me.tscRenderQuality.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        '
        'tsbInverse
        '
        Me.tsbInverse.CheckOnClick = True
        Me.tsbInverse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInverse.Image = Global.My.Resources.Graphics.invert_colors
        resources.ApplyResources(Me.tsbInverse, "tsbInverse")
        Me.tsbInverse.Margin = New System.Windows.Forms.Padding(0, 2, 1, 3)
        Me.tsbInverse.Name = "tsbInverse"
        '
        'ImageView
        '
        Me.ImageView.AttachMouseWheelRedirector = True
        Me.ImageView.BackColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.ImageView, "ImageView")
        Me.ImageView.FrameBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ImageView.FrameForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.HelpProvider.SetHelpKeyword(Me.ImageView, resources.GetString("ImageView.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ImageView, CType(resources.GetObject("ImageView.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.ImageView.HighLightingSelectedFigure = True
        Me.ImageView.Inverse = False
        Me.ImageView.Name = "ImageView"
        Me.ImageView.ShowFigures = True
        Me.HelpProvider.SetShowHelp(Me.ImageView, CType(resources.GetObject("ImageView.ShowHelp"), Boolean))
        Me.ImageView.WorkFigures = True
        Me.ImageView.WorkFont = "DinaText"
        Me.ImageView.WorkFontSize = 80.0!
        Me.ImageView.WorkPenWidth = 10.0!
        Me.ImageView.ZoomFactor = -1.0R
        '
        'StatusStrip
        '
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staFile, Me.staMousePos, Me.staFigure, Me.staSize, Me.tslSelection, Me.tslSelectionAdd})
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.HelpProvider.SetShowHelp(Me.StatusStrip, CType(resources.GetObject("StatusStrip.ShowHelp"), Boolean))
        '
        'staFile
        '
        Me.staFile.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staFile.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.staFile.Name = "staFile"
        resources.ApplyResources(Me.staFile, "staFile")
        '
        'staMousePos
        '
        Me.staMousePos.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staMousePos.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.staMousePos.Name = "staMousePos"
        resources.ApplyResources(Me.staMousePos, "staMousePos")
        '
        'staFigure
        '
        Me.staFigure.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staFigure.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.staFigure.Name = "staFigure"
        resources.ApplyResources(Me.staFigure, "staFigure")
        '
        'staSize
        '
        Me.staSize.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.staSize.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.staSize.Name = "staSize"
        Me.staSize.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        resources.ApplyResources(Me.staSize, "staSize")
        Me.staSize.Spring = True
        '
        'tslSelection
        '
        Me.tslSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslSelection.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmSelectionDialog, Me.mnuViewSelection, Me.tsmSelectionProperties, Me.sepSelection1, Me.mnuViewSubjectArea, Me.mnuRectangleSelection, Me.mnuCircleSelection, Me.mnuDeleteSelection, Me.sepSelection2, Me.mnuViewAFFields, Me.mnuViewActiveAFFields, Me.mnuViewFaceDetect, Me.sepSelection3, Me.mnuAFDataMirrorVertical, Me.mnuAFDataRotate180Degrees, Me.sepSelection4, Me.mnuViewMWGAFFields, Me.mnuViewMWGActiveAFFields, Me.mnuViewMWGFaceFields, Me.mnuViewMWGPetFields, Me.mnuViewMWGBarCodeFields})
        resources.ApplyResources(Me.tslSelection, "tslSelection")
        Me.tslSelection.Name = "tslSelection"
        '
        'tsmSelectionDialog
        '
        Me.tsmSelectionDialog.Name = "tsmSelectionDialog"
        resources.ApplyResources(Me.tsmSelectionDialog, "tsmSelectionDialog")
        '
        'mnuViewSelection
        '
        Me.mnuViewSelection.Checked = True
        Me.mnuViewSelection.CheckOnClick = True
        Me.mnuViewSelection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewSelection.Name = "mnuViewSelection"
        resources.ApplyResources(Me.mnuViewSelection, "mnuViewSelection")
        '
        'tsmSelectionProperties
        '
        Me.tsmSelectionProperties.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmHighlightingSelectedFigure, Me.tscHighLightingValue, Me.tsmViewAllFiguresInfo})
        Me.tsmSelectionProperties.Name = "tsmSelectionProperties"
        resources.ApplyResources(Me.tsmSelectionProperties, "tsmSelectionProperties")
        '
        'tsmHighlightingSelectedFigure
        '
        Me.tsmHighlightingSelectedFigure.Checked = True
        Me.tsmHighlightingSelectedFigure.CheckOnClick = True
        Me.tsmHighlightingSelectedFigure.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmHighlightingSelectedFigure.Name = "tsmHighlightingSelectedFigure"
        resources.ApplyResources(Me.tsmHighlightingSelectedFigure, "tsmHighlightingSelectedFigure")
        '
        'tscHighLightingValue
        '
        Me.tscHighLightingValue.Items.AddRange(New Object() {resources.GetString("tscHighLightingValue.Items"), resources.GetString("tscHighLightingValue.Items1"), resources.GetString("tscHighLightingValue.Items2"), resources.GetString("tscHighLightingValue.Items3"), resources.GetString("tscHighLightingValue.Items4"), resources.GetString("tscHighLightingValue.Items5"), resources.GetString("tscHighLightingValue.Items6"), resources.GetString("tscHighLightingValue.Items7"), resources.GetString("tscHighLightingValue.Items8")})
        Me.tscHighLightingValue.Name = "tscHighLightingValue"
        resources.ApplyResources(Me.tscHighLightingValue, "tscHighLightingValue")
        '
        'tsmViewAllFiguresInfo
        '
        Me.tsmViewAllFiguresInfo.Checked = True
        Me.tsmViewAllFiguresInfo.CheckOnClick = True
        Me.tsmViewAllFiguresInfo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmViewAllFiguresInfo.Name = "tsmViewAllFiguresInfo"
        resources.ApplyResources(Me.tsmViewAllFiguresInfo, "tsmViewAllFiguresInfo")
        '
        'sepSelection1
        '
        Me.sepSelection1.Name = "sepSelection1"
        resources.ApplyResources(Me.sepSelection1, "sepSelection1")
        '
        'mnuViewSubjectArea
        '
        Me.mnuViewSubjectArea.Checked = True
        Me.mnuViewSubjectArea.CheckOnClick = True
        Me.mnuViewSubjectArea.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewSubjectArea.Name = "mnuViewSubjectArea"
        resources.ApplyResources(Me.mnuViewSubjectArea, "mnuViewSubjectArea")
        '
        'mnuRectangleSelection
        '
        Me.mnuRectangleSelection.Image = Global.My.Resources.Graphics.TransparentRectangle
        Me.mnuRectangleSelection.Name = "mnuRectangleSelection"
        resources.ApplyResources(Me.mnuRectangleSelection, "mnuRectangleSelection")
        '
        'mnuCircleSelection
        '
        Me.mnuCircleSelection.Image = Global.My.Resources.Graphics.TransparentCircle
        Me.mnuCircleSelection.Name = "mnuCircleSelection"
        resources.ApplyResources(Me.mnuCircleSelection, "mnuCircleSelection")
        '
        'mnuDeleteSelection
        '
        Me.mnuDeleteSelection.Image = Global.My.Resources.Graphics.del
        Me.mnuDeleteSelection.Name = "mnuDeleteSelection"
        resources.ApplyResources(Me.mnuDeleteSelection, "mnuDeleteSelection")
        '
        'sepSelection2
        '
        Me.sepSelection2.Name = "sepSelection2"
        resources.ApplyResources(Me.sepSelection2, "sepSelection2")
        '
        'mnuViewAFFields
        '
        Me.mnuViewAFFields.Checked = True
        Me.mnuViewAFFields.CheckOnClick = True
        Me.mnuViewAFFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewAFFields.Name = "mnuViewAFFields"
        resources.ApplyResources(Me.mnuViewAFFields, "mnuViewAFFields")
        '
        'mnuViewActiveAFFields
        '
        Me.mnuViewActiveAFFields.CheckOnClick = True
        Me.mnuViewActiveAFFields.Name = "mnuViewActiveAFFields"
        resources.ApplyResources(Me.mnuViewActiveAFFields, "mnuViewActiveAFFields")
        '
        'mnuViewFaceDetect
        '
        Me.mnuViewFaceDetect.Checked = True
        Me.mnuViewFaceDetect.CheckOnClick = True
        Me.mnuViewFaceDetect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewFaceDetect.Name = "mnuViewFaceDetect"
        resources.ApplyResources(Me.mnuViewFaceDetect, "mnuViewFaceDetect")
        '
        'sepSelection3
        '
        Me.sepSelection3.Name = "sepSelection3"
        resources.ApplyResources(Me.sepSelection3, "sepSelection3")
        '
        'mnuAFDataMirrorVertical
        '
        Me.mnuAFDataMirrorVertical.CheckOnClick = True
        Me.mnuAFDataMirrorVertical.Name = "mnuAFDataMirrorVertical"
        resources.ApplyResources(Me.mnuAFDataMirrorVertical, "mnuAFDataMirrorVertical")
        '
        'mnuAFDataRotate180Degrees
        '
        Me.mnuAFDataRotate180Degrees.CheckOnClick = True
        Me.mnuAFDataRotate180Degrees.Name = "mnuAFDataRotate180Degrees"
        resources.ApplyResources(Me.mnuAFDataRotate180Degrees, "mnuAFDataRotate180Degrees")
        '
        'sepSelection4
        '
        Me.sepSelection4.Name = "sepSelection4"
        resources.ApplyResources(Me.sepSelection4, "sepSelection4")
        '
        'mnuViewMWGAFFields
        '
        Me.mnuViewMWGAFFields.Checked = True
        Me.mnuViewMWGAFFields.CheckOnClick = True
        Me.mnuViewMWGAFFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewMWGAFFields.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConvertAllAFFieldstoXMP, Me.mnuConvertActiveAFFieldstoXMP, Me.mnuAFFieldsXMPDelete})
        Me.mnuViewMWGAFFields.Name = "mnuViewMWGAFFields"
        resources.ApplyResources(Me.mnuViewMWGAFFields, "mnuViewMWGAFFields")
        '
        'mnuConvertAllAFFieldstoXMP
        '
        Me.mnuConvertAllAFFieldstoXMP.Name = "mnuConvertAllAFFieldstoXMP"
        resources.ApplyResources(Me.mnuConvertAllAFFieldstoXMP, "mnuConvertAllAFFieldstoXMP")
        '
        'mnuConvertActiveAFFieldstoXMP
        '
        Me.mnuConvertActiveAFFieldstoXMP.Name = "mnuConvertActiveAFFieldstoXMP"
        resources.ApplyResources(Me.mnuConvertActiveAFFieldstoXMP, "mnuConvertActiveAFFieldstoXMP")
        '
        'mnuAFFieldsXMPDelete
        '
        Me.mnuAFFieldsXMPDelete.Image = Global.My.Resources.Graphics.del
        Me.mnuAFFieldsXMPDelete.Name = "mnuAFFieldsXMPDelete"
        resources.ApplyResources(Me.mnuAFFieldsXMPDelete, "mnuAFFieldsXMPDelete")
        '
        'mnuViewMWGActiveAFFields
        '
        Me.mnuViewMWGActiveAFFields.Checked = True
        Me.mnuViewMWGActiveAFFields.CheckOnClick = True
        Me.mnuViewMWGActiveAFFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewMWGActiveAFFields.Name = "mnuViewMWGActiveAFFields"
        resources.ApplyResources(Me.mnuViewMWGActiveAFFields, "mnuViewMWGActiveAFFields")
        '
        'mnuViewMWGFaceFields
        '
        Me.mnuViewMWGFaceFields.Checked = True
        Me.mnuViewMWGFaceFields.CheckOnClick = True
        Me.mnuViewMWGFaceFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewMWGFaceFields.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMWGFaceDrawRect, Me.mnuMWGFaceDrawCircle, Me.mnuFaceAreaXMPDelete})
        Me.mnuViewMWGFaceFields.Name = "mnuViewMWGFaceFields"
        resources.ApplyResources(Me.mnuViewMWGFaceFields, "mnuViewMWGFaceFields")
        '
        'mnuMWGFaceDrawRect
        '
        Me.mnuMWGFaceDrawRect.Image = Global.My.Resources.Graphics.TransparentRectangle
        Me.mnuMWGFaceDrawRect.Name = "mnuMWGFaceDrawRect"
        resources.ApplyResources(Me.mnuMWGFaceDrawRect, "mnuMWGFaceDrawRect")
        '
        'mnuMWGFaceDrawCircle
        '
        Me.mnuMWGFaceDrawCircle.Image = Global.My.Resources.Graphics.TransparentCircle
        Me.mnuMWGFaceDrawCircle.Name = "mnuMWGFaceDrawCircle"
        resources.ApplyResources(Me.mnuMWGFaceDrawCircle, "mnuMWGFaceDrawCircle")
        '
        'mnuFaceAreaXMPDelete
        '
        Me.mnuFaceAreaXMPDelete.Image = Global.My.Resources.Graphics.del
        Me.mnuFaceAreaXMPDelete.Name = "mnuFaceAreaXMPDelete"
        resources.ApplyResources(Me.mnuFaceAreaXMPDelete, "mnuFaceAreaXMPDelete")
        '
        'mnuViewMWGPetFields
        '
        Me.mnuViewMWGPetFields.Checked = True
        Me.mnuViewMWGPetFields.CheckOnClick = True
        Me.mnuViewMWGPetFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewMWGPetFields.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMWGPetDrawRect, Me.mnuMWGPetDrawCircle, Me.mnuPetAreaXMPDelete})
        Me.mnuViewMWGPetFields.Name = "mnuViewMWGPetFields"
        resources.ApplyResources(Me.mnuViewMWGPetFields, "mnuViewMWGPetFields")
        '
        'mnuMWGPetDrawRect
        '
        Me.mnuMWGPetDrawRect.Image = Global.My.Resources.Graphics.TransparentRectangle
        Me.mnuMWGPetDrawRect.Name = "mnuMWGPetDrawRect"
        resources.ApplyResources(Me.mnuMWGPetDrawRect, "mnuMWGPetDrawRect")
        '
        'mnuMWGPetDrawCircle
        '
        Me.mnuMWGPetDrawCircle.Image = Global.My.Resources.Graphics.TransparentCircle
        Me.mnuMWGPetDrawCircle.Name = "mnuMWGPetDrawCircle"
        resources.ApplyResources(Me.mnuMWGPetDrawCircle, "mnuMWGPetDrawCircle")
        '
        'mnuPetAreaXMPDelete
        '
        Me.mnuPetAreaXMPDelete.Image = Global.My.Resources.Graphics.del
        Me.mnuPetAreaXMPDelete.Name = "mnuPetAreaXMPDelete"
        resources.ApplyResources(Me.mnuPetAreaXMPDelete, "mnuPetAreaXMPDelete")
        '
        'mnuViewMWGBarCodeFields
        '
        Me.mnuViewMWGBarCodeFields.Checked = True
        Me.mnuViewMWGBarCodeFields.CheckOnClick = True
        Me.mnuViewMWGBarCodeFields.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewMWGBarCodeFields.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMWGBarCodeDrawRect, Me.mnuBarCodeXMPDelete})
        Me.mnuViewMWGBarCodeFields.Name = "mnuViewMWGBarCodeFields"
        resources.ApplyResources(Me.mnuViewMWGBarCodeFields, "mnuViewMWGBarCodeFields")
        '
        'mnuMWGBarCodeDrawRect
        '
        Me.mnuMWGBarCodeDrawRect.Image = Global.My.Resources.Graphics.TransparentRectangle
        Me.mnuMWGBarCodeDrawRect.Name = "mnuMWGBarCodeDrawRect"
        resources.ApplyResources(Me.mnuMWGBarCodeDrawRect, "mnuMWGBarCodeDrawRect")
        '
        'mnuBarCodeXMPDelete
        '
        Me.mnuBarCodeXMPDelete.Image = Global.My.Resources.Graphics.del
        Me.mnuBarCodeXMPDelete.Name = "mnuBarCodeXMPDelete"
        resources.ApplyResources(Me.mnuBarCodeXMPDelete, "mnuBarCodeXMPDelete")
        '
        'tslSelectionAdd
        '
        Me.tslSelectionAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tslSelectionAdd.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCircleSelection, Me.tsmRectSelection, Me.SepAdd1, Me.tsmAddExifSubjectArea, Me.tsmAddMWGFace, Me.tsmAddMWGPet, Me.tsmAddMWGBarcode, Me.SepAdd2, Me.tsmFaceAutomatic, Me.tsmFaceAutomaticProperties})
        Me.tslSelectionAdd.Image = Global.My.Resources.Graphics.Add
        resources.ApplyResources(Me.tslSelectionAdd, "tslSelectionAdd")
        Me.tslSelectionAdd.Name = "tslSelectionAdd"
        '
        'tsmCircleSelection
        '
        Me.tsmCircleSelection.CheckOnClick = True
        Me.tsmCircleSelection.Name = "tsmCircleSelection"
        resources.ApplyResources(Me.tsmCircleSelection, "tsmCircleSelection")
        '
        'tsmRectSelection
        '
        Me.tsmRectSelection.Checked = True
        Me.tsmRectSelection.CheckOnClick = True
        Me.tsmRectSelection.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmRectSelection.Name = "tsmRectSelection"
        resources.ApplyResources(Me.tsmRectSelection, "tsmRectSelection")
        '
        'SepAdd1
        '
        Me.SepAdd1.Name = "SepAdd1"
        resources.ApplyResources(Me.SepAdd1, "SepAdd1")
        '
        'tsmAddExifSubjectArea
        '
        resources.ApplyResources(Me.tsmAddExifSubjectArea, "tsmAddExifSubjectArea")
        Me.tsmAddExifSubjectArea.Name = "tsmAddExifSubjectArea"
        '
        'tsmAddMWGFace
        '
        resources.ApplyResources(Me.tsmAddMWGFace, "tsmAddMWGFace")
        Me.tsmAddMWGFace.Name = "tsmAddMWGFace"
        '
        'tsmAddMWGPet
        '
        resources.ApplyResources(Me.tsmAddMWGPet, "tsmAddMWGPet")
        Me.tsmAddMWGPet.Name = "tsmAddMWGPet"
        '
        'tsmAddMWGBarcode
        '
        resources.ApplyResources(Me.tsmAddMWGBarcode, "tsmAddMWGBarcode")
        Me.tsmAddMWGBarcode.Name = "tsmAddMWGBarcode"
        '
        'SepAdd2
        '
        Me.SepAdd2.Name = "SepAdd2"
        resources.ApplyResources(Me.SepAdd2, "SepAdd2")
        '
        'tsmFaceAutomatic
        '
        resources.ApplyResources(Me.tsmFaceAutomatic, "tsmFaceAutomatic")
        Me.tsmFaceAutomatic.Name = "tsmFaceAutomatic"
        '
        'tsmFaceAutomaticProperties
        '
        Me.tsmFaceAutomaticProperties.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFaceDefault, Me.SepFaceSplitStart})
        Me.tsmFaceAutomaticProperties.Name = "tsmFaceAutomaticProperties"
        resources.ApplyResources(Me.tsmFaceAutomaticProperties, "tsmFaceAutomaticProperties")
        '
        'tsmFaceDefault
        '
        Me.tsmFaceDefault.Checked = True
        Me.tsmFaceDefault.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmFaceDefault.Name = "tsmFaceDefault"
        resources.ApplyResources(Me.tsmFaceDefault, "tsmFaceDefault")
        '
        'SepFaceSplitStart
        '
        Me.SepFaceSplitStart.Name = "SepFaceSplitStart"
        resources.ApplyResources(Me.SepFaceSplitStart, "SepFaceSplitStart")
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.ColumnCount = 1
        Me.tlpMaster.RowCount = 3
        Me.tlpMaster.Controls.Add(Me.StatusStrip, 0, 2)
        Me.tlpMaster.Controls.Add(Me.ToolStripPicture, 0, 0)
        Me.tlpMaster.Controls.Add(Me.ImageView, 0, 1)
        Me.tlpMaster.Name = "tlpMaster"
        Me.HelpProvider.SetShowHelp(Me.tlpMaster, CType(resources.GetObject("tlpMaster.ShowHelp"), Boolean))
        '
        'ImageViewContextMenu
        '
        Me.ImageViewContextMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ImageViewContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctsmStartDialog, Me.sepContext1, Me.ctsmDeleteSelection, Me.ctsmSaveSelection2ImageFile, Me.ctsmSaveSelectionImage2Clipboard})
        Me.ImageViewContextMenu.Name = "ImageViewContextMenu"
        Me.HelpProvider.SetShowHelp(Me.ImageViewContextMenu, CType(resources.GetObject("ImageViewContextMenu.ShowHelp"), Boolean))
        resources.ApplyResources(Me.ImageViewContextMenu, "ImageViewContextMenu")
        '
        'ctsmStartDialog
        '
        Me.ctsmStartDialog.Name = "ctsmStartDialog"
        resources.ApplyResources(Me.ctsmStartDialog, "ctsmStartDialog")
        '
        'sepContext1
        '
        Me.sepContext1.Name = "sepContext1"
        resources.ApplyResources(Me.sepContext1, "sepContext1")
        '
        'ctsmDeleteSelection
        '
        Me.ctsmDeleteSelection.Image = Global.My.Resources.Graphics.del
        Me.ctsmDeleteSelection.Name = "ctsmDeleteSelection"
        resources.ApplyResources(Me.ctsmDeleteSelection, "ctsmDeleteSelection")
        '
        'ctsmSaveSelection2ImageFile
        '
        Me.ctsmSaveSelection2ImageFile.Image = Global.My.Resources.Graphics.Save12
        Me.ctsmSaveSelection2ImageFile.Name = "ctsmSaveSelection2ImageFile"
        resources.ApplyResources(Me.ctsmSaveSelection2ImageFile, "ctsmSaveSelection2ImageFile")
        '
        'ctsmSaveSelectionImage2Clipboard
        '
        Me.ctsmSaveSelectionImage2Clipboard.Image = Global.My.Resources.Graphics.PicCopy
        Me.ctsmSaveSelectionImage2Clipboard.Name = "ctsmSaveSelectionImage2Clipboard"
        resources.ApplyResources(Me.ctsmSaveSelectionImage2Clipboard, "ctsmSaveSelectionImage2Clipboard")
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'ViewPicture
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.tlpMaster)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.Name = "ViewPicture"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ToolStripPicture.ResumeLayout(False)
        Me.ToolStripPicture.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.ImageViewContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
