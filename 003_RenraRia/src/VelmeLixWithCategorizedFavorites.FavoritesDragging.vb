' Lets the user drag favorite and entry nodes within the Favorites tree view and shows where a
' drop would land. A press records a drag box, and MouseMove starts DoDragDrop once the cursor
' leaves that box, with a picture of the node as the drag image. DragEnter and DragOver both pass
' through TestDragFeature, which sets the drop icon through _SetDragPos, scrolls near the edges,
' picks the drag effect and stores the yellow insertion line in _DragTreeViewLineRectangle.
' _Favorites_DrawNode paints that line while the tree is owner-drawn. Hovering on a collapsed node
' arms _OpenTimer, whose Tick expands the node stored in _UnderlyingNode.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports RenraRia.Dialog.Routinen.DragDropBasics
Imports System.Runtime.InteropServices
Imports RenraRia.Localization

Partial Public Class VelmeLixWithCategorizedFavorites : Inherits UserControl : Implements ILocalizationResource

    'Private field variables and objects
#Region "private Felder und Objekte"

    ''' <summary>
    ''' Set when a drag starts and cleared when a drag is refused for a null selection or a
    ''' category. The payload that TestDragFeature compares against is read back from the data
    ''' object, not from this field.
    ''' </summary>
    Private _DragNode As TreeNode

    ''' <summary>
    ''' WithEvents makes _OpenTimer_Tick follow whichever timer instance is assigned here.
    ''' TestDragFeature replaces the timer each time the cursor reaches a new collapsed node, and
    ''' the tick handler and the drag cleanup set it back to Nothing.
    ''' </summary>
    Private WithEvents _OpenTimer As System.Windows.Forms.Timer

#End Region

