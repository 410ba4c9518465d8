Namespace RenraRia.Dialog.Routinen.TreeView
<HideModuleName()> _
Public Module Basic
    Private Class TreeNodeTextComparer
        Implements IComparer(Of TreeNode)
        Private _Direction As RenraRia.Enums.SortDirection = Enums.SortDirection.Asc
        Sub New()
        End Sub
        Sub New(ByVal dir As Enums.SortDirection)
            Me._Direction = dir
        End Sub
        Public Function Compare(ByVal x As TreeNode, ByVal y As TreeNode) As Integer _
                Implements IComparer(Of TreeNode).Compare
            Return String.Compare(x.Text, y.Text, True) * Me._Direction
        End Function
    End Class
    ''' <summary>
    ''' Sortiert einen TreeView
    ''' </summary>
    ''' <param name="tv">Der zu sortierende TreeView</param>
    ''' <param name="recursive">Soll auch jede Gruppe des TreeViews sortiert werden?</param>
    ''' <param name="dir">Sortierrichtung aufsteigend oder absteigend</param>
    Public Sub SortByText(ByVal tv As System.Windows.Forms.TreeView, _
                            Optional ByVal recursive As Boolean = True, _
                            Optional ByVal dir As RenraRia.Enums.SortDirection = Enums.SortDirection.Asc)
        SortByText(tv.Nodes, recursive, dir)
    End Sub
    ''' <summary>
    ''' Sortiert eine TreeNode
    ''' </summary>
    ''' <param name="tn">Die zu sortierende Node</param>
    ''' <param name="recursive">Soll auch jede Untergruppe sortiert werden?</param>
    ''' <param name="dir">Sortierrichtung aufsteigend oder absteigend</param>
    Public Sub SortByText(ByVal tn As TreeNode, _
                            Optional ByVal recursive As Boolean = False, _
                            Optional ByVal dir As RenraRia.Enums.SortDirection = Enums.SortDirection.Asc)
        SortByText(tn.Nodes, recursive, dir)
    End Sub

    Private Sub SortByText(ByVal tnc As TreeNodeCollection, _
                            Optional ByVal recursive As Boolean = True, _
                            Optional ByVal dir As RenraRia.Enums.SortDirection = Enums.SortDirection.Asc)
        If tnc.Count < 2 Then Exit Sub
        Dim tnca(tnc.Count - 1) As TreeNode

        tnc.CopyTo(tnca, 0)
        Dim tcomp As New TreeNodeTextComparer(dir)
        Array.Sort(tnca, AddressOf tcomp.Compare)

        tnc.Clear()
        tnc.AddRange(tnca)

        If recursive Then
            For Each t As TreeNode In tnca
                SortByText(t.Nodes, recursive, dir)
            Next
        End If
    End Sub
End Module
End Namespace
