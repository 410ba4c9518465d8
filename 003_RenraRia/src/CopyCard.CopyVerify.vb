Imports System.IO
Imports System.Threading

Imports RenraRia.Foundation
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture

Partial Public Class CopyCard
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Variables


    ''--------------------------------------------------------
    '' Removes empty folders
    ''--------------------------------------------------------
    Private Sub RemoveEmptyFolders(ByVal m_FoldersList As List(Of String))
        ' Repeats full passes over the list until a pass deletes nothing. This lets a parent
        ' folder listed before its child still be removed once the child is gone. Example: list
        ' [A, A\B] where B is empty. Pass 1 keeps A, because it still holds B, then deletes B.
        ' Pass 2 deletes A. Pass 3 deletes nothing and the loop ends. Only folders named in the
        ' list are ever removed.
        Dim m_bNothingRemoved As Boolean

        Do
            m_bNothingRemoved = True

            For Each oFolder As String In m_FoldersList
                ' Null, empty and already missing entries are skipped, so duplicates and folders
                ' removed in an earlier pass do no harm.
                If String.IsNullOrEmpty(oFolder) Then Continue For
                If Not Directory.Exists(oFolder) Then Continue For

                ' A folder is removed only when it has neither files nor subfolders. The
                ' non-recursive Directory.Delete is used, so contents are never wiped.
                If (Directory.GetFiles(oFolder).Length = 0) AndAlso (Directory.GetDirectories(oFolder).Length = 0) Then
                    Try
                        Directory.Delete(oFolder)
                        ' The flag is cleared only after a successful delete. A folder that cannot
                        ' be deleted is swallowed by the empty Catch and does not keep the loop
                        ' spinning.
                        m_bNothingRemoved = False
                    Catch
                    End Try
                End If
            Next
        Loop Until m_bNothingRemoved
    End Sub
    ''--------------------------------------------------------
    '' Copying the file
    ''--------------------------------------------------------
    Private Function CopyVerifyFile(ByVal m_Positions As FilePositions, ByVal m_CopiedFiles As List(Of RenraRia.File.FileInfo), ByVal m_bBackup As Boolean, ByRef m_bAllBackup As Boolean, ByVal m_bCreateEXIF As Boolean, ByVal m_bCreateThumbnail As Boolean, ByVal m_ArwJpegExtractor As Boolean) As Boolean
        ' Copies one file to its destination and, when asked, copies it on to the backup location.
        ' It then records the file, writes a THM sidecar for raw files, and for meta-writeable
        ' types rotates by EXIF and re-saves. It returns False only when the backup step returns
        ' False. Errors from the first CopyTo are not caught here and reach the caller.
        ShowStatus(_Resources(32), m_Positions.Destination.FullName)

        m_Positions.Source.CopyTo(m_Positions.Destination)

        'Search the backup folder for existency of the file
        If m_bBackup Then
            ShowStatus(String.Empty, m_Positions.Destination.FullName)
            ' m_bAllBackup is passed by reference, so a "yes to all" choice made in the backup
            ' dialog carries over to every later file. On a False result the destination is
            ' returned before it is added to m_CopiedFiles.
            If Not CopyVerifyFile_Backup(m_Positions.Destination, m_Positions.Backup, m_bAllBackup) Then Return False
        End If
        m_CopiedFiles.Add(m_Positions.Destination)

        ' A THM is written only for raw files and only while the ARW JPEG extractor option is off.
        If m_bCreateThumbnail AndAlso Not m_ArwJpegExtractor AndAlso Picture.IsFileRaw(m_Positions.Destination.DisplayName) Then
            ShowStatus(_Resources(33), m_Positions.Destination.FullName)

            '@2: Writing thumbnail
            Using m_ImgRAW As New Picture(m_Positions.Destination, False, False)
                If m_ImgRAW.ExportTHM Then
                    ' The sidecar path is the destination path with its extension replaced by
                    ' ".THM". It is recorded only when ExportTHM reports success, so a later
                    ' cleanup can delete it together with the picture.
                    Dim m_CopiedFile As RenraRia.File.FileInfo = m_Positions.Destination.Clone(m_Positions.Destination.FullNameWithOutExtension & ".THM")
                    m_CopiedFiles.Add(m_CopiedFile)
                End If
            End Using
        End If

        If m_bCreateEXIF AndAlso Picture.IsFileTypeMetaWriteable(m_Positions.Destination.DisplayName) Then
            ShowStatus(_Resources(34), m_Positions.Destination.FullName)

            ' Any failure while loading, rotating or saving is swallowed by the empty Catch. The
            ' copy still counts as done and the function still returns True.
            Try
                Using m_ImgCopy As New Picture(m_Positions.Destination, False, False)
                    ' The preview is taken before rotation, so it shows the picture as it came off
                    ' the card.
                    If _bThumbShow Then
                        picThumbnail.Image = m_ImgCopy.Thumbnail
                        picThumbnail.Refresh()
                    End If

                    ShowStatus(_Resources(35), m_Positions.Destination.FullName)

                    '@3: Rotating picture according to EXIF
                    Select Case m_ImgCopy.ImageType
                        ' Only JPEG and TIFF are rotated, after casting SourceClass to the
                        ' matching class. Other meta-writeable types reach the save step
                        ' unrotated.
                        Case RenraRia.Picture.Type.JPEG
                            Dim m_JPEG As JPEG = m_ImgCopy.SourceClass
                            m_JPEG.ExifRotate()
                            m_JPEG = Nothing
                        Case RenraRia.Picture.Type.TIFF
                            Dim m_TIF As Tiff = m_ImgCopy.SourceClass
                            m_TIF.ExifRotate()
                            m_TIF = Nothing
                    End Select

                    ShowStatus(_Resources(38), m_Positions.Destination.FullName)

                    ' _XMPImport chooses between SaveWithXMP and a plain Save. Both are called
                    ' with an empty string.
                    If _XMPImport Then
                        m_ImgCopy.SaveWithXMP(String.Empty)
                    Else
                        m_ImgCopy.Save(String.Empty)
                    End If
                End Using
            Catch
            End Try

        ElseIf Picture.TestFileType(m_Positions.Destination.DisplayName) Then
            ' A recognised picture whose metadata is not writeable is opened only to show its
            ' thumbnail. If that fails, the previous image stays in the box, but the box is still
            ' refreshed.
            If _bThumbShow Then
                Try
                    Using m_ImgCopy As New Picture(m_Positions.Destination, True, False)
                        picThumbnail.Image = m_ImgCopy.Thumbnail
                    End Using
                Catch
                End Try
                picThumbnail.Refresh()
            End If
        Else
            ' For unrecognised file types the preview is cleared so it does not keep showing the
            ' previous file.
            If _bThumbShow Then
                picThumbnail.Image = Nothing
                picThumbnail.Refresh()
            End If
        End If

        Return True
    End Function
    Private Function CopyVerifyFileXCR(ByVal m_Positions As FilePositions, ByVal m_CopiedFiles As List(Of RenraRia.File.FileInfo), ByVal m_bBackup As Boolean, ByRef m_bAllBackup As Boolean, ByVal m_bCreateEXIF As Boolean, ByVal m_bCreateThumbnail As Boolean, ByVal m_ArwJpegExtractor As Boolean) As Boolean
        ' Runs the same stages as CopyVerifyFile, in the same order, with two attribute changes
        ' right after the copy. A change to one method's later stages usually has to be mirrored
        ' in the other.
        ShowStatus(_Resources(37), m_Positions.Destination.FullName)

        '@1: Copy the file
        m_Positions.Source.CopyTo(m_Positions.Destination)

        '@1: If the user wants to make archive of originals...
        If _bDelArchive Then
            ' When _bDelArchive is set, the source's Archive bit is cleared. All other attributes
            ' of the source are kept by the And Not mask.
            ShowStatus(_Resources(36), m_Positions.Destination.FullName)

            m_Positions.Source.Attributes = m_Positions.Source.Attributes And Not IO.FileAttributes.Archive
        End If

        ' Regardless of _bDelArchive, the copy loses ReadOnly and gains Archive. This keeps a
        ' read-only flag carried over from the card from blocking the later re-save or deletion.
        m_Positions.Destination.Attributes = (m_Positions.Destination.Attributes And Not IO.FileAttributes.ReadOnly) Or IO.FileAttributes.Archive

        '@2: Search the backup folder for existency of the file
        If m_bBackup Then
            ShowStatus(String.Empty, m_Positions.Destination.FullName)
            ' A False from the backup step leaves before the destination is recorded, exactly as
            ' in CopyVerifyFile.
            If Not CopyVerifyFile_Backup(m_Positions.Destination, m_Positions.Backup, m_bAllBackup) Then Return False
        End If
        m_CopiedFiles.Add(m_Positions.Destination)

        If m_bCreateThumbnail AndAlso Not m_ArwJpegExtractor AndAlso Picture.IsFileRaw(m_Positions.Destination.DisplayName) Then
            ShowStatus(_Resources(33), m_Positions.Destination.FullName)

            '@2: Writing thumbnail
            Using m_ImgRAW As New Picture(m_Positions.Destination, False, False)
                If m_ImgRAW.ExportTHM Then
                    Dim m_CopiedFile As RenraRia.File.FileInfo = m_Positions.Destination.Clone(m_Positions.Destination.FullNameWithOutExtension & ".THM")
                    m_CopiedFiles.Add(m_CopiedFile)
                End If
            End Using
        End If

        If m_bCreateEXIF AndAlso Picture.IsFileTypeMetaWriteable(m_Positions.Destination.DisplayName) Then
            ShowStatus(_Resources(34), m_Positions.Destination.FullName)

            Try
                Using m_ImgCopy As New Picture(m_Positions.Destination, False, False)
                    If _bThumbShow Then
                        picThumbnail.Image = m_ImgCopy.Thumbnail
                        picThumbnail.Refresh()
                    End If

                    ShowStatus(_Resources(35), m_Positions.Destination.FullName)

                    '@3: Rotating picture according to EXIF
                    Select Case m_ImgCopy.ImageType
                        Case RenraRia.Picture.Type.JPEG
                            Dim m_JPEG As JPEG = m_ImgCopy.SourceClass
                            m_JPEG.ExifRotate()
                            m_JPEG = Nothing
                        Case RenraRia.Picture.Type.TIFF
                            Dim m_TIF As Tiff = m_ImgCopy.SourceClass
                            m_TIF.ExifRotate()
                            m_TIF = Nothing
                    End Select

                    ShowStatus(_Resources(38), m_Positions.Destination.FullName)

                    If _XMPImport Then
                        m_ImgCopy.SaveWithXMP(String.Empty)
                    Else
                        m_ImgCopy.Save(String.Empty)
                    End If
                End Using
            Catch
            End Try

        ElseIf Picture.TestFileType(m_Positions.Destination.DisplayName) Then
            ' Unlike CopyVerifyFile, the refresh after this Try runs even when _bThumbShow is
            ' False.
            Try
                If _bThumbShow Then
                    Using m_ImgCopy As New Picture(m_Positions.Destination, True, False)
                        picThumbnail.Image = m_ImgCopy.Thumbnail
                    End Using
                End If
            Catch
            End Try
            picThumbnail.Refresh()
        Else
            If _bThumbShow Then
                picThumbnail.Image = Nothing
                picThumbnail.Refresh()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resets the file info labels and the status text; the thumbnail is cleared only while
    ''' previews are switched on. The explicit Refresh calls repaint the strip at once, because
    ''' these methods run while the form is busy copying.
    ''' </summary>
    Private Sub ClearSomeCtrls()
        If _bThumbShow Then
            picThumbnail.Image = Nothing
        End If

        infoChangeTime.Text = String.Empty
        infoDestFile.Text = String.Empty
        infoDestPath.Text = String.Empty
        infoSize.Text = String.Empty
        infoSourceFile.Text = String.Empty
        infoSourcePath.Text = String.Empty

        Status.Text = String.Empty

        StatusStrip.Refresh()
        tsStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Copies the already copied destination file to the backup location and never overwrites an
    ''' existing backup. It returns True on success, on an ignored error, or whenever _bAllBackup is
    ''' set. It returns False on Abort, or on Cancel in the follow-up question.
    ''' </summary>
    Private Function CopyVerifyFile_Backup(m_Dest As RenraRia.File.FileInfo, m_BackupFile As RenraRia.File.FileInfo, ByRef _bAllBackup As Boolean) As Boolean
        Dim _bAgain As Boolean = False
        Dim _OK As Boolean

        If m_BackupFile.Exists Then
            Dim _FileNameWithoutExt As String = m_BackupFile.FullNameWithOutExtension
            Dim _SourceExtension As String = m_Dest.Extension
            ' The index is raised before its first use, so the first candidate carries 2, then 3,
            ' and so on until a free name is found. The base name comes from the backup path, but
            ' the extension comes from the destination file.
            Dim _Index As Integer = 1

            Dim m_NewFile As RenraRia.File.FileInfo = m_BackupFile
            Do
                _Index += 1

                m_NewFile = New RenraRia.File.FileInfo(_FileNameWithoutExt & Chr(41) & _Index.ToString & Chr(40) & _SourceExtension, Nothing, RenraRia.File.AccessType.Local, Nothing, Nothing)
                _bAgain = m_NewFile.Exists()
            Loop While _bAgain = True
            m_BackupFile = m_NewFile
        End If

        ' Retry loop: only a Retry answer, through Case Else, runs the copy again. Every other
        ' outcome leaves through Exit While or Return.
        While True
            Try
                m_Dest.CopyTo(m_BackupFile)

                _OK = True
            Catch ex As Exception
                ' Once "all" has been chosen, further copy errors count as success without asking
                ' again, and that file is left without a backup.
                If _bAllBackup Then
                    _OK = True
                    Exit Try
                End If

                Try
                    ' TopMost is dropped so the message boxes can appear above the form. The
                    ' Finally restores it even when Return False leaves from inside the Select.
                    TopMost = False
                    String.Format(_Resources(28), m_Dest.FullName, m_BackupFile.FullName)
                    Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(28), m_Dest.FullName, m_BackupFile.FullName) & Environment.NewLine & ex.Message, _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, String.Empty)
                        Case eButton.Ignore
                            ' After Ignore, a second question is asked. Cancel stops the whole run
                            ' with False; Yes also sets _bAllBackup for all later files; No
                            ' ignores just this file.
                            Select Case RenraRia.MessageBox.Message.Show(Me, _Resources(39), _Resources(2), eIcon.Question, eButton.YesNoCancel, eButton.None, String.Empty)
                                Case eButton.Cancel
                                    Return False
                                Case eButton.Yes
                                    _bAllBackup = True
                            End Select

                            _OK = True

                        Case eButton.Abort
                            _OK = False

                        Case Else
                            Continue While
                    End Select
                Finally
                    TopMost = True
                End Try
            End Try

            Exit While
        End While

        Return _OK
    End Function

    ''' <summary>
    ''' Writes the destination file name and folder into the info labels and builds the status line
    ''' with a one-based position. Example: ProgressBar.Value 4 and Maximum 9 show as 5 and 10.
    ''' Refresh is forced so the text appears while copying is still under way.
    ''' </summary>
    Private Sub ShowStatus(ByVal Text As String, ByVal DestFileName As String)
        infoDestFile.Text = _Resources(40) & ChrW(9808) & IO.Path.GetFileName(DestFileName)
        infoDestPath.Text = _Resources(41) & ChrW(9808) & IO.Path.GetDirectoryName(DestFileName)

        Status.Text = Text & ChrW(9) & ChrW(523) & ChrW(767) & ChrW(923) & (ProgressBar.Value + 1).ToString & _Resources(3) & (ProgressBar.Maximum + 1).ToString

        StatusStrip.Refresh()
        tsStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Picks the file in the group whose path is used for XMP. The default is the first entry, so
    ''' FileNames must hold at least one item or Item(0) throws. A match on the second literal
    ''' returns at once. A match on the first literal sets level 2 and keeps scanning, with a later
    ''' such match winning. Any other recognised picture is taken only while nothing above level 0
    ''' has been chosen.
    ''' </summary>
    Private Function _GetSourceXMP(ByVal m_Source As FileInfoCard) As String
        Dim m_SourceXMPPath As String = m_Source.FileNames.Item(0).Source.FullName
        Dim m_XMP As String
        Dim m_Type As Integer = 0
        Dim m_Extension As String

        For Each oFileItem As FilePositions In m_Source.FileNames
            m_Extension = oFileItem.Source.Extension.ToLower
            Select Case m_Extension
                '@ RAW pictures
                Case ChrW(42) & ChrW(361) & ChrW(549) & ChrW(678)
                    m_SourceXMPPath = oFileItem.Source.FullName
                    m_Type = 2
                    Continue For

                    '@ JPEG pictures
                Case ChrW(42) & ChrW(359) & ChrW(554) & ChrW(684)
                    m_XMP = oFileItem.Source.FullName
                    Return m_XMP
                Case Else
                    If Picture.TestFileType(oFileItem.Source.DisplayName) Then
                        ' Level 1 or 2 already chosen, so a further generic picture cannot replace
                        ' it; a level-1 pick can still be replaced by a level-2 match.
                        If m_Type >= 1 Then Continue For
                        m_SourceXMPPath = oFileItem.Source.FullName
                        m_Type = 1
                    End If
            End Select
        Next

        Return m_SourceXMPPath
    End Function
    ''' <summary>
    ''' Returns the first grouped file that Picture.IsFileRaw accepts by name, or Nothing when the
    ''' group holds none.
    ''' </summary>
    Private Function _GetSourceRAW(ByVal m_Source As FileInfoCard) As RenraRia.File.FileInfo
        For Each oFileItem As FilePositions In m_Source.FileNames
            If Picture.IsFileRaw(oFileItem.Source.DisplayName) Then
                Return oFileItem.Source
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first grouped file whose lower-cased extension equals the same literal that
    ''' makes _GetSourceXMP return at once, or Nothing when none does.
    ''' </summary>
    Private Function _GetSourceJPEG(ByVal m_Source As FileInfoCard) As RenraRia.File.FileInfo
        For Each oFileItem As FilePositions In m_Source.FileNames
            Select Case oFileItem.Source.Extension.ToLower
                Case ChrW(42) & ChrW(359) & ChrW(554) & ChrW(684)
                    Return oFileItem.Source
            End Select
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Makes sure the target folder exists. For a file path this is its parent directory; with
    ''' IsDirectory it is the path itself. Directory.CreateDirectory builds every missing level and
    ''' succeeds when the folder already exists. Any exception becomes a False result, with its text
    ''' in message.
    ''' </summary>
    Public Shared Function GenerateAllPath(ByVal BackupFolder As String, Optional ByRef message As String = Nothing, Optional IsDirectory As Boolean = False) As Boolean
        Dim bak As String

        If IsDirectory Then
            bak = BackupFolder
        Else
            bak = Path.GetDirectoryName(BackupFolder)
        End If

        Try
            Directory.CreateDirectory(bak)
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' cmbQuestion decides whether to ask before deleting. Index 0 asks with Yes as default, 1 asks
    ''' with No as default, 2 deletes without asking, and 3 keeps the files. The method returns
    ''' False only on Cancel or Abort.
    ''' </summary>
    Private Function RemoveCopiedFiles() As Boolean
        Try
            TopMost = False

            Select Case cmbQuestion.SelectedIndex
                Case 0
                    Select Case RenraRia.MessageBox.Message.Show(Me, _Resources(42), _Resources(2), eIcon.Question, eButton.YesNoCancel, eButton.Yes, String.Empty)
                        Case eButton.Yes
                            'Yes, I want to remove the suspiciously corrupted pictures
                        Case eButton.No
                            'I let these files be
                            Return True
                        Case eButton.Cancel
                            Return False
                    End Select
                Case 1
                    Select Case RenraRia.MessageBox.Message.Show(Me, _Resources(42), _Resources(2), eIcon.Question, eButton.YesNoCancel, eButton.No, String.Empty)
                        Case eButton.Yes
                            'Yes, I want to remove the suspiciously corrupted pictures
                        Case eButton.No
                            'I let these files be
                            Return True
                        Case eButton.Cancel
                            Return False
                    End Select
                Case 2
                    'Yes, I want to remove the suspiciously corrupted pictures
                Case 3
                    Return True
            End Select

            ' Each recorded file is retried until it is deleted, ignored or the run is aborted. A
            ' Retry answer falls out of the Select and loops back to Delete.
            For Each oFile As RenraRia.File.FileInfo In _CopiedFiles
                Do
                    Try
                        oFile.Delete()
                        Exit Do
                    Catch ex As UnauthorizedAccessException
                        ' On access denied, the read-only flag is cleared and the delete repeated
                        ' only when _bDelPicsWithReadOnly is set. Otherwise the file is left in
                        ' place without a message.
                        Try
                            If _bDelPicsWithReadOnly Then
                                oFile.IsReadOnly = False
                                oFile.Delete()
                            End If
                            Exit Do
                        Catch ex2 As Exception
                            Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(43), oFile.FullName) & Environment.NewLine & ex2.Message & Environment.NewLine & Environment.NewLine & _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, String.Empty)
                                Case eButton.Ignore
                                    'Pokračujeme
                                    Exit Do
                                Case eButton.Abort
                                    Return False
                            End Select
                        End Try
                    Catch ex As Exception
                        Select Case RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(43), oFile.FullName) & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & _Resources(24), _Resources(2), eIcon.Exclamation, eButton.AbortRetryIgnore, eButton.None, String.Empty)
                            Case eButton.Ignore
                                'Pokračujeme
                                Exit Do
                            Case eButton.Abort
                                Return False
                        End Select
                    End Try
                Loop
            Next

        Finally
            ' The list is cleared on every exit path, including Cancel, Abort and keeping the
            ' files, so the same copies are never offered for deletion twice.
            _CopiedFiles.Clear()

            TopMost = True
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Handles the batch dialog's Ready event. After a 100 ms pause on the handler's thread it sets
    ''' _BatchReady, then asks the dialog to save and close. The flag is always set before SaveClose
    ''' runs.
    ''' </summary>
    Private Sub _BatchDlg_Ready() Handles _BatchDlg.Ready
        Thread.Sleep(100)

        _BatchReady = True

        _BatchDlg.SaveClose()
    End Sub
End Class
