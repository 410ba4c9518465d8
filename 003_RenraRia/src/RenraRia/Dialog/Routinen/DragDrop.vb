' Supports WinForms drag and drop. On mouse-down, the GetDragBoxFromMouseDown overloads compute a
' box around the cursor that later mouse positions can be tested against before a drag starts.
' Each overload returns Rectangle.Empty when nothing draggable is under the cursor. DragFiles
' collects paths from dropped data and replaces each existing .lnk file with its Target.
Namespace RenraRia.Dialog.Routinen
	Public Class DragDrop
		Public Shared Function GetDragBoxFromMouseDown(ByVal view As ListView, ByVal e As MouseEventArgs) As Rectangle
			Dim item As ListViewItem = view.GetItemAt(e.X, e.Y)

			' Only an item that is already selected gets a drag box here, whereas the TreeView
			' overload accepts any node.
			If item IsNot Nothing AndAlso item.Selected Then
				Dim dragSize As Size = SystemInformation.DragSize
				' The box has the system drag size and is centred on the click. With a 4x4 drag
				' size at (100, 50), it spans 98..102 by 48..52.
				Dim location As Point = New Point(e.X - (dragSize.Width >> 1), e.Y - (dragSize.Height >> 1))

				Return New Rectangle(location, dragSize)
			Else
				Return Rectangle.Empty
			End If
		End Function
		Public Shared Function GetDragBoxFromMouseDown(ByVal tree As System.Windows.Forms.TreeView, ByVal e As MouseEventArgs) As Rectangle
			With tree
				Dim node As TreeNode = .GetNodeAt(New Point(e.X, e.Y))

				If node IsNot Nothing Then
					Dim dragSize As Size = SystemInformation.DragSize
					Dim location As Point = New Point(e.X - (dragSize.Width >> 1), e.Y - (dragSize.Height >> 1))

					Return New Rectangle(location, dragSize)
				Else
					Return Rectangle.Empty
				End If
			End With
		End Function
		Public Shared Function GetDragBoxFromMouseDown(ByVal list As System.Windows.Forms.ListBox, ByVal e As MouseEventArgs) As Rectangle
			With list
				If .SelectedIndices.Count <> 0 Then
					Dim itemBounds As Rectangle

					itemBounds = New Rectangle(.ClientRectangle.X, 0, .ClientRectangle.Width, .ItemHeight)

					For Each index As Integer In .SelectedIndices
						If index < .TopIndex Then Continue For

						' Assumes every row is ItemHeight high and counted from TopIndex. TopIndex
						' 3, ItemHeight 13 and index 5 give a row starting at Y 26. Rows starting
						' below the client area are skipped.
						itemBounds.Y = (index - .TopIndex) * .ItemHeight
						If itemBounds.Y > .ClientRectangle.Height Then Continue For
						If itemBounds.Contains(e.Location) Then
							Dim dragSize As Size = SystemInformation.DragSize

							Return New Rectangle(New Point(e.X - (dragSize.Width >> 1), e.Y - (dragSize.Height >> 1)), dragSize)
						End If
					Next
				End If
			End With

			Return Rectangle.Empty
		End Function
		Public Shared Function DragFiles(ByVal e As DragEventArgs) As String()
			Dim files As String() = {}
			Dim present As Boolean = True

			If e.Data.GetDataPresent(DataFormats.FileDrop) = present Then
				Dim dropped As Object = e.Data.GetData(DataFormats.FileDrop)
				' SetFileDropList (folder tree, file list) hands its StringCollection on as it is under Mono
				files = If(TypeOf dropped Is Specialized.StringCollection, DirectCast(dropped, Specialized.StringCollection).Cast(Of String).ToArray, CType(dropped, String()))
			ElseIf e.Data.GetDataPresent(GetType(String)) = present Then
				Dim text As String = CStr(e.Data.GetData(GetType(String)))

				If String.IsNullOrEmpty(text) Then Return files

				files = text.Split({""}, StringSplitOptions.None)
			ElseIf e.Data.GetDataPresent(GetType(String())) = present Then
				files = CType(e.Data.GetData(GetType(String())), String())
			End If

			' Any exception ends the loop silently, so the failing entry and all entries after it
			' keep their dropped text.
			Try
				For x As Integer = 0 To files.Length - 1
					If IO.File.Exists(files(x)) Then
						If IO.Path.GetExtension(files(x)).ToLower() = ".lnk" Then
							Using link As ShellLink = New ShellLink(files(x))
								files(x) = link.Target
							End Using
						End If
					End If
				Next
			Catch ex As Exception
			End Try

			Return files
		End Function
	End Class
End Namespace
