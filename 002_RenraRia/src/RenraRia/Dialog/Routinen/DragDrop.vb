' Helpers for starting and receiving drag-and-drop in Windows Forms lists. The
' GetDragBoxFromMouseDown overloads decide on a mouse press whether a drag may start from a
' ListView, TreeView or ListBox, returning a DragSize box around the press or Rectangle.Empty.
' DragFiles reads dropped data as paths and resolves shortcut files.
Namespace RenraRia.Dialog.Routinen
Public Class DragDrop
    Public Shared Function GetDragBoxFromMouseDown(ByVal lst As ListView, _
                                                ByVal e As MouseEventArgs) As Rectangle
        Dim lt As ListViewItem = lst.GetItemAt(e.X, e.Y)
        If lt IsNot Nothing AndAlso lt.Selected Then
            Dim dragSize As Size = SystemInformation.DragSize
            ' Shifting by one halves the drag size, centring the box on the press: a 4x4 DragSize
            ' at (10,20) gives a 4 by 4 box at (8,18).
            Return New Rectangle(New Point(e.X - (dragSize.Width >> 1), _
                                       e.Y - (dragSize.Height >> 1)), dragSize)
        End If
        Return Rectangle.Empty
    End Function
    Public Shared Function GetDragBoxFromMouseDown(ByVal tv As System.Windows.Forms.TreeView, _
                                               ByVal e As MouseEventArgs) As Rectangle
        Dim tn As TreeNode = tv.GetNodeAt(New Point(e.X, e.Y))
        If tn IsNot Nothing Then
            Dim dragSize As Size = SystemInformation.DragSize
            Return New Rectangle(New Point(e.X - (dragSize.Width >> 1), _
                                       e.Y - (dragSize.Height >> 1)), dragSize)
        End If
        Return Rectangle.Empty
    End Function
    Public Shared Function GetDragBoxFromMouseDown(ByVal lst As ListBox, _
                                           ByVal e As MouseEventArgs) As Rectangle
        If lst.SelectedIndices.Count = 0 Then Return Rectangle.Empty
        Dim dragBoxFromMouseDown As Rectangle = New Rectangle(lst.ClientRectangle.X, 0, lst.ClientRectangle.Width, lst.ItemHeight)
        For Each num As Integer In lst.SelectedIndices
            If num < lst.TopIndex Then Continue For
            ' Row top relative to the first visible item: with TopIndex 3, index 5 and ItemHeight
            ' 16 the row starts at Y 32; rows scrolled above or below the client area are skipped.
            dragBoxFromMouseDown.Y = (num - lst.TopIndex) * lst.ItemHeight
            If dragBoxFromMouseDown.Y > lst.ClientRectangle.Height Then Continue For
            If Not dragBoxFromMouseDown.Contains(e.Location) Then Continue For
            Dim dragSize As Size = SystemInformation.DragSize
            dragBoxFromMouseDown = New Rectangle(New Point(e.X - (dragSize.Width >> 1), _
                                       e.Y - (dragSize.Height >> 1)), dragSize)
            Return dragBoxFromMouseDown
        Next
        Return Rectangle.Empty
    End Function
    Public Shared Function DragFiles(ByVal e As System.Windows.Forms.DragEventArgs) As String()
        Dim files() As String = {}
        ' Select Case True takes the first matching branch, so a file drop list wins over a plain
        ' string, which wins over a string array; a string is split into one path per CRLF line.
        Select Case True
            Case e.Data.GetDataPresent(DataFormats.FileDrop)
                files = e.Data.GetData(DataFormats.FileDrop)
            Case e.Data.GetDataPresent(GetType(String))
                Dim str As String = e.Data.GetData(GetType(String))
                If String.IsNullOrEmpty(str) Then Return files
                files = str.Split(New String() {vbCrLf}, StringSplitOptions.None)
            Case e.Data.GetDataPresent(GetType(String()))
                files = e.Data.GetData(GetType(String()))
        End Select
        ' Existing files whose lower-cased extension matches ShellLink.FilexeAllowed are replaced
        ' by the link's Target; any exception ends the loop and the array is returned as resolved
        ' so far.
        Try
            For i As Integer = 0 To files.Length - 1
                If IO.File.Exists(files(i)) Then
                    Select Case IO.Path.GetExtension(files(i)).ToLower
                        Case ShellLink.FilexeAllowed
                            Using lnk As New ShellLink(files(i))
                                files(i) = lnk.Target
                            End Using
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
        Return files
    End Function

End Class
End Namespace
