' Builds and maintains the thumbnail list from a search and from file system watcher events.
' StartSearch filters the found paths by extension and reserves empty slots in _ListViewItems so
' each file has a fixed index, then asks the thumbnail manager for picture info per index.
' Asynchronous results come back through the ThumbnailApplied callbacks, which marshal to the UI
' thread and fill or append items in ApplyInfo. Watcher events update, add or remove items
' directly, and renames are batched by _WatchTimer. Sorting is debounced through _SortTimer so a
' burst of appends triggers one Sort.
Imports System.Buffer
Imports System.IO
Imports System.Threading
Imports IxteRio.Picture
Imports RenraRia
Imports RenraRia.File.Unsafe

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, Initialization.Initable, Localization.ILocalizationResource

#Region "Browse"

#End Region

#Region "Watch"
    ''' <summary>
    ''' Batches queued renames: Renamed and Created restart it, and its Tick applies every pending
    ''' rename pair at once.
    ''' </summary>
    Private WithEvents _WatchTimer As System.Windows.Forms.Timer
#End Region

#Region "Sort"
    ''' <summary>
    ''' Debounce timer for sorting, created on demand and disposed after each tick, so its being
    ''' Nothing means no sort is pending.
    ''' </summary>
    Private WithEvents _SortTimer As System.Windows.Forms.Timer
#End Region

#Region "StartStop"
    ''' <summary>
    ''' Returns False when there is no pattern, no matching file, or the user aborts at a not-ready
    ''' drive; otherwise True once all new indices are dispatched.
    ''' </summary>
    Private Function StartSearch(sFoundFiles() As String, PatternArr() As PatternInfo, NewDate As Date, Optional ShowMsg As Boolean = True) As Boolean
        Dim sPathRoot As String
        Dim sLastPathRoot As String = Nothing
        Dim sPattern As String
        Dim oShowVolumeMessage As Manager.DriveMsg
        Dim x As Integer
        Dim y As Integer
        Dim yOld As Integer
        Dim i As Integer
        Dim Ext As String
        Dim sMp3 As String
        Dim ThumbApply As Manager.ApplyInfo
        Dim DoRetry As Boolean
        Dim NewMembers() As ListViewItem

#Region "CheckArr"
        ' An empty pattern list matches nothing, so the search ends before any shared state is
        ' cleared.
        If PatternArr Is Nothing OrElse PatternArr.Length = 0 Then
            Return False
        End If
#End Region

#Region "Preparation"
        ' The found-file and audio lists are shared with ApplyInfo, which looks up sound files in
        ' _oAudioFiles, so they are reset for this batch only.
        mv_StopAction = False
        mv_oFoundFiles.Clear()
        _oAudioFiles.Clear()
#End Region

#Region "Get Files"
        Try
            ' The test string holds extensions each followed by "/", so a lowercase ".png" matches
            ' only if ".png/" occurs in it.
            sPattern = GenerateTestPattern(PatternArr)
            For Each sFile As String In sFoundFiles
                Ext = IO.Path.GetExtension(sFile).ToLower
                ' Files without an extension can never match and have no audio sibling worth
                ' checking.
                If String.IsNullOrEmpty(Ext) Then Continue For
#Region "Search Pattern"
                If sPattern.Contains(Ext & "/") Then
                    mv_oFoundFiles.Add(New RenraRia.File.IOFileInfo(sFile))
                End If
#End Region
#Region "Search Audio"
                ' An mp3 with the same base name next to the picture becomes its sound file;
                ' ApplyInfo matches it case-insensitively, so the lowercased path still matches.
                sMp3 = IO.Path.ChangeExtension(sFile, ".mp3")
                If IO.File.Exists(sMp3) Then
                    _oAudioFiles.Add(New RenraRia.File.IOFileInfo(sMp3.ToLower))
                End If
#End Region
            Next
        Finally
        End Try
