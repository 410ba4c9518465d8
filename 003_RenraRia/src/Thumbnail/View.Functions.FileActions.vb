' Carries out file actions on the thumbnail view's current selection: copying or moving files into
' a folder picked in a folder browser, renaming through a dialog or by in-place label editing, and
' attaching files to an e-mail. Copy and move first widen the selection with the group members of
' each selected file. They then use one shell operation when every file is local, and otherwise a
' per-file loop that asks before replacing existing targets. Each dialog-based action raises
' StartDialogAction before its work and EndDialogAction in a Finally block, both with the same
' DialogState, so the end event follows even after an error. In-place renaming takes two steps:
' FilesRename switches on label editing and starts the edit, and the AfterLabelEdit handler checks
' the typed name, renames the file, and updates both the list item and the thumbnail manager.
Option Strict On
Option Explicit On
Option Infer Off

Imports RenraRia.API
Imports RenraRia.File
Imports RenraRia.MessageBox
Imports RenraRia.Mail

Namespace Thumbnail

    Partial Public Class View
        Implements IDisposable
        Implements RenraRia.Initialization.Initable
        Implements RenraRia.Localization.ILocalizationResource

#Region "File Action Copy, Move,Rename,Delete, Restore, Mail"

        ''' <summary>
        ''' Files from Archive copy to other directory
        ''' </summary>
        Public Sub FilesCopyTo()
            ' Works on a private list copied from the selection, so group members can be appended
            ' without changing SelectedFiles.
            Dim exportFiles As New List(Of FileInfo)
            Dim count As Integer

            exportFiles.AddRange(SelectedFiles)

            ' With nothing selected the method returns before any event is raised or any dialog is
            ' shown.
            count = exportFiles.Count
            If count = 0 Then Return

            If _FileGroups.Count > 0 Then
                ' Count becomes the last index of the original selection, so the loop visits only
                ' the files the user selected. Group files appended during the loop are never
                ' expanded themselves. Example: if two files are selected and the first belongs to
                ' a group of three, the list ends with those two plus the first file's other group
                ' members.
                count -= 1
                Dim groupFiles As FileInfo()
                For a As Integer = 0 To count
                    ' Returns Nothing when the file belongs to no group, which the next check
                    ' skips.
                    groupFiles = _FileGroups.GetGroupFileNamesOfFile(exportFiles(a))
                    If groupFiles IsNot Nothing Then
                        For b As Integer = 0 To groupFiles.GetUpperBound(0)
                            ' The Contains check keeps a file that is selected and also in a
                            ' group, or that is shared by two groups, from being copied twice.
                            If exportFiles.Contains(groupFiles(b)) = False Then
                                exportFiles.Add(groupFiles(b))
                            End If
                        Next b
                    End If
                Next a
            End If

            ' The same state object goes to both the start and the end event, so handlers can pair
            ' them.
            Dim state As New DialogState
            Try
                ' Raised inside the Try, so the Finally below always sends the matching end event,
                ' even if the dialog or the copy throws.
                RaiseEvent StartDialogAction(Me, state)

                Using Dialog As New FolderBrowserDialog

                    With Dialog
                        .Description = _Resources(132)

                        ' The starting folder is set only when the first file is local. Otherwise
                        ' the dialog opens on its own default.
                        If exportFiles(0).AccessType = AccessType.Local Then .SelectedPath = exportFiles(0).DirectoryName
                        .ShowNewFolderButton = True

                        ' The file view owns the dialog. Any result other than OK leaves the
                        ' Select without copying, and only the end event follows.
                        Select Case .ShowDialog(Me.mv_FileView)
                            Case Windows.Forms.DialogResult.OK
                                Dim exportPath As String
                                exportPath = .SelectedPath

                                ' Parallel array: destinationFiles(i) is the target of
                                ' exportFiles(i). Both the shell call and the per-file loop rely
                                ' on this index match.
                                Dim destinationFiles(exportFiles.Count - 1) As FileInfo
                                ' Starts True and turns False as soon as any file is not local.
                                ' True therefore means every file is local and the shell can copy
                                ' them all in one call.
                                Dim cancel As Boolean = True
                                For i As Integer = 0 To destinationFiles.GetUpperBound(0)
                                    With exportFiles(i)
                                        If .AccessType <> AccessType.Local Then cancel = False
                                    End With
                                    ' Each target is the chosen folder joined with the file's
                                    ' display name. For example, "D:\Out" and "a.jpg" give
                                    ' "D:\Out\a.jpg".
                                    destinationFiles(i) = New IOFileInfo(System.IO.Path.Combine(exportPath, exportFiles(i).DisplayName))
                                Next

                                Try
                                    If cancel = True Then
                                        ' A single shell copy takes both path arrays and the
                                        ' view's window handle. A False result produces one
                                        ' general message, with no detail for each file.
                                        If RenraRia.API.API.ShellCopy(FileSystemInfo.toStringArray(exportFiles), FileSystemInfo.toStringArray(destinationFiles), Me.mv_FileView.Handle) = False Then
                                            Message.Show(Me.mv_FileView,
                                                        _Resources(108),
                                                        sEMPTY_STRING,
                                                        eIcon.Exclamation,
                                                        eButton.Ok, eButton.None,
                                                        sEMPTY_STRING)
                                        End If
                                    Else
                                        ' Once the user answers All, no more prompts appear, and
                                        ' every later existing target is deleted without asking.
                                        Dim confirmAll As Boolean = False
                                        For i As Integer = 0 To exportFiles.Count - 1
                                            ' Retries the copy of this file until CopyTo succeeds.
                                            ' Each failed attempt either deletes a clashing target
                                            ' and tries again, or leaves the loop through Continue
                                            ' For or Exit For.
                                            Do Until exportFiles(i).CopyTo(destinationFiles(i))
                                                With destinationFiles(i)
                                                    ' A failed copy with an existing target is treated
                                                    ' as a name clash that the user can resolve.
                                                    If .Exists Then
                                                        If confirmAll = False Then
                                                            ' Yes falls through to deleting the target, No skips
                                                            ' this file, Cancel stops the whole operation, and
                                                            ' All sets the flag and then deletes.
                                                            Select Case Message.Show(Me.mv_FileView,
                                                                                      String.Format(_Resources(146),
                                                                                                    sEMPTY_STRING,
                                                                                                    exportFiles(i).FullName,
                                                                                                    .FullName) & vbTab & _Resources(147),
                                                                                    _Resources(108),
                                                                                    eIcon.Exclamation,
                                                                                    eButton.YesNoAllCancel,
                                                                                    eButton.Yes,
                                                                                    sEMPTY_STRING)
                                                                Case eButton.No
                                                                    ' Leaves the retry loop and goes on to the next
                                                                    ' file, leaving the existing target in place.
                                                                    Continue For
                                                                Case eButton.Cancel
                                                                    ' Ends the whole file loop, so the remaining files
                                                                    ' are not copied.
                                                                    Exit For
                                                                Case eButton.All
                                                                    confirmAll = True
                                                            End Select
                                                        End If

                                                        ' The existing target is removed so the next CopyTo
                                                        ' can write it. If it can't be removed, the loop
                                                        ' stops instead of retrying the same failing copy
                                                        ' again and again.
                                                        If .Delete = False Then
                                                            Message.Show(Me.mv_FileView,
                                                                        _Resources(108) & sEMPTY_STRING & exportFiles(i).FullName & sEMPTY_STRING & .FullName,
                                                                        _Resources(108),
                                                                        eIcon.Exclamation,
                                                                        eButton.Ok, eButton.None,
                                                                        sEMPTY_STRING)
                                                            Exit For
                                                        End If
                                                    Else
                                                        ' The copy failed although no target exists, so
                                                        ' deleting cannot help. The error is reported and
                                                        ' the loop stops.
                                                        Message.Show(Me.mv_FileView,
                                                                        _Resources(108) & sEMPTY_STRING & exportFiles(i).FullName & sEMPTY_STRING & .FullName,
                                                                        _Resources(108),
                                                                        eIcon.Exclamation,
                                                                        eButton.Ok, eButton.None,
                                                                        sEMPTY_STRING)
                                                        Exit For
                                                    End If
                                                End With
                                            Loop
                                        Next

                                    End If

                                Catch ex As Exception
                                    ' Any exception from the shell call or the per-file loop ends
                                    ' the operation here, and the exception text is shown to the
                                    ' user.
                                    Message.Show(Me.mv_FileView,
                                                    _Resources(108) & sEMPTY_STRING & ex.Message,
                                                    sEMPTY_STRING,
                                                    eIcon.Exclamation,
                                                    eButton.Ok, eButton.None,
                                                    sEMPTY_STRING)
                                End Try
                        End Select
                    End With

                End Using
            Finally
                RaiseEvent EndDialogAction(Me, state)
            End Try
        End Sub

        ''' <summary>
        ''' Files from Archive remove to other directory
        ''' </summary>
        Public Sub FilesMove()
            ' Works step for step like FilesCopyTo: same selection copy, group expansion, folder
            ' dialog, parallel destination array and choice between the shell and the per-file
            ' path. The difference is that files are moved instead of copied, and a different
            ' resource supplies the titles.
            Dim exportFiles As New List(Of FileInfo)
            Dim count As Integer

            exportFiles.AddRange(SelectedFiles)

            count = exportFiles.Count
            If count = 0 Then Return

            If _FileGroups.Count > 0 Then
                count -= 1
                Dim groupFiles As FileInfo()
                For a As Integer = 0 To count
                    groupFiles = _FileGroups.GetGroupFileNamesOfFile(exportFiles(a))
                    If groupFiles IsNot Nothing Then
                        For b As Integer = 0 To groupFiles.GetUpperBound(0)
                            If exportFiles.Contains(groupFiles(b)) = False Then
                                exportFiles.Add(groupFiles(b))
                            End If
                        Next b
                    End If
                Next a
            End If

            Dim state As New DialogState
            Try
                RaiseEvent StartDialogAction(Me, state)

                Using Dialog As New FolderBrowserDialog
                    With Dialog
                        ' The dialog description and the message titles come from a different
                        ' resource than in the copy method.
                        .Description = _Resources(133)

                        If exportFiles(0).AccessType = AccessType.Local Then .SelectedPath = exportFiles(0).DirectoryName
                        .ShowNewFolderButton = True

                        Select Case .ShowDialog(Me.mv_FileView)
                            Case Windows.Forms.DialogResult.OK
                                Dim exportPath As String
                                exportPath = .SelectedPath

                                Dim destinationFiles(exportFiles.Count - 1) As FileInfo
                                Dim cancel As Boolean = True
                                For i As Integer = 0 To destinationFiles.GetUpperBound(0)
                                    With exportFiles(i)
                                        If .AccessType <> AccessType.Local Then cancel = False
                                    End With
                                    destinationFiles(i) = New IOFileInfo(System.IO.Path.Combine(exportPath, exportFiles(i).DisplayName))
                                Next

                                Try
                                    If cancel = True Then
                                        ' When every file is local, one shell move handles them
                                        ' all, so a partial failure shows as a single message.
                                        If RenraRia.API.API.ShellMove(FileSystemInfo.toStringArray(exportFiles), FileSystemInfo.toStringArray(destinationFiles), Me.mv_FileView.Handle) = False Then
                                            Message.Show(Me.mv_FileView,
                                                         _Resources(109),
                                                         sEMPTY_STRING,
                                                         eIcon.Exclamation,
                                                         eButton.Ok, eButton.None,
                                                         sEMPTY_STRING)
                                        End If
                                    Else
                                        Dim confirmAll As Boolean = False
                                        For i As Integer = 0 To exportFiles.Count - 1
                                            ' Repeats MoveTo for this file until it succeeds, with
                                            ' the same clash handling as the copy loop: prompt,
                                            ' delete the existing target, retry.
                                            Do Until exportFiles(i).MoveTo(destinationFiles(i))
                                                With destinationFiles(i)
                                                    If .Exists Then
                                                        If confirmAll = False Then
                                                            Select Case Message.Show(Me.mv_FileView,
                                                                                         String.Format(_Resources(146),
                                                                                                       sEMPTY_STRING,
                                                                                                       exportFiles(i).FullName,
                                                                                                       .FullName) & vbTab & _Resources(147),
                                                                                      _Resources(109),
                                                                                      eIcon.Exclamation,
                                                                                      eButton.YesNoAllCancel,
                                                                                      eButton.Yes,
                                                                                      sEMPTY_STRING)
                                                                Case eButton.No
                                                                    Continue For
                                                                Case eButton.Cancel
                                                                    Exit For
                                                                Case eButton.All
                                                                    confirmAll = True
                                                            End Select
                                                        End If

                                                        ' If the clashing target can't be deleted, the loop
                                                        ' stops, and this file and all later ones stay at
                                                        ' their source.
                                                        If .Delete = False Then
                                                            Message.Show(Me.mv_FileView,
                                                                        _Resources(108) & sEMPTY_STRING & exportFiles(i).FullName & sEMPTY_STRING & .FullName,
                                                                        _Resources(109),
                                                                        eIcon.Exclamation,
                                                                        eButton.Ok, eButton.None,
                                                                        sEMPTY_STRING)
                                                            Exit For
                                                        End If
                                                    Else
                                                        Message.Show(Me.mv_FileView,
                                                                        _Resources(108) & sEMPTY_STRING & exportFiles(i).FullName & sEMPTY_STRING & .FullName,
                                                                        _Resources(109),
                                                                        eIcon.Exclamation,
                                                                        eButton.Ok, eButton.None,
                                                                        sEMPTY_STRING)
                                                        Exit For
                                                    End If
                                                End With
                                            Loop
                                        Next

                                    End If

                                Catch ex As Exception
                                    ' An exception ends the move, and files already moved before
                                    ' it stay at their new place.
                                    Message.Show(Me.mv_FileView,
                                                    _Resources(109) & sEMPTY_STRING & ex.Message,
                                                    sEMPTY_STRING,
                                                    eIcon.Exclamation,
                                                    eButton.Ok, eButton.None,
                                                    sEMPTY_STRING)
                                End Try
                        End Select
                    End With

                End Using

                ' Raised after the dialog closes, whatever the user chose. It is inside the Try,
                ' not the Finally, so an exception escaping earlier skips it, while
                ' EndDialogAction still fires.
                RaiseEvent ListUserChanged()
            Finally
                RaiseEvent EndDialogAction(Me, state)
            End Try
        End Sub

        ''' <summary>
        ''' Rename Files from Archive
        ''' </summary>
        Public Sub FilesRename(Optional ByVal renameInside As Boolean = False)
            ' One snapshot of the selection serves both the count check and the rename dialog.
            Dim items As FileInfo() = Me.SelectedFiles

            ' Zero files returns at once. One file with renameInside starts in-place editing. One
            ' file without that flag, or several files, falls through to the rename dialog.
            Select Case items.Length
                Case 0 : Return
                Case 1
                    If renameInside Then
                        ' LabelEdit must be on for BeginEdit to start. The AfterLabelEdit handler
                        ' turns it off again, so labels can't be edited by clicking outside this
                        ' path.
                        Me.mv_FileView.LabelEdit = True
                        ' Edits the item at the first selected index, which with one selected file
                        ' is the file's own item.
                        Me.mv_FileView.Items(Me.mv_FileView.SelectedIndices(0)).BeginEdit()
                        Return
                    End If
            End Select

            Dim state As New DialogState
            Try
                RaiseEvent StartDialogAction(Me, state)

                ' In directory mode the file watcher is paused while the dialog renames files, so
                ' the view doesn't react to changes it makes itself. It is switched back on after
                ' the dialog returns.
                If Me.Mode = ViewMode.DirectoryList Then Me.mv_IOWatcher.EnableRaisingEvents = False

                ' The dialog gets the files, the view as owner, and the thumbnail manager. It
                ' returns an array of paths, or Nothing.
                Dim returnValue As String() = Rename.Dialog(items,
                                                            Me.mv_FileView,
                                                            Me.mv_ThumbManager)

                ' Only the picture-list mode adds the returned paths as items. In directory mode
                ' the view's contents are brought up to date by the refresh below.
                If Me.Mode = ViewMode.PictureList Then
                    If returnValue IsNot Nothing Then
                        Me.AddItems(returnValue)
                    End If
                End If

                If Me.Mode = ViewMode.DirectoryList Then Me.mv_IOWatcher.EnableRaisingEvents = True

                ' Refreshes the view after the dialog in every mode, whether or not anything was
                ' renamed.
                Me.Refresh()
            Finally
                RaiseEvent EndDialogAction(Me, state)
            End Try
        End Sub

        ''' <summary>
        ''' Completes an in-place rename begun by FilesRename. It checks the typed label, renames
        ''' the file behind the item, and updates the item and the thumbnail manager. Setting
        ''' CancelEdit leaves the old label in place.
        ''' </summary>
        Private Sub mv_FileView_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles mv_FileView.AfterLabelEdit
            ' Switched off at once, so no further edit can begin until FilesRename turns it on
            ' again.
            Me.mv_FileView.LabelEdit = False

            ' Windows Forms passes a Nothing label when the user cancels or leaves the text
            ' unchanged. An empty label is rejected the same way, so the file keeps its name.
            If String.IsNullOrEmpty(e.Label) = True Then
                e.CancelEdit = True
                Return
            End If

            Dim oldName As String
            oldName = Me.mv_FileView.Items(e.Item).Name

            Try
                Dim imgInfo As PictureInfo
                ' The item's Tag is expected to hold the PictureInfo of its file. If it doesn't,
                ' DirectCast throws, and the Catch below cancels the edit.
                imgInfo = DirectCast(Me.mv_FileView.Items(e.Item).Tag, PictureInfo)

                ' Select Case True takes the first case whose condition is True, so the order of
                ' the checks decides which rule applies.
                Select Case True
                    ' The typed extension matches the file's own, ignoring case, so the label is
                    ' used as given. Example: "photo.JPG" edited to "beach.jpg" renames the file
                    ' to "beach.jpg".
                    Case IO.Path.GetExtension(e.Label).Equals(imgInfo.FileInfo.Extension, StringComparison.OrdinalIgnoreCase)
                        Dim t_File As FileInfo = imgInfo.FileInfo
                        t_File.Rename(e.Label)

                        Dim newName As String
                        newName = t_File.FullName
                        With Me.mv_FileView.Items(e.Item)
                            ' The item's Name holds the full path and its Text the visible label.
                            ' Both must change so later lookups by path find the renamed file.
                            .Name = newName
                            .Text = e.Label
                        End With

                        ' Tells the thumbnail manager the new path, so the cached thumbnail stays
                        ' with the renamed file.
                        Me.mv_ThumbManager.Rename(imgInfo, newName, Me._GUID, -1)

                        ' Invalidates only this item's rectangle and repaints it at once, instead
                        ' of redrawing the whole list.
                        Me.mv_FileView.Invalidate(Me.mv_FileView.GetItemRect(e.Item))
                        Me.mv_FileView.Update()
                    ' No extension was typed, so the file's existing extension is kept. Example:
                    ' "photo.JPG" edited to "beach" becomes "beach.JPG".
                    Case IO.Path.GetExtension(e.Label).Length = 0
                        Dim t_File As FileInfo = imgInfo.FileInfo
                        t_File.Rename(e.Label & t_File.Extension)

                        Dim newName As String
                        newName = t_File.FullName
                        With Me.mv_FileView.Items(e.Item)
                            .Name = newName
                            ' The label is set from the renamed file's display name, not from the
                            ' typed text, so the item shows the name as it now is.
                            .Text = t_File.DisplayName
                        End With

                        Me.mv_ThumbManager.Rename(imgInfo, newName, Me._GUID, -1)

                        Me.mv_FileView.Invalidate(Me.mv_FileView.GetItemRect(e.Item))
                        Me.mv_FileView.Update()
                    ' A different extension was typed, such as "beach.png" for a JPG file. It is
                    ' refused with a message, and the old label comes back.
                    Case Else
                        Message.Show(Me.mv_FileView,
                                     _Resources(134),
                                     sEMPTY_STRING,
                                     eIcon.Exclamation,
                                     eButton.Ok, eButton.None,
                                     sEMPTY_STRING)
                        e.CancelEdit = True
                End Select

            Catch ex As Exception
                ' Any failure, such as a rename error or a wrong Tag type, cancels the edit so the
                ' label keeps the old name.
                e.CancelEdit = True
            End Try
            Me.mv_FileView.LabelEdit = False
        End Sub

        ''' <summary>
        ''' Send Files from Archive with E-Mail
        ''' </summary>
        Public Sub SendeMail()
            Dim items As FileInfo()
            items = Me.SelectedFiles

            Dim tempPath As String
            ' The temporary folder sits under the document path, in a fixed subfolder named by the
            ' current time. It is only created once a non-local file needs it.
            tempPath = IO.Path.Combine(AppFunctions.DocumentPath, cFOLDER_TEMP, Now.ToString(sFOLDERFORMAT))

            Dim lostItems As New List(Of FileInfo)

            ' Returns before the mail wrapper is made when nothing is selected. The temporary path
            ' built above is then simply not used.
            If items.Length = 0 Then Return

            Try
                ' The Using block disposes the mail wrapper on every exit, including the early
                ' Returns below.
                Using mail As New MailWrapper(AppFunctions.MailClientBitWidth, True, -1)
                    For i As Integer = 0 To items.GetUpperBound(0)
                        ' Local files are attached from where they are. Any other file is first
                        ' copied into the temporary folder, and that copy is attached.
                        Select Case items(i).AccessType
                            Case Is <> AccessType.Local
                                ' The temporary folder is created on the first non-local file
                                ' only. Later files find it already there.
                                If IO.Directory.Exists(tempPath) = False Then
                                    Dim chkVal As AppFunctions.CheckValues
                                    chkVal = AppFunctions.CreateDirectory(tempPath)

                                    ' Only the listed results abort the send, with a message
                                    ' showing the error text and the checked value. Any other
                                    ' result goes on to copy the file.
                                    Select Case chkVal.Result
                                        Case AppFunctions.CheckResult.UnauthorizedAccess,
                                             AppFunctions.CheckResult.NotSupported,
                                             AppFunctions.CheckResult.False,
                                             AppFunctions.CheckResult.PathToLong,
                                             AppFunctions.CheckResult.Security
                                            Message.Show(Me.mv_FileView,
                                                         _Resources(139) & Environment.NewLine & _Resources(95) & sEMPTY_STRING & chkVal.ErrorMessage & Environment.NewLine & chkVal.Value,
                                                         sEMPTY_STRING,
                                                         eIcon.Exclamation,
                                                         eButton.Ok, eButton.None,
                                                         sEMPTY_STRING)
                                            ' Nothing has been sent at this point, and no folder
                                            ' was made, so there is nothing to clean up.
                                            Return
                                    End Select
                                End If
                                Dim tempFileInfo As FileInfo
                                tempFileInfo = New IOFileInfo(IO.Path.Combine(tempPath, items(i).DisplayName))
                                ' Attaches the temporary copy's path, not the source, since only a
                                ' local path can be attached.
                                If items(i).CopyTo(tempFileInfo) Then
                                    mail.AddAttachment(tempFileInfo.FullName)
                                Else
                                    Message.Show(Me.mv_FileView,
                                                  _Resources(139) & Environment.NewLine & _Resources(95) & sEMPTY_STRING & items(i).FullName,
                                                  sEMPTY_STRING,
                                                  eIcon.Exclamation,
                                                  eButton.Ok, eButton.None,
                                                  sEMPTY_STRING)
                                    ' A failed copy aborts the whole send. The temporary folder
                                    ' and any copies already in it are deleted, and errors while
                                    ' deleting are ignored.
                                    Try
                                        IO.Directory.Delete(tempPath, True)
                                    Catch ex As Exception
                                    End Try
                                    Return
                                End If

                            Case Else : mail.AddAttachment(items(i).FullName)
                        End Select
                    Next

                    Dim parentForm As Form = Me.mv_FileView.FindForm
                    Try
                        ' The first text is the file count, "!", and one of two resources picked
                        ' by whether more than one file is sent. For example, 3 files give "3!"
                        ' followed by resource 136. The second text joins a resource, "!" and the
                        ' application's product version. True means success.
                        If mail.SendPopup(items.Length.ToString & "!" & CStr(IIf(items.Length > 1, _Resources(136), _Resources(135))),
                                           _Resources(137) & "!" & Application.ProductVersion) = True Then
                            Message.Show(Me.mv_FileView,
                                                         _Resources(138),
                                                         sEMPTY_STRING,
                                                         eIcon.Information,
                                                         eButton.Ok, eButton.None,
                                                         sEMPTY_STRING)
                            ' Returning inside this Try still runs the Finally, so the temporary
                            ' folder is removed after a successful send too.
                            Return
                        Else
                            Message.Show(Me.mv_FileView,
                                         _Resources(139) & Environment.NewLine & _Resources(95) & sEMPTY_STRING & mail.ExitMessage,
                                         sEMPTY_STRING,
                                         eIcon.Exclamation,
                                         eButton.Ok, eButton.None,
                                         sEMPTY_STRING)
                        End If
                    Finally
                        Try
                            ' Deletes the temporary folder whatever the send result. Errors are
                            ' ignored, which also covers the case where every file was local and
                            ' no folder was made.
                            IO.Directory.Delete(tempPath, True)
                        Catch ex As Exception
                        End Try
                    End Try

                End Using

            Catch ex As MailException
                ' A MailException from creating the wrapper or from any of its calls is shown with
                ' its own message. Other exception types are not caught here.
                Message.Show(Me.mv_FileView, ex.Message,
                                  sEMPTY_STRING,
                                  eIcon.None,
                                  eButton.Ok, eButton.None,
                                  sEMPTY_STRING)
                Return
            End Try

        End Sub

#End Region

    End Class

End Namespace
