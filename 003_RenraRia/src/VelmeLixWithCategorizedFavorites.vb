' Defines a user control that pairs a text box with an entry list and a checkable favorites tree,
' plus buttons and context menus for moving entries between them. The constructor builds the child
' controls first, then registers an icon with the tree's image list, attaches an edit menu to the
' text box and wraps the text box for drag and drop. Resource strings are loaded once and shared
' by all instances, and the control reports changes through the public events it declares.
Imports System.ComponentModel
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports RenraRia.Localization

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits UserControl
    Implements ILocalizationResource

#Region "Enums"
    Private Enum DragPos
        Left
        Down
        Right
    End Enum
#End Region

#Region "Controls"
    ''' <summary>
    ''' WithEvents lets handler methods bind to these controls through Handles clauses. The fields
    ''' stay Nothing until InitializeComponent assigns them.
    ''' </summary>
    Friend WithEvents FavoritesDown As System.Windows.Forms.Button
    Friend WithEvents FavoritesUp As System.Windows.Forms.Button
    Public WithEvents Edit As System.Windows.Forms.TextBox
    Public WithEvents Entries As VelmeLix
    Private WithEvents ListAdd As System.Windows.Forms.Button
    Private WithEvents ListDel As System.Windows.Forms.Button
    Private WithEvents FavoritesAddFromList As System.Windows.Forms.Button
    Public WithEvents SeekEntryButton As ColorButton
    Public WithEvents SpecialButton As ColorButton
    Public WithEvents Favorites As WPCheckTreeView
    Private WithEvents FavoritesAdd As System.Windows.Forms.Button
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Private WithEvents cmFavorites As System.Windows.Forms.ContextMenuStrip
    Private WithEvents tsmFavoriteToggleNode As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tss1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFavoriteEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFavoriteDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tss2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFavoriteSortASC As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFavoriteSortDSC As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tss3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFavoriteUp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFavoriteDown As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFavoriteIndent As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFavoriteOutdent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmEntries As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmEntriesSort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmAutoTextEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmEntriesAddToFavorite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssEntries2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tssEntries3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tssEntries1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmEntryEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmEntriesDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmEntriesUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmEntriesDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ilDragSymbols As System.Windows.Forms.ImageList
#End Region

#Region "Konstanten"

    ''' <summary>
    ''' Declared before _Resources, so it is already assigned when LoadResources runs, because
    ''' shared field initializers run in the order they appear.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = NameOf(VelmeLixWithCategorizedFavorites)

    ''' <summary>
    ''' Runs once, when the type is first used, and the result is shared by every instance rather
    ''' than reloaded per control.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

#End Region

#Region "Variablen"
    ''' <summary>
    ''' WithEvents on a field typed as AutoComplete allows Handles clauses on its events. It starts
    ''' as Nothing, so nothing is raised until an instance is assigned.
    ''' </summary>
    Protected WithEvents _AutoComplete As AutoComplete = Nothing

    Protected WithEvents _AutoCompleteExif As AutoComplete = Nothing

    Private WithEvents _EditMenu As RenraRia.ContextMenu.EditContextMenu
    Private WithEvents _DragTextBox As WPDragDropTextBox

    Private _ReplaceAction As Boolean = False



    Private _Intern As Boolean = False

    Private _ToolTipObject As System.Windows.Forms.ToolTip = Nothing
    Private _AttachMouseWheelRedirector As Boolean = False


    Private _ToolTipSpecialButton As String = Nothing
    Private _ToolTipSearchButton As String = Nothing

    Private _ShowSpecialButton As Boolean = False
    Private _ShowSeekButton As Boolean = False



    Private _dragBoxFromMouseDown As Rectangle = Rectangle.Empty

    ''' <summary>
    ''' Shared text layout flags: centered on both axes, on a single line, with no padding.
    ''' </summary>
    Private Shared _TextFormatFlags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding

    Private _DragTreeViewLineRectangle As Rectangle = Rectangle.Empty

    Private _DragPos As DropPosition = DropPosition.Down

    ''' <summary>
    ''' Shared and WithEvents, so a single object and its event handlers serve all instances of the
    ''' control.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

#End Region

#Region "Class Events"

    Public Event DataChanged As DataChangedEventHandler
    Public Event FavoritesChanged As FavoritesChangedEventHandler
    Public Event SearchButtonClick As SearchButtonClickEventHandler
    Public Event SpecialButtonClick As SpecialButtonClickEventHandler

#End Region

#Region "Klassen Events"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' InitializeComponent must run first, because both the tree and the image list are Nothing
        ' before it. The image is looked up by the class name key and added to the tree's own
        ' image list, with Color.Transparent as its transparent color.
        Favorites.ImageList.Images.Add(ImageList.Images(_ResourceClassName), Color.Transparent)

        _EditMenu = New RenraRia.ContextMenu.EditContextMenu(Nothing)
        ' Only the ContextMenuStrip of the wrapper is handed to the text box. The wrapper is kept
        ' in _EditMenu so its events can be handled.
        Edit.ContextMenuStrip = _EditMenu.ContextMenuStrip

        ' Edit is already created at this point, so the wrapper gets a live text box.
        _DragTextBox = New WPDragDropTextBox(Edit)

    End Sub

#End Region

End Class