#End Region

        ' Nothing matched, so no placeholders are added and the list size stays unchanged.
        If mv_oFoundFiles.Count = 0 Then Return False

        ' New items go after the existing ones: with 10 items and 3 matches, yOld is 10, y is 13,
        ' and indices 10 to 12 are filled.
        yOld = mv_VirtualListCount
        y = mv_VirtualListCount + mv_oFoundFiles.Count

        ' Placeholder Nothing entries reserve the slots so later updates can assign
        ' _ListViewItems(idx) by index; the lock keeps this in step with the other writers.
        ReDim NewMembers(mv_oFoundFiles.Count - 1)
        SyncLock _SyncListViewItems
            _ListViewItems.AddRange(NewMembers)
        End SyncLock

        If mv_Status IsNot Nothing Then mv_Status.Text = qi.gdo("2Ļ") & y

#Region "Scan Files"
        sLastPathRoot = Nothing
        ' x indexes mv_oFoundFiles from 0 while i walks the list indices from yOld, so x always
        ' equals i minus yOld.
        x = -1

        For i = yOld To y - 1
            x += 1
#Region "Test Volume"
            sPathRoot = IO.Path.GetPathRoot(mv_oFoundFiles(x).FullName)
            ' The drive is checked only when the root changes, which keeps one prompt per volume
            ' rather than per file.
            If StrComp(sLastPathRoot, sPathRoot, CompareMethod.Text) <> 0 Then
                oShowVolumeMessage = mv_ThumbManager.StartPictureInfoFromVolume(sPathRoot)
                If oShowVolumeMessage = Manager.DriveMsg.NotReady Then
                    DoRetry = False
                    Do
                        ' Loops until the drive becomes ready or the user aborts or ignores; Retry
                        ' that still finds the drive not ready shows the prompt again.
                        Select Case MessageBox.Message.Show(mv_FileView, _Resources(103) & qi.gdo(vbTab & "ĉȏ̋") & _Resources(104), mv_oFoundFiles(x).FullName, MessageBox.eIcon.Warning, MessageBox.eButton.Abort Or MessageBox.eButton.Retry Or MessageBox.eButton.Ignore, MessageBox.eButton.Retry, _Resources(105))
                            Case MessageBox.eButton.Abort
                                ' On abort, the visible list is cut to the items before the
                                ' current one, and the batch lists are cleared because no more
                                ' callbacks for them are expected here.
                                mv_oFoundFiles.Clear()
                                _oAudioFiles.Clear()
                                mv_FileView.SuspendLayout()
                                mv_VirtualListCount = i
                                If mv_VirtualAdd Then
                                    mv_FileView.VirtualListSize = mv_VirtualListCount
                                Else
                                    mv_FileView.VirtualListSize = i
                                End If
                                mv_FileView.ResumeLayout()
                                Return False
                            Case MessageBox.eButton.Retry
                                oShowVolumeMessage = mv_ThumbManager.StartPictureInfoFromVolume(sPathRoot)
                                If oShowVolumeMessage = Manager.DriveMsg.IsReady Then DoRetry = True
                            Case MessageBox.eButton.Ignore
                                ' Continues the outer For, skipping this file without recording
                                ' the root, so the next file on the same drive is checked again.
                                Continue For
                        End Select
                    Loop Until DoRetry
                End If
                sLastPathRoot = sPathRoot
            End If
#End Region

            ' Files removed since the search leave their placeholder slot untouched.
            If mv_oFoundFiles(x).Exists Then
                ThumbApply = mv_ThumbManager.BasicPictureInfo(mv_oFoundFiles(x), i, NewDate)
                ' An Abort from the manager stops dispatching the remaining files, but the list
                ' size below still covers all reserved slots.
                If ThumbApply = Manager.ApplyInfo.Abort Then Exit For
            End If
        Next
#End Region

        mv_FileView.SuspendLayout()
        mv_VirtualListCount = y
        If mv_VirtualAdd Then
            ' In incremental mode the visible size is pushed only after the redraw time point,
            ' limiting repaints; the count is stored either way.
            If Now > mv_VirtualRedrawTimePoint Then
                mv_FileView.VirtualListSize = mv_VirtualListCount
                ShowSelectedPicturePanel()
            End If
        Else
            mv_FileView.VirtualListSize = y
        End If
        mv_FileView.ResumeLayout()

        mv_oFoundFiles.Clear()
        _oAudioFiles.Clear()

        ' Incremental mode sorts through the debounce timer in ApplyInfo instead, so an immediate
        ' sort is only done here.
        If mv_VirtualAdd = False Then
            If mv_SortName IsNot Nothing AndAlso mv_SortName.Length > 0 Then Sort()
        End If

        Return True
    End Function
