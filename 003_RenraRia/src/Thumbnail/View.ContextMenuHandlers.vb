Imports RenraRia.Localization
Imports RenraRia.Initialization
Imports RenraRia.File
Imports RenraRia.Dialog

Namespace Thumbnail
Partial Public Class View
    Implements IDisposable, Initable, ILocalizationResource

#Region " sortierung "

    ''' <summary>
    ''' Decides which context menu entries to show, then sets the check marks of the size and view
    ''' submenus, enables Properties by selection count and inserts the _MenuHandler entries after a
    ''' group separator. Only when the menu sits at the cursor (within 5 pixels) is the point under
    ''' it hit-tested. Then item 0 is the only visible entry for empty space, and over an item it is
    ''' the one hidden.
    ''' </summary>
    Private Sub mv_ContextMenuOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mv_ContextMenu.Opening

        With mv_FileView

            'Sichtbaren Bereich in absolute Mauskoordinaten transformieren
            Dim ContextBounds As Rectangle = .ClientRectangle
            ' The menu's top-left corner is in screen coordinates. PointToClient turns it into
            ' list view coordinates so it can be compared with the cursor and hit-tested.
            Dim mauspos_Absolute As Point = .PointToClient(New Point(mv_ContextMenu.Left, mv_ContextMenu.Top))
            Dim mauspos_Screen As Point = .PointToClient(Control.MousePosition)

            'Mausposition überprüfen. Ziel: Klick wurde neben ein Objekt gesetzt
            'Toleranz: ca. 5px
            If Math.Abs(mauspos_Absolute.X - mauspos_Screen.X) > 5 OrElse
                Math.Abs(mauspos_Absolute.Y - mauspos_Screen.Y) > 5 Then

                ' The menu was not opened at the cursor (more than 5 pixels apart on either axis,
                ' e.g. 7 and 0). The entries are therefore not narrowed to what lies under it, and
                ' all are shown.
                mv_ContextMenu.Items(0).Visible = True

                For i As Integer = 1 To mv_ContextMenu.Items.Count - 1
                    mv_ContextMenu.Items(i).Visible = True
                Next

            Else

                '"nicht-leer-Auswahl"-Flag
                Dim IsItemSelected As Boolean = True

                'Testen ob Item selektiert ist
                Select Case .HitTest(mauspos_Absolute).Location
                    ' Over a label the point still counts as empty in three cases: no item is
                    ' found there, the item's rectangle starts above the visible area (negative
                    ' Y), or the rectangle does not contain the point.
                    Case ListViewHitTestLocations.Label
                        Dim ComputedItem As ListViewItem = mv_FileView.GetItemAt(
                            mauspos_Absolute.X, mauspos_Absolute.Y)

                        If ComputedItem Is Nothing Then
                            IsItemSelected = False
                            Exit Select
                        End If

                        Dim ItemBounds As Rectangle = .GetItemRect(ComputedItem.Index)

                        If ItemBounds.Y < 0 Then
                            IsItemSelected = False
                            Exit Select
                        End If

                        If Not ItemBounds.Contains(mauspos_Absolute) Then
                            IsItemSelected = False
                            Exit Select
                        End If

                    ' Only None and the failing label checks clear the flag. Any other hit
                    ' location, such as the item's image, counts as a click on an item.
                    Case ListViewHitTestLocations.None
                        IsItemSelected = False
                End Select

                If Not IsItemSelected Then
                    'Klick auf einen leeren Bereich des ListViews
                    mv_ContextMenu.Items(0).Visible = True

                    For i As Integer = 1 To mv_ContextMenu.Items.Count - 1
                        mv_ContextMenu.Items(i).Visible = False
                    Next

                Else
                    mv_ContextMenu.Items(0).Visible = False

                    For i As Integer = 1 To mv_ContextMenu.Items.Count - 1
                        mv_ContextMenu.Items(i).Visible = True
                    Next

                End If

            End If

            'Größenmenüeinträge haken
            For Each item As ToolStripItem In (CType(mv_ContextMenu.Items(Resources.View_MenuSize), ToolStripMenuItem)).DropDownItems
                ' The type test skips separators and other non-menu items in the size submenu. The
                ' entry named Resources.View_MenuSize must exist at top level, or the loop fails
                ' on Nothing.
                If TypeOf item Is ToolStripMenuItem Then _
                    CType(item, ToolStripMenuItem).Checked = False
            Next

            'Und Entsprechenden Eintrag für Miniaturgröße setzen
            With CType(mv_ContextMenu.Items(Resources.View_MenuView), ToolStripMenuItem).DropDownItems
                ' Only the entry for the current view is checked, and the other check marks of the
                ' view submenu are not cleared here. View.Tile has no case, so in tile view no
                ' entry is set.
                Select Case mv_FileView.View
                    Case System.Windows.Forms.View.Details

                        CType(.Item(Resources.DetailAnzeige), ToolStripMenuItem).Checked = True

                    Case System.Windows.Forms.View.LargeIcon

                        CType(.Item(Resources.GroßeSymbole), ToolStripMenuItem).Checked = True

                    Case System.Windows.Forms.View.List

                        CType(.Item(Resources.KleineSymbole), ToolStripMenuItem).Checked = True

                    Case System.Windows.Forms.View.SmallIcon

                        CType(.Item(Resources.SmartAnzeige), ToolStripMenuItem).Checked = True

                End Select

                ' The sorting and column-width entries are hidden every time the menu opens,
                ' whatever the view.
                CType(.Item(Resources.Sortieren), ToolStripMenuItem).Visible = False
                CType(.Item(Resources.Spaltenbreite), ToolStripMenuItem).Visible = False

            End With

            ' Properties is disabled for no selection and enabled for one. For several it is
            ' enabled only when OwnPropertyDialog is True, matching what mv_ContextMenuItemClicked
            ' can open.
            Select Case mv_FileView.SelectedIndices.Count

                Case 0

                    ' Find with False searches only the top-level entries. Index 0 requires at
                    ' least one entry named Resources.Eigenschaften.
                    CType(mv_ContextMenu.Items.Find(Resources.Eigenschaften, False)(0), ToolStripMenuItem).Enabled = False

                Case 1

                    CType(mv_ContextMenu.Items.Find(Resources.Eigenschaften, False)(0), ToolStripMenuItem).Enabled = True

                Case Else

                    If _OwnPropertyDialog Then
                        CType(mv_ContextMenu.Items.Find(Resources.Eigenschaften, False)(0), ToolStripMenuItem).Enabled = True
                    Else
                        CType(mv_ContextMenu.Items.Find(Resources.Eigenschaften, False)(0), ToolStripMenuItem).Enabled = False
                    End If

            End Select

            'SubMenü hinzufügen
            If _MenuHandler.Count > 0 Then

                ' The selection is taken once, at opening, and shared by all inserted entries
                ' through their Tag. A handler therefore sees the files that were selected when
                ' the menu opened.
                Dim ContexedFiles As FileInfo() = SelectedFiles()

                ' If no entry is named Resources.GruppenName, a separator with that name is
                ' appended at the end and its index is looked up again. Later insertions therefore
                ' always have an anchor.
                Dim location As Integer = mv_ContextMenu.Items.IndexOfKey(Resources.GruppenName)

                If location = -1 Then
                    With mv_ContextMenu.Items
                        .Add(New ToolStripSeparator With {.Name = Resources.GruppenName})
                    End With
                    location = mv_ContextMenu.Items.IndexOfKey(Resources.GruppenName)
                End If

                For Each itm In _MenuHandler

                    itm.Tag = ContexedFiles
                    ' location is advanced before each insert, so the entries follow the separator
                    ' in _MenuHandler order. With the separator at 7, the first entry lands at 8
                    ' and the second at 9.
                    location += 1
                    mv_ContextMenu.Items.Insert(location, itm)

                Next

            End If

        End With

    End Sub

#End Region

#Region " Popupmenuüberarbeitung "


    ''' <summary>
    ''' Gibt an, ob das Ansichtsprogramm eigene Eigenschaftsdialoge darstellt.
    ''' </summary>
    Public Property OwnPropertyDialog As Boolean
        Get
            Return _OwnPropertyDialog
        End Get
        Set(value As Boolean)
            _OwnPropertyDialog = value
        End Set
    End Property

    ''' <summary>
    ''' Acts only on the Properties entry; other names fall through the Select Case without action.
    ''' The menu is closed first, so it is gone before a modal dialog opens.
    ''' </summary>
    Private Sub mv_ContextMenuItemClicked(
        sender As Object,
        e As ToolStripItemClickedEventArgs) Handles mv_ContextMenu.ItemClicked

        Dim props As Boolean = True

        mv_ContextMenu.Close()

        'Eigenschaftsfenster öffnen:

        Select Case e.ClickedItem.Name

            Case Resources.Eigenschaften

                Dim EinzelDialog As Boolean

                ' props is always True, so the two cases cover both values of _OwnPropertyDialog.
                ' Without an own dialog, the single-file dialog is chosen unless Ctrl is held.
                ' With one, it is chosen only while Ctrl is held.
                Select Case _OwnPropertyDialog
                    Case False
                        EinzelDialog = (Control.ModifierKeys And Keys.Control) <> Keys.Control
                    Case props
                        EinzelDialog = (Control.ModifierKeys And Keys.Control) = Keys.Control
                End Select

                ' The single-file dialog needs exactly one selected item; with EinzelDialog set
                ' and two or more selected, nothing opens. Example: own dialog on, three files, no
                ' Ctrl gives EinzelDialog False, and all three go to Dialog.FileProperties.
                If EinzelDialog Then

                    With mv_FileView.SelectedIndices

                        Select Case .Count

                            Case Is = 1

                                ' The item's Name is passed as the file. It is the same value that
                                ' MouseMove puts into the file drop list.
                                FilePropertyDialog.PropertyDialog(_ListViewItems(.Item(0)).Name)

                        End Select

                    End With

                ElseIf mv_FileView.SelectedIndices.Count > 0 Then

                    Dim selected As FileInfo() = SelectedFiles()

                    Dialog.FileProperties(selected)

                End If

        End Select

    End Sub

    Private Sub mv_SmallSizeClick(
        sender As Object,
        e As ToolStripItemClickedEventArgs) Handles mv_SizeMenu.DropDownItemClicked

        ' The clicked entry's Tag must convert to an Integer, and that number becomes the new
        ' ThumbnailSize.
        ThumbnailSize = CInt(e.ClickedItem.Tag)

    End Sub

    Private Sub mv_SizeMenuOpening(
        sender As Object,
        e As EventArgs) Handles mv_SizeMenu.DropDownOpening

        ' The current size is read from the width of the small image list and compared with each
        ' entry's Tag.
        Dim iWidth As Integer = mv_FileView.SmallImageList.ImageSize.Width

        ' Every drop-down item is cast to ToolStripMenuItem, so the submenu may hold menu items
        ' only. With width 64, the entry tagged 64 is checked and disabled so the active size
        ' cannot be chosen again; all others are enabled and unchecked.
        For Each itm As ToolStripMenuItem In CType(sender, ToolStripMenuItem).DropDownItems

            If CInt(itm.Tag) = iWidth Then
                itm.Checked = True
                itm.Enabled = False
            Else
                itm.Enabled = True
                itm.Checked = False
            End If

        Next

    End Sub

    ''' <summary>
    ''' Switches the list view display to the view entry clicked in either of the two view menus.
    ''' Non-menu items and the entry that is already checked are ignored, so choosing the current
    ''' view does nothing.
    ''' </summary>
    Private Sub mv_ViewMenuItemClick(sender As Object, e As ToolStripItemClickedEventArgs) Handles _
       mv_ViewMenu.DropDownItemClicked, mv_MenuView.DropDownItemClicked

        If sender Is mv_ContextMenu Then mv_ContextMenu.Close()

        If Not TypeOf e.ClickedItem Is ToolStripMenuItem Then Exit Sub

        If CType(e.ClickedItem, ToolStripMenuItem).Checked Then Exit Sub

        Select Case e.ClickedItem.Name

            'Unterstützte Anzeigen und Sortierung
            Case Resources.GroßeSymbole

                With mv_FileView
                    .View = System.Windows.Forms.View.LargeIcon
                    ' In large icon view the first column is as wide as a large image. In small
                    ' icon and list view it is the small image width plus 100, e.g. 16 + 100 =
                    ' 116. Columns(0) must exist.
                    .Columns(0).Width = .LargeImageList.ImageSize.Width
                    .Refresh()
                End With

            Case Resources.KleineSymbole

                With mv_FileView
                    .View = System.Windows.Forms.View.SmallIcon
                    .Columns(0).Width = .SmallImageList.ImageSize.Width + 100
                    .Refresh()
                End With

            Case Resources.ListAnzeige

                With mv_FileView
                    .View = System.Windows.Forms.View.List
                    .Columns(0).Width = .SmallImageList.ImageSize.Width + 100
                    .Refresh()
                End With

            Case Resources.DetailAnzeige

                ' Details only changes the view; the column widths stay as they were.
                mv_FileView.View = System.Windows.Forms.View.Details

            Case Resources.SmartAnzeige

                With mv_FileView

                    ' SmartAnzeige does not change the view; it only removes an active sort, and
                    ' nothing happens when mv_SortName is empty. Both the saved and the current
                    ' sort name are cleared around DeInstallSortRoutine, then the whole client
                    ' area is invalidated and redrawn.
                    If Not String.IsNullOrEmpty(mv_SortName) Then

                        'Sortierungssakrament entfernen
                        _SortNameSave = Nothing
                        DeInstallSortRoutine()

                        mv_SortName = Nothing

                        'Neuzeichnen erzwingen
                        .Invalidate(.ClientRectangle)
                        .Refresh()

                    End If

                End With

        End Select

    End Sub

    ''' <summary>
    ''' Adds or removes a detail column keyed by the clicked entry's Name. The check mark is read as
    ''' it stands at the click, as set by mv_DetailAnzeigeDropDownOpening from the existing columns.
    ''' A checked entry therefore means the column exists and is removed, and an unchecked one means
    ''' it is added.
    ''' </summary>
    Private Sub mv_SelectionMenuItemClick(sender As Object,
                                                e As ToolStripItemClickedEventArgs) Handles _
        mv_DetailAnzeige.DropDownItemClicked

        mv_ContextMenu.Close()

        Dim tag As Object = e.ClickedItem.Tag
        ' Entries without a Tag are ignored. A Tag that is present must convert to String, or the
        ' split fails.
        If tag Is Nothing Then Exit Sub

        Dim qualities As String() = CStr(e.ClickedItem.Tag).Split("."c)

        Dim key As String = e.ClickedItem.Name

        'Hinzufuegen oder entfernen einer Detailspalte
        If CType(e.ClickedItem, ToolStripMenuItem).Checked Then
            Select Case key

                ' The name column is never removed, even when its entry is checked.
                Case Resources.Name

                Case Else

                    mv_FileView.Columns.RemoveByKey(key)

            End Select

        Else
            With mv_FileView

                'Wiederbefuellung der Items, wegen neuer Spalte
                Try

                    .SuspendLayout()
                    .BeginUpdate()

                    ' The header text is the entry's text with Resources.Sortieren replaced by
                    ' Resources.Name, at width 100 and centered. Name is set to key so RemoveByKey
                    ' and the opening handler can find the column later.
                    With .Columns.Add(Replace(e.ClickedItem.Text, Resources.Sortieren, Resources.Name),
                                      100,
                                      HorizontalAlignment.Center)
                        .Name = key
                    End With

                    Dim b_focused As Boolean = False, b_selected As Boolean = False

                    ' Every item is rebuilt because the existing ones have no subitem for the new
                    ' column. Focus and selection are read before the rebuild and written back
                    ' after it. The loop runs to mv_FileView.Items.Count, so _ListViewItems needs
                    ' at least that many entries.
                    For count As Integer = 0 To .Items.Count - 1
                        With _ListViewItems(count)

                            b_focused = .Focused
                            b_selected = .Selected

                        End With

                        ' The Tag must be a PictureInfo. Otherwise the cast throws, the empty
                        ' Catch ends the loop, and the later items keep their old subitems.
                        _ListViewItems(count) = CreateListViewItem(CType(.Items(count).Tag, PictureInfo))

                        With _ListViewItems(count)

                            .Focused = b_focused
                            .Selected = b_selected

                        End With
                    Next

                Catch excp As Exception
                Finally
                    'Aktualisierung des Items
                    .EndUpdate()
                    ' Finally ends the update and the layout in the reverse order of the start,
                    ' even after an exception, so the view is not left with updates suspended.
                    .ResumeLayout()

                    Refresh()
                End Try

            End With
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the column check marks: all menu items are unchecked, then each column checks the
    ''' entry whose Name equals its own. For a column without such an entry, .Item returns Nothing
    ''' and the NullReferenceException is swallowed, so that column is skipped.
    ''' </summary>
    Private Sub mv_DetailAnzeigeDropDownOpening(sender As Object, e As EventArgs) Handles mv_DetailAnzeige.DropDownOpening

        With CType(sender, ToolStripMenuItem).DropDownItems

            For count As Integer = 0 To .Count - 1

                If TypeOf .Item(count) Is ToolStripMenuItem Then _
                    CType(.Item(count), ToolStripMenuItem).Checked = False

            Next

            For Each item As System.Windows.Forms.ColumnHeader In mv_FileView.Columns
                Try
                    CType(.Item(item.Name), ToolStripMenuItem).Checked = True
                Catch ex As NullReferenceException
                End Try
            Next

        End With

    End Sub

    ''' <summary>
    ''' Fits the file and selection menus to the number of selected items; entry texts come from
    ''' _Resources and differ for none, one and several. per is the index of the sorting entry. The
    ''' item just before it is shown or hidden together with the group entry, and only when a
    ''' sorting entry exists.
    ''' </summary>
    Private Sub mv_ActionMenuOpening(sender As Object, e As EventArgs) Handles mv_MenuFile.DropDownOpening,
                                                                                mv_SelectionMenu.DropDownOpening

        Dim menu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim per As Integer = menu.DropDownItems.IndexOfKey(Resources.Sortieren)

        Select Case mv_FileView.SelectedIndices.Count

            Case 0

                ' With no selection, the action entries get their general texts and are disabled,
                ' as are the edit entries. setitem skips missing entries, but the direct .Enabled
                ' and .Visible lines need their entries to exist.
                setitem(menu.DropDownItems(Resources.Oeffnen), _Resources(42), False)
                setitem(menu.DropDownItems(Resources.DatenimmerAnzeigen), _Resources(44), False)
                setitem(menu.DropDownItems(Resources.ContainerAlsDateiAnzeigen), _Resources(46), False)
                setitem(menu.DropDownItems(Resources.EigenSpeichern), _Resources(50), False)
                setitem(menu.DropDownItems(Resources.EigenSpeichernUnter), _Resources(52), False)
                setitem(menu.DropDownItems(Resources.SpeichernNachAnzahl), _Resources(62), False)

                menu.DropDownItems(Resources.Zwischenablage).Visible = False
                menu.DropDownItems(Resources.GruppenName).Visible = False
                menu.DropDownItems(Resources.Cut).Enabled = False
                menu.DropDownItems(Resources.Paste).Enabled = False
                menu.DropDownItems(Resources.Copy).Enabled = False
                menu.DropDownItems(Resources.Loeschen).Enabled = False
                menu.DropDownItems(Resources.Umbennen).Enabled = False

                If per > -1 Then
                    menu.DropDownItems(per - 1).Visible = False
                End If


            Case 1

                ' A single selection uses its own texts (121 to 126, without 124) and enables
                ' every edit entry.
                setitem(menu.DropDownItems(Resources.Oeffnen), _Resources(121), True)
                setitem(menu.DropDownItems(Resources.DatenimmerAnzeigen), _Resources(122), True)
                setitem(menu.DropDownItems(Resources.ContainerAlsDateiAnzeigen), _Resources(123), True)
                setitem(menu.DropDownItems(Resources.EigenSpeichern), _Resources(125), True)
                setitem(menu.DropDownItems(Resources.EigenSpeichernUnter), _Resources(126), True)

                menu.DropDownItems(Resources.Cut).Enabled = True
                menu.DropDownItems(Resources.Paste).Enabled = True
                menu.DropDownItems(Resources.Copy).Enabled = True
                menu.DropDownItems(Resources.Loeschen).Enabled = True
                menu.DropDownItems(Resources.Umbennen).Enabled = True

                'zeigt audiodatename
                Dim ltem As ListViewItem = _ListViewItems(mv_FileView.SelectedIndices(0))

                ' SpeichernNachAnzahl is enabled only when the selected PictureInfo has a
                ' SoundFile. If the Tag is not a PictureInfo, the entry keeps whatever state it
                ' had.
                Dim tagged As PictureInfo = TryCast(ltem.Tag, PictureInfo)
                If tagged IsNot Nothing Then

                    Dim lnfo As PictureInfo = CType(ltem.Tag, PictureInfo), audioName As FileInfo = lnfo.SoundFile

                    If audioName Is Nothing Then
                        setitem(CType(sender, ToolStripMenuItem).DropDownItems(Resources.SpeichernNachAnzahl), _Resources(62), False)
                    Else
                        setitem(CType(sender, ToolStripMenuItem).DropDownItems(Resources.SpeichernNachAnzahl), _Resources(62), True)
                    End If

                End If

                menu.DropDownItems(Resources.Zwischenablage).Visible = True

                ' With FileGroups set, the group entry is visible and enabled for one file. For
                ' several files it is shown but disabled.
                If FileGroups IsNot Nothing Then

                    With menu.DropDownItems(Resources.GruppenName)

                        .Visible = True
                        .Enabled = True

                    End With

                    If per > -1 Then
                        menu.DropDownItems(per - 1).Visible = True
                    End If

                Else
                    menu.DropDownItems(Resources.GruppenName).Visible = False

                    If per > -1 Then
                        menu.DropDownItems(per - 1).Visible = False
                    End If

                End If

            Case Else

                ' With several selected, the general texts are enabled, but SpeichernNachAnzahl
                ' stays disabled and the clipboard entry is hidden.
                setitem(menu.DropDownItems(Resources.Oeffnen), _Resources(42), True)
                setitem(menu.DropDownItems(Resources.DatenimmerAnzeigen), _Resources(44), True)
                setitem(menu.DropDownItems(Resources.ContainerAlsDateiAnzeigen), _Resources(46), True)
                setitem(menu.DropDownItems(Resources.EigenSpeichern), _Resources(50), True)
                setitem(menu.DropDownItems(Resources.EigenSpeichernUnter), _Resources(52), True)
                setitem(menu.DropDownItems(Resources.SpeichernNachAnzahl), _Resources(62), False)

                menu.DropDownItems(Resources.Cut).Enabled = True
                menu.DropDownItems(Resources.Paste).Enabled = True
                menu.DropDownItems(Resources.Copy).Enabled = True
                menu.DropDownItems(Resources.Loeschen).Enabled = True
                menu.DropDownItems(Resources.Umbennen).Enabled = True

                menu.DropDownItems(Resources.Zwischenablage).Visible = False

                If FileGroups IsNot Nothing Then

                    With menu.DropDownItems(Resources.GruppenName)
                        .Visible = True
                        .Enabled = False
                    End With

                    If per > -1 Then
                        menu.DropDownItems(per - 1).Visible = True
                    End If

                Else
                    menu.DropDownItems(Resources.GruppenName).Visible = False

                    If per > -1 Then
                        menu.DropDownItems(per - 1).Visible = False
                    End If

                End If

        End Select


        ' The clipboard entry is enabled or disabled by content even when it was hidden above.
        ' Clipboard access can throw, e.g. when another process holds the clipboard, and then the
        ' entry is disabled.
        Try
            If Clipboard.ContainsFileDropList = True Then
                menu.DropDownItems(Resources.Zwischenablage).Enabled = True
            Else
                menu.DropDownItems(Resources.Zwischenablage).Enabled = False
            End If
        Catch
            menu.DropDownItems(Resources.Zwischenablage).Enabled = False
        End Try

    End Sub

    Private Sub setitem(ByVal item As ToolStripItem, ByVal Text As String, ByVal enabled As Boolean)

        ' A Nothing item is ignored, so callers may pass lookups of entries that a menu lacks.
        If item Is Nothing Then Exit Sub

        With item
            .Text = Text
            .Enabled = enabled
        End With

    End Sub

#End Region

End Class
End Namespace
