Imports System.IO
Imports System.Security
Imports System.Threading
Imports RenraRia.File
Imports RenraRia.File.WindowsShell

Partial Public Class DirView
    Inherits UserControl
    Implements RenraRia.Initialization.Initable
    Implements RenraRia.Localization.ILocalizationResource


    Private Sub TreeClean()
        ' The desktop root's top level is rebuilt from scratch: the desktop node is created if
        ' missing and emptied. Libraries, user folder, public folder, computer, network and
        ' extension nodes are then appended in that order.
        If _NodeDesktop Is Nothing Then CreateDesktopNode()

        If _NodeDesktop.Nodes.Count > 0 Then
            _NodeDesktop.Nodes.Clear()
        End If

        _NodeDesktop.ContextMenuStrip = _MenuContext

        ' FillLibraries leaves _NodeLibrary unset when no library is enumerated and it was not
        ' created earlier, hence the check.
        FillLibraries()
        If Not _NodeLibrary Is Nothing Then
            _NodeDesktop.Nodes.Add(_NodeLibrary)
        End If

        ' Without _Vista, the user node path is built from different environment variables than on
        ' Vista and later.
        If Not _Vista Then
            _NodeUser = ThreadSaveSharedAddNode(Environ("Public") + Environ(""),
                            Environ(""),
                            "QŰɧͳ",
                            GetType(SpezialNode),
                            DirFlags.AllowNewFolder Or DirFlags.AllowDrop)
        Else
            _NodeUser = ThreadSaveSharedAddNode(Environ("Public") + Environ("PublicDocuments"),
                            Environ("PUBLIC"),
                            "QŰɧͳ",
                            GetType(SpezialNode),
                            DirFlags.AllowNewFolder Or DirFlags.AllowDrop)
        End If

        ' no user folder where the system names none (the variables PUBLIC, PublicDocuments stand only on Windows)
        If _NodeUser IsNot Nothing Then
            _NodeDesktop.Nodes.Add(_NodeUser)
            _NodeUser.ContextMenuStrip = _MenuContext

            ' The DummyNode gives the node an expand glyph. ExpandNodeInternal replaces it with
            ' real children on first expansion.
            _NodeUser.Nodes.Add(New DummyNode())
        End If

        ' When PublicDocuments is not set, the common documents folder is used. On OS version 6.0
        ' and above its parent directory is taken instead.
        Dim PublicDir As String = Environ("PublicDocuments")
        If String.IsNullOrEmpty(PublicDir) Then
            PublicDir = RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.CommonDocuments)

            Dim VersionNumber As String() = My.Computer.Info.OSVersion.Split("."c)
            ' Only major and minor parts are used: "6.1.7601" gives 6 + 1/100 = 6.01 and
            ' "10.0.19045" gives 10.0. Both reach the >= 6.0 case.
            Dim OsVersion As Double = CInt(VersionNumber(0)) + CDbl(VersionNumber(1)) / 100

            Select Case OsVersion
                Case Is >= 6.0
                    If Not String.IsNullOrEmpty(PublicDir) Then
                        PublicDir = IO.Path.GetDirectoryName(PublicDir)
                    End If
                Case Else
            End Select
        End If

        If Not String.IsNullOrEmpty(PublicDir) Then
            _NodePublic = ThreadSaveSharedAddNode(PublicDir,
                              _Resources(54),
                              "",
                              GetType(SpezialNode),
                              DirFlags.AllowNewFolder Or DirFlags.AllowDrop)
            _NodeDesktop.Nodes.Add(_NodePublic)
            _NodePublic.ContextMenuStrip = _MenuContext

            _NodePublic.Nodes.Add(New DummyNode())
        End If

        ' The computer node is created anew on every call, with AllowDriveRefresh and a
        ' placeholder; its drives are filled later.
        _NodeComputer = New SpezialNode("", My.Computer.Name, "", "") With {.WorkFlags = DirFlags.AllowDriveRefresh}
        _NodeComputer.ContextMenuStrip = _MenuContext
        _NodeComputer.Nodes.Add(New DummyNode())

        _NodeDesktop.Nodes.Add(_NodeComputer)

        If _NetIsAvaible = True Then
            ' The network node is created only once and then reused across rebuilds.
            If _NodeNetWork Is Nothing Then
                _NodeNetWork = New NetNode("", _Resources(55), "", "") With {.WorkFlags = DirFlags.AllowNetRefresh}
                _NodeNetWork.Nodes.Add(New DummyNode())
                _NodeNetWork.ContextMenuStrip = _MenuContextNetwork
                _NodeNetWork.Collapse()
            End If

            ' While the desktop is filled, _NoExpandNetworkNode makes ExpandNodeInternal leave the
            ' network node unexpanded. The flag is reset after SeekFolderDirsInternal returns.
            _NoExpandNetworkNode = True
            _NodeDesktop.Nodes.Add(_NodeNetWork)
        End If

        ' Extension nodes come last, in the order of _NodesExtensions.
        For A As Integer = 0 To _NodesExtensions.Count - 1
            _NodeDesktop.Nodes.Add(_NodesExtensions(A))
        Next
        SeekFolderDirsInternal(_NodeDesktop, False, False)

        _NoExpandNetworkNode = False
    End Sub

    Private Sub FillLibraries()
        ' Builds the library root with one child per enumerated library, each holding a node per
        ' folder entry. With no libraries the method returns before touching _NodeLibrary.
        Dim Libraries As List(Of ExplorerLibrary.LibraryEntry) = ExplorerLibrary.EnumLibraries()

        If Libraries.Count <= 0 Then Exit Sub

        ' The library root is created once; its children are rebuilt on every call.
        If _NodeLibrary Is Nothing Then
            If Not ImageListFolder.Images.ContainsKey("") Then
                ImageListFolder.Images.Add("", RenraRia.File.FileIcon.GetDefaultIcon(Environ("") + "", ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_SMALLICON, "", 0, Nothing, "", -1).ToBitmap)
            End If

            _NodeLibrary = New LibraryNode("", _Resources(56), "", "") With {.WorkFlags = DirFlags.Nothing, .ContextMenuStrip = _MenuContext}
        End If

        _NodeLibrary.Nodes.Clear()

        For Each Entry As ExplorerLibrary.LibraryEntry In Libraries
            If Entry Is Nothing Then Continue For

            Try
                Dim LibraryName As String = Entry.File

                ' Library icons are cached in ImageListFolder under the library's file name, which
                ' also serves as the node's image keys.
                If Not ImageListFolder.Images.ContainsKey(LibraryName) Then
                    ImageListFolder.Images.Add(LibraryName, Entry.Icon.ToBitmap)
                End If

                Dim NewLibraryNode As New LibraryNode(Entry.File, Entry.DisplayName, LibraryName, LibraryName)
                NewLibraryNode.ContextMenuStrip = _MenuContext
                _NodeLibrary.Nodes.Add(NewLibraryNode)

                For Each TmpFile As String In Entry.Entries
                    ' Empty entries are logged under the library's display name, falling back to
                    ' Name and then File, and skipped.
                    If String.IsNullOrEmpty(TmpFile) Then
                        Dim DisplayName As String = Entry.DisplayName
                        If String.IsNullOrEmpty(DisplayName) Then DisplayName = Entry.Name
                        If String.IsNullOrEmpty(DisplayName) Then DisplayName = Entry.File

                        ProtokollAppendText("" & DisplayName & "*ĸȡ" & _Resources(57))
                        Continue For
                    End If

                    Try
                        Dim ShellNewFolder As TreeNode = ThreadSaveSharedAddNode(TmpFile,
                                                             "",
                                                             "",
                                                             GetType(SpezialNode),
                                                             DirFlags.AllowNewFolder)

                        ' Existing directories get a placeholder only if they have subdirectories,
                        ' and entries with the fixed prefix always get one. Missing folders turn
                        ' gray, with the reason in the tooltip and an exception kept in Tag.
                        With ShellNewFolder
                            Try
                                If True = String.IsNullOrEmpty(TmpFile) Then
                                    .ForeColor = Color.Gray
                                    .ToolTipText = _Resources(57)
                                    .Tag = New DirectoryNotFoundException(.ToolTipText)
                                ElseIf True = TmpFile.StartsWith("^ŝ") Then
                                    .Nodes.Add(New DummyNode())
                                ElseIf True = Directory.Exists(TmpFile) Then
                                    If Directory.GetDirectories(TmpFile).Length > 0 Then _
                                        .Nodes.Add(New DummyNode())
                                Else
                                    .ForeColor = Color.Gray
                                    .ToolTipText = String.Format(_Resources(58), TmpFile)
                                    .Tag = New DirectoryNotFoundException(.ToolTipText)
                                End If
                            Catch ex As DriveNotFoundException
                                .ForeColor = Color.Gray
                                .ToolTipText = _Resources(59)
                                .Tag = ex
                            Catch ex As DirectoryNotFoundException
                                .ForeColor = Color.Gray
                                .ToolTipText = _Resources(60)
                                .Tag = ex
                            Catch ex As SecurityException
                                .ForeColor = Color.Gray
                                .ToolTipText = _Resources(61)
                                .Tag = ex
                            Catch ex As Exception
                                .ForeColor = Color.Gray
                                .ToolTipText = _Resources(62) & ex.Message
                                .Tag = ex
                            End Try
                        End With
                        If ShellNewFolder IsNot Nothing Then NewLibraryNode.Nodes.Add(ShellNewFolder)
                    Catch ex As Exception
                        Dim DisplayName As String = Entry.DisplayName
                        If String.IsNullOrEmpty(DisplayName) Then DisplayName = Entry.Name
                        If String.IsNullOrEmpty(DisplayName) Then DisplayName = Entry.File

                        ProtokollAppendText("" & DisplayName & "*ĸȡ" & ex.Message)
                    End Try
                Next
            Catch ex As Exception
                ' A failure for a whole library is logged and the loop moves on to the next
                ' library.
                Dim LibraryName As String = Entry.DisplayName
                If String.IsNullOrEmpty(LibraryName) Then LibraryName = Entry.Name
                If String.IsNullOrEmpty(LibraryName) Then LibraryName = Entry.File

                ProtokollAppendText("" & LibraryName & "" & ex.Message)
            End Try
        Next

        ' Library nodes end up sorted ascending by display text.
        RenraRia.Dialog.Routinen.TreeView.Basic.SortByText(_NodeLibrary, True, RenraRia.Enums.SortDirection.Asc)
    End Sub

    Private Sub FillDrives()
        ' Drives are collected into DriveReadyTest objects and polled every 250 ms until none is
        ' busy or WaitTime seconds pass (20 at first).
        _NodeComputer.Nodes.Clear()

        Dim allDrives As List(Of DriveReadyTest) = New List(Of DriveReadyTest)
        For Each onedrive As DriveInfo In My.Computer.FileSystem.Drives
            allDrives.Add(New DriveReadyTest(onedrive))
        Next

        Dim DriveRes As RenraRia.MessageBox.eButton
        Dim WaitTime As Integer = 20
        Dim LastDrive As String

