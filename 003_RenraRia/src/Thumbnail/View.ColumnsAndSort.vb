#Region "Imports"

Imports System.IO
Imports System.Net.Mime.MediaTypeNames

Imports System.Security.Cryptography
Imports Accord.Vision.Detection

Imports AppFunctions
Imports Choices

Imports RenraRia.Dialog.Routinen
Imports RenraRia.Initialization

#End Region ' Imports

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable
    Implements Initable
    Implements RenraRia.Localization.ILocalizationResource

#Region "Property/Member"

#End Region ' Property/Member

#Region "Private-Init"

    ''' <summary>
    ''' Keeps the detail list, its column layout and its sort order in step with the pictures, and
    ''' draws headers and items itself. UpdateItem locates or adds a row by the picture's hash code
    ''' and rebuilds it. InstallSortRoutine is the single place that sets or toggles the sort column
    ''' and direction and passes the matching Manager.Sort to the thumbnail manager. Column click,
    ''' reorder and ControlRemoved all route through it. DrawColumnHeader relies on mv_SortName and
    ''' mv_SortDirection, and on the arrow path that DrawSortMark caches. DrawItem paints a row's
    ''' background, text and thumbnail, and reports the focused picture when its row is drawn.
    ''' </summary>
    Private Sub UpdateItem(ByVal pPicInfo As PictureInfo, ByVal pIndex As Integer)
        Dim tmpThumbKey As KeyComparer

        Try
            ' An index of -1 means the caller does not know the row. Only the first
            ' mv_VirtualListCount entries are searched, matching each entry against the picture's
            ' hash code.
            If (pIndex = -1) Then tmpThumbKey = New KeyComparer(pPicInfo.GetHashCode) : pIndex = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf tmpThumbKey.CompareKey)

            If (pIndex = -1) Then
                ' An unknown picture is added only in PictureList mode and only for an existing
                ' file. ApplyInfo inserts it, and the search is repeated to get its new index. In
                ' every other case the row stays absent and the method returns.
                Select Case (mv_Mode)
                    Case ViewMode.PictureList
                        If (pPicInfo.FileInfo IsNot Nothing) Then
                            If (pPicInfo.FileInfo.Exists = True) Then
                                ApplyInfo(pPicInfo, pIndex)

                                pIndex = _ListViewItems.FindIndex(0, mv_VirtualListCount, AddressOf tmpThumbKey.CompareKey)

                                GoTo jmpContinue
                            End If
                        End If


                        Exit Sub
                End Select
            End If

jmpContinue:
            If (pIndex = -1) Then Exit Sub

            If (_ListViewItems IsNot Nothing) Then
                If (_ListViewItems(pIndex) IsNot Nothing) Then
                    Dim tmpLVI As ListViewItem = _ListViewItems(pIndex)


                    ' Sub-items are rebuilt from scratch, so the column count and order follow the
                    ' current header layout.
                    tmpLVI.SubItems.Clear()

                    tmpLVI.SubItems.AddRange(CreateListViewSubItems(pPicInfo))

                    tmpLVI.Text = pPicInfo.DBInfo.FileName
                    tmpLVI.Name = pPicInfo.FileInfo.FullName
                    tmpLVI.Tag = pPicInfo


                    Try
                        ' The tooltip matches the one from CreateThumbForNonCacheItem and uses the
                        ' same conditions: the date only when its year is above 1, the model only
                        ' when not blank. A failure is only logged.
                        tmpLVI.ToolTipText = $"{tmpLVI.Text}{strSpace}" &
                                             $"{If(pPicInfo.DBThumb.ExifDateTimeOriginal.Year > 1, _Resources(86) & strDoublePointSpace & pPicInfo.DBThumb.ExifDateTimeOriginal.ToString & strLineBreak, strEmpty)}" &
                                             $"{If(String.IsNullOrWhiteSpace(pPicInfo.DBThumb.ExifModel), strEmpty, _Resources(88) & strDoublePointSpace & pPicInfo.DBThumb.ExifModel & strLineBreak)}" &
                                             $"{_Resources(80)}{strDoublePointSpace}{pPicInfo.DBInfo.LastWriteTime.ToString}{strLineBreak}" &
                                             $"{_Resources(79)}{strDoublePointSpace}{pPicInfo.FileInfo.Length.ToString(strInt64Format)}{strSpace}{strByte}{strLineBreak}" &
                                             $"{_Resources(83)}{strDoublePointSpace}{FormatPixelSize(pPicInfo.DBThumb.PixelCount)}{strSpace}{strPixel}{strLineBreak}" &
                                             $"{_Resources(94)}{strDoublePointSpace}{TranslateAttributes(pPicInfo.FileInfo.Attributes)}"
                    Catch ex As Exception
                        ProtokollAppendText($"{strProtError}{tmpLVI.Text}{strProtMessage}{ex.Message}")
                    End Try

                    tmpLVI = Nothing
                End If
            End If

            ' Only the changed row's rectangle is repainted, and only if the index is still inside
            ' the list.
            If (mv_FileView.Items.Count > pIndex) Then
                mv_FileView.Invalidate(mv_FileView.GetItemRect(pIndex))
            End If
        Catch ex2 As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Set by the thumbnail manager's PictureBasicReady event and never cleared here.
    ''' </summary>
    Private Sub SetBasicReady() Handles mv_ThumbManager.PictureBasicReady
        _bBasicReady = True
    End Sub

