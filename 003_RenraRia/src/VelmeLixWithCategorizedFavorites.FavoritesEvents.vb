' Event handling for a user control whose tree view holds categories as root nodes
' (WPTreeNodeCategory) with favorites beneath them. Choosing a category, by selection or through
' AutoCompleteSection, marks it green and refills the Edit box's autocomplete list. That list is
' built from the names of the first root's children plus the category's INI section values, and
' FavoritesChanged is raised. Checking a node adds or removes a matching row in Entries. Keys and
' the cmFavorites menu lead to move, indent, outdent, delete, sort and rename. The handlers share
' _ContextNode as the target node, _Intern as a re-entry guard and _AutoCompleteSection as the
' current category name.
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Dialog.Routinen.TreeView.Basic
Imports RenraRia.Enums
Imports RenraRia.MessageBox

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Localization.ILocalizationResource

#Region "Deklarationen"

#Region "Private und Friend"

#Region "EventHandler"
#End Region 'EventHandler

    ''' <summary>
    ''' Delete button; it is enabled together with FavoritesUp and FavoritesDown while a node is
    ''' selected, and all three are disabled when the selection is cleared.
    ''' </summary>
    Friend WithEvents FavoritesDel As System.Windows.Forms.Button

#End Region 'Private und Friend

#End Region 'Deklarationen

#Region "Methoden"

#Region "Öffentlich"

#Region "Auswahl Allgemein"

    ''' <summary>
    ''' Schlüsselfeld für den Autovervollständigungsassistenten
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(String), Nothing)>
    Public Property AutoCompleteSection() As String
        Get
            Return _AutoCompleteSection
        End Get
        Set(ByVal Value As String)
            ' Null or empty values are ignored, so the stored section can never be set back to
            ' empty through this property.
            If String.IsNullOrEmpty(Value) Then Exit Property

            ' An unchanged name does nothing, which also skips the autocomplete rebuild.
            ' Favorites_AfterSelect writes the field directly, so a later set with the same name
            ' returns here.
            If Value.Equals(_AutoCompleteSection) Then Exit Property

            For n As Integer = 0 To Favorites.Nodes.Count - 1
                ' Every root node must be a WPTreeNodeCategory; CType throws InvalidCastException on any
                ' other root.
                With CType(Favorites.Nodes(n), WPTreeNodeCategory)
                    ' Root nodes are matched by Name, not Text. Example: roots "A" and "B" with
                    ' "B" green, set to "A": n=0 turns "A" green and rebuilds the list, and n=1
                    ' resets "B" to Color.Empty.
                    If Value.Equals(.Name) Then
                        ' Green marks the category that is already active. Exiting here also
                        ' leaves the colours of the roots after it unchanged for this call.
                        If .ForeColor = Color.Green Then Exit Property

                        .ForeColor = Color.Green

                        Dim Source As AutoCompleteStringCollection = Edit.AutoCompleteCustomSource

                        ' The list is rebuilt from nothing. It takes the names of the children of
                        ' the first root node, whatever category matched, and then this category's
                        ' INI values are added.
                        Source.Clear()
                        For Each Node As TreeNode In Favorites.Nodes(0).Nodes
                            Source.Add(Node.Name)
                        Next Node
                        Source = Nothing

                        ' A category without an INI section is still marked green and stored, but
                        ' it adds no values and raises no FavoritesChanged.
                        If .INISection IsNot Nothing Then
                            Dim FavoriteList As String() = .INISection.Values

                            Edit.AutoCompleteCustomSource.AddRange(FavoriteList)

                            RaiseEvent FavoritesChanged(Me, .INISection)
                        End If

                        ' The field is only updated on a match; if no root has this name, the
                        ' other roots lose their green mark and the old value stays.
                        _AutoCompleteSection = Value
                    Else
                        If .ForeColor = Color.Green Then .ForeColor = Color.Empty
                    End If
                End With
            Next n
        End Set
    End Property

#End Region 'Auswahl Allgemein

#End Region 'Öffentlich

