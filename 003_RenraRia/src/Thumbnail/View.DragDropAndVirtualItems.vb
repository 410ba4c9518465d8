Imports System.Threading
Imports RenraRia.Dialoge.Progress
Imports RenraRia.DragAndDrop
Imports RenraRia.File
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.MessageBox

Namespace Thumbnail
Partial Public Class View
    Implements Initable, IDisposable, ILocalizationResource

#Region "Drag&Drop of items between different list views"
    ''' <summary>
    ''' Drop the file in the list view
    ''' </summary>
    ''' <param name="sender">The list view</param>
    ''' <param name="e">The event parameters</param>
    ''' <remarks>This event handler should be binding on the 'DragDrop' event of the list view</remarks>
    Private Sub DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles mv_FileView.DragDrop
        Dim lvSender As ListView = DirectCast(sender, ListView)
        ' Registered drop handlers are tried in order. The first whose DropType is present gets
        ' the data as a string plus the current folder, sets the effect and ends the drop, so the
        ' focus step at the end does not run. Without a directory view the drop is refused.
        For Each DragDropHandler As DragAndDropInterface In _DropHandler
            If e.Data.GetDataPresent(DragDropHandler.DropType, True) = False Then Continue For
            If mv_DirView Is Nothing Then
                e.Effect = DragDropEffects.None
                Return
            End If
            e.Effect = DragDropHandler.DropUseData(TryCast(e.Data.GetData(DragDropHandler.DropType, True), String), mv_DirView.Path)
            Refresh()
            RaiseEvent ListUserChanged()
            Return
        Next DragDropHandler

        Dim asDropFilePath As String = Nothing
        ' The library's own FileInfo and DirectoryInfo arrays are handled first. Any other data is
        ' read as a shell file drop list in the Else branch.
        If e.Data.GetDataPresent(FileInfo.DropType) OrElse e.Data.GetDataPresent(DirectoryInfo.DropType) Then
            ' Cross library drag&drop
            Dim aFI() As FileInfo = DirectCast(e.Data.GetData(FileInfo.DropType), FileInfo())
            Dim aDI() As DirectoryInfo = DirectCast(e.Data.GetData(DirectoryInfo.DropType), DirectoryInfo())
            ' In DirectoryList mode the files go into the folder of mv_DirView. In PictureList
            ' mode they are loaded into the list.
            Select Case mv_Mode
                Case ViewMode.DirectoryList
                    ' Set focus to the first <see cref="DirectoryInfo">folder</see>
                    If mv_DirView Is Nothing Then
                        e.Effect = DragDropEffects.None
                        Return
                    End If
                    Dim asFolder As String = mv_DirView.Path
                    Dim bNoLinkCreate As Boolean = False
                    ' In folder-drag mode the drop only selects the first dropped folder, and
                    ' nothing is copied. aDI?.Length gives Nothing when aDI is Nothing, and If
                    ' treats that as False.
                    If mv_bDragFolder Then
                        ' Set focus only on folders when dragged folders is also supported
                        If aDI?.Length > 0 Then mv_DirView.SelectPath(aDI(0).FullName, False)
                        Return
                    ElseIf ((e.Effect = DragDropEffects.Copy) OrElse (e.Effect = DragDropEffects.Link)) And mv_bDragLink Then
                        CreateItems(aFI)
                        ' Reset
                        mv_bDragLink = False
                        RaiseEvent ListUserChanged()
                        Return
                    End If
                    Dim aDropFI() As FileInfo
                    If aFI IsNot Nothing AndAlso aFI.Length > 0 Then
                        ' Targets keep the count and order of aFI. Each is cloned from its source
                        ' with a path that CombinePath builds from the current folder and the
                        ' source's DisplayName.
                        ReDim aDropFI(aFI.GetUpperBound(0))
                        For i As Integer = 0 To aDropFI.GetUpperBound(0)
                            aDropFI(i) = aFI(i).Clone(aFI(i).CombinePath(asFolder, aFI(i).DisplayName))
                        Next i

                        ' Only Copy and Move act; any other effect copies nothing, though
                        ' asDropFilePath is still set to the first target. A False result shows
                        ' message 108 or 109. An exception shows the same text followed by the
                        ' title and the exception message.
                        Select Case e.Effect
                            Case DragDropEffects.Copy
                                Try
                                    If FileSystemInfo.Copy(aFI, aDropFI, mv_FileView.FindForm) Then
                                        RaiseEvent ListUserChanged()
                                    Else
                                        ' Not copied
                                        Message.Show(mv_FileView, _Resources(108), UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                    End If
                                Catch ex As Exception
                                    ' Copy was not successful
                                    Message.Show(mv_FileView, _Resources(108) + UserInterfaceTitle + ex.Message, UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                End Try
                            Case DragDropEffects.Move
                                Try
                                    If FileSystemInfo.Move(aFI, aDropFI, mv_FileView.FindForm) Then
                                        RaiseEvent ListUserChanged()
                                    Else
                                        ' Not moved
                                        Message.Show(mv_FileView, _Resources(109), UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                    End If
                                Catch ex As Exception
                                    ' Move was not successful
                                    Message.Show(mv_FileView, _Resources(109) + UserInterfaceTitle + ex.Message, UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                End Try
                        End Select
                        If aDropFI IsNot Nothing AndAlso aDropFI.Length > 0 Then asDropFilePath = aDropFI(0).FullName
                    End If
                Case ViewMode.PictureList
                    ' With folder drag, the files of each existing dropped folder come first, then
                    ' the dropped files, and all are loaded in one call. Folders that do not exist
                    ' are skipped.
                    If mv_bDragFolder Then
                        Dim aFiles As New List(Of FileInfo)
                        If aDI IsNot Nothing Then
                            For i As Integer = 0 To aDI.GetUpperBound(0)
                                Dim diItem As DirectoryInfo = aDI(i)
                                If diItem.Exists Then
                                    aFiles.AddRange(diItem.GetFiles)
                                End If
                                diItem = Nothing
                            Next i
                        End If
                        If aFI IsNot Nothing Then
                            For i As Integer = 0 To aFI.GetUpperBound(0)
                                aFiles.Add(aFI(i))
                            Next i
                        End If
                        LoadFiles(aFiles.ToArray, mv_SearchPattern, _GUID, True)
                        If aFiles.Count > 0 Then asDropFilePath = aFiles(0).FullName
                        RaiseEvent ListUserChanged()
                    Else
                        ' Without folder drag only the file array is loaded, and dropped folders
                        ' are ignored.
                        LoadFiles(aFI, mv_SearchPattern, _GUID, True)
                        If aFI IsNot Nothing AndAlso aFI.Length > 0 Then asDropFilePath = aFI(0).FullName
                        RaiseEvent ListUserChanged()
                    End If
            End Select
        Else
            ' A shell drop delivers plain path strings. They are handled like the branch above,
            ' but with IO.Path and the shell copy and move calls.
            Dim asFiles() As String = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
            Select Case mv_Mode
                Case ViewMode.DirectoryList
                    If mv_DirView Is Nothing Then
                        e.Effect = DragDropEffects.None
                        Return
                    End If
                    Dim asFolder As String = mv_DirView.Path
                    Dim bNoLinkCreate As Boolean = False
                    If mv_bDragFolder Then
                        ' In folder-drag mode only the first dropped path is selected, whether it
                        ' is a file or a folder.
                        If asFiles.Length > 0 Then mv_DirView.SelectPath(asFiles(0), False)
                        Return
                    ElseIf ((e.Effect = DragDropEffects.Copy) OrElse (e.Effect = DragDropEffects.Link)) And mv_bDragLink Then
                        CreateItems(asFiles, Nothing)
                        ' Reset
                        mv_bDragLink = False
                        RaiseEvent ListUserChanged()
                        Return
                    End If
                    ' The target array takes the upper bound of asFiles, so it is empty when
                    ' asFiles is. Each target is the current folder plus the source's file name,
                    ' so a source ending in a.jpg gives folder\a.jpg.
                    Dim asDropFiles(asFiles.GetUpperBound(0)) As String
                    For i As Integer = 0 To asDropFiles.GetUpperBound(0)
                        asDropFiles(i) = IO.Path.Combine(asFolder, IO.Path.GetFileName(asFiles(i)))
                    Next i

                    Select Case e.Effect
                        Case DragDropEffects.Copy
                            Try
                                If RenraRia.API.API.ShellCopy(asFiles, asDropFiles, mv_FileView.FindForm.Handle) Then
                                    RaiseEvent ListUserChanged()
                                Else
                                    ' Not copied
                                    Message.Show(mv_FileView, _Resources(108), UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                End If
                            Catch ex As Exception
                                ' Copy was not successful
                                Message.Show(mv_FileView, _Resources(108) + UserInterfaceTitle + ex.Message, UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                            End Try
                        Case DragDropEffects.Move
                            Try
                                If RenraRia.API.API.ShellMove(asFiles, asDropFiles, mv_FileView.FindForm.Handle) Then
                                    RaiseEvent ListUserChanged()
                                Else
                                    ' Not moved
                                    Message.Show(mv_FileView, _Resources(109), UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                End If
                            Catch ex As Exception
                                ' Move was not successful
                                Message.Show(mv_FileView, _Resources(109) + UserInterfaceTitle + ex.Message, UserInterfaceTitle, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                            End Try
                    End Select
                    If asDropFiles IsNot Nothing AndAlso asDropFiles.Length > 0 Then asDropFilePath = asDropFiles(0)
                Case ViewMode.PictureList
                    If mv_bDragFolder = False Then
                        ' Without folder drag, the dropped paths are passed to StartSearch as they
                        ' are.
                        StartSearch(asFiles, mv_SearchPattern, _GUID, True)
                        If asFiles IsNot Nothing AndAlso asFiles.Length > 0 Then asDropFilePath = asFiles(0)
                        RaiseEvent ListUserChanged()
                    Else
                        Dim asFolders As New List(Of String)
                        ' With folder drag, each existing directory is replaced by the full paths
                        ' of the files directly inside it, since IO.DirectoryInfo.GetFiles does
                        ' not descend into subfolders. Other paths are kept, so a folder with two
                        ' files plus one loose file gives three paths.
                        For i As Integer = 0 To asFiles.GetUpperBound(0)
                            If My.Computer.FileSystem.DirectoryExists(asFiles(i)) Then
                                Dim di As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(asFiles(i))
                                For Each FileInfo As IO.FileInfo In di.GetFiles
                                    asFolders.Add(FileInfo.FullName)
                                Next FileInfo
                            Else
                                asFolders.Add(asFiles(i))
                            End If
                        Next i
                        StartSearch(asFolders.ToArray, mv_SearchPattern, _GUID, True)
                        If asFolders.Count > 0 Then asDropFilePath = asFolders(0)
                        RaiseEvent ListUserChanged()
                    End If
            End Select
        End If
        ' After a drop, the first dropped or target path gets the focus. The previously focused
        ' item's rectangle is invalidated and Update paints it at once, so its old focus drawing
        ' is replaced right away.
        If asDropFilePath IsNot Nothing Then
            Dim liFocus As ListViewItem = mv_FileView.FocusedItem
            Dim lastFocused As Integer = -1
            If liFocus IsNot Nothing Then lastFocused = liFocus.Index
            SetFileFocus(asDropFilePath, True, False)
            If lastFocused >= 0 Then
                mv_FileView.Invalidate(mv_FileView.GetItemRect(lastFocused))
                mv_FileView.Update()
            End If
        End If
        lvSender = Nothing
    End Sub

    ''' <summary>
    ''' Set the drag effect according to the pressed keys and the allowed effects
    ''' </summary>
    ''' <param name="e">The event parameters</param>
    ''' <remarks></remarks>
    Private Sub SetDragEffect(ByVal e As DragEventArgs)
        ' Chooses the drag effect. When mv_bOk_DragDrop is False, every drop is refused.
        If mv_bOk_DragDrop = False Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If
        Select Case Me.mv_Mode
            Case ViewMode.DirectoryList
                Select Case True
                    ' KeyState bits are 4 for Shift, 8 for Ctrl and 32 for Alt. Select Case True
                    ' takes the first matching case, so Shift wins: Shift+Ctrl (12) moves, and
                    ' Ctrl+Alt (40) reaches the Alt case and links.
                    Case (e.KeyState And 4) = 4 'Shift key down
                        e.Effect = DragDropEffects.Move
                    Case (e.KeyState And 32) = 32 'Alt key down
                        ' AllowedEffect bit 4 is DragDropEffects.Link; if the source does not
                        ' allow linking, Copy is used instead. mv_bDragLink is set in both cases
                        ' and stays set until a DirectoryList drop resets it.
                        If (e.AllowedEffect And 4) > 0 Then
                            e.Effect = DragDropEffects.Link
                        Else
                            e.Effect = DragDropEffects.Copy
                        End If
                        ' Enable creation of links
                        mv_bDragLink = True
                    ' Ctrl, or neither Shift nor Alt, copies, which makes Copy the result when no
                    ' key is held (0).
                    Case (e.KeyState And 8) = 8, ((e.KeyState And 4) = 0) And ((e.KeyState And 32) = 0) 'Ctrl key down or neither Shift nor Alt
                        e.Effect = DragDropEffects.Copy
                End Select
            Case ViewMode.PictureList
                ' PictureList ignores the keys and uses Link when it is allowed, otherwise Copy.
                If (e.AllowedEffect And 4) > 0 Then
                    e.Effect = DragDropEffects.Link
                Else
                    e.Effect = DragDropEffects.Copy
                End If
        End Select
    End Sub
#End Region

#Region "Drag and drop of items between Subitem values in the ListView and other controls (drag only)"

    ''' <summary>
    ''' Drag and drop of items between Subitem values in the ListView and other controls
    ''' </summary>
    ''' <param name="sender">The list view</param>
    ''' <param name="e">The event parameters</param>
    ''' <remarks></remarks>
    Private Sub MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mv_FileView.MouseMove
        ' Starts a drag once the cursor leaves mv_dragBoxFromMouseDown; clearing the box first
        ' makes this happen only once per box. The data holds a shell file drop list of the items'
        ' Names, readable by any file drop target. It also holds a FileInfo array under
        ' FileInfo.DropType, which DragDrop checks first.
        If mv_dragBoxFromMouseDown <> Rectangle.Empty And Not mv_dragBoxFromMouseDown.Contains(e.X, e.Y) Then
            mv_dragBoxFromMouseDown = Rectangle.Empty
            Dim files As New System.Collections.Specialized.StringCollection
            Dim afiles As New List(Of FileInfo)
            For i As Integer = 0 To mv_FileView.SelectedIndices.Count - 1
                Dim item As ListViewItem = _ListViewItems(mv_FileView.SelectedIndices(i))
                files.Add(item.Name)
                ' The FileInfo comes from a PictureInfo Tag, a FileInfo Tag, or a new local
                ' FileInfo built from the Tag's text. If that throws, e.g. for a Nothing Tag, the
                ' item is only in the shell list.
                Dim al As PictureInfo = TryCast(item.Tag, PictureInfo)
                If al IsNot Nothing Then
                    afiles.Add(DirectCast(item.Tag, PictureInfo).FileInfo)
                Else
                    Dim fi As FileInfo = TryCast(item.Tag, FileInfo)
                    If fi IsNot Nothing Then
                        afiles.Add(DirectCast(item.Tag, FileInfo))
                    Else
                        Try
                            afiles.Add(New FileInfo(item.Tag.ToString, Nothing, AccessType.Local, Nothing, Nothing))
                        Catch
                        End Try
                    End If
                End If
                item = Nothing
            Next i
            Dim dataObj As New DataObject
            dataObj.SetFileDropList(files)
            dataObj.SetData(FileInfo.DropType, afiles.ToArray)
            ' AllowDrop is off while DoDragDrop runs, which blocks until the drop ends, so the
            ' view does not accept its own drag. It is turned on again afterwards.
            mv_FileView.AllowDrop = False
            Dim selectEffect As DragDropEffects = mv_FileView.DoDragDrop(dataObj, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link Or DragDropEffects.Scroll)
            RaiseEvent ListUserChanged()
            mv_FileView.AllowDrop = True
            Refresh()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Prefetches thumbnails for the range the list view is about to show, EndIndex included. Items
    ''' with no image that still need drawing (ToDraw or Stored) are passed with True. Any
    ''' exception, such as a Tag that is not a PictureInfo, skips that index.
    ''' </summary>
    Private Sub CacheVirtualItems(ByVal sender As Object, ByVal e As CacheVirtualItemsEventArgs) Handles mv_FileView.CacheVirtualItems
        For i As Integer = e.StartIndex To e.EndIndex
            Try
                ' Make sure the item has no picture
                Dim pi As PictureInfo = TryCast(_ListViewItems(i).Tag, PictureInfo)
                If pi.DBThumb.Image Is Nothing AndAlso (pi.DrawInfo = Redraw.ToDraw OrElse pi.DrawInfo = Redraw.Stored) Then
                    mv_ThumbManager.ApplyPictureInfo(pi.FileInfo, i, _GUID, True) ' Add to cache without drawing
                End If
            Catch
            End Try
        Next i
    End Sub

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this handler, which runs for every row the
    ''' list view shows.
    ''' </summary>
    <DebuggerStepThrough>
    Private Sub RetrieveVirtualItem(ByVal sender As Object, ByVal e As RetrieveVirtualItemEventArgs) Handles mv_FileView.RetrieveVirtualItem
        ' A virtual ListView needs e.Item set for each requested index. Any index outside
        ' mv_VirtualListCount or _ListViewItems therefore gets an empty placeholder from
        ' CreateListViewItem(Nothing).
        If e.ItemIndex < 0 OrElse e.ItemIndex >= mv_VirtualListCount Then
            e.Item = CreateListViewItem(Nothing)
            Return
        End If
        Try
            If e.ItemIndex >= _ListViewItems.Count Then
                e.Item = CreateListViewItem(Nothing)
                Return
            End If
            ' Thumbnails are requested only while mv_lKeyDown is 0. Otherwise the stored item is
            ' returned without a request.
            If mv_lKeyDown = 0 Then
                Try
                    Dim item As ListViewItem = _ListViewItems.Item(e.ItemIndex)
                    If item.Tag IsNot Nothing Then
                        ' The Tag must be a PictureInfo here. Any other type throws
                        ' InvalidCastException, and the outer Catch returns a placeholder.
                        Dim pi As PictureInfo = DirectCast(item.Tag, PictureInfo)
                        ' Only items without an image and still in ToDraw state go to the manager,
                        ' with False where CacheVirtualItems passes True.
                        If pi.DBThumb.Image Is Nothing AndAlso pi.DrawInfo = Redraw.ToDraw Then
                            Select Case mv_ThumbManager.ApplyPictureInfo(pi.FileInfo, e.ItemIndex, _GUID, False)
                                ' Abort returns at once, with e.Item not set.
                                Case Manager.ApplyInfo.Abort
                                    Return
                                ' NotExist: the virtual size drops by one and the entry is removed
                                ' under _SyncListViewItems. If it was the last entry, a
                                ' placeholder is returned; otherwise the item now at this index
                                ' is. E.g. with 10 items, a missing index 4 gives size 9 and the
                                ' former item 5. A missing index 9 gives 9 >= 9 and a placeholder.
                                Case Manager.ApplyInfo.NotExist
                                    Try
                                        mv_FileView.BeginUpdate()
                                        Dim iIndex As Integer = e.ItemIndex
                                        If mv_VirtualListCount > 0 Then mv_VirtualListCount -= 1
                                        mv_FileView.VirtualListSize = mv_VirtualListCount
                                        SyncLock _SyncListViewItems
                                            _ListViewItems.RemoveAt(iIndex)
                                        End SyncLock
                                        If iIndex >= _ListViewItems.Count Then
                                            e.Item = CreateListViewItem(Nothing)
                                            Return
                                        End If
                                    Finally
                                        ' EndUpdate runs even after the early Return, matching the
                                        ' BeginUpdate above.
                                        mv_FileView.EndUpdate()
                                    End Try
                                Case Manager.ApplyInfo.InProgress
                                Case Manager.ApplyInfo.Busy
                                Case Manager.ApplyInfo.Basic
                                Case Manager.ApplyInfo.Ready
                                Case Manager.ApplyInfo.Cache
                                    ' Redraw item is not handled here -> This reference will be select in SelectionChange event if neccessary
                            End Select
                        End If
                        pi = Nothing
                    End If
                    item = Nothing
                Catch ex As NullReferenceException
                    e.Item = CreateListViewItem(Nothing)
                    Return
                End Try
            End If
            e.Item = _ListViewItems(e.ItemIndex)
        Catch ex As Exception
            e.Item = CreateListViewItem(Nothing)
        End Try
        Return
    End Sub

    ''' <summary>
    ''' True only when the item has exactly one subitem more than the view has columns. With 3
    ''' columns, 4 subitems give True, while 3 or 5 give False.
    ''' </summary>
    Private Function ContainsAllChildren(ByVal lvi As ListViewItem) As Boolean
        With mv_FileView.Columns
            If .Count <> lvi.SubItems.Count - 1 Then Return False
            Return True
        End With
    End Function

    ''' <summary>
    ''' Builds progress window parameters for the selection; the thread is created but not started,
    ''' with the application culture and highest priority. offLeft and offTop stay -1 unless the
    ''' form is Normal and its bottom plus 64 pixels lies above the primary screen's working area
    ''' height. Then they are the form's left edge and bottom, e.g. Top 100, Height 600, working
    ''' height 1040: 764 &lt; 1040 gives offTop 700.
    ''' </summary>
    Private Function GetProgressInfoNextForm(ByVal startThread As ParameterizedThreadStart, ByRef offLeft As Integer, ByRef offTop As Integer) As ProgressBar.ProgressBarParameter
        ' Initiate a new thread to check the size of the files in the main thread
        Dim calcThread As New Threading.Thread(startThread)
        calcThread.CurrentCulture = My.Application.Culture
        calcThread.Priority = ThreadPriority.Highest

        ' Initiates ProgressBar
        Dim progInfo As New ProgressBar.ProgressBarParameter
        progInfo.Parameter = SelectedFiles()
        progInfo.Thread = calcThread
        ' Count is the number of selected indices, read right after the files stored in Parameter.
        progInfo.Count = mv_FileView.SelectedIndices.Count
        offLeft = -1
        offTop = -1

        ' Place the progress below the window if there is enough space
        Dim frm As Form = mv_FileView.FindForm
        Dim lastState As FormWindowState = frm.WindowState
        Select Case lastState
            Case FormWindowState.Normal
                Dim iTop As Integer = frm.Top + frm.Height + 64
                If iTop < My.Computer.Screen.WorkingArea.Height Then
                    offLeft = frm.Left
                    offTop = frm.Top + frm.Height
                End If
        End Select
        frm = Nothing
        Return progInfo
    End Function

End Class

End Namespace
