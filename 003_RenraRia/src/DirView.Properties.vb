#Region "Imports"

Imports System.IO
Imports System.Threading
Imports RenraRia.DragAndDrop
Imports System.ComponentModel
Imports RenraRia.Network
Imports RenraRia

#End Region ' Imports

Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Properties"

    ''' <summary>
    ''' Pfad, welcher momentan in Bearbeitung ist
    ''' </summary>
    ''' <remarks></remarks>
    Private LastFolder As String = ""

    ''' <summary>
    ''' Pfad, der in der Eigenschaft Path gespeichert wird
    ''' </summary>
    ''' <remarks></remarks>
    Private _Path As String = ""

    ''' <summary>
    ''' Gespeicherten Pfad beim Programmstart wieder verwenden?
    ''' </summary>
    ''' <remarks></remarks>
    Private _LoadLastPath As Boolean = False

#End Region  ' Properties

#Region "Folder errors"

    ''' <summary>
    ''' Ordner, welche Leserechte oder Verzeichniszugriffsfehler haben
    ''' </summary>
    ''' <remarks></remarks>
    Private _FolderSecurityError As New List(Of String)

#End Region ' Folder errors

#Region "Network"

    ''' <summary>
    ''' Klasse um die Server auszulesen
    ''' </summary>
    ''' <remarks></remarks>
    Private _Network As LocalNetWork

#End Region ' Network

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
        InitializeResources()
        InitializeImages()
        InitMenuContext()

        '* Index des normalen Ordnersymbols ermitteln
        RenraRia.File.FileIcon.GetDefaultIcon(
            RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.System),
            ShellFileInfo.SHGetFileInfoConstants.DisplayName _
            Or ShellFileInfo.SHGetFileInfoConstants.Icon _
            Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon,
            "", _NormalFolderPos, Nothing, "", -1)

        CreateDesktopNode()

        _NetIsAvaible = My.Computer.Network.IsAvailable

        _Network = New RenraRia.Network.LocalNetWork
        AddHandler _Network.ReadReady, AddressOf Network_ReadReady
        AddHandler _Network.ResourceFound, AddressOf Network_ResourceFound
        AddHandler _Network.NetworkError, AddressOf _DirView_NetWorkError
        _Network.SycronizeWithControl = TreeView
    End Sub

    ''' <summary>
    ''' Desktopknoten anlegen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateDesktopNode()
        If _NodeDesktop Is Nothing Then
            If RenraRia.Dialog.Routinen.OperatingSystem.WhichOS() >= RenraRia.Dialog.Routinen.OS.Vista Then
                Me._Vista = True
                _NodeDesktop = ThreadSaveSharedAddNode(TreeView, My.Computer.FileSystem.SpecialDirectories.Desktop, "", "", GetType(DirView.SpezialNode), DirView.DirFlags.AllowNewFolder Or DirView.DirFlags.AllowDrop)
            Else
                _NodeDesktop = ThreadSaveSharedAddNode(TreeView, My.Computer.FileSystem.SpecialDirectories.Desktop, _Resources(0), "", GetType(DirView.SpezialNode), DirView.DirFlags.AllowNewFolder Or DirView.DirFlags.AllowDrop)
            End If
            _NodeDesktop.Nodes.Add(New DirView.DummyNode)
        End If
    End Sub

#End Region ' Constructor

