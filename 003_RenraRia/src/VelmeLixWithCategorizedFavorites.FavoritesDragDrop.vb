#Region " Namespaces "

Imports System.Windows.Forms
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Microsoft.WindowsAPICodePack.Shell
Imports WPLocalization = RenraRia.Localization
Imports WPMessageBox = RenraRia.MessageBox

#End Region ' Namespaces

Partial Public Class VelmeLixWithCategorizedFavorites
    Inherits UserControl

#Region " Variables & Constants "

#End Region ' Variables & Constants

#Region " Events "

#Region " Favorites.DragDrop "

    ''' <summary>
    ''' Handles a drop on the favorites tree. It finds the node under the cursor and its category,
    ''' reads the dragged node or URL text from the drag data, and branches on copy or move and on
    ''' the drop position (next sibling or first child). It also branches on whether the target
    ''' category is the first one, then inserts nodes, selects the result and re-marks the
    ''' categories it touched.
    ''' </summary>
    Private Sub Favorites_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles Favorites.DragDrop
        ' When TestDragFeature rejects the drop, the handler leaves before the Try block, so the
        ' draw-mode reset and the re-marking in Finally do not run in that case.
        If Not TestDragFeature(DirectCast(sender, TreeView), e) Then Exit Sub

        ' Declared outside the Try so the Finally block can tell a drop that carried a tree node
        ' from one that carried only text.
        Dim objSourceNode As TreeNode = Nothing
        Try
            ' DropTarget
            Dim objDestinationTreeView As TreeView = DirectCast(sender, TreeView)
            ' A non-empty rectangle means a drop line is still painted. Invalidating just that
            ' area and calling Update repaints it at once, before the tree changes. Resetting the
            ' field to Rectangle.Empty keeps a later drop from repainting the same area again.
            If _DragTreeViewLineRectangle <> Rectangle.Empty Then
                objDestinationTreeView.Invalidate(_DragTreeViewLineRectangle)
                _DragTreeViewLineRectangle = Rectangle.Empty
                objDestinationTreeView.Update()
            End If
            ' Drag coordinates are in screen space, so they are converted to client coordinates
            ' first. GetNodeAt yields Nothing when no node lies under the cursor, which the check
            ' further down handles.
            Dim objDestinationNode As TreeNode = objDestinationTreeView.GetNodeAt(objDestinationTreeView.PointToClient(New Point(e.X, e.Y)))
            ' This category node decides below whether the drop goes to the first category (index
            ' 0) or to another one, and it is the category re-marked after inserts into other
            ' categories.
            Dim objDestinationCategoryNode As WPTreeNodeCategory = FavoritesGetFromParent(objDestinationNode)

            ' DragNode
            ' Try to get new-style of FavoritesDragDropTreeView
            objSourceNode = CType(e.Data.GetData(GetType(WPTreeNodeFavorit)), TreeNode)
            ' GetData returns Nothing when the requested format is absent, so the second lookup
            ' runs only when no WPTreeNodeFavorit was found. If neither node type is present, the
            ' drop carries only text and objSourceNode stays Nothing.
            If objSourceNode Is Nothing Then
                ' Try to get old-style of FavoritesTreeView
                objSourceNode = CType(e.Data.GetData(GetType(WPTreeNodeEntry)), TreeNode)
            End If
            ' Get the URL (favorite)
            Dim strSourceURL As String = CType(e.Data.GetData(DataFormats.UnicodeText), String)
            ' Old-style
            If strSourceURL Is Nothing AndAlso objSourceNode IsNot Nothing Then strSourceURL = objSourceNode.Text

            ' Checked after the data is read but before any change. With the effect set to None,
            ' the Finally block skips the full re-marking.
            If objDestinationNode Is Nothing Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            ' The effect chosen during the drag decides the path. Copy leaves the source where it
            ' is, Move takes it out of its old place, and any other effect returns without
            ' touching the tree.
            Select Case e.Effect
                Case DragDropEffects.Copy
                    ' The position recorded in _DragPos during the drag selects how the new node
                    ' is placed relative to the target.
                    Select Case _DragPos
                        Case DropPosition.[Nothing]
                            ' With no valid position, the drop is reported as None and nothing is
                            ' inserted.
                            e.Effect = DragDropEffects.None

                        ' Down places the new node as the next sibling of the target, at the
                        ' target's index plus one in the same collection.
                        Case DropPosition.Down
                            ' Cannot add sibling as first item under root-node
                            If TypeOf objDestinationNode Is WPTreeNodeCategory Then
                                ' Refusing here also means the Finally block sees None and skips
                                ' the full re-marking.
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            ' Read before any insert. For example, a target at index 3 gets the
                            ' new node at index 4.
                            Dim intIndex As Integer = objDestinationNode.Index
                            ' Index 0 picks the first category, where WPTreeNodeEntry nodes are
                            ' inserted straight into the category's collection. Any other category
                            ' gets WPTreeNodeFavorit nodes inserted into the target's parent
                            ' collection.
                            Dim intCategoryIndex As Integer = objDestinationCategoryNode.Index

                            ' Add favorite to root-node
                            If intCategoryIndex = 0 Then
                                ' A source node with children is copied as one WPTreeNodeEntry
                                ' carrying only its text and check state. Its subnodes are added
                                ' only if the user answers Yes.
                                If objSourceNode IsNot Nothing AndAlso objSourceNode.Nodes.Count > 0 Then
                                    ' Drop favorite
                                    Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                    objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewNode)
                                    ' The question text comes from _Resources(17). Only a Yes
                                    ' answer copies the subnodes.
                                    If WPMessageBox.Message.Show(Me, _Resources(17), cStrings.Question, WPMessageBox.eIcon.Question, WPMessageBox.eButton.YesNo, WPMessageBox.eButton.None, "") = WPMessageBox.eButton.Yes Then
                                        Dim nodColl As List(Of TreeNode) = RekursivSubNodes(objSourceNode)
                                        ' Counting starts at 2 because the copied parent sits at
                                        ' intIndex + 1. With the target at index 3, the parent
                                        ' lands at 4 and the subnodes at 5, 6 and so on. They keep
                                        ' the order RekursivSubNodes returns and all become flat
                                        ' siblings in the category.
                                        Dim i As Integer = 2
                                        For Each objChildNode As TreeNode In nodColl
                                            ' Each subnode is copied by text and check state only,
                                            ' so the copies carry no children of their own.
                                            objDestinationCategoryNode.Nodes.Insert(intIndex + i, New WPTreeNodeEntry(objChildNode.Text) With {.Checked = objChildNode.Checked})
                                            i += 1
                                        Next
                                    End If
                                    ' The copied parent, not its last subnode, ends up selected
                                    ' and scrolled into view.
                                    objDestinationTreeView.SelectedNode = objNewNode
                                    objNewNode.EnsureVisible()
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Holds the node inserted last. Because the loop walks
                                    ' backward, that is the node for the first URL in the text,
                                    ' and it is the one selected.
                                    Dim objLastNewURLNode As WPTreeNodeEntry = Nothing
                                    Dim intEndIndex As Integer
                                    ' Walking the pieces from last to first while always inserting
                                    ' at intIndex + 1 keeps the original order. For pieces A, B, C
                                    ' and a target at index 3, C goes to 4, then B pushes it to 5,
                                    ' then A pushes both, giving A, B, C at 4, 5, 6.
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeEntry(strURLs(intEndIndex))
                                        objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objLastNewURLNode)
                                    Next
                                    ' Stays Nothing only when the split left no pieces, because
                                    ' RemoveEmptyEntries dropped them all. In that case nothing is
                                    ' selected.
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewNode As New WPTreeNodeEntry(strSourceURL)
                                    ' Text without the separator becomes a single entry right
                                    ' after the target.
                                    objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewNode)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                    objNewNode.EnsureVisible()
                                End If
                            Else
                                ' Add favorite to a category
                                If objSourceNode IsNot Nothing Then
                                    ' A favorite node is cloned, so the copy leaves the original
                                    ' in place. The clone goes after the target in the target's
                                    ' parent collection.
                                    If TypeOf objSourceNode Is WPTreeNodeFavorit Then
                                        Dim objNewNode = CType(objSourceNode.Clone(), WPTreeNodeFavorit)
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objNewNode)
                                        objDestinationTreeView.SelectedNode = objNewNode
                                        objNewNode.EnsureVisible()
                                    Else
                                        ' Drop new URL
                                        Dim objNewNode As New WPTreeNodeFavorit(strSourceURL) With {.Checked = objSourceNode.Checked}
                                        ' Any other source node type is rebuilt as a
                                        ' WPTreeNodeFavorit from the URL text, keeping only the
                                        ' source's check state. That text is the source node's own
                                        ' text when the drag carried no Unicode text.
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objNewNode)
                                        objDestinationTreeView.SelectedNode = objNewNode
                                        objNewNode.EnsureVisible()
                                    End If
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Same backward insertion as for the first category, but the
                                    ' pieces become WPTreeNodeFavorit nodes in the target's parent
                                    ' collection.
                                    Dim objLastNewURLNode As WPTreeNodeFavorit = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeFavorit(strURLs(intEndIndex))
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewURLNode As New WPTreeNodeFavorit(strSourceURL)
                                    ' After any of these inserts into a category other than the
                                    ' first, MarkURL runs once on the target category.
                                    objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objNewURLNode)
                                    objDestinationTreeView.SelectedNode = objNewURLNode
                                    objNewURLNode.EnsureVisible()
                                End If
                                ' Mark all URL's outside current frame
                                MarkURL(objDestinationCategoryNode)
                            End If

                        ' Right puts the new node at the front of a collection. In the first
                        ' category that is the category itself, and in any other category it is
                        ' the target node's own children.
                        Case DropPosition.Right
                            Dim intCategoryIndex As Integer = objDestinationCategoryNode.Index
                            ' Add favorite to root-node
                            If intCategoryIndex = 0 Then
                                ' As in the sibling case, a source with children is copied as one
                                ' entry, and its subnodes only after a Yes answer.
                                If objSourceNode IsNot Nothing AndAlso objSourceNode.Nodes.Count > 0 Then
                                    ' Drop favorite
                                    Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                    ' Unlike the sibling drop, the copied parent is appended at
                                    ' the end of the first category.
                                    objDestinationCategoryNode.Nodes.Add(objNewNode)
                                    If WPMessageBox.Message.Show(Me, _Resources(17), cStrings.Question, WPMessageBox.eIcon.Question, WPMessageBox.eButton.YesNo, WPMessageBox.eButton.None, "") = WPMessageBox.eButton.Yes Then
                                        Dim nodColl As List(Of TreeNode) = RekursivSubNodes(objSourceNode)
                                        ' The subnodes are inserted from index 1 upward, so they
                                        ' land near the top of the category rather than beside the
                                        ' appended parent.
                                        Dim i As Integer = 1
                                        For Each objChildNode As TreeNode In nodColl
                                            objDestinationCategoryNode.Nodes.Insert(i, New WPTreeNodeEntry(objChildNode.Text) With {.Checked = objChildNode.Checked})
                                            i += 1
                                        Next
                                    End If
                                    objDestinationTreeView.SelectedNode = objNewNode
                                    objNewNode.EnsureVisible()
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    Dim objLastNewURLNode As WPTreeNodeEntry = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeEntry(strURLs(intEndIndex))
                                        ' Inserting every piece at 0 from last to first leaves
                                        ' them at the front of the category in their original
                                        ' order.
                                        objDestinationCategoryNode.Nodes.Insert(0, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewNode As New WPTreeNodeEntry(strSourceURL)
                                    ' A single URL entry goes to index 0 of the first category.
                                    objDestinationCategoryNode.Nodes.Insert(0, objNewNode)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                End If
                            Else
                                ' Add favorite to a category
                                If objSourceNode IsNot Nothing Then
                                    If TypeOf objSourceNode Is WPTreeNodeFavorit Then
                                        Dim objNewNode = CType(objSourceNode.Clone(), WPTreeNodeFavorit)
                                        ' Here the target node itself receives the clone as its
                                        ' first child. The sibling drop uses the target's parent
                                        ' instead.
                                        objDestinationNode.Nodes.Insert(0, objNewNode)
                                        objDestinationTreeView.SelectedNode = objNewNode
                                    Else
                                        ' Drop new URL
                                        Dim objNewNode As New WPTreeNodeFavorit(strSourceURL) With {.Checked = objSourceNode.Checked}
                                        objDestinationNode.Nodes.Insert(0, objNewNode)
                                        objDestinationTreeView.SelectedNode = objNewNode
                                    End If
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    Dim objLastNewURLNode As WPTreeNodeFavorit = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        ' Each piece is inserted at the target's index 0, so after
                                        ' the backward loop the pieces are its first children in
                                        ' their original order.
                                        objLastNewURLNode = New WPTreeNodeFavorit(strURLs(intEndIndex))
                                        objDestinationNode.Nodes.Insert(0, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewURLNode As New WPTreeNodeFavorit(strSourceURL)
                                    objDestinationNode.Nodes.Insert(0, objNewURLNode)
                                    objDestinationTreeView.SelectedNode = objNewURLNode
                                End If
                                ' Mark all URL's outside current frame
                                MarkURL(objDestinationCategoryNode)
                            End If
                    End Select

                ' A move first calls IsDirectSubNodeOf with _DragNode and the target. When it
                ' returns True, the drop is refused and nothing is moved.
                Case DragDropEffects.Move
                    ' Recursively search nodes looking for this node.
                    If IsDirectSubNodeOf(_DragNode, objDestinationNode) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' The same positions as in the copy path apply, but the source is removed from
                    ' its old place once the new node is in.
                    Select Case _DragPos
                        Case DropPosition.[Nothing]
                            e.Effect = DragDropEffects.None

                        Case DropPosition.Down
                            ' Cannot add sibling as first item under root-node
                            If TypeOf objDestinationNode Is WPTreeNodeCategory Then
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            ' Read before the source is removed. In the branches that remove
                            ' first, the insert still uses this index.
                            Dim intIndex As Integer = objDestinationNode.Index
                            Dim intCategoryIndex As Integer = objDestinationCategoryNode.Index

                            ' Add favorite to root-node
                            If intCategoryIndex = 0 Then
                                ' For the first category, a source with children raises a
                                ' three-way question whose text comes from _Resources(18).
                                If objSourceNode IsNot Nothing AndAlso objSourceNode.Nodes.Count > 0 Then
                                    ' Drop favorite
                                    Select Case WPMessageBox.Message.Show(Me, _Resources(18), cStrings.Question, WPMessageBox.eIcon.Question, WPMessageBox.eButton.YesNoCancel, WPMessageBox.eButton.None, "")
                                        ' Yes copies the parent and every node RekursivSubNodes
                                        ' returns as flat entries after the target. The parent
                                        ' goes to intIndex + 1 and the subnodes start at intIndex
                                        ' + 2. The source is then removed together with its whole
                                        ' subtree.
                                        Case WPMessageBox.eButton.Yes
                                            Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                            objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewNode)
                                            Dim nodColl As List(Of TreeNode) = RekursivSubNodes(objSourceNode)
                                            Dim i As Integer = 2
                                            For Each objChildNode As TreeNode In nodColl
                                                objDestinationCategoryNode.Nodes.Insert(intIndex + i, New WPTreeNodeEntry(objChildNode.Text) With {.Checked = objChildNode.Checked})
                                                i += 1
                                            Next
                                            ' The source's category has to be looked up before
                                            ' Remove, because a removed node no longer has a
                                            ' Parent. That category is re-marked once the node is
                                            ' gone.
                                            Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                            objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                            ' Mark all URL's outside current frame
                                            MarkURL(objNewTree)
                                            objDestinationTreeView.SelectedNode = objNewNode
                                            objNewNode.EnsureVisible()
                                        ' No moves only the source node itself, as one entry
                                        ' without its subnodes. The source subtree is still
                                        ' removed.
                                        Case WPMessageBox.eButton.No
                                            Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                            objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                            Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                            objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewNode)
                                            objDestinationTreeView.SelectedNode = objNewNode
                                            ' Mark all URL's outside current frame
                                            MarkURL(objNewTree)
                                        ' Cancel or any other answer sets the effect to None and
                                        ' returns. The Finally block still runs but skips
                                        ' re-marking.
                                        Case Else
                                            e.Effect = DragDropEffects.None
                                            Return
                                    End Select
                                ElseIf objSourceNode IsNot Nothing Then
                                    ' Drop favorite
                                    Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                    ' A source without children is removed and replaced by a new
                                    ' WPTreeNodeEntry with the same text and check state. The
                                    ' moved node becomes an entry whatever type it was before.
                                    objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                    Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                    objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewNode)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                    ' Mark all URL's outside current frame
                                    MarkURL(objNewTree)
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Text-only drops have no source to remove, so the move
                                    ' behaves like the copy path here.
                                    Dim objLastNewURLNode As WPTreeNodeEntry = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeEntry(strURLs(intEndIndex))
                                        objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewURLNode As New WPTreeNodeEntry(strSourceURL)
                                    objDestinationCategoryNode.Nodes.Insert(intIndex + 1, objNewURLNode)
                                    objDestinationTreeView.SelectedNode = objNewURLNode
                                End If
                            Else
                                ' Add favorite to a category
                                If objSourceNode IsNot Nothing Then
                                    ' A favorite moved to another category keeps its identity. The
                                    ' same node object is removed and reinserted, so its children
                                    ' and other state travel with it.
                                    If TypeOf objSourceNode Is WPTreeNodeFavorit Then
                                        Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                        objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                        ' Add favorite to TreeView
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objSourceNode)
                                        ' MarkURL runs on the old category only when it differs
                                        ' from the target category, because the target category is
                                        ' re-marked after every drop into a category other than
                                        ' the first.
                                        If objNewTree IsNot objDestinationCategoryNode Then
                                            ' Mark all URL's outside current frame
                                            MarkURL(objNewTree)
                                        End If
                                        objDestinationTreeView.SelectedNode = objSourceNode
                                    Else
                                        ' Drop new URL
                                        Dim objNewURLNode As New WPTreeNodeFavorit(strSourceURL) With {.Checked = objSourceNode.Checked}
                                        ' Any other node type is replaced. A new WPTreeNodeFavorit
                                        ' is inserted first, and only then is the source removed.
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objNewURLNode)
                                        objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                        objDestinationTreeView.SelectedNode = objNewURLNode
                                    End If
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Pieces of a multi-URL text become WPTreeNodeFavorit siblings
                                    ' in their original order, by the same backward insertion used
                                    ' elsewhere.
                                    Dim objLastNewURLNode As WPTreeNodeFavorit = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeFavorit(strURLs(intEndIndex))
                                        objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewURLNode As New WPTreeNodeFavorit(strSourceURL)
                                    objDestinationNode.Parent.Nodes.Insert(intIndex + 1, objNewURLNode)
                                    objDestinationTreeView.SelectedNode = objNewURLNode
                                End If
                                ' Mark all URL's outside current frame
                                MarkURL(objDestinationCategoryNode)
                            End If

                        ' For a right move into the first category, the subnodes are copied only
                        ' on a Yes to a two-way question. The source subtree is removed whatever
                        ' the answer.
                        Case DropPosition.Right
                            Dim intCategoryIndex As Integer = objDestinationCategoryNode.Index
                            ' Add favorite to root-node
                            If intCategoryIndex = 0 Then
                                If objSourceNode IsNot Nothing AndAlso objSourceNode.Nodes.Count > 0 Then
                                    ' Drop favorite
                                    Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                    objDestinationCategoryNode.Nodes.Insert(0, objNewNode)
                                    If WPMessageBox.Message.Show(Me, _Resources(18), cStrings.Question, WPMessageBox.eIcon.Question, WPMessageBox.eButton.YesNo, WPMessageBox.eButton.None, "") = WPMessageBox.eButton.Yes Then
                                        Dim nodColl As List(Of TreeNode) = RekursivSubNodes(objSourceNode)
                                        ' Counting starts at 0 after the parent was already placed
                                        ' at index 0, so each subnode pushes the parent down. With
                                        ' two subnodes the order becomes subnode 1, subnode 2,
                                        ' then the copied parent.
                                        Dim i As Integer = 0
                                        For Each objChildNode As TreeNode In nodColl
                                            objDestinationCategoryNode.Nodes.Insert(i, New WPTreeNodeEntry(objChildNode.Text) With {.Checked = objChildNode.Checked})
                                            i += 1
                                        Next
                                    End If
                                    ' Looked up before Remove because a removed node has no
                                    ' Parent.
                                    Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                    objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                    ' Mark all URL's outside current frame
                                    MarkURL(objNewTree)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                    objNewNode.EnsureVisible()
                                ElseIf objSourceNode IsNot Nothing Then
                                    ' Drop favorite
                                    Dim objNewNode As New WPTreeNodeEntry(objSourceNode.Text) With {.Checked = objSourceNode.Checked}
                                    ' A source without children becomes a new entry at the front
                                    ' of the first category. The old node is then removed and its
                                    ' category re-marked.
                                    objDestinationCategoryNode.Nodes.Insert(0, objNewNode)
                                    Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                    objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                    ' Mark all URL's outside current frame
                                    MarkURL(objNewTree)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    ' The pieces are placed at the front of the first category in
                                    ' their original order. Nothing is removed because no node was
                                    ' dragged.
                                    Dim objLastNewURLNode As WPTreeNodeEntry = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeEntry(strURLs(intEndIndex))
                                        objDestinationCategoryNode.Nodes.Insert(0, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewNode As New WPTreeNodeEntry(strSourceURL)
                                    objDestinationCategoryNode.Nodes.Insert(0, objNewNode)
                                    objDestinationTreeView.SelectedNode = objNewNode
                                End If
                            Else
                                ' Add favorite to a category
                                If objSourceNode IsNot Nothing Then
                                    ' A favorite node is reinserted as the target's first child,
                                    ' and its old category is re-marked. An entry node is replaced
                                    ' by a new favorite built from the URL text. A source of
                                    ' neither type is left where it is.
                                    If TypeOf objSourceNode Is WPTreeNodeFavorit Then
                                        ' Drop favorite
                                        Dim objNewTree = FavoritesGetFromParent(objSourceNode)
                                        objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                        ' The same node object is reinserted, so its subtree moves
                                        ' with it.
                                        objDestinationNode.Nodes.Insert(0, objSourceNode)
                                        ' Mark all URL's outside current frame
                                        MarkURL(objNewTree)
                                        objDestinationTreeView.SelectedNode = objSourceNode
                                    ElseIf TypeOf objSourceNode Is WPTreeNodeEntry Then
                                        ' Drop new favorite
                                        Dim objNewNode As New WPTreeNodeFavorit(strSourceURL) With {.Checked = objSourceNode.Checked}
                                        ' The new favorite is inserted before the entry is
                                        ' removed.
                                        objDestinationNode.Nodes.Insert(0, objNewNode)
                                        objSourceNode.Parent.Nodes.Remove(objSourceNode)
                                        objDestinationTreeView.SelectedNode = objNewNode
                                    End If
                                ElseIf strSourceURL.Contains(FRAME_SEPARATOR) Then
                                    ' Drop multiple URL's
                                    Dim strURLs() As String = strSourceURL.Split({FRAME_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries)
                                    Dim objLastNewURLNode As WPTreeNodeFavorit = Nothing
                                    Dim intEndIndex As Integer
                                    For intEndIndex = strURLs.GetUpperBound(0) To 0 Step -1
                                        objLastNewURLNode = New WPTreeNodeFavorit(strURLs(intEndIndex))
                                        objDestinationNode.Nodes.Insert(0, objLastNewURLNode)
                                    Next
                                    If objLastNewURLNode IsNot Nothing Then
                                        objDestinationTreeView.SelectedNode = objLastNewURLNode
                                        objLastNewURLNode.EnsureVisible()
                                    End If
                                Else
                                    ' Drop new URL
                                    Dim objNewURLNode = New WPTreeNodeFavorit(strSourceURL)
                                    objDestinationNode.Nodes.Insert(0, objNewURLNode)
                                    objDestinationTreeView.SelectedNode = objNewURLNode
                                End If
                                ' Mark all URL's outside current frame
                                MarkURL(objDestinationCategoryNode)
                            End If
                    End Select

                ' Effects other than Copy and Move change nothing. The Finally block still resets
                ' the draw mode.
                Case Else
                    Return
            End Select
            objDestinationTreeView = Nothing
        Finally
            ' Runs on every exit once the Try has started, including the Exit Sub and Return
            ' paths, and puts the tree back to normal drawing.
            DirectCast(sender, TreeView).DrawMode = TreeViewDrawMode.Normal

            ' Only drops that carried text but no tree node, and that were not refused, trigger
            ' MarkAllFavorites(True). Drops that carried a node rely on the MarkURL calls made in
            ' their own branches.
            If e.Effect <> DragDropEffects.None AndAlso objSourceNode Is Nothing Then
                Dim objSelectedNode As TreeNode

                Dim objTree As TreeView = CType(sender, TreeView)
                ' The selection is saved before MarkAllFavorites and set back afterward. The node
                ' chosen by the drop stays selected and is scrolled into view again.
                objSelectedNode = objTree.SelectedNode
                MarkAllFavorites(True)
                objTree.SelectedNode = objSelectedNode
                If objSelectedNode IsNot Nothing Then
                    objSelectedNode.EnsureVisible()
                End If
                objTree = Nothing
            End If
        End Try
    End Sub

#End Region ' Favorites.DragDrop

#End Region ' Events

End Class
