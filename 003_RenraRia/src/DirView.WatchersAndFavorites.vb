#If _MyType <> "Empty" Then

Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable
    Implements RenraRia.Localization.ILocalizationResource

#Region "Variables"









#End Region

    ''' <summary>
    ''' File watcher triggert
    ''' </summary>
    Private Sub _DirChangeHandler_Deleted(sender As Object, e As IO.FileSystemEventArgs) Handles _DirChangeHandler.Deleted
        ' Only Deleted change types are handled. Nodes are found by Name, which holds the folder's
        ' full path here, and searchAllChildren True removes every matching node anywhere in the
        ' tree.
        Select Case e.ChangeType
            Case IO.WatcherChangeTypes.Deleted
                Dim _DelNode() As TreeNode = TreeView.Nodes.Find(e.FullPath, True)
                ' _Path is read before any node is removed, so the old selection can still be
                ' compared with the deleted path afterwards.
                Dim iOldSelectedPath As String = _Path

                For iR As Integer = 0 To _DelNode.GetUpperBound(0)
                    _DelNode(iR).Remove()
                Next

                ' If the parent folder has no subfolders left after the deletion, every DummyNode
                ' child of the parent's tree nodes is removed. A parent that is itself gone raises
                ' DirectoryNotFoundException, which is ignored silently. Other failures are
                ' written to the protocol with the deleted path and the exception message.
                Dim iPath As String = IO.Path.GetDirectoryName(e.FullPath)
                Try
                    If IO.Directory.GetDirectories(iPath).Length = 0 Then
                        _DelNode = TreeView.Nodes.Find(iPath, True)
                        For iR As Integer = 0 To _DelNode.GetUpperBound(0)
                            For Each _Node As TreeNode In _DelNode(iR).Nodes
                                If TypeOf _Node Is DummyNode Then
                                    _Node.Remove()
                                End If
                            Next
                        Next
                    End If
                Catch ex As IO.DirectoryNotFoundException
                Catch ex As IO.IOException
                    'Logging
                    ProtokollAppendText("" & e.FullPath & Environment.NewLine & Environment.NewLine & ex.Message)
                Catch ex As Security.SecurityException
                    ProtokollAppendText("" & e.FullPath & Environment.NewLine & Environment.NewLine & ex.Message)
                Catch ex As Exception
                    ProtokollAppendText("" & e.FullPath & Environment.NewLine & Environment.NewLine & ex.Message)
                End Try

                Try
                    ' If the old selection was the deleted folder or lay below it, the parent
                    ' folder is selected instead: selected C:\a\b\c with C:\a\b deleted selects
                    ' C:\a. The comparison ignores case, and any exception from it or from
                    ' SelectPath is swallowed.
                    If iOldSelectedPath.StartsWith(e.FullPath, StringComparison.OrdinalIgnoreCase) Then
                        SelectPath(iPath, False)
                    End If
                Catch : End Try
        End Select
    End Sub

    ''' <summary>
    ''' Renamed folders keep their place in the tree. The Name keys of the matching nodes and all
    ''' their descendants are rewritten, the node text is replaced, and the selection moves along
    ''' when it lay inside the renamed folder.
    ''' </summary>
    Private Sub _DirChangeHandler_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles _DirChangeHandler.Renamed
        Select Case e.ChangeType
            Case IO.WatcherChangeTypes.Renamed
                Dim iOldSelectedPath As String = _Path
                Dim iNewpath As String = IO.Path.GetDirectoryName(e.OldFullPath)

                Dim _RenamedNode() As TreeNode = TreeView.Nodes.Find(e.OldFullPath, True)
                ' e.Name is relative to the watched folder and may contain subfolders, so only its
                ' last segment becomes the node text.
                Dim NewName As String = IO.Path.GetFileName(e.Name)

                For I As Integer = 0 To _RenamedNode.GetUpperBound(0)
                    ChangeNodes(_RenamedNode(I), e.OldFullPath, e.FullPath)
                    _RenamedNode(I).Text = NewName
                Next

                If iOldSelectedPath.StartsWith(e.OldFullPath, StringComparison.OrdinalIgnoreCase) Then
                    ' The part of the old selection below the old path is re-attached to the new
                    ' path. For example, selection C:\x\old\sub with C:\x\old renamed to C:\x\new
                    ' gives C:\x\new\sub.
                    Dim sSelectedPath As String = IO.Path.Combine(e.FullPath.TrimEnd("\"c), iOldSelectedPath.Substring(e.OldFullPath.Length).TrimStart("\"c))
                    SelectPath(sSelectedPath, False)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Ändert alle Nodes
    ''' </summary>
    Private Sub ChangeNodes(Node As TreeNode, OldPath As String, NewPath As String)
        ' Recursion stops at any node whose Name does not start with OldPath (compared ignoring
        ' case), and that node's children are left as they are. Otherwise the prefix is swapped:
        ' C:\x\old\sub\deep with OldPath C:\x\old and NewPath C:\x\new becomes C:\x\new\sub\deep.
        ' Trimming the backslashes keeps Path.Combine from treating the remainder as rooted, which
        ' would drop the new prefix.
        If Not Node.Name.StartsWith(OldPath, StringComparison.OrdinalIgnoreCase) Then Return

        Node.Name = IO.Path.Combine(NewPath.TrimEnd("\"c), Node.Name.Substring(OldPath.Length).TrimStart("\"c))
        For Each _Node As TreeNode In Node.Nodes
            ChangeNodes(_Node, OldPath, NewPath)
        Next
    End Sub

#Region "Volume"

    Private Sub _DriveChangeHandler_DriveArrived(sender As Object, e() As String) Handles _DriveChangeHandler.DriveArrived
        ' The selected node's Name is kept so that the same path can be selected again after the
        ' drive nodes have been inserted.
        Dim iSelected As String = _TreeView.SelectedNode.Name

        For Each sDrive As String In e
            Dim DriveInfo As New IO.DriveInfo(sDrive)

            ' Each arriving drive is polled up to five times at one-second intervals. A drive that
            ' never becomes ready therefore holds up the thread raising this event for about five
            ' seconds before it is tried anyway.
            Dim iC As Integer = 0
            While Not DriveInfo.IsReady
                If iC = 5 Then Exit While
                System.Threading.Thread.Sleep(1000)
                iC += 1
            End While

            ' Drive nodes are inserted only while the computer node is expanded; otherwise the
            ' drive is skipped after the wait.
            If Not _NodeComputer.IsExpanded Then Continue For

            With DriveInfo
                Try    'Wenn das Laufwerk entfernt wurde ist stellt es .isready noch immer bereit. Fehler bei .volumenlabel
                    'Manchmal unter Win10 ist Laufwerk noch immer vorhanden aber nicht da. (USB-Laufwerk entfernt)
                    If Not .IsReady Then Exit Try
                    ' Optical drives get no flags here, and every other drive type allows new
                    ' folders and drops. Without a volume label, the name is taken from _Resources
                    ' by drive type. Optical and removable drives get AllowEject in both branches.
                    Dim iFlags As DirFlags = DirFlags.Nothing
                    Select Case .DriveType
                        Case IO.DriveType.CDRom
                        Case Else
                            iFlags = DirFlags.AllowNewFolder Or DirFlags.AllowDrop
                    End Select
                    Dim iVolName As String = .VolumeLabel
                    If String.IsNullOrEmpty(iVolName) Then
                        'Wenn eine Diskette leer ist und kein Volumename vorhanden ist
                        Select Case .DriveType
                            Case IO.DriveType.CDRom
                                iVolName = _Resources(65)
                                iFlags = iFlags Or DirFlags.AllowEject
                            Case IO.DriveType.Fixed
                                iVolName = _Resources(66)
                            Case IO.DriveType.Network
                                iVolName = _Resources(67)
                            Case IO.DriveType.NoRootDirectory
                                iVolName = _Resources(68)
                            Case IO.DriveType.Ram
                                iVolName = _Resources(69)
                            Case IO.DriveType.Removable
                                iVolName = _Resources(70)
                                iFlags = iFlags Or DirFlags.AllowEject
                            Case Else  'IO.DriveType.Unknown
                                iVolName = _Resources(71)
                        End Select
                    Else
                        Select Case .DriveType
                            Case IO.DriveType.CDRom,
                                 IO.DriveType.Removable
                                'CDROM oder MC neben Buchstabe ausgeben
                                iFlags = iFlags Or DirFlags.AllowEject
                            Case IO.DriveType.Fixed,
                                 IO.DriveType.Network
                                'nur Buchstabe ausgeben
                            Case IO.DriveType.NoRootDirectory,
                                 IO.DriveType.Ram,
                                 IO.DriveType.Unknown
                        End Select
                    End If
                    ' The node text is the drive letter and colon, the label in brackets and the
                    ' used space. For example, D:\ labelled USB shows as "D: (USB), " followed by
                    ' FormatBytes of TotalSize minus TotalFreeSpace.
                    Dim iNewNode As TreeNode = ThreadSaveSharedAddNode(.Name, Strings.Left(.Name.ToString, 2) & " (" & iVolName & ")," & " " & FormatBytes(.TotalSize - .TotalFreeSpace), "", GetType(DriveNode), iFlags)

                    ' The new node goes before the first child whose Name has four or more
                    ' characters, which is longer than a drive root such as C:\, or before the
                    ' first child whose Name sorts at or after its own. With children C:\, E:\ and
                    ' a longer entry, D:\ lands at index 1. If no child qualifies, the node is
                    ' appended.
                    Dim Flag As Boolean = False
                    For I As Integer = 0 To _NodeComputer.Nodes.Count - 1
                        Dim Node As TreeNode = _NodeComputer.Nodes.Item(I)
                        If Node.Name.Length >= 4 OrElse iNewNode.Name <= Node.Name Then
                            _NodeComputer.Nodes.Insert(I, iNewNode)
                            Flag = True
                            Exit For
                        End If
                    Next
                    If Flag = False Then
                        _NodeComputer.Nodes.Add(iNewNode)
                    End If
                    iNewNode.ContextMenuStrip = _MenuContext
                    _DirView_AddDriveInfo(iNewNode, Nothing, True)

                Catch : End Try

            End With
        Next
        SelectPath(iSelected, False)
    End Sub

    Private Sub _DriveChangeHandler_DriveRemoved(sender As Object, e() As String) Handles _DriveChangeHandler.DriveRemoved
        Dim iSelected As String = _TreeView.SelectedNode.Name
        ' Removed drives are looked up by key only while the computer node is expanded, and keys
        ' that are not present are ignored. The earlier selection is requested again afterwards.
        If _NodeComputer.IsExpanded Then
            For Each Drive As String In e
                If _NodeComputer.Nodes.ContainsKey(Drive) Then
                    _NodeComputer.Nodes(Drive).Remove()
                End If
            Next
        End If
        SelectPath(iSelected, False)
    End Sub

    Private Sub _DriveChangeHandler_PortableDeviceArrived(sender As Object, e() As RenraRia.File.DriveChangeWatcher.MTPDetect.MTPDeviceInfo) Handles _DriveChangeHandler.PortableDeviceArrived
    End Sub

    ''' <summary>
    ''' Returns the path together with an image-list key for its shell icon. An empty path gives two
    ''' empty strings, and an icon index equal to _NormalFolderPos gives an empty key. An icon not
    ''' yet in the tree's ImageList is added under its index as text. A null icon or any exception
    ''' while adding leaves the key empty.
    ''' </summary>
    Private Function GetDisplayNameAndImageKey(ByVal Path As String) As Tuple(Of String, String)
        If String.IsNullOrEmpty(Path) Then Return New Tuple(Of String, String)("", "")

        Dim Result As Tuple(Of String, String)
        Dim iIndex As Integer
        Dim iIcon As Icon
        Dim iImageList As ImageList = _TreeView.ImageList
        Dim iName As String = ""
        iIndex = 0
        Dim iKey As String = ""
        iIcon = RenraRia.File.FileIcon.GetDefaultIcon(Path, ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.DisplayName Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon, Path, iIndex, iImageList, iKey, _NormalFolderPos)
        If iIndex = _NormalFolderPos Then Return New Tuple(Of String, String)(Path, "")

        Try
            If Not iImageList.Images.ContainsKey(iKey) Then
                If iIcon Is Nothing Then
                    iKey = ""
                Else
                    iKey = iIndex.ToString
                    iImageList.Images.Add(iIndex.ToString, iIcon.ToBitmap)
                End If
            End If
            Result = New Tuple(Of String, String)(Path, iKey)
        Catch
            Result = New Tuple(Of String, String)(Path, "")
        End Try
        Return Result
    End Function

    Private Sub _DriveChangeHandler_PortableDeviceRemoved(sender As Object, e() As RenraRia.File.DriveChangeWatcher.MTPDetect.MTPDeviceInfo) Handles _DriveChangeHandler.PortableDeviceRemoved
        ' The loop walks backwards so that RemoveAt does not shift children not yet visited. Only
        ' children whose Name starts with "::" are considered, and one is kept only if its Name
        ' equals the WDPShellID of some device in e. Every child must be a DriveNode, because the
        ' cast has no fallback.
        For I As Integer = _NodeComputer.Nodes.Count - 1 To 0 Step -1
            Dim iNode As DriveNode = CType(_NodeComputer.Nodes.Item(I), DriveNode)
            If Not iNode.Name.StartsWith("::") Then Continue For
            Dim doRemove As Boolean = True
            For Each iMtp In e
                If iNode.Name = iMtp.WDPShellID Then
                    doRemove = False
                    Exit For
                End If
            Next
            If doRemove Then _NodeComputer.Nodes.RemoveAt(I)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Nothing is recorded when saving to favorites is off or _Stop is set. If the given node
    ''' carries this path and is a NetNode, or a VirtualNode or SpezialNode with an empty Name, only
    ''' the entry just before the recent section is selected. A LibraryNode falls through and is
    ''' recorded.
    ''' </summary>
    Private Sub AddTofavorites(ByVal Path As String, Optional Node As TreeNode = Nothing)
        If Not _SaveFolderToFavorites Then Exit Sub
        If _Stop Then Exit Sub
        If Node IsNot Nothing AndAlso Path = Node.Name Then
            Try
                Select Case True
                    Case TypeOf Node Is LibraryNode
                    Case TypeOf Node Is NetNode
                        _Favorites.SelectedIndex = _RecentStart - 1
                        Exit Sub
                    Case TypeOf Node Is VirtualNode
                        If Node.Name = "" Then
                            _Favorites.SelectedIndex = _RecentStart - 1
                            Exit Sub
                        End If
                    Case TypeOf Node Is SpezialNode
                        If Node.Name = "" Then
                            _Favorites.SelectedIndex = _RecentStart - 1
                            Exit Sub
                        End If
                End Select
            Catch
                ' An exception during the node type checks clears the selection and skips the
                ' update.
                _Favorites.SelectedIndex = -1
                Exit Sub
            End Try
        End If
        If _Favorites Is Nothing Then Return
        With _Favorites
            Dim iFind As Integer = -1
            Try

                ' Entries from index _RecentStart on form the recent list, and those before it are
                ' left alone. The flag and the suspended drawing are restored in Finally, even
                ' when an exception is swallowed.
                _InternSelect = True
                .SuspendLayout()
                .BeginUpdate()
                ' FindStringExact starts after the given index and wraps around to the top. A hit
                ' below _RecentStart therefore means no copy is left in the recent section. Each
                ' copy found there is removed, so the path ends up listed once.
                Do While _RecentStart < .Items.Count
                    iFind = .FindStringExact(Path, _RecentStart - 1)
                    If iFind < _RecentStart Then Exit Do
                    .Items.RemoveAt(iFind)
                Loop

                Dim iImage As Image = Nothing
                Dim Icon As Icon
                ' With a node, the image comes from ImageListFolder by the node's ImageKey.
                ' Without one, the shell's small icon for the path is used, and a missing icon
                ' leaves the image empty.
                If Node IsNot Nothing Then
                    iImage = ImageListFolder.Images(Node.ImageKey)
                Else
                    Icon = RenraRia.File.FileIcon.GetDefaultIcon(Path, ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon, "", 0, Nothing, "", -1)
                    If Icon IsNot Nothing Then
                        iImage = Icon.ToBitmap
                    End If
                End If

                Dim kvp As New ChildInfo
                kvp.Value = Path
                kvp.Image = iImage
                With .Items
                    ' The newest entry goes to the head of the recent section, then entries beyond
                    ' MaxFavorites are trimmed from the end. With _RecentStart 3 and MaxFavorites
                    ' 10, indices 13 and above are removed.
                    If _RecentStart >= .Count Then
                        .Add(kvp)
                    Else
                        .Insert(_RecentStart, kvp)

                    End If
                    'Wenn aufgefüllt, letzten löschen
                    For I As Integer = .Count - 1 To _RecentStart + MaxFavorites Step -1
                        .RemoveAt(I)
                    Next
                End With

                ' The new entry is selected at _RecentStart, or the last item is selected if the
                ' list still has no item at that index.
                If _RecentStart >= .Items.Count Then
                    .SelectedIndex = .Items.Count - 1
                Else
                    .SelectedIndex = _RecentStart
                End If

            Catch ex As Exception
            Finally
                .EndUpdate()
                .ResumeLayout()
                _InternSelect = False
            End Try
        End With
    End Sub
    ''' <summary>
    ''' An empty path removes the entry matching "Mein Computer" from _RecentStart on, then keeps
    ''' removing entries matching "Desktop" there, ignoring each failure. Any other path removes
    ''' every exact match anywhere in the list until FindStringExact returns -1.
    ''' </summary>
    Private Sub RemoveFromfavorites(ByVal Path As String)
        If String.IsNullOrEmpty(Path) Then
            Try
                Dim iFind As Integer = _Favorites.FindStringExact("Mein Computer", _RecentStart)
                While iFind >= _RecentStart
                    Try
                        _Favorites.Items.RemoveAt(iFind)
                    Catch ex As Exception
                    End Try

                    iFind = _Favorites.FindStringExact("Desktop", _RecentStart)
                End While
            Catch ex As Exception

            End Try

        Else
            Try
                While _Favorites.Items.Count <> 0
                    Dim iFind As Integer = _Favorites.FindStringExact(Path)
                    If iFind = -1 OrElse iFind >= _Favorites.Items.Count Then Exit Try
                    _Favorites.Items.RemoveAt(iFind)
                End While
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enter navigates to the typed path, and F2 toggles ShowEditButton. The Finally block also
    ''' runs on each early Exit Sub. So the popup formatted from _Resources(80) appears whenever no
    ''' successful selection cleared isTextChanged, for example for empty input or a "::" path.
    ''' </summary>
    Private Sub Favorites_KeyDown(sender As Object, e As KeyEventArgs) Handles Favorites.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                Dim isTextChanged As Boolean = True

                Dim iText As String = _Favorites.Text
                Dim Path As String

                Try
                    e.SuppressKeyPress = True

                    If String.IsNullOrEmpty(iText) Then Exit Sub

                    ' Text containing "$" goes through NormPath and loses trailing backslashes; if
                    ' that fails, the text is kept as typed.
                    If iText.Contains("$") Then
                        Try
                            Dim iRest As String = Nothing
                            iText = RenraRia.Path.NormPath(iText, Nothing, iRest).TrimEnd("\"c)
                        Catch : End Try
                    End If

                    If String.IsNullOrEmpty(iText) Then Exit Sub

                    If iText.StartsWith("ŝ") Then
                        'Network
                        If _NetIsAvaible Then
                            _NodeNetWork.ForeColor = Color.Orange
                            CType(_NodeNetWork, NetNode).Seeking = True
                            _NodeDesktop.Expand()
                            ' The key searched for is "ŝ" prepended to the first
                            ' backslash-separated segment of the text.
                            Path = "ŝ" & iText.TrimStart("\"c).Split("\"c)(0)
                            ' Messages keep being pumped until SearchNew finds the key or _Network
                            ' is no longer busy. The network node is then expanded, and a second
                            ' loop waits with a wait cursor until _Network is idle before the full
                            ' text is selected. Seeking and the orange colour mark the network
                            ' node for that time.
                            Do
                                Application.DoEvents()
                                If SearchNew(Path) Then Exit Do
                            Loop Until Not _Network.IsBusy
                            _NodeNetWork.Expand()
                            Threading.Thread.Sleep(50)
                            Try
                                TreeView.UseWaitCursor = True
                                Do
                                    Application.DoEvents()
                                Loop Until Not _Network.IsBusy
                                isTextChanged = False
                            Finally
                                TreeView.UseWaitCursor = False
                            End Try
                            _NodeNetWork.ForeColor = Color.Empty
                            CType(_NodeNetWork, NetNode).Seeking = False
                            SelectPath(iText, False)
                            Exit Sub
                        End If
                    ElseIf iText.StartsWith("::") Then
                        'Geräte
                        Exit Sub
                    Else
                        'Dateisystem
                        If IO.Directory.Exists(iText) Then
                            isTextChanged = False
                            SelectPath(iText, False)
                        End If
                    End If
                Finally
                    If iText Is Nothing Then iText = ""
                    ' Text containing both "}" and "|" is shown in the popup by its part after the
                    ' first "|".
                    If iText.Contains("}") AndAlso iText.Contains("|") Then
                        iText = iText.Split("|"c)(1)
                    End If
                    If isTextChanged Then
                        RenraRia.MessageBox.Message.ShowPopup(Me, 10.0F, String.Format(_Resources(80), iText), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End If
                End Try

            Case Keys.F2
                ShowEditButton = Not _ShowEditButton
        End Select
    End Sub

    ''' <summary>
    ''' Only the network node's grandchildren are searched, and their Name is compared with a
    ''' case-sensitive Equals.
    ''' </summary>
    Private Function SearchNew(ByVal Path As String) As Boolean
        For I As Integer = 0 To _NodeNetWork.Nodes.Count - 1
            For Each Node As TreeNode In _NodeNetWork.Nodes.Item(I).Nodes
                If Node.Name.Equals(Path) Then Return True
            Next
        Next
        Return False
    End Function

End Class
#End If
