' Shows a picture's EXIF/TIFF tag data in a tree view, a sectioned main grid and a detail grid,
' and handles edits to that data. ExifEdit turns the context-menu tag commands on or off and also
' controls date-tag editing in the grid click handler. A click on the main grid chooses an action
' from the clicked cell's type or from the IFD object stored in the Tag of the row's second cell.
' Adding date tags marks the view dirty, resets the drawn flags and redraws all three views. Clear
' empties every view and resets that state, and the two tree path helpers turn a node into a
' Name-based path and back.
Namespace Global
Partial Public Class ExifView
    Implements RenraRia.Localization.ILocalizationResource

#Region "Property Variables"
#If False Then ' repeat: declared in another file of this class
    Private WithEvents mv_TreeView As TreeView 'Holds the Tree View object
    Private WithEvents mv_MainGrid As WPSectionGrid 'Holds the grid control WPSectionGrid
    Private WithEvents mv_Grid As DataGridView
    Private WithEvents mv_ToolStrip As ToolStrip 'Holds the tool strip control
    Private WithEvents mv_ContextMenu As ContextMenuStrip
    Private WithEvents _CurrentTiffObject As Tiff
    Private mv_Status As ToolStripStatusLabel
    Private mv_bExifInitial As Boolean
    Private _Picture As Picture
    ''' <summary>
    ''' Set to False by Clear and after date tags are added through the grid, before the tree,
    ''' detail and main grid are redrawn.
    ''' </summary>
    Private mv_bDrawedMain As Boolean
    Private mv_bDrawedTree As Boolean
    Private mv_bDrawedDetail As Boolean
    ''' <summary>
    ''' Holds the Name-based path of the selected tree node, saved by Clear just before the nodes
    ''' are removed.
    ''' </summary>
    Private mv_ExifTreeKey As String
    ''' <summary>
    ''' Backing field for ExifEdit; the grid click handler also checks it before it allows editing
    ''' of the date tags.
    ''' </summary>
    Private mv_Edit As Boolean
    Private mv_DetailGrid As ExifDetailGrid
#End If
#End Region

