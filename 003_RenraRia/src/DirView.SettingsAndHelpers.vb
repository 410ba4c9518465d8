Imports System.IO
Imports RenraRia.Network

''' <summary>
''' Was die Teile des Ordnerbaums voneinander erwarten und keine Datei hält: Namen der Einstellungen,
''' der aktuelle Pfad, das Laden der Unterordner eines Knotens, die festen Knoten (Desktop, Computer,
''' Benutzer, Netzwerk, Bibliotheken), die Ereignisse des Netzwerk-Lesers und die Delegaten der Aufrufe
''' im Thread des Baums.
''' </summary>
Partial Public Class DirView

#Region "Einstellungen"

    ''' <summary>Abschnitt der Einstellungen des Ordnerbaums</summary>
    Public Const SectionName As String = "DirView"
    ''' <summary>Abschnitt (und Schlüssel) der Ordner, deren Lesen verweigert wurde</summary>
    Public Const SectionCheckError As String = "DirViewCheckError"
    ''' <summary>Abschnitt vorgegebener Favoriten</summary>
    Private Const FavoritesSection As String = "DirViewFavorites"
    ''' <summary>Schlüssel der Favoriten: SectionOtherKey &amp; Nummer &amp; ")"</summary>
    Private Const SectionOtherKey As String = "Favorite("
    Private Const PropertySaveLoadSettings As String = "LoadLastPath"
    Private Const PropertyShowEditButton As String = "ShowEditButton"
    Private Const PropertyAllowEditFavoriten As String = "AllowEditFavorites"
    Private Const PropertyNetworkAllwaysAutoRead As String = "NetworkAllwaysAutoRead"
    Private Const PropertySelectedNode As String = "SelectedNode"
    ''' <summary>Abschnitt der Server, die zusätzlich zum Netzwerk gelesen werden</summary>
    Private Const NetworkAddressDataSection As String = "NetworkAddressData"
    Private Const NetworkAddressDataUseServerList As String = "UseServerList"
    ''' <summary>Endung der Schlüssel eines Servers im Abschnitt NetworkAddressDataSection</summary>
    Private Const NetworkServerNameKey As String = "search.servername"

    ''' <summary>
    ''' Die Namen der Server im Abschnitt der Netzwerkadressen: je Server ein Schlüssel
    ''' Name &amp; "search.servername" (dazu "search.domain" und "search.serverip")
    ''' </summary>
    Private Shared Function NetworkServerEntries(ByVal Section As INI.Section) As String()
        Dim Result As New List(Of String)
        For Each KeyName As String In Section.KeyNames()
            If KeyName.EndsWith(NetworkServerNameKey, StringComparison.OrdinalIgnoreCase) Then
                Result.Add(KeyName.Substring(0, KeyName.Length - NetworkServerNameKey.Length))
            End If
        Next
        Return Result.ToArray
    End Function

    ''' <summary>Anmeldename und Kennwort, mit denen der Anmeldedialog öffnet</summary>
    Private Const [Default] As String = ""

    ''' <summary>Endung der Bildschlüssel der Ladeanzeige eines Knotens (Schlüssel &amp; _ImageRing &amp; 1..4)</summary>
    Private Const _ImageRing As String = "_Ring"

    ''' <summary>Bildschlüssel eines Laufwerks in der Bildliste des Baums</summary>
    Private Const NODEINFO_DRIVE As String = "FolderHD"

#End Region

#Region "Pfad"

    ''' <summary>Der Pfad des ausgewählten Ordners</summary>
    Public Function Path() As String
        Return _Path
    End Function

    ''' <summary>
    ''' Liest die Unterordner des ausgewählten Knotens, wenn er erst den Platzhalter (DummyNode) hält
    ''' </summary>
    Private Sub LoadDirInNode(ByVal Path As String, ByVal Node As TreeNode)
        If Node Is Nothing OrElse String.IsNullOrEmpty(Path) Then Exit Sub
        If Node.Nodes.Count = 1 AndAlso TypeOf Node.Nodes(0) Is DummyNode AndAlso IO.Directory.Exists(Node.Name) Then
            SeekFolderDirsInternal(Node, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Der Pfad wurde nicht gefunden: Hinweis in der Statuszeile
    ''' </summary>
    Private Sub PathNotFound(ByVal Path As String)
        StatusSet(String.Format(_Resources(ResourceIndex.ErrorNetworkPathNotFound), Path), Color.Red)
    End Sub

