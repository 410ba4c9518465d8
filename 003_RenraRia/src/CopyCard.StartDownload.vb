#Region "Imports"

Imports System.IO
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture

#End Region ' Imports

Partial Public Class CopyCard
  Inherits Form
  Implements ILocalizationResource

#Region "Private function"

  ' Copy files
  Private Function StartDownload() As Boolean
    ' Runs the whole import. It reads the options, parses the destination rules and scans the
    ' selected sources, optionally copying them to a cache folder and waiting for further cards.
    ' It then computes destination and backup names for every card, creates the folders, copies
    ' with collision numbering, removes the copied files, stores the counters in the ini file and
    ' finally starts an optional batch. It returns False when validation fails or the user cancels
    ' a folder or copy step. It returns True on success and on most early exits, including stops
    ' reported by DoEvents.
    _Run = True ' start copy
    Try
      ' The check boxes are copied into fields because ScanSelectedDrives, the scanners and
      ' CopyScannedFiles read these fields rather than the controls.
      _bThumbShow = chkThumbShow.Checked
      _bCopyArchiveOnly = chkCopyOnlyArchiv.Checked
      _bDelArchive = chkSetFileAttribute.Checked
      _bDelPicsWithReadOnly = chkDelAlsoReadOnly.Checked
      _XMPImport = chkXMPImport.Checked
      Dim bCopyCacheAndWait As Boolean = chkCacheAndWait.Checked
      _DoEject = chkDoEject.Checked
      Dim bBackup As Boolean = chkBackup.Checked
      Dim bThumbnailCreate As Boolean = chkThumbnailCreate.Checked
      Dim bRepair As Boolean = chkRepair.Checked
      Dim bBatch As Boolean = chkBatch.Checked
      Dim strBatch As String = cmbBatch.Text
      ' Batch processing is switched off when no batch name is chosen, so a checked box alone has
      ' no effect.
      If String.IsNullOrEmpty(strBatch) Then bBatch = False

      ' read settings
      Dim strSourcePathRoot As String = txtSourcePathDCF.Text
      Dim strDestPath As String = txtDestPath.Text
      Dim listPathParam As List(Of PathParam) = New List(Of PathParam)
      Dim strBackupPath As String = txtBackupPath.Text
      ' The defaults are Sorted mode with UnSorted order; the radio buttons and cmbSort below can
      ' change both.
      Dim iReadLinkMode As LinkMode = LinkMode.Sorted
      Dim iLinkSorting As LinkSortingInfo = LinkSortingInfo.UnSorted
      Dim iFolder As DirectoryMode = DirectoryMode.Index
      ' -1 holds only until Index mode reads the stored start number; the other modes never use
      ' this value.
      Dim iStartNumber As Integer = -1
      Dim iLastOrSelectedYear As Integer = 0
      Dim iFolderCount As Integer = 0

      ' read constant from ini
      Dim strDefaultFolder As String = _Section.KeyExt(KEY_DEST_DEFAULTDIRPATTERN, Path.Combine(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyPictures), String.Format(KEY_DEST_DEFAULTDIR, Now)))
      ' Any nonzero ini value turns this option on.
      Dim bUseDateFromPicture As Boolean = CInt(_Section.KeyExt(KEY_DEST_EXIF_CREATE_DATE, KEY_DEST_EXIF_CREATE_DATE_DEFAULT)) <> 0

      ' Maps a year to that year's next folder counter. Year mode loads it from the ini file, and
      ' it is written back at the end.
      Dim iYearDic As New Hashtable ' index count for files per year
      Dim listFiles As New List(Of FileInfoCard)
      ' Collects the files copied in this run for the batch window and for the FirstFile event.
      Dim listFilesFromBatch As New List(Of RenraRia.File.FileInfo)
      ' CopyScannedFiles fills this list with the folders it creates, and the list is later passed
      ' to ShowMissingOtherFiles.
      Dim listMissingOtherFiles As New List(Of String)

      HideProgress()

      ' generate path param
      If String.IsNullOrEmpty(strDestPath) Then
        TopMost = False
        Message.Show(Me, _Resources(13), KEY_PLACEHOLDERS, eIcon.Exclamation, eButton.Ok, eButton.None, KEY_PLACEHOLDERS1)
        TopMost = True
        Return False
      End If
      ' The text is checked twice: once for null or empty, and again after Trim, which catches
      ' text made only of spaces.
      strDestPath = strDestPath.Trim
      If String.IsNullOrEmpty(strDestPath) Then
        TopMost = False
        Message.Show(Me, _Resources(13), KEY_PLACEHOLDERS, eIcon.Exclamation, eButton.Ok, eButton.None, KEY_PLACEHOLDERS1)
        TopMost = True
        Return False
      End If

      ' Searching for more copy action at the string: separator split an array
      Dim strDestPaths() As String = strDestPath.Split(";"c)
      ' The destination text holds one or more rules separated by ';'. Each rule is either a plain
      ' path or "=parameters>path", and each becomes a PathParam. A rule with more than one '>' is
      ' rejected, and so is a two-part rule that does not start with '='; the message shows the
      ' rule's 1-based position.
      For iPath As Integer = 0 To strDestPaths.GetUpperBound(0)
        Dim param As New PathParam
        Dim st() As String = strDestPaths(iPath).Split(">"c)
        Select Case st.Length
          ' the length can be only 1 or 2
          Case 1
            param.Path = st(0)
          Case 2
            ' In the parameter form, an empty or blank path after '>' is refused.
            If st(0).StartsWith("=") Then
              If String.IsNullOrEmpty(st(1)) Then
                TopMost = False
                Message.Show(Me, _Resources(13), KEY_PLACEHOLDERS, eIcon.Exclamation, eButton.Ok, eButton.None, KEY_PLACEHOLDERS1)
                TopMost = True
                Return False
              End If
              param.Path = st(1).Trim
              If String.IsNullOrEmpty(param.Path) Then
                TopMost = False
                Message.Show(Me, _Resources(13), KEY_PLACEHOLDERS, eIcon.Exclamation, eButton.Ok, eButton.None, KEY_PLACEHOLDERS1)
                TopMost = True
                Return False
              End If
              ' ParameterText is everything between the '=' and the '>', trimmed.
              param.ParameterText = st(0).Substring(1).Trim
              ' Each space-separated token is split on ':' and ',' with empty parts removed. A
              ' token needs a name and at least one value, and unknown names are ignored. For a
              ' token "name:A,B" whose name matches KEY_IMEX_ONLYEXT, OnlyExtensions receives "/a"
              ' and then "/b" after its starting value.
              For Each s1 As String In param.ParameterText.Split(" "c) ' Space separator
                st = s1.Split({":"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If st.Length > 1 Then
                  Select Case st(0).ToLower
                    Case KEY_IMEX_ONLYEXT
                      param.OnlyExtensions = KEY_PLACEHOLDERS
                      For i As Integer = 1 To st.GetUpperBound(0) ' begin after the name
                        ' Values are trimmed of the KEY_NARROWBRACING characters and lower-cased,
                        ' because GuiltyForPath compares lower-cased extensions.
                        param.OnlyExtensions &= "/" & st(i).Trim(KEY_NARROWBRACING.ToCharArray).ToLower
                      Next
                    Case KEY_IMEX_DENYEXT
                      param.DenyExtensions = KEY_PLACEHOLDERS
                      For i As Integer = 1 To st.GetUpperBound(0) ' begin after the name
                        param.DenyExtensions &= "/" & st(i).Trim(KEY_NARROWBRACING.ToCharArray).ToLower
                      Next
                  End Select
                End If
              Next
            Else
              TopMost = False
              Message.Show(Me, String.Format(_Resources(14), Environment.NewLine, (iPath + 1).ToString, strDestPaths(iPath)), " ", eIcon.Exclamation, eButton.Ok,
                            eButton.None, KEY_PLACEHOLDERS1)
              TopMost = True
              Return False
            End If
          ' A rule with more than one '>' ends up here.
          Case Else
            TopMost = False
            Message.Show(Me, String.Format(_Resources(14), Environment.NewLine, (iPath + 1).ToString, strDestPaths(iPath)), " ", eIcon.Exclamation, eButton.Ok,
                          eButton.None, KEY_PLACEHOLDERS1)
            TopMost = True
            Return False
        End Select

        ' It should always end with PictureTake
        If param.Path.EndsWith(Path.DirectorySeparatorChar) Then param.Path &= KEY_IMEXDATE_PICTURETAKE

        ' Level check: only a picture name
        If Not param.Path.Contains(Path.DirectorySeparatorChar) Then
          ' A path without any directory separator, even after a trailing separator has been
          ' completed, names only a file and is refused.
          TopMost = False
          Message.Show(Me, String.Format(_Resources(15), param.Path), " ", eIcon.Exclamation, eButton.Ok,
                        eButton.None, KEY_PLACEHOLDERS)
          TopMost = True
          Return False
        End If

        listPathParam.Add(param)
      Next

      ' generate directories
      Dim bUseDateTime As Boolean = UsesDateTime(listPathParam)

      ' check backup path
      If bBackup Then

        ' The backup folder is checked only when backup is on. It must not be empty, and it must
        ' not be blank once trailing separators are removed.
        If String.IsNullOrEmpty(strBackupPath) Then
          TopMost = False
          Message.Show(Me, _Resources(16), " ", eIcon.Exclamation, eButton.Ok,
                        eButton.None, KEY_PLACEHOLDERS1)
          TopMost = True
          Return False
        End If
        strBackupPath = strBackupPath.TrimEnd(Path.DirectorySeparatorChar).Trim
        If String.IsNullOrEmpty(strBackupPath) Then
          TopMost = False
          Message.Show(Me, _Resources(16), " ", eIcon.Exclamation, eButton.Ok,
                        eButton.None, KEY_PLACEHOLDERS1)
          TopMost = True
          Return False
        End If

        ' Check more backup path
        For i As Integer = 0 To listPathParam.Count - 1
          ' The backup folder may not be the folder of any destination rule; the comparison
          ' ignores case. For a rule "D:\Pics\name", a backup folder "D:\Pics" is refused.
          If strBackupPath.Equals(Path.GetDirectoryName(listPathParam(i).Path), StringComparison.OrdinalIgnoreCase) Then
            TopMost = False
            Message.Show(Me, String.Format(_Resources(17), listPathParam(i).Path), " ", eIcon.Exclamation,
                          eButton.Ok, eButton.None, KEY_PLACEHOLDERS1)
            TopMost = True
            Return False
          End If
        Next

      End If

      ' only for Filename
      strBackupPath &= Path.DirectorySeparatorChar & KEY_PLACEHOLDERS

      ' selected sorting
      Select Case True
        ' Select Case True takes the first checked radio button; when neither is checked the mode
        ' stays Sorted.
        Case radPriorCopy.Checked
          iReadLinkMode = LinkMode.Range
        Case radOwnPath.Checked
          iReadLinkMode = LinkMode.OwnPath
      End Select
      ' Only Sorted mode reads cmbSort. Index 0 or no selection keeps UnSorted, which leaves each
      ' scanner's order as found.
      If iReadLinkMode = LinkMode.Sorted Then
        Select Case cmbSort.SelectedIndex
          Case 1
            iLinkSorting = LinkSortingInfo.FileName
          Case 2
            iLinkSorting = LinkSortingInfo.FileDateTime
          Case 3
            iLinkSorting = LinkSortingInfo.ExifDateTimeOriginal
        End Select
      End If

      ' get input from user
      Select Case cmbIndex.SelectedIndex
        ' Index mode carries on numbering from the value stored at the end of the previous run,
        ' with "1" as the default; a value that cannot be parsed restarts at 0.
        Case -1, 0
          iFolder = DirectoryMode.Index
          If Not Integer.TryParse(_Section.KeyExt(KEY_DEST_INDEX, "1"), iStartNumber) Then
            iStartNumber = 0
          End If
        Case 1
          ' Year mode loads one counter per year from the ini file: the key name without
          ' KEY_DESTYEARKEYPRE becomes the year, and the key's value its counter.
          iFolder = DirectoryMode.Year
          Dim keys() As INI.Key = _Section.KeyObjectStructuredData(KEY_DEST_YEAR, True)
          cmbYear.Sorted = True

          For Each k As INI.Key In keys
            iYearDic.Add(CType(k.Name.Replace(KEY_DESTYEARKEYPRE, KEY_PLACEHOLDERS), Integer), CType(k.Value, Integer))
          Next
        Case 2
          iFolder = DirectoryMode.Directory
      End Select

      TabControl.SelectedTab = TabPageWork

      ' DoEvents here is the form's own Boolean function; whenever it returns True the method
      ' leaves with True and copies nothing.
      If DoEvents() Then
        Return True
      End If

      ' Set when the user answers Yes to the no-drive question; that answer ends the scanning
      ' loop.
      Dim bAgainSearchDrives As Boolean = False
      ' search always new drives
      Do ' while: card is not recognized as a drive
        UpdateStatus(_Resources(18))
        ' Scanners pile up in _ActionList across all passes, so every card scanned in this loop is
        ' handled in the copy phase.
        Dim listScan As List(Of ScanDrive) = ScanSelectedDrives(strSourcePathRoot, iLinkSorting)
        _ActionList.AddRange(listScan)

        If DoEvents() Then
          Return True
        End If

        ' Without cache-and-wait, one scan pass is enough.
        If Not bCopyCacheAndWait Then Exit Do

        ' The card's files are copied to the cache folder first. Their Source then points at the
        ' cached copies, so the card can be removed before renaming. A failed or aborted cache
        ' copy ends the run with True.
        If Not CopyScannedFiles(listScan, strDefaultFolder, bUseDateFromPicture, listMissingOtherFiles) Then
          Return True
        End If

        ' lstDrives is emptied so that LoadCards below lists only the drives present now.
        RemoveCopiedFiles()
        lstDrives.Items.Clear()
        HideProgress()
        ' Trying to avoid the used threads, now shows the taskbar
        Dim active As New RenraRia.Hardware.DriveController.ActiveMessage
        Try
          ' The handler is attached only for the eject phase. The Finally removes it again, also
          ' when Cancel returns.
          AddHandler active.MessageEvent, AddressOf ActiveMessageEvent
          TopMost = False
          UpdateStatus(_Resources(57))
          ' DoEvents needs so the program does not have a small button taskbar region, it is displayed here
          System.Windows.Forms.Application.DoEvents()

          ' Watch the USB port for all drives that are ready
          Try
            ' Only completed drive scanners are ejected, never ScanFolder ones, and only when
            ' their drive reports as removable or CD-ROM. Any exception while ejecting is
            ' swallowed so the run goes on.
            For Each sd As ScanDrive In listScan
              ' Test sources
              If sd.IsCompleted AndAlso TryCast(sd, ScanFolder) Is Nothing Then
                Dim d As New DriveInfo(sd.Drive)
                Select Case d.DriveType
                  Case DriveType.Removable, DriveType.CDRom
                    EjectSelfHandled(d.Name, active)
                End Select
              End If
            Next
          Catch

          End Try

          HideProgress()
          ' OK waits for the next card. Cancel ends the run with True after the Finally restores
          ' TopMost.
          Select Case Message.Show(Me, _Resources(19), _Resources(2), eIcon.Information, eButton.OkCancel,
                                eButton.None, KEY_PLACEHOLDERS)
            Case eButton.Cancel
              Return True
          End Select
        Finally
          RemoveHandler active.MessageEvent, AddressOf ActiveMessageEvent
          TopMost = True
        End Try

        TabControl.SelectedTab = TabPageStart
        Dim bBackStep As Boolean

        ' Reloads the drive list until a decision is made. A found drive is preselected, and the
        ' outer loop scans it. With no drive, No asks again, Yes sets bAgainSearchDrives, and
        ' Cancel ends the run.
        Do ' search always drive until it is correct
          If DoEvents() Then
            Return True
          End If
          bBackStep = False
          LoadCards()

          If lstDrives.Items.Count = 0 Then
            ' no ScanDrive
            Try
              TopMost = False
              Select Case Message.Show(Me, _Resources(20) & Environment.NewLine &
                                  Environment.NewLine & _Resources(21), _Resources(2), eIcon.Question, eButton.YesNoCancel,
                                   eButton.None, KEY_PLACEHOLDERS)
                Case eButton.No
                Case eButton.Yes
                  bAgainSearchDrives = True
                  bBackStep = True
                Case eButton.Cancel
                  Return True
              End Select
            Finally
              TopMost = True
            End Try
          Else
            bBackStep = True
            ' default is the first 
            lstDrives.SelectedIndices.Add(0)
          End If

        Loop While bBackStep = False

        TabControl.SelectedTab = TabPageWork

        ' After Yes the outer loop ends and copying goes ahead with the cards already scanned;
        ' otherwise the newly selected drive is scanned in the next pass.
        If bAgainSearchDrives Then Exit Do

      Loop

      ' The total is a count of cards, which is also the unit the progress bar steps through.
      Dim iFilesCount As Integer = 0
      For Each sd As ScanDrive In _ActionList
        iFilesCount += sd.Files.Count
      Next

      ' With no cards scanned there is nothing to copy, and the run ends with True.
      If iFilesCount = 0 Then Return True

      ' If using only one directory
      InitProgress(iFilesCount - 1)

      Dim dtNow As Date = Now
      Dim sPathBatch As String
      ' The batch stamp is built from the current time with zero-padded fields except the year, so
      ' month 7 becomes "07"; the separators come from the KEY_ constants. OwnPath mode starts
      ' each per-action folder name with this stamp.
      sPathBatch = dtNow.Year.ToString & "-" & dtNow.Month.ToString("00") & "-" & dtNow.Day.ToString("00") & KEY_EXTREMENARROWBRACING &
                     dtNow.Hour.ToString("00") & KEY_PLACEHOLDERS & dtNow.Minute.ToString("00") & KEY_PLACEHOLDERS & dtNow.Second.ToString("00")
      HideProgress()

      If DoEvents() Then Return True
      ' generate path param, variables
      Dim bMoreFiles As Boolean = False
      ' Every rule's Path, File and Directory must be resolved before GetDirByWildMatch uses the
      ' rules below.
      For i As Integer = 0 To listPathParam.Count - 1
        listPathParam(i).GenerateFileVariables()
      Next

      Dim iRenameCasing As Casing = Casing.None

      ' search index, date for files on the drive
      Select Case iReadLinkMode
        ' OwnPath mode treats each scanner as a separate action with its own folder name: the
        ' batch stamp plus a two-digit action number, so the first action gets "01". Cards are
        ' handled in each scanner's own order.
        Case LinkMode.OwnPath

          ' For own path, all folder can be created. Therefore, the driving process of each separate action
          Dim iActionCounter As Integer = 0
          Dim strDest As String = KEY_PLACEHOLDERS
          Dim strPathFile As String = KEY_PLACEHOLDERS

          ' first search for files then copy them
          For Each Source As ScanDrive In _ActionList
            If DoEvents() Then Return True
            iActionCounter += 1
            Dim strPictureTaken() As String = Source.Folders
            ' Hashes of this scanner's folders, in the same order as Folders, to be matched
            ' against each card's PathHashCode.
            Dim folders(strPictureTaken.GetUpperBound(0)) As Integer
            For i1 As Integer = 0 To strPictureTaken.GetUpperBound(0)
              folders(i1) = strPictureTaken(i1).GetHashCode
            Next
            Dim strFolderFilePictureTaken, strFolderFile As String
            strFolderFilePictureTaken = sPathBatch & KEY_EXTREMENARROWBRACING & iActionCounter.ToString("00")
            ' As long as a card's folder equals the first one, the folder name ends in
            ' KEY_EXTREMERARROWBRACING. A switch to folder index l1 replaces that ending with
            ' KEY_EXTREMENARROWBRACING followed by the index.
            strFolderFile = strFolderFilePictureTaken & KEY_EXTREMERARROWBRACING
            Dim l As Integer = 0
            Dim strBackupFile As String = KEY_PLACEHOLDERS
            For Each fi As FileInfoCard In Source.Files
              If DoEvents() Then Return True

              ' The same cached lookup as in CopyScannedFiles: the search runs only when the hash
              ' differs from that of the last folder.
              If fi.PathHashCode <> folders(l) Then
                For l1 As Integer = 0 To folders.GetUpperBound(0)
                  If fi.PathHashCode = folders(l1) Then
                    strFolderFile = strFolderFilePictureTaken & KEY_EXTREMENARROWBRACING & l1.ToString
                    l = l1
                    Exit For
                  End If
                Next

                ' this situation should not happen
                If fi.PathHashCode <> folders(l) Then Debugger.Break()
              End If

              ' only for file name
              Dim FileNameSource As String = GetFileNameRoot(fi)

              ShowStatus(_Resources(22), FileNameSource)

              ' For a recognised picture type, a Picture object is opened on the name root so that
              ' its metadata can drive the renaming. Other files go through the static
              ' GetRenamedFileName4All with the same counters.
              If Picture.TestFileType(FileNameSource) Then

                ' when the information needs of writing, get the next free filename and record then
                Using p As New Picture(FileNameSource, True, False)
                  Select Case iFolder
                    Case DirectoryMode.Index
                      ' Index mode gives every file of a card the same number, so the files share
                      ' one base name and differ only in extension. The counter moves on once per
                      ' card, and only when the rules use date or time fields.
                      For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                        Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                        ' generate dest. path
                        GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                        ' The target is the rule's folder, then the action folder, then the rule's
                        ' file pattern, which GetRenamedFileName expands.
                        Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile & Path.DirectorySeparatorChar & strPathFile

                        ' Rename will also write the meta data,
                        ' we need the filename now, not later.
                        iRenameCasing = Casing.None
                        ' The parentheses turn iStartNumber into an expression, so even a ByRef
                        ' parameter cannot change the counter. iRenameCasing is passed as a
                        ' variable, and the value it holds after the call decides how the source
                        ' extension is cased.
                        strDestFullPath = p.GetRenamedFileName(strDestFullPath, (iStartNumber), True, Nothing, iRenameCasing)
                        Select Case iRenameCasing
                          Case Casing.None
                            ' ChangeExtension replaces whatever extension the renamed path carries
                            ' with the source's own; with Upper, a ".jpg" source ends in ".JPG".
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                          Case Casing.Upper
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                          Case Casing.Lower
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                        End Select
                      Next
                      ' set to the next index
                      If bUseDateTime Then
                        iStartNumber += 1
                      End If
                    ' In Directory mode with date or time fields, all files of a card are first
                    ' named with counter 1. If any of them already exists, all are named again
                    ' with the next counter, so the card keeps one common free number: when
                    ' counter 1 is taken, counter 2 is tried.
                    Case DirectoryMode.Directory
                      If bUseDateTime Then
                        Dim bGenerateSearchFilenameAndWriteFile As Boolean
                        Dim iCounter As Integer = 1
                        Do
                          bGenerateSearchFilenameAndWriteFile = False
                          For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                            Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                            ' generate dest. path
                            GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                            ' Rename will also write the meta data,
                            ' we need the filename now, not later.
                            iRenameCasing = Casing.None
                            Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                            Path.DirectorySeparatorChar & strPathFile
                            strDestFullPath = p.GetRenamedFileName(strDestFullPath, (iCounter), False, Nothing, iRenameCasing)
                            Select Case iRenameCasing
                              Case Casing.None
                                fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                              Case Casing.Upper
                                fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                              Case Casing.Lower
                                fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                            End Select
                          Next

                          iCounter += 1

                          ' if file exist, generate new searchfilename and try rewriting
                          For Each f As FilePositions In fi.FileNames
                            If f.Destination.Exists Then
                              bGenerateSearchFilenameAndWriteFile = True
                              Exit For
                            End If
                          Next

                        Loop While bGenerateSearchFilenameAndWriteFile
                      Else
                        ' Without date or time fields a fixed number 0 is used, and name
                        ' collisions are left to the numbering step during copying.
                        For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                          Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                          ' generate dest. path
                          GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                          ' Rename will also write the meta data.
                          iRenameCasing = Casing.None
                          Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                          Path.DirectorySeparatorChar & strPathFile
                          strDestFullPath = p.GetRenamedFileName(strDestFullPath, 0, True, Nothing, iRenameCasing)
                          Select Case iRenameCasing
                            Case Casing.None
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                            Case Casing.Upper
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                            Case Casing.Lower
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                          End Select
                        Next
                      End If

                    ' Year mode keeps one counter per year. When the picture's year differs from
                    ' the last year, the finished year's counter is stored in iYearDic, and the
                    ' new year's counter is loaded or started at 0. With counting on, cards of
                    ' years A, A, B get A 0, A 1 and B 0, and iYearDic then holds A 2.
                    Case DirectoryMode.Year
                      ' read date from file
                      Dim imageYear As Integer = p.Year

                      If imageYear = iLastOrSelectedYear Then
                        ' same iFolderCount
                      Else
                        ' first year
                        If iLastOrSelectedYear >= 1 Then

                          ' save iFolderCount and set iFolderCounter
                          iYearDic.Remove(iLastOrSelectedYear)
                          ' Hashtable.Add throws for a key that already exists, so the old entry
                          ' is removed first.
                          iYearDic.Add(iLastOrSelectedYear, iFolderCount)
                        End If

                        ' else search in the dictionary
                        If iYearDic.Contains(imageYear) Then
                          iLastOrSelectedYear = imageYear

                          ' read folder count
                          iFolderCount = CInt(iYearDic.Item(iLastOrSelectedYear))
                        Else
                          ' year was not in the list
                          iYearDic.Add(imageYear, 0)
                          iLastOrSelectedYear = imageYear
                          iFolderCount = 0
                        End If
                      End If

                      For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                        Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                        ' generate dest. path
                        GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                        Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                        Path.DirectorySeparatorChar & strPathFile
                        iRenameCasing = Casing.None
                        strDestFullPath = p.GetRenamedFileName(strDestFullPath, (iFolderCount), True, Nothing, iRenameCasing)
                        Select Case iRenameCasing
                          Case Casing.None
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                          Case Casing.Upper
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                          Case Casing.Lower
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                        End Select
                      Next

                      ' prepare folder count for next picture
                      If bUseDateTime Then
                        iFolderCount += 1
                      End If
                  End Select

                  ' The backup file goes into the folder obtained by renaming the backup pattern
                  ' and resolving it through NormPath against the destination folder. It keeps the
                  ' destination's file name.
                  If bBackup Then
                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                      ' backup generate the dest. path
                      strBackupFile = RenraRia.Path.NormPath(p.GetRenamedFileName(strBackupPath & Path.DirectorySeparatorChar & strFolderFile, 0, False, Nothing, Nothing), Path.GetDirectoryName(fp.Destination.FullName), Nothing)
                      fp.Backup = RenraRia.File.FileInfo.Create(Path.GetDirectoryName(strBackupFile) & Path.DirectorySeparatorChar & fp.Destination.DisplayName)
                    Next
                  End If
                End Using
              Else
                ' Copy without image
                Select Case iFolder
                  ' The same schemes as for pictures, but the names come from
                  ' GetRenamedFileName4All, which works from the name root.
                  Case DirectoryMode.Index

                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                      ' generate dest. path
                      GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)
                      Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile & Path.DirectorySeparatorChar & strPathFile

                      iRenameCasing = Casing.None
                      strDestFullPath = Picture.GetRenamedFileName4All(FileNameSource, strDestFullPath, (iStartNumber), True, Nothing, iRenameCasing, False)
                      Select Case iRenameCasing
                        Case Casing.None
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                        Case Casing.Upper
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                        Case Casing.Lower
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                      End Select
                    Next

                    ' set to the next index
                    If bUseDateTime Then
                      iStartNumber += 1
                    End If
                  Case DirectoryMode.Directory
                    If bUseDateTime Then
                      Dim bGenerateSearchFilenameAndWriteFile As Boolean
                      Dim iCounter As Integer = 1
                      Do
                        bGenerateSearchFilenameAndWriteFile = False
                        For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                          Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                          ' generate dest. path
                          GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                          Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                          Path.DirectorySeparatorChar & strPathFile
                          iRenameCasing = Casing.None
                          strDestFullPath = Picture.GetRenamedFileName4All(FileNameSource, strDestFullPath, (iCounter), False, Nothing, iRenameCasing, False)
                          Select Case iRenameCasing
                            Case Casing.None
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                            Case Casing.Upper
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                            Case Casing.Lower
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                          End Select
                        Next

                        iCounter += 1

                        ' if file exist, generate new searchfilename and try rewriting
                        For Each f As FilePositions In fi.FileNames
                          If f.Destination.Exists Then
                            bGenerateSearchFilenameAndWriteFile = True
                            Exit For
                          End If
                        Next

                      Loop While bGenerateSearchFilenameAndWriteFile
                    Else
                      For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                        Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                        ' generate dest. path
                        GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                        iRenameCasing = Casing.None
                        Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                        Path.DirectorySeparatorChar & strPathFile
                        strDestFullPath = Picture.GetRenamedFileName4All(FileNameSource, strDestFullPath, 0, True, Nothing, iRenameCasing, False)
                        Select Case iRenameCasing
                          Case Casing.None
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                          Case Casing.Upper
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                          Case Casing.Lower
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                        End Select
                      Next
                    End If
                  ' For non-picture files, the year comes from the last write time of the name
                  ' root.
                  Case DirectoryMode.Year
                    ' read date from file
                    Dim imageYear As Integer = New FileInfo(FileNameSource).LastWriteTime.Year

                    If imageYear = iLastOrSelectedYear Then
                      ' same iFolderCount
                    Else
                      ' first year

                      ' save iFolderCount and set iFolderCounter
                      If iLastOrSelectedYear >= 1 Then
                        iYearDic.Remove(iLastOrSelectedYear)
                        iYearDic.Add(iLastOrSelectedYear, iFolderCount)
                      End If

                      ' else search in the dictionary
                      If iYearDic.Contains(imageYear) Then
                        iLastOrSelectedYear = imageYear

                        ' read folder count
                        iFolderCount = CInt(iYearDic.Item(iLastOrSelectedYear))
                      Else
                        ' year was not in the list
                        iYearDic.Add(imageYear, 0)
                        iLastOrSelectedYear = imageYear
                        iFolderCount = 0
                      End If
                    End If

                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                      ' generate dest. path
                      GetDirByWildMatch(listPathParam, strDest, strPathFile, fp.Source.FullName)

                      Dim strDestFullPath As String = strDest & Path.DirectorySeparatorChar & strFolderFile &
                                                      Path.DirectorySeparatorChar & strPathFile
                      iRenameCasing = Casing.None
                      strDestFullPath = Picture.GetRenamedFileName4All(FileNameSource, strDestFullPath, (iFolderCount), True, Nothing, iRenameCasing, False)
                      Select Case iRenameCasing
                        Case Casing.None
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension))
                        Case Casing.Upper
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToUpper))
                        Case Casing.Lower
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strDestFullPath, fp.Source.Extension.ToLower))
                      End Select
                    Next

                    ' prepare folder count for next picture
                    If bUseDateTime Then
                      iFolderCount += 1
                    End If
                End Select

                ' Backup locations for non-picture files are derived the same way, with
                ' GetRenamedFileName4All in place of the Picture object.
                If bBackup Then

                  For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                    Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                    ' backup generate the dest. path
                    strBackupFile = RenraRia.Path.NormPath(Picture.GetRenamedFileName4All(FileNameSource, strBackupPath & Path.DirectorySeparatorChar & strFolderFile, 0, False, Nothing, Nothing, False), fp.Destination.DirectoryName, Nothing)
                    fp.Backup = RenraRia.File.FileInfo.Create(Path.GetDirectoryName(strBackupFile) & Path.DirectorySeparatorChar & fp.Destination.DisplayName)
                  Next
                End If
              End If

              ' After generation of a FilePosition copy list
              Dim strRealDestPath As String = KEY_PLACEHOLDERS
              ' Every destination folder must exist before copying. GenerateAllPath reports a
              ' failure and puts the path it could not create into strRealDestPath. Retry
              ' re-evaluates the Do Until condition, so creating the folder is attempted again;
              ' Cancel ends the run with False.
              For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                Do Until GenerateAllPath(fp.Destination.FullName, strRealDestPath, False)
                  Try
                    TopMost = False
                    Select Case Message.Show(Me, String.Format(_Resources(23), FileNameSource, fp.Destination.FullName) &
                                            Environment.NewLine & strRealDestPath & Environment.NewLine & Environment.NewLine &
                                            _Resources(24), _Resources(2), eIcon.Exclamation, eButton.RetryCancel, eButton.None, KEY_PLACEHOLDERS)
                      Case eButton.Retry
                        Continue Do
                      Case eButton.Cancel
                        Return False
                    End Select
                  Finally
                    TopMost = True
                  End Try
                Loop

                ' If backup, check this too
                If bBackup Then
                  ' When backup is on, the backup folder is handled the same way.
                  Do Until GenerateAllPath(fp.Backup.FullName, strRealDestPath, False)
                    Try
                      TopMost = False
                      Select Case Message.Show(Me, String.Format(_Resources(25), FileNameSource, fp.Backup.FullName) &
                                              Environment.NewLine & strRealDestPath & Environment.NewLine & Environment.NewLine &
                                              _Resources(24), _Resources(2), eIcon.Exclamation, eButton.RetryCancel, eButton.None, KEY_PLACEHOLDERS)
                        Case eButton.Retry
                          Continue Do
                        Case eButton.Cancel
                          Return False
                      End Select
                    Finally
                      TopMost = True
                    End Try
                  Loop
                End If
              Next

              ' bWriteOnSameFile is True when _GetSourceXMP finds something for this card, and it
              ' is passed to every copy call for the card.
              Dim bWriteOnSameFile As Boolean = _GetSourceXMP(fi) IsNot Nothing

              ' In cache-and-wait mode the sources are the cached copies and CopyVerifyFileXCR is
              ' used; CopyScannedFiles has already filled _CopiedFiles. Otherwise CopyVerifyFile
              ' copies from the card and each source is added to _CopiedFiles.
              If bCopyCacheAndWait Then
                For Each fp As FilePositions In fi.FileNames
                  Dim strExt As String = fp.Destination.Extension
                  Do
                    Try
                      ' An existing destination is never overwritten. A counter from 2 to 2000 is
                      ' placed between KEY_NARROWBRACING and KEY_WIDEBRACING in the name, and the
                      ' first free name is taken.
                      If fp.Destination.Exists Then
                        Dim strFileNameWithOutExt As String = fp.Destination.FullNameWithOutExtension
                        For i As Integer = 2 To 2000
                          Dim file As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(strFileNameWithOutExt & KEY_NARROWBRACING & i.ToString & KEY_WIDEBRACING & strExt)
                          If Not file.Exists Then
                            fp.Destination = file
                            ' A copy call that returns False ends the whole run with False.
                            If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                            Exit Do
                          End If
                        Next
                      Else
                        If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                        Exit Do
                      End If

                      ' The file already exists 2000 times as a copy, so the name is selected by the user
                      Using sfd As New SaveFileDialog
                        ' Reached only when all 2000 numbered names exist, so the user picks a
                        ' name. Cancel or Abort ends the run with False, and any other result goes
                        ' round the loop again.
                        sfd.InitialDirectory = fp.Destination.DirectoryName
                        sfd.FileName = fp.Destination.FullName
                        sfd.CheckFileExists = True
                        sfd.CheckPathExists = True
                        sfd.Title = _Resources(26)
                        Select Case sfd.ShowDialog()
                          Case DialogResult.Cancel, DialogResult.Abort
                            Return False
                          Case DialogResult.OK
                            fp.Destination = RenraRia.File.FileInfo.Create(sfd.FileName)
                            If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                            Exit Do
                        End Select
                      End Using
                    Catch ex As Exception
                      ' Any exception during the attempt brings up Abort, Retry and Ignore. Abort
                      ' returns False and Ignore skips this file. Retry starts the loop again with
                      ' the current destination, which may already be a numbered one.
                      Try
                        TopMost = False
                        Select Case Message.Show(Me, String.Format(_Resources(27), fp.Source.FullName, fp.Destination.FullName) &
                                                Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine &
                                                _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, KEY_PLACEHOLDERS)
                          Case eButton.Abort
                            Return False
                          Case eButton.Ignore
                            Exit Do
                        End Select
                      Finally
                        TopMost = True
                      End Try
                    End Try
                  Loop
                Next

              Else

                For Each fp As FilePositions In fi.FileNames
                  Dim strExt As String = fp.Destination.Extension
                  Do
                    Try
                      If fp.Destination.Exists Then
                        Dim strFileNameWithOutExt As String = fp.Destination.FullNameWithOutExtension
                        For i As Integer = 2 To 2000
                          Dim file As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(strFileNameWithOutExt & KEY_NARROWBRACING & i.ToString & KEY_WIDEBRACING & strExt)
                          If Not file.Exists Then
                            fp.Destination = file
                            If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                            Exit Do
                          End If
                        Next
                      Else
                        If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                        Exit Do
                      End If

                      ' If a file already exists 2000 times, the name is selected by the user
                      Using sfd As New SaveFileDialog
                        sfd.InitialDirectory = fp.Destination.DirectoryName
                        sfd.FileName = fp.Destination.FullName
                        sfd.CheckFileExists = True
                        sfd.CheckPathExists = True
                        sfd.Title = _Resources(26)
                        Select Case sfd.ShowDialog()
                          Case DialogResult.Cancel, DialogResult.Abort
                            Return False
                          Case DialogResult.OK
                            fp.Destination = RenraRia.File.FileInfo.Create(sfd.FileName)
                            If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                            Exit Do
                        End Select
                      End Using
                    Catch ex As Exception
                      Try
                        TopMost = False
                        Select Case Message.Show(Me, String.Format(_Resources(28), fp.Source.FullName, fp.Destination.FullName) &
                                                Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine &
                                                _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, KEY_PLACEHOLDERS)
                          Case eButton.Abort
                            Return False
                          Case eButton.Ignore
                            Exit Do
                        End Select
                      Finally
                        TopMost = True
                      End Try
                    End Try
                  Loop

                  ' Each card file copied in this mode is recorded for RemoveCopiedFiles.
                  _CopiedFiles.Add(fp.Source)
                Next

              End If

              ' One step per card, matching the card count given to InitProgress.
              ProgressBar.PerformStep()
              If _tba IsNot Nothing Then _tba.SetProgressValue(ProgressBar.Value, ProgressBar.Maximum, Handle)
            Next
          Next

          ' save the folder count of the last year
          If iFolder = DirectoryMode.Year Then
            ' The counter of the year handled last is held only in iFolderCount, so it is stored
            ' here.
            If iLastOrSelectedYear >= 1 Then
              iYearDic.Remove(iLastOrSelectedYear)
              iYearDic.Add(iLastOrSelectedYear, iFolderCount)
            End If
          End If

        ' Sorted and Range modes merge the cards of all scanners into one list. They name the
        ' cards in one sequence, without per-action folders.
        Case LinkMode.Sorted, LinkMode.Range
          If DoEvents() Then Return True

          ' list of files followed by sorting
          For Each sd As ScanDrive In _ActionList
            ' Each scanner sorted only its own cards, so in Sorted mode the merged list is sorted
            ' again across all sources; Range keeps the concatenated order.
            listFiles.AddRange(sd.Files)
          Next

          If DoEvents() Then Return True

          ' sort list if searchorder defined
          Select Case iReadLinkMode
            Case LinkMode.Sorted
              Select Case iLinkSorting
                Case LinkSortingInfo.FileName
                  listFiles.Sort(AddressOf ScanDrive.SortCompareText)
                Case LinkSortingInfo.FileDateTime, LinkSortingInfo.ExifDateTimeOriginal
                  listFiles.Sort(AddressOf ScanDrive.SortCompareDate)
              End Select
          End Select

          Dim strBackupFile As String = KEY_PLACEHOLDERS
          For Each fi As FileInfoCard In listFiles

            ' check for stop
            If DoEvents() Then Return True

            ' strTEMP starts as the destination text, but each rename below overwrites it.
            Dim strTEMP As String = strDestPath

            ' collect the destination path (rules)
            Dim strFileName As String = GetFileNameRoot(fi)

            ShowStatus(_Resources(22), strFileName)

            If Picture.TestFileType(strFileName) Then
              Using p As New Picture(strFileName, True, False)
                ' first process the period up to the dir
                Select Case iFolder
                  Case DirectoryMode.Index
                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                      iRenameCasing = Casing.None
                      ' This overload of GetDirByWildMatch returns the path pattern of the rule
                      ' matching the file's source, which the Picture then expands with the card's
                      ' number.
                      strTEMP = p.GetRenamedFileName(GetDirByWildMatch(listPathParam, fp.Source.FullName), (iStartNumber), True, Nothing, iRenameCasing)
                      Select Case iRenameCasing
                        Case Casing.None
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                        Case Casing.Lower
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                        Case Casing.Upper
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                      End Select
                    Next

                    ' increment of id
                    If bUseDateTime Then
                      iStartNumber += 1
                    End If

                  Case DirectoryMode.Directory
                    If bUseDateTime Then
                      Dim bGenerateSearchFilenameAndWriteFile As Boolean
                      Dim iCounter As Integer = 1
                      Do
                        bGenerateSearchFilenameAndWriteFile = False
                        For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                          Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                          iRenameCasing = Casing.None
                          strTEMP = p.GetRenamedFileName(GetDirByWildMatch(listPathParam, fp.Source.FullName), (iCounter), False, Nothing, iRenameCasing)
                          Select Case iRenameCasing
                            Case Casing.None
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                            Case Casing.Upper
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                            Case Casing.Lower
                              fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                          End Select
                        Next

                        iCounter += 1

                        ' if file exist, generate new searchfilename and try rewriting
                        For Each f As FilePositions In fi.FileNames
                          If f.Destination.Exists Then
                            bGenerateSearchFilenameAndWriteFile = True
                            Exit For
                          End If
                        Next

                      Loop While bGenerateSearchFilenameAndWriteFile
                    Else
                      For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                        Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                        iRenameCasing = Casing.None
                        strTEMP = p.GetRenamedFileName(GetDirByWildMatch(listPathParam, fp.Source.FullName), 0, True, Nothing, iRenameCasing)
                        Select Case iRenameCasing
                          Case Casing.None
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                          Case Casing.Upper
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                          Case Casing.Lower
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                        End Select
                      Next
                    End If

                  Case DirectoryMode.Year

                    ' p.Year decides which year counter is used; the bookkeeping is the same as in
                    ' OwnPath mode.
                    Dim lYear As Integer = p.Year

                    ' generate new filename from date, else only the source path
                    ' define year

                    If lYear = iLastOrSelectedYear Then
                      ' same iFolderCount
                    Else
                      ' first year

                      ' save iFolderCount and set iFolderCounter
                      If iLastOrSelectedYear >= 1 Then
                        iYearDic.Remove(iLastOrSelectedYear)
                        iYearDic.Add(iLastOrSelectedYear, iFolderCount)
                      End If

                      ' search in the dictionary
                      If iYearDic.Contains(lYear) Then
                        iLastOrSelectedYear = lYear

                        ' read folder count
                        iFolderCount = CInt(iYearDic.Item(iLastOrSelectedYear))
                      Else
                        ' year was not in the list
                        iYearDic.Add(lYear, 0)
                        iLastOrSelectedYear = lYear
                        iFolderCount = 0
                      End If
                    End If

                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                      iRenameCasing = Casing.None
                      strTEMP = p.GetRenamedFileName(GetDirByWildMatch(listPathParam, fp.Source.FullName), (iFolderCount), True, Nothing, iRenameCasing)
                      Select Case iRenameCasing
                        Case Casing.None
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                        Case Casing.Upper
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                        Case Casing.Lower
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                      End Select
                    Next
                    ' after generation, increase the folder count
                    If bUseDateTime Then
                      iFolderCount += 1
                    End If

                End Select

                ' strBackupPath already ends with a separator and KEY_PLACEHOLDERS. The renamed
                ' pattern is resolved against each destination folder, and the backup keeps the
                ' destination's file name.
                If bBackup Then
                  For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                    Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                    strBackupFile = RenraRia.Path.NormPath(p.GetRenamedFileName(strBackupPath, 0, False, Nothing, Nothing), fp.Destination.DirectoryName, Nothing)
                    fp.Backup = RenraRia.File.FileInfo.Create(Path.GetDirectoryName(strBackupFile) & Path.DirectorySeparatorChar & fp.Destination.DisplayName)
                  Next
                End If

              End Using
            Else

              Select Case iFolder

                Case DirectoryMode.Index
                  For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                    Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                    iRenameCasing = Casing.None
                    strTEMP = Picture.GetRenamedFileName4All(strFileName, GetDirByWildMatch(listPathParam, fp.Source.FullName), (iStartNumber), True, Nothing, iRenameCasing, False)
                    Select Case iRenameCasing
                      Case Casing.None
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                      Case Casing.Lower
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                      Case Casing.Upper
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                    End Select
                  Next

                  If bUseDateTime Then
                    iStartNumber += 1
                  End If

                Case DirectoryMode.Directory
                  If bUseDateTime Then
                    Dim bGenerateSearchFilenameAndWriteFile As Boolean
                    Dim iCounter As Integer = 1
                    Do
                      bGenerateSearchFilenameAndWriteFile = False
                      For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                        Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                        iRenameCasing = Casing.None
                        strTEMP = Picture.GetRenamedFileName4All(strFileName, GetDirByWildMatch(listPathParam, fp.Source.FullName), (iCounter), False, Nothing, iRenameCasing, False)
                        Select Case iRenameCasing
                          Case Casing.None
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                          Case Casing.Upper
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                          Case Casing.Lower
                            fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                        End Select
                      Next

                      iCounter += 1

                      ' if file exist, generate new searchfilename and try rewriting
                      For Each f As FilePositions In fi.FileNames
                        If f.Destination.Exists Then
                          bGenerateSearchFilenameAndWriteFile = True
                          Exit For
                        End If
                      Next

                    Loop While bGenerateSearchFilenameAndWriteFile
                  Else
                    For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                      Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                      iRenameCasing = Casing.None
                      strTEMP = Picture.GetRenamedFileName4All(strFileName, GetDirByWildMatch(listPathParam, fp.Source.FullName), 0, True, Nothing, iRenameCasing, False)
                      Select Case iRenameCasing
                        Case Casing.None
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                        Case Casing.Upper
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                        Case Casing.Lower
                          fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                      End Select
                    Next
                  End If

                Case DirectoryMode.Year
                  ' Non-picture files take the year from the last write time of the name root.
                  Dim imageYear As Integer = New FileInfo(strFileName).LastWriteTime.Year
                  If imageYear = iLastOrSelectedYear Then
                    ' same iFolderCount
                  Else
                    ' first year
                    If iLastOrSelectedYear >= 1 Then
                      ' save iFolderCount and set iFolderCounter
                      iYearDic.Remove(iLastOrSelectedYear)
                      iYearDic.Add(iLastOrSelectedYear, iFolderCount)
                    End If

                    ' search in the dictionary
                    If iYearDic.Contains(imageYear) Then
                      iLastOrSelectedYear = imageYear

                      ' read folder count
                      iFolderCount = CInt(iYearDic.Item(iLastOrSelectedYear))
                    Else

                      ' year was not in the list
                      iYearDic.Add(imageYear, 0)
                      iLastOrSelectedYear = imageYear
                      iFolderCount = 0
                    End If
                  End If
                  For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                    Dim fp As FilePositions = fi.FileNames(iIndexCounter)

                    iRenameCasing = Casing.None
                    strTEMP = Picture.GetRenamedFileName4All(strFileName, GetDirByWildMatch(listPathParam, fp.Source.FullName), (iFolderCount), True, Nothing, iRenameCasing, False)
                    Select Case iRenameCasing
                      Case Casing.None
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension))
                      Case Casing.Upper
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToUpper))
                      Case Casing.Lower
                        fp.Destination = RenraRia.File.FileInfo.Create(Path.ChangeExtension(strTEMP, fp.Source.Extension.ToLower))
                    End Select
                  Next
                  If bUseDateTime Then
                    iFolderCount += 1
                  End If
              End Select

              If bBackup Then
                For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
                  Dim fp As FilePositions = fi.FileNames(iIndexCounter)
                  strBackupFile = RenraRia.Path.NormPath(Picture.GetRenamedFileName4All(strFileName, strBackupPath, 0, False, Nothing, Nothing, False), fp.Destination.DirectoryName, Nothing)
                  fp.Backup = RenraRia.File.FileInfo.Create(Path.GetDirectoryName(strBackupFile) & Path.DirectorySeparatorChar & fp.Destination.DisplayName)
                Next
              End If
            End If


            ' After generation of a FilePosition copy list
            Dim strRealDestPath As String = KEY_PLACEHOLDERS
            ' Folder creation works as in OwnPath mode, with Retry and Cancel.
            For iIndexCounter As Integer = 0 To fi.FileNames.Count - 1
              Dim fp As FilePositions = fi.FileNames(iIndexCounter)
              Do Until GenerateAllPath(fp.Destination.FullName, strRealDestPath, False)
                TopMost = False
                Try
                  Select Case Message.Show(Me, String.Format(_Resources(23), strFileName, fp.Destination.FullName) &
                                          Environment.NewLine & strRealDestPath & Environment.NewLine & Environment.NewLine &
                                          _Resources(24), _Resources(2), eIcon.Exclamation, eButton.RetryCancel, eButton.None, KEY_PLACEHOLDERS)
                    Case eButton.Retry
                      Continue Do
                    Case eButton.Cancel
                      Return False
                  End Select
                Finally
                  TopMost = True
                End Try
              Loop

              ' If backup, check this too
              If bBackup Then
                Do Until GenerateAllPath(fp.Backup.FullName, strRealDestPath, False)
                  Try
                    TopMost = False
                    Select Case Message.Show(Me, String.Format(_Resources(25), strFileName, fp.Destination.FullName) &
                                            Environment.NewLine & strRealDestPath & Environment.NewLine & Environment.NewLine &
                                            _Resources(24), _Resources(2), eIcon.Exclamation, eButton.RetryCancel, eButton.None, KEY_PLACEHOLDERS)
                      Case eButton.Retry
                        Continue Do
                      Case eButton.Cancel
                        Return False
                    End Select
                  Finally
                    TopMost = True
                  End Try
                Loop
              End If
            Next

            Dim bWriteOnSameFile As Boolean = _GetSourceXMP(fi) IsNot Nothing

            If bCopyCacheAndWait Then
              For Each fp As FilePositions In fi.FileNames
                Dim strExt As String = fp.Destination.Extension
                ' The status line shows each destination as it is being copied.
                ShowStatus(_Resources(22), fp.Destination.FullName)
                Do
                  Try
                    If fp.Destination.Exists Then
                      Dim strFileNameWithOutExt As String = fp.Destination.FullNameWithOutExtension
                      For i As Integer = 2 To 2000
                        Dim file As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(strFileNameWithOutExt & KEY_NARROWBRACING & i.ToString & KEY_WIDEBRACING & strExt)
                        If Not file.Exists Then
                          fp.Destination = file
                          If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                          Exit Do
                        End If
                      Next
                    Else
                      If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                      Exit Do
                    End If

                    ' File existed 2000 times, so the name is selected by the user
                    Using sfd As New SaveFileDialog
                      sfd.InitialDirectory = fp.Destination.DirectoryName
                      sfd.FileName = fp.Destination.FullName
                      sfd.CheckFileExists = True
                      sfd.CheckPathExists = True
                      sfd.Title = _Resources(26)
                      Select Case sfd.ShowDialog()
                        Case DialogResult.Cancel, DialogResult.Abort
                          Return False
                        Case DialogResult.OK
                          fp.Destination = RenraRia.File.FileInfo.Create(sfd.FileName)
                          If Not CopyVerifyFileXCR(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                          Exit Do
                      End Select
                    End Using
                  Catch ex As Exception
                    Try
                      TopMost = False
                      Select Case Message.Show(Me, String.Format(_Resources(27), fp.Source.FullName, fp.Destination.FullName) &
                                              Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine &
                                              _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, KEY_PLACEHOLDERS)
                        Case eButton.Abort
                          Return False
                        Case eButton.Ignore
                          Exit Do
                      End Select
                    Finally
                      TopMost = True
                    End Try
                  End Try
                Loop
              Next

            Else

              For Each fp As FilePositions In fi.FileNames
                Dim strExt As String = fp.Destination.Extension
                ShowStatus(_Resources(22), fp.Destination.FullName)
                Do
                  Try
                    If fp.Destination.Exists Then
                      Dim strFileNameWithOutExt As String = fp.Destination.FullNameWithOutExtension
                      For i As Integer = 2 To 2000
                        Dim file As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(strFileNameWithOutExt & KEY_NARROWBRACING & i.ToString & KEY_WIDEBRACING & strExt)
                        If Not file.Exists Then
                          fp.Destination = file
                          If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                          Exit Do
                        End If
                      Next
                    Else
                      If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                      Exit Do
                    End If

                    ' If a file already exists 2000 times, the name is selected by the user
                    Using sfd As New SaveFileDialog
                      sfd.InitialDirectory = fp.Destination.DirectoryName
                      sfd.FileName = fp.Destination.FullName
                      sfd.CheckFileExists = True
                      sfd.CheckPathExists = True
                      sfd.Title = _Resources(26)
                      Select Case sfd.ShowDialog()
                        Case DialogResult.Cancel, DialogResult.Abort
                          Return False
                        Case DialogResult.OK
                          fp.Destination = RenraRia.File.FileInfo.Create(sfd.FileName)
                          If Not CopyVerifyFile(fp, listFilesFromBatch, bBackup, bMoreFiles, bRepair, bThumbnailCreate, bWriteOnSameFile) Then Return False
                          Exit Do
                      End Select
                    End Using
                  Catch ex As Exception
                    Try
                      TopMost = False
                      Select Case Message.Show(Me, String.Format(_Resources(28), fp.Source.FullName, fp.Destination.FullName) &
                                              Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine &
                                              _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, KEY_PLACEHOLDERS)
                        Case eButton.Abort
                          Return False
                        Case eButton.Ignore
                          Exit Do
                      End Select
                    Finally
                      TopMost = True
                    End Try
                  End Try
                Loop

                ' Load all actions copy list
                _CopiedFiles.Add(fp.Source)
              Next

            End If

            ProgressBar.PerformStep()
            If _tba IsNot Nothing Then _tba.SetProgressValue(ProgressBar.Value, ProgressBar.Maximum, Handle)
          Next
      End Select

      ' The scanners are disposed and _ActionList is emptied, so the next run starts without any
      ' cards from this one.
      HideProgress()

      For Each sd As ScanDrive In _ActionList
        sd.Dispose()
      Next
      _ActionList.Clear()

      If DoEvents() Then Return True ' exit write metadata

      ' RemoveCopiedFiles runs only when files were copied; if it reports failure, the run ends
      ' before the counters are saved.
      If _CopiedFiles.Count <> 0 Then
        If Not RemoveCopiedFiles() Then Return True ' exit write metadata
      End If

      listFiles.Clear()

      AppFunctions.ProtokollAppendText(Now.ToString & Environment.NewLine)

      ' Write the counter for later continuation
      Select Case iFolder
        ' The next Index run starts from this number, which is read back at the start of this
        ' method.
        Case DirectoryMode.Index
          _Section.Key(KEY_DEST_INDEX) = iStartNumber.ToString
          AppFunctions.ProtokollAppendText(Now.ToString & KEY_PLACEHOLDERS1 & iStartNumber.ToString)
        Case DirectoryMode.Year
          ' Every year counter is written back under KEY_DESTYEARKEYPRE plus the year, so Year
          ' mode resumes each year where it stopped.
          For Each c As Integer In iYearDic.Keys
            _Section.Key(KEY_DESTYEARKEYPRE & CStr(c)) = iYearDic.Item(c).ToString
            AppFunctions.ProtokollAppendText(Now.ToString & KEY_PLACEHOLDERS1 & c.ToString & KEY_PLACEHOLDERS1 & iYearDic.Item(c).ToString)
          Next
          ' In Sorted and Range modes the last year's counter exists only in iFolderCount, so it
          ' is written here explicitly.
          _Section.Key(KEY_DESTYEARKEYPRE & iLastOrSelectedYear.ToString) = iFolderCount.ToString
          AppFunctions.ProtokollAppendText(Now.ToString & KEY_PLACEHOLDERS1 & iLastOrSelectedYear.ToString & KEY_PLACEHOLDERS1 & iFolderCount.ToString)
      End Select

      ' When saving fails, every reported error is logged to the protocol and the error list is
      ' cleared. Exceptions are logged too, so saving never stops the run.
      Try
        If Not _INI.Save(False) Then
          For Each Err As ErrorSingle In _INI.Error.Errors()
            AppFunctions.ProtokollAppendText(Now.ToString & KEY_PLACEHOLDERS1 & Err.Number & KEY_WIDEBRACING & Err.Description & KEY_WIDEBRACING & Err.Creator & KEY_NARROWBRACING & Err.Cause.ToString & KEY_WIDEBRACING)
          Next
          _INI.Error.Clear()
        End If
      Catch ex As Exception
        AppFunctions.ProtokollAppendText(Now.ToString & KEY_PLACEHOLDERS1 & ex.Message)
      End Try

      Cancel_Button.Enabled = False

      If DoEvents() Then Return True

      ' Show batch list (max. one run per time)
      UpdateStatus(_Resources(58))
      ' The batch section is read only when batch processing is still on; a section with that name
      ' must exist.
      If bBatch Then

        ' sending to batch
        If _BatchINI.SectionExists(strBatch) Then

          Dim li As New List(Of Batch.BatchListItem)
          ' Create the "List(Of BatchListItem)
          Dim s As INI.Section = _BatchINI.Item(strBatch, True)

          ' The section's keys are read by their index names "0", "1" and so on, in order, and
          ' each value becomes one BatchListItem.
          For keycount As Integer = 0 To s.Count - 1
            li.Add(Batch.View.CreateBatchListItem(CType(s.Key(keycount.ToString), INI.Key).Value))
          Next
          s = Nothing
          ' After processed, the window determines how to proceed
          _BatchDlg = New frmProcess(listFilesFromBatch.ToArray, li.ToArray, AppFunctions.DefinitionFile, Nothing, TryCast(cmbIPTCCharset.SelectedItem, EscapeSequence))
          ' The method waits here until _BatchReady is set, polling every 50 ms and pumping
          ' messages; there is no timeout.
          While Not _BatchReady
            Threading.Thread.Sleep(50)
            System.Windows.Forms.Application.DoEvents()
          End While
        Else
          ' A missing batch section only shows a message, and the run still ends normally.
          TopMost = False
          Message.Show(Me, _Resources(29), _Resources(2), eIcon.Exclamation, eButton.Ok, eButton.None, KEY_PLACEHOLDERS)
          TopMost = True
        End If

      End If

      Try
        ' Errors while showing the missing files are reported to the user but do not change the
        ' result.
        ShowMissingOtherFiles(listMissingOtherFiles)
      Catch ex As Exception
        TopMost = False
        Message.Show(Me, _Resources(30) & ex.Message, _Resources(2), eIcon.Information, eButton.Ok, eButton.None, KEY_PLACEHOLDERS)
        TopMost = True
      End Try

      Try
        ' FirstFile is raised with the first file of this run, if there is one.
        If listFilesFromBatch.Count > 0 Then RaiseEvent FirstFile(listFilesFromBatch(0).FullName)
      Catch ex As Exception
        TopMost = False
        Message.Show(Me, _Resources(31) & ex.Message, _Resources(2), eIcon.Information, eButton.Ok, eButton.None, KEY_PLACEHOLDERS)
        TopMost = True
      End Try
      Return True

    Finally
      ' The Finally clears _Run and resets the taskbar indicator on every exit, the early returns
      ' included; errors from the taskbar call are ignored.
      _Run = False
      If _tba IsNot Nothing Then
        Try
          _tba.SetProgressState(TaskbarProgressBarState.NoProgress, Me.Handle)
        Catch
          ' nothing
        End Try
      End If
    End Try
  End Function

#End Region ' Private function

End Class