#End Region

#Region "WatchFile"
    ''' <summary>
    ''' Refreshes a thumbnail when a listed file changes and tells listeners if it is the focused
    ''' file; changes to unlisted files are ignored.
    ''' </summary>
    Private Sub mv_IOWatcher_Changed(sender As Object, e As FileSystemEventArgs) Handles mv_IOWatcher.Changed
        Dim oFocused As ListViewItem
        Dim oItem As ListViewItem
        Dim sh As KeyComparer
        ' While _Intern is set, every watcher handler ignores events.
        If _Intern Then Exit Sub
        If mv_FileView IsNot Nothing AndAlso Not mv_FileView.IsDisposed Then
            sh = New KeyComparer(e.FullPath)
            ' The KeyComparer looks items up by full path, which is also stored as each item's
            ' Name.
            If _ListViewItems.FindIndex(AddressOf sh.CompareKey) > -1 Then
                RefreshThumbnail(e.FullPath)
                oFocused = mv_FileView.FocusedItem
                If oFocused IsNot Nothing Then
                    oItem = oFocused
                    If oItem.Name = e.FullPath Then
                        RaiseEvent FocusedFileChanged(CType(oItem.Tag, PictureInfo))
                    End If
                    oItem = Nothing
                End If
                oFocused = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a newly created matching file, or, if the path is a pending rename source, treats it as
    ''' a change to the existing item.
    ''' </summary>
    Private Sub mv_IOWatcher_Created(sender As Object, e As FileSystemEventArgs) Handles mv_IOWatcher.Created
        Dim idx As Integer
        Dim DoRetry As Boolean
        Dim TimeOut As Date
        If _Intern Then Exit Sub
        If Not mv_IOWatcher.EnableRaisingEvents Then Exit Sub
        Try
            Dim sExt As String = IO.Path.GetExtension(e.FullPath).ToLower
            ' The extension is tested against each search pattern on its own, with the same
            ' extension-plus-"/" rule as StartSearch.
            If Array.FindIndex(mv_SearchPattern, Function(p) GenerateTestPattern({p}).Contains(sExt & "/")) > -1 Then
                _WatchTimer.Stop()
                SyncLock _WatchSync
                    ' A create on a path still queued as a rename source cancels that pending
                    ' pair, since the old name exists again; both lists share the index.
                    If _WatchOldRenamedList.Contains(e.FullPath) Then
                        idx = _WatchOldRenamedList.IndexOf(e.FullPath)
                        _WatchOldRenamedList.RemoveAt(idx)
                        _WatchNewRenamedList.RemoveAt(idx)
                        mv_IOWatcher_Changed(sender, e)
                        ' The timer is only restarted while renames remain queued, so an emptied
                        ' queue does not produce a useless tick.
                        If _WatchOldRenamedList.Count > 0 Then _WatchTimer.Start()
                        Exit Sub
                    End If
                    _WatchTimer.Start()
                End SyncLock

                If mv_ThumbManager.StartPictureInfoFromVolume(e.FullPath) = Manager.DriveMsg.NotReady Then
                    DoRetry = False
                    Do
                        Select Case MessageBox.Message.Show(mv_FileView, _Resources(103) & qi.gdo(vbTab & "ĉȏ̋") & _Resources(104), e.FullPath, MessageBox.eIcon.Warning, MessageBox.eButton.Abort Or MessageBox.eButton.Retry Or MessageBox.eButton.Ignore, MessageBox.eButton.Retry, _Resources(105))
                            Case MessageBox.eButton.Abort
                                Exit Sub
                            Case MessageBox.eButton.Retry
                                If mv_ThumbManager.StartPictureInfoFromVolume(e.FullPath) = Manager.DriveMsg.IsReady Then DoRetry = True
                            Case MessageBox.eButton.Ignore
                                Exit Sub
                        End Select
                    Loop Until DoRetry
                End If

                ' Ready and Abort end here; only the Cache result falls through to the full apply
                ' loop below.
                Select Case mv_ThumbManager.BasicPictureInfo(e.FullPath, -1, _GUID)
                    Case Manager.ApplyInfo.Ready, Manager.ApplyInfo.Abort
                        Exit Sub
                    Case Manager.ApplyInfo.Cache
                End Select

                Do
                    ' Each pass allows ten seconds of Busy answers, polled every 100 ms while
                    ' pumping messages so the UI stays responsive.
                    TimeOut = Now.AddSeconds(10)
