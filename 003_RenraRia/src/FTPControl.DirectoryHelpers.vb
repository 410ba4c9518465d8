Imports RenraRia.FTP

''' <summary>
''' Was die Teile der FTP-Ansicht voneinander erwarten und keine Datei hält: das Lesen des ausgewählten
''' Server-Verzeichnisses in Baum und Liste, das Prüfen der Verzeichnisknoten, die Kontextmenüs und die
''' Nacharbeit einer beendeten Übertragung.
''' </summary>
Partial Public Class FTPControl

    ''' <summary>Der Pfad eines Verzeichnisknotens auf dem Server (ohne den Serverknoten)</summary>
    Private Function NodeServerPath(ByVal Node As TreeNode) As String
        If Node Is Nothing OrElse tvFTP.Nodes.Count = 0 Then Return "/"
        Dim FullPath As String = Node.FullPath
        Dim RootName As String = tvFTP.Nodes(0).Name
        If FullPath.Length <= RootName.Length Then Return "/"
        Return FullPath.Substring(RootName.Length)
    End Function

    ''' <summary>Liest das ausgewählte Verzeichnis des Servers in den Baum (Unterverzeichnisse) und die Liste (Dateien)</summary>
    Private Sub DirectoryRead()
        If _FTP Is Nothing OrElse tvFTP.Nodes.Count = 0 Then Exit Sub
        Dim Node As TreeNode = tvFTP.SelectedNode
        If Node Is Nothing Then Node = tvFTP.Nodes(0)
        Dim ServerPath As String = NodeServerPath(Node)
        Dim Files As List(Of FTPListItem) = _FTP.DirectoryRead(ServerPath, False)
        If Files Is Nothing Then
            StatusTextSet(_FTP.Error.ToString(False))
            Exit Sub
        End If
        DirectoryListShow(Files, Node, ServerPath.TrimEnd("/"c) & "/")
    End Sub

    ''' <summary>Entfernt die Unterknoten eines gelesenen Verzeichnisknotens, die es auf dem Server nicht mehr gibt</summary>
    Private Sub DirectoryNodeValidate(ByVal Node As TreeNode)
        If _FTP Is Nothing OrElse Node Is Nothing OrElse Not Equals(Node.Tag, True) Then Exit Sub
        Dim Files As List(Of FTPListItem) = _FTP.DirectoryRead(NodeServerPath(Node), False)
        If Files Is Nothing Then Exit Sub
        For i As Integer = Node.Nodes.Count - 1 To 0 Step -1
            Dim Child As TreeNode = Node.Nodes(i)
            If Not Files.Exists(Function(f) f.IsFolder AndAlso f.Name = Child.Name) Then
                Child.Remove()
            Else
                DirectoryNodeValidate(Child)
            End If
        Next
    End Sub

    ''' <summary>Vor dem Aufklappen: die Unterverzeichnisse eines noch nicht gelesenen Knotens lesen</summary>
    Private Sub EmptyTreeNode(ByVal Node As TreeNode)
        If _FTP Is Nothing OrElse Node Is Nothing OrElse Equals(Node.Tag, True) OrElse Node.Nodes.Count > 0 Then Exit Sub
        Dim Files As List(Of FTPListItem) = _FTP.DirectoryRead(NodeServerPath(Node), False)
        If Files Is Nothing Then Exit Sub
        For Each Item As FTPListItem In Files
            If Not Item.IsFolder OrElse Item.Name = "." OrElse Item.Name = ".." OrElse Node.Nodes.ContainsKey(Item.Name) Then Continue For
            Node.Nodes.Add(New TreeNode With {.Name = Item.Name, .Text = Item.Name, .ContextMenuStrip = DirectoryContextMenu})
        Next
    End Sub

    ''' <summary>Die Kontextmenüs der Listen eintragen</summary>
    Private Sub InitializeContextMenus()
        lvFTP.ContextMenuStrip = FileContextMenu
        lvTransAction.ContextMenuStrip = TransferContextMenu
    End Sub

    ''' <summary>
    ''' Eine Übertragung ist beendet: Fortschrittsanzeigen aus der Übertragungsliste nehmen, den Stand eintragen
    ''' und nach dem Hochladen das Verzeichnis neu lesen
    ''' </summary>
    Private Sub FileDirectoryCreation(ByVal State As FtpState)
        If State Is Nothing Then Exit Sub
        Dim Item As ListViewItem = State.ListItem
        If Item IsNot Nothing Then
            If State.ProgressBar IsNot Nothing Then
                lvTransAction.Controls.Remove(State.ProgressBar)
                State.ProgressBar.Dispose()
                State.ProgressBar = Nothing
            End If
            If State.SpeedLabel IsNot Nothing Then
                lvTransAction.Controls.Remove(State.SpeedLabel)
                State.SpeedLabel.Dispose()
                State.SpeedLabel = Nothing
            End If
            If Item.SubItems.Count > 4 Then Item.SubItems(4).Text = State.StatusDescription
            Item.Tag = Nothing
            State.ListItem = Nothing
        End If
        If State.Request IsNot Nothing AndAlso State.Request.Method = Net.WebRequestMethods.Ftp.UploadFile Then DirectoryRead()
    End Sub

    ''' <summary>Eine Übertragung abbrechen und (DeleteFile) ihre Zwischendatei löschen</summary>
    Private Sub DeleteFtpAction(ByVal State As FtpState, ByVal DeleteFile As Boolean)
        If State Is Nothing OrElse _FTP Is Nothing Then Exit Sub
        _FTP.TransferKill(State)
        If DeleteFile AndAlso Not String.IsNullOrEmpty(State.TemporaryFile) AndAlso IO.File.Exists(State.TemporaryFile) Then
            Try
                IO.File.Delete(State.TemporaryFile)
            Catch ex As IO.IOException
                State.DeleteFileByFailure = True
            End Try
        End If
    End Sub

End Class
