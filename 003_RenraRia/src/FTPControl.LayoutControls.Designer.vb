Partial Class FTPControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Localization.ILocalizationResource, RenraRia.DragAndDrop.DragAndDropInterface, RenraRia.Initialization.Initable

    Friend WithEvents ToolStripContainer As System.Windows.Forms.ToolStripContainer
    Friend WithEvents MasterSplit As WPSplitContainer
    Friend WithEvents tssSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImageListFolder As System.Windows.Forms.ImageList
    Friend WithEvents ImageListFilesSmall As System.Windows.Forms.ImageList
    Friend WithEvents ImageListFilesLarge As System.Windows.Forms.ImageList
    Protected WithEvents tlpFTP As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents SplitFTP As WPSplitContainer
    Protected WithEvents tvFTP As System.Windows.Forms.TreeView
    Protected WithEvents lvFTP As System.Windows.Forms.ListView
    Public WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Protected WithEvents lvTransAction As System.Windows.Forms.ListView
    Public WithEvents tsbConnect As System.Windows.Forms.ToolStripButton
    Public WithEvents tscProfileList As ToolStripWPComboBox
    Protected WithEvents tsbAddProfile As System.Windows.Forms.ToolStripButton
    Protected WithEvents tsbDelProfile As System.Windows.Forms.ToolStripButton
    Public WithEvents tstServer As WPToolstripTextBox
    Private WithEvents tsbSSL As System.Windows.Forms.ToolStripButton
    Private WithEvents tstUser As WPToolstripTextBox
    Private WithEvents tstPassword As WPToolstripTextBox
    Public WithEvents StatusStrip As System.Windows.Forms.ToolStrip
    Private WithEvents tssPath As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tssStatus As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tssProgress As System.Windows.Forms.ToolStripSeparator
    Public WithEvents TransferContextMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents DirectoryContextMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents FileContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsbAllActionContinue As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAllActionPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAllActionStop As System.Windows.Forms.ToolStripButton
    Public WithEvents ExternContextMenu As System.Windows.Forms.ContextMenuStrip
    Protected WithEvents colFileLocal As System.Windows.Forms.ColumnHeader
    Protected WithEvents colDirection As System.Windows.Forms.ColumnHeader
    Protected WithEvents colServer As System.Windows.Forms.ColumnHeader
    Protected WithEvents colSize As System.Windows.Forms.ColumnHeader
    Protected WithEvents colState As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPFile As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPSize As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPType As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPLastModified As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPAttribute As System.Windows.Forms.ColumnHeader
    Protected WithEvents colUser As System.Windows.Forms.ColumnHeader
    Protected WithEvents colFTPGroup As System.Windows.Forms.ColumnHeader
    Private WithEvents tsmFolderNew As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFolderRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFolderDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFilesRename As System.Windows.Forms.ToolStripMenuItem
End Class