#End Region ' Private-Init

    Private Sub mv_FileView_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles mv_FileView.ColumnClick
        Dim tmpListView As ListView = CType(sender, ListView)
        ' The clicked column's Name is the sort key. Clicking the current sort column again
        ' toggles its direction.
        InstallSortRoutine(mv_FileView.Columns(e.Column).Name)
        tmpListView.Refresh()

        tmpListView = Nothing
    End Sub

    Private Sub mv_FileView_ControlRemoved(ByVal tmpObject As Object, ByVal tmpEvent As ControlEventArgs) Handles mv_FileView.ControlRemoved
        Dim iMax As Integer = mv_SortName.Length

        ' The current sort name equals mv_SortName, so InstallSortRoutine takes its toggle branch.
        If iMax > 0 Then
            InstallSortRoutine(mv_SortName)
        End If
    End Sub

    ''' <summary>
    ''' Creates the comparer if needed and switches it to SortOrder.None. mv_SortName is kept, so a
    ''' later InstallSortRoutine can restore the sort.
    ''' </summary>
    Public Sub DeInstallSortRoutine()
        If (mv_ListViewIndexCompare Is Nothing) Then
            mv_ListViewIndexCompare = New ListViewItemComparer
        End If

        mv_ListViewIndexCompare.SortDirection = SortOrder.None
    End Sub

    Public Sub InstallSortRoutine(Optional ByVal tmpSortName As String = "", Optional ByVal iSortIndex As Integer = -1, Optional ByVal bExchange As Boolean = False)
        Dim tmpListView As ListView = mv_FileView

        ' An empty name means the current sort column. iSortIndex is resolved from the header key
        ' and falls back to -1 when no such column exists.
        If String.IsNullOrEmpty(tmpSortName) = True Then tmpSortName = mv_SortName
        If iSortIndex = -1 Then iSortIndex = tmpListView.Columns.IndexOfKey(tmpSortName)

        If (mv_ListViewIndexCompare Is Nothing) Then
            mv_ListViewIndexCompare = New ListViewItemComparer
        ElseIf tmpSortName.Equals(mv_SortName) = True Then
            If (mv_ListViewIndexCompare.SortDirection = SortOrder.Descending) Or (bExchange = True) Then
                mv_ListViewIndexCompare.SortDirection = SortOrder.Ascending
                mv_SortDirection = Direction.Asc
            Else
                mv_ListViewIndexCompare.SortDirection = SortOrder.Descending
                mv_SortDirection = Direction.Dsc
            End If

            Refresh()
            Exit Sub
        End If

        ' A new column, or the first call after creating the comparer, always starts ascending.
        mv_SortName = tmpSortName

        mv_ListViewIndexCompare.SortDirection = SortOrder.Ascending
        mv_SortDirection = Direction.Asc


        Try
            If (Not mv_SortName Is Nothing) Then
                If mv_SortName.Length > 0 Then
                    ' The column name must spell a Manager.Sort member. An empty name or an
                    ' unknown name, which raises ArgumentException, falls back to DetailName.
                    _InitSortIndex = CType([Enum].Parse(GetType(Manager.Sort), mv_SortName), Manager.Sort)
                Else
                    _InitSortIndex = Manager.Sort.DetailName
                End If
            Else
                _InitSortIndex = Manager.Sort.DetailName
            End If
        Catch ex As ArgumentException
            _InitSortIndex = Manager.Sort.DetailName
        End Try

        SyncLock _InitThreadObject
            ' Before initialisation only the flag is set, so the computed index can be applied
            ' once the view is ready. Both this check and the hand-over share the
            ' _InitThreadObject lock.
            If _InitReady = False Then
                _InitSort = True
                Exit Sub
            End If

            mv_ThumbManager.SortIndex = _InitSortIndex

            Refresh()
        End SyncLock

        tmpListView = Nothing
    End Sub

    Private Sub mv_FileView_ColumnReordered(ByVal tmpObject As Object, ByVal e As ColumnReorderedEventArgs) Handles mv_FileView.ColumnReordered
        Dim tmpLastSortOrder As String = mv_SortName

        DeInstallSortRoutine()

        Dim tmpListView As ListView = CType(tmpObject, ListView)

        Try
            ' The header with an empty name is pinned at display position 0. No other column may
            ' take position 0.
            Select Case e.Header.Name
                Case strEmpty
                    e.Header.DisplayIndex = 0
                    e.Cancel = True

                Case Else
                    If e.NewDisplayIndex = 0 Then
                        e.Cancel = True
                    End If
            End Select

            With tmpListView
                .SuspendLayout()
                .BeginUpdate()

                Dim Focused As Boolean = False
                Dim Selected As Boolean = False

                ' Each row is rebuilt in the new column order from its PictureInfo Tag. Focus and
                ' selection are copied from the old entry to the new one.
                For i As Integer = 0 To .Items.Count - 1
                    With _ListViewItems(i)
                        Focused = .Focused
                        Selected = .Selected
                    End With

                    _ListViewItems(i) = CreateListViewItem(CType(tmpListView.Items(i).Tag, PictureInfo))

                    With _ListViewItems(i)
                        .Focused = Focused
                        .Selected = Selected
                    End With
                Next
            End With
        Catch
        Finally
            ' EndUpdate and ResumeLayout run even when rebuilding fails, so the list is never left
            ' frozen.
            With tmpListView
                .EndUpdate()
                .ResumeLayout()
            End With
        End Try

        tmpListView = Nothing

        ' mv_SortName is unchanged, so this takes the toggle branch. bExchange forces the order
        ' back to ascending.
        InstallSortRoutine(tmpLastSortOrder, -1, True)
    End Sub

    Private Sub mv_FileView_ColumnWidthChanged(ByVal tmpObject As Object, ByVal e As ColumnWidthChangedEventArgs) Handles mv_FileView.ColumnWidthChanged
        Try
            Dim tmpColumnHeader As ColumnHeader = CType(tmpObject, ListView).Columns(e.ColumnIndex)
            ' A header whose lowercase name contains the resource text is widened from exactly 25
            ' px to 85 px. Every column is kept at least 2 px wide.
            If (tmpColumnHeader.Name.ToLower.Contains(_Resources(177)) = True) Then
                If tmpColumnHeader.Width = 25 Then tmpColumnHeader.Width = 85
            End If

            If tmpColumnHeader.Width < 2 Then tmpColumnHeader.Width = 2

            tmpColumnHeader = Nothing
        Catch
        End Try
    End Sub

    Private Sub mv_FileView_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles mv_FileView.DrawColumnHeader
        Dim tmpStringFormat As New StringFormat

        With tmpStringFormat
            .Trimming = StringTrimming.EllipsisCharacter
            .LineAlignment = StringAlignment.Center
            .FormatFlags = StringFormatFlags.LineLimit

            ' The header's own alignment decides where the text sits, and ellipsis trimming covers
            ' text that does not fit.
            Select Case e.Header.TextAlign
                Case HorizontalAlignment.Center
                    .Alignment = StringAlignment.Center
                Case HorizontalAlignment.Right
                    .Alignment = StringAlignment.Far
                Case Else
                    .Alignment = StringAlignment.Near
            End Select
        End With

        ' Clears only the ShowKeyboardCues bit. For example, Selected | ShowKeyboardCues becomes
        ' Selected, so the cases below match on the plain state.
        Dim tmpItemStatesShow As ListViewItemStates = e.State Xor (e.State And ListViewItemStates.ShowKeyboardCues)

        Select Case tmpItemStatesShow
            ' For these single states the header gets a coloured bar with the state's name in
            ' place of the column text.
            Case ListViewItemStates.Checked
                Graphics.DrawBarOS(e.Bounds, Color.Blue, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Default
                Graphics.DrawBarOS(e.Bounds, Color.Red, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Focused
                Graphics.DrawBarOS(e.Bounds, Color.LightGreen, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Grayed
                Graphics.DrawBarOS(e.Bounds, Color.Gray, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Hot
                Graphics.DrawBarOS(e.Bounds, Color.Pink, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Indeterminate
                Graphics.DrawBarOS(e.Bounds, Color.Yellow, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.Black, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Marked
                Graphics.DrawBarOS(e.Bounds, Color.Blue, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

            Case ListViewItemStates.Selected
                ' The assignment shares the same StringFormat object, so this alignment also
                ' applies to tmpStringFormat, which is disposed at the end.
                Dim tmpStringFormat2 As StringFormat = tmpStringFormat


                tmpStringFormat2.Alignment = StringAlignment.Near

                Dim tmpBounds As Rectangle = e.Bounds
                tmpBounds.Height -= 2 : tmpBounds.Width -= 1
                Graphics.DrawBarOS(tmpBounds, Color.Green, e.Graphics)
                e.Graphics.DrawRectangle(Pens.Green, tmpBounds)

                ' The text area is narrowed by the arrow width plus 6 px, leaving room for the
                ' sort arrow on the left.
                tmpBounds.Width -= _SortArrowRectangle.Width + 6

                e.Graphics.TranslateTransform(_SortArrowRectangle.Width + 5, -1)
                ' Text is drawn twice: a transparent black shadow, then white text 1 px lower and
                ' to the right.
                e.Graphics.DrawString(e.Header.Text, e.Font, Graphics.BrushBlackTransparent, tmpBounds, tmpStringFormat2)
                e.Graphics.TranslateTransform(1, 1)
                e.Graphics.DrawString(e.Header.Text, e.Font, Brushes.White, tmpBounds, tmpStringFormat2)

                tmpStringFormat2 = Nothing

            Case 0, ListViewItemStates.Indeterminate
                ' Only the column named in mv_SortName gets the green bar and the arrow; other
                ' headers are painted white with black text.
                If (e.Header.Name = mv_SortName) Then
                    Dim tmpStringFormat2 As StringFormat = tmpStringFormat


                    tmpStringFormat2.Alignment = StringAlignment.Near

                    Dim tmpBounds As Rectangle = e.Bounds
                    tmpBounds.Height -= 2 : tmpBounds.Width -= 1
                    Graphics.DrawBarOS(tmpBounds, Color.ForestGreen, e.Graphics)
                    e.Graphics.DrawRectangle(Pens.ForestGreen, tmpBounds)

                    tmpBounds.Width -= _SortArrowRectangle.Width + 6

                    ' The arrow path is rebuilt only when the direction differs from the one it
                    ' was last built for.
                    If _SortArrowDirection <> mv_SortDirection Then DrawSortMark(mv_SortDirection)

                    Dim X As Int32
                    Dim Y As Int32
                    Try
                        ' The shift applies to the whole sum. For a header at Y 0 and 24 px high
                        ' with a 4 px arrow this gives (0 + 20) >> 1 = 10.
                        Y = e.Bounds.Y + (e.Bounds.Height - _SortArrowRectangle.Height) >> 1
                        X = e.Bounds.X + 3
                        ' The shadow is drawn at one pixel up and left, the white arrow at (X, Y),
                        ' and the transform is then moved back by (X, Y).
                        e.Graphics.TranslateTransform(X - 1, Y - 1)
                        e.Graphics.FillPath(Graphics.BrushBlackTransparent, _SortArrowDrawPath)
                        e.Graphics.TranslateTransform(1, 1)
                        e.Graphics.FillPath(Brushes.White, _SortArrowDrawPath)
                        e.Graphics.TranslateTransform(-X, -Y)
                    Catch ex As ArgumentNullException
                        Exit Sub
                    Catch ex As NullReferenceException
                        Exit Sub
                    End Try

                    e.Graphics.TranslateTransform(_SortArrowRectangle.Width + 5, -1)
                    tmpStringFormat2.Alignment = StringAlignment.Near
                    e.Graphics.DrawString(e.Header.Text, e.Font, Graphics.BrushBlackTransparent, tmpBounds, tmpStringFormat2)
                    e.Graphics.TranslateTransform(1, 1)
                    e.Graphics.DrawString(e.Header.Text, e.Font, Brushes.White, tmpBounds, tmpStringFormat2)
                    ' The transforms made for arrow and text are cleared so later drawing on this
                    ' Graphics is not shifted.
                    e.Graphics.ResetTransform()

                    tmpStringFormat2 = Nothing
                Else
                    Dim tmpBounds As Rectangle = e.Bounds
                    tmpBounds.Height -= 2
                    Graphics.DrawBarOS(tmpBounds, Color.White, e.Graphics)
                    e.Graphics.DrawRectangle(Pens.LightGray, tmpBounds)
                    ' The light shadow is drawn one pixel lower than the black text, which sits at
                    ' an offset of (0, 1).
                    e.Graphics.TranslateTransform(1, 2)
                    e.Graphics.DrawString(e.Header.Text, e.Font, Graphics.BrushWhiteTransparent, tmpBounds, tmpStringFormat)
                    e.Graphics.TranslateTransform(-1, -1)
                    e.Graphics.DrawString(e.Header.Text, e.Font, Brushes.Black, tmpBounds, tmpStringFormat)
                End If

            Case Else
                Graphics.DrawBarOS(e.Bounds, Color.Black, e.Graphics)
                e.Graphics.DrawString(e.State.ToString, e.Font, Brushes.White, e.Bounds, tmpStringFormat)

        End Select

        tmpStringFormat.Dispose()
    End Sub

    Private Sub DrawSortMark(ByVal ThumbName As Direction)
        ' The direction is remembered so DrawColumnHeader can skip rebuilding while it stays the
        ' same.
        _SortArrowDirection = ThumbName

        Select Case ThumbName
            Case Direction.Dsc
                ' Descending draws a downward V from (0,0) through (4,4) to (7,0).
                _SortArrowDrawPath.Reset()
                _SortArrowDrawPath.AddLine(Point.Empty, New Point(4, 4))
                _SortArrowDrawPath.AddLine(New Point(3, 4), New Point(7, 0))
            Case Direction.Asc
                _SortArrowDrawPath.Reset()
                ' Ascending draws an upward triangle with its apex at (3,-1) and its base at y =
                ' 4.
                _SortArrowDrawPath.AddLine(New Point(3, -1), New Point(7, 4))
                _SortArrowDrawPath.AddLine(New Point(7, 4), New Point(-1, 4))
        End Select

        _SortArrowDrawPath.CloseFigure()

        ' The 7 × 4 size is what the header drawing uses to reserve space and to place the arrow.
        _SortArrowRectangle.Width = 7
        _SortArrowRectangle.Height = 4
    End Sub

    Private Sub mv_FileView_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles mv_FileView.DrawItem
        Static sfTextFormatFlags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.VerticalCenter Or
            TextFormatFlags.WordBreak Or TextFormatFlags.PreserveGraphicsClipping Or
            TextFormatFlags.PreserveGraphicsTranslateTransform

        Dim tmpListView As ListView = CType(sender, ListView)

        Try
            ' Items with no state, or that are hot or indeterminate, are left without custom
            ' drawing here.
            If (e.State = 0) Then Exit Sub

            If ((e.State And ListViewItemStates.Hot) <> 0) Then
                Exit Sub
            End If

            If ((e.State And ListViewItemStates.Indeterminate) <> 0) Then
                Exit Sub
            End If

            Dim bItemFocused As Boolean = True

            ' Selected and focused rows get a gold glass bar, focused-only rows a gray one, and
            ' selected-only rows the system highlight colour.
            If (e.Item.Selected AndAlso e.Item.Focused) = bItemFocused Then
                Graphics.DrawGlassBarLight(e.Bounds, Color.Gold, e.Graphics)
            ElseIf ((Not e.Item.Selected) AndAlso e.Item.Focused) = bItemFocused Then
                Graphics.DrawGlassBarLight(e.Bounds, Color.FromArgb(200, 200, 200), e.Graphics)
            ElseIf (e.Item.Selected = True) = bItemFocused Then
                e.Graphics.TranslateTransform(e.Bounds.X, e.Bounds.Y)
                e.Graphics.FillRectangle(New SolidBrush(SystemColors.Highlight), 0, 0, e.Bounds.Width, e.Bounds.Height)
                e.Graphics.ResetTransform()
            End If

            e.DrawFocusRectangle()

            Dim tmpRectangle As Rectangle

            Select Case tmpListView.View
                Case System.Windows.Forms.View.Details
                    ' In Details view the handler stops after the background, so no text or
                    ' thumbnail is drawn here.
                    Exit Try
                Case Else
                    Dim tmpSize As Size = e.Item.ImageList.ImageSize

                    ' The text box starts just left of the image's right edge and spans the rest
                    ' of the item width.
                    tmpRectangle = New Rectangle(e.Bounds.X + tmpSize.Width - 1, e.Bounds.Y, e.Bounds.Width - tmpSize.Width + 1, e.Bounds.Height)

                    Select Case tmpListView.View
                        Case System.Windows.Forms.View.Tile
                            DrawText(e.Graphics, tmpRectangle, e.Item)

                        Case Else
                            Dim itemIsSelected As Boolean = True

                            ' Text colour follows the state: black when focused, highlight text
                            ' when only selected, otherwise the item's own colour.
                            If (itemIsSelected = e.Item.Focused) Then
                                DrawText(e.Graphics, tmpRectangle, e.Item.Text, sfTextFormatFlags, e.Item.Font, Color.Black)
                            ElseIf (itemIsSelected = e.Item.Selected) Then
                                DrawText(e.Graphics, tmpRectangle, e.Item.Text, sfTextFormatFlags, e.Item.Font, SystemColors.HighlightText)
                            Else
                                DrawText(e.Graphics, tmpRectangle, e.Item.Text, sfTextFormatFlags, e.Item.Font, e.Item.ForeColor)
                            End If
                    End Select
            End Select

            ' The thumbnail fills the image-list size at the item's top-left corner; DrawThumb
            ' also gets the row index.
            tmpRectangle = New Rectangle(e.Bounds.X, e.Bounds.Y, e.Item.ImageList.ImageSize.Width, e.Item.ImageList.ImageSize.Height)

            DrawThumb(e.Graphics, tmpRectangle, CType(e.Item.Tag, PictureInfo), e.ItemIndex)

            e.DrawFocusRectangle()

            If (e.Item.Focused = True) Then
                ' A focused row whose path differs from the picture recorded as focused clears the
                ' old focus and reports its own picture. Focus changes are therefore noticed when
                ' the row is painted.
                If (mv_oEventParamPicInfo(0) Is Nothing) OrElse (e.Item.Name <> mv_oEventParamPicInfo(0).FileInfo.FullName) Then
                    ClearFocus(False)
                    mv_SetFileFocused(CType(e.Item.Tag, PictureInfo))
                End If
            End If
        Catch
        Finally
        End Try

        tmpListView = Nothing
    End Sub

End Class
End Namespace
