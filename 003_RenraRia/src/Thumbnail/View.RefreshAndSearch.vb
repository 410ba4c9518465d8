Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.DragAndDrop
Imports RenraRia.File
Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, Initable, ILocalizationResource
#Region " PROPERTIES "
#End Region
    ''' <summary>
    ''' Rebuilds the list from scratch. When KeepSelection is True, the rebuild is wrapped in
    ''' SaveSelect and RestoreSelect so that selection and focus survive it. Files no longer listed
    ''' afterwards drop out of the selection, and focus falls back to the old index clamped to the
    ''' new count.
    ''' </summary>
    Public Sub RefreshThumbnails(Optional ByVal KeepSelection As Boolean = True)
        Dim p_Select() As FileInfo = {}
        Dim p_FocusedItem As FileInfo = Nothing
        Dim p_FocusedIndex As Integer

        ' SaveSelect runs on the UI thread through Invoke and hands its results back in the three
        ' locals. It must run before any item is removed, or there is nothing left to save.
        If (KeepSelection = True) Then Call SaveSelect(p_Select, p_FocusedItem, p_FocusedIndex)
        ' Directory mode cannot be served without a directory view, so the view is forced to
        ' PictureList. ModeChanged is raised even when the mode already was PictureList.
        If (mv_DirView Is Nothing) Then
            If (mv_Mode <> View.ViewMode.PictureList) Then Mode = View.ViewMode.PictureList
            RaiseEvent ModeChanged(View.ViewMode.PictureList)
        End If
        Select Case (mv_Mode)
            Case Is = View.ViewMode.DirectoryList
                ' In directory mode the items are dropped and read again from the directory view's
                ' path, filtered by mv_SearchPattern. Nothing is read back until the view has been
                ' shown.
                RemoveAllFileItems(False)
                If (mv_Shown = True) AndAlso (mv_DirView Is Nothing = False) Then Call ReadVirtualDir(mv_DirView.Path, mv_SearchPattern, _GUID, mv_DirView.CurrentNode)
            Case Is = View.ViewMode.PictureList
                Dim p_Files As New List(Of FileInfo)
                Dim p_Item As ListViewItem
                Dim p_Info As PictureInfo
                ' The current items become the input for the reload. A picture list therefore
                ' keeps exactly the files it had, minus those deleted from disk in the meantime.
                For Each p_Item In _ListViewItems
                    If (p_Item Is Nothing = False) Then
                        p_Info = p_Item.Tag
                        If (p_Info.FileInfo.Exists = True) Then p_Files.Add(p_Info.FileInfo)
                        p_Info = Nothing
                    End If
                Next
                ' The virtual size and count go to zero before the list is cleared. This keeps the
                ' virtual view from asking for indices that no longer exist between Clear and
                ' LoadFiles.
                mv_FileView.VirtualListSize = 0
                mv_VirtualListCount = 0
                ' Every change to _ListViewItems in this file is made under _SyncListViewItems.
                SyncLock (_SyncListViewItems)
                    _ListViewItems.Clear()
                End SyncLock
                ' The items are rebuilt from the surviving files with the same search pattern and
                ' GUID.
                Call LoadFiles(p_Files.ToArray, mv_SearchPattern, _GUID, True)
                p_Files.Clear()
        End Select
        If (KeepSelection = True) Then Call RestoreSelect(p_Select, p_FocusedItem, p_FocusedIndex, True)
        p_Select = Nothing
    End Sub
    ''' <summary>
    ''' Splits one string into paths, drops empty entries and passes them to the String() overload.
    ''' </summary>
    Public Sub _RefreshThumbnails(ByVal Files As String)
        Me.RefreshThumbnails(Files.Split({""}, StringSplitOptions.RemoveEmptyEntries))
    End Sub
    ''' <summary>
    ''' Only the thumbnail manager is told to reload each path, and the list view is not touched.
    ''' That is why the rotate and flip workers call the FileInfo overload from their own thread. An
    ''' empty array runs no iteration.
    ''' </summary>
    Public Sub ThreadSaveRefreshThumbnails(Files() As String)
        For p_Index As Integer = 0 To Files.GetUpperBound(0)
            Dim p_Path As String = Files(p_Index)
            ' Empty paths are skipped.
            If (String.IsNullOrEmpty(p_Path.ToString()) = False) Then mv_ThumbManager.Update(p_Path.ToString(), _GUID)
            p_Path = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Works like the String() overload, keyed by the full path of each PictureInfo's file.
    ''' </summary>
    Public Sub ThreadSaveRefreshThumbnails(ByVal Files() As PictureInfo)
        For p_Index As Integer = 0 To Files.GetUpperBound(0)
            Dim p_File As FileInfo = Files(p_Index).FileInfo
            If (String.IsNullOrEmpty(p_File.FullName) = False) Then mv_ThumbManager.Update(p_File.FullName, _GUID)
            p_File = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Works like the String() overload, keyed by each file's full path.
    ''' </summary>
    Public Sub ThreadSaveRefreshThumbnails(ByVal Files() As FileInfo)
        For p_Index As Integer = 0 To Files.GetUpperBound(0)
            Dim p_File As FileInfo = Files(p_Index)
            If (String.IsNullOrEmpty(p_File.FullName) = False) Then mv_ThumbManager.Update(p_File.FullName, _GUID)
            p_File = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Reconciles the given paths with the list. A path that still exists gets its thumbnail
    ''' reloaded, and a path gone from disk loses its item. Example: a.jpg exists and b.jpg, shown
    ''' at index 3, was deleted; a.jpg is updated, item 3 is removed, and the items after it move
    ''' down one. Nothing or an empty array does nothing.
    ''' </summary>
    Public Sub RefreshThumbnails(ByVal Files() As String)
        If (Files Is Nothing = False) AndAlso (Files.Length <> 0) Then
            Try
                ' Layout stays suspended during the removals. The Finally resumes it on every
                ' path, including the early Exit Sub and swallowed exceptions.
                mv_FileView.SuspendLayout()
                Select Case (mv_Mode)
                    Case Is = Thumbnail.View.ViewMode.DirectoryList
                        If (mv_DirView Is Nothing = False) Then
                            ' In directory mode the files are handled only while the directory
                            ' view's volume reports IsReady. For any other answer no item changes,
                            ' but the view is still repainted.
                            Select Case (mv_ThumbManager.StartPictureInfoFromVolume(mv_DirView.Path))
                                Case Is = Manager.DriveMsg.IsReady
                                    Dim p_Comparer As KeyComparer = New KeyComparer("")
                                    For p_Index As Integer = 0 To Files.GetUpperBound(0)
                                        p_Comparer.Key = Files(p_Index)
                                        ' Each lookup searches only the first mv_VirtualListCount
                                        ' items. It is repeated for every path, so earlier
                                        ' removals that shift indices do not misplace later ones.
                                        Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                        If (IO.File.Exists(Files(p_Index)) = True) Then
                                            mv_ThumbManager.Update(Files(p_Index), _GUID)
                                        Else
                                            If (p_Item >= 0) Then
                                                SyncLock (_SyncListViewItems)
                                                    _ListViewItems.RemoveAt(p_Item)
                                                End SyncLock
                                            End If
                                        End If
                                    Next
                            End Select
                        Else
                            ' Without a directory view the method returns before the repaint.
                            Exit Sub
                        End If
                    Case Is = View.ViewMode.PictureList
                        ' In picture-list mode the lookup is made only for files that are missing.
                        Dim p_Comparer As KeyComparer = New KeyComparer("")
                        For p_Index As Integer = 0 To Files.GetUpperBound(0)
                            If (IO.File.Exists(Files(p_Index)) = True) Then
                                mv_ThumbManager.Update(Files(p_Index), _GUID)
                            Else
                                p_Comparer.Key = Files(p_Index)
                                Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                If (p_Item >= 0) Then
                                    SyncLock (_SyncListViewItems)
                                        _ListViewItems.RemoveAt(p_Item)
                                    End SyncLock
                                End If
                            End If
                        Next
                End Select
                ' The whole client area is invalidated, and Update paints it at once, so removed
                ' items disappear before the method returns.
                mv_FileView.Invalidate(mv_FileView.ClientRectangle)
                mv_FileView.Update()
            Catch ex As Exception
            Finally
                mv_FileView.ResumeLayout()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same reconciliation as the String() overload, keyed by each PictureInfo's file. Existence
    ''' comes from FileInfo.Exists, and the manager receives the FileInfo itself rather than its
    ''' path.
    ''' </summary>
    Public Sub RefreshThumbnails(ByVal Files() As PictureInfo)
        If (Files Is Nothing = False) AndAlso (Files.Length <> 0) Then
            Try
                mv_FileView.SuspendLayout()
                Select Case (mv_Mode)
                    Case Is = Thumbnail.View.ViewMode.DirectoryList
                        If (mv_DirView Is Nothing = False) Then
                            Select Case (mv_ThumbManager.StartPictureInfoFromVolume(mv_DirView.Path))
                                Case Is = Manager.DriveMsg.IsReady
                                    Dim p_Comparer As KeyComparer = New KeyComparer("")
                                    For p_Index As Integer = 0 To Files.GetUpperBound(0)
                                        Dim p_File As FileInfo = Files(p_Index).FileInfo
                                        p_Comparer.Key = p_File.FullName
                                        Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                        If (p_File.Exists = True) Then
                                            mv_ThumbManager.Update(Files(p_Index).FileInfo, _GUID)
                                        Else
                                            If (p_Item >= 0) Then
                                                SyncLock (_SyncListViewItems)
                                                    _ListViewItems.RemoveAt(p_Item)
                                                End SyncLock
                                            End If
                                        End If
                                        p_File = Nothing
                                    Next
                            End Select
                        Else
                            Exit Sub
                        End If
                    Case Is = View.ViewMode.PictureList
                        Dim p_Comparer As KeyComparer = New KeyComparer("")
                        For p_Index As Integer = 0 To Files.GetUpperBound(0)
                            Dim p_File As FileInfo = Files(p_Index).FileInfo
                            If (p_File.Exists = True) Then
                                mv_ThumbManager.Update(Files(p_Index).FileInfo, _GUID)
                            Else
                                p_Comparer.Key = p_File.FullName
                                Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                If (p_Item >= 0) Then
                                    SyncLock (_SyncListViewItems)
                                        _ListViewItems.RemoveAt(p_Item)
                                    End SyncLock
                                End If
                            End If
                            p_File = Nothing
                        Next
                End Select
                mv_FileView.Invalidate(mv_FileView.ClientRectangle)
                mv_FileView.Update()
            Catch ex As Exception
            Finally
                mv_FileView.ResumeLayout()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same reconciliation as the String() overload, taking existence and the lookup key from each
    ''' FileInfo directly.
    ''' </summary>
    Public Sub RefreshThumbnails(ByVal Files() As FileInfo)
        If (Files Is Nothing = False) AndAlso (Files.Length <> 0) Then
            Try
                mv_FileView.SuspendLayout()
                Select Case (mv_Mode)
                    Case Is = Thumbnail.View.ViewMode.DirectoryList
                        If (mv_DirView Is Nothing = False) Then
                            Select Case (mv_ThumbManager.StartPictureInfoFromVolume(mv_DirView.Path))
                                Case Is = Manager.DriveMsg.IsReady
                                    Dim p_Comparer As KeyComparer = New KeyComparer("")
                                    For p_Index As Integer = 0 To Files.GetUpperBound(0)
                                        Dim p_File As FileInfo = Files(p_Index)
                                        p_Comparer.Key = p_File.FullName
                                        Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                        If (p_File.Exists = True) Then
                                            mv_ThumbManager.Update(Files(p_Index), _GUID)
                                        Else
                                            If (p_Item >= 0) Then
                                                SyncLock (_SyncListViewItems)
                                                    _ListViewItems.RemoveAt(p_Item)
                                                End SyncLock
                                            End If
                                        End If
                                        p_File = Nothing
                                    Next
                            End Select
                        Else
                            Exit Sub
                        End If
                    Case Is = View.ViewMode.PictureList
                        Dim p_Comparer As KeyComparer = New KeyComparer("")
                        For p_Index As Integer = 0 To Files.GetUpperBound(0)
                            Dim p_File As FileInfo = Files(p_Index)
                            If (p_File.Exists = True) Then
                                mv_ThumbManager.Update(Files(p_Index), _GUID)
                            Else
                                p_Comparer.Key = p_File.FullName
                                Dim p_Item As Integer = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf p_Comparer.CompareKey)
                                If (p_Item >= 0) Then
                                    SyncLock (_SyncListViewItems)
                                        _ListViewItems.RemoveAt(p_Item)
                                    End SyncLock
                                End If
                            End If
                            p_File = Nothing
                        Next
                End Select
                mv_FileView.Invalidate(mv_FileView.ClientRectangle)
                mv_FileView.Update()
            Catch ex As Exception
            Finally
                mv_FileView.ResumeLayout()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Invoke runs ViewUpdate on the UI thread and blocks the caller until the full repaint is
    ''' done, so worker threads can call it.
    ''' </summary>
    Public Sub ThreadSaveViewUpdate()
        mv_FileView.Invoke(New SubWithNoParam(AddressOf ViewUpdate))
    End Sub
    Private Sub ViewUpdate()
        mv_FileView.Invalidate()
        mv_FileView.Update()
    End Sub
    Public Sub DropHandlerAdd(ByVal Handler As DragAndDropInterface)
        _DropHandler.Add(Handler)
    End Sub
    Public Sub MenuHandlerAdd(ByVal Item As ToolStripMenuItem)
        _MenuHandler.Add(Item)
    End Sub
    ''' <summary>
    ''' Only the top-level items of the strip are added; items inside submenus are not.
    ''' </summary>
    Public Sub MenuHandlerAdd(ByVal Menu As ContextMenuStrip)
        For Each p_Item As ToolStripItem In Menu.Items
            _MenuHandler.Add(p_Item)
        Next
    End Sub
    ''' <summary>
    ''' As with the context menu, only top-level items are added.
    ''' </summary>
    Public Sub MenuHandlerAdd(ByVal Menu As MenuStrip)
        For Each p_Item As ToolStripItem In Menu.Items
            _MenuHandler.Add(p_Item)
        Next
    End Sub
    ''' <summary>
    ''' The dialog is disposed when it reports closing. The field is then cleared so that no
    ''' reference to the disposed dialog remains.
    ''' </summary>
    Private Sub SearchDialogClose() Handles _DlgSearch.CloseDialog
        _DlgSearch.Dispose()
        _DlgSearch = Nothing
    End Sub
    ''' <summary>
    ''' Suche während der Eingabe: die fokussierte Datei bleibt, solange ihr Name den Text enthält, sonst die nächste passende
    ''' </summary>
    Private Sub SearchDialogSearchText(ByVal SearchText As String) Handles _DlgSearch.SearchText
        ' Empty text changes nothing, not even the status text.
        If String.IsNullOrEmpty(SearchText) Then Exit Sub
        Dim p_Item As ListViewItem = mv_FileView.FocusedItem
        ' The index check keeps a focused index beyond _ListViewItems from being read; such a
        ' focus counts as no match.
        If p_Item IsNot Nothing AndAlso p_Item.Index < _ListViewItems.Count AndAlso
           _ListViewItems(p_Item.Index).Name.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) > -1 Then Exit Sub
        ' Otherwise the search moves forward from the focused item and wraps around.
        SearchDialogSearch(SearchText, True)
    End Sub

    ''' <summary>
    ''' Searches the names case-insensitively for SearchText, starting next to the focused item and
    ''' wrapping around the list once. Example with 10 items, focus on 7 and the only match at 2:
    ''' forward checks 8 to 9, then wraps, checks 0 to 7 and focuses 2; backward checks 6 down to 0
    ''' and finds 2 at once.
    ''' </summary>
    Private Sub SearchDialogSearch(ByVal SearchText As String, ByVal Forward As Boolean) Handles _DlgSearch.Search
        If (String.IsNullOrEmpty(SearchText) = False) Then
            Dim p_Item As ListViewItem = mv_FileView.FocusedItem
            Dim p_Selected As Integer = 0
            ' With no focused item the search starts from 0. Forward then checks item 0 last, and
            ' backward goes straight to the wrap loop from the last item.
            If (p_Item Is Nothing = False) Then p_Selected = p_Item.Index
            If (Forward = False) Then
                ' Backward search first checks the items before the focus, nearest first.
                For p_IndexA As Integer = p_Selected - 1 To 0 Step -1
                    If (_ListViewItems(p_IndexA).Name.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) > -1) Then
                        If (p_Selected = p_IndexA) Then
                            If (_DlgSearch.StatusText.Text.Length > 0) Then _DlgSearch.StatusText.Text = ""
                            _DlgSearch.StatusStrip.Refresh()
                            Exit Sub
                        End If
                        ' Focus moves by name through SetFileFocus, and the dialog is moved out of
                        ' the way. The previously focused item is repainted so that its focus mark
                        ' goes away.
                        Call SetFileFocus(_ListViewItems(p_IndexA).Name, True, True)
                        Call OnScreen(p_IndexA)
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(p_Selected))
                        mv_FileView.Update()
                        _DlgSearch.StatusText.Text = ""
                        _DlgSearch.StatusStrip.Refresh()
                        Exit Sub
                    End If
                Next
                ' The backward wrap runs from the last item down to the focus itself. If the
                ' focused item is the only match, it stays focused and the status is cleared.
                For p_IndexB As Integer = _ListViewItems.Count - 1 To p_Selected Step -1
                    If (_ListViewItems(p_IndexB).Name.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) > -1) Then
                        If (p_Selected = p_IndexB) Then
                            If (_DlgSearch.StatusText.Text.Length > 0) Then _DlgSearch.StatusText.Text = ""
                            _DlgSearch.StatusStrip.Refresh()
                            Exit Sub
                        End If
                        Call SetFileFocus(_ListViewItems(p_IndexB).Name, True, True)
                        Call OnScreen(p_IndexB)
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(p_Selected))
                        mv_FileView.Update()
                        _DlgSearch.StatusText.Text = ""
                        _DlgSearch.StatusStrip.Refresh()
                        Exit Sub
                    End If
                Next
            ElseIf (Forward = True) Then
                ' Forward search first checks the items after the focus, nearest first.
                For p_IndexA As Integer = p_Selected + 1 To _ListViewItems.Count - 1
                    If (_ListViewItems(p_IndexA).Name.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) > -1) Then
                        If (p_Selected = p_IndexA) Then
                            If (_DlgSearch.StatusText.Text.Length > 0) Then _DlgSearch.StatusText.Text = ""
                            _DlgSearch.StatusStrip.Refresh()
                            Exit Sub
                        End If
                        Call SetFileFocus(_ListViewItems(p_IndexA).Name, True, True)
                        Call OnScreen(p_IndexA)
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(p_Selected))
                        mv_FileView.Update()
                        _DlgSearch.StatusText.Text = ""
                        _DlgSearch.StatusStrip.Refresh()
                        Exit Sub
                    End If
                Next
                ' The forward wrap runs from 0 up to the focus itself, so the focused item is
                ' checked last.
                For p_IndexB As Integer = 0 To p_Selected
                    If (_ListViewItems(p_IndexB).Name.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) > -1) Then
                        If (p_Selected = p_IndexB) Then
                            If (_DlgSearch.StatusText.Text.Length > 0) Then _DlgSearch.StatusText.Text = ""
                            _DlgSearch.StatusStrip.Refresh()
                            Exit Sub
                        End If
                        Call SetFileFocus(_ListViewItems(p_IndexB).Name, True, True)
                        Call OnScreen(p_IndexB)
                        mv_FileView.Invalidate(mv_FileView.GetItemRect(p_Selected))
                        mv_FileView.Update()
                        _DlgSearch.StatusText.Text = ""
                        _DlgSearch.StatusStrip.Refresh()
                        Exit Sub
                    End If
                Next
            End If
            ' This is reached only when no item matches, and the status shows resource 145.
            ' StatusStrip.Refresh paints the status at once instead of waiting for the next paint
            ' cycle.
            _DlgSearch.StatusText.Text = _Resources(145)
            _DlgSearch.StatusStrip.Refresh()
        Else
            ' Empty search text clears any status left from an earlier search.
            Dim p_Value As String = _DlgSearch.StatusText.Text
            If (p_Value.Length > 0) Then _DlgSearch.StatusText.Text = ""
            _DlgSearch.StatusStrip.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Moves the search dialog when it covers the item at Index, so the found item stays visible. A
    ''' dialog that does not overlap the item stays where it is.
    ''' </summary>
    Private Sub OnScreen(ByVal Index As Integer)
        Dim p_Rectangle As Rectangle = mv_FileView.RectangleToScreen(mv_FileView.GetItemRect(Index))
        ' Both rectangles are compared in screen coordinates, because the dialog is a separate
        ' window from the list view.
        If (p_Rectangle.IntersectsWith(_DlgSearch.RectangleToScreen(_DlgSearch.DisplayRectangle)) = True) Then
            _DlgSearch.Top = p_Rectangle.Top
            Dim p_X1, p_X2 As Integer
            ' The dialog moves to the item's top, beside its right edge, but no further right than
            ' the view's right edge. Example: an item with left 400 and width 120 in a view ending
            ' at 900 gives Left 520; an item ending at 950 gives Left 900.
            p_X1 = p_Rectangle.Left + p_Rectangle.Width
            Dim p_ViewRectangle As Rectangle = mv_FileView.RectangleToScreen(mv_FileView.DisplayRectangle)
            p_X2 = p_ViewRectangle.Left + p_ViewRectangle.Width
            If (p_X1 < p_X2) Then
                _DlgSearch.Left = p_X1
            Else
                _DlgSearch.Left = p_X2
            End If
        End If
    End Sub
End Class
End Namespace
