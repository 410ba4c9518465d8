<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPictureList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPictureList))
        Me.ViewListToolStripContainer = New System.Windows.Forms.ToolStripContainer()
        Me.StatusPictureList = New System.Windows.Forms.StatusStrip()
        Me.staFile = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.staFileList = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ListViewPictureList = New System.Windows.Forms.ListView()
        Me.DetailName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DetailFileSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DetailFileChangeTime = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DetailFilePath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageListLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolPictureList = New System.Windows.Forms.ToolStrip()
        Me.tsbPicListLoad = New System.Windows.Forms.ToolStripButton()
        Me.tsbPicListSave = New System.Windows.Forms.ToolStripButton()
        Me.tscImageList = New ToolStripWPComboBox()
        Me.tsbSectionAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbSectionDelete = New System.Windows.Forms.ToolStripButton()
        Me.tsbEditList = New System.Windows.Forms.ToolStripButton()
        Me.tsbRemoveEntries = New System.Windows.Forms.ToolStripButton()
        Me.tscmbView = New ToolStripWPComboBox()
        Me.tsbShowPicture = New System.Windows.Forms.ToolStripButton()
        Me.tsbIxteRioEdit = New System.Windows.Forms.ToolStripButton()
        Me.tsbInfo = New System.Windows.Forms.ToolStripButton()
        Me.HelpProvider = New System.Windows.Forms.HelpProvider()
        Dim ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Dim ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Dim ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewListToolStripContainer.BottomToolStripPanel.SuspendLayout()
        Me.ViewListToolStripContainer.ContentPanel.SuspendLayout()
        Me.ViewListToolStripContainer.TopToolStripPanel.SuspendLayout()
        Me.ViewListToolStripContainer.SuspendLayout()
        Me.StatusPictureList.SuspendLayout()
        Me.ToolPictureList.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripSeparator5
        '
        resources.ApplyResources(ToolStripSeparator5, "ToolStripSeparator5")
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'ViewListToolStripContainer
        '
        resources.ApplyResources(Me.ViewListToolStripContainer, "ViewListToolStripContainer")
        '
        'ViewListToolStripContainer.BottomToolStripPanel
        '
        resources.ApplyResources(Me.ViewListToolStripContainer.BottomToolStripPanel, "ViewListToolStripContainer.BottomToolStripPanel")
        Me.ViewListToolStripContainer.BottomToolStripPanel.Controls.Add(Me.StatusPictureList)
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer.BottomToolStripPanel, resources.GetString("ViewListToolStripContainer.BottomToolStripPanel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer.BottomToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.BottomToolStripPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer.BottomToolStripPanel, resources.GetString("ViewListToolStripContainer.BottomToolStripPanel.HelpString"))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer.BottomToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.BottomToolStripPanel.ShowHelp"), Boolean))
        '
        'ViewListToolStripContainer.ContentPanel
        '
        resources.ApplyResources(Me.ViewListToolStripContainer.ContentPanel, "ViewListToolStripContainer.ContentPanel")
        Me.ViewListToolStripContainer.ContentPanel.Controls.Add(Me.ListViewPictureList)
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer.ContentPanel, resources.GetString("ViewListToolStripContainer.ContentPanel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer.ContentPanel, CType(resources.GetObject("ViewListToolStripContainer.ContentPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer.ContentPanel, resources.GetString("ViewListToolStripContainer.ContentPanel.HelpString"))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer.ContentPanel, CType(resources.GetObject("ViewListToolStripContainer.ContentPanel.ShowHelp"), Boolean))
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer, resources.GetString("ViewListToolStripContainer.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer, CType(resources.GetObject("ViewListToolStripContainer.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer, resources.GetString("ViewListToolStripContainer.HelpString"))
        resources.ApplyResources(Me.ViewListToolStripContainer.LeftToolStripPanel, "ViewListToolStripContainer.LeftToolStripPanel")
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer.LeftToolStripPanel, resources.GetString("ViewListToolStripContainer.LeftToolStripPanel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer.LeftToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.LeftToolStripPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer.LeftToolStripPanel, resources.GetString("ViewListToolStripContainer.LeftToolStripPanel.HelpString"))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer.LeftToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.LeftToolStripPanel.ShowHelp"), Boolean))
        Me.ViewListToolStripContainer.Name = "ViewListToolStripContainer"
        resources.ApplyResources(Me.ViewListToolStripContainer.RightToolStripPanel, "ViewListToolStripContainer.RightToolStripPanel")
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer.RightToolStripPanel, resources.GetString("ViewListToolStripContainer.RightToolStripPanel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer.RightToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.RightToolStripPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer.RightToolStripPanel, resources.GetString("ViewListToolStripContainer.RightToolStripPanel.HelpString"))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer.RightToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.RightToolStripPanel.ShowHelp"), Boolean))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer, CType(resources.GetObject("ViewListToolStripContainer.ShowHelp"), Boolean))
        '
        'ViewListToolStripContainer.TopToolStripPanel
        '
        resources.ApplyResources(Me.ViewListToolStripContainer.TopToolStripPanel, "ViewListToolStripContainer.TopToolStripPanel")
        Me.ViewListToolStripContainer.TopToolStripPanel.Controls.Add(Me.ToolPictureList)
        Me.HelpProvider.SetHelpKeyword(Me.ViewListToolStripContainer.TopToolStripPanel, resources.GetString("ViewListToolStripContainer.TopToolStripPanel.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ViewListToolStripContainer.TopToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.TopToolStripPanel.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ViewListToolStripContainer.TopToolStripPanel, resources.GetString("ViewListToolStripContainer.TopToolStripPanel.HelpString"))
        Me.HelpProvider.SetShowHelp(Me.ViewListToolStripContainer.TopToolStripPanel, CType(resources.GetObject("ViewListToolStripContainer.TopToolStripPanel.ShowHelp"), Boolean))
        '
        'StatusPictureList
        '
        resources.ApplyResources(Me.StatusPictureList, "StatusPictureList")
        Me.HelpProvider.SetHelpKeyword(Me.StatusPictureList, resources.GetString("StatusPictureList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.StatusPictureList, CType(resources.GetObject("StatusPictureList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.StatusPictureList, resources.GetString("StatusPictureList.HelpString"))
        Me.StatusPictureList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staFile, Me.Status, Me.staFileList})
        Me.StatusPictureList.Name = "StatusPictureList"
        Me.HelpProvider.SetShowHelp(Me.StatusPictureList, CType(resources.GetObject("StatusPictureList.ShowHelp"), Boolean))
        '
        'staFile
        '
        resources.ApplyResources(Me.staFile, "staFile")
        Me.staFile.Name = "staFile"
        '
        'Status
        '
        resources.ApplyResources(Me.Status, "Status")
        Me.Status.AutoToolTip = True
        Me.Status.Name = "Status"
        '
        'staFileList
        '
        resources.ApplyResources(Me.staFileList, "staFileList")
        Me.staFileList.AutoToolTip = True
        Me.staFileList.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.staFileList.Name = "staFileList"
        Me.staFileList.Spring = True
        '
        'ListViewPictureList
        '
        resources.ApplyResources(Me.ListViewPictureList, "ListViewPictureList")
        Me.ListViewPictureList.AllowColumnReorder = True
        Me.ListViewPictureList.AllowDrop = True
        Me.ListViewPictureList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DetailName, Me.DetailFileSize, Me.DetailFileChangeTime, Me.DetailFilePath})
        Me.ListViewPictureList.FullRowSelect = True
        Me.ListViewPictureList.GridLines = True
        Me.HelpProvider.SetHelpKeyword(Me.ListViewPictureList, resources.GetString("ListViewPictureList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ListViewPictureList, CType(resources.GetObject("ListViewPictureList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ListViewPictureList, resources.GetString("ListViewPictureList.HelpString"))
        Me.ListViewPictureList.LargeImageList = Me.ImageListLarge
        Me.ListViewPictureList.Name = "ListViewPictureList"
        Me.HelpProvider.SetShowHelp(Me.ListViewPictureList, CType(resources.GetObject("ListViewPictureList.ShowHelp"), Boolean))
        Me.ListViewPictureList.ShowItemToolTips = True
        Me.ListViewPictureList.SmallImageList = Me.ImageList
        Me.ListViewPictureList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListViewPictureList.Tag = ""
        Me.ListViewPictureList.TileSize = New System.Drawing.Size(340, 170)
        Me.ListViewPictureList.UseCompatibleStateImageBehavior = False
        Me.ListViewPictureList.View = System.Windows.Forms.View.Details
        Me.ListViewPictureList.VirtualMode = True
        '
        'DetailName
        '
        resources.ApplyResources(Me.DetailName, "DetailName")
        '
        'DetailFileSize
        '
        resources.ApplyResources(Me.DetailFileSize, "DetailFileSize")
        '
        'DetailFileChangeTime
        '
        resources.ApplyResources(Me.DetailFileChangeTime, "DetailFileChangeTime")
        '
        'DetailFilePath
        '
        resources.ApplyResources(Me.DetailFilePath, "DetailFilePath")
        '
        'ImageListLarge
        '
        Me.ImageListLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageListLarge, "ImageListLarge")
        Me.ImageListLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageList, "ImageList")
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'ToolPictureList
        '
        resources.ApplyResources(Me.ToolPictureList, "ToolPictureList")
        Me.ToolPictureList.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.HelpProvider.SetHelpKeyword(Me.ToolPictureList, resources.GetString("ToolPictureList.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me.ToolPictureList, CType(resources.GetObject("ToolPictureList.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me.ToolPictureList, resources.GetString("ToolPictureList.HelpString"))
        Me.ToolPictureList.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolPictureList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbPicListLoad, Me.tsbPicListSave, Me.tscImageList, Me.tsbSectionAdd, Me.tsbSectionDelete, Me.tsbEditList, ToolStripSeparator5, Me.tsbRemoveEntries, ToolStripSeparator3, Me.tscmbView, ToolStripSeparator1, Me.tsbShowPicture, Me.tsbIxteRioEdit, Me.tsbInfo})
        Me.ToolPictureList.Name = "ToolPictureList"
        Me.HelpProvider.SetShowHelp(Me.ToolPictureList, CType(resources.GetObject("ToolPictureList.ShowHelp"), Boolean))
        Me.ToolPictureList.Stretch = True
        '
        'tsbPicListLoad
        '
        resources.ApplyResources(Me.tsbPicListLoad, "tsbPicListLoad")
        Me.tsbPicListLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPicListLoad.Image = Global.My.Resources.ImagesToolBar.PictureListOpen
        Me.tsbPicListLoad.Name = "tsbPicListLoad"
        '
        'tsbPicListSave
        '
        resources.ApplyResources(Me.tsbPicListSave, "tsbPicListSave")
        Me.tsbPicListSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPicListSave.Image = Global.My.Resources.ImagesToolBar.PictureListSave
        Me.tsbPicListSave.Name = "tsbPicListSave"
        '
        'tscImageList
        '
        resources.ApplyResources(Me.tscImageList, "tscImageList")
        Me.tscImageList.AutoToolTip = True
        Me.tscImageList.BackColor = System.Drawing.Color.White
        Me.tscImageList.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscImageList.DefaultHeight = 28
        Me.tscImageList.DrawSelectedSeparateLines = True
        Me.tscImageList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.tscImageList.ForeColor = System.Drawing.Color.Black
        Me.tscImageList.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.tscImageList.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscImageList.IntegralHeight = False
        Me.tscImageList.Name = "tscImageList"
        Me.tscImageList.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tscImageList.StringItems = New String() {"", "", ""}
        Me.tscImageList.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tsbSectionAdd
        '
        resources.ApplyResources(Me.tsbSectionAdd, "tsbSectionAdd")
        Me.tsbSectionAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSectionAdd.Image = Global.My.Resources.ImagesToolBar.PictureListAdd
        Me.tsbSectionAdd.Name = "tsbSectionAdd"
        '
        'tsbSectionDelete
        '
        resources.ApplyResources(Me.tsbSectionDelete, "tsbSectionDelete")
        Me.tsbSectionDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSectionDelete.Image = Global.My.Resources.ImagesToolBar.PictureListMinus
        Me.tsbSectionDelete.Name = "tsbSectionDelete"
        '
        'tsbEditList
        '
        resources.ApplyResources(Me.tsbEditList, "tsbEditList")
        Me.tsbEditList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditList.Image = Global.My.Resources.ImagesToolBar.PictureListEdit
        Me.tsbEditList.Name = "tsbEditList"
        '
        'tsbRemoveEntries
        '
        resources.ApplyResources(Me.tsbRemoveEntries, "tsbRemoveEntries")
        Me.tsbRemoveEntries.BackColor = System.Drawing.Color.Yellow
        Me.tsbRemoveEntries.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRemoveEntries.Image = Global.My.Resources.ImagesToolBar.Minus
        Me.tsbRemoveEntries.Name = "tsbRemoveEntries"
        '
        'ToolStripSeparator3
        '
        resources.ApplyResources(ToolStripSeparator3, "ToolStripSeparator3")
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'tscmbView
        '
        resources.ApplyResources(Me.tscmbView, "tscmbView")
        Me.tscmbView.AutoToolTip = True
        Me.tscmbView.BackColor = System.Drawing.Color.White
        Me.tscmbView.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.Standard
        Me.tscmbView.DefaultHeight = 28
        Me.tscmbView.DrawSelectedSeparateLines = True
        Me.tscmbView.ForeColor = System.Drawing.Color.Black
        Me.tscmbView.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.tscmbView.ImageSize = New System.Drawing.Size(0, 0)
        Me.tscmbView.IntegralHeight = False
        Me.tscmbView.Name = "tscmbView"
        Me.tscmbView.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.tscmbView.StringItems = New String() {"", "", ""}
        Me.tscmbView.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(ToolStripSeparator1, "ToolStripSeparator1")
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'tsbShowPicture
        '
        resources.ApplyResources(Me.tsbShowPicture, "tsbShowPicture")
        Me.tsbShowPicture.CheckOnClick = True
        Me.tsbShowPicture.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbShowPicture.Name = "tsbShowPicture"
        '
        'tsbIxteRioEdit
        '
        resources.ApplyResources(Me.tsbIxteRioEdit, "tsbIxteRioEdit")
        Me.tsbIxteRioEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbIxteRioEdit.Image = Global.My.Resources.ImagesToolBar.WPInfo24
        Me.tsbIxteRioEdit.Name = "tsbIxteRioEdit"
        '
        'tsbInfo
        '
        resources.ApplyResources(Me.tsbInfo, "tsbInfo")
        Me.tsbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInfo.Image = Global.My.Resources.ImagesToolBar.InfoGold
        Me.tsbInfo.Name = "tsbInfo"
        '
        'HelpProvider
        '
        resources.ApplyResources(Me.HelpProvider, "HelpProvider")
        '
        'frmPictureList
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ViewListToolStripContainer)
        Me.HelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.Name = "frmPictureList"
        Me.HelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ViewListToolStripContainer.BottomToolStripPanel.ResumeLayout(False)
        Me.ViewListToolStripContainer.BottomToolStripPanel.PerformLayout()
        Me.ViewListToolStripContainer.ContentPanel.ResumeLayout(False)
        Me.ViewListToolStripContainer.TopToolStripPanel.ResumeLayout(False)
        Me.ViewListToolStripContainer.TopToolStripPanel.PerformLayout()
        Me.ViewListToolStripContainer.ResumeLayout(False)
        Me.ViewListToolStripContainer.PerformLayout()
        Me.StatusPictureList.ResumeLayout(False)
        Me.StatusPictureList.PerformLayout()
        Me.ToolPictureList.ResumeLayout(False)
        Me.ToolPictureList.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ViewListToolStripContainer As ToolStripContainer
    Friend WithEvents StatusPictureList As StatusStrip
    Friend WithEvents staFile As ToolStripStatusLabel
    Friend WithEvents Status As ToolStripStatusLabel
    Friend WithEvents ListViewPictureList As System.Windows.Forms.ListView
    Friend WithEvents DetailName As ColumnHeader
    Friend WithEvents DetailFileSize As ColumnHeader
    Friend WithEvents DetailFileChangeTime As ColumnHeader
    Friend WithEvents DetailFilePath As ColumnHeader
    Friend WithEvents ToolPictureList As ToolStrip
    Friend WithEvents tscmbView As ToolStripWPComboBox
    Friend WithEvents tsbShowPicture As ToolStripButton
    Friend WithEvents tsbIxteRioEdit As ToolStripButton
    Friend WithEvents tsbPicListSave As ToolStripButton
    Friend WithEvents ImageListLarge As System.Windows.Forms.ImageList
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents tsbPicListLoad As ToolStripButton
    Friend WithEvents tscImageList As ToolStripWPComboBox
    Friend WithEvents tsbSectionAdd As ToolStripButton
    Friend WithEvents tsbSectionDelete As ToolStripButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents tsbEditList As ToolStripButton
    Friend WithEvents staFileList As ToolStripStatusLabel
    Friend WithEvents tsbRemoveEntries As ToolStripButton
    Friend WithEvents tsbInfo As ToolStripButton
End Class