#Region "Declarations - Public"
    ''' <summary>
    ''' Determines whether the ExifTags can be edited
    ''' </summary>
    Public Property ExifEdit As Boolean
        Get
            Return mv_Edit
        End Get
        Set(ByVal value As Boolean)
            mv_Edit = value
            ' Edit tag stays disabled in both states, and turning editing off also calls
            ' DestroyEditTiffTags. Each Find must return at least one item, or the (0) index
            ' throws.
            Select Case mv_Edit
                Case True
                    DirectCast(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = True
                    DirectCast(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = False
                    DirectCast(mv_ContextMenu.Items.Find("cmiDeleteTags", False)(0), ToolStripMenuItem).Enabled = True
                Case False
                    DirectCast(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = False
                    DirectCast(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = False
                    DirectCast(mv_ContextMenu.Items.Find("cmiDeleteTags", False)(0), ToolStripMenuItem).Enabled = False
                    DestroyEditTiffTags()
            End Select
        End Set
    End Property
#End Region

#Region "Declarations - Private"

#End Region

#Region "Events"
    Private Sub ExifTag_GridCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles mv_MainGrid.CellClick
        ' Header clicks report -1 and are ignored.
        If e.RowIndex = -1 Then Exit Sub
        If e.ColumnIndex = -1 Then Exit Sub
        Dim grid As DataGridView = DirectCast(sender, DataGridView)
        ' Select Case 1 against conditions converted to 1 or 0 takes the first true condition, so
        ' the Case order sets the priority. The cell-type checks on the clicked cell come before
        ' the checks on column 1's Tag, and a plain text box cell is handled only when no earlier
        ' case matched.
        Select Case 1
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewButtonCell, 1, 0))
                Dim row As DataGridViewRow = grid.Rows(e.RowIndex)
                Try
                    ' Copies the value stored in column 0's Tag into column 1, converted to that
                    ' cell's value type. A failed conversion, for example a non-numeric Tag for an
                    ' Integer cell, is shown as a message instead of being raised.
                    Select Case 1
                        Case CInt(If(row.Cells(1).ValueType Is GetType(Integer), 1, 0))
                            row.Cells(1).Value = CInt(row.Cells(0).Tag)
                        Case CInt(If(row.Cells(1).ValueType Is GetType(String), 1, 0))
                            row.Cells(1).Value = CStr(row.Cells(0).Tag)
                        Case Else
                            row.Cells(1).Value = row.Cells(0).Tag.ToString
                    End Select
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(mv_Grid, ex.Message, _Resources(97), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                End Try
                row = Nothing
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is RenraRia.Grid.Ableitungen.DataGridView_BigTextBoxCell, 1, 0))
                grid.BeginEdit(selectAll:=False)
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is RenraRia.Grid.RatingCell, 1, 0))
                grid.BeginEdit(False)
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(1).Tag Is RenraRia.Picture.IFDTag, 1, 0))
                ' Without edit mode a row holding a single tag does nothing; with edit mode, only
                ' the three date tags start in-place editing.
                If mv_Edit = False Then Exit Sub
                Dim ifdTag As RenraRia.Picture.IFDTag = DirectCast(grid.Rows(e.RowIndex).Cells(1).Tag, RenraRia.Picture.IFDTag)
                Select Case ifdTag.Tag
                    Case RenraRia.Picture.ExifTag.DateTime, RenraRia.Picture.ExifTag.DateTimeOriginal, RenraRia.Picture.ExifTag.DateTimeDigitized
                        DirectCast(sender, DataGridView).BeginEdit(selectAll:=False)
                End Select
                ifdTag = Nothing
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(1).Tag Is RenraRia.Picture.IFDTag(), 1, 0))
                Dim mvt() As RenraRia.Picture.IFDTag = DirectCast(grid.Rows(e.RowIndex).Cells(1).Tag, RenraRia.Picture.IFDTag())
                If mvt.Length = 0 Then Exit Sub
                Dim ifdTag As RenraRia.Picture.IFDTag = Nothing
                ' Uses the first non-null element, and an array holding only Nothing entries ends
                ' the handler.
                For i As Integer = 0 To mvt.GetUpperBound(0)
                    If mvt(i) Is Nothing Then Continue For
                    ifdTag = mvt(i)
                    Exit For
                Next
                If ifdTag Is Nothing Then Exit Sub
                Select Case ifdTag.Tag
                    Case RenraRia.Picture.ExifTag.DateTime, RenraRia.Picture.ExifTag.DateTimeOriginal, RenraRia.Picture.ExifTag.DateTimeDigitized
                        If mv_Edit = False Then Exit Sub
                        DirectCast(sender, DataGridView).BeginEdit(selectAll:=False)
                        Dim td As New dlgDateTime(CStr(ifdTag.Value))
                End Select
            ' A row holding a whole IFD opens a date dialog seeded with the current time. On OK
            ' the same value is written as both DateTimeOriginal and DateTimeDigitized.
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(1).Tag Is RenraRia.Picture.IFD, 1, 0))
                Dim td As New dlgDateTime(Now)
                Select Case td.ShowDialog(mv_TreeView)
                    Case DialogResult.OK
                        Dim oIFD As RenraRia.Picture.IFD = DirectCast(grid.Rows(e.RowIndex).Cells(1).Tag, RenraRia.Picture.IFD)
                        oIFD.TagAdd(RenraRia.Picture.ExifTag.DateTimeOriginal, td.GetExifDateTime)
                        oIFD.TagAdd(RenraRia.Picture.ExifTag.DateTimeDigitized, td.GetExifDateTime)
                        oIFD = Nothing
                        Dirty = True
                        ' The drawn flags are reset before the three redraw calls, in the same way
                        ' as in Clear, so the views are drawn again from _CurrentTiffObject with
                        ' the added tags.
                        mv_bDrawedDetail = False
                        mv_bDrawedMain = False
                        mv_bDrawedTree = False
                        CreateTreeView()
                        DrawDetailGrid(_CurrentTiffObject)
                        DrawMainGrid(_CurrentTiffObject)
                End Select
                td.Dispose()
            Case CInt(If(TypeOf grid.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewTextBoxCell, 1, 0))
                grid.BeginEdit(selectAll:=False)
        End Select
        grid = Nothing
    End Sub

#End Region

    Public Sub Clear()
        Try
            ' Errors here, such as a missing tsbIMGInfo item, are ignored so the rest of Clear
            ' still runs; the detail and main grid steps below swallow their errors the same way.
            mv_ToolStrip.Items("tsbIMGInfo").Enabled = False
        Catch ex As Exception

        End Try

        Try

            mv_TreeView.BeginUpdate()
            If mv_TreeView.SelectedNode IsNot Nothing Then
                Try
                    ' The selected node's Name path is stored in mv_ExifTreeKey before the nodes
                    ' are removed, and after Clear it is the only record of which node was
                    ' selected.
                    mv_ExifTreeKey = GenerateFullTreeNodePath(mv_TreeView.SelectedNode)
                Catch ex As NullReferenceException

                End Try
            End If
            mv_TreeView.Nodes.Clear()
        Finally
            ' EndUpdate runs in Finally so the tree leaves update mode even if clearing throws.
            mv_TreeView.EndUpdate()
        End Try
        Try
            mv_DetailGrid.Clear()
        Catch ex As Exception

        End Try

        With mv_MainGrid 'Clear the main grid
            Try
                .SuspendLayout()
                .HideAllSection()
                .ClearAllSection()
            Catch ex As Exception

            Finally
                .ResumeLayout()
            End Try
        End With

        ' Resets the drawn flags, the loaded picture and TIFF object and the dirty state, so
        ' nothing from the previous picture stays in this view's state.
        mv_bDrawedMain = False
        mv_bDrawedTree = False
        mv_bDrawedDetail = False

        _Picture = Nothing
        _CurrentTiffObject = Nothing
        mv_bExifInitial = False
        Dirty = False

        If mv_Status IsNot Nothing Then
            mv_Status.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Generates the full tree node path of the treenode.
    ''' </summary>
    ''' <param name="Node">The treenode.</param>
    ''' <returns>System.String.</returns>
    Public Function GenerateFullTreeNodePath(ByVal Node As TreeNode) As String
        Dim tn As TreeNode = Node
        ' The loop body returns on its first pass, so the loop only acts as a null check: a
        ' Nothing node gives an empty string.
        While tn IsNot Nothing
            Dim tv As TreeView = Node.TreeView
            Dim parts As New List(Of String)
            ' Walks up to the root, inserting each node's Name (not its Text) at the front. For
            ' example, child Exif under root IFD0 with separator \ gives IFD0\Exif.
            Do While Node IsNot Nothing
                parts.Insert(0, Node.Name)
                Node = Node.Parent
            Loop
            Return String.Join(tv.PathSeparator, parts.ToArray)
        End While
        Return ""
    End Function

    ''' <summary>
    ''' Finds the specified full treenode path and returns a TreeNode object.
    ''' </summary>
    ''' <param name="TreeView">TreeView</param>
    ''' <param name="Path">Full path of the node.</param>
    ''' <returns>System.Windows.Forms.TreeNode.</returns>
    Public Function FindFullTreeNodePath(ByVal TreeView As TreeView, ByVal Path As String) As TreeNode
        If TreeView Is Nothing Then
            Return Nothing
        ElseIf String.IsNullOrEmpty(Path) Then
            Return Nothing
        ElseIf TreeView.Nodes.Count = 0 Then
            Return Nothing
        End If
        'Declarations
        Dim tn() As String = Path.Split(New String() {TreeView.PathSeparator}, StringSplitOptions.None)
        Dim ftn() As TreeNode
        Dim cftn As TreeNode
        ' An empty first segment returns the first root node at once. Later segments are not
        ' checked, because the loop over them is only in the Else branch.
        If String.IsNullOrEmpty(tn(0)) Then
            cftn = TreeView.Nodes(0)
        Else
            ' The first segment is looked up by Name among the roots, then among each root's
            ' direct children. The first match wins, so duplicate names resolve to the earliest
            ' node.
            ftn = TreeView.Nodes.Find(tn(0), False)
            If ftn.Length = 0 Then
                For Each cn As TreeNode In TreeView.Nodes
                    ftn = cn.Nodes.Find(tn(0), False)
                    If ftn.Length > 0 Then
                        Exit For
                    End If
                Next
                If ftn.Length = 0 Then
                    Return Nothing
                End If

            End If
            cftn = ftn(0)
            For i As Integer = 1 To tn.GetUpperBound(0)
                ftn = cftn.Nodes.Find(tn(i), False)
                If ftn.Length = 0 Then
                    ' An empty segment steps to the first child, or stops at a leaf and returns
                    ' it; a named segment with no matching child makes the whole lookup return
                    ' Nothing. For example, IFD0\ splits into IFD0 and an empty segment, so it
                    ' descends from IFD0 to its first child.
                    If String.IsNullOrEmpty(tn(i)) Then
                        If cftn.Nodes.Count > 0 Then
                            cftn = cftn.Nodes(0)
                        Else
                            Return cftn
                        End If

                    Else
                        Return Nothing
                    End If

                Else
                    cftn = ftn(0)
                End If
            Next
        End If

        Return cftn
    End Function

#Region "Resources"
    ' The id number of each resource string corresponds to the index into this array.
#If False Then ' repeat: declared in another file of this class
    ''' <summary>
    ''' Indexed by resource id; the grid click handler passes entry 97 to the message box.
    ''' </summary>
    Private Shared _Resources() As String
#End If
#End Region

End Class
End Namespace
