Partial Class FTPControl
    Inherits System.Windows.Forms.UserControl

    Private WithEvents tsmFilesDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents staPath As System.Windows.Forms.ToolStripLabel
    Private WithEvents ProgressBar As System.Windows.Forms.ToolStripProgressBar
    Private WithEvents Status As System.Windows.Forms.ToolStripLabel
    Protected WithEvents colSpeed As System.Windows.Forms.ColumnHeader
    Private WithEvents tssFolder1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFilesDownload As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tssFiles1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFolderDownload As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmTransferPause As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmTransferContinue As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmTransferStop As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tssTransfer As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmTransferDeleteItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTP As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPUpLoad As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents InternMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents FTPMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFTPConnectWith As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFTPDisconnect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssFTPFolder As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFTPFolderRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPFolderDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPFolderNew As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPFolderDownload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssFTPFiles As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmFTPFilesDownload As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPFilesRename As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmFTPFilesDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tscAbortWorks As ToolStripWPComboBox
    Friend WithEvents tsbAbortWorksNow As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAbortWorksDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssFiles2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmFilePathCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssFolder2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmFolderPathCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFilePathCopyHTTP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitDetail As WPSplitContainer
    Friend WithEvents tblPreview As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PreView As WPImage
    Friend WithEvents lstPreviewInfos As VelmeLix

    Protected Shared _TextFormatFlags As System.Windows.Forms.TextFormatFlags = System.Windows.Forms.TextFormatFlags.SingleLine Or System.Windows.Forms.TextFormatFlags.VerticalCenter
    Private Shared ReadOnly _ResourceClassName As String = ""
    Private Shared _Resources As String() = LoadResources()

    Public Event RefreshFileSystem As RefreshFileSystemEventHandler

End Class
