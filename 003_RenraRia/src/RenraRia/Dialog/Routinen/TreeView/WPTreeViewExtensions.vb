Namespace RenraRia.Dialog.Routinen.TreeView

    ''' <summary>
    ''' DragOver-Expand für einen TreeView: bleibt der Mauszeiger beim Ziehen über einem zugeklappten Knoten stehen,
    ''' wird dieser nach kurzer Zeit aufgeklappt.
    ''' </summary>
    Public Class WPTreeViewExtensions

        ''' <summary>
        ''' Tree whose DragOver, DragLeave and DragDrop events drive the timer; it is set once by
        ''' the constructor.
        ''' </summary>
        Private WithEvents _TreeView As System.Windows.Forms.TreeView
        ''' <summary>
        ''' One-shot delay of 700 ms. It starts when the pointer rests on a collapsed node that has
        ''' children, and it stops on every change of node, on leave and on drop.
        ''' </summary>
        Private WithEvents _ExpandTimer As New Timer With {.Interval = 700}
        ''' <summary>
        ''' Node under the pointer at the last DragOver. It is compared by reference, so repeated
        ''' DragOver events over the same node do not restart the delay.
        ''' </summary>
        Private _DragOverNode As TreeNode

        Public Sub New(ByVal treeView As System.Windows.Forms.TreeView)
            _TreeView = treeView
        End Sub

        Private Sub _TreeView_DragOver(sender As Object, e As DragEventArgs) Handles _TreeView.DragOver
            Dim node As TreeNode = _TreeView.GetNodeAt(_TreeView.PointToClient(New Point(e.X, e.Y)))
            If node Is _DragOverNode Then Return
            _DragOverNode = node
            _ExpandTimer.Stop()
            If node IsNot Nothing AndAlso Not node.IsExpanded AndAlso node.Nodes.Count > 0 Then _ExpandTimer.Start()
        End Sub

        Private Sub _TreeView_DragEnd(sender As Object, e As EventArgs) Handles _TreeView.DragLeave, _TreeView.DragDrop
            _ExpandTimer.Stop()
            _DragOverNode = Nothing
        End Sub

        Private Sub _ExpandTimer_Tick(sender As Object, e As EventArgs) Handles _ExpandTimer.Tick
            _ExpandTimer.Stop()
            ' Expands the node still hovered when the delay ends. The drag-end handler sets this
            ' to Nothing, so after a leave or drop nothing is expanded.
            If _DragOverNode IsNot Nothing Then _DragOverNode.Expand()
        End Sub

    End Class

End Namespace
