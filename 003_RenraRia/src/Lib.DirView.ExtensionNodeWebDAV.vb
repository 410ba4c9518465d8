' Represents a WebDAV collection, or one of its subdirectories, as a node in a directory tree.
' Assigning the WebDAV object sets the node's name and text and, when the listing for the node's
' path has more than one entry, adds a dummy child so the node can be expanded. Expanding the node
' replaces the dummy with child nodes that share the same WebDAV object. Lookups, file listing,
' uploads and the properties dialog all pass the node's absolute path to that object.
Imports System.Text
Imports RenraRia.Common.Utils
Imports RenraRia.File

Public Class DirView_ExtensionNodeWebDAV
	Inherits DirView.ExtensionNode

	''' <summary>
	''' Builds a node for the path "." with no WebDAV object attached.
	''' </summary>
	Public Sub New ()

		Me.ImageKey = ""
		Me.SelectedImageKey = ""
		Me.WorkFlags = DirView.DirFlags.AllowDrop

		Me._DirInfo = New Directoryinfo (".", "", AccessType.WebDAVCollection)
		Me._AbsolutePath = "."

	End Sub

	Public Sub New (ByVal dav As WebDAV)

		Me.ImageKey = ""
		Me.SelectedImageKey = ""

		' The path must be set before the WebDAV property, because its setter lists directories
		' for this path.
		Me._AbsolutePath = "."

		If Not dav Is Nothing Then
			Me.WebDAV = dav
		End If

		Me.WorkFlags = DirView.DirFlags.AllowDrop

		' The cleaned WebDAV name becomes the full path of the node's directory info.
		Me._DirInfo = If (dav Is Nothing, New Directoryinfo (".", "", AccessType.WebDAVCollection), New Directoryinfo (DirView_ExtensionNodeWebDAV.ClearFullPath (dav.Name), dav.DisplayName, AccessType.WebDAVCollection))
		Me._DirInfo.ItemContainer = dav

	End Sub

	Public Sub New (ByVal dav As WebDAV, ByVal dir As Directoryinfo)

		Me.ImageKey = ""
		Me.SelectedImageKey = ""

		Me._AbsolutePath = New Uri (dir.FullName).AbsolutePath

		If Not dav Is Nothing Then
			Me.WebDAV = dav
		End If

		' These lines run after the WebDAV setter, so they replace the name and text it copied
		' from the server object with the subdirectory's own.
		Me.Name = DirView_ExtensionNodeWebDAV.ClearFullPath (dir.FullName)
		Me.Text = dir.DisplayName
		Me.WorkFlags = DirView.DirFlags.AllowDrop

	End Sub

	Public Shared Function ClearFullPath (ByVal path As String) As String

		Dim sdavuri As Uri = New Uri (path)

		Return String.Concat (sdavuri.Scheme, "://", sdavuri.DnsSafeHost, sdavuri.AbsolutePath).TrimEnd ("/")

	End Function

	Public Property WebDAV As WebDAV
		Set (value As WebDAV)

			' Nothing is ignored. A second non-Nothing assignment throws, so a node is bound to
			' one WebDAV object at most.
			If Not value Is Nothing Then

				If Not Me._WebDAV Is Nothing Then
					Throw New ApplicationException ("error add node")
				End If

				Me._WebDAV = value

				Me.Name = DirView_ExtensionNodeWebDAV.ClearFullPath (value.Name)
				Me.Text = value.DisplayName

				Dim adir As Directoryinfo() = Me._WebDAV.Directories (Me._AbsolutePath)

				' ExpandAction skips entry 0, so only more than one entry means there are children
				' to show.
				If adir.Length > 1 Then
					Me.Nodes.Add (New DirView.DummyNode ())
				End If

			End If

		End Set

		Get
			Return Me._WebDAV
		End Get
	End Property

	Protected _WebDAV As WebDAV

	Protected _DirInfo As Directoryinfo = Nothing
	Protected _AbsolutePath As String = Nothing

	Public Overrides Sub AfterSelect ()

	End Sub

	Public Overrides Sub BeforeSelect ()

	End Sub

	Public Overrides Sub CollapseAction ()

	End Sub

	Public Overrides Function CopyTo (ByVal to_directory As String) As Boolean

		' Returns False without a WebDAV object or for an empty path. The array overload passes
		' each local file path here.
		If Not Me._WebDAV Is Nothing AndAlso Not String.IsNullOrEmpty (to_directory) Then

			Return Me._WebDAV.Upload (to_directory, Me._AbsolutePath)
		End If

		Return False

	End Function

	Public Overrides Function CopyTo (ByVal files As String()) As Boolean

		If Not files Is Nothing Then

			For i As Integer = 0 To files.GetUpperBound (0)
RetryUpload:
				' Yes retries the same file and can repeat for as long as the user keeps choosing
				' it. No moves on to the next file, and Cancel stops with False. Skipped files
				' still end in True.
				If CopyTo (files (i)) Then
					Continue For
				Else

					Select Case RenraRia.MessageBox.Message.Show (
						String.Concat (defLang.SaveQuestionPart1, files (i), defLang.SaveQuestionWebDAVPart2, Me._WebDAV.Name, defLang.SaveQuestionPart3),
						String.Concat (defLang.StdQuestionTitle, System.IO.Path.GetFileName (files (i))),
						RenraRia.MessageBox.eIcon.Question,
						RenraRia.MessageBox.eButton.YesNoCancel,
						RenraRia.MessageBox.eButton.Yes, defLang)
						Case RenraRia.MessageBox.eButton.Yes
							'Try to upload the same file again
							GoTo RetryUpload
						Case RenraRia.MessageBox.eButton.No
							'OK, Try next file to upload
							Continue For
						Case RenraRia.MessageBox.eButton.Cancel
							Return False
					End Select
				End If
			Next

			'All files were processed
			Return True
		End If

		'Error
		Return False

	End Function

	Public Overrides Sub DoFinalize ()

		' Passes finalization down to every child node.
		For i As Integer = 0 To (Me.Nodes.Count - 1)
			DirectCast (Me.Nodes.Item (i), DirView.ExtensionNode).DoFinalize ()
		Next

	End Sub

	Public Overrides Sub ExpandAction ()

		' Children are loaded only while the dummy is present, that is, on the first expansion.
		If TypeOf Me.Nodes.Item (0) Is DirView.DummyNode Then

			Dim adir As Directoryinfo() = Me._WebDAV.Directories (Me._AbsolutePath)

			For i As Integer = 1 To adir.GetUpperBound (0)
				Me.Nodes.Add (New DirView_ExtensionNodeWebDAV(Me._WebDAV, adir(i)) With {
					.ContextMenuStrip = Me.ContextMenuStrip
											})
			Next

			' The dummy is removed only after the new children are added.
			Me.Nodes.RemoveAt (0)

		Else
			'only the Name or the DummyNode is allowed
		End If

	End Sub

	Public Overrides Function FindNode (path As String) As TreeNode

		Select Case path

			Case Me._AbsolutePath	'The directory is found
				Return Me

			Case Else

				' For example, with the path "/dav" and the input "/dav/a/b", the rest "/a/b"
				' splits into "a" and "b". A child with the text "a" (case ignored) receives the
				' full path. Only children that are already loaded can match.
				If path.StartsWith (Me._AbsolutePath) Then
					Dim srest As String = path.Substring (Me._AbsolutePath.Length)
					Dim subpathdirs As String()
					Dim subpath As String

					subpath = srest.Trim ("/")

					If String.IsNullOrWhiteSpace (subpath) Then
						Return Me
					Else
						subpathdirs = subpath.Split ("/")
					End If

					Dim stext As String = subpathdirs (0)

					For i As Integer = 0 To Me.Nodes.Count - 1

						If stext.Equals (Me.Nodes.Item (i).Text, StringComparison.OrdinalIgnoreCase) Then

							If subpathdirs.Length = 1 Then
								Return Me.Nodes (i)
							Else
								Return DirectCast (Me.Nodes (i), DirView.ExtensionNode).FindNode (path)
							End If
						Else
							Continue For
						End If
					Next
					stext = Nothing

					Return Nothing
				Else
					Return Nothing
				End If

		End Select

	End Function

	Public Overrides Function Items () As FileInfo()

		'Return the File.

		If Not Me._WebDAV Is Nothing Then
			' Returns an empty array when no WebDAV object is set.
			Return Me._WebDAV.Files (Me._AbsolutePath)
		End If

		Return New FileInfo () {}

	End Function

	Public Overrides Function PropertyDlg () As Boolean

		Try

			' Any failure, including a missing WebDAV object, makes the method return False.
			' Otherwise the dialog shows one key-tab-value line per property.
			Dim properties As Dictionary (Of String, String) = Me._WebDAV.Properties (Me._AbsolutePath)
			Dim sprop As New StringBuilder

			Dim akeys As String() = New String (properties.Count - 1) {}
			properties.Keys.CopyTo (akeys, 0)

			For i As Integer = 0 To akeys.GetUpperBound (0)
				Dim skey As String = akeys (i)
				sprop.AppendLine (String.Concat (skey.ToString, vbTab, properties.Item (skey.ToString)))
				skey = Nothing
			Next

			RenraRia.MessageBox.Message.Show (sprop.ToString,
								   Me.Name,
								   RenraRia.MessageBox.eIcon.Information,
								   RenraRia.MessageBox.eButton.Ok,
								   RenraRia.MessageBox.eButton.Ok,
								   defLang)
		Catch
			Return False
		End Try

		Return True

	End Function

End Class
