' Keeps the element tree of pages and figures in step with the print preview: it rotates, renames,
' reorders, groups and ungroups the selected nodes, and drives page and figure selection in the
' preview. Top-level tree nodes, the _Pages list and the tscPage combo items are kept in the same
' order, so a page's tree index is its index in the other two. Page is 1-based while _CurrentPage
' is 0-based. The _ElementsIntern flag is raised while these handlers change the tree themselves,
' so AfterSelect does not push those programmatic selections back into the preview. Page renaming
' runs as a delayed second edit driven by a short one-shot timer.
Imports System.Resources
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports WPImage

Imports RenraRia.Localization

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' One-shot timer created by BeforeLabelEdit and disposed in its own Tick, so at most one
    ''' pending delayed edit is held here.
    ''' </summary>
    Private WithEvents _PageLabelTimer As Timer

    ''' <summary>
    ''' The type of the first selected node decides the mode: pages turn with their page item, and
    ''' figures turn together as one temporary group around that group's centre. The angle passed is
    ''' 270 in both paths.
    ''' </summary>
    Private Sub tsbRotateRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbRotateRight.Click

        If _Document Is Nothing Then Exit Sub

        Dim nodes() As TreeNode = treeElements.SelectedNodes
        If nodes Is Nothing Then Exit Sub
        If nodes.Length = 0 Then Exit Sub

        Dim iconsize As Drawing.SizeF = PrintPreview.BaseFigure.Dimensions
        Dim selected As FigureTreeNode = TryCast(nodes(0), FigureTreeNode)
        ' Page mode casts every selected node to PageTreeNode, so it expects a selection made only
        ' of pages.
        If selected Is Nothing Then
            Dim pagenode As PageTreeNode = TryCast(nodes(0), PageTreeNode)
            If pagenode Is Nothing Then Exit Sub

            Dim current As Boolean = False
            For Each nd In nodes
                Dim pgnode As PageTreeNode = CType(nd, PageTreeNode)
                Dim pg As WPImage.Page = pgnode.Page
                If _CurrentPage > -1 AndAlso _Pages(_CurrentPage) Is pgnode.Page Then
                    current = True
                End If
                ' A throwaway GroupFigure turns all the page's figures in one call, using the page
                ' dimensions as the reference size. Its list is cleared afterwards, so it keeps no
                ' references and the figures stay owned by the page.
                Dim pagegroup As New WPImage.GroupFigure()
                pagegroup.Figures.AddRange(pg.Figures)
                pagegroup.Rotate(pg.PageItem.Dimensions, 270)
                pagegroup.Figures.Clear()
                pagegroup = Nothing
                pg.PageItem.Rotate(pg.PageItem.Dimensions, 270)
                pg = Nothing
            Next

            ' When the shown page was rotated, assigning Page reloads it into the preview, and
            ' ZoomFactor is set to -1.
            If current Then
                Page = _CurrentPage + 1
                PrintPreview.ZoomFactor = -1
            End If

            _ShowFigureBounds(PrintPreview.SelectedFigure())

            PrintPreview.Invalidate()
            PrintPreview.Update()
            Exit Sub
        End If
        Dim figures As New List(Of FigureItem)
        For Each nd In nodes
            Dim figurenode As FigureTreeNode = CType(nd, FigureTreeNode)
            figures.Add(figurenode.Figure)
        Next
        Dim group As New WPImage.GroupFigure()
        group.Figures.AddRange(figures)
        Dim origin As Drawing.ContentAlignment = PrintPreview.OriginPosition
        ' MiddleCenter makes Origin report the group's centre. Writing that point back after
        ' Rotate keeps the centre in place, and the preview's own origin mode is then restored on
        ' the group.
        group.OriginPosition = Drawing.ContentAlignment.MiddleCenter
        Dim p As System.Drawing.PointF = group.Origin
        group.Rotate(group.Bounds.Size, 270)
        group.Origin = p
        group.OriginPosition = origin

        ' Clearing detaches the figures again, so they keep their new geometry but don't stay
        ' inside a group object.
        group.Figures.Clear()
        group = Nothing

        _ShowFigureBounds(PrintPreview.SelectedFigure())

        PrintPreview.Invalidate()
        PrintPreview.Update()

    End Sub

#Region "Impression"

    ''' <summary>
    ''' The edit is always cancelled at the end so the tree never takes the typed text as is. Rename
    ''' on the node applies the label instead, and for pages the matching tscPage item at the same
    ''' index is updated too.
    ''' </summary>
    Private Sub _Elements_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles treeElements.AfterLabelEdit

        Dim figure As FigureTreeNode = TryCast(e.Node, FigureTreeNode)
        If figure IsNot Nothing Then
            If e.Label Is Nothing Then Exit Sub
            With CType(e.Node, FigureTreeNode)
                .Rename(e.Label)
            End With
            GoTo out
        End If

        Dim pagenode As PageTreeNode = TryCast(e.Node, PageTreeNode)
        If pagenode IsNot Nothing Then
            ' A Nothing label means the edit was abandoned. The page then gets its stored Name
            ' back, because BeforeLabelEdit replaced the visible text with that Name.
            If e.Label Is Nothing Then
                With pagenode
                    tscPage.Items(.Index) = e.Node.Name
                    .Rename(e.Node.Name)
                End With
                Exit Sub
            End If
            With pagenode
                tscPage.Items(.Index) = e.Label
                .Rename(e.Label)
            End With
        End If