#Region "Shown /Load"

    Private _Vista As Boolean = False

    Private _Shown As Boolean = False

    ''' <summary>
    ''' Diverse Einstellungen setzen
    ''' </summary>
    ''' <param name="Frist"></param>
    ''' <remarks></remarks>
    Public Sub Shown(ByVal [Frist] As Boolean)
        _Shown = True

        '* Favoriten meldet sich, wenn ein neues Item ausgewählt wrde
        Favorites.HideText = True
        Favorites.HideTextSeparator = "|"c
        Favorites.HideTextIndex = 1

        '* Datenträger laufwechsel überwachen
        _DriveChangeHandler = New RenraRia.File.DriveChangeWatcher(Me.FindForm)

        '* Ordner Überwacher, um das Einlesens die Daten zu aktualisieren
        _DirChangeHandler = New FileSystemWatcher
        _DirChangeHandler.NotifyFilter = IO.NotifyFilters.DirectoryName
        _DirChangeHandler.SynchronizingObject = TreeView
        _DirChangeHandler.IncludeSubdirectories = True

        Dim T As New System.Threading.Thread(AddressOf __Shown)
        T.CurrentCulture = My.Application.Culture
        T.Priority = ThreadPriority.Highest
        T.Start(Frist)
    End Sub

    ''' <summary>
    ''' Lesezugriff freigeben und sperren
    ''' </summary>
    ''' <param name="Enable"></param>
    ''' <remarks></remarks>
    Private Delegate Sub DirReadEnableHandler(ByVal Enable As Boolean)

    ''' <summary>
    ''' Ordner werden gerade eingelesen
    ''' </summary>
    ''' <remarks></remarks>
    Private _DirReadBusy As Boolean = False

    ''' <summary>
    ''' Zugriff auf die Sratordner freigeben und sperren
    ''' </summary>
    ''' <param name="Enable"></param>
    ''' <remarks></remarks>
    Private Sub SetDirReadEnable(ByVal Enable As Boolean)
        TreeView.Enabled = Enable
    End Sub

#End Region '  Shown  /Load

#Region "LoadXMLSettings"

    ''' <summary>
    ''' Eigenschaften für den Skin speichern
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveProperties()
        If _INI Is Nothing Then
            Exit Sub
        End If

        '* Verzeichnis im ini File erstellen 
        _INI.SectionAdd(DirView.SectionName, True)

        Dim S As INI.Section = _INI(DirView.SectionName, True)
        S.Clear()

        Dim i, n As Integer

        i = _RecentStart : n = 0

        S.Key(PropertySaveLoadSettings) = _LoadLastPath
        S.Key(PropertyShowEditButton) = _ShowEditButton
        S.Key(PropertyAllowEditFavoriten) = Favorites.DropDownStyle.Equals(ComboBoxStyle.DropDown)
        S.Key(PropertyNetworkAllwaysAutoRead) = _NetworkAllwaysAutoRead


        If TreeView.SelectedNode IsNot Nothing Then
            S.Key(PropertySelectedNode) = TreeView.SelectedNode.Name
        End If


        '* Favoriten Speichern 
        Do Until i >= Favorites.Items.Count

            Dim B As String = Favorites.Items(i).ToString

            '* Wenn Pfad nicht existiert, diesen nicht in die Favoriten aufnehmen und diesen auch nicht mitzählen
            If String.IsNullOrEmpty(B) Then
                i += 1
            Else
                '* Hauptverzeichnisname speichern 
                S.Key(SectionOtherKey & n & ")") = Favorites.Items(i).ToString
                n += 1
                i += 1
            End If
        Loop


        '* CheckHinweis 
        _INI.SectionAddIfNotExist(DirView.SectionCheckError, True)

        S = _INI(DirView.SectionCheckError, True)
        S.Clear()
        S.INIType = INI.Typ.FixFoto

        '* Mit einenm Alterniertenden Key den Inhalt festhalten. 
        S.Key(DirView.SectionCheckError) = _FolderSecurityError.ToArray

        _INI.Save(False)
    End Sub

    ''' <summary>
    ''' Eigenschaften für den Skin aufrufen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadProperties()
        If _INI Is Nothing Then
            Exit Sub
        End If

        If _INI.SectionExists(NetworkAddressDataSection) Then

            '* Serverinfo 
            Dim I As NetWorkResource.NetInfo = NetWorkResource.CurrentServerDATA
            _NetworkServer.Add(I)

            '* Serverinformationen 
            With _INI(NetworkAddressDataSection, True)
                _UseNetworkServerList = .KeyExt(NetworkAddressDataUseServerList, False)

                Dim Sections() As String = NetworkServerEntries(_INI(NetworkAddressDataSection, True))

                For Index As Integer = 0 To Sections.Length - 1

                    Dim Info As New NetWorkResource.NetInfo
                    Dim Name As String = Sections(Index)
                    Info.Domain = .KeyExt(Name & "search.domain", "")
                    Info.Server = .KeyExt(Name & "search.servername", "")
                    Info.IP = .KeyExt(Name & "search.serverip", "")

                    _NetworkServer.Add(Info)

                Next
                If _Network IsNot Nothing Then
                    _Network.UseServerList = _UseNetworkServerList
                    _Network.ServerList = _NetworkServer
                End If
            End With


        End If

        '*  Favoriten Lesen 
        If Favorites Is Nothing = False Then
            Dim MTPInfo As RenraRia.File.DriveChangeWatcher.MTPDetect.MTPDeviceInfo() = Nothing

            If _PortableDevices Then
                '* Geräte erkennen
                MTPInfo = RenraRia.File.DriveChangeWatcher.MTPDetect.GetMTPDevices()
            End If

            With Favorites
                Try
                    .SuspendLayout()
                    .BeginUpdate()

                    Dim Items As ComboBox.ObjectCollection = .Items
                    Items.Clear()

                    '* FavorietenMaximum ist _RecentStart+ Maximum 
                    _RecentStart = 0
                    If (_INI.SectionExists(FavoritesSection)) Then
                        Dim A As INI.Section = _INI(FavoritesSection, True)
                        Do While True
                            Dim B As String = A.KeyExt(SectionOtherKey & _RecentStart.ToString & ")", "")
                            If B.Length = 0 Then
                                Exit Do
                            End If
                            '* Index für Comboboxeinträge
                            _RecentStart += 1

                            Dim IsFolder As Boolean = True

                            If IsFolder = B.StartsWith("[Device]") Then

                                '* Aufzählzeichen vorsehen 
                                If _PortableDevices Then

                                    '* MTP Geräte suchen 
                                    Dim Found As Boolean = False

                                    For i As Integer = 0 To MTPInfo.Length - 1
                                        '* Wenn Bezeichnung nicht geändert wurde 
                                        If B.StartsWith(MTPInfo(i).WDPShellRootID) = True Then
                                            Dim U As New ChildInfo
                                            U.Value = B
                                            With U
                                                If B.Contains("\SDCARD") Then

                                                    '* MTP-Mediensticks müssen zuerst registriert wereden 
                                                    ' ( Besonderheit bei Samsung Media Medien und Kameras mit MTP-Funktion)
                                                    .Image = ImageListFolder.Images("Device")
                                                Else
                                                    .Image = ImageListFolder.Images("Device2")
                                                End If
                                            End With
                                            Items.Add(U)
                                            Found = True
                                            Exit For
                                        End If
                                    Next

                                    '* Bezeichnung wurde geändert, Item muss gelöscht werden 
                                    If Found = False Then
                                        Dim U As New ChildInfo
                                        U.Value = B
                                        With U
                                            .NotExist = True
                                            .SelectedBackColor = Favorites.ListSelectedBackColor
                                            .BackColor = Favorites.ListBackColor
                                        End With
                                        Items.Add(U)
                                    End If
                                End If

                            ElseIf IsFolder = B.StartsWith("[Network]") Then
                                Dim U As New ChildInfo
                                U.Value = B

                                With U
                                    Select Case B.Split(New String() {"]"}, StringSplitOptions.RemoveEmptyEntries).Length

                                        Case 1
                                            .Image = ImageListFolder.Images("FolderNet")

                                        Case 2
                                            .Image = ImageListFolder.Images("NetWorkServer")

                                        Case Else
                                            .Image = ImageListFolder.Images("FolderNetHD")

                                    End Select
                                End With
                                Items.Add(U)

                            ElseIf IsFolder = Directory.Exists(B) Then

                                '* Index für CustomFolder 
                                Dim Icon As System.Drawing.Icon =
                                        RenraRia.File.FileIcon.GetDefaultIcon(
                                        B, ShellFileInfo.SHGetFileInfoConstants.Icon _
                                        Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon,
                                        "", 0, Nothing, "", -1)

                                Dim U As New ChildInfo
                                U.Value = B

                                With U
                                    If Icon Is Nothing = False Then
                                        '* Nur bei normalen Verzeichnissen 
                                        .Image = Icon.ToBitmap
                                    End If

                                End With
                                Items.Add(U)
                            Else
                                '* Ordner wurde nicht gefunden 
                                Dim U As New ChildInfo
                                U.Value = B
                                With U
                                    .NotExist = True
                                    .SelectedBackColor = Favorites.ListSelectedBackColor
                                    .BackColor = Favorites.ListBackColor
                                End With
                                Items.Add(U)
                            End If
                        Loop

                        '* Favoriten mit leerem String 
                        Items.Add(New ChildInfo With {.Value = "", .NotExist = True, .SelectedBackColor = Favorites.ListSelectedBackColor,
                                               .BackColor = Favorites.ListBackColor})

                        '* private Variable Favoritenstarted um eins erhöhen 
                        _RecentStart += 1
                    End If


                    '* Einstellungen laden 
                    If (_INI.SectionExists(DirView.SectionName)) Then

                        Dim B As INI.Section = _INI(DirView.SectionName, True)

                        '* Favoriten offen lassen
                        Dim I As Integer = 0

                        Try
                            _LoadLastPath = B.KeyExt(PropertySaveLoadSettings, True)
                        Catch

                            _LoadLastPath = False

                        End Try

                        NetworkAllwaysAutoRead = B.KeyExt(PropertyNetworkAllwaysAutoRead, False)


                        '* Anzeigefenster
                        ShowEditButton = B.KeyExt(PropertyShowEditButton, True)

                        '* Favoriten editierbar oder nicht
                        If B.KeyExt(PropertyAllowEditFavoriten, False) Then
                            EditFavorites.Checked = True
                            Favorites.DropDownStyle = ComboBoxStyle.DropDown
                        Else
                            EditFavorites.Checked = False
                            Favorites.DropDownStyle = ComboBoxStyle.DropDownList
                        End If

                        '* Root-Directory
                        LastFolder = B.KeyExt(PropertySelectedNode, "")

                        '* Wenn Pfad nicht geladen werden soll, den eingestellten Pfad loeschen
                        If _LoadLastPath = False Then
                            LastFolder = ""
                        End If

                        Do While True

                            Dim Section As String = SectionOtherKey & I.ToString & ")"

                            If (B.KeyExists(Section) = False) Then
                                '* Abbruchkriterium mehr Favoriten als gespeichert
                                Exit Do

                            Else
                                Dim Path As String = B.KeyExt(Section, "")

                                If String.IsNullOrEmpty(Path) Then
                                    '* Wenn Pfad nicht existiert, diesen nicht in die Favoriten aufnehmen
                                    '* in diesem Zusammenhang nicht mitzählen
                                    I += 1
                                Else

                                    '* Index zum Mitzählen beim Einlesen des Ordners
                                    I += 1

                                    Dim IsFolder As Boolean = True

                                    If IsFolder = Path.StartsWith("[Device]") Then

                                        '* Aufzählzeichen vorsehen 
                                        If _PortableDevices Then
                                            Dim Found As Boolean = False

                                            For DeviceIndex As Integer = 0 To MTPInfo.Length - 1
                                                '* Wenn Bezeichnung nicht geändert wurde 
                                                If Path.StartsWith(MTPInfo(DeviceIndex).WDPShellRootID) = True Then
                                                    Dim U As New ChildInfo
                                                    U.Value = Path
                                                    With U
                                                        If Path.Contains("\SDCARD") Then

                                                            '* MTP-Mediensticks müssen zuerst registriert wereden 
                                                            ' ( Besonderheit bei Samsung Media Medien und Kameras mit MTP-Funktion)
                                                            .Image = ImageListFolder.Images("Device")
                                                        Else
                                                            .Image = ImageListFolder.Images("Device2")
                                                        End If
                                                    End With
                                                    Items.Add(U)
                                                    Found = True
                                                    Exit For
                                                End If
                                            Next

                                            '* Bezeichnung wurde geändert, Item muss gelöscht werden 
                                            If Found = False Then
                                                Dim U As New ChildInfo
                                                U.Value = Path
                                                With U
                                                    .NotExist = True
                                                    .SelectedBackColor = Favorites.ListSelectedBackColor
                                                    .BackColor = Favorites.ListBackColor
                                                End With
                                                Items.Add(U)
                                            End If
                                        End If
                                    ElseIf IsFolder = Path.StartsWith("[Network]") Then
                                        Dim U As New ChildInfo
                                        U.Value = Path

                                        With U
                                            .NotExist = True
                                            .SelectedBackColor = Favorites.ListSelectedBackColor
                                            .BackColor = Favorites.ListBackColor

                                            Select Case Path.Split(New String() {"]"}, StringSplitOptions.RemoveEmptyEntries).Length

                                                Case 1
                                                    .Image = ImageListFolder.Images("FolderNet")

                                                Case 2
                                                    .Image = ImageListFolder.Images("NetWorkServer")

                                                Case Else
                                                    .Image = ImageListFolder.Images("FolderNetHD")

                                            End Select
                                        End With
                                        Items.Add(U)
                                    ElseIf IsFolder = (Path = "") Then
                                    ElseIf IsFolder = (Path = "") Then
                                    ElseIf IsFolder = (Path = "") Then
                                    ElseIf IsFolder = Directory.Exists(Path) Then
                                        '* Index für CustomFolder 
                                        Dim Icon As System.Drawing.Icon =
                                                RenraRia.File.FileIcon.GetDefaultIcon(
                                                Path, ShellFileInfo.SHGetFileInfoConstants.Icon _
                                                Or ShellFileInfo.SHGetFileInfoConstants.SmallIcon,
                                                "", 0, Nothing, "", -1)

                                        Dim U As New ChildInfo
                                        U.Value = Path

                                        With U
                                            If Icon Is Nothing = False Then
                                                '* Nur bei normalen Verzeichnissen 
                                                .Image = Icon.ToBitmap
                                            End If
                                        End With
                                        Items.Add(U)
                                    Else
                                        Dim U As New ChildInfo
                                        U.Value = Path
                                        With U
                                            .NotExist = True
                                            .SelectedBackColor = Favorites.ListSelectedBackColor
                                            .BackColor = Favorites.ListBackColor
                                        End With
                                        Items.Add(U)
                                    End If
                                End If
                            End If
                        Loop

                    End If

                    '* Favoriten
                    .MaxDropDownItems = _RecentStart + DirView.MaxFavorites

                Finally
                    .ResumeLayout()
                    .EndUpdate()
                End Try
            End With
        End If

        If (_INI.SectionExists(DirView.SectionCheckError)) Then

            Dim S As INI.Section = _INI(DirView.SectionCheckError, True)

            S.INIType = INI.Typ.FixFoto

            Dim obj As Object = S.Key(DirView.SectionCheckError)

            _FolderSecurityError.Clear()
            If TypeOf obj Is INI.Key() Then
                Dim Keys() As INI.Key = DirectCast(obj, INI.Key())

                For Each K As INI.Key In Keys
                    _FolderSecurityError.Add(K.Value)
                Next
            ElseIf TypeOf obj Is INI.Key Then
                _FolderSecurityError.Add(DirectCast(obj, INI.Key).Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Einstellungen speichern und Hintergrundarbeiten beenden
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveAll()
        SaveProperties()
        _DriveChangeHandler = Nothing
        If _ThreadChangeFolder IsNot Nothing AndAlso _ThreadChangeFolder.IsAlive Then
            _ThreadChangeFolder.Abort()
        End If
    End Sub

#End Region ' LoadXMLSettings


#Region "Drive changing"

#End Region

#Region "Vista MouseUp"

    ''' <summary>
    ''' Es kann ein Ereignis eintreten, das der Maus Up bei einer Variable ausgelassen wird. Deshalb wird der Maus UP
    ''' </summary>
    ''' <remarks></remarks>
    Private _NoEventsOnce As Boolean = False

    ''' <summary>
    ''' Beim nächsten Mausklick neu einlesen
    ''' </summary>
    ''' <remarks></remarks>
    Private _RefreshOnNextMouseClick As Boolean = False

#End Region ' MouseUp


#Region "KeyPress"

    ''' <summary>
    ''' Tastaturereignis unterdrücken
    ''' </summary>
    ''' <remarks></remarks>
    Private _TastaturEventCount As Int32 = 0

    ''' <summary>
    ''' Merken, ob die Liste durch Drücken der Enter taste erreicht wurden
    ''' </summary>
    ''' <remarks></remarks>
    Private _Stop As Boolean = False

#End Region ' KeyPress


#Region "Komponente neu laden"

    ''' <summary>
    ''' Überflüssiges Maximum der Favoriten für eine kleinere Liste
    ''' </summary>
    ''' <remarks></remarks>
    Private _RecentStart As Int32 = 0

#End Region ' Komponente neu laden


#Region "Programm Daten laden und Speichern"

    ''' <summary>
    ''' Setup initalisieren
    ''' </summary>
    ''' <remarks></remarks>
    Private _INI As INI.FileBase = Nothing

    ''' <summary>
    ''' Standort für das Einstellungsarray Variable setzen und Einstellungen laden
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <CategoryAttribute("Appearance")> _
    <DescriptionAttribute("Speicherort für Einstellungen")> _
    <DefaultValue(GetType(INI.FileBase), "Nothing")> _
    Public Property PropertyFile() As INI.FileBase
        Get
            Return _INI
        End Get
        Set(ByVal Value As INI.FileBase)
            _INI = Value

            '* Einstellungen laden 
            LoadProperties()
        End Set
    End Property

#End Region


#Region "Status Update"

    Private _Status As ToolStripStatusLabel = Nothing

    <CategoryAttribute("Appearance")> _
    <DescriptionAttribute("Speicherort für Einstellungen")> _
    <DefaultValue(GetType(ToolStripStatusLabel), "Nothing")> _
    Public Property Status As ToolStripStatusLabel
        Get
            Return _Status
        End Get
        Set(ByVal Value As ToolStripStatusLabel)
            _Status = Value
            If _Status IsNot Nothing Then
                _StatusForeColor = _Status.ForeColor
            End If
        End Set
    End Property

    ''' <summary>
    ''' Normales Forecolor speichern 
    ''' </summary>
    ''' <remarks></remarks>
    Private _StatusForeColor As System.Drawing.Color

#End Region


#Region "Zugriff Überprüfen"

    ''' <summary>
    ''' Gibt an, ob Einlesefehler angezeigt werden.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ShowFaultAccess As Boolean = False

    ''' <summary>
    ''' Macht Verzeichnise aufgrund Verzeichnissicherheiten Lesbar
    ''' </summary>
    ''' <remarks></remarks>
    <CategoryAttribute("Appearance")> _
    <DescriptionAttribute("Gibt an, ob Einlesefehler angezeigt werden.")> _
    <DefaultValue(GetType(Boolean), "False")> _
    Public Property ShowFaultAccess As Boolean
        Get
            Return _ShowFaultAccess
        End Get
        Set(ByVal Value As Boolean)
            _ShowFaultAccess = Value
        End Set
    End Property

    Private _NoEvents As Boolean

    ''' <summary>
    ''' Legt fest, ob Ereignisse ausgegeben werden..
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <CategoryAttribute("Behavior")> _
    <DescriptionAttribute("Legt fest, ob Ereignisse ausgegeben werden")> _
    <DefaultValue(GetType(Boolean), "False")> _
    Public Property NoEvents() As Boolean
        Get
            Return _NoEvents
        End Get
        Set(ByVal Value As Boolean)
            _NoEvents = Value
        End Set
    End Property

#End Region  ' Zugriff Überprüfen


#Region "ContextMenu"


    ''' <summary>
    ''' Gibt an, ob beim Öffnen des Netzwerkknotens das Ganze Netzwerk nach Servern durchsucht wird
    ''' </summary>
    ''' <remarks></remarks>
    Private _NetworkAllwaysAutoRead As Boolean = False

    ''' <summary>
    ''' Gibt an, ob beim Öffnen des Netzwerkknotens das Ganze Netzwerk nach Servern durchsucht wird
    ''' </summary>
    ''' <remarks></remarks>
    <CategoryAttribute("Behavior")> _
    <DescriptionAttribute("Legt fest, ob beim Öffnen des Netzwerkknotens immer das ganze Netzwerk neu eingelesen werden soll")> _
    <DefaultValue(GetType(Boolean), "False")> _
    Public Property NetworkAllwaysAutoRead() As Boolean
        Get
            Return _NetworkAllwaysAutoRead
        End Get
        Set(ByVal Value As Boolean)
            _NetworkAllwaysAutoRead = Value
            If _NetworkAutoReadMenuItem Is Nothing = False Then
                _NetworkAutoReadMenuItem.Checked = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nun auch die Netzwerke Anzeigen lahmlegen
    ''' </summary>
    ''' <remarks></remarks>
    Private _NoExpandNetworkNode As Boolean = False

#End Region ' ContextMenu

#Region "Tempo"


    ''' <summary>
    ''' Wert gibt an, das die Layoutänderungen von alleine impliziert werden
    ''' </summary>
    ''' <remarks></remarks>
    Private _DoInit As Boolean = False

    ''' <summary>
    ''' Wert gibt an, das die Layoutänderungen von alleine impliziert werden
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DoInit() As Boolean Implements RenraRia.Initialization.Initable.DoInit
        Get
            Return _DoInit
        End Get
        Set(ByVal Value As Boolean)
            _DoInit = Value
        End Set
    End Property

#End Region ' DoInit


#Region "TreeSorting"


    ''' <summary>
    ''' Hier nur auf den linken Mausklick reagieren
    ''' </summary>
    ''' <remarks></remarks>
    Private _DragNode As TreeNode = Nothing

#End Region ' TreeSorting


#Region " Local Client Resources Language "


    ''' <summary>
    ''' Wenn die kultur gesetzt ist, gebietsspezifisch nicht abfragen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            Return If(My.Application.Culture.Name.StartsWith("de"), "de", "")
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' Neue Kultur akzeptieren und Datenformate zwischen DirView über Localization einlesen
    ''' </summary>
    ''' <param name="Culture">Ksultur</param>
    ''' <param name="Names">Namen der Resoure Data</param>
    ''' <param name="Values">Inhalt der Resoure Daten</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCultureData(ByVal Culture As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))

        '* Resources aus Datei in Array kopieren
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Neues Data übernehmen und Kultur akzeptieren
    ''' </summary>
    ''' <param name="Culture">Neue Kultur</param>
    ''' <param name="Names">NamesWerden nicht weiter benötigt, da Indizes festgelegt sind</param>
    ''' <param name="Values">neue Werte nach Kultur gefüllt</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetCultureData(ByVal Culture As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim iNames As [String]() = [Enum].GetNames(GetType(ResourceIndex))              '* Enumerierungen lesen

        Dim LocalResources As String() = GetLocalResources(Culture, Nothing)  '* ResourceInfo-Array erstellen

        For indexName As Integer = 0 To Names.GetUpperBound(0)
            Dim Index As ResourceIndex   'Enumeration ermitteln
            If [Enum].TryParse(Names(indexName), Index) Then
                LocalResources(Index) = Values(indexName)           '* Eigenes Array im richtigen Index füllen
            End If
        Next indexName
        _CurrentCultureName = Culture
        _Resources = LocalResources                                       '* Locasl von Eigenschaft übernehmen

        Return True
    End Function

    ''' <summary>
    ''' Local Resources Strings
    ''' </summary>
    ''' <remarks></remarks>

#End Region  ' Client Resources Language


#Region "DragAndDrop"

    ''' <summary>
    ''' DragAndDrop Handle
    ''' </summary>
    ''' <remarks></remarks>
    Private _DropHandler As New List(Of DragAndDropInterface)


    ''' <summary>
    ''' Prüfen, ob das DragAndDrop dadurch die gelbe Markierung hat
    ''' </summary>
    ''' <remarks></remarks>
    Private _bDragDropTreeView As Boolean = False

    ''' <summary>
    ''' Bevor das erste Mal gedroppt wird
    ''' </summary>
    ''' <remarks></remarks>
    Private _bOK_DragDrop As Boolean = False

    ''' <summary>
    ''' Datei Senden MetaData buffer
    ''' </summary>
    ''' <remarks></remarks>
    Private _MustTransfer As Boolean = False

#End Region ' DragAndDrop

#Region "Skin"

    ''' <summary>
    ''' Normales Image  Folder für Propertygrid und Favoriten optemieren
    ''' </summary>
    ''' <remarks></remarks>
    Private _NormalFolderPos As Integer = 0


#End Region ' Skin

#Region "Comparing"

    ''' <summary>
    ''' Ordner vergleichen
    ''' </summary>
    ''' <remarks></remarks>
    Private _InternSelect As Boolean = False

    ''' <summary>
    ''' Speichern und Auffrischen sind deaktiviert
    ''' </summary>
    ''' <remarks></remarks>
    Private _SaveFolderToFavorites As Boolean = True

#End Region


#Region "TreeView Event"

    ''' <summary>
    ''' Hier können wir nach langer zeit zulassen, dass er beim expandieren doppeles Füllen der Einträge klappt.
    ''' </summary>
    ''' <remarks></remarks>
    Private _ExpandBusy As Boolean = False

    ''' <summary>
    ''' Funktion zum einleisen per Hintergrundthread
    ''' </summary>
    ''' <remarks></remarks>
    Private _ThreadChangeFolder As System.Threading.Thread

    ''' <summary>
    ''' Wenn KeyUp läuft, wollen wir eigendlich gerade abbrechen, deshal werden in 
    ''' ThreadChangeFolder_Dopause alle änderungen überpringen
    ''' </summary>
    ''' <remarks></remarks>
    Private _SuppressNextKeyUp As Boolean = False

