Imports RenraRia.File
Imports RenraRia.Picture

''' <summary>
''' Der IPTC-Reiter des Hauptfensters: verbindet die Eingabefelder des Reiters mit den IPTC-Daten des
''' geladenen Bildes. Zu jedem Feld gehört ein Kontrollkästchen "chk" &amp; Feldname; der Feldname ist
''' der Name des IPTC-Eintrags (IPTCApplicationTag). Je nach Art des Feldes übernimmt eine der
''' Works-Klassen (SimpleTextWorks, ComboWorks, EditWorks, DateWorks, TimeWorks,
''' ListWithContainerWorks, IPTCSubjectCode, IPTCByLineGrid) das Laden, Bearbeiten und Zurückschreiben.
''' </summary>
Public Class IPTCView

    ''' <summary>Wert eines Feldes, wie er an Stapelverarbeitung und Suche weitergegeben wird.</summary>
    Public Class SheetItem
        ''' <summary>
        ''' Filled in SheetItems from the field's Works name, so it names the field rather than an
        ''' IPTC tag number.
        ''' </summary>
        Public IPTCCtrlName As String
        Public Value As String() = {}
        Public State As CheckState
    End Class

    ' Namen der Schaltflächen der IPTC-Werkzeugleiste, die Werte an Stapelverarbeitung und Suche geben
    Public Const ToolStripItemToBatch As String = "tsbIPTCToBatch"
    ''' <summary>
    ''' Both constants are compared with ClickedItem.Name in _ToolStrip_ItemClicked, so renaming
    ''' either toolbar button silently stops its event.
    ''' </summary>
    Public Const ToolStripItemToSearch As String = "tsbIPTCToSearch"

    ''' <summary>
    ''' One double-quote character, handed to the AutoComplete and to every field's
    ''' SetReplaceReferenz in InitReplace.
    ''' </summary>
    Private Const ReplaceDelimiter As String = """"

    Public Event IsDirty()
    Public Event ClearDirty()
    Public Event ChangeFileSystemAction(ByVal value As Boolean)
    Public Event KeyAction(ByVal key As Keys)
    Public Event SaveFile()
    Public Event RefreshThumb(ByVal File As FileInfo)
    Public Event RefreshAllThumb()
    Public Event RefreshThumbs(ByVal Files() As FileInfo)
    Public Event RefreshThumbsEx(ByVal Files() As FileInfo, ByVal StartIndex As Integer, ByVal EndIndex As Integer)
    Public Event ValuesForBatch(ByVal List As List(Of SheetItem))
    Public Event ValuesForSearch(ByVal List As List(Of SheetItem))

    Private ReadOnly _TabPage As TabPage
    Private ReadOnly _INI As INI.FileBase
    ''' <summary>
    ''' Every pass (View, IPTCObject, Clear, Dirty, InitFormular, SaveAll, SheetItems) walks this
    ''' list in the order the constructor added the fields.
    ''' </summary>
    Private ReadOnly _Works As New List(Of IPTCControlWorks)
    ' der IPTC-Eintrag jedes Feldes, dessen Werte es beim Anzeigen bekommt
    Private ReadOnly _Tags As New Dictionary(Of IPTCControlWorks, IPTCApplicationTag)
    ''' <summary>
    ''' Set in CreateWorks when the matching controls exist; if several fields match, the last one
    ''' found wins.
    ''' </summary>
    Private _SubjectCode As IPTCSubjectCode
    Private _Keywords As ListWithContainerWorks
    Private _AutoComplete As AutoComplete
    Private _ReplaceINI As INI.FileBase
    Private _EscapeSequences As EscapeSequence()
    Private _IPTC As IPTC
    Private _Tiff As Tiff
    Private _Picture As RenraRia.Picture.Picture
    ''' <summary>
    ''' Changed only through the Dirty property, which raises the events and updates the status
    ''' label.
    ''' </summary>
    Private _Dirty As Boolean
    Private _SelectedFiles As FileInfo() = {}
    Private _StatusDirty As ToolStripStatusLabel
    ''' <summary>
    ''' WithEvents, so assigning it in AddToolStrip is what connects _ToolStrip_ItemClicked.
    ''' </summary>
    Private WithEvents _ToolStrip As ToolStrip

    ''' <summary>
    ''' The fields must exist before InitReplace and InitFormular run, because both only walk
    ''' _Works.
    ''' </summary>
    Public Sub New(ByVal Page As TabPage, ByVal INI As INI.FileBase, ByVal AutoComplete As AutoComplete)
        _TabPage = Page
        _INI = INI
        _AutoComplete = AutoComplete
        ' Case-insensitive keys let "chkCity" find "txtcity" or "TXTCITY" alike.
        Dim Controls As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)
        CollectControls(Page, Controls)
        For Each Item As KeyValuePair(Of String, Control) In Controls
            ' The field name is the check box name minus "chk", e.g. "chkCity" gives "City", which
            ' then looks up "txtCity", "cmbCity" and so on.
            If Not (TypeOf Item.Value Is CheckBox AndAlso Item.Key.StartsWith("chk", StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim Works As IPTCControlWorks = CreateWorks(Item.Key.Substring(3), DirectCast(Item.Value, CheckBox), Controls)
            If Works Is Nothing Then Continue For
            ' Fields report changes and key presses back here; Works_Dirty turns the view dirty
            ' and Works_Key forwards the key as KeyAction.
            Works.AddDirtyEventSub(AddressOf Works_Dirty)
            Works.AddKeysEventSub(AddressOf Works_Key)
            _Works.Add(Works)
        Next
        InitSequences()
        InitReplace()
        InitFormular()
    End Sub

    ''' <summary>
    ''' Walks the whole control tree depth first; when two controls share a name, the first one
    ''' reached is kept and later ones are ignored.
    ''' </summary>
    Private Shared Sub CollectControls(ByVal Parent As Control, ByVal Controls As Dictionary(Of String, Control))
        For Each Child As Control In Parent.Controls
            If Not String.IsNullOrEmpty(Child.Name) AndAlso Not Controls.ContainsKey(Child.Name) Then Controls.Add(Child.Name, Child)
            CollectControls(Child, Controls)
        Next
    End Sub

    ' Sucht zum Feld das Eingabefeld und seine Schaltflächen und legt die passende Works-Klasse an.
    Private Function CreateWorks(ByVal Field As String, ByVal Check As CheckBox, ByVal Controls As Dictionary(Of String, Control)) As IPTCControlWorks
        ' Returns Nothing for an unknown name, so each TypeOf test below is simply False when a
        ' control is missing.
        Dim Found = Function(Name As String) As Control
                        Dim Result As Control = Nothing
                        Controls.TryGetValue(Name, Result)
                        Return Result
                    End Function
        Dim Tag As IPTCApplicationTag
        ' When the name is not a tag, Tag stays 0 and HasTag is False; the field is still built
        ' but never receives IPTC data in View.
        Dim HasTag As Boolean = [Enum].TryParse(Of IPTCApplicationTag)(Field, True, Tag)
        Dim Works As BaseWorks = Nothing

        ' The branches are tried in order and the first match decides; the grid is itself the
        ' field and returns early, with no tag number and no _Tags entry, since View fills it from
        ' ByLine and ByLineTitle.
        If TypeOf Found("grd" & Field) Is IPTCByLineGrid Then
            Dim Grid As IPTCByLineGrid = DirectCast(Found("grd" & Field), IPTCByLineGrid)
            Grid.CheckBox = Check
            Return Grid
        ElseIf TypeOf Found("lst" & Field) Is VelmeLix AndAlso TypeOf Found("tree" & Field) Is WPCheckTreeView Then
            _SubjectCode = New IPTCSubjectCode(DirectCast(Found("lst" & Field), VelmeLix), DirectCast(Found("tree" & Field), WPCheckTreeView), TryCast(Found("btn" & Field & "Del"), Button), Check)
            Works = _SubjectCode
        ElseIf TypeOf Found("lst" & Field) Is VelmeLix AndAlso Field.Equals("SubjectCode", StringComparison.OrdinalIgnoreCase) Then
            Return Nothing
        ElseIf TypeOf Found("usc" & Field) Is VelmeLixWithCategorizedFavorites Then
            _Keywords = New ListWithContainerWorks(DirectCast(Found("usc" & Field), VelmeLixWithCategorizedFavorites), Check)
            Works = _Keywords
        ElseIf TypeOf Found("dat" & Field) Is WPDateTimePicker Then
            ' Only these four time tags use TimeWorks; any other date picker, including one on a
            ' field that is not a tag (Tag = 0), uses DateWorks.
            If Tag = IPTCApplicationTag.TimeCreated OrElse Tag = IPTCApplicationTag.ReleaseTime OrElse Tag = IPTCApplicationTag.ExpirationTime OrElse Tag = IPTCApplicationTag.DigitalCreationTime Then
                Works = New TimeWorks(DirectCast(Found("dat" & Field), WPDateTimePicker), Check)
            Else
                Works = New DateWorks(DirectCast(Found("dat" & Field), WPDateTimePicker), Check)
            End If
        ElseIf TypeOf Found("txt" & Field) Is TextBox AndAlso TypeOf Found("btn" & Field & "Edit") Is Button AndAlso
               (TypeOf Found("cmb" & Field) Is ComboBox OrElse TypeOf Found("cmb" & Field & "Favorit") Is ComboBox) Then
            ' Feld mit Favoritenliste: die Liste heißt "cmb" & Feld oder "cmb" & Feld & "Favorit", ihr
            ' Hinzufügen-Knopf "btn" & Feld & "Add" oder "btn" & Feld & "Save"
            Dim Favorites As ComboBox = If(TryCast(Found("cmb" & Field), ComboBox), DirectCast(Found("cmb" & Field & "Favorit"), ComboBox))
            ' "Add" is preferred over "Save"; if neither exists, AddButton is Nothing.
            Dim AddButton As Button = If(TryCast(Found("btn" & Field & "Add"), Button), TryCast(Found("btn" & Field & "Save"), Button))
            Works = New EditWorks(DirectCast(Found("txt" & Field), TextBox), Check, DirectCast(Found("btn" & Field & "Edit"), Button), Favorites,
                                  AddButton, TryCast(Found("btn" & Field & "Del"), Button), _INI)
        ElseIf TypeOf Found("txt" & Field) Is TextBox Then
            Works = New SimpleTextWorks(DirectCast(Found("txt" & Field), TextBox), Check)
        ElseIf TypeOf Found("txtcmb" & Field) Is ComboBox Then
            Works = New ComboWorks(DirectCast(Found("txtcmb" & Field), ComboBox), Check, TryCast(Found("btn" & Field & "Add"), Button), TryCast(Found("btn" & Field & "Del"), Button))
        ElseIf TypeOf Found("cmb" & Field) Is ComboBox Then
            Works = New ComboWorks(DirectCast(Found("cmb" & Field), ComboBox), Check)
        End If

        If Works Is Nothing OrElse Not HasTag Then Return Works
        ' The tag number is the enum's byte value in the Application record, e.g. City becomes its
        ' numeric tag.
        Works.SetIPTCTagNr(IPTCRecord.Application, CByte(Tag))
        _Tags(Works) = Tag
        Return Works
    End Function

#Region "Data"

    ''' <summary>Zeigt die IPTC-Daten des Bildes in den Feldern.</summary>
    Public Sub View(ByVal Picture As RenraRia.Picture.Picture)
        ' Kept so View(True) can reload the same picture after saving.
        _Picture = Picture
        If Picture Is Nothing Then
            Clear(True)
            Return
        End If
        ' A new IPTC object on each call, so data from the previously shown picture is dropped.
        _IPTC = New IPTC(Picture.IPTCObject, _EscapeSequences)
        _Tiff = Picture.ExifObject
        For Each Works As IPTCControlWorks In _Works
            ' BeginUpdate and EndUpdate bracket the reload, and Finally ends the update even if
            ' loading throws.
            Works.BeginUpdate()
            Try
                Works.Clear()
                ' The reference must be set before tags are added and loaded, because the field
                ' reads and later writes through _IPTC and _Tiff.
                SetReference(Works)
                Dim Tag As IPTCApplicationTag
                If _Tags.TryGetValue(Works, Tag) Then
                    For Each Found As IPTCTag In _IPTC.Tag(IPTCRecord.Application, CByte(Tag))
                        Works.AddIPTCTag(Found)
                    Next
                ElseIf TypeOf Works Is IPTCByLineGrid Then
                    ' By-line names and titles are fed together, names first, so the grid can pair
                    ' them.
                    For Each Found As IPTCTag In _IPTC.Tag(IPTCApplicationTag.ByLine).Concat(_IPTC.Tag(IPTCApplicationTag.ByLineTitle))
                        Works.AddIPTCTag(Found)
                    Next
                End If
                Works.LoadFromIPTC(True)
            Finally
                Works.EndUpdate()
            End Try
        Next
        ' The setter returns early when the view is already clean, so field flags are only reset
        ' and ClearDirty only raised if something was dirty.
        Dirty = False
    End Sub

    ''' <summary>
    ''' Liest die Felder nach dem Speichern neu ein (Reload) oder setzt nur die Änderungsmarken zurück.
    ''' </summary>
    Public Sub View(ByVal Reload As Boolean)
        If Reload AndAlso _Picture IsNot Nothing Then
            View(_Picture)
        Else
            Dirty = False
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the concrete type; a field of any other type gets no reference.
    ''' </summary>
    Private Sub SetReference(ByVal Works As IPTCControlWorks)
        If TypeOf Works Is BaseWorks Then
            DirectCast(Works, BaseWorks).SetIPTCReferenz(_IPTC, _Tiff)
        ElseIf TypeOf Works Is IPTCByLineGrid Then
            DirectCast(Works, IPTCByLineGrid).SetIPTCReferenz(_IPTC, _Tiff)
        End If
    End Sub

    ''' <summary>Schreibt die Felder in die IPTC-Daten und gibt sie zum Speichern im Bild zurück.</summary>
    Public Function IPTCObject() As Binary
        ' Without a viewed picture a fresh IPTC object is created, so the fields still have
        ' somewhere to write.
        If _IPTC Is Nothing Then _IPTC = New IPTC(_EscapeSequences)
        For Each Works As IPTCControlWorks In _Works
            ' Set again because _IPTC may have just been replaced above.
            SetReference(Works)
            Works.SaveToIPTC()
        Next
        Return _IPTC.Data
    End Function

    ''' <summary>
    ''' With ClearData False only the shown values go; with True the fields' data and the picture
    ''' references go too.
    ''' </summary>
    Public Sub Clear(ByVal ClearData As Boolean)
        For Each Works As IPTCControlWorks In _Works
            If ClearData Then Works.ClearData()
            Works.Clear()
        Next
        If ClearData Then
            _IPTC = Nothing
            _Tiff = Nothing
            _Picture = Nothing
        End If
        Dirty = False
    End Sub

    Public Sub ClearSelection()
        For Each Works As IPTCControlWorks In _Works
            Works.ClearSelection()
        Next
    End Sub

    Public Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(value As Boolean)
            If _Dirty = value Then Return ' only a change is told: View sets False at each tab choice, where a ClearDirty cleared the main window's own changes (a new Exif)
            _Dirty = value
            If value Then
                RaiseEvent IsDirty()
            Else
                ' Each field's own flag is reset before ClearDirty is raised.
                For Each Works As IPTCControlWorks In _Works
                    Works.Dirty = False
                Next
                RaiseEvent ClearDirty()
            End If
            ' The status label shows "+" while there are unsaved changes and is empty otherwise.
            If _StatusDirty IsNot Nothing Then _StatusDirty.Text = If(value, "+", "")
        End Set
    End Property

    ''' <summary>Die Felder sind nur bei einem Bild mit schreibbaren Metadaten bedienbar.</summary>
    Public Property EnableControl As Boolean
        Get
            ' Reads only the first child, relying on the setter having given all children the same
            ' state.
            Return _TabPage.Controls.Count > 0 AndAlso _TabPage.Controls(0).Enabled
        End Get
        Set(value As Boolean)
            For Each Child As Control In _TabPage.Controls
                Child.Enabled = value
            Next
        End Set
    End Property

    Public Sub SelectFiles(ByVal Files() As FileInfo)
        ' Nothing becomes an empty array, so later readers never see Nothing.
        _SelectedFiles = If(Files, New FileInfo() {})
    End Sub

    Private Sub Works_Dirty(ByVal Value As Boolean, ByVal Works As IPTCControlWorks)
        ' A field can only make the view dirty; a field reporting False never cleans it.
        If Value AndAlso Not _Dirty Then Dirty = True
    End Sub

    Private Sub Works_Key(ByVal Key As Keys, ByVal Works As IPTCControlWorks)
        RaiseEvent KeyAction(Key)
    End Sub

    ' Werte aller Felder mit ihrem Zustand für Stapelverarbeitung und Suche
    Private Function SheetItems() As List(Of SheetItem)
        Dim Items As New List(Of SheetItem)
        For Each Works As IPTCControlWorks In _Works
            ' Fields that are not BaseWorks are cast to Control for their name, as the by-line
            ' grid is.
            Dim Name As String = If(TypeOf Works Is BaseWorks, DirectCast(Works, BaseWorks).Name, DirectCast(Works, Control).Name)
            Items.Add(New SheetItem With {.IPTCCtrlName = Name, .Value = Works.GetValues(), .State = Works.CheckState})
        Next
        Return Items
    End Function

    Private Sub _ToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _ToolStrip.ItemClicked
        Select Case e.ClickedItem.Name
            Case ToolStripItemToBatch
                RaiseEvent ValuesForBatch(SheetItems())
            Case ToolStripItemToSearch
                RaiseEvent ValuesForSearch(SheetItems())
        End Select
    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Assigning the WithEvents field attaches the toolbar's ItemClicked to this view.
    ''' </summary>
    Public Sub AddToolStrip(ByVal ToolStrip As ToolStrip, ByVal IPTCToolStrip As ToolStrip)
        _ToolStrip = IPTCToolStrip
    End Sub

    Public Sub AddStatus(ByVal StatusDirty As ToolStripStatusLabel)
        _StatusDirty = StatusDirty
    End Sub

    Public Function AutoCompleteControl() As AutoComplete
        Return _AutoComplete
    End Function

    ' Abschnitt der Einstellungen des Reiters in der Einstellungsdatei
    Private ReadOnly Property SettingsSection As String
        Get
            ' A tab page named "tabIPTC" gives the section "tabIPTC.IPTC".
            Return _TabPage.Name & ".IPTC"
        End Get
    End Property

    ''' <summary>Liest die Einstellungen der Felder (Favoriten, Listen) neu ein.</summary>
    Public Sub InitFormular()
        If _INI Is Nothing Then Return
        ' Created first so that every field's Load receives a section.
        _INI.SectionAddIfNotExist(SettingsSection, False)
        Dim Section As INI.Section = _INI.Item(SettingsSection, True)
        For Each Works As IPTCControlWorks In _Works
            Works.Load(Section)
        Next
    End Sub

    Public Sub SaveAll()
        If _INI Is Nothing Then Return
        Dim Section As INI.Section = _INI.Item(SettingsSection, True)
        For Each Works As IPTCControlWorks In _Works
            Works.Save(Section)
        Next
        SaveLastKeyWords()
        ' Marks the settings file changed so it is written later.
        _INI.IsChanged = True
    End Sub

    ''' <summary>Merkt sich die Stichwörter des zuletzt gezeigten Bildes.</summary>
    Public Sub SaveLastKeyWords()
        If _INI Is Nothing OrElse _Keywords Is Nothing Then Return
        ' Keywords are joined with ";", e.g. {"Berlin", "Night"} gives "Berlin;Night"; a list of
        ' Nothing stores an empty string.
        _INI.Item(SettingsSection, True).Key("LastKeyWords") = String.Join(";", If(_Keywords.List, New String() {}))
    End Sub

    Public Sub InitSequences()
        _EscapeSequences = AppFunctions.IPTCEscapeSequences()
    End Sub

    Public ReadOnly Property SubjectCodesDataFile As String
        Get
            ' The subject code field's own file wins; otherwise IPTCSubjectCodes.txt in the
            ' settings folder is used.
            If _SubjectCode IsNot Nothing AndAlso Not String.IsNullOrEmpty(_SubjectCode.DataFile) Then Return _SubjectCode.DataFile
            Return System.IO.Path.Combine(AppFunctions.PropertyPath(), "IPTCSubjectCodes.txt")
        End Get
    End Property

    ''' <summary>Abschnitt der Autotexte, die die Felder anbieten.</summary>
    Public Property INIReplaceSection As String = ""

    ''' <summary>Die Datei der Autotexte (Replace\ReplaceDefault.txt im Einstellungsordner).</summary>
    Public Function GetINIReplace() As INI.FileBase
        If _ReplaceINI Is Nothing Then
            Dim FileName As String = System.IO.Path.Combine(AppFunctions.PropertyPath(), "Replace", "ReplaceDefault.txt")
            Try
                ' A missing file is created, directory included, before it is opened.
                If Not System.IO.File.Exists(FileName) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(FileName))
                    Dim NewFile As New INI.FileBase()
                    NewFile.Create(FileName)
                End If
                _ReplaceINI = New INI.FileBase(FileName)
                _ReplaceINI.SectionAddIfNotExist("IPTCReplaceStrings", False) ' a fresh file lacks it: the options and the autotext dialog take it as the file's second section
            Catch ex As Exception
                ' The error is logged and Nothing returned; _ReplaceINI stays Nothing, so the next
                ' call tries again.
                AppFunctions.ProtokollAppendText(FileName & ": " & ex.Message)
                Return Nothing
            End Try
        End If
        Return _ReplaceINI
    End Function

    ''' <summary>Liest die Autotexte neu ein und gibt sie den Feldern.</summary>
    Public Sub InitReplace()
        ' Clearing the cache forces GetINIReplace to read the file again.
        _ReplaceINI = Nothing
        Dim ReplaceINI As INI.FileBase = GetINIReplace()
        Dim Section As INI.Section = Nothing
        ' INIReplaceSection is empty until set, so the section looked up is the one named "".
        If ReplaceINI IsNot Nothing Then Section = ReplaceINI.Item(INIReplaceSection, True)
        ' Without a section the AutoComplete passed to the constructor is kept.
        If Section IsNot Nothing Then _AutoComplete = New AutoComplete(Section, ReplaceDelimiter)
        For Each Works As IPTCControlWorks In _Works
            ' Every field gets the current AutoComplete, even when Section is Nothing.
            Works.SetReplaceReferenz(_AutoComplete, Section, ReplaceDelimiter)
        Next
    End Sub

#End Region

End Class