#End Region

#Region "Feste Knoten"

    ''' <summary>Texte und Bilder laden (die Texte stehen in _Resources)</summary>
    Private Sub InitializeResources()
        _Resources = LoadLocalCultureResources()
    End Sub

    ''' <summary>Die Bildliste der Ordner an den Baum hängen</summary>
    Private Sub InitializeImages()
        TreeView.ImageList = ImageListFolder
    End Sub

    ''' <summary>Desktop: der Baum unter dem Desktop neu aufbauen (Bibliotheken, Benutzer, Computer, Netzwerk)</summary>
    Private Sub ExpandNodeDesktop()
        TreeClean()
    End Sub

    ''' <summary>Computer: die Laufwerke</summary>
    Private Sub ExpandNodeComputer()
        FillDrives()
    End Sub

    ''' <summary>Benutzer: die Ordner des Benutzers (Bilder, Desktop, Dokumente, ...)</summary>
    Private Sub ExpandNodeUser()
        DrivesInit()
    End Sub

    ''' <summary>Netzwerk: neu lesen</summary>
    Private Sub ExpandNetworkNode(ByVal ForceCreate As Boolean)
        RefreshNetwork(ForceCreate)
    End Sub

    ''' <summary>Bibliotheken</summary>
    Private Sub ExpandLibraryNode()
        FillLibraries()
    End Sub

    ''' <summary>Computer-Knoten neu füllen, wenn er aufgeklappt ist</summary>
    Private Sub RefreshComputerNode()
        If _NodeComputer Is Nothing Then Exit Sub
        FillDrives()
    End Sub

    ''' <summary>Den Knoten anzeigen (aufklappen) und auswählen</summary>
    Private Sub ShowNode(ByVal Node As TreeNode, ByVal Expand As Boolean, ByVal Collapse As Boolean)
        If Node Is Nothing Then Exit Sub
        If Expand Then Node.Expand()
        If Collapse Then Node.Collapse()
        Node.EnsureVisible()
    End Sub

    ''' <summary>Die Unterordner eines Knotens lesen</summary>
    Private Sub LoadNode(ByVal Node As TreeNode)
        SeekFolderDirsInternal(Node, True, True)
    End Sub

    ''' <summary>Einen Knoten im Thread des Baums neu lesen</summary>
    Private Sub ProcessNode(ByVal Node As TreeNode)
        SeekFolderDirsInternal(Node, True, False)
    End Sub

    ''' <summary>Den Netzwerkknoten nach einer Änderung der Verfügbarkeit neu aufbauen</summary>
    Private Sub NetWorkNodesInit()
        If _NodeNetWork Is Nothing Then Exit Sub
        _NodeNetWork.Nodes.Clear()
        _NodeNetWork.Nodes.Add(New DummyNode())
        _NodeNetWork.Collapse()
    End Sub

    ''' <summary>Ort einer Protokollzeile</summary>
    Private Function LocDebug() As String
        Return NameOf(DirView) & ": "
    End Function

    ''' <summary>Beim Ziehen am oberen oder unteren Rand des Baums weiterblättern</summary>
    Private Sub DragScroll(ByVal e As DragEventArgs)
        Dim pt As Point = TreeView.PointToClient(New Point(e.X, e.Y))
        Dim Node As TreeNode = TreeView.GetNodeAt(pt)
        If Node Is Nothing Then Exit Sub
        If pt.Y < TreeView.ItemHeight AndAlso Node.PrevVisibleNode IsNot Nothing Then
            Node.PrevVisibleNode.EnsureVisible()
        ElseIf pt.Y > TreeView.ClientSize.Height - TreeView.ItemHeight AndAlso Node.NextVisibleNode IsNot Nothing Then
            Node.NextVisibleNode.EnsureVisible()
        End If
    End Sub

    ''' <summary>Wartecursor (aus einem beliebigen Thread über ThreadSaveUseWaitCursor)</summary>
    Private Sub ThreadSaveUseWaitCursor_(ByVal Value As Boolean)
        MyBase.UseWaitCursor = Value
    End Sub

    ''' <summary>Layout des Baums aussetzen und fortsetzen (aus einem beliebigen Thread)</summary>
    Private Sub ThreadSaveSuspend(ByVal Suspend As Boolean)
        If TreeView.InvokeRequired Then
            TreeView.Invoke(New Action(Of Boolean)(AddressOf ThreadSaveSharedSuspend), Suspend)
        Else
            ThreadSaveSharedSuspend(Suspend)
        End If
    End Sub