Again:
                    Select Case mv_ThumbManager.ApplyPictureInfo(New RenraRia.File.IOFileInfo(e.FullPath), -1, _GUID, False)
                        Case Manager.ApplyInfo.Error, Manager.ApplyInfo.NotExist, Manager.ApplyInfo.Abort
                            Exit Do
                        Case Manager.ApplyInfo.InProgress, Manager.ApplyInfo.Cache
                            Exit Do
                        Case Manager.ApplyInfo.Busy
                            Application.DoEvents()
                            Thread.Sleep(100)
                            ' After the timeout the handler exits without status update or change
                            ' notification.
                            If Now > TimeOut Then Exit Sub
                            GoTo Again
                        Case Manager.ApplyInfo.Basic
                        Case Manager.ApplyInfo.Ready
                    End Select
                Loop

                UpdateStatusInfo()
                RaiseEvent ListUserChanged()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes the item for a deleted file, releasing its picture info from the manager and
    ''' shrinking the virtual list by one.
    ''' </summary>
    Private Sub mv_IOWatcher_Deleted(sender As Object, e As FileSystemEventArgs) Handles mv_IOWatcher.Deleted
        Dim Removed As Boolean
        Dim idx As Integer
        Dim oFocused As ListViewItem
        Dim oItem As ListViewItem
        Dim sh As KeyComparer
        If _Intern Then Exit Sub
        If mv_FileView Is Nothing OrElse mv_FileView.IsDisposed Then Exit Sub
        Removed = False
        Try
            oFocused = mv_FileView.FocusedItem
            mv_FileView.SuspendLayout()
            ' Listeners hear about a focused deletion before the item is removed, while it can
            ' still be read.
            If oFocused IsNot Nothing AndAlso Not String.IsNullOrEmpty(oFocused.Name) AndAlso oFocused.Name = e.FullPath Then
                RaiseEvent FocusedFileDeleted(e.FullPath)
            End If
            sh = New KeyComparer(e.FullPath)
            idx = _ListViewItems.FindIndex(AddressOf sh.CompareKey)
            If idx > -1 Then
                Try
                    oItem = _ListViewItems(idx)
                    If TypeOf oItem.Tag Is PictureInfo Then
                        mv_ThumbManager.Remove(CType(oItem.Tag, PictureInfo))
                    End If
                    ' The virtual size is reduced before the item leaves _ListViewItems, keeping
                    ' the size within the list's bounds.
                    mv_VirtualListCount -= 1
                    mv_FileView.VirtualListSize = mv_VirtualListCount
                    SyncLock _SyncListViewItems
                        _ListViewItems.RemoveAt(idx)
                    End SyncLock
                    Removed = True
                    oItem = Nothing
                Catch
                End Try
            End If
        Finally
            ' Runs even when the path was not listed, so the status is refreshed and layout
            ' resumed in every case.
            UpdateStatusInfo()
            If Removed Then RaiseEvent ListUserChanged()
            mv_FileView.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Applies all renames queued since the last quiet period, in the order they arrived.
    ''' </summary>
    Private Sub _WatchTimer_Tick(sender As Object, e As EventArgs) Handles _WatchTimer.Tick
        Dim OldNames() As String
        Dim NewNames() As String
        Dim IsFocused As Boolean
        Dim oFocused As ListViewItem
        Dim sh As KeyComparer
        Dim sFocusedName As String
        Dim x As Integer
        Dim idx As Integer
        Dim oItem As ListViewItem

        ' The pending pairs are copied and cleared under the lock so new renames can queue while
        ' this batch is applied outside it.
        SyncLock _WatchSync
            _WatchTimer.Stop()
            If _WatchNewRenamedList.Count = 0 Then Exit Sub
            ReDim OldNames(_WatchOldRenamedList.Count - 1)
            ReDim NewNames(_WatchNewRenamedList.Count - 1)
            _WatchOldRenamedList.CopyTo(OldNames)
            _WatchNewRenamedList.CopyTo(NewNames)
            _WatchOldRenamedList.Clear()
            _WatchNewRenamedList.Clear()
        End SyncLock

        If mv_FileView IsNot Nothing AndAlso Not mv_FileView.IsDisposed Then
            IsFocused = False
            sFocusedName = ""
            oFocused = mv_FileView.FocusedItem
            If oFocused IsNot Nothing Then sFocusedName = oFocused.Name
            ' One comparer is reused with its Key changed for each old name.
            sh = New KeyComparer()
            Try
                mv_FileView.SuspendLayout()
                For x = 0 To OldNames.GetUpperBound(0)
                    IsFocused = False
                    If sFocusedName = OldNames(x) Then IsFocused = True
                    idx = -1
                    sh.Key = OldNames(x)
                    idx = _ListViewItems.FindIndex(AddressOf sh.CompareKey)
                    If idx > -1 Then
                        Try
                            oItem = _ListViewItems(idx)
                            If TypeOf oItem.Tag Is PictureInfo Then
                                ' The focused check uses the name captured before any item in the
                                ' batch was renamed.
                                If IsFocused Then RaiseEvent FocusedFileRenamed(OldNames(x), NewNames(x))
                                oItem.Text = IO.Path.GetFileName(NewNames(x))
                                oItem.Name = NewNames(x)
                                mv_ThumbManager.Rename(TryCast(oItem.Tag, PictureInfo), NewNames(x), _GUID, -1)
                            End If
                            oItem = Nothing
                        Catch ex As Exception
                        End Try
                    End If
                    ' Called even when the old name was not listed, so a file renamed into a
                    ' listed name is refreshed as well.
                    RefreshThumbnail(NewNames(x))
                Next
            Finally
                mv_FileView.ResumeLayout()
            End Try
        End If
        RaiseEvent ListUserChanged()
    End Sub

    ''' <summary>
    ''' Queues renames whose old path matches the full pattern, as parallel old and new lists, and
    ''' restarts the timer so a burst is handled in one tick.
    ''' </summary>
    Private Sub mv_IOWatcher_Renamed(sender As Object, e As RenamedEventArgs) Handles mv_IOWatcher.Renamed
        If _Intern Then Exit Sub
        SyncLock _WatchSync
            _WatchTimer.Stop()
            If TestPattern(e.OldFullPath, _TestFullPatternString) Then
                _WatchOldRenamedList.Add(e.OldFullPath)
                _WatchNewRenamedList.Add(e.FullPath)
            End If
            If _WatchNewRenamedList.Count > 0 Then _WatchTimer.Start()
        End SyncLock
    End Sub
#End Region

#Region "Async"
    ''' <summary>
    ''' is needed for all Async-Actions after changing the foldername, thumbsize or something else
    ''' </summary>
    ''' <param name="Info"></param>
    ''' <param name="idx"></param>
    ''' <param name="NewDate"></param>
    Private Sub ThumbnailAppliedSuccess(Info As PictureInfo, idx As Integer, NewDate As Date)
        ' _GUID identifies the current load, so results from an earlier search or folder are
        ' dropped.
        If NewDate <> _GUID Then Exit Sub
        Try
            mv_FileView.Invoke(New FileAction(AddressOf UpdateItem), Info, idx)
        Catch exN As NullReferenceException
        Catch exI As InvalidOperationException
        End Try
        ' mv_FileView.IsDisposed ->InvalidOperationException -> FileView.Invoke
    End Sub
    ''' <summary>
    ''' Same as the success callback: results from another load are dropped and the item is
    ''' refreshed on the UI thread, with any exception swallowed.
    ''' </summary>
    Private Sub ThumbnailAppliedError(Info As PictureInfo, idx As Integer, NewDate As Date)
        If NewDate <> _GUID Then Exit Sub
        Try
            mv_FileView.Invoke(New FileAction(AddressOf UpdateItem), Info, idx)
        Catch exN As NullReferenceException
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Calls ApplyInfo on the UI thread, which can add an item for a file not yet listed.
    ''' </summary>
    Private Sub ThumbnailAppliedNotExist(Info As PictureInfo, idx As Integer, NewDate As Date)
        If NewDate <> _GUID Then Exit Sub
        mv_FileView.Invoke(New FileAction(AddressOf ApplyInfo), Info, idx)
    End Sub