' Repaints only the edited node's bounds so the renamed text shows at once.
out:
        e.CancelEdit = True
        treeElements.Invalidate(e.Node.Bounds)
        treeElements.Update()
    End Sub

    ''' <summary>
    ''' The first half enables the move buttons from the node's place among its siblings. The second
    ''' half, unless _ElementsIntern is set, switches the preview to the page that owns the node and
    ''' selects the figure there.
    ''' </summary>
    Private Sub _Elements_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeElements.AfterSelect
        Dim selnode As TreeNode = treeElements.SelectedNode

        If selnode Is Nothing Then
            btnRemoveElement.Enabled = False
            btnFigureEdit.Enabled = False
            btnFigureDn.Enabled = False
            btnFigureUp.Enabled = False
        Else
            btnRemoveElement.Enabled = True
            btnFigureEdit.Enabled = True
            ' Pages are ranked among the top-level nodes. For example, with 3 pages, index 0
            ' enables only Up, index 2 enables only Dn, and index 1 enables both; a lone page
            ' enables neither.
            Dim selectedpage As PageTreeNode = TryCast(e.Node, PageTreeNode)
            If selectedpage IsNot Nothing Then
                If treeElements.Nodes.Count <= 1 Then
                    btnFigureDn.Enabled = False
                    btnFigureUp.Enabled = False
                ElseIf e.Node.Index = 0 Then
                    btnFigureDn.Enabled = False
                    btnFigureUp.Enabled = True
                ElseIf e.Node.Index = treeElements.Nodes.Count - 1 Then
                    btnFigureDn.Enabled = True
                    btnFigureUp.Enabled = False
                Else
                    btnFigureDn.Enabled = True
                    btnFigureUp.Enabled = True
                End If
            Else
                ' Figures are ranked among their parent's children, whether that parent is a page
                ' or a group.
                If e.Node.Parent.Nodes.Count <= 1 Then
                    btnFigureDn.Enabled = False
                    btnFigureUp.Enabled = False
                ElseIf e.Node.Index = 0 Then
                    btnFigureDn.Enabled = False
                    btnFigureUp.Enabled = True
                ElseIf e.Node.Index = e.Node.Parent.Nodes.Count - 1 Then
                    btnFigureDn.Enabled = True
                    btnFigureUp.Enabled = False
                Else
                    btnFigureDn.Enabled = True
                    btnFigureUp.Enabled = True
                End If
            End If

        End If

        ' The flag is raised before the preview is touched, so selection changes that follow from
        ' that work do not recurse here.
        If _ElementsIntern Then Exit Sub
        Try
            _ElementsIntern = True
            Dim focusnode As TreeNode = treeElements.SelectedNode

            If focusnode Is Nothing Then
                PrintPreview.DeselectFigure(True)
                Exit Sub
            End If

            Dim pagenode As PageTreeNode = TryCast(e.Node, PageTreeNode)
            If pagenode IsNot Nothing Then
                PrintPreview.DeselectFigure(True)

                Dim index As Integer = e.Node.Index
                ' Tree index is 0-based and Page is 1-based, so index 2 selects Page 3. The
                ' current page is left alone.
                If index = _CurrentPage Then Exit Sub

                Page = e.Node.Index + 1
                Exit Sub
            End If

            ' Nested figures are mapped back to their top-level page, so a figure inside a group
            ' still switches to the right page before it is selected.
            Dim parentnode As PageTreeNode = FindPageNodeOfNode(e.Node)
            Dim p As Integer = parentnode.Index
            If p <> _CurrentPage Then
                Page = parentnode.Index + 1
            End If
            PrintPreview.SelectFigure(CType(e.Node, FigureTreeNode).Figure, True)
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Walks up the parents and returns the first PageTreeNode, or Nothing for a Nothing node or
    ''' one with no page above it.
    ''' </summary>
    Public Function FindPageNodeOfNode(ByVal node As TreeNode) As PageTreeNode
        Do While node IsNot Nothing
            Dim result As PageTreeNode = TryCast(node, PageTreeNode)
            If result IsNot Nothing Then
                Return result
            End If
            node = node.Parent
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Top-level nodes are not matched themselves; only their descendants are searched, in tree
    ''' order, and the first node whose Figure is the same object is returned.
    ''' </summary>
    Public Function FindTreeNodeOfFigure(ByVal figure As FigureItem) As FigureTreeNode
        Dim treenodes As TreeNodeCollection = treeElements.Nodes
        Dim result As FigureTreeNode

        Dim c As Integer = treenodes.Count - 1
        For i As Integer = 0 To c
            result = SearchTreeNodeOfFigure(figure, treenodes(i))
            If result IsNot Nothing Then
                Return result
            End If
        Next
        treenodes = Nothing
        Return Nothing

    End Function

    ''' <summary>
    ''' Depth-first search by reference identity. Only FigureTreeNode children are matched and
    ''' recursed into, so a subtree under any other node type is skipped.
    ''' </summary>
    Private Function SearchTreeNodeOfFigure(ByVal figure As FigureItem, ByVal searchnode As TreeNode) As FigureTreeNode
        Dim treenodes As TreeNodeCollection = searchnode.Nodes
        Dim figurenode As FigureTreeNode
        Dim subtreenode As FigureTreeNode
        Dim c As Integer = treenodes.Count - 1

        For i As Integer = 0 To c

            figurenode = TryCast(treenodes(i), FigureTreeNode)

            If figurenode IsNot Nothing Then
                If figurenode.Figure Is figure Then
                    Return figurenode
                End If

                If figurenode.Nodes.Count > 0 Then
                    subtreenode = SearchTreeNodeOfFigure(figure, figurenode)

                    If subtreenode IsNot Nothing Then
                        Return subtreenode
                    End If
                End If
            End If

        Next
        treenodes = Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Moves the selected page one slot toward the start, or moves the selected figure one tree
    ''' slot up. For a figure this means one slot later in its container's figure array.
    ''' </summary>
    Private Sub btnFigureDn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFigureDn.Click

        Dim currenttreenode As TreeNode = treeElements.SelectedNode
        Dim node As TreeNode = currenttreenode

        If node Is Nothing Then Exit Sub

        Try
            Dim idx As Integer

            _ElementsIntern = True

            If TypeOf node Is PageTreeNode Then

                idx = currenttreenode.Index
                If idx <= 0 Then Exit Sub

                Dim movedpage As WPImage.Page = (CType(currenttreenode, PageTreeNode)).Page
                Dim pagename As String = (CType(currenttreenode, PageTreeNode)).Name

                ' The same move is made in _Pages, the combo and the tree, so all three keep one
                ' index per page. For example, idx 2 moves to 1 in each.
                _Pages.Remove(movedpage)
                _Pages.Insert(idx - 1, movedpage)

                tscPage.Items.RemoveAt(idx)

                tscPage.Items.Insert(idx - 1, pagename)

                Try
                    treeElements.BeginUpdate()
                    ' Removing the node drops its selection, so the same node object is reinserted
                    ' and reselected, and _CurrentPage follows it to its new index.
                    treeElements.Nodes.RemoveAt(idx)
                    treeElements.Nodes.Insert(idx - 1, currenttreenode)
                    _CurrentPage = idx - 1
                    treeElements.SelectedNode = currenttreenode

                Finally
                    treeElements.EndUpdate()
                End Try
                Exit Sub
            End If

            If TypeOf currenttreenode Is FigureTreeNode Then

                node = currenttreenode.Parent

                ' Every path through the loop ends in Exit Sub, so its body runs at most once.
                While node IsNot Nothing

                    idx = currenttreenode.Index

                    ' Index 0 is the top of its sibling list, where Dn is disabled and there is
                    ' nothing to move past.
                    If idx <= 0 Then Exit Sub

                    Dim containertreenode As PageTreeNode = TryCast(node, PageTreeNode)

                    ' Inside a group the group's own Figures array is reordered and written back
                    ' through the node; the preview is not told directly.
                    If containertreenode Is Nothing Then
                        Dim figures As New List(Of FigureItem)
                        figures.AddRange(CType(node, FigureTreeNode).Figures)

                        Dim figure As FigureItem = CType(currenttreenode, FigureTreeNode).Figure
                        idx = figures.IndexOf(figure)
                        figures.RemoveAt(idx)
                        figures.Insert(idx + 1, figure)

                        CType(node, FigureTreeNode).Figures = figures.ToArray()
                        Exit Sub
                    End If

                    Dim figures2 As New List(Of FigureItem)
                    figures2.AddRange(containertreenode.Figures)

                    Dim figure2 As FigureItem = CType(currenttreenode, FigureTreeNode).Figure
                    idx = figures2.IndexOf(figure2)
                    figures2.RemoveAt(idx)
                    figures2.Insert(idx + 1, figure2)
                    ' The result is written to the current page. That page is the figure's page,
                    ' because selecting the figure already switched to it.
                    _Pages(_CurrentPage).Figures = figures2.ToArray()

                    containertreenode.Update()

                    PrintPreview.FigureZOrder(ZOrder.Up, figure2)

                    Exit Sub

                End While
            End If

        Finally
            ' Reselects by figure because the container update may rebuild the child nodes. For a
            ' page node the cast fails, and the empty Catch keeps the selection already set.
            Try
                treeElements.SelectedNode = FindTreeNodeOfFigure(CType(currenttreenode, FigureTreeNode).Figure)
            Catch ex As Exception

            End Try


            treeElements.Focus()

            PrintPreview.Invalidate()
            PrintPreview.Update()
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the Dn handler: a page moves one slot toward the end, and a figure moves one slot
    ''' earlier in its container's array.
    ''' </summary>
    Private Sub btnFigureUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFigureUp.Click

        Dim currenttreenode As TreeNode = treeElements.SelectedNode
        Dim node As TreeNode = currenttreenode

        If node Is Nothing Then Exit Sub

        Try
            Dim idx As Integer

            _ElementsIntern = True

            If TypeOf node Is PageTreeNode Then

                idx = currenttreenode.Index

                ' The last page has no later slot to move to.
                If idx >= treeElements.Nodes.Count - 1 Then Exit Sub

                Dim movedpage As WPImage.Page = (CType(currenttreenode, PageTreeNode)).Page
                Dim sName As String = (CType(currenttreenode, PageTreeNode)).Name

                _Pages.Remove(movedpage)
                _Pages.Insert(idx + 1, movedpage)

                tscPage.Items.RemoveAt(idx)
                tscPage.Items.Insert(idx + 1, sName)
                Try
                    treeElements.BeginUpdate()
                    treeElements.Nodes.RemoveAt(idx)
                    treeElements.Nodes.Insert(idx + 1, currenttreenode)
                    _CurrentPage = idx + 1
                    treeElements.SelectedNode = currenttreenode

                Finally
                    treeElements.EndUpdate()
                End Try
                Exit Sub
            End If

            If TypeOf currenttreenode Is FigureTreeNode Then

                node = currenttreenode.Parent

                While node IsNot Nothing
                    idx = currenttreenode.Index

                    If idx <= -1 Then Exit Sub
                    ' The last child in the tree is already at the start of the figure array, so
                    ' it cannot move further.
                    If idx >= node.Nodes.Count - 1 Then Exit Sub

                    Dim containertreenode As PageTreeNode = TryCast(node, PageTreeNode)

                    If containertreenode Is Nothing Then


                        Dim figures As New List(Of FigureItem)
                        figures.AddRange(CType(node, FigureTreeNode).Figures)

                        Dim figure As FigureItem = CType(currenttreenode, FigureTreeNode).Figure
                        idx = figures.IndexOf(figure)
                        figures.RemoveAt(idx)
                        figures.Insert(idx - 1, figure)
                        CType(node, FigureTreeNode).Figures = figures.ToArray()
                        Exit Sub
                    End If

                    Dim figures2 As New List(Of FigureItem)
                    figures2.AddRange(containertreenode.Figures)

                    Dim figure2 As FigureItem = CType(currenttreenode, FigureTreeNode).Figure
                    idx = figures2.IndexOf(figure2)
                    figures2.RemoveAt(idx)
                    figures2.Insert(idx - 1, figure2)
                    ' The preview's z-order is moved with ZOrder.Down here, the opposite of
                    ' ZOrder.Up in the Dn handler.
                    PrintPreview.FigureZOrder(ZOrder.Down, figure2)
                    _Pages(_CurrentPage).Figures = figures2.ToArray()

                    containertreenode.Update()
                    Exit Sub
                End While
            End If

        Finally
            Try
                treeElements.SelectedNode = FindTreeNodeOfFigure(CType(currenttreenode, FigureTreeNode).Figure)
            Catch ex As Exception

            End Try


            treeElements.Focus()

            PrintPreview.Invalidate()
            PrintPreview.Update()
            _ElementsIntern = False
        End Try

    End Sub

    ''' <summary>
    ''' With one selected group node it ungroups, and with several selected nodes it groups them.
    ''' The Checked state of btnGroup is set to match the result.
    ''' </summary>
    Private Sub btnGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGroup.Click
        If _ElementsIntern Then Exit Sub

        Try
            _ElementsIntern = True

            Dim nodes() As TreeNode = treeElements.SelectedNodes
            ' Sorting with SortNodes fixes the node order before ClearSelection, so nodes(0) is
            ' the reference node used for the insert position below.
            Array.Sort(Of TreeNode)(nodes, AddressOf SortNodes)
            treeElements.ClearSelection(False)

            If nodes.Length = 0 Then Exit Sub

            ' Ungroup path. A single selection that isn't a GroupFigure node leaves everything
            ' unchanged.
            If nodes.Length = 1 Then

                If TryCast(nodes(0), FigureTreeNode) Is Nothing Then Exit Sub

                Dim _Group As GroupFigure = TryCast(CType(nodes(0), FigureTreeNode).Figure, WPImage.GroupFigure)
                If _Group Is Nothing Then Exit Sub

                Dim figures As List(Of FigureItem)
                Dim parentnode As ContainerTreeNode = CType(nodes(0).Parent, ContainerTreeNode)
                Dim i As Integer

                figures = New List(Of FigureItem)
                grpGroup.Visible = False
                figures.AddRange(parentnode.Figures)
                i = figures.IndexOf(_Group)
                ' The members are spliced in at the group's slot, then the group is removed. For
                ' example, [A, G, D] with G holding [B, C] becomes [A, B, C, D].
                figures.InsertRange(i, _Group.Figures)
                figures.Remove(_Group)
                Dim last As FigureItem = _Group.Figures(_Group.Figures.Count - 1)
                _Group = Nothing
                parentnode.Figures = figures.ToArray()

                ' The last member is captured before the group reference is dropped, so the new
                ' node can be found once the parent is updated.
                Dim lastnode As TreeNode = FindTreeNodeOfFigure(last)
                Dim pagenode As PageTreeNode = FindPageNodeOfNode(lastnode)
                i = _Pages.IndexOf(pagenode.Page)
                If i = _CurrentPage Then PrintPreview.Figures.Clear() : PrintPreview.Figures.AddRange(pagenode.Page.Figures) : PrintPreview.UpdateOriginPosition()
                ' The flag is lowered before selecting, so AfterSelect selects that figure in the
                ' preview.
                _ElementsIntern = False
                treeElements.SelectedNode = lastnode

                btnGroup.Checked = False

            Else

                Dim figures As New List(Of FigureItem)
                Dim c As Integer = nodes(0).Index
                Dim parentnode As ContainerTreeNode = TryCast(nodes(0).Parent, ContainerTreeNode)


                ' If the first node is a page, the group goes into that page and c = -1 makes it
                ' append at the end.
                Dim ppn As PageTreeNode = TryCast(nodes(0), PageTreeNode)
                If ppn IsNot Nothing Then


                    parentnode = TryCast(nodes(0), ContainerTreeNode)
                    c = -1
                Else
                    c = Array.IndexOf((CType(nodes(0).Parent, ContainerTreeNode)).Figures, CType(nodes(0), FigureTreeNode).Figure)
                End If
                For i As Integer = 0 To nodes.GetUpperBound(0)

                    Dim figurenode As FigureTreeNode = TryCast(nodes(i), FigureTreeNode)
                    If figurenode Is Nothing Then
                        Continue For
                    End If

                    figures.Add(figurenode.Figure)

                Next
                ' Nodes arrive in tree order. Reversing them gives array order, so the group keeps
                ' the members' relative drawing order.
                figures.Reverse()


                Dim grp As New GroupFigure()
                grp.Figures.AddRange(figures)
                If figures.Count > 0 Then

                    ' The group takes the origin mode of its first figure after the reverse.
                    grp.OriginPosition = figures(0).OriginPosition

                End If


                ' Each figure is removed from its own container, which may be a different page or
                ' group than parentnode.
                For i As Integer = 0 To figures.Count - 1

                    Dim itemnode As TreeNode = FindTreeNodeOfFigure(figures(i))
                    Dim containernode As ContainerTreeNode = CType(itemnode.Parent, ContainerTreeNode)

                    If containernode Is Nothing Then

                    Else

                        Dim figuresc As New List(Of FigureItem)
                        figuresc.AddRange(containernode.Figures)
                        figuresc.Remove(figures(i))

                        containernode.Figures = figuresc.ToArray()
                    End If

                Next

                If c = -1 Then

                    Dim lstgr As New List(Of FigureItem)
                    lstgr.AddRange(parentnode.Figures)
                    lstgr.Add(grp)

                    parentnode.Figures = lstgr.ToArray()
                Else

                    Dim figures2 As New List(Of FigureItem)
                    figures2.AddRange(parentnode.Figures)

                    Try

                        ' Places the group at the slot of its topmost figure (c, first in tree order) less the
                        ' other grouped figures removed below it, so the figures around keep their drawing order.
                        ' If that falls outside 0..Count, Insert throws and the group is appended instead.
                        figures2.Insert(c - figures.Count + 1, grp)

                    Catch

                        figures2.Add(grp)


                    End Try
                    parentnode.Figures = figures2.ToArray()

                End If

                ' The tree is rebuilt, so the group's node is looked up afterwards by figure
                ' identity.
                RefreshElementsItems()

                Dim treegr As TreeNode = FindTreeNodeOfFigure(grp)
                Dim pagen As PageTreeNode = FindPageNodeOfNode(treegr)
                Dim i2 As Integer = _Pages.IndexOf(pagen.Page)
                _Pages(i2) = pagen.Page
                If _CurrentPage = i2 Then PrintPreview.Figures.Clear() : PrintPreview.Figures.AddRange(pagen.Figures) : PrintPreview.UpdateOriginPosition() : PrintPreview.Invalidate() : PrintPreview.Update()
                ' Switches the preview to the page that received the group, which is 0-based i2
                ' plus 1.
                Page = i2 + 1
                treeElements.SelectedNode = treegr
                btnGroup.Checked = True
            End If

        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs once: the timer is stopped, disposed and cleared before the delayed edit begins on the
    ''' stored node.
    ''' </summary>
    Private Sub _PageLabelTimer_Tick(sender As Object, e As EventArgs) Handles _PageLabelTimer.Tick
        _PageLabelTimer.Stop()
        _PageLabelTimer.Dispose()
        _PageLabelTimer = Nothing
        If _PageLabelNode Is Nothing Then Exit Sub
        _PageLabelNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Page edits run in two passes: the first attempt is cancelled, the visible text is swapped
    ''' for the stored Name, and the timer starts a second edit 50 ms later.
    ''' </summary>
    Private Sub _Elements_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeElements.BeforeLabelEdit

        Dim p As PageTreeNode = TryCast(e.Node, PageTreeNode)
        If p Is Nothing Then Exit Sub

        ' The flag lets that second pass through and resets it. For example, first call False to
        ' True and cancel; the timer's BeginEdit then sees True, resets it to False and allows the
        ' edit.
        If _PageLabelEdit Then
            _PageLabelEdit = False
            Exit Sub
        End If
        _PageLabelEdit = True

        ' The edit box opens on the stored Name rather than the text shown in the tree.
        e.Node.Text = e.Node.Name
        e.CancelEdit = True
        _PageLabelNode = e.Node
        _PageLabelTimer = New Timer
        _PageLabelTimer.Interval = 50
        _PageLabelTimer.Start()

    End Sub

#End Region

End Class
