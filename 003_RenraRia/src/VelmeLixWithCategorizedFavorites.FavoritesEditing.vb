' Implements editing of a favorites TreeView whose top-level nodes are categories bound to
' sections of _INIFavorite, and whose children are entries or nested favorites stored as keys.
' Public methods add, delete, indent, outdent and move nodes in the tree. After each change they
' call UpdateINIFavorites with the owning category that FavoritesGetFromParent finds; it clears
' that section and rewrites its keys depth-first, naming each key by the node's tree level.
' Category 0 cannot be deleted or moved, and nodes moved into or out of it are rebuilt as
' WPTreeNodeEntry or WPTreeNodeFavorit. Tree changes run between BeginUpdate and EndUpdate in
' Try/Finally blocks so the control always resumes drawing.
Imports INI
Imports RenraRia.MessageBox

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits UserControl

    '#################### INTERFACES (fields) ####################

#Region "INTERFACES (fields)"

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### INTERFACES (properties) ####################

#Region "INTERFACES (properties)"

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### INTERFACES (methods) ####################

#Region "INTERFACES (methods)"

#Region "- AddFavoriteFromEdit ()"
    ''' <summary>Adds a new category from the 'Edit' textbox, if no tree node is selected, otherwise a new favorite.
    ''' Returns True, if the operation was successful</summary>
    Public Function AddFavoriteFromEdit() As Boolean
        ' An empty textbox stops the method before the selection is looked at, so neither a
        ' category nor a favorite can be created with an empty name.
        If Edit.TextLength = 0 Then
            'No section name specified --> Abort
            Return False
        Else

            Dim Node As TreeNode = Favorites.SelectedNode
            Dim sSection As String = Edit.Text
            ' With no selected node the text is taken as a new category name; with any node
            ' selected the work goes to AddFavorite and its result is returned unchanged.
            If Node Is Nothing Then
                'No tree node selected
                If Not FileBase.TestSectionName(sSection) Then
                    ' Invalid names are rejected before the INI data is touched; the message lists
                    ' the characters that FileBase reports as invalid.
                    Call Message.Show(String.Format(_Resources(12), sSection, Environment.NewLine, FileBase.SectionNameInvalidLiterals), _Resources(11), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                    Return False
                Else
                    ' An existing section name is refused, so no two categories share one section.
                    If _INIFavorite.SectionExists(sSection) Then
                        Call Message.Show(String.Format(_Resources(13), sSection, Environment.NewLine), _Resources(11), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        Return False
                    Else
                        ' The section is created first so that Item can return it for binding to
                        ' the new node; later edits of this category write through that reference.
                        Call _INIFavorite.SectionAdd(sSection, True)

                        '---------

                        Dim Categorie As New WPTreeNodeCategory(sSection)
                        Categorie.INISection = _INIFavorite.Item(sSection, True)

                        '---------

                        With Favorites
                            ' BeginUpdate stops redrawing while nodes change; Finally ends it even
                            ' if an insert throws, so the tree is not left frozen.
                            Try
                                .SuspendLayout()
                                .BeginUpdate()

                                .Nodes.Add(Categorie)
                                .SelectedNode = Categorie
                                Categorie.EnsureVisible()
                            Finally
                                .EndUpdate()
                                .ResumeLayout()
                            End Try
                        End With

                    End If
                End If

            Else
                Return AddFavorite(sSection, True)

            End If

        End If

        ' Reached only after a new category was added; every failure path has already returned
        ' False.
        Return True
    End Function
#End Region

    '========================================

#Region "- DeleteFavorite ()"
    ''' <summary>Remove a favorite or category from Favorites TreeView</summary>
    Public Function DeleteFavorite(Optional node As TreeNode = Nothing) As Boolean
        ' An explicit node is used first; Nothing falls back to the current selection, and if both
        ' are Nothing no Case matches and the method returns False.
        Dim NodeUp As TreeNode = node
        If node Is Nothing Then
            NodeUp = Favorites.SelectedNode
        End If

        Dim intIndex As Integer

        Select Case True
            Case TypeOf NodeUp Is WPTreeNodeCategory
                ' Category 0 is protected: trying to delete it shows an information message and
                ' returns False.
                If Not (NodeUp.Index = 0) Then
                    Dim Category As WPTreeNodeCategory = CType(NodeUp, WPTreeNodeCategory)
                    ' A category without a bound section has nothing to delete in the INI data, so
                    ' it is refused rather than removed from the tree alone.
                    If Category.INISection Is Nothing Then
                        Call Message.Show(String.Format(_Resources(15), Category.Text), "", eIcon.Information, eButton.Ok, eButton.None, "")
                        Return False
                    End If

                    ' Only Yes deletes; No or Cancel returns False, and any other result leaves
                    ' the Select and ends at the final Return False.
                    Select Case Message.Show(String.Format(_Resources(16), Category.INISection.Name), "", eIcon.Question, eButton.YesNoCancel, eButton.None, "")
                        Case eButton.Yes
                            ' The index is saved before Remove, because after Remove the node is
                            ' no longer in Favorites.Nodes; it is used to pick the next selection.
                            intIndex = NodeUp.Index
                            'Remove INI section
                            Call _INIFavorite.SectionDelete(Category.INISection)
                            'Remove category
                            Call NodeUp.Remove()

                            ' The category that moves into the freed slot is selected, or the new
                            ' last category if the deleted one was last. Example: with categories
                            ' 0 to 3, deleting 3 leaves Count 3, so intIndex 3 >= 3 selects
                            ' Nodes(2); deleting 1 selects the former category 2, now at index 1.
                            ' Category 0 cannot be deleted, so at least one node remains.
                            Select Case True
                                Case intIndex < Favorites.Nodes.Count
                                    NodeUp = Favorites.Nodes(intIndex)
                                Case intIndex >= Favorites.Nodes.Count
                                    NodeUp = Favorites.Nodes(Favorites.Nodes.Count - 1)
                                Case Else
                                    NodeUp = Favorites.Nodes(0)
                            End Select

                            ' Check marks are recomputed after the tree changes and before the new
                            ' selection is set.
                            MarkAllFavorites()

                            Favorites.SelectedNode = NodeUp
                            NodeUp.EnsureVisible()
                            Return True
                        Case eButton.No, eButton.Cancel
                            Return False
                    End Select

                Else
                    Call Message.Show(_Resources(14), "", eIcon.Information, eButton.Ok, eButton.None, "")
                    Return False

                End If

                '--------------------

            Case TypeOf NodeUp Is WPTreeNodeEntry
                ' Entries are removed only from the tree; no INI section is rewritten in this
                ' case.
                intIndex = NodeUp.Index
                Dim Category As WPTreeNodeCategory = TryCast(NodeUp.Parent, WPTreeNodeCategory)
                ' An entry whose parent is not a category is left untouched.
                If Category Is Nothing Then
                    Return False
                End If

                Call NodeUp.Remove()

                ' Selection falls back to the parent category when it has no children left.
                ' Otherwise it goes to the sibling now at the removed index, or to the last child.
                ' Example: removing index 2 of three children leaves Count 2, so the last child,
                ' index 1, is selected.
                Select Case True
                    Case Category.Nodes.Count = 0
                        NodeUp = Category
                    Case intIndex >= Category.Nodes.Count
                        NodeUp = Category.Nodes(Category.Nodes.Count - 1)
                    Case Else
                        NodeUp = Category.Nodes(intIndex)
                End Select

                MarkAllFavorites()

                Favorites.SelectedNode = NodeUp
                NodeUp.EnsureVisible()
                Return True

                '--------------------

            Case TypeOf NodeUp Is WPTreeNodeFavorit
                intIndex = NodeUp.Index
                Dim ParentNode As TreeNode = NodeUp.Parent
                ' The owning category must be found before Remove: a detached node has no Parent,
                ' and FavoritesGetFromParent would then return category 0 instead.
                Dim Category As WPTreeNodeCategory = FavoritesGetFromParent(NodeUp)
                ' A favorite with no parent is not deleted.
                If ParentNode Is Nothing Then
                    Return False
                End If

                'Remove favorite
                Call NodeUp.Remove()
                'Update INI favorites
                Call UpdateINIFavorites(Category)

                ' Remove also drops any favorites nested under the node. UpdateINIFavorites has
                ' just rebuilt the section from the remaining tree, so their keys go too. The next
                ' selection follows the same rule as for entries, relative to the direct parent,
                ' which may itself be a favorite.
                Select Case True
                    Case ParentNode.Nodes.Count = 0
                        NodeUp = ParentNode
                    Case intIndex >= ParentNode.Nodes.Count
                        NodeUp = ParentNode.Nodes(ParentNode.Nodes.Count - 1)
                    Case Else
                        NodeUp = ParentNode.Nodes(intIndex)
                End Select

                MarkAllFavorites()

                Favorites.SelectedNode = NodeUp
                NodeUp.EnsureVisible()
                Return True

        End Select

        ' Reached when no node is given or selected, or when the node is none of the three handled
        ' types.
        Return False
    End Function
#End Region

#Region "- MarkAllFavorites ()"
    ''' <summary>
    ''' Clears the modified marks of all favorites, then calls MarkFavorite with the text of each
    ''' item in the Entries list, so the marks follow the current entries; checked is passed through
    ''' to every call.
    ''' </summary>
    Public Function MarkAllFavorites(Optional checked As Boolean = True) As Boolean
        Try
            Favorites.SuspendLayout()
            Favorites.BeginUpdate()

            ' _Intern stays True for the whole pass and is reset in Finally, even if MarkFavorite
            ' throws, together with EndUpdate so the tree redraws.
            _Intern = True
            Favorites_NodesMarkModified(False)

            ' With an empty Entries list only the reset of marks is done.
            If Not (Entries.Items.Count = 0) Then
                Dim bReturn As Boolean = False
                Dim bIsFirstTime As Boolean = True

                For Each Item In Entries.Items
                    Dim sText As String = Entries.GetItemText(Item)
                    Call MarkFavorite(sText, checked)
                Next
                Return bReturn
            End If

            Return False
        Finally
            _Intern = False
            Favorites.EndUpdate()
            Favorites.ResumeLayout()
        End Try
    End Function
#End Region

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### METHODES (sub) ####################

#Region "METHODES (sub)"

#Region "- IndentFavorite ()"
    ''' <summary>
    ''' Moves the selected favorite under its previous sibling as that sibling's last child, one
    ''' level deeper. Example: with A and B at level 1 in a category, indenting B makes it A's child
    ''' at level 2, and the section is rewritten with key 1 for A and key 2 for B. A first child, a
    ''' selection that is not a favorite, or no selection returns False.
    ''' </summary>
    Public Function IndentFavorite() As Boolean
        Dim Favorite As TreeNode = Favorites.SelectedNode
        Dim PrevFavorite As WPTreeNodeFavorit
        Select Case True
            Case TypeOf Favorite Is WPTreeNodeFavorit
                Dim Node As WPTreeNodeFavorit = CType(Favorite, WPTreeNodeFavorit)

                If Node.PrevNode IsNot Nothing Then
                    ' The previous sibling is cast to a favorite, so the new parent is expected to
                    ' be a favorite node.
                    PrevFavorite = CType(Node.PrevNode, WPTreeNodeFavorit)
                    With Favorites
                        Try
                            .SuspendLayout()
                            .BeginUpdate()
                            ' Remove the current node from the TreeView
                            Call Favorite.Remove()
                            ' The node is detached first because a TreeNode can belong to only one
                            ' Nodes collection at a time.
                            Call PrevFavorite.Nodes.Add(Favorite)
                            Favorites.SelectedNode = Favorite

                            ' The category is looked up after re-parenting, walking up from the
                            ' node's new parent.
                            Call UpdateINIFavorites(FavoritesGetFromParent(Favorite))
                            Favorite.EnsureVisible()
                        Finally
                            .EndUpdate()
                            .ResumeLayout()
                        End Try
                    End With

                    Return True
                End If
        End Select

        Return False
    End Function
#End Region

#Region "- OutdentFavorite ()"
    ''' <summary>
    ''' Moves a nested favorite up one level, inserting it into its grandparent's children right
    ''' after its former parent. Example: favorite B under A, with A at index 2 of the category,
    ''' lands at index 3 of the category. Favorites directly under a category, other node types and
    ''' no selection return False.
    ''' </summary>
    Public Function OutdentFavorite() As Boolean
        Dim Favorite As TreeNode = Favorites.SelectedNode
        Select Case True
            Case TypeOf Favorite Is WPTreeNodeFavorit
                Dim Node As WPTreeNodeFavorit = CType(Favorite, WPTreeNodeFavorit)
                If Not TypeOf Node.Parent Is WPTreeNodeCategory Then
                    ' Index and grandparent are read before Remove; taking B out of A's children
                    ' does not shift A's own index.
                    Dim intIndex As Integer = Node.Parent.Index + 1
                    Dim ParentNode As TreeNode = Node.Parent.Parent

                    With Favorites
                        Try
                            .SuspendLayout()
                            .BeginUpdate()
                            ' Remove the current node from the TreeView
                            Call Favorite.Remove()
                            Call ParentNode.Nodes.Insert(intIndex, Favorite)
                            Favorites.SelectedNode = Favorite

                            Call UpdateINIFavorites(FavoritesGetFromParent(Favorite))
                            Favorite.EnsureVisible()
                        Finally
                            .EndUpdate()
                            .ResumeLayout()
                        End Try
                    End With

                    Return True
                End If
        End Select

        Return False
    End Function
#End Region

    '========================================

#Region "- FavoritesMoveEntryUp ()"
    ''' <summary>
    ''' Moves the selected node one step up. Categories reorder among the top-level nodes with
    ''' wrap-around. Favorites and entries move within their siblings, or, when already first, into
    ''' the nearest visible container above.
    ''' </summary>
    Public Function FavoritesMoveEntryUp() As Boolean
        Dim nodeNew As TreeNode = Favorites.SelectedNode
        Dim intIndex1 As Integer
        If nodeNew Is Nothing Then
            Return False
        End If

        Select Case True
            Case TypeOf nodeNew Is WPTreeNodeCategory
                intIndex1 = nodeNew.Index
                Dim iIndex As Integer = intIndex1

                Select Case True
                    ' Category 0 never moves, and with only categories 0 and 1 there is nothing to
                    ' swap with.
                    Case intIndex1 = 0, intIndex1 = 1 AndAlso intIndex1 = Favorites.Nodes.Count - 1
                        Return False
                    Case Else
                        Select Case True
                            ' Category 1 wraps to the end: iIndex becomes Count and is then
                            ' decremented to Count - 1. Example: with five categories, moving 1 up
                            ' targets 4, and moving 3 up targets 2.
                            Case intIndex1 = 1
                                iIndex = Favorites.Nodes.Count
                        End Select

                        If iIndex > 1 Then
                            iIndex -= 1
                            If iIndex = intIndex1 Then
                                Return False
                            Else
                                ' The INI section is moved to the same index as the node so
                                ' section order follows tree order; this happens before the tree
                                ' itself changes.
                                _INIFavorite.SectionMove(iIndex, CType(nodeNew, WPTreeNodeCategory).INISection)

                                With Favorites
                                    Try
                                        .SuspendLayout()
                                        .BeginUpdate()

                                        .Nodes.Remove(nodeNew)
                                        ' After Remove the collection is one shorter, so inserting
                                        ' at the old Count - 1 appends the category as the last
                                        ' node.
                                        .Nodes.Insert(iIndex, nodeNew)
                                        .SelectedNode = nodeNew

                                        nodeNew.EnsureVisible()
                                    Finally
                                        .EndUpdate()
                                        .ResumeLayout()
                                    End Try
                                End With

                            End If
                        End If
                End Select

                Return True

            ' Favorites and entries share one path; only a move between category 0 and another
            ' category changes the node type.
            Case TypeOf nodeNew Is WPTreeNodeFavorit, TypeOf nodeNew Is WPTreeNodeEntry
                Dim sectItemIsSel As Integer = nodeNew.Index
                Dim sectItemParent As TreeNode = nodeNew.Parent

                '--------------------

                Dim sectItemIsPrevNode As TreeNode = nodeNew.PrevNode

                Select Case True
                    ' A first child has no previous sibling to swap with, so it leaves its current
                    ' container.
                    Case sectItemIsPrevNode Is Nothing

                        ' When the direct parent is a category, the node goes to the end of the
                        ' nearest category above that is expanded or empty. Collapsed categories
                        ' with children are skipped, so the moved node stays visible.
                        If TypeOf sectItemParent Is WPTreeNodeCategory Then
                            intIndex1 = sectItemParent.Index
                            Dim Index As Integer = sectItemParent.Index
                            Index -= 1
                            'Set pointer to next free entry in current level
                            Select Case True
                                ' Starting from category 0 wraps the search to the last category.
                                Case (Index < 0)
                                    Index = Favorites.Nodes.Count - 1
                            End Select

                            'Search entry up
                            Dim iStart As Integer = Index
                            ' Index keeps the node's own category unless the loop finds a target,
                            ' and the loop stops at 0 without wrapping again. Example: with the
                            ' parent at 2 and categories 1 and 0 collapsed and non-empty, Index
                            ' stays 2 and the node moves to the end of its own category.
                            Index = intIndex1
                            For i As Integer = iStart To 0 Step -1
                                If Favorites.Nodes(i).IsExpanded OrElse Favorites.Nodes(i).Nodes.Count = 0 Then
                                    Index = i
                                Else
                                    Continue For

                                End If
                                Exit For
                            Next

                            With Favorites
                                Try
                                    .SuspendLayout()
                                    .BeginUpdate()

                                    ' Index equal to the node's own category means no target was
                                    ' found, so the node cycles to the bottom of its own category.
                                    Select Case (Index = intIndex1)
                                        Case True
                                            ' Remove the current node from the TreeView
                                            sectItemParent.Nodes.Remove(nodeNew)
                                            ' Add it as last entry of the same category
                                            sectItemParent.Nodes.Add(nodeNew)
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))
                                            .SelectedNode = nodeNew

                                        Case Else
                                            ' Remove the current node from the TreeView
                                            sectItemParent.Nodes.Remove(nodeNew)
                                            ' The source section is rewritten as soon as the node
                                            ' is removed, and the target section after the node is
                                            ' added.
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))

                                            Select Case True
                                                ' Leaving category 0 rebuilds the node as a
                                                ' WPTreeNodeFavorit, and entering it rebuilds it as
                                                ' a WPTreeNodeEntry. Only Text, ToolTipText and
                                                ' Checked are copied, so the original object and its
                                                ' child nodes are not carried over.
                                                Case (intIndex1 = 0)
                                                    Dim Favorite As New WPTreeNodeFavorit(nodeNew.Text)
                                                    Favorite.ToolTipText = nodeNew.ToolTipText
                                                    Favorite.Checked = nodeNew.Checked
                                                    nodeNew = Favorite

                                                Case (Index = 0)
                                                    Dim Entry As New WPTreeNodeEntry(nodeNew.Text)
                                                    Entry.ToolTipText = nodeNew.ToolTipText
                                                    Entry.Checked = nodeNew.Checked
                                                    nodeNew = Entry
                                            End Select

                                            '--------------------

                                            sectItemParent = .Nodes(Index)
                                            'Move it to the end of the previous category
                                            sectItemParent.Nodes.Add(nodeNew)
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))
                                            .SelectedNode = nodeNew

                                    End Select
                                Finally
                                    .EndUpdate()
                                    .ResumeLayout()
                                End Try

                                nodeNew.EnsureVisible()
                                Return True
                            End With

                        Else
                            ' For a nested node, the parent's earlier siblings are searched upward
                            ' for one that is expanded or has no children.
                            Dim sectItemGrandParent As TreeNode = sectItemParent.Parent
                            Dim bFound As Boolean = False

                            'Search entry up
                            For i As Integer = sectItemParent.Index - 1 To 0 Step -1
                                If sectItemGrandParent.Nodes(i).IsExpanded OrElse sectItemGrandParent.Nodes(i).Nodes.Count = 0 Then
                                    bFound = True
                                    sectItemParent = sectItemGrandParent.Nodes(i)
                                    ' -1 marks that the node is appended as the last child of the
                                    ' found sibling; when no such sibling exists, 0 inserts it as
                                    ' the first child of the grandparent.
                                    sectItemIsSel = -1
                                    Exit For
                                End If
                            Next

                            If Not bFound Then
                                sectItemParent = sectItemGrandParent
                                sectItemIsSel = 0
                            End If

                            With Favorites
                                Try
                                    .SuspendLayout()
                                    .BeginUpdate()

                                    ' Remove the current node from the TreeView
                                    nodeNew.Remove()
                                    If sectItemIsSel = -1 Then
                                        sectItemParent.Nodes.Add(nodeNew)
                                    Else
                                        sectItemParent.Nodes.Insert(sectItemIsSel, nodeNew)
                                    End If
                                    .SelectedNode = nodeNew
                                Finally
                                    .EndUpdate()
                                    .ResumeLayout()
                                End Try

                                nodeNew.EnsureVisible()
                            End With

                            ' The owning category is looked up from the node's new position; moves
                            ' between nesting levels keep the node inside the same category.
                            UpdateINIFavorites(FavoritesGetFromParent(nodeNew))

                            Return True
                        End If

                    Case Else
                        'Move favorite up
                        With Favorites
                            Try
                                .SuspendLayout()
                                .BeginUpdate()

                                sectItemParent.Nodes.Remove(nodeNew)
                                ' Removing the node shifts nothing before it, so index - 1 places
                                ' it just above its former previous sibling. Example: a node at
                                ' index 2 ends at index 1.
                                sectItemParent.Nodes.Insert(sectItemIsSel - 1, nodeNew)
                                .SelectedNode = nodeNew
                            Finally
                                .EndUpdate()
                                .ResumeLayout()
                            End Try

                            nodeNew.EnsureVisible()
                        End With

                        ' sectItemParent is still the node's direct parent, and walking up from it
                        ' reaches the owning category.
                        UpdateINIFavorites(FavoritesGetFromParent(sectItemParent))

                        Return True
                End Select
        End Select

        Return False
    End Function
#End Region

#Region "- FavoritesMoveEntryDown ()"
    ''' <summary>
    ''' Mirrors FavoritesMoveEntryUp. Categories step down, and the last one wraps to index 1.
    ''' Favorites and entries step down among their siblings, or, when last, move to the top of the
    ''' nearest visible container below.
    ''' </summary>
    Public Function FavoritesMoveEntryDown() As Boolean
        Dim nodeNew As TreeNode = Favorites.SelectedNode
        Dim intIndex1 As Integer
        If nodeNew Is Nothing Then
            Return False
        End If

        Select Case True
            Case TypeOf nodeNew Is WPTreeNodeCategory
                intIndex1 = nodeNew.Index
                Dim iIndex As Integer = intIndex1

                Select Case True
                    ' Category 0 stays fixed here too, and with only categories 0 and 1 there is
                    ' nothing to swap with.
                    Case intIndex1 = 0, intIndex1 = 1 AndAlso intIndex1 = Favorites.Nodes.Count - 1
                        Return False
                    Case Else
                        Select Case True
                            ' The last category wraps: iIndex is set to 0 and incremented to 1,
                            ' placing it right after the fixed category. Example: with five
                            ' categories, moving 4 down targets 1, and moving 2 down targets 3.
                            Case intIndex1 = Favorites.Nodes.Count - 1
                                iIndex = 0
                        End Select

                        If iIndex < Favorites.Nodes.Count - 1 Then
                            iIndex += 1
                            If iIndex = intIndex1 Then
                                Return False
                            Else
                                _INIFavorite.SectionMove(iIndex, CType(nodeNew, WPTreeNodeCategory).INISection)

                                With Favorites
                                    Try
                                        .SuspendLayout()
                                        .BeginUpdate()

                                        .Nodes.Remove(nodeNew)
                                        ' The insert goes into the shortened collection. Example:
                                        ' moving category 2 of five down removes it, leaving four,
                                        ' and inserts it at 3, after the former category 3.
                                        .Nodes.Insert(iIndex, nodeNew)
                                        .SelectedNode = nodeNew

                                        nodeNew.EnsureVisible()
                                    Finally
                                        .EndUpdate()
                                        .ResumeLayout()
                                    End Try
                                End With

                            End If
                        End If

                End Select

                Return True

            Case TypeOf nodeNew Is WPTreeNodeFavorit, TypeOf nodeNew Is WPTreeNodeEntry
                Dim sectItemIsSel As Integer = nodeNew.Index
                Dim sectItemParent As TreeNode = nodeNew.Parent

                '--------------------

                Dim sectItemIsNextNode As TreeNode = nodeNew.NextNode

                Select Case True
                    ' A last child has no next sibling to swap with, so it leaves its current
                    ' container.
                    Case sectItemIsNextNode Is Nothing

                        ' When the parent is a category, the node moves to the top of the next
                        ' category below that is expanded or empty.
                        If TypeOf sectItemParent Is WPTreeNodeCategory Then
                            intIndex1 = sectItemParent.Index
                            Dim Index As Integer = sectItemParent.Index
                            Index += 1
                            'Set pointer to next free entry in current level
                            Select Case True
                                ' Past the last category the search starts again at category 0.
                                Case (Index > Favorites.Nodes.Count - 1)
                                    Index = 0
                            End Select

                            'Search entry down
                            For i As Integer = Index To Favorites.Nodes.Count - 1
                                ' The forward search stops at the last category without wrapping
                                ' again. The first expanded or empty category wins; if none
                                ' qualifies, Index keeps its starting value, the category after
                                ' the parent or category 0.
                                If Favorites.Nodes(i).IsExpanded OrElse Favorites.Nodes(i).Nodes.Count = 0 Then
                                    Index = i
                                Else
                                    Continue For

                                End If
                                Exit For
                            Next

                            With Favorites
                                Try
                                    .SuspendLayout()
                                    .BeginUpdate()

                                    ' Index can equal the node's own category only after the
                                    ' search wrapped to 0 and reached it again; the node then
                                    ' moves to the top of its own category.
                                    Select Case (Index = intIndex1)
                                        Case True
                                            ' Remove the current node from the TreeView
                                            sectItemParent.Nodes.Remove(nodeNew)
                                            ' Add it as first entry of the same category
                                            sectItemParent.Nodes.Insert(0, nodeNew)
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))
                                            .SelectedNode = nodeNew

                                        Case Else
                                            ' Remove the current node from the TreeView
                                            sectItemParent.Nodes.Remove(nodeNew)
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))

                                            Select Case True
                                                ' A node leaving category 0 becomes a favorite and
                                                ' one entering it becomes an entry, as when moving
                                                ' up, with only text, tooltip and check state
                                                ' copied.
                                                Case (intIndex1 = 0)
                                                    Dim Favorite As New WPTreeNodeFavorit(nodeNew.Text)
                                                    Favorite.ToolTipText = nodeNew.ToolTipText
                                                    Favorite.Checked = nodeNew.Checked
                                                    nodeNew = Favorite

                                                Case (Index = 0)
                                                    Dim Entry As New WPTreeNodeEntry(nodeNew.Text)
                                                    Entry.ToolTipText = nodeNew.ToolTipText
                                                    Entry.Checked = nodeNew.Checked
                                                    nodeNew = Entry
                                            End Select

                                            '--------------------

                                            sectItemParent = .Nodes(Index)
                                            'Move it to the first entry of the next category
                                            sectItemParent.Nodes.Insert(0, nodeNew)
                                            UpdateINIFavorites(CType(sectItemParent, WPTreeNodeCategory))
                                            .SelectedNode = nodeNew

                                    End Select
                                Finally
                                    .EndUpdate()
                                    .ResumeLayout()
                                End Try

                                nodeNew.EnsureVisible()
                                Return True
                            End With

                        Else
                            ' For a nested node, later siblings of the parent are searched for one
                            ' that is expanded or childless, and the node becomes its first child.
                            Dim sectItemGrandParent As TreeNode = sectItemParent.Parent
                            Dim bFound As Boolean = False

                            'Search entry down
                            For i As Integer = sectItemParent.Index + 1 To sectItemGrandParent.Nodes.Count - 1
                                If sectItemGrandParent.Nodes(i).IsExpanded OrElse sectItemGrandParent.Nodes(i).Nodes.Count = 0 Then
                                    bFound = True
                                    sectItemParent = sectItemGrandParent.Nodes(i)
                                    sectItemIsSel = 0
                                    Exit For
                                End If
                            Next

                            ' With no such sibling the node is outdented into the grandparent
                            ' right after its former parent; the index is read before
                            ' sectItemParent is replaced.
                            If Not bFound Then
                                sectItemIsSel = sectItemParent.Index + 1
                                sectItemParent = sectItemGrandParent
                            End If

                            With Favorites
                                Try
                                    .SuspendLayout()
                                    .BeginUpdate()

                                    ' Remove the current node from the TreeView
                                    nodeNew.Remove()
                                    If sectItemIsSel = -1 Then
                                        sectItemParent.Nodes.Add(nodeNew)
                                    Else
                                        sectItemParent.Nodes.Insert(sectItemIsSel, nodeNew)
                                    End If
                                    .SelectedNode = nodeNew
                                Finally
                                    .EndUpdate()
                                    .ResumeLayout()
                                End Try

                                nodeNew.EnsureVisible()
                            End With

                            UpdateINIFavorites(FavoritesGetFromParent(nodeNew))

                            Return True
                        End If

                    Case Else
                        'Move favorite down
                        With Favorites
                            Try
                                .SuspendLayout()
                                .BeginUpdate()

                                sectItemParent.Nodes.Remove(nodeNew)
                                ' After removal the former next sibling sits at the node's old
                                ' index, so inserting at index + 1 puts the node just after it.
                                ' Example: a node at index 1 ends at index 2.
                                sectItemParent.Nodes.Insert(sectItemIsSel + 1, nodeNew)
                                .SelectedNode = nodeNew
                            Finally
                                .EndUpdate()
                                .ResumeLayout()
                            End Try

                            nodeNew.EnsureVisible()
                        End With

                        UpdateINIFavorites(FavoritesGetFromParent(sectItemParent))

                        Return True
                End Select
        End Select

        Return False
    End Function