#Region "Simpletreeview DnD Events"

    ''' <summary>
    ''' Node under the cursor at the last drag test. The open timer expands this node, so it must
    ''' stay in step with the timer that is running.
    ''' </summary>
    Private _UnderlyingNode As TreeNode

    ''' <summary>
    ''' Stores the drop position and updates the info panel of the active drag window to match. The
    ''' icon is looked up in ilDragSymbols by the enum member's name, so DropPosition.Right uses the
    ''' image key "Right". DropPosition.Nothing hides the panel and clears its image instead. When
    ''' Basic.WPDragWindowEventArgs returns Nothing, only _DragPos changes.
    ''' </summary>
    Private Sub _SetDragPos(dragPos As DropPosition)

        _DragPos = dragPos

        Dim myDragWindow As WPDragWindowEventArgs = Basic.WPDragWindowEventArgs
        If (myDragWindow Is Nothing) = False Then

            Do
                With myDragWindow

                    Select Case dragPos
                        Case DropPosition.Nothing
                            .InfoPanel.BackgroundImage = Nothing
                            .InfoPanelVisible = False
                        Case Else
                            .InfoPanel.BackgroundImage = ilDragSymbols.Images(dragPos.ToString)
                            .InfoPanelVisible = True
                    End Select
                End With
            Loop While False
        End If

    End Sub

    ''' <summary>
    ''' If the pointer leaves the tree while a mouse button is held, the drop icon is hidden. A
    ''' plain hover exit without a button changes nothing.
    ''' </summary>
    Private Sub _Favorites_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Favorites.MouseLeave

        Select Case System.Windows.Forms.Control.MouseButtons
            Case System.Windows.Forms.MouseButtons.None
            Case Else
                _SetDragPos(DropPosition.Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' A drag starts only when a drag box exists, the cursor is outside it and a button is still
    ''' pressed. The box keeps small jitters after a click from being taken as a drag.
    ''' </summary>
    Private Sub _Favorites_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Favorites.MouseMove

        With _dragBoxFromMouseDown
            If _
            .IsEmpty = False AndAlso
            .Contains(e.X, e.Y) = False AndAlso
            e.Button <> System.Windows.Forms.MouseButtons.None Then

                ' TryCast gives Nothing for a sender that is not a TreeView. The next line then
                ' fails, so this handler relies on being attached only to tree views.
                Dim mySimpleTreeView As TreeView = TryCast(sender, TreeView)
                Dim mySelectedNode As TreeNode = mySimpleTreeView.SelectedNode

                ' Each guard exits the handler early. A null selection and a category node also
                ' clear the drag box, so nothing more happens until the next press. Moving inside
                ' the node's own bounds keeps the box, so the drag can still start later.
                Do
                    If mySelectedNode Is Nothing Then
                        _dragBoxFromMouseDown = Rectangle.Empty
                        _DragNode = Nothing
                        Exit Sub
                    End If

                    ' Dragvorgang nicht starten, wenn die
                    ' Maustaste nur innerhalb von _DragNode
                    ' verschoben wurde.
                    With mySelectedNode
                        If .Bounds.Contains(e.Location) = True Then
                            Exit Sub
                        End If
                    End With
                    If TypeOf (mySelectedNode) Is WPTreeNodeCategory Then
                        ' Do not initiate a drag operation with a category!
                        _dragBoxFromMouseDown = Rectangle.Empty
                        _DragNode = Nothing
                        Exit Sub
                    End If

                Exit Do
                Loop

                _dragBoxFromMouseDown = Rectangle.Empty
                Dim mySimpleTreeView2 As TreeView = DirectCast(sender, TreeView)
                ' Owner-draw text mode sends painting through _Favorites_DrawNode, which is needed
                ' to show the yellow insertion line during the drag. The mode is set back to
                ' Normal after DoDragDrop returns.
                mySimpleTreeView2.DrawMode = TreeViewDrawMode.OwnerDrawText

                Dim myDragImageSize As Rectangle = mySelectedNode.Bounds
                ' The drag image is as tall as the node and wider by that height, leaving a square
                ' on the left. For bounds of 80x16 the bitmap is 96x16: a white 16x16 square, then
                ' the node's pixels at x 16 to 96.
                Using myDragImage As New Bitmap(myDragImageSize.Width + mySelectedNode.Bounds.Height, mySelectedNode.Bounds.Height, Imaging.PixelFormat.Format24bppRgb)
                    Using myTreeViewBitmap As New Bitmap(mySimpleTreeView2.Bounds.Width, mySimpleTreeView2.Bounds.Height, Imaging.PixelFormat.Format24bppRgb)
                        ' Update flushes pending paints first, so the screenshot of the whole tree
                        ' shows its current state.
                        mySimpleTreeView2.Update()
                        mySimpleTreeView2.DrawToBitmap(myTreeViewBitmap, New Rectangle(Point.Empty, myTreeViewBitmap.Size))
                        _DragNode = mySelectedNode
                        Using myGraphics As Graphics = Graphics.FromImage(myDragImage)
                            myGraphics.FillRectangle(Brushes.White, 0, 0, myDragImage.Height, myDragImage.Height)
                            Dim myDragBoxPosition As Rectangle = mySelectedNode.Bounds
                            ' Copying from 2 pixels right of and below the node's bounds takes the
                            ' node text from the tree screenshot. The source rectangle keeps the
                            ' node's size.
                            myDragBoxPosition.X = myDragBoxPosition.X + 2
                            myDragBoxPosition.Y = myDragBoxPosition.Y + 2
                            myGraphics.DrawImage(myTreeViewBitmap, New Rectangle(New Point(myDragImage.Height, 0), mySelectedNode.Bounds.Size), myDragBoxPosition, GraphicsUnit.Pixel)
                        End Using
                    End Using

                    Dim myDragWindowRegions As New List(Of Region)
                    ' The cursor region leaves out the first 16 pixels, which is the width of the
                    ' white square only when the node is 16 pixels high. The second region covers
                    ' the whole image.
                    myDragWindowRegions.Add(New Region(New Rectangle(16, 0, (myDragImage.Width - 16), myDragImage.Height))) ' Für Cursor (im Background)
                    myDragWindowRegions.Add(New Region(New Rectangle(Point.Empty, myDragImage.Size))) ' Für Image (im Vordergrund)

                    Using myWPDragWindow As New WPDragWindowEventArgs(mySimpleTreeView2, True, myDragImage, myDragWindowRegions)

                        Try
                            ' The Down icon is shown before the drag begins, so the drag window
                            ' has a symbol from the start. TestDragFeature changes it as the
                            ' cursor moves.
                            _SetDragPos(DropPosition.Down)
                            Dim myDataObject As New DataObject()
                            ' Node payloads are stored under the type's FullName, which is what
                            ' TestDragFeature searches myFormats for. Only WPTreeNodeEntry and
                            ' WPTreeNodeFavorit payloads count as node drags there.
                            myDataObject.SetText(mySelectedNode.Name)
                            myDataObject.SetData(mySelectedNode.GetType(), mySelectedNode)
                            ' DoDragDrop blocks until the drop ends or is cancelled. The
                            ' DragEnter, DragOver and DragLeave handlers run during this call.
                            mySimpleTreeView2.DoDragDrop(myDataObject, DragDropEffects.All)
                        Catch

                        Finally
                            ' Once the drag ends, the last yellow line is erased by invalidating
                            ' its area and repainting at once. It is then cleared, so later paints
                            ' do not draw it again.
                            If _DragTreeViewLineRectangle <> Rectangle.Empty Then
                                mySimpleTreeView2.Invalidate(_DragTreeViewLineRectangle)
                                _DragTreeViewLineRectangle = Rectangle.Empty
                                mySimpleTreeView2.Update()
                            End If

                            ' Stoppt ggf. ablaufenden Timer.
                            If _OpenTimer Is Nothing = False Then
                                ' Any pending auto-expand is cancelled so a node does not open
                                ' after the drag has finished.
                                _OpenTimer.Stop()
                                _OpenTimer.Dispose()
                                _OpenTimer = Nothing
                                _UnderlyingNode = Nothing
                            End If
                        End Try
                    End Using
                End Using
                mySimpleTreeView2.DrawMode = TreeViewDrawMode.Normal
            End If
        End With


    End Sub

    Private Sub _Favorites_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Favorites.MouseUp

        ' Clearing the box means a later MouseMove with a button down cannot start a drag without
        ' a new press first.
        _dragBoxFromMouseDown = Rectangle.Empty
    End Sub

    Private Sub _Favorites_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Favorites.DragEnter

        With DirectCast(sender, TreeView)
            ' Owner drawing is switched on so a drag that came from outside the tree can also show
            ' the insertion line. The first test then runs right away, so effect and marker are
            ' set on entry.
            .DrawMode = TreeViewDrawMode.OwnerDrawText
        End With
        _SetDragPos(DropPosition.Down)

        TestDragFeature(DirectCast(sender, TreeView), e)
    End Sub

    Private Sub _Favorites_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Favorites.DragLeave

        _SetDragPos(DropPosition.Nothing)

        ' Turns off the owner drawing that DragEnter or the drag start switched on.
        DirectCast(sender, TreeView).DrawMode = TreeViewDrawMode.Normal
    End Sub

    Private Sub _Favorites_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Favorites.DragOver

        TestDragFeature(DirectCast(sender, TreeView), e)
    End Sub

    Private Sub _OpenTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _OpenTimer.Tick

        ' The timer fires only once. It is stopped and disposed before the node expands, and
        ' TestDragFeature starts a new one for the next node.
        _OpenTimer.Stop()
        _OpenTimer.Dispose()
        _OpenTimer = Nothing

        If _UnderlyingNode Is Nothing = False Then

            _UnderlyingNode.Expand()
            _UnderlyingNode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Evaluates one drag position: arms auto-expand, sets the drop icon, scrolls at the edges,
    ''' chooses e.Effect and moves the insertion line. Returns True only when a node or text payload
    ''' may be dropped here. The Finally block still sets the effect to None when no node is under
    ''' the cursor, even after a True return.
    ''' </summary>
    Private Function TestDragFeature(ByVal targetTreeView As TreeView, ByVal e As DragEventArgs) As Boolean

        Dim myFormats As String() = e.Data.GetFormats()

        Dim myDragNode As TreeNode

        With targetTreeView
            Dim myCursorPoint As Point = .PointToClient(New Point(e.X, e.Y))
            Dim myUnderlyingNode As TreeNode = targetTreeView.GetNodeAt(myCursorPoint)

            ' The timer restarts only when the cursor reaches a different node. Staying on one
            ' collapsed node for 1500 ms lets the Tick handler expand it, while moving on resets
            ' the wait.
            If myUnderlyingNode Is _UnderlyingNode = False Then
                _UnderlyingNode = myUnderlyingNode
                If myUnderlyingNode Is Nothing = False Then
                    If myUnderlyingNode.IsExpanded = False Then
                        If Me._OpenTimer Is Nothing = False Then
                            Me._OpenTimer.Stop()
                            Me._OpenTimer.Dispose()
                        End If
                        Me._OpenTimer = New Timer With {.Interval = 1500}
                        Me._OpenTimer.Start()
                    End If
                End If
            End If

            ' WPTreeNodeEntry is looked up first, then WPTreeNodeFavorit. This stays Nothing for a
            ' text-only drop.
            myDragNode = DirectCast(e.Data.GetData(GetType(WPTreeNodeEntry)), TreeNode)
            If myDragNode Is Nothing = True Then
                myDragNode = DirectCast(e.Data.GetData(GetType(WPTreeNodeFavorit)), TreeNode)
            End If

            ' The line rectangle from the previous call is kept. It is invalidated if the line
            ' moves, and also by the end-of-list scroll.
            Dim myTreeViewLineRectangle As Rectangle = _DragTreeViewLineRectangle
            If myUnderlyingNode Is Nothing = False Then
                ' Indentation left of a node's bounds counts as a Down position, except on
                ' categories. With bounds X = 40 and the cursor at X = 30 over a favorite or entry
                ' the icon is Down, while at X = 50 it is Down for a favorite and Right for other
                ' nodes. The Select Case guards call _SetDragPos only when the position changes.
                If myCursorPoint.X >= myUnderlyingNode.Bounds.X OrElse TypeOf (myUnderlyingNode) Is WPTreeNodeCategory Then
                    If TypeOf (myUnderlyingNode) Is WPTreeNodeFavorit Then

                        Select Case _DragPos
                            Case DropPosition.Down
                            Case Else
                                _SetDragPos(DropPosition.Down)
                        End Select
                    Else
                        Select Case _DragPos
                            Case DropPosition.Right
                            Case Else
                                _SetDragPos(DropPosition.Right)
                        End Select
                    End If
                Else
                    Select Case _DragPos
                        Case DropPosition.Down
                        Case Else
                            _SetDragPos(DropPosition.Down)
                    End Select
                End If
            Else
                _SetDragPos(DropPosition.Nothing)
            End If

            Try
                Dim myTreeView As TreeView = targetTreeView
                ' Scrolling starts when the cursor is within 5 pixels of an edge. Before each
                ' scroll the marker area is repainted without the line, so scrolling does not
                ' carry a stale yellow line to a new row.
                If myCursorPoint.Y < 5 Then ' Scroll-Up-Begin
                    ' One visible node up per drag test, and only while the first root node is not
                    ' already at the top.
                    If myTreeView.Nodes.Count > 0 AndAlso myTreeView.Nodes(0) Is myTreeView.TopNode = False Then ' Scrollen
                        Try
                            myTreeView.SuspendLayout()
                            myTreeView.Invalidate(_DragTreeViewLineRectangle)
                            _DragTreeViewLineRectangle = Rectangle.Empty
                            myTreeView.Update()
                            myTreeView.TopNode = myTreeView.TopNode.PrevVisibleNode
                        Catch
                        Finally
                            myTreeView.ResumeLayout()
                        End Try
                    End If
                End If

                ' With a client height of 200, a Y above 195 scrolls down one visible node,
                ' provided the node under the cursor has a successor.
                If myCursorPoint.Y > myTreeView.ClientSize.Height - 5 Then ' Scroll-Down-Begin
                    If myUnderlyingNode Is Nothing = False AndAlso myUnderlyingNode.NextVisibleNode Is Nothing = False Then ' Scrollen
                        Try
                            myTreeView.SuspendLayout()
                            myTreeView.Invalidate(_DragTreeViewLineRectangle)
                            _DragTreeViewLineRectangle = Rectangle.Empty
                            myTreeView.Update()
                            myTreeView.TopNode = myTreeView.TopNode.NextVisibleNode
                        Catch
                        Finally
                            myTreeView.ResumeLayout()
                        End Try
                    End If
                End If
                If myCursorPoint.X < 5 Then ' Scrollen nach Links
                    Try
                        myTreeView.SuspendLayout()
                        myTreeView.Invalidate(_DragTreeViewLineRectangle)
                        _DragTreeViewLineRectangle = Rectangle.Empty
                        myTreeView.Update()
                    Catch
                    Finally
                        myTreeView.ResumeLayout()
                    End Try
                    ' Horizontal scrolling is left to the native tree view through a window
                    ' message, one line per drag test.
                    WPDragDropBasics.SendMessage(targetTreeView.Handle, 276, IntPtr.Zero, IntPtr.Zero) ' WM_HSCROLL, SB_LINELEFT
                ElseIf myCursorPoint.X > targetTreeView.DisplayRectangle.Width - 5 Then ' Scrollen nach Rechts
                    Try
                        myTreeView.SuspendLayout()
                        myTreeView.Invalidate(_DragTreeViewLineRectangle)
                        _DragTreeViewLineRectangle = Rectangle.Empty
                        myTreeView.Update()
                    Catch
                    Finally
                        myTreeView.ResumeLayout()
                    End Try
                    WPDragDropBasics.SendMessage(targetTreeView.Handle, 276, New IntPtr(1), IntPtr.Zero) ' WM_HSCROLL, SB_LINERIGHT
                End If
                ' Handles a last visible node that is only partly shown. If its bottom edge is
                ' below the client area, one more node is scrolled so it comes fully into view.
                If myUnderlyingNode Is Nothing = False AndAlso myUnderlyingNode.NextVisibleNode Is Nothing = True AndAlso myUnderlyingNode.Bounds.Y + myUnderlyingNode.Bounds.Height > targetTreeView.ClientRectangle.Height Then ' Scroll-Down-End
                    Try
                        myTreeView.SuspendLayout()
                        myTreeView.Invalidate(myTreeViewLineRectangle)
                        _DragTreeViewLineRectangle = Rectangle.Empty
                        myTreeView.Update()
                        myTreeView.TopNode = myTreeView.TopNode.NextVisibleNode
                    Catch
                    Finally
                        myTreeView.ResumeLayout()
                    End Try
                End If

                ' Node payloads win over text, since a node drag also carries the node name as
                ' text.
                If _
                Array.IndexOf(Of String)(myFormats, GetType(WPTreeNodeEntry).FullName) > -1 OrElse
                Array.IndexOf(Of String)(myFormats, GetType(WPTreeNodeFavorit).FullName) > -1 Then

                    ' Dropping a node onto itself is refused.
                    If myUnderlyingNode Is myDragNode Then
                        e.Effect = DragDropEffects.None
                        Return False
                    End If

                    ' Bit 8 of KeyState is the Ctrl key. Holding it copies the node, otherwise the
                    ' node is moved.
                    If CBool((e.KeyState And 8)) Then
                        e.Effect = DragDropEffects.Copy
                    Else
                        e.Effect = DragDropEffects.Move
                    End If
                    Return True
                ElseIf Array.IndexOf(Of String)(myFormats, DataFormats.UnicodeText) > -1 Then
                    e.Effect = DragDropEffects.Copy
                    Return True
                Else
                    e.Effect = DragDropEffects.None
                End If

            Finally
                ' Runs after each path, including the returns above. Over empty space the old line
                ' is erased and the effect is forced to None.
                If myUnderlyingNode Is Nothing = True Then

                    If _DragTreeViewLineRectangle <> Rectangle.Empty Then
                        targetTreeView.Invalidate(myTreeViewLineRectangle)
                    End If
                    _DragTreeViewLineRectangle = Rectangle.Empty

                    e.Effect = DragDropEffects.None
                Else
                    ' The line is a 3-pixel strip at the node's bottom edge, 2 pixels in from each
                    ' side of the client area. For Bounds.Y = 32 and Height = 16 it covers rows 46
                    ' to 48.
                    _DragTreeViewLineRectangle = myUnderlyingNode.Bounds
                    _DragTreeViewLineRectangle.Y = _DragTreeViewLineRectangle.Y + (_DragTreeViewLineRectangle.Height - 2)
                    _DragTreeViewLineRectangle.Height = 3

                    _DragTreeViewLineRectangle.X = 2
                    _DragTreeViewLineRectangle.Width = targetTreeView.ClientRectangle.Width - 4

                    ' Both areas are invalidated only when the line moved, which keeps repainting
                    ' on each DragOver down. Update then paints them at once.
                    If _DragTreeViewLineRectangle <> myTreeViewLineRectangle Then
                        targetTreeView.Invalidate(myTreeViewLineRectangle)
                        targetTreeView.Invalidate(_DragTreeViewLineRectangle)
                    End If
                End If
                targetTreeView.Update()

            End Try

        End With

        ' Reached only when the data has neither a node nor a text format.
        Return False
    End Function

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub _Favorites_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles Favorites.DrawNode

        'Stellt ein Draufschweben eines Knotens im Element grafisch dar.
        'Nachstehende Quelle wurde hier im Quelltext und im Designer teilweise umgestellt (als Bugfixing zu Beginn der Funktion).
        'Quelle:  https://msdn.microsoft.com/de-de/library/aa302360.aspx?f=255&MSPPError=-2147217396

        If e.Node.Bounds.Size.IsEmpty = False Then

            Dim myTreeView As TreeView = DirectCast(sender, TreeView)
            Dim myBounds As Rectangle = e.Bounds
            Dim myRect As Rectangle = myBounds
            Dim myColor As Color = e.Node.ForeColor
            If myColor = Color.Empty Then myColor = myTreeView.ForeColor

            Dim myNodeString As String = e.Node.Text
            If myNodeString Is Nothing Then myNodeString = ""

            With e.Graphics
                ' The highlight box fits the measured text, plus 4 pixels for the border, instead
                ' of filling the full row width that e.Bounds may report.
                myRect.Size = TextRenderer.MeasureText(e.Graphics, myNodeString, DirectCast(sender, TreeView).Font, myBounds.Size, _TextFormatFlags)
                myBounds.Width = (myRect.Width + 4) ' Amende für Umrandung usw.
                myBounds.X = myBounds.X + 1 ' Rectangle moves 1 pixel to the right and to be more visually appealing.
            End With

            ' Select Case True takes the first matching state, so Disabled wins over Focused,
            ' Focused over Selected, and Selected over Hot.
            Select Case True
                Case myTreeView.Enabled = False
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, SystemColors.GrayText, _TextFormatFlags)

                Case (e.State And TreeNodeStates.Focused) <> 0
                    e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Highlight, myBounds)
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, SystemColors.HighlightText, _TextFormatFlags)

                Case (e.State And TreeNodeStates.Selected) <> 0
                    e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Highlight, myBounds)
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, SystemColors.HighlightText, _TextFormatFlags)

                Case (e.State And TreeNodeStates.Hot) <> 0
                    If (e.State And TreeNodeStates.Selected) <> 0 Then
                        TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, SystemColors.HighlightText, _TextFormatFlags)
                    Else
                        TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, myColor, _TextFormatFlags)
                    End If
                    ' DrawRectangle outlines one pixel beyond the given width and height, so both
                    ' are reduced by one to keep the frame inside the box.
                    myBounds.Width = myBounds.Width - 1
                    myBounds.Height = myBounds.Height - 1
                    e.Graphics.DrawRectangle(Pens.Silver, myBounds)

                Case Else
                    TextRenderer.DrawText(e.Graphics, e.Node.Text, myTreeView.Font, myBounds, myColor, _TextFormatFlags)

            End Select

            myTreeView = Nothing
            ' Bounds are reset to the full row, so the insertion line is painted in each row it
            ' touches, not just inside the text box.
            myBounds = e.Bounds
            If myBounds.IntersectsWith(_DragTreeViewLineRectangle) = True Then
                e.Graphics.FillRectangle(Brushes.Yellow, _DragTreeViewLineRectangle)
                Dim myRectangleMoveTo As Rectangle = _DragTreeViewLineRectangle
                ' The 1-pixel reduction keeps the border inside the yellow fill, for the same
                ' reason as the hot-item frame.
                myRectangleMoveTo.Width = myRectangleMoveTo.Width - 1
                myRectangleMoveTo.Height = myRectangleMoveTo.Height - 1
                e.Graphics.DrawRectangle(SystemPens.MenuHighlight, myRectangleMoveTo)
            End If

        End If
    End Sub

#End Region


End Class
