' Handles keyboard, mouse-wheel, mouse-button and drag-and-drop events of the DirView's tree view.
' Key handlers move the selection among siblings and roots. KeyUp reloads the selected node's
' folder unless a one-shot flag set by SuppressNextKeyUp swallows it. MouseDown records a drag box
' that MouseMove checks before starting an outgoing drag of the selected node, and MouseUp clears
' it. While that drag runs, the dragged node is held in _DragNode so DragOver can refuse it as a
' target; DragEnter and DragOver decide acceptance through the registered drop handlers and the
' dragged paths.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen.DragDrop
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports RenraRia.DragAndDrop
Imports RenraRia.Initialization
Imports RenraRia.Localization

Partial Public Class DirView
    Inherits UserControl
    Implements Initable, ILocalizationResource

    ''' <summary>
    ''' Selection at the moment a drag enters the tree; DragOver moves SelectedNode to the hovered
    ''' node, so this keeps the earlier choice.
    ''' </summary>
    Private _DragDropTreeViewSelectedBefore As TreeNode

    ''' <summary>
    ''' Area around the mouse-down point, and an empty Rectangle means no drag is pending. MouseMove
    ''' starts a drag only after the cursor leaves it, and MouseUp and every start or cancel reset
    ''' it.
    ''' </summary>
    Private _dragBoxFromMouseDown As Rectangle


    ''' <summary>
    ''' Alt+Up/Down step to the previous/next sibling and Alt+Home/End to the first/last sibling;
    ''' with nothing selected, or at root level, the roots are used. A bare Menu key is ignored, and
    ''' every other key adds to _TastaturEventCount, which KeyUp and MouseDown reset to 0.
    ''' </summary>
    Private Sub TreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeView.KeyDown


        Select Case e.KeyData
            Case Keys.Alt Or Keys.Up
                ' With no nodes the handler returns before SuppressKeyPress is set, so the key
                ' press still reaches the tree view.
                If Me._TreeView.Nodes.Count = 0 Then Return
                Dim c As TreeNode = _TreeView.SelectedNode
                If c Is Nothing Then
                    Me._TreeView.SelectedNode = Me._TreeView.Nodes(0)
                    _TreeView.SelectedNode.EnsureVisible()
                ElseIf Not c.PrevNode Is Nothing Then
                    Me._TreeView.SelectedNode = c.PrevNode
                    _TreeView.SelectedNode.EnsureVisible()
                End If
                ' At the first sibling the selection stays put, but the key press is still
                ' suppressed.
                e.SuppressKeyPress = True
            Case Keys.Alt Or Keys.Down
                If Me._TreeView.Nodes.Count = 0 Then Return
                Dim c As TreeNode = _TreeView.SelectedNode
                If c Is Nothing Then
                    Me._TreeView.SelectedNode = Me._TreeView.Nodes(_TreeView.Nodes.Count - 1)
                    _TreeView.SelectedNode.EnsureVisible()
                ElseIf Not c.NextNode Is Nothing Then
                    Me._TreeView.SelectedNode = c.NextNode
                    _TreeView.SelectedNode.EnsureVisible()
                End If
                e.SuppressKeyPress = True
            Case Keys.Alt Or Keys.End
                ' Handled is set first, so Alt+End is consumed even when the tree is empty.
                e.Handled = True
                If Me._TreeView.Nodes.Count = 0 Then Return
                Dim c As TreeNode = _TreeView.SelectedNode
                ' Root nodes have no Parent, so the last root is chosen; a node at level 2 instead
                ' goes to the last child of its own parent.
                If c Is Nothing OrElse c.Parent Is Nothing Then
                    _TreeView.SelectedNode = _TreeView.Nodes(_TreeView.Nodes.Count - 1)
                Else
                    _TreeView.SelectedNode = c.Parent.LastNode
                End If
                _TreeView.SelectedNode.EnsureVisible()
            Case Keys.Alt Or Keys.Home
                e.Handled = True
                If Me._TreeView.Nodes.Count = 0 Then Return
                Dim c As TreeNode = _TreeView.SelectedNode
                If c Is Nothing OrElse c.Parent Is Nothing Then
                    _TreeView.SelectedNode = _TreeView.Nodes(0)
                Else
                    _TreeView.SelectedNode = c.Parent.FirstNode
                End If
                _TreeView.SelectedNode.EnsureVisible()
            Case Keys.Menu
            Case Else
                Me._TastaturEventCount += 1
        End Select

    End Sub

    ''' <summary>
    ''' Sets a one-shot flag so the next KeyUp is skipped entirely, including the counter reset and
    ''' the folder reload.
    ''' </summary>
    Public Sub SuppressNextKeyUp()

        _SuppressNextKeyUp = True

    End Sub



    Private Sub TreeView_KeyUp(sender As Object, e As KeyEventArgs) Handles TreeView.KeyUp
        If _SuppressNextKeyUp Then
            Me._SuppressNextKeyUp = False
            Return
        End If

        _TastaturEventCount = 0

        ' F5 and F7 act only if the event is not already marked handled. Modifier keys alone do
        ' nothing. Any other key clears _MustTransfer and, unless _Stop is set, loads _Path into
        ' the selected node and raises the folder change.
        Select Case e.KeyData
            Case Keys.F5
                If e.Handled Then Return
                Me.RefreshView()
                _MustTransfer = False
                e.Handled = True
            Case Keys.F7
                If e.Handled Then Return
                If Not TreeView.SelectedNode Is Nothing Then TreeView.SelectedNode.EnsureVisible()
                _MustTransfer = False
                e.Handled = True
            Case Keys.Control, Keys.Shift, Keys.Alt, Keys.ControlKey, Keys.ShiftKey, Keys.Menu
            Case Else
                Me._MustTransfer = False
                If Not _Stop Then
                    ' Runs on each key release, e.g. after arrow keys moved the selection, so the
                    ' loaded folder follows the selection.
                    Me.LoadDirInNode(_Path, Me._TreeView.SelectedNode)
                    RaiseChangeFolder()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Hands the work to a new thread so the horizontal adjustment happens only after this handler
    ''' has returned.
    ''' </summary>
    Private Sub TreeView_MouseWheel(sender As Object, e As MouseEventArgs) Handles TreeView.MouseWheel
        Dim th As New System.Threading.Thread(AddressOf _MouseWheel)
        th.Start(e)

    End Sub

    Private Sub _MouseWheel(e As Object)


        ' Worker thread: waits 10 ms, then Invoke runs the adjustment on the control's UI thread
        ' and blocks this thread until it finishes.
        Threading.Thread.Sleep(10)
        Me.Invoke(New Action(Of MouseEventArgs)(AddressOf _MouseWheelTreeViewControl), e)

    End Sub
    ''' <summary>
    ''' Scrolls horizontally so the node under the mouse, or the top node if none, has 34 pixels of
    ''' room to its left and its right edge inside the display.
    ''' </summary>
    Private Sub _MouseWheelTreeViewControl(e As MouseEventArgs)

        ' Static, so it is initialized once and shared across calls.
        Static MinWidth As Integer = 34


        If TreeView.Nodes.Count <= 0 Then Return
        If e.Delta = 0 Then Return

        Dim zu As TreeNode = TreeView.GetNodeAt(e.X, e.Y)
        If zu Is Nothing Then zu = TreeView.TopNode


        ' r.X + r.Width always equals zu.Bounds.Right, so the first loop tests only the right
        ' edge; the 34-pixel widening matters only for the left test.
        Dim r As Rectangle = zu.Bounds
        r.X -= MinWidth
        r.Width += MinWidth

        ' Sends &H114 with wParam 1 until the right edge fits; e.g. Bounds X=200, Width=150 in a
        ' 300-wide display gives right edge 350, so it repeats until Bounds.Right <= 300, stopping
        ' early once Bounds.X drops below 34.
        Do Until r.Width + r.X <= TreeView.DisplayRectangle.Width
            WPDragDropBasics.SendMessage(TreeView.Handle, &H114, New IntPtr(1), IntPtr.Zero)
            r = zu.Bounds
            r.X -= MinWidth
            r.Width += MinWidth
            If r.X < 0 Then Exit Do
        Loop

        ' Then sends &H114 with wParam 0 until Bounds.X is at least 34; e.g. Bounds.X=20 gives
        ' r.X=-14, so the loop runs.
        Do Until r.X >= 0
            WPDragDropBasics.SendMessage(TreeView.Handle, &H114, IntPtr.Zero, IntPtr.Zero)
            r = zu.Bounds
            r.X -= MinWidth
            r.Width += MinWidth
        Loop

    End Sub
    Private Sub TreeView_MouseDown(sender As Object, e As MouseEventArgs) Handles TreeView.MouseDown
        Me._TastaturEventCount = 0
        Dim _hasMouseNext As Boolean = True

        ' Select Case True form: the first Case whose condition is True runs, so Left is checked
        ' before XButton1, and XButton1 before XButton2.
        Select Case _hasMouseNext
            Case (e.Button And Windows.Forms.MouseButtons.Left) <> 0
                Dim c As TreeNode = Me._TreeView.SelectedNode
                If c Is Nothing Then Return

                ' A drag box is recorded only when the press lands within the bounds of the node
                ' that is already selected.
                Dim r As Rectangle = c.Bounds
                If r.Contains(e.Location) = True Then

                    Me._dragBoxFromMouseDown = GetDragBoxFromMouseDown(DirectCast(sender, System.Windows.Forms.TreeView), e)
                End If

            Case (e.Button And Windows.Forms.MouseButtons.XButton1) <> 0
                Dim node As TreeNode = _TreeView.SelectedNode
                If node Is Nothing Then Return

                Dim f As Rectangle
                ' If the node is fully visible and its X is exactly 35, it is already aligned and
                ' nothing changes. Otherwise it is brought into view, then &H114 with wParam 0 is
                ' sent until Bounds.X is at least 35.
                If TreeView.DisplayRectangle.Contains(node.Bounds) = True Then
                    f = node.Bounds
                    If f.X = 35 Then Return
                End If
                If TreeView.DisplayRectangle.Contains(node.Bounds) = False Then node.EnsureVisible()

                Dim myRect As Rectangle = node.Bounds
                myRect.X -= 35
                myRect.Width += 35
                Do Until myRect.X >= 0
                    WPDragDropBasics.SendMessage(TreeView.Handle, &H114, IntPtr.Zero, IntPtr.Zero)
                    myRect = node.Bounds
                    myRect.X -= 35
                    myRect.Width += 35
                Loop

            Case (e.Button And Windows.Forms.MouseButtons.XButton2) <> 0
                ' Toggles between the first and last entries of the selected node's level; with
                ' nothing selected the last root is chosen.
                If _TreeView.Nodes.Count = 0 Then Return
                Dim c As TreeNode = TreeView.SelectedNode
                Select Case True
                    Case c Is Nothing
                        TreeView.SelectedNode = TreeView.Nodes(TreeView.Nodes.Count - 1)
                        TreeView.SelectedNode.EnsureVisible()
                    Case c.Level = 0
                        If c Is TreeView.Nodes(TreeView.Nodes.Count - 1) Then
                            Me.TreeView.SelectedNode = TreeView.Nodes(0)
                        Else
                            TreeView.SelectedNode = TreeView.Nodes(TreeView.Nodes.Count - 1)
                        End If
                        TreeView.SelectedNode.EnsureVisible()
                    Case Else
                        Dim p As TreeNode = c.Parent
                        ' A parent with one child has the same first and last node, so nothing
                        ' changes.
                        If p.LastNode Is p.FirstNode Then Return
                        If c Is p.LastNode Then
                            TreeView.SelectedNode = p.FirstNode
                        Else
                            TreeView.SelectedNode = p.LastNode
                        End If
                        TreeView.SelectedNode.EnsureVisible()
                End Select
        End Select

    End Sub

    Private Sub TreeView_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeView.MouseUp
        ' Ends any pending drag, because the empty rectangle makes MouseMove's test false.
        _MustTransfer = False

        _dragBoxFromMouseDown = New Rectangle()

    End Sub
    Private Sub TreeView_MouseMove(sender As Object, e As MouseEventArgs) Handles TreeView.MouseMove
        ' True only after MouseDown recorded a box and the cursor has left it.
        Dim _MouseMoveNext As Boolean = ((_dragBoxFromMouseDown <> New Rectangle()) And _
                                         (Not _dragBoxFromMouseDown.Contains(e.X, e.Y)))

        If _MouseMoveNext = True Then
            Dim c As TreeNode = Me._TreeView.SelectedNode
            Select Case True
                Case c Is Nothing
                    _dragBoxFromMouseDown = New Rectangle()
                    _DragNode = Nothing
                    Exit Sub
                ' Cursor outside the box but still over the selected node: the box is kept, so a
                ' later move can still start the drag.
                Case c.Bounds.Contains(e.Location)
                    Exit Sub
                Case TypeOf (c) Is DirView.BaseNode
                    Dim b As DirView.BaseNode = CType(CType(c, Object), DirView.BaseNode)
                    ' BaseNodes are draggable only with Filled set; otherwise the pending drag is
                    ' cancelled. Nodes of other types skip this check.
                    Select Case CInt(b.WorkFlags And DirView.BaseNode.BaseNodeWorkFlags.Filled)
                        Case 0
                            _dragBoxFromMouseDown = New Rectangle()
                            _DragNode = Nothing
                            Exit Sub
                        Case Else
                            b = Nothing
                    End Select
            End Select
            _dragBoxFromMouseDown = New Rectangle()
            ' _DragNode stays set for the whole DoDragDrop call, which blocks until the drop ends,
            ' so DragOver in this tree can refuse the node itself as target.
            _DragNode = c
            Dim file As New System.Collections.Specialized.StringCollection()

            ' The node's Name is offered as the single entry of a file-drop list.
            file.Add(c.Name)
            Dim dataObj As DataObject = New DataObject
            dataObj.SetFileDropList(file)
            Dim results As DragDropEffects = _TreeView.DoDragDrop(dataObj, _
                                               DragDropEffects.Copy Or _
                                               DragDropEffects.Move Or _
                                               DragDropEffects.Link Or _
                                               DragDropEffects.Scroll)

            _DragNode = Nothing

            ' Any effect other than None means a target took the data, so the view is refreshed to
            ' show a possible move or copy.
            Select Case results
                Case DragDropEffects.None
                Case Else
                    Me.RefreshView()
            End Select
        End If
    End Sub
    Private Sub TreeView_DragEnter(sender As Object, e As DragEventArgs) Handles TreeView.DragEnter
        ' Marks the drag as over the tree, saves the prior selection, brings the form forward and
        ' focuses the tree.
        _bDragDropTreeView = True
        _DragDropTreeViewSelectedBefore = _TreeView.SelectedNode


        Dim tv As System.Windows.Forms.TreeView = DirectCast(sender, System.Windows.Forms.TreeView)
        tv.FindForm().Activate()
        tv.Select()
        ' The first handler whose DropType format is present decides alone: its DropTestData
        ' result sets _bOK_DragDrop and Copy or None, and later handlers and the file check are
        ' skipped.
        For Each handler As DragAndDropInterface In _DropHandler


            If e.Data.GetDataPresent(handler.DropType, True) = True Then
                If handler.DropTestData(CStr(e.Data.GetData(handler.DropType)), True, True, Nothing) = True Then


                    _bOK_DragDrop = True
                    e.Effect = DragDropEffects.Copy
                Else
                    _bOK_DragDrop = False


                    e.Effect = DragDropEffects.None
                End If
                Return
            End If
        Next

        ' Otherwise the drag counts as acceptable if any dragged path exists as a folder or file;
        ' if none exists, _bOK_DragDrop and e.Effect are left as they were.
        Dim file() As String = DragFiles(e)
        For i = 0 To file.GetUpperBound(0)
            If IO.Directory.Exists(file(i)) = True Then
                _bOK_DragDrop = True
                Return
            ElseIf IO.File.Exists(file(i)) = True Then
                _bOK_DragDrop = True
                Return
            End If
        Next
        tv = Nothing
    End Sub


    Private Sub TreeView_DragOver(sender As Object, e As DragEventArgs) Handles TreeView.DragOver

        Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)


        ' e.X and e.Y are screen coordinates, so they are converted to the tree's client
        ' coordinates before hit testing.
        Dim PointTV As System.Drawing.Point = CType(tv, Control).PointToClient(New System.Drawing.Point(e.X, e.Y))


        ' Hovering selects the node under the cursor, which is why DragEnter saves the earlier
        ' selection.
        Dim node As TreeNode = tv.GetNodeAt(PointTV)
        If Not node Is Nothing Then
            tv.SelectedNode = node
        End If

        ' Within 5 pixels of the top edge the tree scrolls one visible node up, unless the first
        ' root is already on top; exceptions are swallowed, and layout is resumed in Finally.
        If PointTV.Y < 5 Then 'Path ScrollUp

            If tv.Nodes.Count > 0 AndAlso Not tv.Nodes(0) Is tv.TopNode Then

                Try
                    tv.SuspendLayout()
                    tv.TopNode = tv.TopNode.PrevVisibleNode
                Catch ex As Exception
                Finally

                    tv.ResumeLayout()

                End Try

            End If
        End If
        ' Within 5 pixels of the bottom it scrolls one node down, but only when the hovered node
        ' has a next visible node.
        If PointTV.Y > tv.ClientSize.Height - 5 Then ' Path ScrollDown
            If Not node Is Nothing Then
                If Not node.NextVisibleNode Is Nothing Then
                    Try
                        tv.SuspendLayout()
                        tv.TopNode = tv.TopNode.NextVisibleNode
                    Catch ex As Exception
                    Finally
                        tv.ResumeLayout()
                    End Try
                End If
            End If
        End If

        ' Near the left or right edge, &H114 is sent with wParam 0 or 1 respectively, once per
        ' DragOver event.
        If PointTV.X < 5 Then
            WPDragDropBasics.SendMessage(TreeView.Handle, &H114, IntPtr.Zero, IntPtr.Zero)
        ElseIf PointTV.X > TreeView.DisplayRectangle.Width - 5 Then
            WPDragDropBasics.SendMessage(TreeView.Handle, &H114, New IntPtr(1), IntPtr.Zero)
        End If


        ' Dropping onto the dragged node is refused. When the cursor is over no node and the drag
        ' came from elsewhere, both are Nothing, so the effect is None as well.
        If node Is _DragNode = True Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim dropBase As DirView.BaseNode = TryCast(node, DirView.BaseNode)
        If Not dropBase Is Nothing Then
            With DirectCast(node, DirView.BaseNode)
                ' A BaseNode target accepts drops only when its StopDraggingTo bit is set; a
                ' cleared bit gives None.
                Select Case CInt(.WorkFlags And DirView.BaseNode.BaseNodeWorkFlags.StopDraggingTo)
                    Case 0
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    Case Else
                End Select


                ' ExtensionNode targets refuse any data a drop handler recognizes, and accept
                ' dragged paths only if every one exists as a file.
                Dim exNode As DirView.ExtensionNode = TryCast(node, DirView.ExtensionNode)
                If Not exNode Is Nothing Then
                    For Each handler As DragAndDropInterface In _DropHandler


                        If e.Data.GetDataPresent(handler.DropType, True) = True Then
                            e.Effect = DragDropEffects.None
                            Exit Sub
                        End If
                    Next
                    Dim files() As String = DragFiles(e)
                    For i = 0 To files.GetUpperBound(0)
                        If IO.File.Exists(files(i)) = False Then
                            e.Effect = DragDropEffects.None
                            Exit Sub
                        End If
                    Next
                End If
            End With
        End If
        tv = Nothing


        ' Reached only when no check above refused the drop; targets that pass keep the effect
        ' already set before this call.
        DragScroll(e)

    End Sub


End Class
