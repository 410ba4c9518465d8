Imports System.Collections.Specialized
Imports RenraRia.API
Imports RenraRia.Dialog
Imports RenraRia.File
Imports RenraRia.MessageBox
Imports RenraRia.Picture

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Events"

#End Region

#Region "Fields"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handles clicks from both the selection menu and the file menu. It first hides the clicked
    ''' drop-down and every parent drop-down, then closes the context menu, and only then dispatches
    ''' on the item's Name. A dialog opened by a command therefore appears after the menus are
    ''' hidden.
    ''' </summary>
    Private Sub ContextMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_SelectionMenu.DropDownItemClicked, mv_MenuFile.DropDownItemClicked
        'ContextMenu schliessen
        Dim menuItem = TryCast(sender, ToolStripMenuItem)
        If menuItem IsNot Nothing Then
            'Übergeordnete Menüelemente ebenfalls schliessen
            Do
                ' Walks up the OwnerItem chain. For an item two levels deep, it hides its own
                ' drop-down, then its parent's, and stops when the owner is no longer a
                ' ToolStripMenuItem.
                Dim item = menuItem
                item.HideDropDown()
                menuItem = TryCast(item.OwnerItem, ToolStripMenuItem)
            Loop While menuItem IsNot Nothing

            mv_ContextMenu.Close()
        Else
            mv_ContextMenu.Close()
        End If

        Select Case e.ClickedItem.Name
            Case _sCopyClipboardCmd
                FilesCopy()
            Case _sCopyToCmd
                FilesCopyTo()
            Case _sMoveToCmd
                FilesMove()
            Case _sInsertFromClipboardCmd
                FilesInsert()
            Case _sDeleteFileCmd
                FilesDelete()
            Case _sRenameFileCmd
                FilesRename(False)
            Case _sRenameFileDirectCmd
                FilesRename(True)
            Case _sSendMail
                SendeMail()
            Case _sRotate90Cmd
                Rotate(JPEG.RotateDegrees.Rotate_90)
            Case _sRotate270Cmd
                Rotate(JPEG.RotateDegrees.Rotate_270)
            Case _sFlipHorizontally
                Flip(RenraRia.Picture.Flip.Horizontal)
            Case _sFlipVertically
                Flip(RenraRia.Picture.Flip.Vertical)
            Case _sPlaySoundCmd
                Try
                    'Nur die 1. Datei abspielen
                    If mv_FileView.SelectedIndices.Count = 1 Then
                        ' The sound plays only when exactly one item is selected, its Tag is a
                        ' PictureInfo and SoundFile is set. The stream from OpenRead is handed to
                        ' Audio.Play in Background mode, and any error is shown as a message.
                        Dim l = _ListViewItems(mv_FileView.SelectedIndices(0))
                        If TypeOf l.Tag Is PictureInfo Then
                            Dim pi = CType(l.Tag, PictureInfo)
                            If pi.SoundFile IsNot Nothing Then
                                My.Computer.Audio.Play(pi.SoundFile.OpenRead(), AudioPlayMode.Background)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Message.Show(mv_FileView, ex.Message, _Resources(62), eIcon.Exclamation)
                End Try
            Case _sAddRemoveExtensionCmd
                ' Acts only when exactly one file is selected. It loads the extensions of the
                ' file's current group, or an empty list if it has none, and lets the user edit
                ' them against a choice list built from ValidFiles and the compatible file types,
                ' split on commas. A cancelled dialog returns Nothing and changes nothing;
                ' otherwise the lowercased extension is remapped and the groups are saved only if
                ' they became dirty.
                Dim af = SelectedFiles()
                If af IsNot Nothing AndAlso af.Length = 1 Then
                    Dim sExt = af(0).Extension.ToLower
                    If _FileGroups Is Nothing Then Exit Sub
                    Dim tfg = _FileGroups.GetGroupOfFile(af(0).FullName)
                    Dim saExts = New String() {}
                    If tfg IsNot Nothing Then
                        saExts = tfg.Group.ToArray
                    End If
                    saExts = EditDialog.EditList(mv_FileView.FindForm, saExts, String.Format(_Resources(127), sExt), (ValidFiles & Join(RenraRia.Picture.Picture.CompatibleFileTypes(), ",")).Split(","c), True, -1, True, False)
                    If saExts Is Nothing Then Exit Sub
                    With _FileGroups
                        .ChangeExtension(sExt, saExts)
                        If .Dirty Then AppFunctions.SaveFileGroups()
                    End With
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Dateien löschen.
    ''' </summary>
    ''' <param name="files"></param>
    ''' <remarks></remarks>
    Public Sub FilesDelete(ByVal Optional files As String() = Nothing)
        ' Path strings are turned into FileInfo objects. Without them, the current selection is
        ' used.
        If files IsNot Nothing Then
            FilesDelete(FileInfo.Create(files))
        Else
            FilesDelete(SelectedFiles)
        End If
    End Sub

    ''' <summary>
    ''' Dateien löschen.
    ''' </summary>
    ''' <param name="files"></param>
    ''' <remarks></remarks>
    Public Sub FilesDelete(ByVal files As FileInfo())
        'Dateiliste erstellen
        'Hinzufügen der ausgewählten Dateien in Liste
        Dim lFiles As New List(Of FileInfo)
        If files Is Nothing Then
            lFiles.AddRange(SelectedFiles)
        Else
            lFiles.AddRange(files)
        End If

        'Gibt es dateien die zu löschen sind?
        Dim nIdx As Integer = lFiles.Count
        ' The count is taken before group members are added, so the loop below expands only the
        ' original entries; added partners are not expanded again. For example, two selected files
        ' with one partner each give four entries, and Contains skips entries already listed.
        If nIdx = 0 Then Exit Sub

        'Weitere Dateien die zur Gruppe gehören zufügen
        If _FileGroups.Count > 0 Then
            nIdx -= 1
            For i As Integer = 0 To nIdx
                Dim nfiles As FileInfo() = _FileGroups.GetGroupFileNamesOfFile(lFiles(i))
                If nfiles IsNot Nothing Then
                    For j As Integer = 0 To nfiles.GetUpperBound(0)
                        If lFiles.Contains(nfiles(j)) = False Then
                            lFiles.Add(nfiles(j))
                        End If
                    Next
                End If
            Next
        End If

        Dim oState As New DialogState

        Try
            ' StartDialogAction and EndDialogAction are raised with the same DialogState.
            ' EndDialogAction sits in Finally, so the pair stays balanced even on errors.
            RaiseEvent StartDialogAction(Me, oState)

            Dim lstFilesErased As New List(Of String)   '< Liste aller gelöschten Dateien

            Dim fInf As FileInfo
            ' Walks backwards so that RemoveAt does not shift entries still to be visited. Local
            ' files move to the shell-delete list, and all others stay in lFiles for individual
            ' deletion.
            For i As Integer = lFiles.Count - 1 To 0 Step -1
                fInf = lFiles.Item(i)
                If lFiles(i).AccessType = AccessType.Local Then
                    lstFilesErased.Add(fInf.FullName)
                    lFiles.RemoveAt(i)
                End If
                fInf = Nothing
            Next

            'Mit API löschen
            Dim bRet As Boolean = True
            If lstFilesErased.Count > 0 Then
                ' All local files go to the shell in one call, using the recycle bin when
                ' _bEraseToRecycleBin is set. Only Ok removes the list items. Cancel, or any other
                ' result, which also shows an error, marks the batch as failed.
                Select Case API.ShellErase(lstFilesErased.ToArray, _bEraseToRecycleBin, True, mv_FileView.Handle)
                    Case API.SysReturn.Ok
                        RemoveItems()
                    Case API.SysReturn.Cancel
                        bRet = False
                    Case Else
                        Message.Show(mv_FileView, _Resources(128), "", eIcon.Exclamation)
                        bRet = False
                End Select
            End If
            If bRet = False Then
                ' After a failed or cancelled shell delete, those names are dropped so that
                ' FileDelete reports only files actually removed. The list then collects the
                ' non-local deletions.
                If lstFilesErased.Count > 0 Then
                    lstFilesErased.Clear()
                End If
            End If

            'Array mit gelöschten Dateien füllen
            If lFiles.Count > 0 Then
                For i As Integer = 0 To lFiles.Count - 1
                    fInf = lFiles(i)
                    ' Non-local files are deleted one by one, and only those whose Delete returns
                    ' True are reported.
                    If fInf.Delete Then lstFilesErased.Add(fInf.FullName)
                    fInf = Nothing
                Next
            End If

            If lstFilesErased.Count > 0 Then
                RaiseEvent FileDelete(lstFilesErased.ToArray)
            End If
        Catch ex As Exception
            Message.Show(mv_FileView, _Resources(128) & " " & ex.Message, "", eIcon.Exclamation)
        Finally
            RaiseEvent EndDialogAction(Me, oState)
        End Try

        ' Runs after the Try block, so the view is refreshed and ListUserChanged is raised even
        ' when the delete failed.
        mv_FileView.Refresh()

        RaiseEvent ListUserChanged()
    End Sub

    Public Sub FilesInsert()
        'Pfad prüfen
        If mv_DirView Is Nothing Then Exit Sub
        Dim sPath As String = mv_DirView.Path
        Dim dirNode = TryCast(mv_DirView.PathNode, DirView.ExtensionNode)
        ' Pasting needs either an extension node or an existing directory as the target.
        If dirNode Is Nothing AndAlso IO.Directory.Exists(sPath) = False Then Exit Sub

        Dim oState As New DialogState

        Try
            RaiseEvent StartDialogAction(Me, oState)

            ' The watcher is suspended inside the Try, so the early exits below for picture-list
            ' mode or an empty clipboard still run the Finally block. That block resumes the
            ' watcher, ends the dialog action, refreshes and reselects the view.
            SuspendWatcher()

            If Mode = ViewMode.PictureList Then
                Message.Show(mv_FileView, _Resources(129), "", eIcon.Exclamation)
                Exit Sub
            End If

            'Daten vorhanden?
            Dim sFiles = My.Computer.Clipboard.GetFileDropList
            If sFiles.Count = 0 Then Exit Sub

            'Dateien in neue Liste übernehmen
            Dim SrcFiles(sFiles.Count - 1) As FileInfo
            For i As Integer = 0 To SrcFiles.GetUpperBound(0)
                SrcFiles(i) = FileInfo.Create(sFiles(i))
            Next

            'Bilder in Gruppe finden
            Dim lstFiles As New List(Of FileInfo)
            lstFiles.AddRange(SrcFiles)
            Dim nIdx As Integer = lstFiles.Count
            If nIdx = 0 Then Exit Sub
            If _FileGroups.Count > 0 Then
                Dim nfiles As FileInfo()

                ' Group partners are added exactly as in FilesDelete, expanding only the files
                ' that came from the clipboard.
                nIdx -= 1
                For i As Integer = 0 To nIdx
                    nfiles = _FileGroups.GetGroupFileNamesOfFile(lstFiles.Item(i))
                    If nfiles IsNot Nothing Then
                        For j As Integer = 0 To nfiles.GetUpperBound(0)
                            If lstFiles.Contains(nfiles(j)) = False Then
                                lstFiles.Add(nfiles(j))
                            End If
                        Next
                    End If
                Next
            End If
            SrcFiles = lstFiles.ToArray
            Dim DestFiles(SrcFiles.GetUpperBound(0)) As FileInfo
            Dim bDirectory As Boolean = True
            For n As Integer = 0 To SrcFiles.GetUpperBound(0)
                Dim srcFile As FileInfo = SrcFiles(n)
                ' Each destination keeps the source's display name, placed in the target path.
                DestFiles(n) = srcFile.Clone(srcFile.CombinePath(sPath, srcFile.DisplayName))

                ' bDirectory stays True only if every source and every destination is local. In
                ' that case all files go through one FileSystemInfo.Copy call with the form as
                ' owner; otherwise each file is copied by itself.
                If srcFile.AccessType <> AccessType.Local OrElse _
                    DestFiles(n).AccessType <> AccessType.Local Then bDirectory = False
                srcFile = Nothing
            Next
            If bDirectory Then
                Try
                    If FileSystemInfo.Copy(SrcFiles, DestFiles, mv_FileView.FindForm) = False Then
                        Message.Show(mv_FileView, _Resources(108), _Resources(130), eIcon.Exclamation)
                    End If
                Catch ex As Exception
                    Message.Show(mv_FileView, _Resources(108) & " " & ex.Message, _Resources(130), eIcon.Exclamation)
                End Try

                'Ordner kann man nicht ohne Meldung überschreiben
            Else
                Dim bDel As Boolean = False
                For i As Integer = 0 To SrcFiles.GetUpperBound(0)
                    ' Retries one file's copy until it succeeds. If the destination exists, the
                    ' user is asked unless All was chosen earlier. Yes or All deletes the
                    ' destination and retries, No moves on to the next file, and Cancel stops the
                    ' whole paste. A failed delete or a failed copy with no existing destination
                    ' shows an error and stops. Answering All at the first of three conflicts
                    ' overwrites the other two without asking.
                    Do While SrcFiles(i).CopyTo(DestFiles(i)) = False
                        Dim fInf As FileInfo = DestFiles(i)
                        If fInf.Exists Then
                            fInf.Refresh()
                            If bDel = False Then
                                Select Case Message.Show(mv_FileView, String.Format(_Resources(146), " ", SrcFiles(i).FullName, fInf.FullName) & " " & _Resources(147), _Resources(130), eIcon.Exclamation, eButton.YesNoAllCancel, eButton.Yes)
                                    Case eButton.All
                                        bDel = True
                                    Case eButton.Cancel
                                        Exit For
                                    Case eButton.No
                                        Continue For
                                End Select
                            End If

                            If fInf.Delete = False Then
                                Message.Show(mv_FileView, _Resources(108) & " " & SrcFiles(i).FullName & " " & fInf.FullName, _Resources(130), eIcon.Exclamation)
                                Exit For
                            End If
                        Else
                            Message.Show(mv_FileView, _Resources(108) & " " & SrcFiles(i).FullName & " " & fInf.FullName, _Resources(130), eIcon.Exclamation)
                            Exit For
                        End If
                    Loop
                Next
            End If

            ' Raised only when the paste finished without an exception.
            RaiseEvent ListUserChanged()

        Catch ex As Exception
            Message.Show(mv_FileView, ex.Message, _Resources(130), eIcon.Exclamation)
        Finally
            RaiseEvent EndDialogAction(Me, oState)

            ResumeWatcher()
            Refresh()
            mv_FileView.Select()
        End Try
    End Sub

    ''' <summary>
    ''' Dateien in Zwischenablage kopieren
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FilesCopy()
        'Dateiliste erstellen
        'Hinzufügen der ausgewählten Dateien in Liste
        Dim lFiles As New List(Of FileInfo)
        ' The list starts from the current selection, gets the same group expansion as
        ' FilesDelete, and is then placed on the clipboard as a file drop list of full paths.
        ' Errors are shown as a message.
        lFiles.AddRange(SelectedFiles)

        'Gibt es Dateien die zu kopieren sind?
        Dim nIdx As Integer = lFiles.Count
        If nIdx = 0 Then Exit Sub

        'Weitere Dateien die zur Gruppe gehören zufügen
        If _FileGroups.Count > 0 Then
            nIdx -= 1
            For i As Integer = 0 To nIdx
                Dim nfiles As FileInfo() = _FileGroups.GetGroupFileNamesOfFile(lFiles(i))
                If nfiles IsNot Nothing Then
                    For j As Integer = 0 To nfiles.GetUpperBound(0)
                        If lFiles.Contains(nfiles(j)) = False Then
                            lFiles.Add(nfiles(j))
                        End If
                    Next
                End If
            Next
        End If

        'In Zwischenablage kopieren
        Try
            Dim sFiles As New StringCollection
            sFiles.AddRange(FileSystemInfo.toStringArray(lFiles.ToArray))
            My.Computer.Clipboard.SetFileDropList(sFiles)
        Catch ex As Exception
            Message.Show(mv_FileView, ex.Message, _Resources(131), eIcon.Exclamation)
        End Try
    End Sub

#End Region
End Class
End Namespace