Neustart:
        Dim EndTime As Date = Now.AddSeconds(WaitTime)
        LastDrive = ""

        Dim AllReady As Boolean = False
Wiederholung:
        ' The scan stops at the first busy drive and records its name for the message below.
        AllReady = True
        For A As Integer = 0 To allDrives.Count - 1
            If allDrives(A).IsBusy Then
                LastDrive = allDrives(A).DriveInfo.Name
                AllReady = False
                Exit For
            End If
        Next
        If Not AllReady Then
            Thread.Sleep(250)
            If DateTime.Compare(Now, EndTime) <= 0 Then GoTo Wiederholung
        End If

        ' On timeout the user is asked. Yes restarts the wait with 60 seconds; any other answer
        ' goes on with the drives that are ready.
        If Not AllReady Then
            DriveRes = RenraRia.MessageBox.Message.Show(Me,
                                               String.Format(_Resources(63), LastDrive) & "" & String.Format(_Resources(64), 60), "",
                                               RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, "")
            If DriveRes = RenraRia.MessageBox.eButton.Yes Then
                WaitTime = 60
                LastDrive = ""
                GoTo Neustart
            End If
        End If


        Dim ShellNewFolder As TreeNode
        For A As Integer = 0 To allDrives.Count - 1
            ' Only ready drives are added. CD-ROM drives get no flags; others allow new folders
            ' and dropping.
            If allDrives(A).IsReady Then
                Dim Flags As DirFlags = Nothing

                Select Case allDrives(A).DriveInfo.DriveType
                    Case Is <> IO.DriveType.CDRom
                        Flags = DirFlags.AllowNewFolder Or DirFlags.AllowDrop
                End Select

                Dim Drive As DriveInfo = allDrives(A).DriveInfo
                ' The node text starts with the first two characters of the drive name, e.g. "C:"
                ' from "C:\". Volume label and the used space, TotalSize minus TotalFreeSpace,
                ' follow.
                ShellNewFolder = ThreadSaveSharedAddNode(Drive.Name,
                                     Strings.Left(Drive.Name.ToString, 2) & ")" & Drive.VolumeLabel & "*ĸȡ" & FormatBytes(Drive.TotalSize - Drive.TotalFreeSpace),
                                     "",
                                     GetType(SpezialNode),
                                     Flags)
                _NodeComputer.Nodes.Add(ShellNewFolder)
                ShellNewFolder.ContextMenuStrip = _MenuContext

                If Directory.GetDirectories(Drive.RootDirectory.FullName).Length > 0 Then _
                    ShellNewFolder.Nodes.Add(New DummyNode())
            End If
            ' Each DriveReadyTest is disposed whether its drive was ready or not.
            allDrives(A).Dispose()
        Next
        allDrives.Clear()
    End Sub

    Private Sub FillDrivesThreaded()
        Dim allDrives As DriveInfoEnumerator
        Dim EndTime As Date
        Dim ShellNewFolder As TreeNode

        ' The elapsed milliseconds of the whole fill are logged at the end.
        Dim sw As New Stopwatch
        sw.Start()

        ' Without a computer node the whole tree is rebuilt by TreeClean, which also creates that
        ' node.
        If _NodeComputer Is Nothing Then
            TreeClean()
        Else
            _NodeComputer.Nodes.Clear()
        End If

        allDrives = New DriveInfoEnumerator

        Dim Anzahl As Integer = 10
