Imports IxteRio.IPTC.Resources
Imports IxteRio.Translation.Resources
Imports IxteRio.Region
Imports System.Data.SqlTypes
Imports org.zlibdotnet
Imports RenraRia.Initialization
Imports RenraRia.Localization

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, Initable, ILocalizationResource

    ' Thumbnail manager for the FileView

    Public Property ColumnHeader As String()
        Get
            ' Each visible column is turned into a text key that begins with its display index, so
            ' sorting the list puts the headers in the order they are shown on screen, not the
            ' order they sit in the Columns collection.
            Dim headers As New List(Of String)
            Dim index As Integer
            With mv_FileView.Columns
                For Each column As System.Windows.Forms.ColumnHeader In mv_FileView.Columns
                    If column.Name <> "" AndAlso column.Name.Length > 0 Then
                        headers.Add(column.DisplayIndex & "" & column.Width.ToString() & "" & column.Name)
                    End If
                Next
            End With
            ' The sort compares the keys as plain text, and the split below then drops the leading
            ' sort part so that only the rest of each entry is returned.
            headers.Sort()
            For index = 0 To headers.Count - 1
                headers(index) = headers(index).Split("".ToCharArray(), 2)(1)
            Next
            Return headers.ToArray()
        End Get
        Set(ByVal value As String())
            ' An empty array leaves both the column list and the ListView unchanged.
            If value.Length = 0 Then Return
            Dim found As Boolean
            Dim index As Integer
            Dim parts As String()
            With mv_FileView
                ' The column list is rebuilt from scratch on every assignment, so old headers
                ' never mix with new ones.
                mv_aColumn.Clear()
                found = False
                For index = 0 To value.GetUpperBound(0)
                    Try
                        ' Each entry is read as width and name separated by a dot, for example
                        ' "120.Size" gives width 120. An entry with no dot or a width that is not
                        ' a number throws inside the Try and is skipped.
                        parts = value(index).Split("."c)
                        If parts(1) = "" Then
                            mv_aColumn.Add(CreateColumnHeader(parts(1), CInt(parts(0))))
                            found = True
                            ' Only the first matching entry is taken, so this header always ends
                            ' up first in the list even if it appears later in the array.
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try
                Next
                ' If no entry supplied that header, it is still added with a width of 170, so the
                ' list always starts with it.
                If Not found Then
                    mv_aColumn.Add(CreateColumnHeader("", 170))
                End If
                ' The second pass adds the remaining headers in array order, behind the one placed
                ' first.
                For index = 0 To value.GetUpperBound(0)
                    Try
                        parts = value(index).Split("."c)
                        If parts(1) <> "" AndAlso parts(1) <> "" Then
                            mv_aColumn.Add(CreateColumnHeader(parts(1), CInt(parts(0))))
                        End If
                    Catch ex As Exception
                    End Try
                Next
                ' Before the view has been shown, only the column list is updated and the ListView
                ' columns stay as they are.
                If Not mv_Shown Then Return
                Try
                    ' Layout is suspended while the columns are replaced. ResumeLayout sits in
                    ' Finally so it still runs if Clear, AddRange or Refresh throws.
                    .SuspendLayout()
                    .Columns.Clear()
                    .Columns.AddRange(mv_aColumn.ToArray())
                    Refresh()
                Catch ex As Exception
                Finally
                    .ResumeLayout()
                End Try
            End With
        End Set
    End Property

    Public Property Mode As ViewMode
        Get
            Return mv_Mode
        End Get
        Set(ByVal value As ViewMode)
            ' Values other than the two handled cases leave the mode unchanged and raise no event.
            Select Case value
                Case ViewMode.PictureList
                    mv_Mode = ViewMode.PictureList
                    If mv_DirView IsNot Nothing Then
                        mv_DirView.StatusSet(_Resources(110), Color.Blue)
                        mv_DirView.RefreshOnNextMouseClick()
                    End If
                    ' In picture-list mode the active sort name is kept in _SortNameSave and the
                    ' sort routine is removed. Switching back to directory mode restores it
                    ' through SortName.
                    If Not String.IsNullOrEmpty(mv_SortName) Then
                        _SortNameSave = mv_SortName
                        DeInstallSortRoutine()
                        mv_SortName = Nothing
                        mv_FileView.Invalidate(mv_FileView.ClientRectangle)
                        mv_FileView.Refresh()
                    End If
                    RaiseEvent ModeChanged(ViewMode.PictureList)
                Case ViewMode.DirectoryList
                    mv_Mode = ViewMode.DirectoryList
                    If mv_DirView IsNot Nothing Then
                        mv_DirView.RefreshView()
                    End If
                    ' The saved sort is restored only when no sort is active, so a sort chosen
                    ' while in picture-list mode is not overwritten.
                    If String.IsNullOrEmpty(mv_SortName) Then
                        If Not String.IsNullOrEmpty(_SortNameSave) Then
                            SortName = _SortNameSave
                            _SortNameSave = Nothing
                            mv_FileView.Invalidate(mv_FileView.ClientRectangle)
                            mv_FileView.Refresh()
                        End If
                    End If
                    RaiseEvent ModeChanged(ViewMode.DirectoryList)
            End Select
        End Set
    End Property

    Public Property ThumbnailSize As Integer
        Get
            Return mv_FileView.SmallImageList.ImageSize.Width
        End Get
        Set(ByVal value As Integer)
            ' Sizes outside 16 to 166 are ignored without an error.
            If value < 16 OrElse value > 166 Then Return
            Dim oldSize As Integer
            oldSize = mv_FileView.SmallImageList.ImageSize.Width
            ' The image list is square, so width and height are both set to the new value.
            mv_FileView.SmallImageList.ImageSize = New Size(value, value)
            Select Case mv_FileView.View
                Case System.Windows.Forms.View.SmallIcon
                    Try
                        Dim column As System.Windows.Forms.ColumnHeader = mv_FileView.Columns("")
                        If column IsNot Nothing Then
                            ' The column grows or shrinks by the change in image size. For
                            ' example, a 200-pixel column with the size going from 64 to 96
                            ' becomes 232 pixels wide.
                            column.Width = column.Width - oldSize + value
                        End If
                        ' The first column is sized to the image plus the measured width of a text
                        ' sample in the list font.
                        mv_FileView.Columns(0).Width = value + CInt(mv_FileView.CreateGraphics().MeasureString("", mv_FileView.Font).Width)
                    Catch ex As NullReferenceException
                    End Try
                    If mv_Shown Then
                        mv_FileView.Refresh()
                    End If
                Case System.Windows.Forms.View.Details
                    Try
                        Dim column As System.Windows.Forms.ColumnHeader = mv_FileView.Columns("")
                        If column IsNot Nothing Then
                            column.Width = column.Width - oldSize + value
                        End If
                    Catch ex As NullReferenceException
                    End Try
            End Select
        End Set
    End Property

    Public Property DeleteToRecycleBin As Boolean
        Get
            Return _bEraseToRecycleBin
        End Get
        Set(ByVal value As Boolean)
            _bEraseToRecycleBin = value
        End Set
    End Property

    Public ReadOnly Property ThumbnailManager As Manager
        Get
            Return mv_ThumbManager
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return mv_FileView.Name
        End Get
    End Property

    ''' <summary>
    ''' The focus moves one item down or up. With no focused item it goes to the first item, and at
    ''' either end of the list nothing changes.
    ''' </summary>
    Public Sub ChangeFocus(ByVal direction As FocusChange)
        Dim newIndex, oldIndex As Integer
        Dim item As ListViewItem
        Dim index As Integer
        With mv_FileView
            item = .FocusedItem
            Select Case direction
                Case FocusChange.Dn
                    ' When nothing is focused, oldIndex keeps its default of 0, so item 0 is the
                    ' one repainted as the "old" item below.
                    If item Is Nothing Then
                        If .Items.Count <= 0 Then Exit Sub
                        newIndex = 0
                    Else
                        oldIndex = item.Index
                        newIndex = item.Index + 1
                        If newIndex >= .Items.Count Then Return
                    End If
                Case FocusChange.Up
                    If item Is Nothing Then
                        If .Items.Count <= 0 Then Exit Sub
                        newIndex = 0
                    Else
                        oldIndex = item.Index
                        newIndex = item.Index - 1
                        If newIndex < 0 Then Return
                    End If
            End Select
            ' ClearFocus runs before the selection changes. The selection then becomes exactly the
            ' new item.
            .SuspendLayout()
            ClearFocus(True)
            Try
                ' Both flags are set around the programmatic selection change and reset in
                ' Finally, so they are cleared even if the change throws.
                _NoFocusAction = True
                _NoSelectionAction = True
                ' The labels of all currently selected items are invalidated before the selection
                ' is cleared, so their highlight is repainted away.
                For index = 0 To mv_FileView.SelectedIndices.Count - 1
                    .Invalidate(_ListViewItems(mv_FileView.SelectedIndices(index)).GetBounds(ItemBoundsPortion.Label))
                Next
                mv_FileView.SelectedIndices.Clear()
                mv_FileView.SelectedIndices.Add(newIndex)
            Finally
                _NoFocusAction = False
                _NoSelectionAction = False
            End Try
            mv_bEvents(4) = True
            mv_SetFileFocused(TryCast(.Items(newIndex).Tag, PictureInfo))
            mv_EventMonitor(True, "" & direction.ToString() & "")
            ' The old and new labels are repainted and Update forces the paint at once.
            ' EnsureVisible then scrolls the new item into view, for example from index 5 to 4
            ' when moving Up.
            .Invalidate(_ListViewItems(oldIndex).GetBounds(ItemBoundsPortion.Label))
            .Invalidate(_ListViewItems(newIndex).GetBounds(ItemBoundsPortion.Label))
            .Update()
            .EnsureVisible(newIndex)
            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' A negative maximum is ignored. Step is 1, so each PerformProgress call advances the bar by
    ''' one.
    ''' </summary>
    Public Sub ProgressStart(ByVal maximum As Integer)
        If maximum < 0 Then Return
        Try
            mv_Progressbar.Minimum = 0
            mv_Progressbar.Maximum = maximum
            mv_Progressbar.Value = 0
            mv_Progressbar.Step = 1
            mv_Progressbar.Visible = True
            mv_ProgressInit = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A value outside Minimum to Maximum makes the ProgressBar setter throw. The error is
    ''' swallowed and the bar keeps its old value.
    ''' </summary>
    Public Sub Progress(ByVal value As Integer)
        Try
            mv_Progressbar.Value = value
        Catch
        End Try
    End Sub

    Public Sub PerformProgress()
        ' PerformStep stops at Maximum rather than going past it, so extra calls have no visible
        ' effect.
        mv_Progressbar.PerformStep()
    End Sub

    ''' <summary>
    ''' Hiding the bar is the only step here. Any exception during it is ignored.
    ''' </summary>
    Public Sub ProgressEnd()
        Try
            mv_Progressbar.Visible = False
        Catch ex As System.Threading.ThreadAbortException
        Catch ex As NullReferenceException
        Catch
        End Try
    End Sub

    Private Sub MetadataMenu_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mv_MetadatenMenu.DropDownItemClicked
        ' The context menu is closed first, so it is not left open while the chosen action runs.
        mv_ContextMenu.Close()
        Dim source As RenraRia.Picture.Picture
        Dim backupName, fileName As String
        Dim index As Integer
        Dim finder As KeyComparer
        Select Case e.ClickedItem.Name
            Case ""
                ExportBigImage()
            Case ""
                ExportTHM()
            Case ""
                ' Copying needs exactly one selected item. With none or several selected, the
                ' stored metadata is left as it was.
                With mv_FileView.SelectedIndices
                    If .Count = 1 Then
                        source = New RenraRia.Picture.Picture(_ListViewItems(.Item(0)).Name, False, False)
                        ' Each stored field is set to Nothing when the source lacks that data, so
                        ' an earlier copy from another file is not pasted later.
                        If source.HasIPTC() Then
                            mv_ClipboardIPTCData = source.IPTCObject
                        Else
                            mv_ClipboardIPTCData = Nothing
                        End If
                        If source.HasExif(True) Then
                            mv_ClipboardExif = source.ExportExif()
                        Else
                            mv_ClipboardExif = Nothing
                        End If
                        source = Nothing
                    End If
                End With
            Case ""
                With mv_FileView.SelectedIndices
                    If .Count = 1 Then
                        Try
                            ' The file watcher is suspended and _Intern is set while the file is
                            ' rewritten. Finally undoes both, including on the early Return below.
                            SuspendWatcher()
                            _Intern = True
                            fileName = _ListViewItems(.Item(0)).Name
                            If RenraRia.Picture.Picture.IsFileTypeMetaWriteable(fileName) Then
                                Using target As New RenraRia.Picture.Picture(fileName, False, False)
                                    backupName = fileName & ""
                                    ' Files whose image type is at or below Nothing are left
                                    ' untouched.
                                    If target.ImageType <= RenraRia.Picture.Type.Nothing Then Return
                                    If mv_ClipboardIPTCData IsNot Nothing Then
                                        target.IPTCObject = mv_ClipboardIPTCData
                                    End If
                                    If mv_ClipboardExif IsNot Nothing Then
                                        target.ExifImport(mv_ClipboardExif)
                                        ' After Exif data is imported, the embedded thumbnail is
                                        ' always rebuilt.
                                        target.ThumbnailCreate(RenraRia.Picture.ThumbType.Auto, RenraRia.Picture.JPEG.ThumbCreate.Allways)
                                    End If
                                    Try
                                        ' The original file is moved aside to backupName before
                                        ' saving. If the save works the backup is deleted; if it
                                        ' fails the backup is moved back over the file name.
                                        My.Computer.FileSystem.MoveFile(fileName, backupName, True)
                                    Catch ex As Exception
                                    End Try
                                    If target.Save("") Then
                                        Try
                                            My.Computer.FileSystem.DeleteFile(backupName)
                                        Catch
                                        End Try
                                    Else
                                        Try
                                            My.Computer.FileSystem.MoveFile(backupName, fileName, True)
                                        Catch
                                        End Try
                                    End If
                                    RefreshThumbnail(fileName)
                                    ' The edited item is looked up by file name among the first
                                    ' mv_VirtualListCount items, and only its rectangle is
                                    ' repainted.
                                    finder = New KeyComparer(fileName)
                                    index = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf finder.CompareKey)
                                    mv_FileView.Invalidate(mv_FileView.GetItemRect(index))
                                    mv_FileView.Update()
                                End Using
                            End If
                        Finally
                            _Intern = False
                            ResumeWatcher()
                        End Try
                    End If
                End With
            Case ""
                ExportMeta()
            Case ""
                ImportMeta()
            Case ""
                ImportMetaAndDeleteExportFiles()
            Case ""
                FilesThumbnailRefresh()
            Case ""
                ExifRotate()
        End Select
    End Sub

    ''' <summary>
    ''' This runs on both DropDownOpening and Click, so the item states are refreshed each time the
    ''' menu is opened.
    ''' </summary>
    Private Sub MetadataMenu_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mv_MetadatenMenu.DropDownOpening, mv_MetadatenMenu.Click
        Dim menu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        ' The enabled items follow the number of selected files. With none selected every item is
        ' off. Single-file entries are off when more than one is selected.
        Select Case mv_FileView.SelectedIndices.Count
            Case 0
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
                menu.DropDownItems("").Enabled = False
            Case 1
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                ' Paste is enabled only when IPTC or Exif data has been copied before.
                If mv_ClipboardIPTCData IsNot Nothing OrElse mv_ClipboardExif IsNot Nothing Then
                    menu.DropDownItems("").Enabled = True
                Else
                    menu.DropDownItems("").Enabled = False
                End If
            Case Else
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = False
                If mv_ClipboardIPTCData IsNot Nothing OrElse mv_ClipboardExif IsNot Nothing Then
                    menu.DropDownItems("").Enabled = True
                Else
                    menu.DropDownItems("").Enabled = False
                End If
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
                menu.DropDownItems("").Enabled = True
        End Select
        menu = Nothing
    End Sub

    ''' <summary>
    ''' Every entry is unchecked first, then only the one matching the current ListView view is
    ''' checked, so exactly one stays checked for the four views handled.
    ''' </summary>
    Private Sub MenuView_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mv_MenuView.DropDownOpening
        Dim menu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        For Each item As ToolStripItem In menu.DropDownItems
            If TypeOf item Is ToolStripMenuItem Then
                DirectCast(item, ToolStripMenuItem).Checked = False
            End If
        Next
        With menu.DropDownItems
            Select Case mv_FileView.View
                Case System.Windows.Forms.View.Details
                    DirectCast(.Item(""), ToolStripMenuItem).Checked = True
                Case System.Windows.Forms.View.LargeIcon
                    DirectCast(.Item(""), ToolStripMenuItem).Checked = True
                Case System.Windows.Forms.View.List
                    DirectCast(.Item(""), ToolStripMenuItem).Checked = True
                Case System.Windows.Forms.View.SmallIcon
                    DirectCast(.Item(""), ToolStripMenuItem).Checked = True
            End Select
            ' These two entries are hidden each time the menu opens, whatever the current view.
            DirectCast(.Item(""), ToolStripMenuItem).Visible = False
            DirectCast(.Item(""), ToolStripMenuItem).Visible = False
        End With
        menu = Nothing
    End Sub

End Class

End Namespace
