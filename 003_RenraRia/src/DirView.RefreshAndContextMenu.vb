Imports System.Runtime.InteropServices.WindowsRuntime
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.IO
Imports System.ComponentModel
Imports RenraRia.Localization
Imports IxteRio.GlobalData
Imports RenraRia.Conversions
Imports RenraRia.File
Imports System.Drawing.Imaging
Imports System.DirectoryServices

Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Commands"

#End Region



    ''' <summary>
    ''' Freezes the visible picture during a refresh: the control is drawn into a bitmap, a panel
    ''' showing that snapshot is laid over the tree, the nodes are rebuilt and the selection
    ''' restored, and the Finally block takes the overlay away even if the refresh throws.
    ''' </summary>
    Public Sub RefreshView()
        ' aktuelle Ansicht als Bitmap speichern
        Using bmpTree As New Bitmap(Width, Height, PixelFormat.Format24bppRgb)
            ' DrawToBitmap renders the control as it looks now, child controls included, so the
            ' snapshot matches what the user sees.
            DrawToBitmap(bmpTree, New Rectangle(0, 0, Width, Height))
            ' neues Panel mit diesem Hintergrund erzeugen
            Using pnl As New Panel()
                pnl.Width = bmpTree.Width
                pnl.Height = bmpTree.Height
                pnl.BorderStyle = BorderStyle.None
                pnl.BackgroundImage = bmpTree
                ' Integer division centres the snapshot over the client area; with Height 300 and
                ' ClientSize.Height 296, Top is -2, so the border area is shifted out of view.
                pnl.Top = (ClientSize.Height - Height) \ 2
                pnl.Left = (ClientSize.Width - Width) \ 2
                Controls.Add(pnl)
                ' BringToFront puts the snapshot above the TreeView, hiding the flicker while
                ' nodes are removed and added.
                pnl.BringToFront()

                Dim xy As TreeNode
                Try
                    ' The selection is read before RefreshNodes because that call may remove
                    ' nodes; SelectPath then looks the node up again by its Name, falling back to
                    ' the first root node when nothing was selected.
                    xy = _TreeView.SelectedNode
                    RefreshNodes(_TreeView)
                    If xy Is Nothing Then
                        SelectPath(_TreeView.Nodes(0).Name, False)
                    Else
                        SelectPath(xy.Name, False)
                    End If
                    RaiseChangeFolder()
                Finally
                    Controls.Remove(pnl)
                    ' Clearing BackgroundImage detaches the snapshot before the Using blocks
                    ' dispose the panel and then the bitmap.
                    pnl.BackgroundImage = Nothing
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Divides by 1024 up to four times and moves the unit label along. For example, 1572864 gives
    ''' 1536 kB, then 1.5 MB, returned as "1.50MB" with no space. Anything of 1024 TB or more stays
    ''' in TB, and values below 1024, negatives included, stay in B.
    ''' </summary>
    Private Function FormatBytes(Size As Long) As String
        Dim Result As String = ""
        Dim rValue As Double
        rValue = Size

        Result = "B"
        If rValue >= 1024 Then
            rValue /= 1024
            Result = "kB"
        End If
        If rValue >= 1024 Then
            rValue /= 1024
            Result = "MB"
        End If
        If rValue >= 1024 Then
            rValue /= 1024
            Result = "GB"
        End If
        If rValue >= 1024 Then
            rValue /= 1024
            Result = "TB"
        End If
        ' Two decimals are kept, a leading zero is shown for values below 1, and negatives are not
        ' put in parentheses.
        Return FormatNumber(rValue, 2, TriState.True, TriState.False) & Result
    End Function


    ''' <summary>
    ''' Walks every visible node from the first root. Existing directory nodes are rescanned, and
    ''' nodes that are not directories are handled by identity or type: drives under Computer,
    ''' libraries, server hosts, fixed containers, and stale entries that are removed. Layout and
    ''' painting are suspended until the walk ends.
    ''' </summary>
    Private Sub RefreshNodes(tv As System.Windows.Forms.TreeView)
        Dim xy As TreeNode
        Dim NextNode As TreeNode
        Dim tmp As TreeNode
        Dim di As DriveInfo
        Dim tmpNode As TreeNode
        Dim ex As Exception

        xy = tv.Nodes(0)
        tv.SuspendLayout()
        tv.BeginUpdate()

        Try
            Do
                ' The next node is taken before xy is changed, because removing xy or clearing its
                ' children would otherwise lose the place in the walk.
                NextNode = xy.NextVisibleNode
                If NextNode Is xy Then
                    ' Leaving here still runs the Finally block, so EndUpdate and ResumeLayout are
                    ' never skipped.
                    Exit Sub
                End If
                ' Only special containers, drives and stale entries reach this branch, since their
                ' Name is not an existing directory path.
                If Not Directory.Exists(xy.Name) Then
                    ' Laufwerke prüfen
                    Select Case True
                        ' Select Case True tests the cases in order, and the first one that holds
                        ' wins.
                        Case xy Is _NodeComputer
                            ' Computer
                            For Each di In DriveInfo.GetDrives()
                                ' Ready drives not yet keyed under Computer are added, labelled
                                ' with the first two characters of the drive name, the volume
                                ' label and the used space (TotalSize minus TotalFreeSpace). A
                                ' drive that is not ready has its node removed.
                                If di.IsReady Then
                                    ' Laufwerke hinzufügen
                                    If Not xy.Nodes.ContainsKey(di.Name) Then
                                        ' fehlende Laufwerke suchen und neue hinzufügen
                                        tmp = ThreadSaveSharedAddNode(di.Name, Strings.Left(di.Name.ToString(), 2) & ") " & di.VolumeLabel & " [" & FormatBytes(di.TotalSize - di.TotalFreeSpace), NODEINFO_DRIVE, Nothing, DirFlags.[Nothing])
                                        _NodeComputer.Nodes.Add(tmp)
                                        tmp.ContextMenuStrip = _MenuContext
                                        ' The new drive node is scanned right away, so it shows
                                        ' its folders without another refresh.
                                        SeekFolderDirsInternal(tmp, True, True)
                                    End If
                                Else
                                    ' falscher Eintrag, "gemountetes" Laufwerk nicht mehr da
                                    tmp = xy.Nodes(di.Name)
                                    ' The string indexer of TreeNodeCollection returns Nothing for
                                    ' an unknown key, so a drive that never had a node is skipped.
                                    If tmp IsNot Nothing Then
                                        tmp.Remove()
                                    End If
                                End If
                            Next
                        Case xy Is _NodeLibrary
                            ' Bibliotheksnode, vielleicht ist ein neuer Unterknoten hinzugekommen durch Installation von Zusatztools (MSOffice)
                            If xy.IsExpanded Then
                                ' Libraries are refilled only when the node is open, and Expand
                                ' keeps it open after refilling.
                                FillLibraries()
                                xy.Expand()
                            End If
                        Case TypeOf xy Is ServerNode
                            ' Host wurde schon mal angeklickt, aktualisieren
                            For Each tmpNode In xy.Nodes
                                Try
                                    If Not tmpNode.IsExpanded Then
                                        xy.Nodes.Clear()
                                    End If
                                Catch ex
                                    ' Errors are written to the log instead of being thrown, so
                                    ' one unreachable host does not stop the refresh of the rest
                                    ' of the tree.
                                    ProtokollAppendText(LocDebug() & ex.Message)
                                End Try
                                Try
                                    SeekFolderDirsInternal(xy, False, True)
                                Catch ex
                                    ProtokollAppendText(LocDebug() & ex.Message)
                                End Try
                            Next
                        ' The network, favorites and Windows Live containers are left as they are.
                        Case xy Is _NodeNetWork
                            ' NetWork, was gibts denn, oder passt nicht was nicht passen sollte?
                        Case TypeOf xy Is FavoritesNode
                            ' Favoritencontainer, was gibts denn, oder passt nicht was nicht passen sollte?
                        Case TypeOf xy Is WindowsLiveNode
                            ' Livecontainer, was gibts denn, oder passt nicht was nicht passen sollte?
                        Case Else
                            ' ungültiger Node, verschwindet vom Screen (die oberste Ebene bleibt, s. u.)
                            If xy IsNot tv.Nodes(0) Then xy.Remove()
                    End Select
                Else
                    ' The first root is never cleared or rescanned.
                    If xy IsNot tv.Nodes(0) Then
                        ' Ebene ist immer dapararchivordner, darf nicht gelöscht werden, sonst stürzt das Programm ab
                        If Not xy.IsExpanded Then
                            ' eingeklappten Node entfernen
                            xy.Nodes.Clear()
                        End If
                        ' Collapsed nodes lose their children before the rescan, so their content
                        ' is read fresh from disk, while expanded nodes keep their children and
                        ' open state.
                        SeekFolderDirsInternal(xy, False, True)
                    End If
                End If
                ' The walk ends when the node captured before the changes has no visible
                ' successor.
                xy = NextNode
            Loop Until xy Is Nothing
        Finally
            ' Runs on normal exit, on Exit Sub and on exceptions, keeping BeginUpdate and
            ' EndUpdate paired.
            tv.EndUpdate()
            tv.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' The first registered drop handler whose DropType is present forces Copy whatever keys are
    ''' held. Otherwise, when _bOK_DragDrop is set, the effect follows the key state, and when it is
    ''' not, the drop is refused.
    ''' </summary>
    Private Sub TreeView_DragOver(ByVal e As DragEventArgs)
        Dim ddi As RenraRia.DragAndDrop.DragAndDropInterface

        For Each ddi In _DropHandler
            If e.Data.GetDataPresent(ddi.DropType) Then
                e.Effect = DragDropEffects.Copy
                Exit Sub
            End If
        Next
        If _bOK_DragDrop Then
            ' Ok, wir akzeptieren den Drop je nach gedrückter Taste
            Select Case True
                ' KeyState bits are 4 for Shift, 8 for Ctrl and 32 for Alt, tested in that order
                ' of precedence. Shift+Ctrl (12) gives Move, and Alt+Ctrl (40) takes the Alt case.
                Case (e.KeyState And 4) = 4     ' SHIFT gedrückt
                    ' verschieben
                    e.Effect = DragDropEffects.Move
                Case (e.KeyState And 32) = 32
                    ' Alt gedrückt ==> kopieren oder Verknüpfung
                    If (e.AllowedEffect And DragDropEffects.Link) > DragDropEffects.None Then
                        ' Verknüpfung ist erlaubt, Verknüpfung erzeugen
                        e.Effect = DragDropEffects.Link
                    Else
                        ' Alt falls back to Copy when the drag source does not allow Link.
                        e.Effect = DragDropEffects.Copy
                    End If
                Case (e.KeyState And 8) = 8      ' Strg Taste gedrückt, kopieren
                    e.Effect = DragDropEffects.Copy
                ' This case catches every state with neither Shift, Alt nor Ctrl, so some effect
                ' is always set.
                Case (e.KeyState And 4) = 0 And (e.KeyState And 32) = 0
                    ' keine Taste gedrückt, Standard (kopieren)
                    e.Effect = DragDropEffects.Copy
            End Select
        Else
            ' nicht autorisierter Prozess, Drop nur für Auto Drag and Drop in wXMD
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Builds the folder, server and network context menus with texts from _Resources. The folder
    ''' menu's order matters: MenuContext_Opening hides indexes 0 to 2, stops at the first unnamed
    ''' item, and hides the separator that follows the create submenu.
    ''' </summary>
    Private Sub InitMenuContext()
        _MenuContext = New ContextMenuStrip()
        With _MenuContext.Items
            .Add(New ToolStripMenuItem() With {.Text = _Resources(4), .Name = "MenuFavoritesAdd"})
            .Add(New ToolStripMenuItem() With {.Text = _Resources(5), .Name = "MenuFavoritesOrganize"})
            .Add(New ToolStripSeparator() With {.Name = "Favorites"})   ' bei Erstellung die gleichen property wie MenuFavoritesOrganize angeben
            ' The small explorer.exe icon is shared by Pin and Unpin; each item gets its own
            ' bitmap from ToBitmap, so the icon can be disposed afterwards.
            Dim Icon As System.Drawing.Icon = FileIcon.GetDefaultIcon(Environ("systemroot") & "\explorer.exe", ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_SMALLICON, "", 0, Nothing, "", -1)
            If Not Icon Is Nothing Then
                .Add(New ToolStripMenuItem() With {.Text = _Resources(6), .Name = "MenuFavoritesPin", .Image = Icon.ToBitmap()})
                .Add(New ToolStripMenuItem() With {.Text = _Resources(7), .Name = "MenuFavoritesUnPin", .Image = Icon.ToBitmap()})
                Icon.Dispose()
            Else
                .Add(New ToolStripMenuItem() With {.Text = _Resources(6), .Name = "MenuFavoritesPin"})
                .Add(New ToolStripMenuItem() With {.Text = _Resources(7), .Name = "MenuFavoritesUnPin"})
            End If
            .Add(New ToolStripSeparator())
            .Add(New ToolStripMenuItem() With {.Text = _Resources(8), .Name = "Delete", .Image = My.Resources.FolderDel16})
            .Add(New ToolStripMenuItem() With {.Text = _Resources(9), .Name = "Rename", .Image = My.Resources.FolderRen16})
            .Add(New ToolStripSeparator())
            ' The create submenu is kept in a field, so Opening can hide it together with the
            ' separator after it.
            _MenuSubContext = .Add(_Resources(10))
            With _MenuSubContext
                .Name = "MenuFileCreateNew"
                With .DropDownItems
                    .Add(New ToolStripMenuItem() With {.Text = _Resources(11), .Name = "Create", .Image = My.Resources.FolderNew16})
                End With
            End With
            .Add(New ToolStripSeparator())
            .Add(New ToolStripMenuItem() With {.Text = _Resources(12), .Name = "MenuShare", .Image = My.Resources.Lock})
            .Add(New ToolStripMenuItem() With {.Text = _Resources(13), .Name = "MenuPermission", .Image = My.Resources.Key})
            .Add(New ToolStripMenuItem() With {.Text = _Resources(14), .Name = "Property", .Image = My.Resources.Properties})
        End With

        _MenuContextServer = New ContextMenuStrip()
        With _MenuContextServer.Items
            .Add(New ToolStripMenuItem() With {.Text = _Resources(15), .Name = NameOf(ConnectToolStripMenuItem)})
            .Add(New ToolStripSeparator())
            .Add(New ToolStripMenuItem() With {.Text = _Resources(16), .Name = NameOf(DisconnectToolStripMenuItem)})
            .Add(New ToolStripMenuItem() With {.Text = _Resources(17), .Name = NameOf(NewFolderToolStripMenuItem)})
        End With

        _MenuContextNetwork = New ContextMenuStrip()
        With _MenuContextNetwork.Items
            .Add(New ToolStripMenuItem() With {.Text = _Resources(18), .Name = NameOf(ReloadServerToolStripMenuItem)})
            .Add(New ToolStripSeparator())
            ' The auto-read item starts from _NetworkAllwaysAutoRead and toggles its own check
            ' mark on each click.
            _NetworkAutoReadMenuItem = New ToolStripMenuItem() With {.Text = _Resources(19), .Name = "MenuNetworkAutoRead", .Checked = _NetworkAllwaysAutoRead, .CheckOnClick = True}
            .Add(_NetworkAutoReadMenuItem)
        End With
    End Sub

    ''' <summary>
    ''' Finds the top entry of the form's main menu whose dropdown holds "MenuFileOpen" and inserts
    ''' three folder commands right after that entry. It returns early when the tree is not yet on a
    ''' form or the form has no main menu.
    ''' </summary>
    Private Sub InitMenuFile()
        Dim tscFiles As ToolStripItemCollection
        Dim tsmi As ToolStripMenuItem
        Dim i As Integer

        Dim tFileForm As Form = _TreeView.FindForm
        If tFileForm Is Nothing Then Exit Sub
        Dim tFileMenu As MenuStrip = tFileForm.MainMenuStrip
        If tFileMenu Is Nothing Then Exit Sub
        For Each tsmi In tFileMenu.Items
            i = tsmi.DropDownItems.IndexOfKey("MenuFileOpen")
            If i > -1 Then
                _MenuFile = tsmi
                Exit For
            End If
        Next
        ' After the loop, i is the position of MenuFileOpen in the matching dropdown, or -1 when
        ' the last entry searched had none.
        If i > -1 Then
            tscFiles = _MenuFile.DropDownItems
            If i > 0 Then
                tscFiles(i).Visible = True
            End If
            ' Each insert goes one place further, keeping the order; with Open at 2, the new items
            ' land at 3, 4 and 5.
            i += 1
            tscFiles.Insert(i, New ToolStripMenuItem() With {.Text = _Resources(20), .Name = "MenuFavoritesAdd", .ToolTipText = _Resources(21), .Image = My.Resources.FolderNew16})
            i += 1
            tscFiles.Insert(i, New ToolStripMenuItem() With {.Text = _Resources(22), .Name = "MenuRen", .ToolTipText = _Resources(23), .Image = My.Resources.FolderRen16})
            i += 1
            tscFiles.Insert(i, New ToolStripMenuItem() With {.Text = _Resources(24), .Name = "MenuFileFolderDel", .ToolTipText = _Resources(25), .Image = My.Resources.FolderDel16})
        End If
    End Sub

    ''' <summary>
    ''' Each time the menu opens, the favorites entries are hidden, the rest are shown, and
    ''' Permission is hidden for non-administrators. The selected node then decides further:
    ''' access-denied nodes keep only the create submenu among the leading entries, BaseNode entries
    ''' follow their WorkFlags, and a path that no longer exists cancels the menu.
    ''' </summary>
    Private Sub MenuContext_Opening(sender As Object, e As CancelEventArgs) Handles _MenuContext.Opening
        Dim i As Integer, MaxIndex As Integer
        ' alle zusatzeinträge always ausblenden
        With _MenuContext.Items
            For i = 0 To 2
                .Item(i).Visible = False
            Next
        End With

        ' Dateifenstereinträge zusätzlich einrichten und anzeigen
        MaxIndex = _MenuContext.Items.Count - 1
        For i = 3 To MaxIndex
            _MenuContext.Items(i).Visible = True
        Next

        If RenraRia.Security.Permissions.isWindowsAdministrator Then
        Else
            ' keine Admins/Datenbankbesitzer ausblenden
            _MenuContext.Items("MenuPermission").Visible = False
        End If

        If _Node Is Nothing Then
            Exit Sub
        ElseIf TypeOf _Node.Tag Is UnauthorizedAccessException Then
            ' permission denied im Pfad, Eintrag verstecken
            With _MenuContext
                Dim str As String
                MaxIndex = .Items.Count - 1
                ' In the order built by InitMenuContext, the first unnamed item is the separator
                ' after Unpin, so only the favorites and pin entries are hidden here.
                For i = 0 To MaxIndex
                    str = .Items(i).Name
                    Select Case str
                        Case ""
                            Exit For
                        Case Else
                            .Items(i).Visible = False
                    End Select
                Next
                .Items("MenuFileCreateNew").Visible = True
            End With
        ElseIf TypeOf _Node Is BaseNode Then
            Dim myNode As BaseNode = _Node
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.Favorite) > 0 Then
                ' hinzufügen
                _MenuContext.Items("MenuFavoritesAdd").Visible = True
                _MenuContext.Items("").Visible = True
            End If
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.[Shared]) > 0 Then
                _MenuContext.Items("").Visible = True
                _MenuContext.Items("").Visible = True
            End If
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.Copy) = 0 Then
                _MenuContext.Items("").Visible = False
            End If
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.Cut) = 0 Then
                _MenuContext.Items("").Visible = False
            End If
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.Cut And BaseNode.RESULTFLAGS.Copy) = 0 Then
                _MenuContext.Items(_MenuContext.Items.IndexOf(_MenuContext.Items("")) + 1).Visible = False
            End If
            If (myNode.WorkFlags And BaseNode.RESULTFLAGS.Create) = 0 Then
                ' Without the Create flag, the create submenu and the separator just after it are
                ' hidden together, so no empty divider is left behind.
                _MenuSubContext.Visible = False
                _MenuContext.Items(_MenuContext.Items.IndexOf(_MenuSubContext) + 1).Visible = False
            End If
        ElseIf Not Directory.Exists(_Node.Name) Then
            ' Verzeichnis existiert nicht mehr, Menü nicht anzeigen
            e.Cancel = True
        End If
    End Sub

End Class
