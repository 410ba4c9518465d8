Option Explicit On
Option Strict On

Imports System.Threading
Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.Hardware.Drive
Imports RenraRia.Threading.Threading
Imports System.ComponentModel
Imports RenraRia.Threading.ThreadSafety
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.Path
Imports RenraRia.Picture
Imports RenraRia.Hardware
Imports RenraRia.MessageBox
Imports WindowsAPI = RenraRia.Windows.API

Partial Public Class CopyCard
  Inherits System.Windows.Forms.Form
  Implements ILocalizationResource

  ''' <summary>
  ''' Copies every file of every scanned card into a per-folder tree under sDestPath and then points
  ''' each FilePositions.Source at the new copy, so the later steps in StartDownload read from these
  ''' copies instead of the card. Directories it creates are appended to lstCreatedDirs, and each
  ''' original source goes into _CopiedFiles. It returns False when CheckContinue reports a stop,
  ''' when the root folder cannot be created, or when the user picks Abort after a copy error.
  ''' Otherwise it returns True, also when files were skipped with Ignore.
  ''' </summary>
  Private Function CopyScannedFiles(ByVal lstScanner As List(Of ScanDrive), ByVal sDestPath As String, ByVal bShowInfo As Boolean, ByVal lstCreatedDirs As List(Of String)) As Boolean
    ' The info panel is cleared first so that values from an earlier run do not stay visible when
    ' bShowInfo is False and the panel is never rewritten.
    infoSourcePath.Text = ""
    infoSourceFile.Text = ""
    infoDestPath.Text = ""
    infoDestFile.Text = ""
    infoSize.Text = ""
    infoChangeTime.Text = ""
    picThumbnail.Image = Nothing

    Dim iCount As Integer = 0
    Dim iFolder As Integer
    Dim sDestFolders As String()
    Dim lstFiles As List(Of FileInfoCard)
    Dim sFolders As String()
    Dim iFolderHashes As Integer()
    Dim oDestFile As RenraRia.File.FileInfo
    Dim sFileName As String
    Dim sFolder As String
    Dim iIndex As Integer

    ' The total counts cards (FileInfoCard groups), not single files, to match the one PerformStep
    ' per card further down; a card holding two files with the same number moves the bar once.
    For i As Integer = 0 To lstScanner.Count - 1
      iCount += lstScanner(i).Files.Count
    Next

    ProgressBar.Value = 0
    ProgressBar.Minimum = 0
    ProgressBar.Maximum = iCount

    sDestPath = RenraRia.Path.Normalize(sDestPath)
    If Not CheckContinue() Then Return False

    ' Only a root folder created here is recorded in lstCreatedDirs; an existing destination is
    ' not added to the list.
    If Not IO.Directory.Exists(sDestPath) Then
      Try
        IO.Directory.CreateDirectory(sDestPath)
        lstCreatedDirs.Add(sDestPath)
      Catch ex As Exception
        ' TopMost is dropped so the message box can appear above the form, and it is restored
        ' before returning.
        Me.TopMost = False
        RenraRia.MessageBox.Message.Show(Me, _Resources(44) & Environment.NewLine & _Resources(45), _Resources(2), eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Me.TopMost = True
        Return False
      End Try
    End If

    For Each oScanner As ScanDrive In lstScanner
      If Not CheckContinue() Then Return False
      ' Because empty scanners are skipped, no destination folders are created for sources that
      ' yielded no files.
      If oScanner.Files.Count = 0 Then Continue For

      lstFiles = oScanner.Files
      sFolders = oScanner.Folders
      ' Both arrays run parallel to sFolders: slot i holds the destination folder and the string
      ' hash of source folder i. For an empty Folders array GetUpperBound returns -1, which gives
      ' empty arrays.
      sDestFolders = New String(sFolders.GetUpperBound(0)) {}
      iFolderHashes = New Integer(sFolders.GetUpperBound(0)) {}

      For i As Integer = 0 To sFolders.GetUpperBound(0)
        ' The destination keeps the drive letter and the last folder name of the source. For
        ' "E:\DCIM\100ABCDE" the root "E:\" is trimmed to "E", giving sDestPath\E\100ABCDE.
        sFolder = IO.Path.Combine(IO.Path.Combine(sDestPath, IO.Path.GetPathRoot(sFolders(i)).Trim("\"c, ":"c)), IO.Path.GetFileName(sFolders(i)))
        ' An existing folder is never reused. A numeric suffix starting at 2 is tried until no
        ' folder with that name exists, so with 100ABCDE and 100ABCDE2 present the copy goes to
        ' 100ABCDE3.
        If IO.Directory.Exists(sFolder) Then
          iIndex = 2
          Do While IO.Directory.Exists(sFolder & "" & iIndex.ToString)
            iIndex += 1
          Loop
          sFolder = sFolder & "" & iIndex.ToString
        End If
        IO.Directory.CreateDirectory(sFolder)
        lstCreatedDirs.Add(sFolder)
        ' The drive-letter parent is recorded once per source folder, so lstCreatedDirs can hold
        ' the same parent several times.
        lstCreatedDirs.Add(IO.Path.GetDirectoryName(sFolder))
        sDestFolders(i) = sFolder
        ' This hash equals FileInfoCard.PathHashCode, which ScanDrive.DoTask sets from the same
        ' folder string, so a card can be mapped back to its destination folder without storing
        ' paths.
        iFolderHashes(i) = sFolders(i).GetHashCode
      Next

      ' iFolder caches the last matched folder. Cards from one folder usually follow each other,
      ' so the linear search below runs only when the hash changes. A card whose hash matches no
      ' folder keeps the previous index.
      iFolder = 0
      For Each oCard As FileInfoCard In lstFiles
        If Not CheckContinue() Then Return False

        If oCard.PathHashCode <> iFolderHashes(iFolder) Then
          For j As Integer = 0 To iFolderHashes.GetUpperBound(0)
            If oCard.PathHashCode = iFolderHashes(j) Then
              iFolder = j
              Exit For
            End If
          Next
        End If

        ' A card can hold several files that share one number but have different extensions; each
        ' one is copied separately, into the same folder.
        For iFile As Integer = 0 To oCard.FileNames.Count - 1
          ' The Do loop repeats the same file until it is copied, skipped with Ignore, or the
          ' whole method is aborted; Retry simply starts another pass.
          Do
            Try
              With oCard.FileNames(iFile)
                sFileName = .Source.DisplayName
                oDestFile = RenraRia.File.FileInfo.Create(IO.Path.Combine(sDestFolders(iFolder), sFileName))
                .Source.CopyTo(oDestFile)
                ' Clearing the archive bit marks the card file as copied, and a later scan with
                ' the archive-only option skips files whose bit is clear.
                If _bDelArchive Then
                  .Source.Attributes = .Source.Attributes And Not IO.FileAttributes.Archive
                End If
                ' The original card file is recorded here, before Source is replaced by the copy
                ' at the end of the block.
                _CopiedFiles.Add(.Source)
                ' The copy is made writable and gets the archive bit, whatever attributes it took
                ' over from the card.
                oDestFile.Attributes = (oDestFile.Attributes And Not IO.FileAttributes.ReadOnly) Or IO.FileAttributes.Archive

                If bShowInfo Then
                  infoSourcePath.Text = _Resources(46) & .Source.DirectoryName
                  infoSourceFile.Text = _Resources(47) & sFileName
                  infoDestPath.Text = _Resources(48) & sDestFolders(iFolder)
                  infoDestFile.Text = _Resources(49) & sFileName
                  infoSize.Text = _Resources(50) & FormatBytes(.Source.Length)
                  infoChangeTime.Text = _Resources(51) & .Source.LastWriteTime.ToString("")
                  If _bThumbShow Then
                    ' A thumbnail is tried only for recognised picture types; any failure while
                    ' decoding blanks the preview instead of stopping the copy.
                    If RenraRia.Picture.Picture.TestFileType(oDestFile.DisplayName) Then
                      Try
                        Using oPicture As New RenraRia.Picture.Picture(oDestFile, True, False)
                          picThumbnail.Image = oPicture.Thumbnail
                        End Using
                      Catch
                        picThumbnail.Image = Nothing
                      End Try
                    Else
                      picThumbnail.Image = Nothing
                    End If
                    picThumbnail.Update()
                  End If
                  tsStatus.Refresh()
                  StatusStrip.Refresh()
                End If
                ' The copy loop runs on the UI thread, so DoEvents is what keeps the form painting
                ' and reacting to input between files.
                Application.DoEvents()
                ' From here on this FilePositions points at the cached copy, so renaming and
                ' verification in StartDownload read from the cache and not from the card.
                .Source = oDestFile
              End With
              Exit Do
            Catch ex As Exception
              Try
                Me.TopMost = False
                ' Abort ends the method with False. Ignore leaves the file on the card: its Source
                ' is unchanged and it is not added to _CopiedFiles. Any other answer retries the
                ' same file.
                Dim eResult As eButton = RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(28), oCard.FileNames(iFile).Source, sDestFolders(iFolder)) & "" & ex.Message & "" & _Resources(24), _Resources(2), eIcon.Question, eButton.AbortRetryIgnore, eButton.None, "")
                If eResult = eButton.Abort Then Return False
                If eResult = eButton.Ignore Then Exit Do
              Finally
                ' The Finally restores TopMost also when the Abort branch returns.
                Me.TopMost = True
              End Try
            End Try
          Loop
        Next

        ProgressBar.PerformStep()
        If _tba IsNot Nothing Then
          _tba.SetProgressValue(ProgressBar.Value, ProgressBar.Maximum, Me.Handle)
        End If
      Next
    Next

    Return True
  End Function

  ''' <summary>
  ''' Starts one background scanner for each selected list entry and blocks until all of them have
  ''' finished, pumping messages while it waits. It returns the scanners in selection order with
  ''' their Action handler removed. The entry's key decides between a ScanDrive, which reads the
  ''' numbered subfolders below sDCIMPath, and a ScanFolder; the entry's value is the path given to
  ''' the scanner.
  ''' </summary>
  Private Function ScanSelectedDrives(ByVal sDCIMPath As String, ByVal oLinkSort As LinkSortingInfo) As List(Of ScanDrive)
    Dim lstScanner As New List(Of ScanDrive)
    Dim oScanner As ScanDrive
    Dim bReady As Boolean

    For i As Integer = 0 To lstDrives.SelectedIndices.Count - 1
      If CStr(DirectCast(lstDrives.Items(lstDrives.SelectedIndices(i)), DictionaryEntry).Key).Contains("") Then
        oScanner = New ScanDrive(Me, DirectCast(lstDrives.Items(lstDrives.SelectedIndices(i)), DictionaryEntry).Value.ToString, sDCIMPath, oLinkSort, _bCopyArchiveOnly, ThreadPriority.Normal)
      Else
        oScanner = New ScanFolder(Me, DirectCast(lstDrives.Items(lstDrives.SelectedIndices(i)), DictionaryEntry).Value.ToString, oLinkSort, _bCopyArchiveOnly, ThreadPriority.Normal)
      End If
      ' The handler is attached before Start so that status messages raised at the very beginning
      ' of DoTask are not lost.
      AddHandler oScanner.Action, AddressOf Scanner_Action
      oScanner.Start()
      lstScanner.Add(oScanner)
    Next

    ' Scanners report progress through Me.Invoke, which waits for the UI thread. Calling DoEvents
    ' while any scanner is unfinished lets those calls run; without it the scanners and this loop
    ' would wait on each other.
    Do
      bReady = True
      For Each oItem As ScanDrive In lstScanner
        If Not oItem.IsCompleted Then
          bReady = False
          Application.DoEvents()
          Exit For
        End If
      Next
    Loop Until bReady

    For Each oItem As ScanDrive In lstScanner
      RemoveHandler oItem.Action, AddressOf Scanner_Action
    Next

    Return lstScanner
  End Function

  ''' <summary>
  ''' Runs on the scanner's thread. Invoke hands the text to UpdateStatus through _DelegateStatus on
  ''' the UI thread and blocks the scanner until the text is shown.
  ''' </summary>
  Private Sub Scanner_Action(ByVal psPath As String)
    Me.Invoke(_DelegateStatus, New Object() {psPath})
  End Sub

  Private Sub UpdateStatus(ByVal psText As String)
    ' The lock serialises status updates. Updating the parent strip repaints it at once, even
    ' while the UI thread is busy in a loop.
    SyncLock SyncStatus
      Status.Text = psText
      Status.GetCurrentParent().Update()
    End SyncLock
  End Sub

  Private Sub InitProgress(ByVal piMaximum As Integer)
    ProgressBar.Value = 0
    ProgressBar.Minimum = 0
    ProgressBar.Maximum = piMaximum
    If _tba IsNot Nothing Then
      _tba.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
    End If
  End Sub

  Private Sub cmdRefreshDrive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefreshDrive.Click
    LoadCards()
    UpdateButtons()
  End Sub

  Private Sub cmdDirectoryBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDirectoryBrowse.Click
    ' The rename list is reloaded from the keys of the rename section in _RenameINI after the
    ' dialog closes, whatever result the dialog returned.
    Using dlg As New dlgCopyCardVariable
      dlg.TargetPath = txtDestPath.Text
      If dlg.ShowDialog(Me) = DialogResult.OK Then
        txtDestPath.Text = dlg.TargetPath
      End If
      With cmbRenameList
        Try
          .BeginUpdate()
          .Items.Clear()
          .Items.AddRange(_RenameINI.Item(My.Resources.IniSecRename, True).Keys())
        Finally
          .EndUpdate()
        End Try
      End With
    End Using
  End Sub

  ''' <summary>
  ''' Adds any folder as a source entry next to the card drives. The folder is added only when at
  ''' least one file exists somewhere below it, and afterwards every entry in the list is selected.
  ''' sLastFolder is Static, so the folder chosen last is offered again on the next click; at first
  ''' it is the desktop.
  ''' </summary>
  Private Sub cmdLoadFromFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLoadFromFolder.Click
    Static sLastFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Dim sFiles As String()
    Dim sFolder As String

    ' Every early return below pairs EndUpdate and ResumeLayout with these calls, so the list is
    ' never left suspended.
    lstDrives.SuspendLayout()
    lstDrives.BeginUpdate()
    lstDrives.DisplayMember = ""
    sFolder = Nothing

    Using dlg As New FolderBrowserDialog
      With dlg
        .SelectedPath = sLastFolder
        .ShowNewFolderButton = False
        .Description = _Resources(59)
        If .ShowDialog(Me) = DialogResult.OK Then
          sLastFolder = .SelectedPath
          sFolder = sLastFolder
        Else
          lstDrives.EndUpdate()
          lstDrives.ResumeLayout()
          Return
        End If
      End With
    End Using

    ' The recursive listing is used only to test that the folder is not empty.
    sFiles = IO.Directory.GetFiles(sFolder, "*", IO.SearchOption.AllDirectories)
    If sFiles.Length = 0 Then
      lstDrives.EndUpdate()
      lstDrives.ResumeLayout()
      Return
    End If

    ' Key and value are both the folder path; ScanSelectedDrives passes the value to the scanner.
    lstDrives.Items.Add(New DictionaryEntry(sFolder, sFolder))
    lstDrives.EndUpdate()
    lstDrives.ResumeLayout()

    ' Every entry is selected, drives already listed included, so the next run scans them together
    ' with the new folder.
    For i As Integer = 0 To lstDrives.Items.Count - 1
      lstDrives.SetSelected(i, True)
    Next

    Me.Activate()
    Me.BringToFront()
    UpdateButtons()
  End Sub

  ''' <summary>
  ''' Sortierung der Bilder beim Einlesen der Karte
  ''' </summary>
  Public Enum LinkSortingInfo
    ''' <summary>
    ''' Files stay in the order the scan found them.
    ''' </summary>
    UnSorted
    ''' <summary>
    ''' Sorted by SortName, the last four characters of the file name.
    ''' </summary>
    FileName
    ''' <summary>
    ''' Sorted by a SortDate taken from the last write time; ties are broken by SortName.
    ''' </summary>
    FileDateTime
    ''' <summary>
    ''' Sorted by a SortDate taken from the EXIF capture time where available; ties are broken by
    ''' SortName.
    ''' </summary>
    ExifDateTimeOriginal
  End Enum

  Public Delegate Sub FirstFileEventHandler(ByVal FileName As String)
  Private Delegate Sub StatusDelegate(ByVal Text As String)

  ''' <summary>
  ''' Groups the files of one shot. All files whose names without extension end in the same four
  ''' characters, such as IMG_0042.a and IMG_0042.b, share one card.
  ''' </summary>
  Public Class FileInfoCard

    Public FileNames As New List(Of FilePositions)
    ''' <summary>
    ''' String hash of the source folder in which the card was first seen, used to find that folder
    ''' again in a Folders array.
    ''' </summary>
    Public PathHashCode As Integer
    Public SortName As String
    ''' <summary>
    ''' The date used by SortCompareDate. Which file of the group supplies it depends on the sorting
    ''' mode in DoTask.
    ''' </summary>
    Public SortDate As Date

  End Class

  ''' <summary>
  ''' Holds the source, the target and the optional backup location of one file. CopyScannedFiles
  ''' replaces Source with the cached copy.
  ''' </summary>
  Public Class FilePositions

    Public Source As FileInfo
    Public Destination As FileInfo
    Public Backup As FileInfo

    Public Sub New()
    End Sub

    Public Sub New(ByVal vSource As FileInfo)
      Me.Source = vSource
    End Sub

  End Class

  ''' <summary>
  ''' One destination rule parsed from the destination text. Its optional extension filters decide
  ''' which files the rule applies to.
  ''' </summary>
  Public Class PathParam

    Public Path As String = ""
    Protected _Directory As String
    Protected _File As String

    Public OnlyExtensions As String
    Public DenyExtensions As String
    Public ParameterText As String

    ''' <summary>
    ''' Tells whether this rule applies to psPath. When OnlyExtensions is set it alone decides and
    ''' DenyExtensions is ignored; otherwise a file is accepted unless DenyExtensions contains its
    ''' extension. Both tests are plain substring checks of the lower-cased extension, with its
    ''' leading dot, against the filter text. A null or empty path is never accepted.
    ''' </summary>
    Public Function GuiltyForPath(ByVal psPath As String) As Boolean
      If String.IsNullOrEmpty(psPath) Then Return False

      Dim sExtension As String = IO.Path.GetExtension(psPath).ToLower
      If String.IsNullOrEmpty(Me.OnlyExtensions) = False Then
        If Me.OnlyExtensions.Contains(sExtension) = False Then Return False
        Return True
      End If
      If String.IsNullOrEmpty(Me.DenyExtensions) = False Then
        If Me.DenyExtensions.Contains(sExtension) = True Then Return False
      End If
      Return True
    End Function

    ''' <summary>
    ''' Must run before File or Directory is read; StartDownload calls it for every rule before it
    ''' builds any path. Path goes through NormPath with the My Pictures folder as the second
    ''' argument and is then split into directory and file name.
    ''' </summary>
    Public Sub GenerateFileVariables()
      Me.Path = RenraRia.Path.NormPath(Me.Path, RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyPictures), Nothing)
      Me._Directory = IO.Path.GetDirectoryName(Me.Path)
      Me._File = IO.Path.GetFileName(Me.Path)
    End Sub


    Public ReadOnly Property File() As String
      Get
        Return Me._File
      End Get
    End Property

    Public ReadOnly Property Directory() As String
      Get
        Return Me._Directory
      End Get
    End Property

  End Class

  Private Class DriveState
    Public Drive As String
    Public State As RenraRia.Hardware.DriveController.ActiveMessage
  End Class

  Partial Public Class ScanDrive
    Inherits RenraRia.Threading.ThreadWrapperBase
    Implements IDisposable

    ''' <summary>
    ''' Raised with status text from the scanner's thread; CopyCard passes the text on to the status
    ''' bar.
    ''' </summary>
    Public Event Action As ActionEventHandler

    Private _Drive As String
    Private _DCIMPath As String
    Protected _SortType As LinkSortingInfo
    ''' <summary>
    ''' _Files is the ordered result. _FilesIndex maps a SortName to its card so that files with the
    ''' same ending join one card, and it spans all folders of one scan. _Dirs lists the qualifying
    ''' folders in scan order.
    ''' </summary>
    Protected _Files As List(Of FileInfoCard) = New List(Of FileInfoCard)
    Protected _FilesIndex As Hashtable = New Hashtable
    Protected _Dirs As List(Of String) = New List(Of String)
    Protected _ScanArchiveOnly As Boolean = False

    Protected _Form As Form

    Private disposedValue As Boolean

    ''' <summary>
    ''' For subclasses such as ScanFolder that have no drive or DCIM path; those fields stay
    ''' Nothing.
    ''' </summary>
    Protected Sub New(ByVal vForm As Form, ByVal vLinkSort As LinkSortingInfo, ByVal bCopyArchiveOnly As Boolean, Optional ByVal ePriority As ThreadPriority = ThreadPriority.Normal)
      MyBase.New()
      _Form = vForm

      Me.Thread.Priority = ePriority
      Me._SortType = vLinkSort
      Me._ScanArchiveOnly = bCopyArchiveOnly
    End Sub

    Public Sub New(ByVal vForm As Form, ByVal vDrive As String, ByVal vDCIMPath As String, ByVal vLinkSort As LinkSortingInfo, ByVal bCopyArchiveOnly As Boolean, Optional ByVal ePriority As ThreadPriority = ThreadPriority.Normal)
      MyBase.New()
      _Form = vForm

      Me.Thread.Priority = ePriority
      Me._Drive = vDrive
      Me._SortType = vLinkSort
      ' Leading backslashes are removed so that Path.Combine(_Drive, _DCIMPath) in DoTask does not
      ' treat the DCIM path as rooted and drop the drive. "\DCIM" becomes "DCIM" and combines to
      ' "E:\DCIM".
      Me._DCIMPath = vDCIMPath.TrimStart(CChar("\"))
      Me._ScanArchiveOnly = bCopyArchiveOnly
    End Sub

    ''' <summary>
    ''' Visual Basic lets only the declaring class raise an event, so derived scanners report status
    ''' through this method.
    ''' </summary>
    Protected Sub OnAction(ByVal psPath As String)
      RaiseEvent Action(psPath)
    End Sub

    Public Overridable ReadOnly Property Drive() As String
      Get
        Return Me._Drive
      End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy; CopyScannedFiles and StartDownload change the
    ''' FilePositions inside it.
    ''' </summary>
    Public ReadOnly Property Files() As List(Of FileInfoCard)
      Get
        Return Me._Files
      End Get
    End Property

    ''' <summary>
    ''' Builds a new array on each call, in the order DoTask found the folders; ScanFolder overrides
    ''' it with its single folder.
    ''' </summary>
    Public Overridable ReadOnly Property Folders() As String()
      Get
        Return Me._Dirs.ToArray
      End Get
    End Property

    Protected Sub SetTopMost(ByVal pbTopMost As Boolean)
      _Form.TopMost = pbTopMost
    End Sub

  End Class

End Class
