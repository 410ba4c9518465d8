' A user control that keeps a text field, an entry list and a favorites tree in step, with buttons
' and shortcuts to add or remove list entries and to add, delete and reorder favorites. Selecting
' a list entry copies its text into the text field and selects the first matching entry or
' favorite node in the tree. F3 steps through further matches. Deleting an entry unchecks every
' tree node with the same key while _Intern is set. Assigning a tooltip object sets the tooltip
' texts of all the child controls, and the texts for the search and special buttons can also be
' changed later.
Imports System.ComponentModel
Imports RenraRia.Dialog


Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Localization.ILocalizationResource

#Region "Steuerelemente"
#End Region

#Region "Member und Events"

    ''' <summary>
    ''' The setter first removes the eleven child controls from the previous tooltip's container,
    ''' then sets texts on the new object; assigning Nothing only removes them.
    ''' </summary>
    <DefaultValue(GetType(Boolean), "True")>
    <Description("Tooltip-Objekt")>
    <Category("Appearance")>
    Public Property ToolTipObject As System.Windows.Forms.ToolTip
        Get
            Return _ToolTipObject
        End Get
        Set(value As System.Windows.Forms.ToolTip)
            If _ToolTipObject IsNot Nothing Then
                With _ToolTipObject.Container
                    .Remove(Edit)
                    .Remove(Entries)
                    .Remove(ListAdd)
                    .Remove(ListDel)
                    .Remove(SeekEntryButton)
                    .Remove(FavoritesAdd)
                    .Remove(FavoritesAddFromList)
                    .Remove(SpecialButton)
                    .Remove(FavoritesDel)
                    .Remove(FavoritesDown)
                    .Remove(FavoritesUp)
                End With
            End If
            _ToolTipObject = value
            If value IsNot Nothing Then
                With _ToolTipObject
                    ' String.Format fills the resource's placeholder with Environment.NewLine, so
                    ' this tooltip spans two lines; FavoritesAdd below is built the same way.
                    .SetToolTip(Edit, String.Format(_Resources(2), Environment.NewLine))
                    ' _ToolTip is read only here, so the ToolTip property must be set before
                    ' ToolTipObject for the list to show it.
                    .SetToolTip(Entries, _ToolTip)
                    .SetToolTip(ListAdd, _Resources(3))
                    .SetToolTip(ListDel, _Resources(4))
                    ' The search button falls back to a resource text when no custom text is set,
                    ' while the special button takes _ToolTipSpecialButton as it is, even when
                    ' empty.
                    If String.IsNullOrEmpty(_ToolTipSearchButton) Then
                        .SetToolTip(SeekEntryButton, _Resources(5))
                    Else
                        .SetToolTip(SeekEntryButton, _ToolTipSearchButton)
                    End If
                    .SetToolTip(FavoritesAdd, String.Format(_Resources(6), Environment.NewLine))
                    .SetToolTip(FavoritesAddFromList, _Resources(7))
                    .SetToolTip(SpecialButton, _ToolTipSpecialButton)
                    .SetToolTip(FavoritesDel, _Resources(8))
                    .SetToolTip(FavoritesDown, _Resources(9))
                    .SetToolTip(FavoritesUp, _Resources(10))
                End With
            End If
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False")>
    <Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
    Public Property AttachMouseWheelRedirector As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            ' Attach or Detach runs only when the value actually changes, so repeated assignments
            ' of the same value never attach the lists twice.
            If (_AttachMouseWheelRedirector <> value) Then
                _AttachMouseWheelRedirector = value
                If (value) Then
                    ' Both the favorites tree and the entry list are attached or detached
                    ' together.
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(Favorites)
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(Entries)
                Else
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Favorites)
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Entries)
                End If
            End If
        End Set
    End Property

    <DefaultValue(GetType(String), "Nothing")>
    <Description("Tooltip-Text für Listbox")>
    <Category("Appearance")>
    Public Property ToolTip As String
        Get
            Return _ToolTip
        End Get
        Set(value As String)
            ' Only the field is stored; an already assigned tooltip object keeps its old list text
            ' until ToolTipObject is assigned again.
            _ToolTip = value
        End Set
    End Property

    <Localizable(True)>
    Public Property ToolTipSpecialButton As String
        Get
            Return _ToolTipSpecialButton
        End Get
        Set(value As String)
            _ToolTipSpecialButton = value
            ' With no tooltip object yet, the text is applied later by the ToolTipObject setter.
            If (_ToolTipObject IsNot Nothing) Then _ToolTipObject.SetToolTip(SpecialButton, _ToolTipSpecialButton)
        End Set
    End Property

    <Localizable(True)>
    Public Property ToolTipSearchButton As String
        Get
            Return _ToolTipSearchButton
        End Get
        Set(value As String)
            _ToolTipSearchButton = value
            ' Applied directly here, so an empty value clears the search tooltip instead of
            ' falling back to the resource text as the ToolTipObject setter does.
            If (_ToolTipObject IsNot Nothing) Then _ToolTipObject.SetToolTip(SeekEntryButton, _ToolTipSearchButton)
        End Set
    End Property

    <Category("Appearance")>
    <Description("Kontextmenü für Textbox")>
    <DefaultValue(GetType(System.Windows.Forms.ContextMenuStrip), "Nothing")>
    Public Property EditContextMenuStrip As System.Windows.Forms.ContextMenuStrip
        Get
            ' Pure pass-through to the text box; the control keeps no copy of the menu.
            Return Edit.ContextMenuStrip
        End Get
        Set(value As System.Windows.Forms.ContextMenuStrip)
            Edit.ContextMenuStrip = value
        End Set
    End Property

    <Localizable(True)>
    Public Property SpecialButtonText As String
        Get
            Return SpecialButton.Text
        End Get
        Set(value As String)
            SpecialButton.Text = value
        End Set
    End Property

    Private Sub Entries_DataChanged(ByVal sender As System.Windows.Forms.Control) Handles Entries.DataChanged
        ' Entry list changes are forwarded as this control's DataChanged, with this control as
        ' sender.
        RaiseEvent DataChanged(Me)
    End Sub

