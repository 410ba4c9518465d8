Imports RenraRia.Enums

Namespace RenraRia.Dialog.Routinen.TreeView
	<HideModuleName()>
	Public Module Basic
		Private Class NodeTextComparer
			Implements IComparer(Of TreeNode)

			Sub New()
			End Sub
			Sub New(ByVal direction As SortDirection)
				_Direction = direction
			End Sub

			Public Function Compare(ByVal x As TreeNode, y As TreeNode) As Integer Implements IComparer(Of TreeNode).Compare
				Return String.Compare(x.Text, y.Text, True) * _Direction
			End Function
			Private _Direction As SortDirection = SortDirection.Asc
		End Class

		''' <summary>
		''' Sortiert einen TreeView-Container nach dem Anzeigestring um.
		''' </summary>
		''' <param name="tree">Der TreeView, der einsortiert werden soll.</param>
		''' <param name="recursive">Ist es True, dann wird auf allen Stufen sortiert. Andernfalls aktuell eine Ebene.</param>
		''' <param name="direction">Die Sortierung</param>
		Public Sub SortByText(ByVal tree As System.Windows.Forms.TreeView, Optional ByVal recursive As Boolean = True, Optional ByVal direction As SortDirection = SortDirection.Asc)
			SortByText(tree.Nodes, recursive, direction)
		End Sub

		''' <summary>
		''' Sortiert einen Knoten eines TreeViews nach dessen Anzeigestring um.
		''' </summary>
		''' <param name="node">Der Knoten des TreeViews, dessen Knoten einsortiert werden sollen.</param>
		''' <param name="recursive">Ist es True, dann wird auf allen Stufen sortiert. Andernfalls aktuell eine Ebene.</param>
		''' <param name="direction">Die Sortierung</param>
		Public Sub SortByText(ByVal node As TreeNode, Optional ByVal recursive As Boolean = False, Optional ByVal direction As SortDirection = SortDirection.Asc)
			SortByText(node.Nodes, recursive, direction)
		End Sub

		''' <summary>
		''' Sortiert einen TreeView-Container nach dem Anzeigestring um.
		''' </summary>
		''' <param name="nodes">Der TreeView-Container, der einsortiert werden soll.</param>
		''' <param name="recursive">Ist es True, dann wird auf allen Stufen sortiert. Andernfalls aktuell eine Ebene.</param>
		''' <param name="direction">Die Sortierung</param>
		Private Sub SortByText(ByVal nodes As TreeNodeCollection, Optional ByVal recursive As Boolean = True, Optional ByVal direction As SortDirection = SortDirection.Asc)
			Select Case nodes.Count
				Case Is < 2 : Exit Sub
			End Select

			Dim sorted As TreeNode() = New TreeNode(nodes.Count - 1) {}
			nodes.CopyTo(sorted, 0)
			Dim comparer As New NodeTextComparer(direction)
			Array.Sort(sorted, AddressOf comparer.Compare)

			nodes.Clear()
			nodes.AddRange(sorted)

			Select Case recursive
				Case True
					For Each x As TreeNode In sorted
						SortByText(x.Nodes, recursive, direction)
					Next
			End Select
		End Sub
	End Module
End Namespace
