' Declares the fields and constructors of the FTPControl user control, holding per-instance state
' for directory totals, threads, upload and download completion flags, drag-and-drop, preview
' loaders, and default column widths and splitter position. Both constructors build the designer
' components first and end with InitializeControl.
Imports System.Threading
Imports System.Windows.Forms
Imports System.Windows.Forms.ListView
Imports System.Windows.Point
Imports System.IO
Imports System.Net.Mail
Imports Accord.Vision.Detection
Imports Accord.Vision.Detection.Cascades
Imports System.Drawing.Drawing2D
Imports Accord.Vision
Imports Accord.Imaging
Imports Accord.Imaging.Converters
Imports Accord
Imports RenraRia

Partial Public Class FTPControl
    Inherits UserControl
    Implements Localization.ILocalizationResource
    Implements DragAndDrop.DragAndDropInterface
    Implements Initialization.Initable

    Private _eMail As String = qi.gdo("")

    ''' <summary>
    ''' Directory count and size totals start at zero for each new control.
    ''' </summary>
    Private _DirectoryCount As Integer = 0
    Private _DirectorySize As Long = 0
    ''' <summary>
    ''' Holds Thread objects for this control and starts empty.
    ''' </summary>
    Private _ThreadPool As New List(Of Thread)

    Protected _AttachMouseWheelRedirector As Boolean = False

    Private _UploadFinished As Boolean = False
    Private _DownloadFinished As Boolean = False


    Private _bDragDropTreeView As Boolean = False

    Private _PresslvFTPMoveButton As System.Windows.Forms.Keys = Keys.None

    Private _PicInfo As List(Of PreviewInfoLoader) = New List(Of PreviewInfoLoader)
    Private _bFolderAdd As Boolean = False
    ''' <summary>
    ''' Every column width field defaults to 100 until other values are assigned.
    ''' </summary>
    Private _colDirectionWidth As Integer = 100
    Private _colFileLocalWidth As Integer = 100
    Private _colFTPAttribute_Width As Integer = 100
    Private _colFTPFile_Width As Integer = 100
    Private _colFTPGroup_Width As Integer = 100
    Private _colFTPLastModified_Width As Integer = 100
    Private _colFTPSize_Width As Integer = 100
    Private _colFTPType_Width As Integer = 100
    Private _colServer_Width As Integer = 100
    Private _colSize_Width As Integer = 100
    Private _colSpeed_Width As Integer = 100
    Private _colState_Width As Integer = 100
    Private _colUser_Width As Integer = 100
    ''' <summary>
    ''' Default splitter distance of 265.
    ''' </summary>
    Private _SplitFTP_SplitterDistance As Integer = 265

    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub

    ''' <summary>
    ''' eMail and iniFile are assigned after InitializeComponent and before InitializeControl, so
    ''' both are already set when InitializeControl runs.
    ''' </summary>
    Public Sub New(eMail As String, iniFile As INI.File)
        InitializeComponent()
        eMailAddress = eMail
        PropertyFile = iniFile
        InitializeControl()
    End Sub

End Class