#End Region 'Methoden

#Region "Ereignismethoden"

#Region "Auswahl Allgemein"

    ''' <summary>
    ''' Kontrollkästchenstatus wurde geändert
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_AfterCheck( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs _
    ) Handles Favorites.AfterCheck
        Const Check As Boolean = True
        Dim Value As String
        Dim Checked As Boolean
        Dim Index As Integer

        ' _Intern is set for the duration of the list update, so any nested AfterCheck raised
        ' meanwhile returns here at once.
        If _Intern Then Exit Sub

        Try
            _Intern = Check

            Value = e.Node.Text
            Checked = e.Node.Checked

            ' Matching is by the node's Text and exact string; FindStringExact returning -1 is
            ' treated as not found.
            If Not Checked Then
                With Me.Entries
                    Index = .FindStringExact(Value)
                    ' The search repeats after each removal because Entries may hold the same text
                    ' more than once; all copies go.
                    Do Until Index = -1
                        .RemoveAt(Index)
                        Index = .FindStringExact(Value)
                    Loop
                End With
            ElseIf Checked = Check Then
                With Me.Entries
                    Index = .FindStringExact(Value)
                    If Index = -1 Then .Add(New WPListItem With {.Value = Value, .Bold = Check})
                End With
            End If
        Finally
            ' The Finally resets the guard even if Entries throws, otherwise every later check
            ' change would be ignored.
            Me._Intern = False
        End Try
    End Sub

    ''' <summary>
    ''' Das Ändern der Kontrollkästchen ist abgeschlossen
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_EndCheck( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs _
    ) Handles Favorites.EndCheck
        ' Marks are re-applied once the check change is complete; the node is then scrolled into
        ' view.
        Me.MarkAllFavorites( _
            False _
        )
        e.Node.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Eine Taste wurde in der Favoritenliste gedrückt
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_KeyDown( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs _
    )
        Const Check As Boolean = True
        With DirectCast(e, System.Windows.Forms.KeyEventArgs)
            ' KeyData includes modifiers, so the Ctrl cases match only Ctrl plus the arrow, not
            ' Ctrl+Shift.
            Select Case .KeyData
                Case Keys.Enter
                    If Me.Favorites.SelectedNode IsNot Nothing Then
                        ' DirectCast requires the selected node to be a WPTreeNodeCheckEx; nodes
                        ' with another display type are left unchanged.
                        If DirectCast(Me.Favorites.SelectedNode, WPCheckTreeView.WPTreeNodeCheckEx).DisplayType = WPCheckTreeView.eDisplayType.CheckBox Then
                            With Me.Favorites
                                DirectCast(.SelectedNode, WPCheckTreeView.WPTreeNodeCheckEx).Checked = DirectCast(Me.Favorites.SelectedNode, WPCheckTreeView.WPTreeNodeCheckEx).Checked Xor Check
                            End With
                        End If
                    End If
                    ' Enter is swallowed even when no node is selected or it has no checkbox.
                    e.SuppressKeyPress = Check
                Case Keys.Delete
                    With Me.Favorites
                        Dim Node As System.Windows.Forms.TreeNode

                        Node = .SelectedNode
                        If Node Is Nothing Then Exit Select

                        ' While a label is being edited, Delete is left to the edit box instead of
                        ' removing the node.
                        If .SelectedNode.IsEditing Then Exit Select

                        ' Passes Nothing here, while the context menu passes _ContextNode.
                        Me.DeleteFavorite(Nothing)
                        e.SuppressKeyPress = Check
                    End With
                Case Keys.Escape, Keys.Back
                    With Me.Favorites
                        If .SelectedNode Is Nothing Then Exit Select
                        If .SelectedNode.IsEditing Then Exit Select

                        ' The buttons are then disabled directly, matching what
                        ' Favorites_AfterSelect does for an empty selection.
                        .SelectedNode = Nothing
                        With Me.FavoritesDel
                            .Enabled = False
                            Me.FavoritesUp.Enabled = False
                            Me.FavoritesDown.Enabled = False
                            e.SuppressKeyPress = Check
                        End With
                    End With
                ' Moving up and down has no selection or edit guard here, unlike indent and
                ' outdent.
                Case Keys.Control + Keys.Down
                    Me.FavoritesMoveEntryDown()
                    e.SuppressKeyPress = Check
                Case Keys.Control + Keys.Up
                    Me.FavoritesMoveEntryUp()
                    e.SuppressKeyPress = Check
                Case Keys.Control + Keys.Left
                    With Me.Favorites
                        If .SelectedNode Is Nothing Then Exit Select
                        If .SelectedNode.IsEditing Then Exit Select

                        Me.OutdentFavorite()
                        e.SuppressKeyPress = Check
                    End With
                Case Keys.Control + Keys.Right
                    With Me.Favorites
                        If .SelectedNode Is Nothing Then Exit Select
                        If .SelectedNode.IsEditing Then Exit Select

                        Me.IndentFavorite()
                        e.SuppressKeyPress = Check
                    End With
                Case Keys.F2
                    ' F2 renames _ContextNode, which may be a right-clicked node rather than the
                    ' selection. LabelEdit must be on before BeginEdit, and the key is not
                    ' suppressed.
                    If Me._ContextNode Is Nothing Then Exit Select
                    Me.Favorites.LabelEdit = Check
                    Me._ContextNode.BeginEdit()
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Der ausgewählte Knoten hat sich geändert
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_AfterSelect( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs _
    ) Handles Favorites.AfterSelect
        ' Selection always becomes the context node, so the menu and F2 act on it until a
        ' right-click or focus change replaces it.
        Me._ContextNode = Me.Favorites.SelectedNode
        ' The buttons need a selected node; the category switch below runs only when a WPTreeNodeCategory was
        ' selected.
        If Me._ContextNode Is Nothing Then
            With Me.FavoritesDel
                .Enabled = False
                Me.FavoritesUp.Enabled = False
                Me.FavoritesDown.Enabled = False
            End With
        Else
            With Me.FavoritesDel
                .Enabled = True
                Me.FavoritesUp.Enabled = True
                Me.FavoritesDown.Enabled = True
            End With
        End If

        ' Selecting a favorite or other non-category node only updates the buttons; the active
        ' category stays as it is.
        Dim Top As WPTreeNodeCategory = TryCast(e.Node, WPTreeNodeCategory)
        If Top Is Nothing Then Exit Sub

        With Me.Favorites
            Try
                ' Layout and painting are held off while colours and lists change; the Finally
                ' always resumes both.
                .SuspendLayout()
                .BeginUpdate()

                ' Only root nodes are reset, since only categories are coloured green.
                For Each uNode As TreeNode In .Nodes
                    If uNode.ForeColor = Color.Green Then uNode.ForeColor = Color.Empty
                Next uNode

                ' The field is written directly, bypassing the property's checks, so a later set
                ' of the same name through AutoCompleteSection returns early.
                Me._AutoCompleteSection = Top.Name

                'Color.Empty ist kein valider Wert, weil "keine Farbe" wird hier durch gar keine Farbe dargestellt
                DirectCast(e.Node, WPTreeNodeCategory).ForeColor = Color.Green

                With Me.Edit
                    Const iIndex As Integer = 0

                    Dim Source As AutoCompleteStringCollection = Me.Edit.AutoCompleteCustomSource

                    ' Same rebuild as in AutoCompleteSection, but FavoritesChanged is raised with
                    ' the tree view as sender instead of the control.
                    Source.Clear()
                    For Each cNode As TreeNode In Me.Favorites.Nodes(iIndex).Nodes
                        Source.Add(cNode.Name)
                    Next cNode
                    Source = Nothing

                    If Top.INISection IsNot Nothing Then
                        Dim FavoriteList As String() = Top.INISection.Values

                        Me.Edit.AutoCompleteCustomSource.AddRange(FavoriteList)

                        RaiseEvent FavoritesChanged(Me.Favorites, Top.INISection)
                    End If

                    Me._AutoCompleteSection = Top.Name
                End With
            Finally
                .EndUpdate()
                .ResumeLayout()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Ein Knoten wurde mit der Maus angeklickt
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_NodeMouseClick( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs _
    ) Handles Favorites.NodeMouseClick
        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Right
                ' Only a right click retargets the context node, so the menu opens for the clicked
                ' node even when another node is selected.
                Me._ContextNode = e.Node
        End Select
    End Sub

    ''' <summary>
    ''' Die Favoritenliste erhält den Fokus
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_Enter( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
    ) Handles Favorites.Enter
        ' Gaining focus resets the context node to the current selection, dropping an earlier
        ' right-click target.
        Me._ContextNode = Me.Favorites.SelectedNode
    End Sub

    ''' <summary>
    ''' Das Bearbeiten des Knotens beginnt
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_BeforeLabelEdit( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.NodeLabelEditEventArgs _
    ) Handles Favorites.BeforeLabelEdit
        Dim Node As System.Windows.Forms.TreeNode = e.Node

        ' The first root node cannot be renamed; LabelEdit is turned off again so a later edit
        ' must re-enable it.
        If Node Is Me.Favorites.Nodes(0) Then
            e.CancelEdit = True
            Me.Favorites.LabelEdit = False
            Exit Sub
        End If

        ' The menu is disabled during editing and re-enabled in Favorites_AfterLabelEdit when the
        ' edit is accepted.
        Me.cmFavorites.Enabled = False
    End Sub

    ''' <summary>
    ''' Das Bearbeiten des Knotens ist abgeschlossen
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub Favorites_AfterLabelEdit( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.NodeLabelEditEventArgs _
    ) Handles Favorites.AfterLabelEdit
        Try
            With e
                Const Check As Boolean = True
                ' Exit Sub still runs the Finally; with CancelEdit false it turns LabelEdit off
                ' and re-enables the menu.
                If .Node Is Nothing Then Exit Sub

                ' Label is Nothing when the edit ended without a new text, so nothing is changed.
                If .Label Is Nothing Then Exit Sub

                If TypeOf .Node Is WPTreeNodeCategory Then
                    Dim Node As WPTreeNodeCategory = CType(.Node, WPTreeNodeCategory)
                    Dim Section As INI.Section

                    Section = Node.INISection
                    ' Categories without an INI section are not renamed in the INI data; the tree
                    ' still applies the new text.
                    If Section Is Nothing Then Exit Sub

                    ' Invalid section names show a message listing the disallowed characters and
                    ' cancel the edit. Because CancelEdit is then true, the Finally leaves
                    ' LabelEdit on and the menu disabled.
                    If Not INI.FileBase.TestSectionName(.Label) Then
                        RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(12), .Label, Environment.NewLine, INI.FileBase.SectionNameInvalidLiterals), _Resources(19), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        .CancelEdit = Check
                        Exit Sub
                    End If

                    ' A name already used by another section is refused the same way.
                    If Me._INIFavorite.SectionExists(.Label) Then
                        RenraRia.MessageBox.Message.Show(Me, String.Format(_Resources(13), .Label, Environment.NewLine), _Resources(19), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        .CancelEdit = Check
                        Exit Sub
                    End If

                    ' Only the INI section is renamed here; Text is applied by the tree view, and
                    ' Name keeps its old value, which AutoCompleteSection matches against.
                    Node.INISection.Name = .Label
                ElseIf TypeOf .Node Is WPTreeNodeFavorit Then
                    ' The tooltip follows the text only while it equals the old text. Example:
                    ' Text "Foo", ToolTipText "Foo", label "Bar" sets all three to "Bar"; a
                    ' different tooltip stays.
                    If .Node.Text = .Node.ToolTipText Then .Node.ToolTipText = .Label

                    .Node.Text = .Label
                    .Node.Name = .Label

                    Dim Node As WPTreeNodeFavorit = CType(.Node, WPTreeNodeFavorit)

                    ' A favorite without a key gets a new one, built from its level, new text and
                    ' tooltip, and its section is reported changed. An existing key only has its
                    ' Value updated, with no notification.
                    If Node.INIKey Is Nothing Then
                        Node.INIKey = New INI.Key(.Node.Level.ToString, .Node.Text, .Node.ToolTipText)
                        Me.OnFavoritesChanged(Me.FromSectionOfNode(.Node))
                    Else
                        Node.INIKey.Value = .Label
                    End If
                Else
                    ' Other node types only change text, name and the tooltip that mirrored the
                    ' text.
                    If .Node.Text = .Node.ToolTipText Then .Node.ToolTipText = .Label

                    .Node.Text = .Label
                    .Node.Name = .Label
                End If
            End With
        Finally
            With CType(e, System.Windows.Forms.NodeLabelEditEventArgs)
                Const Check As Boolean = True
                ' The edit mode and the menu are restored only for an accepted edit.
                If Not .CancelEdit Then
                    Me.Favorites.LabelEdit = Not Check
                    Me.cmFavorites.Enabled = Check
                End If
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Ein Element in einer Liste wurde angeklickt
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    ''' <remarks>Das Menü der Favoritenliste wurde angeklickt.</remarks>
    Private Sub cmFavorites_ItemClicked( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs _
    ) Handles cmFavorites.ItemClicked
        ' The menu is closed first so it does not stay open over a started label edit or a move.
        Me.cmFavorites.Close()
        Const Check As Boolean = True
        If e.ClickedItem Is Me.tsmFavoriteToggleNode Then
            ' Toggle expands or collapses the context node; the Opening handler disables this item
            ' when the node has no children.
            Me._ContextNode.Toggle()
        ElseIf e.ClickedItem Is Me.tsmFavoriteEdit Then
            ' LabelEdit must be switched on before BeginEdit.
            Me.Favorites.LabelEdit = Check
            Me._ContextNode.BeginEdit()
        ElseIf e.ClickedItem Is Me.tsmFavoriteDelete Then
            With Me.Favorites
                Dim Node As System.Windows.Forms.TreeNode

                Node = .SelectedNode
                If Node Is Nothing Then Exit Sub

                ' The guards check the selected node, but the deletion targets _ContextNode.
                If .SelectedNode.IsEditing Then Exit Sub

                Me.DeleteFavorite(Me._ContextNode)
            End With
        ElseIf e.ClickedItem Is Me.tsmFavoriteSortASC Then
            ' After sorting the context node's children, the section owning that node is reported
            ' changed.
            SortByText(Me._ContextNode, False, SortDirection.Asc)

            Me.OnFavoritesChanged(Me.FromSectionOfNode(Me._ContextNode))
        ElseIf e.ClickedItem Is Me.tsmFavoriteSortDSC Then
            SortByText(Me._ContextNode, False, SortDirection.Dsc)

            Me.OnFavoritesChanged(Me.FromSectionOfNode(Me._ContextNode))
        ElseIf e.ClickedItem Is Me.tsmFavoriteUp Then
            ' Move, indent and outdent act on the selection, so the context node is selected
            ' first. This raises Favorites_AfterSelect and may switch the active category.
            If Me.Favorites.SelectedNode IsNot Me._ContextNode Then Me.Favorites.SelectedNode = Me._ContextNode
            Me.FavoritesMoveEntryUp()
        ElseIf e.ClickedItem Is Me.tsmFavoriteDown Then
            If Me.Favorites.SelectedNode IsNot Me._ContextNode Then Me.Favorites.SelectedNode = Me._ContextNode
            Me.FavoritesMoveEntryDown()
        ElseIf e.ClickedItem Is Me.tsmFavoriteIndent Then
            If Me.Favorites.SelectedNode IsNot Me._ContextNode Then Me.Favorites.SelectedNode = Me._ContextNode
            Me.IndentFavorite()
        ElseIf e.ClickedItem Is Me.tsmFavoriteOutdent Then
            If Me.Favorites.SelectedNode IsNot Me._ContextNode Then Me.Favorites.SelectedNode = Me._ContextNode

            Me.OutdentFavorite()
        End If
    End Sub

    ''' <summary>
    ''' Das Menü der Favoritenliste soll angezeigt werden.
    ''' </summary>
    ''' <param name="sender">Objekt, welches das Ereignis hervorgerufen hat.</param>
    ''' <param name="e">Argumente des Ereignisses</param>
    Private Sub cmFavorites_Opening( _
        ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs _
    )
        ' Without a target node the menu is cancelled and not shown.
        If Me._ContextNode Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        With CType(sender, ContextMenuStrip)
            .Text = Me._ContextNode.Text
        End With

        With Me.tsmFavoriteToggleNode
            Const Check As Boolean = True
            ' A node without children gets text resource 0 and a disabled toggle item. An expanded
            ' node gets resource 1, a collapsed one resource 0, and both pre-select the item.
            If Me._ContextNode.Nodes.Count = 0 Then
                .Text = _Resources(0)
                .Enabled = Not Check
            Else
                If Me._ContextNode.IsExpanded = Check Then
                    .Text = _Resources(1)
                    .Enabled = Check
                    .Select()
                Else
                    .Text = _Resources(0)
                    .Enabled = Check
                    .Select()
                End If
            End If
        End With

        With tsmFavoriteEdit
            ' A category can be edited only when it has an INI section; any other node can always
            ' be edited.
            Dim Favorit As WPTreeNodeCategory = TryCast(Me._ContextNode, WPTreeNodeCategory)

            If Favorit IsNot Nothing Then
                Dim Section As INI.Section

                Section = Favorit.INISection
                If Section Is Nothing Then
                    Me.tsmFavoriteEdit.Enabled = False
                Else
                    Me.tsmFavoriteEdit.Enabled = True
                End If
            Else
                .Enabled = True
            End If
        End With
        ' Delete follows the same rule as edit.
        Me.tsmFavoriteDelete.Enabled = Me.tsmFavoriteEdit.Enabled

        ' Sorting needs at least one child.
        If Me._ContextNode.Nodes.Count = 0 Then
            Me.tsmFavoriteSortASC.Enabled = False
            Me.tsmFavoriteSortDSC.Enabled = False
        Else
            Me.tsmFavoriteSortASC.Enabled = True
            Me.tsmFavoriteSortDSC.Enabled = True
        End If

        'Die nächsten zwei Sachen geh(ör)en eigentlich nicht hier her, aber...
        Dim Favorite As WPTreeNodeCategory = TryCast(Me._ContextNode, WPTreeNodeCategory)

        ' Categories move up and down only with an INI section and never indent or outdent.
        If Favorite IsNot Nothing Then
            Dim Section As INI.Section

            Section = Favorite.INISection
            If Section Is Nothing Then
                Me.tsmFavoriteUp.Enabled = False
                Me.tsmFavoriteDown.Enabled = False
            Else
                Me.tsmFavoriteUp.Enabled = True
                Me.tsmFavoriteDown.Enabled = True
            End If

            Me.tsmFavoriteIndent.Enabled = False
            Me.tsmFavoriteOutdent.Enabled = False
        Else
            ' Indenting needs a previous sibling.
            If Me._ContextNode.PrevNode Is Nothing Then
                Me.tsmFavoriteIndent.Enabled = False
            Else
                Me.tsmFavoriteIndent.Enabled = True
            End If

            ' Level 1 is a direct child of a root category, so it cannot be outdented further.
            If Me._ContextNode.Level = 1 Then
                Me.tsmFavoriteOutdent.Enabled = False
            Else
                Me.tsmFavoriteOutdent.Enabled = True
            End If

            Me.tsmFavoriteUp.Enabled = True
            Me.tsmFavoriteDown.Enabled = True
        End If
    End Sub

#End Region 'Auswahl Allgemein

#End Region 'Ereignismethoden

End Class