Restart:
        EndTime = Now.AddSeconds(Anzahl)

        Dim elapsedTime As Integer = 1
Wiederholung:
        ' The enumerator is polled every 20 ms until it is ready or Anzahl seconds pass (10 at
        ' first).
        System.Threading.Thread.Sleep(20)
        If allDrives.IsReady = False Then
            If DateTime.Compare(Now, EndTime) <= 0 Then GoTo Wiederholung
        End If

        If allDrives.IsReady = False Then
            allDrives.Stop()

            ' The user is asked only when the stalled drive at index WorkCount is not the last
            ' one. With Count 4, WorkCount 2 asks (3 < 4) and WorkCount 3 does not.
            If (allDrives.WorkCount + 1) < allDrives.Count Then
                Select Case RenraRia.MessageBox.Message.ShowPopup(Me, 10,
                                                         String.Format(_Resources(63), allDrives.Drives(allDrives.WorkCount).Name) & Environment.NewLine & String.Format(_Resources(64), 30), "",
                                                         RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.No, "")
                    ' Yes restarts at the same drive with 30 seconds. No skips it and resumes at
                    ' the next drive with 10 seconds. Other answers go on with whatever is
                    ' available.
                    Case RenraRia.MessageBox.eButton.Yes
                        Anzahl = 30
                        allDrives = New DriveInfoEnumerator(allDrives.Drives, allDrives.DriveInfo, allDrives.WorkCount)
                        GoTo Restart
                    Case RenraRia.MessageBox.eButton.No
                        Anzahl = 10
                        allDrives = New DriveInfoEnumerator(allDrives.Drives, allDrives.DriveInfo, allDrives.WorkCount + 1)
                        GoTo Restart
                    Case RenraRia.MessageBox.eButton.Cancel
                    Case RenraRia.MessageBox.eButton.OK
                    Case RenraRia.MessageBox.eButton.Retry
                End Select
            End If
        End If

        ' Drives that are not ready or that throw are skipped silently by the empty Catch.
        For A As Integer = 0 To allDrives.Drives.GetUpperBound(0)
            Dim Drive As DriveInfo = allDrives.DriveInfo(A)

            Try
                If allDrives.Drives(A).IsReady = True Then
                    Dim Flags As DirFlags = Nothing

                    Select Case Drive.DriveType
                        Case Is <> IO.DriveType.CDRom
                            Flags = DirFlags.AllowNewFolder Or DirFlags.AllowDrop
                    End Select

                    Dim VolumeLabel As String = Drive.VolumeLabel
                    ' A missing volume label is replaced by a localized text per drive type.
                    ' CD-ROM and removable drives gain AllowEject whether labelled or not.
                    If String.IsNullOrEmpty(VolumeLabel) Then
                        Select Case Drive.DriveType
                            Case IO.DriveType.CDRom
                                VolumeLabel = _Resources(65)
                                Flags = Flags Or DirFlags.AllowEject
                            Case IO.DriveType.Fixed
                                VolumeLabel = _Resources(66)
                            Case IO.DriveType.Network
                                VolumeLabel = _Resources(67)
                            Case IO.DriveType.NoRootDirectory
                                VolumeLabel = _Resources(68)
                            Case IO.DriveType.Ram
                                VolumeLabel = _Resources(69)
                            Case IO.DriveType.Removable
                                VolumeLabel = _Resources(70)
                                Flags = Flags Or DirFlags.AllowEject
                            Case IO.DriveType.Unknown
                                VolumeLabel = _Resources(71)
                            Case Else
                                VolumeLabel = _Resources(71)
                        End Select
                    Else
                        Select Case Drive.DriveType
                            Case IO.DriveType.CDRom
                                Flags = Flags Or DirFlags.AllowEject
                            Case IO.DriveType.Network
                            Case IO.DriveType.Fixed
                            Case IO.DriveType.Removable  'USB
                                Flags = Flags Or DirFlags.AllowEject
                        End Select
                    End If

                    ShellNewFolder = ThreadSaveSharedAddNode(Drive.Name,
                                         Strings.Left(Drive.Name.ToString, 2) & ")" & VolumeLabel & "*ĸȡ" & FormatBytes(Drive.TotalSize - Drive.TotalFreeSpace),
                                         "",
                                         GetType(DriveNode),
                                         Flags)
                    _NodeComputer.Nodes.Add(ShellNewFolder)
                    ShellNewFolder.ContextMenuStrip = _MenuContext

                    ' Unlike FillDrives, no placeholder is added directly; _DirView_AddDriveInfo
                    ' is called on the new DriveNode with True.
                    _DirView_AddDriveInfo(ShellNewFolder, Nothing, True)
                End If
            Catch ex As Exception

            End Try
        Next

        allDrives = Nothing
        sw.Stop()
        AppFunctions.ProtokollAppendText("" & sw.ElapsedMilliseconds.ToString & "oŲ")
    End Sub

    Private Sub RefreshNetwork(Optional ByVal ForceCreate As Boolean = False)
        _NodeNetWork.ForeColor = Nothing
        _NodeNetWork.ToolTipText = Nothing

        ' Only the first DummyNode is removed. Exit For leaves the loop right after the removal,
        ' so the changed collection is not enumerated further.
        For Each tmpNode As TreeNode In _NodeNetWork.Nodes
            If TypeOf tmpNode Is DummyNode Then
                _NodeNetWork.Nodes.Remove(tmpNode)
                Exit For
            End If
        Next

        ' Without ForceCreate, and with that context menu item unchecked, existing children are
        ' kept and no new search starts.
        If ForceCreate = False AndAlso _MenuContextNetwork IsNot Nothing AndAlso CType(_MenuContextNetwork.Items(""), ToolStripMenuItem).Checked = False Then
            If _NodeNetWork.Nodes.Count > 0 Then Exit Sub
        End If

        ' A search starts only when _Network is not busy. The node is emptied and Seeking is set
        ' before Read is called.
        If _Network.IsBusy = False Then
            _NodeNetWork.Nodes.Clear()
            CType(_NodeNetWork, NetNode).Seeking = True
            _Network.Read()
        End If
    End Sub


End Class