#End Region  ' TreeView Event

#Region "PortableDevices"

    ''' <summary>
    ''' Einlesen von MTP-Portable devicen
    ''' </summary>
    ''' <remarks></remarks>
    Private _PortableDevices As Boolean = False


#End Region ' PortableDevices

#Region "TreeView"

    ''' <summary>
    ''' Solllen die Dateien angezeigt werden
    ''' </summary>
    ''' <remarks></remarks>
    Private _ShowEditButton As Boolean = True


#End Region ' TreeView

#Region "Default Folders"

    Private Enum DefaultContextFolders

        Help

        _Library

        _Drives

        _Network
        _Desktop

    End Enum

#End Region ' Default Folders

#Region "Netzwerke und Server"

    ''' <summary>
    ''' Liste mit Vordefinierten Netzwerkordnern
    ''' </summary>
    ''' <remarks></remarks>
    Private _NetworkServer As New List(Of NetWorkResource.NetInfo)

    ''' <summary>
    ''' Gibt an, ob die Serverliste benutzt wird
    ''' </summary>
    ''' <remarks></remarks>
    Private _UseNetworkServerList As Boolean = False

    ''' <summary>
    ''' MenuItems dürfen nur kurz freigeschaltet werden, bevor die Anmeldemaske im Vordergrund eine andere Abfrage erschwert
    ''' </summary>
    ''' <remarks></remarks>
    Private _NetIsAvaible As Boolean = False

    ''' <summary>
    ''' Timeout für das Netzerk, um gefundene Netzeintäge zu suchen
    ''' </summary>
    ''' <remarks></remarks>
    Private _NetTimeOut As Int32 = 2000

#End Region ' Netzwerke und Server

#Region "ExtensionNode"

    ''' <summary>
    ''' Zusätzliche Knoten
    ''' </summary>
    ''' <remarks></remarks>
    Private _NodesExtensions As New List(Of DirView.ExtensionNode)

#End Region ' ExtensionNode

End Class
