Imports RenraRia.MessageBox

Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enter, with or without Ctrl, clicks btnFavoriteAdd, so both key combinations run the same
    ''' add code.
    ''' </summary>
    Private Sub txtFavorite_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles txtFavorite.KeyDown
        Select Case e.KeyData
            Case Keys.Enter, Keys.Enter Or
                 Keys.Control
                Me.btnFavoriteAdd.PerformClick()
        End Select
    End Sub
    ''' <summary>
    ''' Compares Name on the direct children in poNodes only and stops at the first match; an empty
    ''' collection returns False.
    ''' </summary>
    Private Function NodeExists(ByVal poNodes As TreeNodeCollection, ByVal psName As String) As Boolean
        Dim lx As Integer

        For lx = 0 To poNodes.Count - 1
            If poNodes(lx).Name = psName Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Adds a server under a domain node in treeServer. The domain node is created if needed, and
    ''' both levels are kept sorted by Name.
    ''' </summary>
    Private Sub btnServerAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnServerAdd.Click
        Dim lbInsert As Boolean
        Dim loServerNode As TreeNode
        Dim loDomainNode As TreeNode
        Dim lsServer As String = ""
        Dim lsDomain As String = ""

        ' An empty domain field leaves lsDomain empty, which still finds or creates a domain node,
        ' one with an empty Name.
        If Me.txtDomain.TextLength <> 0 Then
            Me.txtDomain.Data = Me.txtDomain.Text.ToUpper()
            lsDomain = Me.txtDomain.Text.Trim()
        End If
        If Me.txtServer.TextLength <> 0 Then
            Me.txtServer.Data = Me.txtServer.Text.ToUpper()
            lsServer = Me.txtServer.Text.Trim()
        End If

        lbInsert = False
        Try
            Me.treeServer.BeginUpdate()
            ' The keyed lookup can still return Nothing, for example for an empty name, so the
            ' loop finds the node by comparing Name instead.
            If NodeExists(Me.treeServer.Nodes, lsDomain) Then
                loDomainNode = Me.treeServer.Nodes(lsDomain)
                If loDomainNode Is Nothing Then
                    For lnPos% = 0 To Me.treeServer.Nodes.Count - 1
                        If Me.treeServer.Nodes(lnPos).Name = lsDomain Then
                            loDomainNode = Me.treeServer.Nodes(lnPos)
                            Exit For
                        End If
                    Next
                End If
            Else
                loDomainNode = New TreeNode With
                               {
                                   .Text = lsDomain,
                                   .Name = lsDomain
                               }
                ' A domain without a name gets display text built from resource 91. Its Name stays
                ' empty, so SaveChanges stores it under ">".
                If String.IsNullOrEmpty(lsDomain) Then loDomainNode.Text = ("z") + _Resources(91) + ("|")

                ' The new node goes in before the first node whose Name compares greater, which
                ' keeps the list ascending. With ALPHA and GAMMA present, BETA lands at position
                ' 1, and an empty name lands at position 0.
                For lnPos% = 0 To Me.treeServer.Nodes.Count - 1
                    If Me.treeServer.Nodes(lnPos).Name > lsDomain Then
                        Me.treeServer.Nodes.Insert(lnPos, loDomainNode)
                        lbInsert = True
                        Exit For
                    End If
                Next
                If lbInsert = False Then Me.treeServer.Nodes.Add(loDomainNode)
            End If
            ' The domain node stays even when no server is given, and a server name already
            ' present under that domain adds nothing. The Return still runs the Finally, so
            ' EndUpdate is called.
            If String.IsNullOrEmpty(lsServer) OrElse loDomainNode.Nodes.ContainsKey(lsServer) Then Return

            loServerNode = New TreeNode With
                           {
                               .Name = lsServer,
                               .Text = lsServer
                           }
            lbInsert = False
            ' Uses the same ordered insertion as for domains, this time on the domain's children.
            For lnPos% = 0 To loDomainNode.Nodes.Count - 1
                If loDomainNode.Nodes(lnPos).Name > lsServer Then
                    loDomainNode.Nodes.Insert(lnPos, loServerNode)
                    lbInsert = True
                    Exit For
                End If
            Next
            If lbInsert = False Then loDomainNode.Nodes.Add(loServerNode)
        Finally
            Me.treeServer.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected node. A domain (level 0) asks first, showing its name and server count,
    ''' while a server node is removed without asking.
    ''' </summary>
    Private Sub txtServerDel_Click(sender As Object, e As EventArgs) Handles txtServerDel.Click
        Dim loSelNode As TreeNode

        loSelNode = Me.treeServer.SelectedNode
        If Not loSelNode Is Nothing Then
            With Me.treeServer.SelectedNode
                If .Level = 0 Then
                    Select Case Message.Show(Me, String.Format(_Resources(89), .Name, .Nodes.Count), _Resources(90), eIcon.Question,
                                             eButton.YesNoCancel, eButton.None, "")
                        Case eButton.Yes
                        ' No and Cancel leave the tree untouched; on Yes the domain is removed
                        ' together with all its servers.
                        Case eButton.Cancel, eButton.No
                            Return
                    End Select
                End If
                Try
                    Me.treeServer.BeginUpdate()
                    .Remove()
                Finally
                    Me.treeServer.EndUpdate()
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Fills the path boxes of the INI tab; each pair shows the configured folder and the folder
    ''' actually in use.
    ''' </summary>
    Public Sub ReadINIPath()
        Dim lsPath As String
        Dim lsLink As String
        Dim lsFile As String

        Me.txtINIWPMetaResultPath.Text = System.IO.Path.GetDirectoryName(AppFunctions.PropertyFile().FileName)

        lsPath = AppFunctions.PropertyPath()

        lsFile = System.IO.Path.Combine(lsPath, "Test.wpm")
        ' An IxteRio.lnk in the property folder redirects it. The directory of its target is shown
        ' instead, and the box turns red to mark the redirection.
        lsLink = System.IO.Path.Combine(lsPath, "IxteRio.lnk")
        If System.IO.File.Exists(lsLink) Then
            Using loLink As New ShellLink(lsLink)
                lsPath = loLink.Target
                If String.IsNullOrEmpty(lsPath) = False Then
                    lsPath = System.IO.Path.GetDirectoryName(lsPath)
                    Me.txtINIWPMetaPath.ForeColor = Color.Red
                End If
            End Using
        End If
        Me.txtINIWPMetaPath.Text = lsPath

        ' Each ReadINILink call passes the relative path of a file and a path whose name gives the
        ' link file, empty when there is none. It also passes the two boxes to fill.
        ReadINILink(System.IO.Path.Combine("Batch", "IxteRioRenameCamera_Custome.txt"), System.IO.Path.Combine("SingleBatch", "IxteRioRenameCamera_Custome.txt"), Me.txtINIBatchPath, Me.txtINIBatchResultPath)
        ReadINILink(System.IO.Path.Combine("Search", "Search.txt"), "", Me.txtINISearchPath, Me.txtINISearchResultPath)
        ReadINILink(System.IO.Path.Combine("Rename", "Rename.txt"), "", Me.txtINIRenamePath, Me.txtINIRenameResultPath)
        ReadINILink(System.IO.Path.Combine("Replace", "ReplaceDefault.txt"), System.IO.Path.Combine("Replace", "ReplaceDefault.txt"), Me.txtINIReplacePath, Me.txtINIReplaceResultPath)

        ReadINILink(System.IO.Path.Combine("VCard", "vCard.txt"), "", Me.txtVCardPath, Me.txtVCardResultPath)

    End Sub
    ''' <summary>
    ''' Starting in the property folder, follows link files until it reaches a folder without one.
    ''' It puts that last folder in poResult and returns the path of the file expected there.
    ''' </summary>
    Private Function ReadINILink(ByVal psINI As String, ByVal psLink As String, ByVal poINI As TextBox, ByVal poResult As TextBox) As String
        Dim lsPath As String = AppFunctions.PropertyPath()
        Dim lsOrg As String
        Dim lbCopy As Boolean = False
        Dim lsName As String
        Dim lsDefault As String
        Dim lsFileIxteRio As String

        lsName = System.IO.Path.GetFileNameWithoutExtension(psINI)
        lsDefault = "]" + psINI
        ' For example, psLink SingleBatch\IxteRioRenameCamera_Custome.txt gives
        ' "]IxteRioRenameCamera_Custome.lnk", and an empty psLink gives "].lnk"; both are appended
        ' directly to the folder path.
        lsFileIxteRio = "]" + System.IO.Path.GetFileNameWithoutExtension(psLink) + ".lnk"

        Try
            poINI.SuspendLayout()
            poResult.SuspendLayout()

            poINI.ForeColor = Color.Black
            poINI.Text = lsPath
            ' Each pass either follows one link to a new folder and loops again, or leaves the
            ' loop. lbCopy lets only the first hop change poINI, so poINI shows the first
            ' redirected folder and poResult the last one.
            Do
                If System.IO.File.Exists(lsPath + lsFileIxteRio) Then
                    Using loLink As New ShellLink(lsPath + lsFileIxteRio)
                        If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(loLink.Target)) = True Then
                            lsDefault = "]" + System.IO.Path.GetFileName(loLink.Target)
                            lsPath = System.IO.Path.GetDirectoryName(loLink.Target)
                            If lbCopy = False Then
                                lbCopy = True
                                poINI.Text = lsPath
                                poINI.ForeColor = Color.Red
                            End If
                        Else
                            ' When a link's target folder no longer exists, the search ends in the
                            ' current folder and returns the path of the link itself.
                            lsOrg = lsPath + lsFileIxteRio
                            Exit Do
                        End If
                    End Using
                Else
                    ' Without a link, the returned path is the default file in the current folder,
                    ' whether that file exists or not.
                    If System.IO.File.Exists(lsPath + lsDefault) = False Then
                        lsOrg = lsPath + lsDefault
                        Exit Do
                    End If
                    lsOrg = lsPath + lsDefault
                    Exit Do
                End If
            Loop
            ' The layout suspension on both boxes is always released in the Finally, even if a
            ' path call throws.
            poResult.Text = lsPath
            Return lsOrg
        Finally
            poResult.ResumeLayout()
            poINI.ResumeLayout()
        End Try
    End Function
    ''' <summary>
    ''' Moves one settings file. Picking the property folder itself removes the redirection; picking
    ''' another folder puts the file there and points a link in the property folder at it.
    ''' </summary>
    Private Function SelectINIPath(ByVal psINI As String, ByVal psLink As String, ByVal poINI As TextBox, ByVal poResult As TextBox) As Boolean
        Using loDialog As New System.Windows.Forms.FolderBrowserDialog
            With loDialog
                Dim lsName As String = System.IO.Path.GetFileNameWithoutExtension(psINI)
                Dim lsExt As String = System.IO.Path.GetExtension(psINI)

                .SelectedPath = Me.txtINIWPMetaPath.Text
                .Description = String.Format(Me._Resources(41), psINI)
                .ShowNewFolderButton = True
                Select Case loDialog.ShowDialog(Me)
                    Case System.Windows.Forms.DialogResult.OK
                        Dim lsPath As String = AppFunctions.PropertyPath()
                        Dim llsFileDefault As String = System.IO.Path.Combine(lsPath, psINI)
                        ' The link lives in the property folder and is named after psLink; for
                        ' example, the batch button's psLink yields
                        ' IxteRioRenameCamera_Custome.lnk.
                        Dim lsFileIxteRioLNK As String = System.IO.Path.Combine(lsPath, System.IO.Path.GetFileNameWithoutExtension(psLink) + ".lnk")

                        ' Back in the property folder, if a link exists but no local copy does,
                        ' the file is copied back from the folder in use (poResult). After that
                        ' the link is deleted.
                        If lsPath = .SelectedPath Then
                            Me.txtINIWPMetaPath.ForeColor = Color.Black
                            If System.IO.File.Exists(lsFileIxteRioLNK) Then
                                If System.IO.File.Exists(llsFileDefault) = True Then

                                Else
                                    Try
                                        If System.IO.File.Exists(poResult.Text +
                                                                 System.IO.Path.DirectorySeparatorChar +
                                                                 psINI) = True Then
                                            System.IO.File.Copy(poResult.Text +
                                                                System.IO.Path.DirectorySeparatorChar +
                                                                psINI,
                                                                llsFileDefault)
                                        End If
                                    Catch ex As Exception
                                        ' A failed copy-back shows a timed popup and returns False
                                        ' before the link is deleted, so the redirection stays
                                        ' active.
                                        Message.ShowPopup(10, Me._Resources(42), Me._Resources(43), eIcon.Exclamation,
                                                          eButton.Ok, eButton.Ok, "")
                                        Return False
                                    End Try
                                End If
                                System.IO.File.Delete(lsFileIxteRioLNK)
                            End If
                        Else
                            Dim lsFileReal As String = System.IO.Path.Combine(.SelectedPath, psINI)
                            Dim lbOpen As Boolean = False

                            ' In another folder, an existing link file there leaves the target
                            ' untouched. Otherwise an existing file prompts: Yes overwrites it
                            ' with the local default, No keeps it, and Cancel returns False. A
                            ' missing file is copied from the local default.
                            If System.IO.File.Exists(System.IO.Path.Combine(.SelectedPath, System.IO.Path.GetFileNameWithoutExtension(psLink) + ".lnk")) Then
                                lbOpen = True
                            Else
                                If System.IO.File.Exists(lsFileReal) Then
                                    Select Case Message.Show(String.Format(Me._Resources(44), psINI, System.Environment.NewLine), "", eIcon.Question, eButton.YesNoCancel, eButton.Yes, "")
                                        Case eButton.Yes
                                            System.IO.File.Copy(llsFileDefault, lsFileReal, True)
                                        Case eButton.No
                                            lbOpen = True
                                        Case eButton.Cancel
                                            Return False
                                    End Select
                                Else
                                    System.IO.File.Copy(llsFileDefault, lsFileReal)
                                End If
                            End If

                            ' An existing link is reopened and updated, otherwise a new one is
                            ' created. Either way it is saved under the property folder's link
                            ' name and targets the file in the chosen folder.
                            Using loLink As ShellLink = If(System.IO.File.Exists(lsFileIxteRioLNK),
                                                           New ShellLink(lsFileIxteRioLNK),
                                                           New ShellLink())
                                loLink.Target = lsFileReal
                                loLink.Description = String.Format(Me._Resources(45), psINI)
                                loLink.WorkingDirectory = .SelectedPath
                                loLink.Save(lsFileIxteRioLNK)
                            End Using

                            poINI.ForeColor = Color.Red
                            ' poResult shows the folder of the property file, not the folder that
                            ' was chosen.
                            poResult.Text = System.IO.Path.GetDirectoryName(AppFunctions.PropertyFile().FileName)
                        End If

                        poINI.Text = .SelectedPath
                End Select
            End With
        End Using
        ' Every path that does not return early sets _NewStart, a dismissed folder dialog
        ' included, so SaveChanges will offer a restart.
        Me._NewStart = True
        Return True
    End Function
    ''' <summary>
    ''' Applies the SelectINIPath scheme to the property file Test.wpm itself, with IxteRio.lnk in
    ''' the property folder. The file is written with SaveAs instead of being copied.
    ''' </summary>
    Private Sub btnINIWPMetaPath_Click(sender As Object, e As EventArgs) Handles btnINIWPMetaPath.Click
        Using lo As New System.Windows.Forms.FolderBrowserDialog
            Dim lsFile As String
            Dim lsLink As String
            Dim lsPath As String

            With lo
                .SelectedPath = Me.txtINIWPMetaPath.Text
                .Description = String.Format(Me._Resources(41), "")
                .ShowNewFolderButton = True
                Select Case lo.ShowDialog(Me)
                    Case System.Windows.Forms.DialogResult.OK
                        lsPath = AppFunctions.PropertyPath()
                        lsFile = System.IO.Path.Combine(lsPath, "Test.wpm")
                        lsLink = System.IO.Path.Combine(lsPath, "IxteRio.lnk")
                        If lsPath = .SelectedPath Then
                            Me.txtINIWPMetaPath.ForeColor = System.Drawing.SystemColors.WindowText
                            ' Going back to the property folder saves the current property file
                            ' there if it is missing, then deletes the link. A failed save shows a
                            ' message and returns with the link kept.
                            If System.IO.File.Exists(lsLink) Then
                                If System.IO.File.Exists(lsFile) = True Then
                                Else
                                    Try
                                        AppFunctions.PropertyFile().SaveAs(lsFile)
                                    Catch ex As Exception
                                        Message.Show(Me, Me._Resources(42), Me._Resources(43), eIcon.Exclamation,
                                                     eButton.Ok, eButton.None, "")
                                        Return
                                    End Try
                                End If
                                System.IO.File.Delete(lsLink)
                            End If
                        Else
                            Dim lsFileReal As String = System.IO.Path.Combine(.SelectedPath, "Test.wpm")
                            Dim lbOpen As Boolean = False

                            ' An existing Test.wpm in the chosen folder is kept and later loaded
                            ' through INIReLoad; otherwise the current properties are saved into
                            ' that folder.
                            If System.IO.File.Exists(System.IO.Path.Combine(.SelectedPath, "Test.wpm")) Then
                                lbOpen = True
                            Else
                                If System.IO.File.Exists(lsFileReal) Then
                                    Select Case Message.Show(Me, String.Format(Me._Resources(44), "", System.Environment.NewLine), "", eIcon.Question,
                                                             eButton.YesNoCancel, eButton.None, "")
                                        Case eButton.Yes
                                            AppFunctions.PropertyFile().SaveAs(lsFileReal)
                                        Case eButton.No
                                            lbOpen = True
                                        Case eButton.Cancel
                                            Return
                                    End Select
                                Else
                                    AppFunctions.PropertyFile().SaveAs(lsFileReal)
                                End If
                            End If

                            Using loLink As ShellLink = If(System.IO.File.Exists(lsLink),
                                                           New ShellLink(lsLink),
                                                           New ShellLink())
                                loLink.Target = lsFileReal
                                loLink.Description = String.Format(Me._Resources(45), String.Format(Me._Resources(84), ""))
                                loLink.WorkingDirectory = .SelectedPath
                                loLink.Save(lsLink)
                            End Using

                            ' The reload runs only when an existing file was kept. The result box
                            ' then reads the folder of the property file now in use.
                            If lbOpen Then AppFunctions.INIReLoad()
                            Me.txtINIWPMetaPath.ForeColor = System.Drawing.Color.Red
                            Me.txtINIWPMetaResultPath.Text = System.IO.Path.GetDirectoryName(AppFunctions.PropertyFile().FileName)
                        End If

                        ' Unlike SelectINIPath, this handler never sets _NewStart.
                        Me.txtINIWPMetaPath.Text = .SelectedPath
                End Select
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Each path button passes the relative path of its file and its link name source to
    ''' SelectINIPath; the returned Boolean is not used.
    ''' </summary>
    Private Sub btnINIReplacePath_Click(sender As Object, e As EventArgs) Handles btnINIReplacePath.Click
        SelectINIPath(System.IO.Path.Combine("Replace", "Replace.txt"),
            "",
            Me.txtINIReplacePath, Me.txtINIReplaceResultPath)
    End Sub

    Private Sub btnINIBatchPath_Click(sender As Object, e As EventArgs) Handles btnINIBatchPath.Click
        SelectINIPath(System.IO.Path.Combine("Batch", "IxteRioRenameCamera.txt"), System.IO.Path.Combine("SingleBatch", "IxteRioRenameCamera_Custome.txt"),
            Me.txtINIBatchPath, Me.txtINIBatchResultPath)
    End Sub

    Private Sub btnINISearchPath_Click(sender As Object, e As EventArgs) Handles btnINISearchPath.Click
        SelectINIPath(System.IO.Path.Combine("Search", "Search.txt"), "",
            Me.txtINISearchPath, Me.txtINISearchResultPath)
    End Sub

    Private Sub btnINIRenamePath_Click(sender As Object, e As EventArgs) Handles btnINIRenamePath.Click
        SelectINIPath(System.IO.Path.Combine("Rename", "Rename.txt"), "",
            Me.txtINIRenamePath, Me.txtINIRenameResultPath)
    End Sub

    Private Sub btnVCardPath_Click(sender As Object, e As EventArgs) Handles btnVCardPath.Click
        SelectINIPath(System.IO.Path.Combine("VCard", "vCard.txt"), "",
            Me.txtVCardPath, Me.txtVCardResultPath)
    End Sub

    ''' <summary>
    ''' The IPTC data is saved before the modal editor receives _oIPTCReplace, and InitIPTCData runs
    ''' only after the editor has been closed and disposed.
    ''' </summary>
    Private Sub cmdIPTCReplaceDialog_Click(sender As Object, e As EventArgs) Handles cmdIPTCReplaceDialog.Click
        Call Me.SaveIPTCData()
        ' The With New block shows the editor modally and disposes it without keeping a variable.
        With New frmReplaceEdit(Me._oIPTCReplace, Me._oIPTCReplace.Item("", True).KeyExt("IPTCField", ""))
            .ShowDialog()
            .Dispose()
        End With
        Call Me.InitIPTCData()
    End Sub

End Class