#End Region

#Region "Netzwerk"

    ''' <summary>Das Netzwerk ist gelesen: die Knoten beschriften, die Ladeanzeige beenden</summary>
    Private Sub Network_ReadReady(ByVal sender As Object, ByVal e As EventArgs)
        If _NodeNetWork Is Nothing Then Exit Sub
        NetWorkNodesSetText()
    End Sub

    ''' <summary>Eine Domäne oder ein Server wurde gefunden: als Knoten unter dem Netzwerk einhängen</summary>
    Private Sub Network_ResourceFound(ByVal sender As Object, ByVal Item As NetWorkResource.NetItem)
        If _NodeNetWork Is Nothing OrElse Item Is Nothing Then Exit Sub
        Select Case Item.Type
            Case NetWorkResource.NetItemType.Domain
                If Not _NodeNetWork.Nodes.ContainsKey(Item.Domain) Then
                    _NodeNetWork.Nodes.Add(New NetWorkNode(Item.Domain, Item.Domain, "FolderNet", "FolderNet") With {.ContextMenuStrip = _MenuContextNetwork})
                End If
            Case NetWorkResource.NetItemType.Server
                Dim Parent As TreeNode = _NodeNetWork
                If Not String.IsNullOrEmpty(Item.Domain) AndAlso _NodeNetWork.Nodes.ContainsKey(Item.Domain) Then Parent = _NodeNetWork.Nodes(Item.Domain)
                Dim ServerName As String = "\\" & Item.Server.TrimStart("\"c)
                If Not Parent.Nodes.ContainsKey(ServerName) Then
                    Dim Server As New ServerNode(ServerName, Item.Server.TrimStart("\"c), "NetWorkServer", "NetWorkServer") With {.ContextMenuStrip = _MenuContextServer}
                    Server.Nodes.Add(New DummyNode())
                    Parent.Nodes.Add(Server)
                End If
        End Select
    End Sub

    ''' <summary>Die Server einer Domäne lesen (im Thread des Lesers)</summary>
    Private Sub NetWorkNodeSeek(ByVal Node As NetWorkNode, ByVal Refresh As Boolean, ByRef ex As Exception)
        If Node Is Nothing Then Exit Sub
        Dim Servers() As String = Nothing
        Try
            Node.Seeking = True
            Dim Resource As New NetWorkResource
            If Resource.FindServer(Node.Name, Servers) AndAlso Servers IsNot Nothing Then
                TreeView.Invoke(New Action(Sub()
                                               For Each Server As String In Servers
                                                   Dim ServerName As String = "\\" & Server.TrimStart("\"c)
                                                   If Node.Nodes.ContainsKey(ServerName) Then Continue For
                                                   Dim NewNode As New ServerNode(ServerName, Server.TrimStart("\"c), "NetWorkServer", "NetWorkServer") With {.ContextMenuStrip = _MenuContextServer}
                                                   NewNode.Nodes.Add(New DummyNode())
                                                   Node.Nodes.Add(NewNode)
                                               Next
                                           End Sub))
            End If
        Catch e As Exception
            ex = e
        Finally
            Node.Seeking = False
        End Try
    End Sub

    ''' <summary>Die Freigaben eines Servers als Knoten lesen</summary>
    Private Function ConnectServerNode(ByVal Server As TreeNode, ByVal Refresh As Boolean, ByRef ex As NetException) As Boolean
        If Server Is Nothing Then Return False
        Dim Shares As ShareModule.ShareCollection
        Try
            Shares = ShareModule.GetSharesFromHost(Server.Name.TrimStart("\"c))
        Catch e As Exception
            ex = New NetException(e.Message, ShareModule.ErrorCodes.BadNetPath)
            Return False
        End Try
        If Shares Is Nothing Then
            ex = New NetException(Server.Name, ShareModule.ErrorCodes.BadNetPath)
            Return False
        End If
        If Refresh OrElse (Server.Nodes.Count = 1 AndAlso TypeOf Server.Nodes(0) Is DummyNode) Then Server.Nodes.Clear()
        For Each Share As ShareModule.ShareType In Shares.Shares
            Dim ShareName As String = Server.Name.TrimEnd("\"c) & "\" & Share.Name
            If Server.Nodes.ContainsKey(ShareName) Then Continue For
            Dim NewNode As New ShareNode(ShareName, Share.Name, "FolderNetHD", "FolderNetHD") With {.ContextMenuStrip = _MenuContext}
            NewNode.Nodes.Add(New DummyNode())
            Server.Nodes.Add(NewNode)
        Next
        Return True
    End Function

    ''' <summary>Nach der Anmeldung die Freigaben des Servers lesen</summary>
    Private Sub ExpandServerNode(ByVal Server As TreeNode, ByVal Refresh As Boolean, ByRef ex As NetException)
        ConnectServerNode(Server, Refresh, ex)
    End Sub

    ''' <summary>Die Unterknoten eines Netzwerkknotens (Domäne oder Server) neu lesen</summary>
    Private Function CreateNetWorkSubFolders(ByVal Node As NetWorkNode, ByVal Refresh As Boolean, ByRef ex As Exception) As Boolean
        If Refresh Then Node.Nodes.Clear()
        NetWorkNodeSeek(Node, Refresh, ex)
        Return ex Is Nothing
    End Function

#End Region

#Region "Delegaten der Aufrufe im Thread des Baums"

    Private Delegate Function GetNodeCallback() As TreeNode
    Private Delegate Sub ExpandNodeInvoke(ByVal Node As TreeNode)
    Private Delegate Sub DirView_Delegate()
    Private Delegate Sub DirView_Delegate_Node(ByVal Node As TreeNode)
    Private Delegate Function DirView_Delegate_SeekFolderDirs(ByVal Node As TreeNode, ByVal Deletes As Boolean, ByVal SuspendView As Boolean) As Boolean
    Private Delegate Sub UseWaitCursorCallback(ByVal Value As Boolean)
    Private Delegate Function SetNoAdministratorPermissionsCallback(ByVal Node As TreeNode, ByVal ex As Exception) As Boolean
    Private Delegate Sub DirView_Image_String(ByVal Picture As Image, ByVal Name As String)
    Private Delegate Sub SetCurNodeImageKeyCallback(ByVal Node As TreeNode, ByVal NodeText As String, ByVal Key As String, ByVal SelectedKey As String)
    Private Delegate Sub SetSeekStateCallback(ByVal Value As Boolean)

    ''' <summary>Knoten und Schalter, mit denen __DirData die Unterordner eines Knotens liest</summary>
    Private Class SeekDirectorysClass
        Public Node As TreeNode
        Public Deletes As Boolean
        Public SuspendView As Boolean
    End Class

#End Region

#Region "Pfadkennungen"

    ''' <summary>Kennungen virtueller Pfade des Baums</summary>
    Private NotInheritable Class Caching
        Public NotInheritable Class Network
            ''' <summary>Beginn eines Netzwerkpfades</summary>
            Public Const NetWrkPrefix As String = "\\"
            ''' <summary>Name des Knotens der selbst eingegebenen Server</summary>
            Public Const NetLocalPrefix As String = "[Network]"
        End Class
        Public NotInheritable Class Favorites
            ''' <summary>Beginn des Pfades eines tragbaren Geräts</summary>
            Public Const FavDirName As String = "MTP:\\|"
        End Class
    End Class

    ''' <summary>Kennung eines Laufwerkspfades</summary>
    Private NotInheritable Class ShellSpace
        Public Const ComputerInner As String = ":\"
    End Class

    ''' <summary>Menünamen werden nicht übersetzt: der Name ist der Schlüssel</summary>
    Private NotInheritable Class GettextCatalog
        Public Shared Function GetString(ByVal Text As String) As String
            Return Text
        End Function
    End Class

#End Region

#Region "Anzeigen, Server- und Netzwerkmenü"

    ''' <summary>
    ''' Nach dem ersten Anzeigen (Shown, im eigenen Thread gestartet): den Baum aufbauen und den zuletzt
    ''' gewählten Ordner (oder den Desktop) auswählen
    ''' </summary>
    Private Sub __Shown(ByVal Frist As Object)
        If Not IsHandleCreated Then Exit Sub
        Invoke(New Action(Sub()
                              CreateDesktopNode()
                              TreeClean()
                              _NodeDesktop.Expand()
                              Dim StartPath As String = LastFolder
                              If String.IsNullOrEmpty(StartPath) OrElse Not IO.Directory.Exists(StartPath) Then StartPath = _NodeDesktop.Name
                              SelectPathInternal(StartPath, False)
                              RaiseChangeFolder()
                          End Sub))
    End Sub

    ''' <summary>Namen der Einträge des Server- und Netzwerkmenüs (InitMenuContext)</summary>
    Private Const NewFolderToolStripMenuItem As String = "NewFolderToolStripMenuItem"
    Private Const ReloadServerToolStripMenuItem As String = "ReloadServerToolStripMenuItem"
    Private Const ConnectToolStripMenuItem As String = "ConnectToolStripMenuItem"
    Private Const DisconnectToolStripMenuItem As String = "DisconnectToolStripMenuItem"

    ''' <summary>Ladeanzeige des Knotens, auf dem das Menü geöffnet wurde</summary>
    Private Sub Seeking(ByVal Value As Boolean)
        Dim Folder As FolderNode = TryCast(_Node, FolderNode)
        If Folder IsNot Nothing Then Folder.Seeking = Value
    End Sub

    ''' <summary>
    ''' Nach dem Setzen der Rechte: die Fehlermarken des Knotens löschen; True, wenn er neu gezeichnet werden soll
    ''' </summary>
    Private Function ThreadSaveSharedSetNoAdministratorPermissions(ByVal Node As TreeNode, ByVal ex As Exception) As Boolean
        If Node Is Nothing Then Return False
        Node.Tag = Nothing
        Node.ForeColor = Nothing
        Node.ToolTipText = Nothing
        Return ex Is Nothing
    End Function

    ''' <summary>Namen der Umgebungsvariablen des Kontos, dem die Rechte eines Ordners gegeben werden</summary>
    Private NotInheritable Class FilePattern
        Public Const Administry As String = "USERDOMAIN"
        Public Const Username As String = "USERNAME"
        Public Const [Nothing] As String = ""
    End Class

    ''' <summary>Trennzeichen zwischen Domäne und Konto</summary>
    Private NotInheritable Class Permissions
        Public NotInheritable Class PermissionStrings
            Public Const administrator As String = "\"
        End Class
    End Class

#End Region

End Class