#End Region

#Region "Ready"
    ''' <summary>
    ''' Stores a picture result in the list; idx -1 means the position is unknown and the item is
    ''' found by key or appended, otherwise the slot at idx is replaced.
    ''' </summary>
    Private Sub ApplyInfo(Info As PictureInfo, idx As Integer)
        Try
            If Info Is Nothing Then
                Exit Sub
            End If

            Dim sSound As String = IO.Path.ChangeExtension(Info.FileInfo.FullName, ".mp3")
            ' Attaches the audio file gathered by StartSearch for the same base name, if there is
            ' one.
            Dim iSound As Integer = _oAudioFiles.FindIndex(Function(f) String.Compare(f.FullName, sSound, True) = 0)
            If iSound > -1 Then Info.SoundFile = _oAudioFiles(iSound)

            Select Case idx
                Case -1
                    Dim sh As New KeyComparer(Info.GetHashCode)
                    ' Only the first mv_VirtualListCount entries are searched, so reserved slots
                    ' beyond the visible count are not matched.
                    idx = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf sh.CompareKey)
                    Dim OldSel() As RenraRia.File.FileInfo = {}
                    Dim OldFirstSel As RenraRia.File.FileInfo = Nothing
                    Dim Restore As Boolean = False
                    Dim OldScrollbarOffset As Point = mv_FileView.AutoScrollOffset
                    SyncLock _SyncListViewItems
                        Select Case idx
                            Case -1
                                ' Appending can disturb the selection, so it is saved first and
                                ' restored after the list changes.
                                If mv_FileView.SelectedIndices.Count > 0 Then
                                    SaveSelect(OldSel, OldFirstSel, 0)
                                    Restore = True
                                End If
                                _ListViewItems.Add(CreateListViewItem(Info))
                                Try
                                    mv_FileView.SuspendLayout()
                                    mv_VirtualListCount = _ListViewItems.Count
                                    If mv_VirtualAdd Then
                                        If Now > mv_VirtualRedrawTimePoint Then
                                            mv_FileView.VirtualListSize = mv_VirtualListCount
                                            ShowSelectedPicturePanel()
                                        End If
                                    Else
                                        mv_FileView.VirtualListSize = mv_VirtualListCount
                                    End If
                                Finally
                                    mv_FileView.ResumeLayout()
                                End Try
                            Case Else
                                _ListViewItems(idx) = CreateListViewItem(Info)
                        End Select

                        ' Every append or replace restarts the 100 ms sort delay, so a stream of
                        ' results leads to one sort after they stop.
                        _SortTimer_Delay()

                        If Restore Then
                            RestoreSelect(OldSel, OldFirstSel, -1, False)
                            OldSel = Nothing
                        End If
                    End SyncLock
                    UpdateStatusInfo()
                    Try
                        If Restore Then mv_FileView.AutoScrollOffset = OldScrollbarOffset
                    Catch
                    End Try
                Case Else
                    ' Indices past the end of the list are ignored.
                    If idx <= _ListViewItems.Count - 1 Then _ListViewItems(idx) = CreateListViewItem(Info)
            End Select
        Finally
        End Try
    End Sub
#End Region

#Region "Sort"
    ''' <summary>
    ''' Restarts the delay if a sort is pending, or creates a new timer; since the field is
    ''' WithEvents, the new timer is wired to _SortTimer_Tick.
    ''' </summary>
    Private Sub _SortTimer_Delay()
        If _SortTimer IsNot Nothing Then
            _SortTimer.Stop()
        Else
            _SortTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        End If
        _SortTimer.Start()
    End Sub
    ''' <summary>
    ''' The field is cleared before disposing so a Delay call during Sort creates a fresh timer
    ''' instead of reusing the disposed one.
    ''' </summary>
    Private Sub _SortTimer_Tick(sender As Object, e As EventArgs) Handles _SortTimer.Tick
        Dim ctr As System.Windows.Forms.Timer = _SortTimer
        _SortTimer = Nothing
        ctr.Stop()
        Try
            ctr.Dispose()
        Catch ex As Exception

        End Try
        Sort()
    End Sub
#End Region

End Class
End Namespace
