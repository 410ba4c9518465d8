Imports System.ComponentModel
Imports RenraRia.Localization
Imports RenraRia.Dialog

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits System.Windows.Forms.UserControl
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            DisposeIntern(disposing)

            If disposing Then
                If components IsNot Nothing Then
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VelmeLixWithCategorizedFavorites))
        Dim TableLayoutPanel1 As TableLayoutPanel
        Me.Edit = New TextBox()
        Me.cmEntries = New ContextMenuStrip(Me.components)
        Me.tsmEntriesAddToFavorite = New ToolStripMenuItem()
        Me.tssEntries1 = New ToolStripSeparator()
        Me.tsmEntryEdit = New ToolStripMenuItem()
        Me.tsmEntriesDelete = New ToolStripMenuItem()
        Me.tssEntries2 = New ToolStripSeparator()
        Me.tsmAutoTextEdit = New ToolStripMenuItem()
        Me.tssEntries3 = New ToolStripSeparator()
        Me.tsmEntriesSort = New ToolStripMenuItem()
        Me.tsmEntriesUp = New ToolStripMenuItem()
        Me.tsmEntriesDown = New ToolStripMenuItem()
        Me.cmFavorites = New ContextMenuStrip(Me.components)
        Me.tsmFavoriteToggleNode = New ToolStripMenuItem()
        Me.tss1 = New ToolStripSeparator()
        Me.tsmFavoriteEdit = New ToolStripMenuItem()
        Me.tsmFavoriteDelete = New ToolStripMenuItem()
        Me.tss2 = New ToolStripSeparator()
        Me.tsmFavoriteSortASC = New ToolStripMenuItem()
        Me.tsmFavoriteSortDSC = New ToolStripMenuItem()
        Me.tss3 = New ToolStripSeparator()
        Me.tsmFavoriteUp = New ToolStripMenuItem()
        Me.tsmFavoriteDown = New ToolStripMenuItem()
        Me.tsmFavoriteIndent = New ToolStripMenuItem()
        Me.tsmFavoriteOutdent = New ToolStripMenuItem()
        Me.ListAdd = New Button()
        Me.FavoritesDel = New Button()
        Me.FavoritesAdd = New Button()
        Me.FavoritesAddFromList = New Button()
        Me.ListDel = New Button()
        Me.FavoritesUp = New Button()
        Me.FavoritesDown = New Button()
        Me.ImageList = New ImageList(Me.components)
        Me.ilDragSymbols = New ImageList(Me.components)
        Me.Entries = New VelmeLix()
        Me.Favorites = New WPCheckTreeView()
        Me.SpecialButton = New ColorButton()
        Me.SeekEntryButton = New ColorButton()
        TableLayoutPanel1 = New TableLayoutPanel()
        TableLayoutPanel1.SuspendLayout()
        Me.cmEntries.SuspendLayout()
        Me.cmFavorites.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(TableLayoutPanel1, "TableLayoutPanel1")
        TableLayoutPanel1.Controls.Add(Me.Edit, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.Entries, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.Favorites, 2, 1)
        TableLayoutPanel1.Controls.Add(Me.ListAdd, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.SpecialButton, 2, 0)
        TableLayoutPanel1.Controls.Add(Me.FavoritesDel, 3, 1)
        TableLayoutPanel1.Controls.Add(Me.SeekEntryButton, 1, 3)
        TableLayoutPanel1.Controls.Add(Me.FavoritesAdd, 3, 0)
        TableLayoutPanel1.Controls.Add(Me.FavoritesAddFromList, 1, 2)
        TableLayoutPanel1.Controls.Add(Me.ListDel, 1, 1)
        TableLayoutPanel1.Controls.Add(Me.FavoritesUp, 3, 2)
        TableLayoutPanel1.Controls.Add(Me.FavoritesDown, 3, 3)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Edit
        '
        Me.Edit.AllowDrop = True
        resources.ApplyResources(Me.Edit, "Edit")
        Me.Edit.AutoCompleteMode = AutoCompleteMode.Suggest
        Me.Edit.AutoCompleteSource = AutoCompleteSource.CustomSource
        Me.Edit.HideSelection = False
        Me.Edit.Name = "Edit"
        '
        'cmEntries
        '
        Me.cmEntries.Items.AddRange(New ToolStripItem() {Me.tsmEntriesAddToFavorite, Me.tssEntries1, Me.tsmEntryEdit, Me.tsmEntriesDelete, Me.tssEntries2, Me.tsmAutoTextEdit, Me.tssEntries3, Me.tsmEntriesSort, Me.tsmEntriesUp, Me.tsmEntriesDown})
        Me.cmEntries.Name = "cmEntries"
        resources.ApplyResources(Me.cmEntries, "cmEntries")
        '
        'tsmEntriesAddToFavorite
        '
        Me.tsmEntriesAddToFavorite.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntriesAddToFavorite, "tsmEntriesAddToFavorite")
        Me.tsmEntriesAddToFavorite.Name = "tsmEntriesAddToFavorite"
        '
        'tssEntries1
        '
        Me.tssEntries1.Name = "tssEntries1"
        resources.ApplyResources(Me.tssEntries1, "tssEntries1")
        '
        'tsmEntryEdit
        '
        Me.tsmEntryEdit.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntryEdit, "tsmEntryEdit")
        Me.tsmEntryEdit.Name = "tsmEntryEdit"
        '
        'tsmEntriesDelete
        '
        Me.tsmEntriesDelete.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntriesDelete, "tsmEntriesDelete")
        Me.tsmEntriesDelete.Name = "tsmEntriesDelete"
        '
        'tssEntries2
        '
        Me.tssEntries2.Name = "tssEntries2"
        resources.ApplyResources(Me.tssEntries2, "tssEntries2")
        '
        'tsmAutoTextEdit
        '
        Me.tsmAutoTextEdit.AutoToolTip = True
        Me.tsmAutoTextEdit.Name = "tsmAutoTextEdit"
        resources.ApplyResources(Me.tsmAutoTextEdit, "tsmAutoTextEdit")
        '
        'tssEntries3
        '
        Me.tssEntries3.Name = "tssEntries3"
        resources.ApplyResources(Me.tssEntries3, "tssEntries3")
        '
        'tsmEntriesSort
        '
        Me.tsmEntriesSort.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntriesSort, "tsmEntriesSort")
        Me.tsmEntriesSort.Name = "tsmEntriesSort"
        '
        'tsmEntriesUp
        '
        Me.tsmEntriesUp.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntriesUp, "tsmEntriesUp")
        Me.tsmEntriesUp.Name = "tsmEntriesUp"
        '
        'tsmEntriesDown
        '
        Me.tsmEntriesDown.AutoToolTip = True
        resources.ApplyResources(Me.tsmEntriesDown, "tsmEntriesDown")
        Me.tsmEntriesDown.Name = "tsmEntriesDown"
        '
        'cmFavorites
        '
        Me.cmFavorites.Items.AddRange(New ToolStripItem() {Me.tsmFavoriteToggleNode, Me.tss1, Me.tsmFavoriteEdit, Me.tsmFavoriteDelete, Me.tss2, Me.tsmFavoriteSortASC, Me.tsmFavoriteSortDSC, Me.tss3, Me.tsmFavoriteUp, Me.tsmFavoriteDown, Me.tsmFavoriteIndent, Me.tsmFavoriteOutdent})
        Me.cmFavorites.Name = "cmFavorites"
        resources.ApplyResources(Me.cmFavorites, "cmFavorites")
        '
        'tsmFavoriteToggleNode
        '
        Me.tsmFavoriteToggleNode.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteToggleNode, "tsmFavoriteToggleNode")
        Me.tsmFavoriteToggleNode.Name = "tsmFavoriteToggleNode"
        '
        'tss1
        '
        Me.tss1.Name = "tss1"
        resources.ApplyResources(Me.tss1, "tss1")
        '
        'tsmFavoriteEdit
        '
        Me.tsmFavoriteEdit.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteEdit, "tsmFavoriteEdit")
        Me.tsmFavoriteEdit.Name = "tsmFavoriteEdit"
        '
        'tsmFavoriteDelete
        '
        Me.tsmFavoriteDelete.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteDelete, "tsmFavoriteDelete")
        Me.tsmFavoriteDelete.Name = "tsmFavoriteDelete"
        '
        'tss2
        '
        Me.tss2.Name = "tss2"
        resources.ApplyResources(Me.tss2, "tss2")
        '
        'tsmFavoriteSortASC
        '
        Me.tsmFavoriteSortASC.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteSortASC, "tsmFavoriteSortASC")
        Me.tsmFavoriteSortASC.Name = "tsmFavoriteSortASC"
        '
        'tsmFavoriteSortDSC
        '
        Me.tsmFavoriteSortDSC.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteSortDSC, "tsmFavoriteSortDSC")
        Me.tsmFavoriteSortDSC.Name = "tsmFavoriteSortDSC"
        '
        'tss3
        '
        Me.tss3.Name = "tss3"
        resources.ApplyResources(Me.tss3, "tss3")
        '
        'tsmFavoriteUp
        '
        Me.tsmFavoriteUp.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteUp, "tsmFavoriteUp")
        Me.tsmFavoriteUp.Name = "tsmFavoriteUp"
        '
        'tsmFavoriteDown
        '
        Me.tsmFavoriteDown.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteDown, "tsmFavoriteDown")
        Me.tsmFavoriteDown.Name = "tsmFavoriteDown"
        '
        'tsmFavoriteIndent
        '
        Me.tsmFavoriteIndent.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteIndent, "tsmFavoriteIndent")
        Me.tsmFavoriteIndent.Name = "tsmFavoriteIndent"
        '
        'tsmFavoriteOutdent
        '
        Me.tsmFavoriteOutdent.AutoToolTip = True
        resources.ApplyResources(Me.tsmFavoriteOutdent, "tsmFavoriteOutdent")
        Me.tsmFavoriteOutdent.Name = "tsmFavoriteOutdent"
        '
        'ListAdd
        '
        resources.ApplyResources(Me.ListAdd, "ListAdd")
        Me.ListAdd.Name = "ListAdd"
        Me.ListAdd.UseVisualStyleBackColor = True
        '
        'FavoritesDel
        '
        resources.ApplyResources(Me.FavoritesDel, "FavoritesDel")
        Me.FavoritesDel.Name = "FavoritesDel"
        Me.FavoritesDel.TabStop = False
        Me.FavoritesDel.UseVisualStyleBackColor = True
        '
        'FavoritesAdd
        '
        resources.ApplyResources(Me.FavoritesAdd, "FavoritesAdd")
        Me.FavoritesAdd.Name = "FavoritesAdd"
        Me.FavoritesAdd.UseVisualStyleBackColor = True
        '
        'FavoritesAddFromList
        '
        resources.ApplyResources(Me.FavoritesAddFromList, "FavoritesAddFromList")
        Me.FavoritesAddFromList.Name = "FavoritesAddFromList"
        Me.FavoritesAddFromList.TabStop = False
        Me.FavoritesAddFromList.UseVisualStyleBackColor = True
        '
        'ListDel
        '
        resources.ApplyResources(Me.ListDel, "ListDel")
        Me.ListDel.Name = "ListDel"
        Me.ListDel.TabStop = False
        Me.ListDel.UseVisualStyleBackColor = True
        '
        'FavoritesUp
        '
        resources.ApplyResources(Me.FavoritesUp, "FavoritesUp")
        Me.FavoritesUp.Name = "FavoritesUp"
        Me.FavoritesUp.TabStop = False
        Me.FavoritesUp.UseVisualStyleBackColor = True
        '
        'FavoritesDown
        '
        resources.ApplyResources(Me.FavoritesDown, "FavoritesDown")
        Me.FavoritesDown.Name = "FavoritesDown"
        Me.FavoritesDown.TabStop = False
        Me.FavoritesDown.UseVisualStyleBackColor = True
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), ImageListStreamer)
        Me.ImageList.TransparentColor = Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "")
        Me.ImageList.Images.SetKeyName(1, "")
        Me.ImageList.Images.Add("VelmeLixWithCategorizedFavorites", New Bitmap(16, 16)) 'the favourites' symbol that New takes by the class name: a blank placeholder
        '
        'ilDragSymbols
        '
        Me.ilDragSymbols.ImageStream = CType(resources.GetObject("ilDragSymbols.ImageStream"), ImageListStreamer)
        Me.ilDragSymbols.TransparentColor = Color.Transparent
        Me.ilDragSymbols.Images.SetKeyName(0, "")
        Me.ilDragSymbols.Images.SetKeyName(1, "")
        '
        'Entries
        '
        Me.Entries.AllowDrop = True
        resources.ApplyResources(Me.Entries, "Entries")
        Me.Entries.CanUserDeleteAction = True
        Me.Entries.CanUserMoveAction = True
        Me.Entries.ChangeEditedItemToPreferred = True
        Me.Entries.ContextMenuStrip = Me.cmEntries
        Me.Entries.Dirty = False
        Me.Entries.DrawMode = DrawMode.OwnerDrawFixed
        Me.Entries.DrawSelectedSeparateLines = True
        Me.Entries.Editable = True
        Me.Entries.FormattingEnabled = True
        Me.Entries.ImageSize = New Size(0, 0)
        Me.Entries.Name = "Entries"
        Me.Entries.OnlyOncePreferredItem = False
        Me.Entries.OwnerDrawFocus = False
        TableLayoutPanel1.SetRowSpan(Me.Entries, 4)
        Me.Entries.SelectedItemTogglePreferredOnDoubleClick = False
        Me.Entries.SelectionMode = SelectionMode.MultiExtended
        Me.Entries.Sorted = True
        '
        'Favorites
        '
        Me.Favorites.AllowDrop = True
        resources.ApplyResources(Me.Favorites, "Favorites")
        Me.Favorites.CheckBoxes = True
        Me.Favorites.ContextMenuStrip = Me.cmFavorites
        Me.Favorites.FullRowSelect = True
        Me.Favorites.HideSelection = False
        Me.Favorites.HotTracking = True
        Me.Favorites.Name = "Favorites"
        TableLayoutPanel1.SetRowSpan(Me.Favorites, 4)
        Me.Favorites.ShowNodeToolTips = True
        Me.Favorites.ThreeState = False
        '
        'SpecialButton
        '
        resources.ApplyResources(Me.SpecialButton, "SpecialButton")
        Me.SpecialButton.BackColor = Color.Khaki
        Me.SpecialButton.HotColor = Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.SpecialButton.Name = "SpecialButton"
        Me.SpecialButton.PressedColor = Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.SpecialButton.UserOffset = New Size(0, 0)
        Me.SpecialButton.UserResize = New Size(0, 0)
        Me.SpecialButton.UseVisualStyleBackColor = False
        '
        'SeekEntryButton
        '
        resources.ApplyResources(Me.SeekEntryButton, "SeekEntryButton")
        Me.SeekEntryButton.BackColor = SystemColors.Control
        Me.SeekEntryButton.HotColor = Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.SeekEntryButton.Name = "SeekEntryButton"
        Me.SeekEntryButton.PressedColor = Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.SeekEntryButton.StretchImage = True
        Me.SeekEntryButton.UserOffset = New Size(0, 0)
        Me.SeekEntryButton.UserResize = New Size(0, 0)
        Me.SeekEntryButton.UseVisualStyleBackColor = False
        '
        'VelmeLixWithCategorizedFavorites
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Controls.Add(TableLayoutPanel1)
        Me.MinimumSize = New Size(180, 90)
        Me.Name = "VelmeLixWithCategorizedFavorites"
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.cmEntries.ResumeLayout(False)
        Me.cmFavorites.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


#Region "Declarations"

    Protected _INIFavorite As INI.FileBase

    'Standard delegate and EventHandler.

    'Standard delegate and EventHandler.

    'Standard delegate and EventHandler.

    'Standard delegate and EventHandler.

#End Region

#Region "Localization"

    Private Shared _CurrentCultureName As String

#End Region


    Private _ToolTip As String
    Private _ContextNode As TreeNode
    Private _AutoCompleteSection As String

End Class