#Region "Neues Eingabefeld mit Button (lang)"

    Public Property ShowSpecialButton As Boolean
        Get
            Return _ShowSpecialButton
        End Get
        Set(ByVal value As Boolean)
            ' The stored flag and the button's visibility are always set together.
            _ShowSpecialButton = value
            SpecialButton.Visible = value
        End Set
    End Property

    Private Sub SpecialButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecialButton.Click
        ' The clicked button is passed on as sender, cast to Control.
        RaiseEvent SpecialButtonClick(DirectCast(sender, Control), e)
    End Sub
#End Region

#Region "Such-Button (lang)"
    Public Property ShowSeekButton As Boolean
        Get
            Return _ShowSeekButton
        End Get
        Set(ByVal value As Boolean)
            _ShowSeekButton = value
            SeekEntryButton.Visible = value
        End Set
    End Property

    Private Sub SeekEntryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SeekEntryButton.Click
        RaiseEvent SearchButtonClick(DirectCast(sender, Control), e)
    End Sub
#End Region
#End Region

#Region "Ressourcen"
#End Region

#Region "Tastatur- und Mausverhalten"
    Private Sub Edit_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Edit.KeyDown
        ' KeyData includes modifiers, so Case Keys.Enter matches only plain Enter, not Shift+Enter
        ' or Ctrl+Enter.
        Select Case e.KeyData
            Case Keys.Enter
                ' While either autocomplete popup is active, Enter is left to it.
                If _AutoComplete IsNot Nothing AndAlso _AutoComplete.Active Then Exit Sub
                If _AutoCompleteExif IsNot Nothing AndAlso _AutoCompleteExif.Active Then Exit Sub
                ' Only when AddList reports success is the key press suppressed and the text
                ' selected, so further typing replaces it.
                If AddList(True) Then
                    e.SuppressKeyPress = True
                    Edit.SelectAll()
                End If
            ' Ctrl+Space opens the main autocomplete only when no popup is active; the key press
            ' is always suppressed, so no space is typed.
            Case Keys.Control Or Keys.Space
                If _AutoComplete IsNot Nothing Then
                    If Not _AutoComplete.Active AndAlso Not _AutoCompleteExif.Active Then _AutoComplete.AutoText(Edit)
                End If
                e.SuppressKeyPress = True
            Case Keys.Escape
                If _AutoComplete IsNot Nothing AndAlso _AutoComplete.Active Then Exit Sub
                If _AutoComplete IsNot Nothing AndAlso _AutoCompleteExif.Active Then Exit Sub
                ' Escape clears the text field and marks the key as handled.
                Edit.Text = ""
                e.Handled = True
            Case Keys.Up, Keys.Down
                If _AutoComplete IsNot Nothing AndAlso _AutoComplete.Active Then Exit Sub
                If _AutoComplete IsNot Nothing AndAlso _AutoCompleteExif.Active Then Exit Sub
                ' Up and Down are passed to this control's own OnKeyDown, then focus is put back
                ' on the sending text box.
                OnKeyDown(e)
                DirectCast(sender, Control).Focus()
            Case Keys.F2
                ' F2 copies the autocomplete source into an array, shows it in EditDialog.EditList
                ' and replaces the whole source with the returned list.
                With Edit.AutoCompleteCustomSource
                    Dim en As IEnumerator = .GetEnumerator
                    Dim li As New List(Of String)
                    While en.MoveNext
                        li.Add(CStr(en.Current))
                    End While
                    .Clear()
                    .AddRange(EditDialog.EditList(FindForm(), li.ToArray, "", Nothing, False, -1, True, False))
                End With
            Case Keys.Control Or Keys.Add
                ' Ctrl with the keypad plus key adds the typed text as a favorite and selects the
                ' text for the next input.
                AddFavoriteFromEdit()
                Edit.SelectAll()
        End Select
    End Sub

    Private Sub Edit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Edit.KeyPress
        ' Without a main autocomplete object no character starts a popup.
        If _AutoComplete Is Nothing Then Exit Sub
        Select Case Asc(e.KeyChar)
            ' Typing the delimiter character starts the main autocomplete, and '%' starts the Exif
            ' autocomplete; both start only with _ReplaceAction set and no popup already open.
            Case (Asc(_AutoComplete.Delimiter))
                If _AutoComplete.Active Then Exit Sub
                If _AutoCompleteExif.Active Then Exit Sub
                If _ReplaceAction Then _AutoComplete.Start(Me.FindForm, Edit, False)
            Case 37 ' %
                If _AutoComplete.Active Then Exit Sub
                If _AutoCompleteExif.Active Then Exit Sub
                If _ReplaceAction Then _AutoCompleteExif.Start(FindForm(), Edit, False)
        End Select
    End Sub

    Private Sub Edit_KeyUp(sender As Object, e As KeyEventArgs) Handles Edit.KeyUp
        Select Case CType(e.KeyData, Keys)
            ' On key release Enter is handled once more with the same AddList call and selection
            ' as in Edit_KeyDown.
            Case Keys.Enter
                If AddList(True) Then
                    e.SuppressKeyPress = True
                    Edit.SelectAll()
                End If
        End Select
    End Sub
