Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Holds the one search dialog for this view. Ctrl+F reuses it while it is visible and replaces
    ''' it with a new instance once it is gone or hidden.
    ''' </summary>
    Private WithEvents _DlgSearch As dlgFileSearch

    ''' <summary>
    ''' Adds event parameters object to FileFocused event parameters structure.
    ''' </summary>
    Private Sub mv_SetFileFocused(ByVal oPictInfo As PictureInfo)
        ' A Nothing picture leaves the pending focus event and the list focus unchanged.
        If oPictInfo Is Nothing Then Exit Sub
        ' Slot 0 matches FileEventKind.FileFocused. The mv_bEvents flags and the
        ' mv_oEventParamPicInfo parameters share their indexes with that enum.
        If mv_oEventParamPicInfo(0) Is Nothing = False Then
            ' Refocusing the file already queued, compared by full path, returns early, so no
            ' second FileFocused is queued.
            If mv_oEventParamPicInfo(0).FileInfo.FullName = oPictInfo.FileInfo.FullName Then Exit Sub
        End If
        ' The list item is focused only when the list does not already focus this picture's item.
        ' The item is looked up in _ListViewItems by ListViewItem equality, and a miss (-1)
        ' changes nothing.
        If mv_FileView.FocusedItem Is Nothing OrElse mv_FileView.FocusedItem.Tag IsNot oPictInfo Then
            Dim iItemIndex As Integer = _ListViewItems.FindIndex(Function(p) p.Equals(oPictInfo.ListViewItem))
            If iItemIndex > -1 Then
                _ListViewItems.Item(iItemIndex).Focused = True
            End If
        End If
        If mv_Status Is Nothing = False Then
            ' The status text is "selected;total", and the 1-based position of the focused item is
            ' appended when there is one. For example, 3 selected of 120 with the item at index 9
            ' focused gives "3;120)10(".
            mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count
            If mv_FileView.FocusedItem Is Nothing = False Then
                mv_Status.Text = mv_Status.Text & ")" & mv_FileView.FocusedItem.Index + 1 & "("
            End If
        End If
        ' Only the parameter and the flag are set here. FileFocused itself is raised later by
        ' mv_EventMonitor.
        mv_oEventParamPicInfo(0) = oPictInfo
        mv_bEvents(0) = True
    End Sub

    ''' <summary>
    ''' Updates status bar text.
    ''' </summary>
    Private Sub mv_SetItemStatusText()
        If mv_FileView Is Nothing = False Then
            If mv_FileView.IsDisposed = False Then
                If mv_Status Is Nothing = False Then
                    If mv_FileView.FocusedItem Is Nothing = False Then
                        Try
                            ' Same layout as in mv_SetFileFocused. If FocusedItem is Nothing by
                            ' the time it is read, the Catch writes the text without the position.
                            mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count & ")" & mv_FileView.FocusedItem.Index + 1 & "("
                        Catch ex As NullReferenceException
                            mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count
                        End Try
                    Else
                        mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every selection change refreshes the status text and queues FileSelected or FileDeSelected.
    ''' A change on the focused item also queues FileFocused. Each queued event is flushed at once
    ''' unless a key or mouse button is down.
    ''' </summary>
    Private Sub mv_FileView_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles mv_FileView.ItemSelectionChanged
        ' bCheck is always True, so the ElseIf branch runs exactly when the item is selected.
        Dim bCheck As Boolean = True

        If mv_Status Is Nothing = False Then
            If mv_FileView.FocusedItem Is Nothing = False Then
                mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count & ")" & mv_FileView.FocusedItem.Index + 1 & "("
            Else
                mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_FileView.Items.Count
            End If
        End If

        If e.IsSelected = False Then
            'ItemDeSelected event.
            mv_bEvents(3) = True
            mv_oEventParamPicInfo(3) = CType(e.Item.Tag, PictureInfo)
            mv_EventMonitor(False)
        ElseIf e.IsSelected = bCheck Then
            'ItemSelected event.
            mv_bEvents(2) = True
            mv_oEventParamPicInfo(2) = CType(e.Item.Tag, PictureInfo)
            mv_EventMonitor(False)
        End If

        ' While _NoFocusAction is set, selection changes never queue focus events.
        If _NoFocusAction = False Then
            'Item focused.
            If e.Item.Focused = True Then
                ' ClearFocus(False) runs before the new focus is recorded, so it cannot act on the
                ' file being queued.
                ClearFocus(False)
                mv_SetFileFocused(CType(e.Item.Tag, PictureInfo))
                mv_EventMonitor(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the mv_FileView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    ''' <remarks>Calls functions to fire events.</remarks>
    Private Sub mv_FileView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mv_FileView.SelectedIndexChanged
        ' http://www.codeproject.com/KB/listview/OptimizingListView.aspx

        If _NoSelectionAction = False Then
            ' An empty selection queues UnSelect (slot 6). Any other selection queues
            ' FilesSelected (slot 4), which later carries the whole SelectedFiles() result.
            If mv_FileView.SelectedIndices.Count = 0 Then
                'ListView nothing selected.
                mv_bEvents(6) = True
            Else
                mv_bEvents(4) = True
            End If
        End If
        If _NoFocusAction = False Then
            ' The queued focus and the list are reconciled here. A pending focus with no focused
            ' list item calls ClearFocus. No pending focus with a focused item queues that item.
            If mv_bEvents(0) = True Then
                If mv_FileView.FocusedItem Is Nothing Then
                    ClearFocus(False)
                End If
            ElseIf mv_bEvents(0) = False Then
                If mv_FileView.FocusedItem Is Nothing = False Then
                    mv_SetFileFocused(CType(mv_FileView.FocusedItem.Tag, PictureInfo))
                End If
            End If
        End If
        mv_EventMonitor(False)
    End Sub

    ''' <summary>
    ''' A range change in virtual mode only queues FilesSelected. It is raised on the next
    ''' mv_EventMonitor call that is not blocked.
    ''' </summary>
    Private Sub mv_FileView_VirtualItemsSelectionRangeChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewVirtualItemsSelectionRangeChangedEventArgs) Handles mv_FileView.VirtualItemsSelectionRangeChanged
        mv_bEvents(4) = True
    End Sub

    ''' <summary>
    ''' Monitors the events.
    ''' </summary>
    ''' <param name="throttle">If set to <c>true</c> events are fired even while a key or mouse button is down. 
    ''' Default = <c>False</c>.</param>
    Private Sub mv_EventMonitor(Optional ByVal throttle As Boolean = False, Optional ByVal [custom] As String = "")
        ' With throttle False, nothing is raised while mv_lKeyDown or mv_lMouseDown is above zero.
        ' The flags stay set, so the events are raised by a later call after the counters are
        ' reset.
        If throttle = False Then
            If mv_lKeyDown > 0 Then Exit Sub
            If mv_lMouseDown > 0 Then Exit Sub
        End If

        ' Events are raised in a fixed order: defocus, deselect, unselect, focus, single select,
        ' then the full selection. Handlers therefore see removals before additions.
        If mv_bEvents(1) = True Then
            ' Each flag is cleared before its RaiseEvent. A handler that calls back into
            ' mv_EventMonitor then finds the flag already cleared and does not raise the same
            ' event twice.
            mv_bEvents(1) = False
            If mv_oEventParamPicInfo(1) Is Nothing = False Then
                RaiseEvent FileDeFocused(mv_oEventParamPicInfo(1).FileInfo)
            End If
            mv_oEventParamPicInfo(1) = Nothing
        End If

        If mv_bEvents(3) = True Then
            mv_bEvents(3) = False
            If mv_oEventParamPicInfo(3) Is Nothing = False Then
                RaiseEvent FileDeSelected(mv_oEventParamPicInfo(3).FileInfo)
            End If
        End If

        If mv_bEvents(6) = True Then
            mv_bEvents(6) = False
            RaiseEvent UnSelect()
        End If

        If mv_bEvents(0) = True Then
            mv_bEvents(0) = False
            If mv_oEventParamPicInfo(0) Is Nothing = False Then
                RaiseEvent FileFocused(mv_oEventParamPicInfo(0))
            End If
        End If

        If mv_bEvents(2) = True Then
            mv_bEvents(2) = False
            If mv_oEventParamPicInfo(2) Is Nothing = False Then
                RaiseEvent FileSelected(mv_oEventParamPicInfo(2))
            End If
        End If

        ' FilesSelected builds its file list at raise time, so it reflects the selection as it is
        ' now, not as it was when the event was queued.
        If mv_bEvents(4) = True Then
            mv_bEvents(4) = False
            RaiseEvent FilesSelected(SelectedFiles())
        End If
    End Sub

    ''' <summary>
    ''' Resets all pending events.
    ''' </summary>
    Private Sub mv_ResetEvents()
        ' Loops over the upper bound of mv_bEvents and indexes mv_oEventParamPicInfo with the same
        ' value. The parameter array must therefore be at least as long as the flag array.
        For iItem As Integer = 0 To mv_bEvents.GetUpperBound(0)
            mv_bEvents(iItem) = False
            mv_oEventParamPicInfo(iItem) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Resets mv_lKeyDown and mv_lMouseDown. 
    ''' </summary>
    Private Sub mv_ResetKeyMouseDown()
        ' This is the only place shown that lowers the counters. Until it runs, a key counted in
        ' KeyDown keeps mv_EventMonitor from raising events unless throttle is set.
        mv_lKeyDown = 0
        mv_lMouseDown = 0
    End Sub

    Private Sub mv_FileView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mv_FileView.MouseWheel
        ' In virtual add mode, VirtualListSize is brought to mv_VirtualListCount before scrolling.
        ' It is assigned only when the two differ.
        If mv_VirtualAdd = True Then
            If mv_FileView.VirtualListSize <> mv_VirtualListCount Then mv_FileView.VirtualListSize = mv_VirtualListCount
        End If
    End Sub

    Private Sub mv_FileView_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mv_FileView.ClientSizeChanged
        If mv_VirtualAdd = True Then
            If mv_FileView.VirtualListSize <> mv_VirtualListCount Then mv_FileView.VirtualListSize = mv_VirtualListCount
        End If
    End Sub

    ''' <summary>
    ''' Handles the PreviewKeyDown event of the mv_FileView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="PreviewKeyDownEventArgs"/> instance containing the event data.</param>
    Private Sub mv_FileView_PreviewKeyDownEventHandler(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles mv_FileView.PreviewKeyDown
        ' Same VirtualListSize sync as the mouse wheel and resize handlers, here done before a key
        ' is processed.
        If mv_VirtualAdd = True Then
            If mv_FileView.VirtualListSize <> mv_VirtualListCount Then mv_FileView.VirtualListSize = mv_VirtualListCount
        End If
    End Sub

    ''' <summary>
    ''' Timer that restores the folder change handling after a refresh.
    ''' </summary>
    Private WithEvents _F5Timer As Timer

    ''' <summary>
    ''' Handles the Tick event of the _F5Timer control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub _F5Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _F5Timer.Tick
        ' The timer is single-use. It is stopped, disposed and cleared before InitializeProc is
        ' attached to ChangeFolder again, so the handler is added once per F5.
        _F5Timer.Stop()
        _F5Timer.Dispose()
        _F5Timer = Nothing
        AddHandler mv_DirView.ChangeFolder, AddressOf InitializeProc
        If mv_FileView.Focused = False Then mv_FileView.Select()
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the mv_FileView control.
    ''' Supresses the mv_FileView.KeyUp event on mv_DirView control if F5 pressed. 
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="KeyEventArgs"/> instance containing the event data.</param>
    Private Sub mv_FileView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles mv_FileView.KeyDown

        Select Case e.KeyData
            Case Keys.F2
                'F2 key, rename file(s).
                FilesRename(False)
                e.Handled = True

            ' F5 detaches the folder-change handler during the refresh and reattaches it 50 ms
            ' later through _F5Timer. The timer is created only when mv_DirView exists, which the
            ' Tick handler relies on. F5 does not set e.Handled.
            Case Keys.F5
                If mv_DirView Is Nothing = False Then
                    RemoveHandler mv_DirView.ChangeFolder, AddressOf InitializeProc
                    _F5Timer = New Timer With {.Interval = 50}
                End If

                If mv_DirView Is Nothing = False Then mv_DirView.SuppressNextKeyUp()

                Try
                    ' Get the first item in the ListView.
                    Dim lvi As ListViewItem = Nothing
                    If mv_FileView.Items.Count > 0 Then
                        ' Captures the item under the point 10 pixels right of the left edge and
                        ' 10 pixels below one image height. After the refresh, EnsureVisible
                        ' brings it back into view.
                        lvi = mv_FileView.GetItemAt(10, mv_FileView.Items(0).ImageList.ImageSize.Height + 10)
                    End If

                    'Refresh Thumbnails.
                    RefreshThumbnails(True)

                    If lvi Is Nothing = False Then
                        lvi.EnsureVisible()
                    End If
                Catch
                    'Exception has occurred.
                End Try

                ' The empty Catch above means an exception from the refresh still reaches this
                ' Start. Without it, InitializeProc would stay detached.
                If _F5Timer Is Nothing = False Then _F5Timer.Start()

            Case Keys.Control Or Keys.C, Keys.Control Or Keys.Insert
                FilesCopy()
                e.Handled = True

            Case Keys.Control Or Keys.V, Keys.Shift Or Keys.Insert
                FilesInsert()
                e.Handled = True

            Case Keys.Delete
                FilesDelete()
                e.Handled = True

            Case Keys.Alt Or Keys.Home
                'Focus first selected file.
                Dim oSelected As ListView.SelectedIndexCollection = mv_FileView.SelectedIndices
                ' Focus moves to the item at the first entry of SelectedIndices, looked up by name
                ' through _ListViewItems. The previously focused item's rectangle is then
                ' invalidated and painted at once, so its focus mark is redrawn.
                If oSelected.Count > 0 Then
                    Dim oLast As ListViewItem = mv_FileView.FocusedItem
                    Dim oFirstIndex As Integer = -1
                    If oLast Is Nothing = False Then oFirstIndex = oLast.Index

                    SetFileFocus(_ListViewItems(oSelected(0)).Name, True, False)

                    If oFirstIndex > -1 Then
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(oFirstIndex))
                        mv_FileView.Update()
                    End If
                End If
                oSelected = Nothing
                e.Handled = True

            Case Keys.Alt Or Keys.End
                'Focus last selected file.
                Dim oSelected As ListView.SelectedIndexCollection = mv_FileView.SelectedIndices
                ' Same as Alt+Home, using the last entry of SelectedIndices.
                If oSelected.Count > 0 Then
                    Dim oLast As ListViewItem = mv_FileView.FocusedItem
                    Dim oLastIndex As Integer = -1
                    If oLast Is Nothing = False Then oLastIndex = oLast.Index

                    SetFileFocus(_ListViewItems(oSelected(oSelected.Count - 1)).Name, True, False)

                    If oLastIndex > -1 Then
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(oLastIndex))
                        mv_FileView.Update()
                    End If
                End If
                oSelected = Nothing
                e.Handled = True

            ' The rename menu item is found by the resource name, and element 0 of the returned
            ' array is clicked. A menu item with that name must exist. e.Handled is not set.
            Case Keys.Alt Or Keys.Enter
                'Rename file.
                CType(mv_ContextMenu.Items.Find(My.GlobalResources.GlobalResources.Rename, False)(0), ToolStripMenuItem).PerformClick()

            Case Keys.Control Or Keys.F
                'Show file search form.
                If _DlgSearch Is Nothing OrElse _DlgSearch.Visible = False Then
                    ' The dialog uses the status line's renderer when a status line exists, and
                    ' Nothing otherwise.
                    Dim s As StatusStrip = AppFunctions.StatusLine()
                    If s Is Nothing = False Then
                        _DlgSearch = New dlgFileSearch(AppFunctions.StatusLine().Renderer)
                    Else
                        _DlgSearch = New dlgFileSearch(Nothing)
                    End If
                    _DlgSearch.Location = mv_FileView.PointToScreen(mv_FileView.Location)
                    _DlgSearch.Show()
                End If

            Case Keys.Control Or Keys.G
                'Shows go to file dialog.
                Dim iIndex As Integer = 1
                Dim oLast As ListViewItem = mv_FileView.FocusedItem
                If oLast Is Nothing = False Then iIndex = oLast.Index + 1
                Dim oMousePoint As New Point(0, 0)
                Dim sAns As String = InputBox(_Resources(106), _Resources(107), iIndex.ToString, mv_FileView.PointToScreen(oMousePoint).X, mv_FileView.PointToScreen(oMousePoint).Y)
                ' Input that does not parse, or lies outside 1 to the item count, leaves the
                ' selection unchanged. Entering 5 selects and focuses index 4 only.
                If Integer.TryParse(sAns, iIndex) = True Then
                    If iIndex > 0 AndAlso iIndex <= _ListViewItems.Count Then
                        ' ResumeLayout sits in Finally, so layout is resumed even if selecting or
                        ' focusing throws.
                        mv_FileView.SuspendLayout()
                        Try
                            mv_FileView.SelectedIndices.Clear()
                            mv_FileView.SelectedIndices.Add(iIndex - 1)
                            _ListViewItems(iIndex - 1).Selected = True
                            SetFileFocus(_ListViewItems(iIndex - 1).Name, True, False)
                        Finally
                            mv_FileView.ResumeLayout()
                        End Try
                    End If
                End If
                e.Handled = True

            Case Else
                ' Only keys not handled above set mv_lKeyDown. This holds back queued events until
                ' mv_ResetKeyMouseDown runs.
                mv_lKeyDown = 1
        End Select
    End Sub

End Class
End Namespace
