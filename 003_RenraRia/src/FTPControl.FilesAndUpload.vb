Imports System.IO
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Dialog.Routinen.MouseAction
Imports RenraRia.Dialog.Routinen.TreeView
Imports RenraRia.Localization
Imports RenraRia.FTP
Imports RenraRia.MessageBox
Imports RenraRia.DragAndDrop
Imports RenraRia.Initialization

Partial Public Class FTPControl
    Inherits UserControl
    Implements ILocalizationResource, DragAndDropInterface, Initable


    Private Function SetCultureData(CultureName As String, ResourceNames() As String, Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim mResourceNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim ResourceIndex As ResourceIndex
        Dim Res() As String = GetLocalResources(CultureName, Nothing)

        For t = 0 To ResourceNames.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(ResourceNames(t), ResourceIndex) Then
                Res(ResourceIndex) = Values(t)
            End If
        Next

        _CurrentCultureName = CultureName
        _Resources = Res

        Return True
    End Function

    Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim lngb As LanguageResourceBase = _LocalizationBase
        Dim psn As INI.Section
        Dim Res() As String

        If Not lngb Is Nothing Then
            psn = lngb.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Not psn Is Nothing Then
                Res = LanguageResourceBase.LoadLocalizationFromSection(psn, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(String.Empty, Nothing))
                If Not Res Is Nothing Then
                    _Resources = Res
                    _CurrentCultureName = CultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

    Private Sub InitializeControl()
        tscProfileList.Margin = tsbConnect.Margin 'Sorgt für einen einheitlichen Abstand in der ToolStrip
        ' The profile INI file is created under PropertyPath() on first use and opened with INIKey
        ' afterwards, so _INIWork always refers to a file on disk.
        Dim strProfilePath As String = System.IO.Path.Combine(PropertyPath(), "Initial.ini")

        If Not System.IO.File.Exists(strProfilePath) Then
            _INIWork = New INI.File(INIKey)
            _INIWork.Create(strProfilePath)
        Else
            _INIWork = New INI.File(strProfilePath, INIKey)
        End If

        With CType(tstPassword.Control, WPTextBoxPanel)
            .UseSystemPasswordChar = True
        End With

        StatusStrip.Tag = String.Empty
        ' Status text comes from resource 0, and the download controls start hidden with the
        ' transfer panel collapsed, because ToolStripSetEnabled(False) runs here.
        GenerateBackgroundImageBarOS(StatusStrip, 0)
        Status.Text = _Resources(0)
        ToolStripSetEnabled(False)

        _TreeViewExtensions = New WPTreeViewExtensions(tvFTP)

        'Kontextmenüs der Listviewelemente eintragen:
        InitializeContextMenus()
    End Sub

    ''' <summary>Diese Funktion löscht die ausgewählten Dateien auf dem FTP-Server.</summary>
    Private Function FilesDelete() As Boolean
        ' Without a selection, nothing is deleted and the listing is not reread.
        If lvFTP.SelectedIndices.Count = 0 Then
            Return False
        End If

        Dim strFiles As New List(Of String)
        Dim ResultData As Boolean

        ' Item names hold the full remote path (DirectoryListShow builds them from strPath plus
        ' the file name), so they can be passed straight to the server.
        For Each itm As ListViewItem In lvFTP.SelectedItems
            strFiles.Add(itm.Name)
        Next

        ' The Finally rereads the directory even if the delete throws, so the list view shows what
        ' is really left on the server.
        Try
            ResultData = FilesDelete(strFiles.ToArray)
        Finally
            strFiles.Clear()
            DirectoryRead()
        End Try

        Return ResultData
    End Function

    ''' <summary>Löscht den Ordner "strDir" auf dem Server.</summary>
    ''' <param name="strDir">Der zu löschende Ordner.</param>
    ''' <param name="Files">Die Datei</param>
    ''' <returns>True, wenn der Ordner erfolgreich gelöscht werden konnte, ansonsten False.</returns>
    Private Function FolderDeleteRecursive(strDir As String, Optional Files As List(Of FTPListItem) = Nothing) As Boolean
        ' FolderDelete passes in the listing it has already read, which saves a second
        ' DirectoryRead; recursive calls pass Nothing and read their own folder.
        If Files Is Nothing Then
            'Aktuelles Verzeichnis auslesen:
            Files = _FTP.DirectoryRead(strDir, True)

            If Files Is Nothing Then
                Return False
            End If
        End If

        Dim strDeleteFiles As New List(Of String)

        'Alle Dateien im Verzeichnis durchlaufen:
        For Each itm In Files
            ' The walk is depth-first: each subfolder is emptied and removed before this folder's
            ' own files and the folder itself. If one subfolder fails, the whole call returns
            ' False at once, and anything already deleted stays deleted.
            Select Case itm.IsFolder
                Case True
                    ' Entries ending in "/." or "/.." point to the folder itself or its parent.
                    ' They are skipped so the recursion never climbs back up the tree.
                    If Not itm.Name.EndsWith("/"c & ".") Then
                        If itm.Name.EndsWith("/"c & "..") Then
                            Continue For
                        Else
                            'Unterverzeichnisse aufrufen:
                            If Not FolderDeleteRecursive(itm.Name, Nothing) Then
                                Return False
                            End If
                        End If
                    End If
                Case False
                    strDeleteFiles.Add(itm.Name)
            End Select
        Next

        'Dateien löschen:
        If _FTP.FilesDelete(strDeleteFiles.ToArray) < strDeleteFiles.Count Then
            Return False
        End If

        'Den Ordner löschen:
        Return _FTP.DirectoryDelete(strDir)
    End Function

    ''' <summary>Zeigt die momentanen Statusdaten von unterhalb der lvFTP an und speichert die Daten in die dafür vorgesehene Variable.</summary>
    ''' <remarks>RESOURCES: 2</remarks>
    Private Sub StatusDataDisplay()
        ' Placeholders: {0} is the folder count and {2} the summed file size, both from the last
        ' DirectoryListShow; {1} is the number of list items and {3} the number selected.
        Status.Text = String.Format(_Resources(2), _DirectoryCount, lvFTP.Items.Count, _DirectorySize, lvFTP.SelectedIndices.Count)
    End Sub

    ''' <summary>Aktiviert oder deaktiviert die Steuerungsbuttons für alle Downloads.</summary>
    ''' <param name="Downloading">Wenn <c>True</c>, werden die Buttons aktiviert, anderenfalls deaktiviert.</param>
    Private Sub ToolStripSetEnabled(ByVal Downloading As Boolean)
        ' Invoke needs a window handle, so before the handle exists the change is made directly on
        ' the calling thread. If that throws, the exception is swallowed and execution falls
        ' through to the Invoke below.
        If Not ToolStrip.IsHandleCreated Then
            Try 'Programmabbruch vermeiden, falls der Eigentümer abstürzt.
                ToolStripSetEnabledSub(Downloading)
                Exit Sub
            Catch
            End Try
        End If
        ToolStrip.Invoke(New DelegateSubBoolean(AddressOf ToolStripSetEnabledSub), Downloading)
    End Sub

    Private Sub ToolStripSetEnabledSub(ByVal Downloading As Boolean)
        ' With Downloading True, all three buttons are shown, Pause and Stop are enabled and
        ' Continue is disabled. With False, they are hidden and the transfer panel is collapsed.
        ToolStrip.SuspendLayout()
        Try
            tsbAllActionContinue.Visible = Downloading
            tsbAllActionPause.Visible = Downloading
            tsbAllActionStop.Visible = Downloading
            tsbAllActionContinue.Enabled = Not Downloading
            tsbAllActionPause.Enabled = Downloading
            tsbAllActionStop.Enabled = Downloading
        Finally
            ToolStrip.ResumeLayout()
        End Try

        MasterSplit.Panel2Collapsed = Not Downloading
    End Sub

    Public Property eMailAddress As String
        Get
            Return _eMail
        End Get
        Set(value As String)
            ' An empty or Nothing value is ignored and keeps the previous address, rather than
            ' clearing it.
            If String.IsNullOrEmpty(value) Then
                Exit Property
            ElseIf Not value.Contains("@"c) Then
                Throw New FTPControlException(String.Format(_Resources(10), value), FTPControlException.FTPErrorCode.eMailAddressNotValid)
            End If

            Dim D As Integer = value.LastIndexOf("."c)
            Dim A As Integer = value.IndexOf("@"c)

            If D < A Then
                Throw New FTPControlException(String.Format(_Resources(10), value), FTPControlException.FTPErrorCode.eMailAddressNotValid)
            End If

            _eMail = value
        End Set
    End Property

    Public Overloads Property Name As String
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
            ' The container's name is kept in step with the control's name so both stay unique
            ' when several controls are on one form.
            ToolStripContainer.Name = Name & "_ToolStripContainer"
        End Set
    End Property

    Public Property PropertyFile As INI.File
        Get
            Return _INI
        End Get
        Set(value As INI.File)
            If value Is Nothing Then
                Exit Property
            End If

            _INI = value
            _INI.CodeType = INI.CodeType.Code2

            Dim Profiles As New List(Of String)
            ' Every section name of the INI file is taken as a profile. The first section is
            ' dropped, so the file must contain at least one section or RemoveAt throws.
            Profiles.AddRange(CType(_INI.Sections(VariantType.String Or VariantType.Array), String()))
            Profiles.RemoveAt(0)

            Try
                tscProfileList.BeginUpdate()
                tscProfileList.Items.Clear()
                tscProfileList.Items.AddRange(Profiles.ToArray)
            Finally
                tscProfileList.EndUpdate()
            End Try
        End Set
    End Property

    Public ReadOnly Property Server As String
        Get
            If _FTP Is Nothing Then
                Return Nothing
            Else
                Return _FTP.Server
            End If
        End Get
    End Property

    <ComponentModel.Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss."), ComponentModel.DefaultValueAttribute(GetType(Boolean), "False")>
    Public Property AttachMouseWheelRedirector As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            ' Returning early on an unchanged value stops the three views from being attached or
            ' detached twice.
            If value = _AttachMouseWheelRedirector Then
                Exit Property
            End If

            _AttachMouseWheelRedirector = value

            If value Then
                MouseWheelRedirector.Attach(tvFTP)
                MouseWheelRedirector.Attach(lvFTP)
                MouseWheelRedirector.Attach(lvTransAction)
            Else
                MouseWheelRedirector.Detach(tvFTP)
                MouseWheelRedirector.Detach(lvFTP)
                MouseWheelRedirector.Detach(lvTransAction)
            End If
        End Set
    End Property

    Private Sub StatusTextSet(Text As String)
        ' Marshals the text to the UI thread, so worker threads may call this. Refresh repaints
        ' the status strip at once, even while the UI thread is busy.
        Me.Invoke(New DelegateSubString(AddressOf StatusTextSetSub), Text)
    End Sub

    Private Sub StatusTextSetSub(Text As String)
        Status.Text = Text
        StatusStrip.Refresh()
    End Sub

    Private Sub DirectoryListShow(Files As List(Of FTPListItem), ParentNode As TreeNode, strPath As String)
        tvFTP.SuspendLayout()
        lvFTP.SuspendLayout()
        lvFTP.UseWaitCursor = True
        tvFTP.UseWaitCursor = True

        Dim FileCount As Integer
        Dim CurrentYear As Integer = Now.Year
        FileCount = 0
        _DirectoryCount = 0
        _DirectorySize = 0
        ' Marks the parent node as read.
        ParentNode.Tag = True

        Dim sfi As ShellFileInfo
        Dim ico As Icon
        Dim FileExists As Boolean
        Dim strFile As String

        Try
            lvFTP.Items.Clear()
            ParentNode.Tag = True
            ProgressBar.Minimum = 0
            ' The progress bar counts one step per listed entry, folders and files alike.
            ProgressBar.Maximum = Files.Count
            ProgressBar.Value = 0
            ProgressBar.Visible = True

            For Each itm As FTPListItem In Files
                ProgressBar.PerformStep()

                If itm.IsFolder Then
                    Status.Text = _Resources(5) & "" & itm.Name
                    StatusStrip.Refresh()

                    If itm.Name = "" Then
                        Continue For
                    End If
                    If itm.Name = "" Then
                        Continue For
                    End If

                    ' Folder nodes are added only when their key is not already present, so
                    ' rereading a directory does not duplicate child nodes; existing nodes are
                    ' kept.
                    If ParentNode.Nodes.IndexOfKey(itm.Name) = -1 Then
                        Dim nde As New TreeNode
                        nde.Name = itm.Name
                        nde.Text = itm.Name
                        nde.ImageKey = ""
                        nde.ContextMenuStrip = DirectoryContextMenu
                        ParentNode.Nodes.Add(nde)
                    End If

                    _DirectoryCount += 1
                Else
                    Status.Text = _Resources(6) & "" & itm.Name
                    StatusStrip.Refresh()

                    Dim lvi As ListViewItem = lvFTP.Items.Add(itm.Name)
                    lvi.Name = strPath & "" & itm.Name
                    lvi.Text = itm.Name
                    lvi.SubItems.Add(itm.Size.ToString(""))
                    lvi.SubItems.Add(itm.Type)
                    ' Both branches currently format the date the same way, whether or not it
                    ' falls in the current year.
                    If itm.DateTimeLastModified.Year = CurrentYear Then
                        lvi.SubItems.Add(itm.DateTimeLastModified.ToString(""))
                    Else
                        lvi.SubItems.Add(itm.DateTimeLastModified.ToString(""))
                    End If
                    lvi.SubItems.Add(itm.Attribute)
                    lvi.SubItems.Add(itm.User)
                    lvi.SubItems.Add(itm.Group)

                    ' SmallImageList serves as an icon cache keyed by file type, so the shell is
                    ' asked at most once per type.
                    If lvFTP.SmallImageList.Images.ContainsKey(itm.Type) Then
                        lvi.ImageKey = itm.Type
                    Else
                        ico = Nothing
                        Try
                            ' The shell needs a real path to report an icon, so an empty temporary
                            ' file is created for the type. It is deleted afterwards only if this
                            ' code created it, which leaves any existing file untouched.
                            strFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "" & itm.Type)
                            FileExists = False
                            If System.IO.File.Exists(strFile) Then
                                FileExists = True
                            Else
                                My.Computer.FileSystem.WriteAllText(strFile, "", False)
                            End If

                            sfi = New ShellFileInfo(strFile, ShellFileInfo.SHGetFileInfoConstants.Icon Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon)

                            If Not FileExists Then
                                My.Computer.FileSystem.DeleteFile(strFile)
                            End If

                            ico = sfi.ShellIcon
                        Catch ex As Exception
                        Finally
                            sfi = Nothing
                        End Try

                        If ico IsNot Nothing Then
                            lvFTP.SmallImageList.Images.Add(itm.Type, ico.ToBitmap)
                            lvi.ImageKey = itm.Type
                        End If
                    End If

                    lvi = Nothing
                    ' Only files add to the size total and file count; folders only raise
                    ' _DirectoryCount.
                    _DirectorySize += itm.Size
                    FileCount += 1
                End If
            Next
        Finally
            ' Runs even when an exception occurs, so the wait cursors, layout suspension and
            ' progress bar never stay active.
            ProgressBar.Visible = False
            StatusDataDisplay()
            lvFTP.ResumeLayout()
            tvFTP.ResumeLayout()
            lvFTP.UseWaitCursor = False
            tvFTP.UseWaitCursor = False
        End Try
    End Sub

    Public Sub DirectoryTreeValidate()
        With tvFTP
            .SuspendLayout()
            Try
                ' The Return still runs the Finally, so ResumeLayout balances the SuspendLayout
                ' above.
                If _FTP Is Nothing Then
                    Return
                End If

                DirectoryNodeValidate(.Nodes(0))
            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub

    Public Function FilesDelete(Files As String()) As Boolean
        ' The question lists every file. If the user answers anything but Yes, nothing is deleted
        ' and False is returned.
        If Message.Show(_Resources(15) & "" & String.Join("", Files), "", eIcon.Question, eButton.YesNo, eButton.None, "") = eButton.Yes Then
            Dim Deleted As Integer = _FTP.FilesDelete(Files)
            ' The message reports deleted versus requested (for example 2 of 5) and adds the FTP
            ' error text. True is returned even when only some deletions succeed, because it means
            ' the user confirmed.
            Dim strMessage As String = String.Format(_Resources(16), Deleted, Files.Length) & "" & _FTP.Error.ToString(False)

            Message.Show(strMessage.TrimEnd(ControlChars.Lf, ControlChars.Cr), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Return True
        End If

        Return False
    End Function

    Public Function FolderDelete(strDir As String) As Boolean
        Dim FileCount, FolderCount As Integer
        ' The listing read here is reused for the counts and handed to FolderDeleteRecursive.
        Dim Items As List(Of FTPListItem) = _FTP.DirectoryRead(strDir, True)

        If Items Is Nothing Then
            ' The error is shown and then cleared, so it does not appear again in later messages.
            Message.Show(_FTP.Error.ToString(False), String.Format(_Resources(17), strDir), eIcon.Information, eButton.Ok, eButton.None, "")
            _FTP.Error.Clear()
            Return False
        End If

        FolderCount = 0
        FileCount = 0

        For Each itm As FTPListItem In Items
            Select Case itm.IsFolder
                Case True
                    If Not itm.Name.EndsWith("") Then
                        FolderCount += 1
                    End If
                Case False
                    FileCount += 1
            End Select
        Next

        ' An empty folder is deleted without asking. Otherwise both No and Cancel abort.
        If FolderCount <> 0 OrElse FileCount <> 0 Then
            If Message.Show(String.Format(_Resources(18), "", strDir, FolderCount, FileCount), "", eIcon.Question, eButton.YesNoCancel, eButton.None, "") <> eButton.Yes Then
                Return False
            End If
        End If

        If Not FolderDeleteRecursive(strDir, Items) Then
            Message.Show(Me, String.Format(_Resources(20), "", strDir) & "" & _FTP.Error.ToString(False), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            ' Cleared after showing for the same reason as above, so the next operation reports
            ' only its own errors.
            _FTP.Error.Clear()
            Return False
        Else
            Message.Show(Me, String.Format(_Resources(19), strDir), "", eIcon.None, eButton.Ok, eButton.None, "")

            ' On success, the folder's node is removed from the tree so no reread is needed. For
            ' segments a, b, c the loop walks root→a→b, then removes c from b and selects b.
            Dim strParts() As String = Split(strDir.Trim("/"c), "")
            Dim nde As TreeNode = tvFTP.Nodes(0)
            Dim Found As Boolean = True
            Dim Index As Integer

            For t = 0 To strParts.GetUpperBound(0) - 1
                Index = nde.Nodes.IndexOfKey(strParts(t))
                ' If an intermediate segment has no node, the tree is left as it is.
                If Index = -1 Then
                    Found = False
                    Exit For
                End If
                nde = nde.Nodes(Index)
            Next

            If Found Then
                Index = nde.Nodes.IndexOfKey(strParts(strParts.GetUpperBound(0)))
                If Index > -1 Then
                    nde.Nodes.RemoveAt(Index)
                    tvFTP.SelectedNode = nde
                End If
            End If

            Return True
        End If
    End Function

    Private Sub UpLoadFilesThread(Files As Object)
        ' Thread start routines receive their argument as Object, so it is cast back to the array
        ' passed to Thread.Start.
        UpLoadFiles(CType(Files, String()))
    End Sub

    Private Sub UpLoadFileInfosThread(Files As Object)
        UpLoadFiles(CType(Files, RenraRia.File.FileInfo()))
    End Sub

    ''' <summary>
    ''' Die Dateien, die die Dateiansicht dem Menü mitgegeben hat (Tag), in den gewählten FTP-Ordner hochladen
    ''' </summary>
    Private Sub tsmFTPUpLoad_Click(sender As Object, e As EventArgs) Handles tsmFTPUpLoad.Click
        Dim Files As RenraRia.File.FileInfo() = TryCast(tsmFTP.Tag, RenraRia.File.FileInfo())
        If Files Is Nothing OrElse Files.Length = 0 Then Exit Sub
        ' A background thread does not keep the process alive on exit. It is also recorded in
        ' _ThreadPool.
        Dim UpLoad As New System.Threading.Thread(AddressOf UpLoadFileInfosThread) With {.IsBackground = True}
        _ThreadPool.Add(UpLoad)
        UpLoad.Start(Files)
    End Sub

    Private Function GetSelectedNode() As TreeNode
        ' GetSelectedNode and GetNode are called from upload worker threads through Invoke,
        ' because tree nodes belong to the UI thread.
        Return tvFTP.SelectedNode
    End Function

    Private Function GetNode(Index As Integer) As TreeNode
        Return tvFTP.Nodes(Index)
    End Function

    Private Sub TransActionItemAdd(Item As ListViewItem, pbr As System.Windows.Forms.ProgressBar, lbl As Label)
        ' The progress bar and label become hosted controls of the transfer list, so they are
        ' owned and shown by it.
        lvTransAction.Items.Add(Item)
        lvTransAction.Controls.Add(pbr)
        lvTransAction.Controls.Add(lbl)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread (see UpLoadFilesThread), which is why every access to the list and
    ''' tree views goes through Invoke. The target is the selected folder, or the root node if
    ''' nothing is selected.
    ''' </summary>
    Public Function UpLoadFiles(Files As String()) As Boolean
        If _FTP Is Nothing Then
            Return False
        End If

        ToolStripSetEnabled(True)

        Dim nde As TreeNode = CType(Me.Invoke(New DelegateFunctionTreeNode(AddressOf GetSelectedNode)), TreeNode)

        If nde Is Nothing Then
            nde = CType(Me.Invoke(New DelegateFunctionIntegerTreeNode(AddressOf GetNode), 0), TreeNode)
        End If

        If nde Is Nothing Then
            Return False
        End If

        ' The remote folder is the selected node's FullPath minus the root node's name. With a
        ' root named "srv" and a FullPath of "srv/in" ("/" as separator), the upload goes to
        ' "/in".
        Dim States As List(Of FtpState) = _FTP.FilesUpLoadInit(Files, nde.FullPath.Substring(tvFTP.Nodes(0).Name.Length))

        If States Is Nothing Then
            Return False
        End If

        Dim lvi As ListViewItem
        Dim pbr As System.Windows.Forms.ProgressBar
        Dim lbl As Label

        For Each State As FtpState In States
            lvi = New ListViewItem
            lvi.Name = State.FileName
            lvi.Text = State.FileName
            lvi.SubItems.Add("")
            lvi.SubItems.Add(nde.FullPath)
            ' The progress bar and speed label start hidden and zero-sized. They are only created
            ' here and handed to the FtpState, which owns their later updates.
            pbr = New System.Windows.Forms.ProgressBar With {.Visible = False, .Size = System.Drawing.Size.Empty}
            lbl = New Label With {.Visible = False, .Size = System.Drawing.Size.Empty}
            lvi.Tag = State
            lvi.SubItems.Add(State.FileSize.ToString(""))
            lvi.SubItems.Add(_Resources(7))
            lvi.SubItems.Add("")

            ' Each row and its controls are added on the UI thread before they are attached to the
            ' state. StartUpload runs only after every state is wired up, so progress updates
            ' always have a target.
            Me.Invoke(New DelegateSubListViewItem(AddressOf TransActionItemAdd), lvi, pbr, lbl)

            State.ProgressBar = pbr
            State.SpeedLabel = lbl
            State.ListItem = lvi
        Next

        _FTP.StartUpload()
        Return True
    End Function

    ''' <summary>
    ''' Same flow as the String() overload, for FileInfo arrays such as those delivered by the file
    ''' view's menu Tag.
    ''' </summary>
    Public Function UpLoadFiles(Files As RenraRia.File.FileInfo()) As Boolean
        If _FTP Is Nothing Then
            Return False
        End If

        ToolStripSetEnabled(True)

        Dim nde As TreeNode = CType(Me.Invoke(New DelegateFunctionTreeNode(AddressOf GetSelectedNode)), TreeNode)

        If nde Is Nothing Then
            nde = CType(Me.Invoke(New DelegateFunctionIntegerTreeNode(AddressOf GetNode), 0), TreeNode)
        End If

        If nde Is Nothing Then
            Return False
        End If

        Dim States As List(Of FtpState) = _FTP.FilesUpLoadInit(Files, nde.FullPath.Substring(tvFTP.Nodes(0).Name.Length))

        If States Is Nothing Then
            Return False
        End If

        Dim lvi As ListViewItem
        Dim pbr As System.Windows.Forms.ProgressBar
        Dim lbl As Label

        For Each State As FtpState In States
            lvi = New ListViewItem
            lvi.Name = State.FileName
            lvi.Text = State.FileName
            lvi.SubItems.Add("")
            lvi.SubItems.Add(nde.FullPath)
            pbr = New System.Windows.Forms.ProgressBar With {.Visible = False, .Size = System.Drawing.Size.Empty}
            lbl = New Label With {.Visible = False, .Size = System.Drawing.Size.Empty}
            lvi.Tag = State
            lvi.SubItems.Add(State.FileSize.ToString(""))
            lvi.SubItems.Add(_Resources(7))
            lvi.SubItems.Add("")

            Me.Invoke(New DelegateSubListViewItem(AddressOf TransActionItemAdd), lvi, pbr, lbl)

            State.ProgressBar = pbr
            State.SpeedLabel = lbl
            State.ListItem = lvi
        Next

        _FTP.StartUpload()
        Return True
    End Function
End Class
