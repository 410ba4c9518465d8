Imports System.IO
Imports System.Management
Imports System.Security.AccessControl
Imports System.Text
Imports System.Runtime.InteropServices
Imports RenraRia.Initialization

Partial Public Class DirView
    Inherits UserControl
    Implements Initable, RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Passed to ShellErase as its second argument when a folder is deleted from the menu.
    ''' </summary>
    Private _RecycleFiles As Boolean

    ''' <summary>
    ''' One handler serves the context menu, the file menu's dropdown and the sub-context dropdown,
    ''' and it dispatches on the clicked item's Name. It acts on the node held in _Node rather than
    ''' on the sender. Only Delete and Create fall back to, or override with, the tree's selected
    ''' node. Item names that match no case do nothing.
    ''' </summary>
    Private Sub Menu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles _MenuContext.ItemClicked, _MenuFile.DropDownItemClicked,
                                                                                                     _MenuSubContext.DropDownItemClicked
        _MenuContext.Close()
        ' A SpezialNode whose Tag holds a DriveNotFoundException or DirectoryNotFoundException
        ' stands for a location that is not there. Its tooltip text is shown and no command runs
        ' on it.
        Dim special As SpezialNode = TryCast(_Node, SpezialNode)

        If special IsNot Nothing Then
            Dim nodeError As Exception = TryCast(_Node.Tag, Exception)

            If nodeError IsNot Nothing AndAlso (TypeOf nodeError Is DriveNotFoundException OrElse TypeOf nodeError Is DirectoryNotFoundException) Then
                RenraRia.MessageBox.Message.Show(Me, _Node.ToolTipText, "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Return
            End If
        End If

        ' Closing the file menu's dropdown is best effort. A NullReferenceException here is
        ' swallowed so that the chosen command still runs.
        Try
            _MenuFile?.DropDown.Close()
        Catch ex As NullReferenceException
        End Try

        Select Case e.ClickedItem.Name
            Case "EjectFloppy"
                Dim ejectNode As BaseNode = TryCast(_Node, BaseNode)

                ' Ejecting is allowed only for a BaseNode that carries the AllowEject flag; any
                ' other node ignores the item.
                If ejectNode IsNot Nothing AndAlso (ejectNode.WorkFlags And DirFlags.AllowEject) <> 0 Then
                    Dim computerNode As TreeNode = _NodeComputer

                    ' Only a successful eject shows the message and moves the selection to the
                    ' computer node, away from the node of the ejected drive. A failed eject shows
                    ' nothing.
                    If RenraRia.Hardware.DriveController.Eject(_Node.Name) Then
                        RenraRia.MessageBox.Message.Show(Me, _Resources(26), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")

                        computerNode.TreeView.SelectedNode = computerNode
                        computerNode.EnsureVisible()
                    End If
                End If
            Case "Refresh"
                ' The path is taken before RefreshNodes so the check below can tell whether
                ' rebuilding the tree moved the selection.
                Dim oldPath As String = Path()

                RefreshNodes(_TreeView)

                ' Nothing more is needed when a node is still selected and the path is unchanged.
                ' Otherwise the tree is re-navigated to _Path.
                If TreeView.SelectedNode IsNot Nothing AndAlso oldPath.Equals(Path()) Then Exit Sub

                SelectPath(_Path, False)
            Case "Console"
                ' Explorer opens without a target for the names "Computer", "Network" and
                ' "Network_Neighbour". It opens at the quoted node name for a LibraryNode, a
                ' SpezialNode or a three-character name such as "C:\". Any other BaseNode does
                ' nothing, and any node that is not a BaseNode opens at its name.
                Dim consoleNode As BaseNode = TryCast(_Node, BaseNode)

                If consoleNode IsNot Nothing Then
                    Select Case _Node.Name
                        Case "Computer"
                            Shell("explorer.exe", AppWinStyle.NormalFocus)
                        Case "Network"
                            Shell("explorer.exe", AppWinStyle.NormalFocus)
                        Case "Network_Neighbour"
                            Shell("explorer.exe", AppWinStyle.NormalFocus)
                        Case Else
                            Select Case True
                                Case TypeOf _Node Is LibraryNode
                                    Shell("explorer.exe" & " " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                                Case TypeOf _Node Is SpezialNode
                                    Shell("explorer.exe" & " " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                                Case _Node.Name.Length = 3
                                    Shell("explorer.exe" & " " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                            End Select
                    End Select
                Else
                    Shell("explorer.exe" & " " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                End If
            Case "Commandline"
                ' Follows the same node rules as Console. cmd's /k switch keeps the window open
                ' after the cd, and /d lets cd also change the drive, so "D:\Data" works from any
                ' starting drive.
                Dim commandNode As BaseNode = TryCast(_Node, BaseNode)

                If commandNode IsNot Nothing Then
                    Select Case _Node.Name
                        Case "Computer"
                            Shell("cmd.exe", AppWinStyle.NormalFocus)
                        Case "Network"
                            Shell("cmd.exe", AppWinStyle.NormalFocus)
                        Case "Network_Neighbour"
                            Shell("cmd.exe", AppWinStyle.NormalFocus)
                        Case Else
                            Select Case True
                                Case TypeOf _Node Is LibraryNode
                                    Shell("cmd.exe" & " /k cd /d " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                                Case TypeOf _Node Is SpezialNode
                                    Shell("cmd.exe" & " /k cd /d " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                                Case _Node.Name.Length = 3
                                    Shell("cmd.exe" & " /k cd /d " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                            End Select
                    End Select
                Else
                    Shell("cmd.exe" & " /k cd /d " & Chr(34) & _Node.Name & Chr(34), AppWinStyle.NormalFocus)
                End If
            Case "securityInfo"
                ' Builds a plain-text security report for the folder named by the node: owner,
                ' group, the caller's rights, all rights and each access rule. The report is shown
                ' in an info dialog.
                Dim info As New StringBuilder(1024)

                Try
                    Dim dirInfo As DirectoryInfo = New DirectoryInfo(_Node.Name)
                    Dim dirSecurity As DirectorySecurity = dirInfo.GetAccessControl
                    Dim owner As Object = Nothing

                    ' The owner is first resolved as an account name. If it cannot be mapped, the
                    ' raw SID is used instead. If both fail, owner stays Nothing and the group
                    ' section is skipped.
                    Try
                        ' Owner identifizieren
                        owner = CType(dirSecurity.GetOwner(GetType(System.Security.Principal.NTAccount)), System.Security.Principal.NTAccount)

                        If owner IsNot Nothing Then info.AppendLine(_Resources(27) & " " & CType(owner, System.Security.Principal.NTAccount).Value)
                    Catch ex As System.Security.Principal.IdentityNotMappedException
                        Try
                            owner = CType(dirSecurity.GetOwner(GetType(System.Security.Principal.SecurityIdentifier)), System.Security.Principal.SecurityIdentifier)

                            If owner IsNot Nothing Then info.AppendLine(_Resources(27) & " " & CType(owner, System.Security.Principal.SecurityIdentifier).Value)
                        Catch innerEx As System.Security.Principal.IdentityNotMappedException
                        End Try
                    End Try

                    ' Gruppe identifizieren
                    If owner IsNot Nothing Then
                        Dim ownerGroup As System.Security.Principal.IdentityReference

                        Try
                            ' The group is asked for in the same identity type that resolved the
                            ' owner, either account or SID.
                            ownerGroup = dirSecurity.GetGroup(owner.GetType())

                            If ownerGroup IsNot Nothing Then info.AppendLine(_Resources(29) & " " & ownerGroup.Value)
                        Catch ex As System.Security.Principal.IdentityNotMappedException
                            info.AppendLine("[" & _Resources(28) & "]")
                            info.AppendLine(vbTab & _Resources(29) & " " & ex.Message)
                            info.AppendLine("")
                        End Try
                    End If

                    ' Both arrays start empty. AccessRights receives them, and only its True
                    ' result lets the rights section be written.
                    Dim allRights As FileSystemRights() = New FileSystemRights(-1) {}
                    Dim ownRights As FileSystemRights() = New FileSystemRights(-1) {}

                    If RenraRia.Security.Permissions.AccessRights(_Node.Name, allRights, ownRights) Then

                        ' Nothing compared with an Integer is 0, so this and the check below test
                        ' for a non-empty array.
                        If ownRights.Length > Nothing Then
                            info.AppendLine(_Resources(30) & ":")
                            info.AppendLine(vbTab & RenraRia.Security.Permissions.Join(" ", ownRights))
                        End If

                        If allRights.Length > Nothing Then
                            info.AppendLine(_Resources(31) & ":")
                            info.AppendLine(vbTab & RenraRia.Security.Permissions.Join(" ", allRights))
                        End If

                    End If

                    info.AppendLine()

                    ' Any exception from reading the rules, or from the loop, is written into the
                    ' report as an error block. The dialog still opens with what was gathered so
                    ' far.
                    Try
                        ' Vermeide Bug:      Nicht aufgelöste SIDs
                        Dim sidRules As AuthorizationRuleCollection = dirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                        Dim accountRules As AuthorizationRuleCollection = dirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))

                        info.AppendLine(_Resources(32) & ":")

                        Dim sidRule As FileSystemAccessRule

                        ' The SID list and the account list are read with the same flags and
                        ' paired by index. A rule whose SID did not resolve has the same text in
                        ' both lists and is printed once. Otherwise the account name is followed
                        ' by the quoted SID.
                        For index As Integer = 0 To accountRules.Count - 1
                            sidRule = CType(sidRules(index), FileSystemAccessRule)

                            Dim accountRule As FileSystemAccessRule = CType(accountRules(index), FileSystemAccessRule)

                            If accountRule.IdentityReference.Value.Equals(sidRule.IdentityReference.Value) Then
                                info.AppendLine(vbTab & accountRule.IdentityReference.Value)
                            Else
                                info.AppendLine(vbTab & accountRule.IdentityReference.Value & " " & Chr(34) & sidRule.IdentityReference.Value _
                                                    & Chr(34))
                            End If

                            info.AppendLine(vbTab & _Resources(33) & ": " & CStr(IIf(sidRule.IsInherited, _Resources(34), _Resources(35))))
                            ' Enum flag names from ToString are swapped for localized words by
                            ' plain text replacement, so "ContainerInherit, ObjectInherit" becomes
                            ' the two localized words separated by ", ".
                            info.AppendLine(vbTab & _Resources(36) & ": " & sidRule.InheritanceFlags.ToString().Replace _
                                                ("ContainerInherit", _Resources(37)).Replace("ObjectInherit", _Resources(38)).Replace("None", _Resources(39)))
                            info.AppendLine(vbTab & sidRule.PropagationFlags.ToString().Replace("InheritOnly", _Resources(40)).Replace("NoPropagateInherit", _Resources(41)).Replace("None",
                                                                                         _Resources(42)))
                            info.AppendLine(vbTab & sidRule.AccessControlType.ToString().Replace("Allow", _Resources(31) & ":").Replace _
                                                ("Deny", _Resources(30) & ":"))
                            info.AppendLine(vbTab & sidRule.FileSystemRights.ToString())
                        Next
                    Catch ex As Exception
                        info.AppendLine("[" & _Resources(28) & "]")
                        info.AppendLine(ex.Message)
                        info.AppendLine("")
                    End Try
                    ' A fixed 400x600 dialog is used, with wrapping off and both scrollbars on, so
                    ' long rule lines scroll instead of breaking. The caret is placed at the
                    ' start, and the dialog is shown modally over this control.
                    Dim infoForm As New frmInfo With {.Size = New Drawing.Size(400, 600)}

                    infoForm.Info.ScrollBars = ScrollBars.Both
                    infoForm.Info.WordWrap = False
                    infoForm.Info.Text = info.ToString
                    infoForm.Info.Select(0, 0)
                    infoForm.ClipBoard.Show()
                    infoForm.ShowDialog(Me)
                Catch ex As UnauthorizedAccessException
                    ' Failing to read the folder or its ACL, for example when access is denied,
                    ' shows the error. The caption comes from resource 12 with apostrophes
                    ' removed.
                    RenraRia.MessageBox.Message.Show(Me, ex.Message, _Resources(12).Replace("'", ""), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(Me, ex.Message, _Resources(12).Replace("'", ""), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                End Try
            Case "ReadFromWebserver"
                ' The webserver read runs on its own thread so the menu handler returns at once.
                Dim reader As New Threading.Thread(AddressOf ReadNodesFromWebserver)

                reader.Priority = Threading.ThreadPriority.AboveNormal
                reader.Start()
            Case "Property"
                Dim propertyNode As BaseNode = TryCast(_Node, BaseNode)

                ' Properties follow the same kind of node rules. "Computer" and "Network" open the
                ' dialog with an empty path, and "Network_Neighbour" does nothing. A drive-length
                ' name, a DriveNode or a LibraryNode opens the dialog for its name. An
                ' ExtensionNode uses its own dialog and shows an empty notice if that returns
                ' False. Otherwise the dialog opens only when the name is an existing folder.
                If propertyNode IsNot Nothing Then
                    Select Case _Node.Name
                        Case "Computer"
                            RenraRia.File.FilePropertyDialog.PropertyDialog("")
                        Case "Network"
                            RenraRia.File.FilePropertyDialog.PropertyDialog("")
                        Case "Network_Neighbour"
                        Case Else
                            Select Case True
                                Case _Node.Name.Length = 3, TypeOf _Node Is DriveNode, TypeOf _Node Is LibraryNode
                                    RenraRia.File.FilePropertyDialog.PropertyDialog(_Node.Name)
                                Case TypeOf _Node Is ExtensionNode
                                    If Not CType(_Node, ExtensionNode).PropertyDlg Then RenraRia.MessageBox.Message.Show("", "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                Case Directory.Exists(_Node.Name)
                                    RenraRia.File.FilePropertyDialog.PropertyDialog(_Node.Name)
                            End Select
                    End Select
                Else
                    RenraRia.File.FilePropertyDialog.PropertyDialog(_Node.Name)
                End If
            Case "Rename"             ' Information dem TreeView mitteilen 
                ' BeginEdit throws unless LabelEdit is on. DoEvents lets the closing menu finish
                ' its pending messages before the edit box appears.
                _TreeView.LabelEdit = True
                Application.DoEvents()
                _Node.BeginEdit()
            Case "Delete"
                ' ItemClicked passes the strip as sender, while DropDownItemClicked passes the
                ' owning menu item. For a click in a named dropdown, the selected node replaces
                ' _Node; from the context menu, _Node is kept.
                If _Node Is Nothing Then _Node = _TreeView.SelectedNode

                If TryCast(sender, ToolStripMenuItem) IsNot Nothing AndAlso Not String.IsNullOrEmpty(CType(sender, ToolStripMenuItem).GetCurrentParent.Name) Then
                    _Node = _TreeView.SelectedNode
                End If

                If _Node Is Nothing Then Return
                ' Only existing folders are deleted; a virtual or missing location ends the
                ' command.
                If Not Directory.Exists(_Node.Name) Then Exit Sub

                ' The parent is taken first, because Remove detaches the node and the parent is
                ' needed afterwards to re-select a path.
                Dim parentNode As TreeNode = _Node.Parent

                Try
                    Try
                        ' A False result from ShellErase and an exception from it both show the
                        ' same error text. The outer catch stops the command if showing that
                        ' message itself fails.
                        If Not RenraRia.API.API.ShellErase(_Node.Name, _RecycleFiles, True, _TreeView.FindForm.Handle) Then RenraRia.MessageBox.Message.Show(Me, _Resources(43), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(Me, _Resources(43) & " " & ex.Message, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End Try
                Catch outerEx As Exception
                    Return
                End Try

                ' The node is removed and its parent selected only when the folder is really gone.
                ' If the erase did not happen, the tree stays as it was.
                If Not My.Computer.FileSystem.DirectoryExists(_Node.Name) Then
                    _Node.Remove()
                    SelectPath(parentNode.Name, False)
                End If

                ' _Node is pointed at the new selection so that the next command acts on a node
                ' still in the tree.
                If _TreeView.SelectedNode IsNot Nothing Then _Node = _TreeView.SelectedNode
            Case "Create"
                ' The node is resolved the same way as in Delete, and the new folder can only go
                ' under an existing folder.
                If _Node Is Nothing Then _Node = _TreeView.SelectedNode

                If TryCast(sender, ToolStripMenuItem) IsNot Nothing AndAlso Not String.IsNullOrEmpty(CType(sender, ToolStripMenuItem).GetCurrentParent.Name) Then
                    _Node = _TreeView.SelectedNode
                End If

                If _Node Is Nothing Then Return
                If Not Directory.Exists(_Node.Name) Then Exit Sub

                _TreeView.Select()

                Dim folderName As String = _Resources(44)
                Dim newPath As String = IO.Path.Combine(_Node.Name, folderName)
                Dim counter As Integer = 2

                ' Counting starts at 2 and skips names already on disk. If the base name and "(2)"
                ' both exist, the result is the base name followed by " (3)".
                While Directory.Exists(newPath)
                    newPath = IO.Path.Combine(_Node.Name, folderName & " (" & counter & ")")
                    counter += 1
                End While

                Try
                    My.Computer.FileSystem.CreateDirectory(newPath)
                    _TreeView.SuspendLayout()
                    ' The new folder is added as a child node before SelectPath runs, so the path
                    ' can be found in the tree. Edit mode then starts on the selection so the user
                    ' can rename it at once. Any failure in this block is ignored.
                    _Node.Nodes.Add(ThreadSaveSharedAddNode(newPath, "", "", Nothing, DirFlags.[Nothing]))

                    SelectPath(newPath, False)

                    _TreeView.ResumeLayout()
                    _TreeView.LabelEdit = True
                    _TreeView.SelectedNode.BeginEdit()
                Catch ex As Exception
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Sets the control's wait-cursor flag, then sends message &amp;H20 to its own handle with the
    ''' handle as wParam and 1 as lParam.
    ''' </summary>
    Private Sub SetWaitCursor(ByVal value As Boolean)
        MyBase.UseWaitCursor = value
        SendMessage(Me.Handle, &H20, Me.Handle.ToInt32, 1)
    End Sub
End Class