#End Region

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### METHODES (function) ####################

#Region "METHODES (function)"

#Region "- UpdateINIFavorites ()"
    ''' <summary>
    ''' Rebuilds a category's INI section from its tree. The section is cleared and every descendant
    ''' is re-added depth-first, parents before children, so key order follows display order.
    ''' Returns False without changes when the category has no section.
    ''' </summary>
    Private Function UpdateINIFavorites(node As WPTreeNodeCategory) As Boolean
        If (node.INISection Is Nothing) Then Return False

        Dim Section As Section = node.INISection
        If (Section Is Nothing) Then Return False
        Call Section.Clear()

        ' Only direct children are iterated here; AddINIKeys recurses into deeper levels.
        For Each child As WPTreeNodeFavorit In node.Nodes
            AddINIKeys(child, Section)
        Next

        Return True
    End Function
#End Region

#Region "- AddINIKeys ()"
    ''' <summary>
    ''' Writes one key per node, named by the node's tree Level so that depth survives in the flat
    ''' section. Example: a category's child has Level 1 and a favorite nested in it has Level 2,
    ''' giving keys named 1 and then 2.
    ''' </summary>
    Private Sub AddINIKeys(Node As WPTreeNodeFavorit, Section As Section)
        ' An existing key object is reused and only its Name is updated, because a move can change
        ' the node's depth; a node without one gets a new key built from Text and ToolTipText and
        ' stored on the node.
        If Node.INIKey Is Nothing Then
            Node.INIKey = New Key(Node.Level.ToString(), Node.Text, Node.ToolTipText)
        Else
            Node.INIKey.Name = Node.Level.ToString()
        End If
        Section.KeyAdd(Node.INIKey)

        If Node.Nodes.Count = 0 Then Return

        For Each child As WPTreeNodeFavorit In Node.Nodes
            AddINIKeys(child, Section)
        Next
    End Sub