#End Region

#Region "Funktionen"
    Private Sub Edit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With CType(sender, TextBox)
            ' An empty text disables both add buttons and any text enables them; the checks skip
            ' assignments that would not change Enabled.
            Select Case CType(.TextLength, Integer)
                Case 0
                    If FavoritesAdd.Enabled Then FavoritesAdd.Enabled = False
                    If ListAdd.Enabled Then ListAdd.Enabled = False
                Case Else
                    If Not FavoritesAdd.Enabled Then FavoritesAdd.Enabled = True
                    If Not ListAdd.Enabled Then ListAdd.Enabled = True
            End Select
        End With
    End Sub

    Private Sub Entries_DataDeleted(ByVal sender As System.Windows.Forms.Control, e As VelmeLix.VelmeLixEventArgs) Handles Entries.DataDeleted
        ' Nodes.Find with searchAllChildren True compares the deleted label with node keys at
        ' every tree level and can return several nodes.
        Dim _FoundNodes() As TreeNode = Favorites.Nodes.Find(e.Label, True)

        If _FoundNodes.Length > 0 Then
            'Checkmark entfernen
            Try
                Favorites.SuspendLayout()
                Favorites.BeginUpdate()
                ' _Intern stays True while the nodes are unchecked and is reset in Finally, even
                ' if unchecking throws.
                _Intern = True

                For Each t As TreeNode In _FoundNodes
                    ' WPTreeNodeCheckEx nodes are unchecked through their own Checked member via
                    ' the cast; all others through TreeNode.Checked.
                    If TypeOf t Is WPCheckTreeView.WPTreeNodeCheckEx Then
                        DirectCast(t, WPCheckTreeView.WPTreeNodeCheckEx).Checked = False
                    Else
                        t.Checked = False
                    End If
                Next
            Finally
                _Intern = False
                Favorites.ResumeLayout()
                Favorites.EndUpdate()
            End Try
        End If
    End Sub

    Private Sub Entries_DataEdited(ByVal sender As System.Windows.Forms.Control, e As VelmeLix.VelmeLixEventArgs) Handles Entries.DataEdited
        ' Any edited entry makes MarkAllFavorites(False) run over all favorites, not just the
        ' edited one.
        MarkAllFavorites(False)
    End Sub

    Private Sub Entries_KeyDown(sender As Object, e As KeyEventArgs) Handles Entries.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Add
                ' Ctrl with the keypad plus key in the list acts like a click on the FavoritesAdd
                ' button.
                FavoritesAdd.PerformClick()
            Case Keys.F3
                ' F3 looks up tree nodes whose key equals the selected entry's text and moves the
                ' tree selection to the next match.
                Dim _NodesFound() As TreeNode = (Favorites.Nodes.Find(Entries.GetItemText(Entries.SelectedItem), True))
                If _NodesFound.Length = 0 Then
                    Favorites.SelectedNode = Nothing
                    FavoritesDel.Enabled = False
                    FavoritesUp.Enabled = False
                    FavoritesDown.Enabled = False
                    Exit Sub
                End If

                'Navigation durch Favoriten und Einträgen in Liste
                Dim _SelEntry As Boolean = False
                Dim _SelNode As Boolean = False
                Dim _ActiveNode As TreeNode = Favorites.SelectedNode
                ' After the active node is found, the next match that is a WPTreeNodeEntry or
                ' WPTreeNodeFavorit gets selected. Example: matches A, B (active), C, with C an
                ' entry node, selects C.
                For findex As Integer = 0 To (_NodesFound.GetUpperBound(0))
                    Select Case True
                        ' This case comes before the identity test, so the active node itself is
                        ' never reselected once _SelEntry is True.
                        Case _SelEntry AndAlso (TypeOf _NodesFound(findex) Is WPTreeNodeEntry OrElse TypeOf _NodesFound(findex) Is WPTreeNodeFavorit)
                            Favorites.SelectedNode = _NodesFound(findex)
                            _NodesFound(findex).EnsureVisible()
                            _SelNode = True
                            Exit For
                        Case _NodesFound(findex) Is _ActiveNode
                            _SelEntry = True
                    End Select
                Next findex

                ' No later match was found, for example when the active node is the last match or
                ' not a match at all; the search then starts again from the first match, so F3
                ' wraps around.
                If Not _SelNode Then
                    _SelEntry = False
                    For Each anode As TreeNode In _NodesFound
                        If TypeOf anode Is WPTreeNodeEntry OrElse TypeOf anode Is WPTreeNodeFavorit Then
                            Favorites.SelectedNode = anode
                            anode.EnsureVisible()
                            _SelEntry = True
                            Exit For
                        End If
                    Next

                    ' No match is an entry or favorite node, so the selection is cleared and the
                    ' favorite buttons that need it are disabled.
                    If Not _SelEntry Then
                        Favorites.SelectedNode = Nothing
                        FavoritesDel.Enabled = False
                        FavoritesUp.Enabled = False
                        FavoritesDown.Enabled = False
                    End If
                End If
        End Select
    End Sub

    Private Sub Entries_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Entries.SelectedIndexChanged
        ' Index -1 means nothing is selected; the text is cleared and every button that needs a
        ' selected entry or node is disabled.
        Select Case Entries.SelectedIndex
            Case -1
                Edit.Clear()
                Favorites.SelectedNode = Nothing
                FavoritesDel.Enabled = False
                FavoritesUp.Enabled = False
                FavoritesDown.Enabled = False
                ListDel.Enabled = False
                FavoritesAddFromList.Enabled = False
                SeekEntryButton.Enabled = False
            Case Else
                ListDel.Enabled = True
                FavoritesAddFromList.Enabled = True
                SeekEntryButton.Enabled = True
                ' The text field always mirrors the selected entry's display text.
                Edit.Text = Entries.GetItemText(Entries.SelectedItem)

                ' Same lookup as for F3, but here the first matching entry or favorite node is
                ' always the one selected.
                Dim _NodesFound() As TreeNode = (Favorites.Nodes.Find(Entries.GetItemText(Entries.SelectedItem), True))
                If _NodesFound.Length = 0 Then
                    Favorites.SelectedNode = Nothing
                    FavoritesDel.Enabled = False
                    FavoritesUp.Enabled = False
                    FavoritesDown.Enabled = False
                    Exit Sub
                End If

                Dim _SelEntry As Boolean = False
                For Each anode As TreeNode In _NodesFound
                    If TypeOf anode Is WPTreeNodeEntry OrElse TypeOf anode Is WPTreeNodeFavorit Then
                        Favorites.SelectedNode = anode
                        anode.EnsureVisible()
                        _SelEntry = True
                        Exit For
                    End If
                Next
                If Not _SelEntry Then
                    Favorites.SelectedNode = Nothing
                    FavoritesDel.Enabled = False
                    FavoritesUp.Enabled = False
                    FavoritesDown.Enabled = False
                End If
        End Select
    End Sub

    Private Sub Entries_SelectionToEdit(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With no selected item the text field is emptied rather than given the text of Nothing.
        If Entries.SelectedItem Is Nothing Then
            Edit.Text = ""
        Else
            Edit.Text = Entries.GetItemText(Entries.SelectedItem)
        End If
    End Sub

#Region "Neuen Eintrag hinzufügen"
    Private Sub ListAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListAdd.Click
        ' The result of AddList is not used here; focus always goes back to the text field.
        AddList(True)
        Edit.Select()
    End Sub

    Private Sub ListDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListDel.Click
        Entries.SelectedItemsDelete()
    End Sub

    Private Sub FavoritesAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritesAdd.Click
        AddFavoriteFromEdit()
        Edit.Select()
    End Sub

    Private Sub FavoritesAddFromList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritesAddFromList.Click
        With Entries
            ' Each selected item is added with AddFavorite(..., False), and MarkAllFavorites runs
            ' once after the loop rather than once per item.
            For Each aitem As RenraRia.Dialog.Routinen.ListBasics.WPListItem In .SelectedItems
                AddFavorite(.GetItemText(aitem), False)
            Next
            MarkAllFavorites(False)
        End With
    End Sub

    Private Sub FavoritesDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritesDel.Click
        DeleteFavorite(Nothing)
    End Sub

    Private Sub FavoritesUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritesUp.Click
        FavoritesMoveEntryUp()
    End Sub

    Private Sub FavoritesDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritesDown.Click
        FavoritesMoveEntryDown()
    End Sub
#End Region
#End Region

End Class
