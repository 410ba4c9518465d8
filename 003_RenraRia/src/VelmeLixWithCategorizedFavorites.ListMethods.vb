Imports System.ComponentModel
Imports RenraRia.Dialog.Routinen.ListBasics

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits UserControl
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' The menu is closed before the chosen action runs. Select Case True compares the clicked item
    ''' by reference against each menu item in turn, and the first match wins.
    ''' </summary>
    Private Sub cmEntries_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles cmEntries.ItemClicked
        cmEntries.Close()
        Select Case True
            Case e.ClickedItem Is tsmEntriesAddToFavorite
                With Entries
                    For Each item As WPListItem In .SelectedItems
                        ' Each selected entry's display text goes through the one-argument
                        ' AddFavorite. That overload places it relative to the node currently
                        ' selected in Favorites. If it returns False because the entry already
                        ' exists there, the loop simply moves on.
                        AddFavorite(.GetItemText(item))
                    Next
                End With
                ' Runs once after all selected entries have been added, not once per entry.
                MarkAllFavorites(False)
            Case e.ClickedItem Is tsmEntryEdit
                Entries.SelectedItemEdit()
            Case e.ClickedItem Is tsmEntriesDelete
                Entries.SelectedItemsDelete()
            Case e.ClickedItem Is tsmAutoTextEdit
                With Edit
                    With .AutoCompleteCustomSource
                        ' The current autocomplete values are copied into a list first, because
                        ' the collection is cleared before the edited result is written back;
                        ' without the copy the dialog would receive nothing.
                        Dim enumerator As IEnumerator = .GetEnumerator
                        Dim list As New List(Of String)
                        Do Until Not enumerator.MoveNext
                            list.Add(CStr(enumerator.Current))
                        Loop
                        .Clear()
                        ' Whatever EditList returns replaces the whole autocomplete source, so
                        ' values removed in the dialog are gone afterwards.
                        .AddRange(RenraRia.Dialog.EditDialog.EditList(FindForm, list.ToArray, qi.gdo(""), Nothing, False, -1, True, False))
                    End With
                End With
            Case e.ClickedItem Is tsmEntriesSort
                ' Only toggles the flag. cmEntries_Opening reads it back as the check mark and
                ' uses it to decide whether Up and Down are offered.
                Entries.Sorted = Not Entries.Sorted
            Case e.ClickedItem Is tsmEntriesUp
                Entries.SelectedItemsMoveUp()
            Case e.ClickedItem Is tsmEntriesDown
                Entries.SelectedItemsMoveDown()
        End Select
    End Sub

    ''' <summary>
    ''' Menu state is derived when the menu opens. With no selection, every selection-dependent item
    ''' is disabled. With a selection, Up and Down are enabled only while the list is unsorted. The
    ''' Sort item itself is never disabled here.
    ''' </summary>
    Private Sub cmEntries_Opening(sender As Object, e As CancelEventArgs)
        tsmEntriesSort.Checked = Entries.Sorted
        Select Case Entries.SelectedIndices.Count
            Case 0
                tsmEntriesAddToFavorite.Enabled = False
                tsmEntryEdit.Enabled = False
                tsmEntriesDelete.Enabled = False
                tsmEntriesUp.Enabled = False
                tsmEntriesDown.Enabled = False
            Case Else
                tsmEntriesAddToFavorite.Enabled = True
                tsmEntryEdit.Enabled = True
                tsmEntriesDelete.Enabled = True
                Select Case tsmEntriesSort.Checked
                    Case True
                        tsmEntriesUp.Enabled = False
                        tsmEntriesDown.Enabled = False
                    Case Else
                        tsmEntriesUp.Enabled = True
                        tsmEntriesDown.Enabled = True
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Entfernt eine Reihe von Zeilen aus Entries
    ''' </summary>
    ''' <param name="tokens">zu entfernende Zeilen</param>
    ''' <param name="idx">ab Index ist der Inhalt gültig, der entfernt werden soll</param>
    Public Function RemoveListRange(tokens() As String, Optional idx As Integer = -1) As Integer
        ' A negative idx means "after the last row". For example, with 7 rows the default of -1
        ' becomes 7.
        If idx < 0 Then
            idx = Entries.Items.Count
        End If
        ' With no tokens nothing is removed, and the possibly defaulted idx is returned as is.
        If tokens Is Nothing OrElse tokens.Length = 0 Then
            Return idx
        End If
        Entries.SelectedIndices.Clear()
        Try
            ' The tree is suspended, not Entries, because the tree's check marks are what change
            ' for every removed token.
            With Favorites
                .SuspendLayout()
                .BeginUpdate()
            End With
            ' _Intern stays True while check marks are reset. It goes back to False in Finally,
            ' even if a removal throws.
            _Intern = True
            For Each token As String In tokens
                ' FindStringExact returns only the first exact match, so each token removes at
                ' most one row.
                Dim index As Integer = Entries.FindStringExact(token)
                If index > -1 Then
                    ' idx is shifted so that it keeps pointing at the same row after the removal.
                    ' With idx = 5, removing row 2 or row 5 gives 4, while removing row 7 leaves
                    ' it at 5.
                    If index <= idx Then
                        idx -= 1
                    End If
                    Entries.RemoveAt(index)
                    'Alle Favoriten mit dem Eintrag als Wert müssen gefunden werden und deren X-Status, entsprechend der Existenz zurückgesetzt werden.
                    Dim found As TreeNode() = Favorites.Nodes.Find(token, True)
                    If found.Length > 0 Then
                        For Each node As TreeNode In found
                            ' The cast sends the assignment to the Checked member declared on
                            ' WPTreeNodeCheckEx. Other nodes get the plain TreeNode.Checked.
                            If TypeOf node Is WPCheckTreeView.WPTreeNodeCheckEx Then
                                DirectCast(node, WPCheckTreeView.WPTreeNodeCheckEx).Checked = False
                            Else
                                node.Checked = False
                            End If
                        Next
                    End If
                End If
            Next
        Finally
            _Intern = False
            With Favorites
                .ResumeLayout()
                .EndUpdate()
            End With
        End Try
        ' Removing row 0 while idx is 0 would leave -1, so the result is clamped to 0.
        If idx < 0 Then
            idx = 0
        End If
        Return idx
    End Function

    ''' <summary>
    ''' Fügt in Entries eine Reihe von Zeilen hinzu.
    ''' Doppelte Einträge werden abgewiesen.
    ''' </summary>
    ''' <param name="tokens">Array mit einzufügenden Einheiten</param>
    Public Function AddListRange(tokens() As String, Optional SetDirty As Boolean = False) As Boolean
        ' Nothing or an empty array returns False without touching the selection.
        If tokens Is Nothing OrElse tokens.Length = 0 Then
            Return False
        End If
        Dim added As Boolean = False
        Dim first As Boolean = True
        Entries.SelectedIndices.Clear()
        For Each token As String In tokens
            ' Values already present are skipped without any error, and they do not count toward
            ' the return value.
            If Entries.ContainsStringValue(token, False) Then
                Continue For
            Else
                If SetDirty Then
                    With Entries
                        .SetSelected(.Add(New WPListItem With {.Value = token, .Bold = True}), True)
                        If first Then
                            ' The list scrolls only to the first added row. Since the selection
                            ' was cleared before the loop, the lowest selected index is that first
                            ' new row. Later rows only extend the multi-selection.
                            .TopIndex = DirectCast(Entries, ListBox).SelectedIndex
                            first = False
                        End If
                    End With
                    ' The matching favorite nodes get ticked. If none exists, a checked favorite
                    ' is created.
                    Favorites_NodeMarkModified(token)
                Else
                    Entries.Items.Add(Entries.Add(New WPListItem With {.Value = token}))
                    Favorites_NodeMarkModified(token)
                End If
            End If
            ' This is reached only for values that were not duplicates. The function returns True
            ' as soon as at least one token was new.
            added = True
        Next
        Return added
    End Function

    ''' <summary>
    ''' Fügt in Entries einen Eintrag hinzu, wenn dieser nicht existiert und success = True.
    ''' </summary>
    ''' <param name="p_Value">einzufügende Zeichenkette</param>
    Public Function AddList(p_Value As String, Optional SetDirty As Boolean = False) As Boolean
        ' A duplicate returns False before the selection is cleared, so the current selection
        ' survives.
        If Entries.ContainsStringValue(p_Value, False) Then Return False
        Entries.SelectedIndices.Clear()
        If SetDirty Then
            With Entries
                .SetSelected(.Add(New WPListItem With {.Value = p_Value, .Bold = True}), True)
                .TopIndex = DirectCast(Entries, ListBox).SelectedIndex
            End With
        Else
            Entries.Items.Add(Entries.Add(New WPListItem With {.Value = p_Value}))
        End If
        ' The favorite is ticked on both paths, whether or not SetDirty is set.
        Favorites_NodeMarkModified(p_Value)
        Return True
    End Function

    ''' <summary>
    ''' Fügt in Entries einen Eintrag aus edit hinzu, wenn dieser nicht existiert und success = True.
    ''' Bei SetDirty wird der Wert in AutoCompleteCustomSource gespeichert.
    ''' </summary>
    ''' <returns>True: Zeile eingefügt, False: Zeile exsitiert schon</returns>
    Public Function AddList(Optional SetDirty As Boolean = False) As Boolean
        With Edit
            ' Empty edit text, or text already in Entries, falls through to False with nothing
            ' changed.
            If .TextLength > 0 Then
                Dim entryText As String = .Text
                If Not Entries.ContainsStringValue(entryText, False) Then
                    Entries.SelectedIndices.Clear()
                    If SetDirty Then
                        Entries.SetSelected(Entries.Add(New WPListItem With {.Value = entryText, .Bold = True}), True)
                        Entries.TopIndex = DirectCast(Entries, ListBox).SelectedIndex
                        ' The edit text is selected so that the next keystroke replaces it.
                        .SelectAll()
                        ' Only the SetDirty path stores the value for autocomplete, and it never
                        ' stores the same value twice.
                        If Not .AutoCompleteCustomSource.Contains(entryText) Then
                            .AutoCompleteCustomSource.Add(entryText)
                        End If
                    Else
                        Entries.Items.Add(Entries.Add(New WPListItem With {.Value = entryText}))
                    End If
                    Favorites_NodeMarkModified(entryText)
                    Return True
                End If
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' Fügt ab idx Daten in Entries ein
    ''' </summary>
    ''' <param name="idx">Anfügungsort in Entries</param>
    ''' <param name="p_Values">Array mit einzufügenden Werten</param>
    Public Function InsertListRange(idx As Integer, p_Values() As String, Optional SetDirty As Boolean = False) As Boolean
        ' Nothing or an empty array returns False.
        If p_Values Is Nothing OrElse p_Values.Length = 0 Then
            Return False
        End If
        Dim inserted As Boolean = False
        Dim first As Boolean = True
        Entries.SelectedIndices.Clear()
        For Each entryText As String In p_Values
            If Entries.ContainsStringValue(entryText, False) Then
                Continue For
            Else
                If SetDirty Then
                    With Entries
                        ' idx is advanced after each insert, so the values keep their order. With
                        ' idx = 2 and values a, b, row 2 becomes a and row 3 becomes b. Skipped
                        ' duplicates do not advance idx.
                        .Insert(idx, New WPListItem With {.Value = entryText, .Bold = True})
                        Favorites_NodeMarkModified(entryText)
                        Entries.SetSelected(idx, True)
                        idx += 1
                    End With
                    If first Then
                        With Entries
                            ' The scroll happens once. The selection was cleared before the loop,
                            ' so SelectedIndex is the first inserted row.
                            .TopIndex = DirectCast(Entries, ListBox).SelectedIndex
                            first = False
                        End With
                    End If
                Else
                    ' Without SetDirty the value takes the same append path as AddList, so idx has
                    ' no effect.
                    Entries.Items.Add(Entries.Add(New WPListItem With {.Value = entryText}))
                    Favorites_NodeMarkModified(entryText)
                End If
            End If
            inserted = True
        Next
        Return inserted
    End Function

    ''' <summary>
    ''' Fügt in Entries einen Eintrag in idx hinzu.
    ''' </summary>
    ''' <param name="idx">Fügt p_Value in Entries an idx ein.</param>
    ''' <param name="p_Value">einzufügender String</param>
    Public Function InsertList(idx As Integer, p_Value As String, Optional SetDirty As Boolean = False) As Boolean
        If Entries.ContainsStringValue(p_Value, False) Then Return False
        Entries.SelectedIndices.Clear()
        ' idx is clamped into the range 0 to Count. With 4 rows, -3 becomes 0 and 10 becomes 4,
        ' which appends.
        If idx < 0 Then
            idx = 0
        End If
        If idx > Entries.Items.Count Then
            idx = Entries.Items.Count
        End If
        If SetDirty Then
            With Entries
                .Insert(idx, New WPListItem With {.Value = p_Value, .Bold = True})
                .SetSelected(idx, True)
                'Grund: 2phasige Kopplung über edit und Entries
                .TopIndex = DirectCast(Entries, ListBox).SelectedIndex
            End With
        Else
            Entries.Items.Add(Entries.Add(New WPListItem With {.Value = p_Value}))
        End If
        Favorites_NodeMarkModified(p_Value)
        Return True
    End Function

    ''' <summary>
    ''' Löscht den Inhalt von edit und Entries
    ''' </summary>
    Public Sub Clear()
        ' No entry remains after this, so every check mark in the tree is cleared with a single
        ' batched repaint.
        Edit.Clear()
        Entries.Clear()
        Favorites_NodesMarkModified(True)
    End Sub

    ''' <summary>
    ''' Ticks every favorite or entry node whose Name equals the text. If there is none, a new
    ''' checked favorite is appended under the first root node. makeVisible scrolls every affected
    ''' node into view.
    ''' </summary>
    Private Sub Favorites_NodeMarkModified(entryText As String, Optional makeVisible As Boolean = False)
        Try
            _Intern = True
            Dim found As TreeNode() = Favorites.Nodes.Find(entryText, True)
            Dim marked As Boolean = False
            ' An empty tree gets a category root, so that Nodes(0) exists when a new favorite has
            ' to be added below. If found is empty but the tree is not, Nodes(0) already exists.
            If found.Length = 0 AndAlso Favorites.Nodes.Count = 0 Then
                Favorites.Nodes.Add(New WPTreeNodeCategory(qi.gdo("")))
            End If
            For Each node As TreeNode In found
                ' A category with the same name does not count as a match. The text still gets its
                ' own favorite node.
                If TypeOf node Is WPTreeNodeCategory Then
                    Continue For
                End If
                If TypeOf node Is WPTreeNodeFavorit Then
                    marked = True
                    With DirectCast(node, WPCheckTreeView.WPTreeNodeCheckEx)
                        .Checked = True
                        If makeVisible Then
                            .EnsureVisible()
                        End If
                    End With
                ElseIf TypeOf node Is WPTreeNodeEntry Then
                    marked = True
                    With DirectCast(node, WPCheckTreeView.WPTreeNodeCheckEx)
                        .Checked = True
                        If makeVisible Then
                            .EnsureVisible()
                        End If
                    End With
                End If
            Next
            ' marked is set only for favorite or entry nodes, so duplicates are avoided. A new
            ' node is created only when no such node carries the name.
            If Not marked Then
                Dim newNode As New WPTreeNodeFavorit(entryText) With {.Checked = True}
                Favorites.Nodes(0).Nodes.Add(newNode)
                If makeVisible Then
                    newNode.EnsureVisible()
                End If
            End If
        Catch ex As Exception
        Finally
            ' _Intern is reset in Finally, so an exception caught above cannot leave it set.
            _Intern = False
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this unchecks every node in the tree. With withUpdate the whole pass
    ''' repaints once instead of once per node.
    ''' </summary>
    Private Sub Favorites_NodesMarkModified(Optional withUpdate As Boolean = True)
        With Favorites
            Try
                If withUpdate Then
                    .SuspendLayout()
                    .BeginUpdate()
                End If
                Favorites_MarkAllModifiedList(.Nodes)
            Finally
                If withUpdate Then
                    .EndUpdate()
                    .ResumeLayout()
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Works depth-first. Each node is unchecked, categories included, and then the method recurses
    ''' into any children.
    ''' </summary>
    Private Sub Favorites_MarkAllModifiedList(nodeList As TreeNodeCollection)
        For Each node As TreeNode In nodeList
            If TypeOf node Is WPCheckTreeView.WPTreeNodeCheckEx Then
                DirectCast(node, WPCheckTreeView.WPTreeNodeCheckEx).Checked = False
            Else
                node.Checked = False
            End If
            If node.Nodes.Count > 0 Then
                Favorites_MarkAllModifiedList(node.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Aufruf kann indirekt über _INIFavorite.SectionAdd erfolgen.
    ''' In Favorites wird die Section (Knoten) eingetragen und falls sie eingerückt ist, ein Favorit in die Section.
    ''' </summary>
    ''' <param name="Value">Section oder Favoriten</param>
    ''' <param name="Select">MouseAction</param>
    Public Function AddFavorite(Value As String, Optional [Select] As Boolean = False) As Boolean
        ' The insert position depends on the selected node. With no selection, the node goes to
        ' index 0 of the section. When a root category is selected, it is appended to that
        ' category. When a child is selected, it goes right after it in the same parent, so a
        ' selection at index 2 gives index 3.
        Dim selected As TreeNode = Favorites.SelectedNode
        Dim section As WPTreeNodeCategory = FavoritesGetFromParent(selected)
        Dim container As TreeNode = Nothing
        Dim index As Integer = 0
        If selected Is Nothing Then
            container = section
        ElseIf selected.Level = 0 Then
            index = section.Nodes.Count
            container = section
        ElseIf selected.Level > 0 Then
            container = selected.Parent
            index = selected.Index + 1
        End If
        ' Find with False looks only at the direct children of the container. Only an existing
        ' WPTreeNodeEntry blocks the add, so a WPTreeNodeFavorit with the same name does not.
        For Each node As TreeNode In container.Nodes.Find(Value, False)
            If TypeOf node Is WPTreeNodeEntry Then
                Return False
            End If
        Next
        Dim favorite As TreeNode
        ' The node type follows the category. If the category has no INI section, a plain favorite
        ' is created. If it is backed by one, an entry is created.
        If section.INISection Is Nothing Then
            favorite = New WPTreeNodeFavorit(Value)
        Else
            favorite = New WPTreeNodeEntry(Value)
        End If
        With Favorites
            Try
                .SuspendLayout()
                .BeginUpdate()
                'Eintrags-Daten einfügen
                container.Nodes.Insert(index, favorite)
            Finally
                .EndUpdate()
                .ResumeLayout()
            End Try
        End With
        ' This runs after the node is already in the tree and outside the update bracket.
        UpdateINIFavorites(section)
        If [Select] Then
            ' Only when [Select] is set does the new node become selected and get scrolled into
            ' view.
            Favorites.SelectedNode = favorite
            favorite.EnsureVisible()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Aufruf indirekt über _INIFavorites.SectionAdd würde eine Endlosschleife initiieren.
    ''' </summary>
    ''' <param name="Category">Kategorie</param>
    ''' <param name="Value">Favorit</param>
    ''' <param name="Select">MouseAction</param>
    Public Function AddFavorite(Category As String, Value As String, Optional [Select] As Boolean = False) As Boolean
        Dim section As WPTreeNodeCategory = Nothing
        ' An invalid section name is rejected before the tree or the INI data is touched.
        If Not INI.FileBase.TestSectionName(Category) Then
            Return False
        End If
        ' Find with False matches only root-level nodes. A category is therefore found only at the
        ' top level, and the first match is used.
        Dim found As TreeNode() = Favorites.Nodes.Find(Category, False)
        For Each node As TreeNode In found
            If TypeOf node Is WPTreeNodeCategory Then
                section = DirectCast(node, WPTreeNodeCategory)
                Exit For
            End If
        Next
        If section Is Nothing Then
            section = New WPTreeNodeCategory(Category)
            Favorites.Nodes.Add(section)
            'Eintrags-Daten anlegen in die Section (normalerweise in die Section-Datei)
            _INIFavorite.SectionAdd(Category, True)
            'Eintrags-Section festlegen
            section.INISection = _INIFavorite.Item(Category, True)
        End If
        ' Only an existing entry directly inside this category makes the call fail.
        For Each node As TreeNode In section.Nodes.Find(Value, False)
            If TypeOf node Is WPTreeNodeEntry Then
                Return False
            End If
        Next
        Dim entryKey As New INI.Key(qi.gdo("0"), Value, qi.gdo(""))
        Dim sectionData As INI.Section = section.INISection
        ' The key goes into the INI section only if the category has one. The tree node is added
        ' in either case.
        If sectionData IsNot Nothing Then
            section.INISection.KeyAdd(entryKey)
        End If
        Dim favorite As New WPTreeNodeEntry(Value)
        ' The node is always appended at the end of the category. Unlike the one-argument
        ' overload, this ignores the tree selection and does not call UpdateINIFavorites.
        section.Nodes.Add(favorite)
        If [Select] Then
            Favorites.SelectedNode = favorite
            favorite.EnsureVisible()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fügt eine Section in Favorites ein, sofern diese noch nicht existiert.
    ''' Eine Favoritenzuweisung zur Section in Entries ist erst über _INI.File.SectionAdd oder _INI.File.KeyAdd ausführbar.
    ''' </summary>
    ''' <param name="Value">Sectionname</param>
    Public Function AddFavoriteSection(Value As String) As Boolean
        Dim section As WPTreeNodeCategory = Nothing
        If Not INI.FileBase.TestSectionName(Value) Then
            Return False
        End If
        ' Find with True searches every level. Any category with this name blocks the add, while
        ' other nodes with the same name do not.
        Dim found As TreeNode() = Favorites.Nodes.Find(Value, True)
        For Each node As TreeNode In found
            If TypeOf node Is WPTreeNodeCategory Then
                Return False
            End If
        Next
        ' The result is a new empty root category plus its INI section. No favorite is added here.
        section = New WPTreeNodeCategory(Value)
        Favorites.Nodes.Add(section)
        'Eintrags-Daten anlegen in die Section (normalerweise in die Section-Datei)
        _INIFavorite.SectionAdd(Value, True)
        'Eintrags-Section festlegen
        section.INISection = _INIFavorite.Item(Value, True)
        Return True
    End Function

End Class