#End Region

#Region "- FavoritesGetFromParent ()"
    ''' <summary>
    ''' Finds the category that owns a node by walking up Parent links. A category returns itself.
    ''' Nothing, a node with no parent, or a chain that ends without a category all fall back to
    ''' category 0.
    ''' </summary>
    Private Function FavoritesGetFromParent(node As TreeNode) As WPTreeNodeCategory
        Select Case True
            Case node Is Nothing
                Return CType(Favorites.Nodes(0), WPTreeNodeCategory)

            Case TypeOf node Is WPTreeNodeCategory
                Return CType(node, WPTreeNodeCategory)

            Case Else
                Dim ParentNode As TreeNode = node.Parent

                Select Case True
                    Case ParentNode Is Nothing
                        Return CType(Favorites.Nodes(0), WPTreeNodeCategory)

                    Case Else
                        Do Until TypeOf ParentNode Is WPTreeNodeCategory
                            Select Case True
                                Case ParentNode Is Nothing
                                    Return CType(Favorites.Nodes(0), WPTreeNodeCategory)
                            End Select
                            ParentNode = ParentNode.Parent
                        Loop

                End Select

                Dim sectNode As WPTreeNodeCategory = CType(ParentNode, WPTreeNodeCategory)
                Return sectNode
        End Select
    End Function
#End Region

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### EVENTS ####################

#Region "EVENTS"

#Region "- Favorites_MouseDown ()"
    ''' <summary>
    ''' Records a drag start rectangle only when the press lands inside the selected node's bounds;
    ''' clicks elsewhere, or with no selection, leave _dragBoxFromMouseDown as it was.
    ''' </summary>
    Private Sub Favorites_MouseDown(sender As Object, e As MouseEventArgs) Handles Favorites.MouseDown
        Dim Node As TreeNode = CType(sender, TreeView).SelectedNode
        If Node Is Nothing Then Return

        If Node.Bounds.Contains(e.Location) Then
            Me._dragBoxFromMouseDown = RenraRia.Dialog.Routinen.DragDrop.GetDragBoxFromMouseDown(CType(sender, TreeView), e)
        End If
    End Sub
#End Region

#End Region

    '************************************************************
    '************************************************************
    '************************************************************

    '#################### RESSOURCEN ####################

#Region "RESSOURCEN"
#End Region

End Class
