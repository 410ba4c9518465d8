' Shows a borderless popup list of suggestions under a ComboBox or TextBox and completes the text
' the user types there. Init (from an INI section) or InitExif (from a fixed, localized list)
' fills the item list, and Start or AutoText opens the popup. While it is open, the key and text
' events of the wrapped edit control narrow the list by the typed prefix, show the rest of the
' selected entry as a selection, and finally insert the entry's Value. Stop then unhooks
' everything. The shared localization part loads the localized labels once per type and lets an
' ILocalizationResource caller read or replace them.
Imports RenraRia.Localization
Imports RenraRia.Dialog.Routinen.MouseAction

Public Class AutoComplete
    Implements ILocalizationResource

#Region "Vars"

    ''' <summary>
    ''' Shared across all instances; it is set when the shared resources are first loaded and used
    ''' again whenever the culture is changed.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Set to True by Start and back to False by Stop, so it tells whether the popup is currently
    ''' attached to an edit control.
    ''' </summary>
    Public Active As Boolean = False
    ''' <summary>
    ''' Set to True by Start; nothing in this class sets it back to False.
    ''' </summary>
    Public UserActive As Boolean = False

    ''' <summary>
    ''' Raised at the start of Stop, before the source references are cleared, so a handler can
    ''' still read ControlName.
    ''' </summary>
    Public Event Dirty()

    ''' <summary>
    ''' Marks the start and end of a searchable token in AutoText; KeyPress also uses its first
    ''' character as a key that confirms the selection.
    ''' </summary>
    Private mv_Delimiter As String
    ''' <summary>
    ''' The full, unfiltered set of entries; the ListBox only ever shows this list or a subset of it
    ''' filtered by FilterItems.
    ''' </summary>
    Private mv_List As List(Of INIListItem)
    Private WithEvents mv_SourceForm As Form
    ''' <summary>
    ''' Declared WithEvents, so assigning it in Start wires up its TextChanged, Leave and key
    ''' handlers, and setting it to Nothing in Stop unhooks them.
    ''' </summary>
    Private WithEvents mv_SourceControl As EditControl
    Private mv_SourceCtrl As Control
    ''' <summary>
    ''' Text index where the search text starts, taken from the selection start when the popup
    ''' opens; insertion and search extraction are measured from here.
    ''' </summary>
    Private mv_CursorPos As Integer
    Private mv_SelLength As Integer
    Private mv_sSearch As String
    ''' <summary>
    ''' Set by the KeyPress paths that refilter the list, so that the next TextChanged selects the
    ''' first remaining item.
    ''' </summary>
    Private mv_ChangedByHandledKey As Boolean = False
    ''' <summary>
    ''' Selection saved when the owner form is deactivated (for example by a click into the popup
    ''' list); -1 means nothing is saved.
    ''' </summary>
    Private mv_TempSelStart As Integer = -1
    Private mv_TempSelLength As Integer = -1
    ''' <summary>
    ''' Set by a mouse click on the list so that the following SelectedIndexChanged inserts the
    ''' entry and closes the popup.
    ''' </summary>
    Private mv_TempClick As Boolean = False
    Private mv_SuppressEnter As Boolean = True

    ''' <summary>
    ''' CS_DROPSHADOW, (&h00020000): Adds a drop shadow effect to a window 
    ''' </summary>
    ''' <remarks></remarks>
    Private Const CS_DROPSHADOW As Integer = &H20000

#End Region

#Region "Resources"

    ''' <summary>
    ''' The order of these members is used as the index into _Resources and must match the order of
    ''' the built-in arrays in GetLocalResources.
    ''' </summary>
    Public Enum ResourceIndex
        WildcardStar
        Software
        Artist
        DateTimeOriginal
        [Date]
        Time
        Copyright1
        Copyright2
        ImageDescription
        CameraOwnerName
        BodySerialNumber
        LensSpecification
        LensMake
        LensModel
        LensSerialNumber
        FocalLengthIn35mmFilm
        ye
        ye2
        mo
        da
        nmo
        nda
        we
        y
        q
    End Enum

    ''' <summary>
    ''' Shared initializers run in the order they are written, so this one has to stay above
    ''' _Resources, whose initializer reads it.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = gdo("")

    ''' <summary>
    ''' Has no initializer on purpose: the _Resources initializer below writes it ByRef, and an
    ''' initializer placed later would overwrite that value.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    Private Shared _Resources As String() = GetLocalResources()

#End Region

#Region "Constructors"

    Public Sub New()
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
    End Sub

    Public Sub New(section As INI.Section, sDelimiter As String)
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
        Init(section, sDelimiter)
    End Sub

    ''' <summary>
    ''' Copies the given items into a new list. The INIListItem objects themselves are shared with
    ''' the caller, and the ListBox is filled at once, so no Init call is needed.
    ''' </summary>
    Protected Sub New(items As List(Of INIListItem), sDelimiter As String)
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
        mv_Delimiter = sDelimiter
        mv_List = New List(Of INIListItem)
        mv_List.AddRange(items)
        ' Füllen der ListBox
        With ListAutoComplete
            .BeginUpdate()
            .Items.Clear()
            .Items.AddRange(mv_List.ToArray)
            .DisplayMember = gdo("JŢɯͤ")
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' The Static flag belongs to each instance and makes sure the detach runs only once, and only
    ''' on a disposing call.
    ''' </summary>
    Protected Sub DetachMouseWheelRedirector(ByVal disposing As Boolean)
        Static Detached As Boolean = False
        If disposing AndAlso Not Detached Then
            MouseWheelRedirector.DetachByForm(Me)
            Detached = True
        End If
    End Sub

#End Region

#Region "Localization"

    ''' <summary>
    ''' Get all resources for a spezifiy culture
    ''' </summary>
    ''' <param name="lang">The language to get the resources for.</param>
    ''' <returns>All Resources of a spezifiy CultureInfo as string()</returns>
    Public Shared Function GetLocalResources(lang As String, ByRef CultureName As String) As String()
        ' Only the first two characters of the culture name are compared, so every regional
        ' variant of a language gets the same built-in set; any other language falls through to
        ' Case Else.
        Select Case Strings.Left(lang, 2)
            Case gdo("fŤ")
                ' Namen in der gleichen Reihenfolge wie in ResourceIndex, nicht alphabetisch!
                GetLocalResources = {
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""),
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo("NŢɪͳ"), gdo(""), gdo("Hūɭͣѵ"), gdo("Wţɦ"),
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo("")}
                ' Writes the chosen culture back through the ByRef parameter; callers that only
                ' want the array pass Nothing here.
                CultureName = gdo("fŤ")
            Case Else
                ' Namen in der gleichen Reihenfolge wie in ResourceIndex, nicht alphabetisch!
                GetLocalResources = {
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""),
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo(""), gdo("]Ŧɣͳ"), gdo(""), gdo(""), gdo("Gţɸ"),
                    gdo(""), gdo(""), gdo(""), gdo(""), gdo("")}
                CultureName = gdo("")
        End Select
    End Function

    ''' <summary>
    ''' Runs once, as the initializer of _Resources. Values from a language resource section are
    ''' laid over the built-in defaults; when there is no localization base or no section for the
    ''' culture, the built-in array is used unchanged.
    ''' </summary>
    Private Shared Function GetLocalResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim section As INI.Section
        Dim lang As String = My.Application.Culture.Name
        If _LocalizationBase Is Nothing Then
            ' The ByRef argument sets _CurrentCultureName to the culture the built-in array was
            ' picked for, not to the full culture name.
            GetLocalResources = GetLocalResources(lang, _CurrentCultureName)
        Else
            section = _LocalizationBase.LoadResourceDataSection(lang, _ResourceClassName)
            If section Is Nothing Then
                GetLocalResources = GetLocalResources(lang, _CurrentCultureName)
            Else
                _CurrentCultureName = lang
                ' Resource keys are matched by the ResourceIndex member names, and the built-in
                ' array for the same culture supplies every value the section does not define.
                GetLocalResources = LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lang, Nothing))
            End If
        End If
    End Function

    Public Shared Function ResourceNames() As String()
        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        ' The same two culture names that the Select Case in GetLocalResources tells apart.
        Return {gdo("fŤ"), gdo("")}
    End Function

    ''' <summary>
    ''' Until a culture has been set or loaded, the answer is worked out from the application
    ''' culture with the same two-letter test used by GetLocalResources.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith(gdo("fŤ")) Then
                Return gdo("fŤ")
            End If
            Return gdo("")
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' A section found for the requested culture makes that exact name the current culture;
    ''' otherwise the built-in array is used and the culture name comes from its ByRef result.
    ''' </summary>
    Private Sub SetCurrentCultureName(value As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim section As INI.Section
        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(value, _ResourceClassName)
            If section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(value, Nothing))
                _CurrentCultureName = value
                Return
            End If
        End If
        _Resources = GetLocalResources(value, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' The cultureName argument is not read; the data returned is always that of the currently
    ''' loaded resources.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef names() As String, ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' A copy is handed out so that the caller cannot change the shared array in place.
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Begins from the built-in defaults of the culture and overwrites only the entries whose name
    ''' parses as a ResourceIndex member; unknown names are skipped. Values must have at least as
    ''' many elements as names.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, names() As String, Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim index As ResourceIndex
        Dim resources As String()
        Dim i As Integer
        resources = GetLocalResources(cultureName, Nothing)
        For i = 0 To names.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(names(i), index) Then
                resources(index) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = resources
        Return True
    End Function

#End Region

#Region "Autoservice Klasse"

    ''' <summary>
    ''' Rebuilds the list from scratch. A Nothing section leaves the list empty, and the ListBox
    ''' then shows no items.
    ''' </summary>
    Public Sub Init(section As INI.Section, sDelimiter As String)
        mv_Delimiter = sDelimiter
        Dim KeyList As INI.Key()
        ' Füllen der ListBox
        With ListAutoComplete
            .BeginUpdate()
            .Items.Clear()
            mv_List = Nothing
            mv_List = New List(Of INIListItem)
            If section IsNot Nothing Then
                KeyList = section.Keys()
                For i As Integer = 0 To KeyList.GetUpperBound(0)
                    ' Each key gives one entry whose Key is the key name wrapped in the delimiter.
                    ' Characters 255 and 254 in the stored value are replaced before the value is
                    ' kept.
                    mv_List.Add(New INIListItem(KeyList(i).Name, Replace(Replace(KeyList(i).Value, Chr(255), gdo(ChrW(12))), Chr(254), gdo(ChrW(11))), True, mv_Delimiter))
                Next
            End If
            .Items.AddRange(mv_List.ToArray)
            .DisplayMember = gdo("JŢɯͤ")
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Builds a fixed list whose keys are localized labels from _Resources and whose values are
    ''' fixed strings. It depends on the shared resources already being loaded and leaves the
    ''' delimiter as it is.
    ''' </summary>
    Public Sub InitExif()
        ' Füllen der ListBox
        With ListAutoComplete
            .BeginUpdate()
            .Items.Clear()
            mv_List = Nothing
            mv_List = New List(Of INIListItem)
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.WildcardStar), gdo("&ĨȤ"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.Software), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.Artist), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.DateTimeOriginal), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.[Date]), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.Time), gdo("#őɭͮѧԤ"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.Copyright1), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.Copyright2), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.ImageDescription), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.CameraOwnerName), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.BodySerialNumber), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.LensSpecification), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.LensMake), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.LensModel), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.LensSerialNumber), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.FocalLengthIn35mmFilm), gdo(""), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.ye), gdo("!źɧ̤"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.ye2), gdo(" Žɦ̰Ф"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.mo), gdo("!Ůɭ̤"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.da), gdo("!ŧɣ̤"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.nmo), gdo(" ŪɮͭФ"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.nda), gdo(" ŪɧͣФ"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.we), gdo("!Ŵɧ̤"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.y), gdo("&ŻȤ"), True, gdo("")))
            mv_List.Add(New INIListItem(gdo("") & _Resources(ResourceIndex.q), gdo("&ųȤ"), True, gdo("")))
            .Items.AddRange(mv_List.ToArray)
            .DisplayMember = gdo("JŢɯͤ")
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Does nothing unless the control is a ComboBox or a TextBox. The popup is placed directly
    ''' under the control and is at least 200 pixels wide; for example, a 150-pixel control gets a
    ''' 200-pixel popup.
    ''' </summary>
    Public Sub Start(ByVal ownerForm As Form, ByVal sourceCtrl As Control, Optional SuppressEnter As Boolean = True)
        Dim cb As ComboBox
        Dim tbw As WPTextBox
        Dim txt As System.Windows.Forms.TextBox
        cb = TryCast(sourceCtrl, ComboBox)
        tbw = TryCast(sourceCtrl, WPTextBox)
        txt = TryCast(sourceCtrl, System.Windows.Forms.TextBox)
        If cb IsNot Nothing OrElse txt IsNot Nothing Then
            mv_SuppressEnter = SuppressEnter
            ' Positionieren der Form
            Me.Location = sourceCtrl.PointToScreen(New Point(0, sourceCtrl.Height))
            If sourceCtrl.Width < 200 Then
                Me.Width = 200
            Else
                Me.Width = sourceCtrl.Width
            End If

            Active = True
            UserActive = True
            ' A ComboBox is wrapped first, then a WPTextBox, then a plain TextBox; this order
            ' decides which EditControl wrapper a control gets if it matches more than one cast.
            If cb Is Nothing = False Then mv_SourceControl = New ComboControl(cb) _
                Else If tbw Is Nothing = False Then mv_SourceControl = New WPTextControl(tbw) _
                Else If txt Is Nothing = False Then mv_SourceControl = New TextControl(txt)
            mv_SourceCtrl = sourceCtrl
            ' Mausrad auf die ListAutoComplete übertragen
            MouseWheelRedirector.Attach(ListAutoComplete)
            Dim _SourceControl As EditControl = mv_SourceControl
            With _SourceControl
                .MouseWheelRedirectorAttach = True
                ' Werte als Optimierung in einer Hilfsvariable feststellen (alle TextControl-Properties greifen direkt auf das TextBox-Objekt zu)
                mv_CursorPos = .SelectionStart
                mv_SelLength = .SelectionLength
                ' Form anzeigen
                Me.Owner = ownerForm
                Me.Show()
                ' Assigned only after Show, so a Deactivate of the owner raised while the popup is
                ' being shown is not handled and does not overwrite the temporary selection.
                mv_SourceForm = ownerForm
                sourceCtrl.Select()
                ownerForm.Activate()
                ' Cursorposition wiederherstellen
                .SelectionStart = mv_CursorPos
                .SelectionLength = mv_SelLength
            End With

            ' Suchstring feststellen 
            ' Füllen der ListBox
            With ListAutoComplete
                .BeginUpdate()
                .Items.Clear()
                ' A selection (such as the one AutoText sets) is used as the search prefix; with
                ' no selection the whole list is shown.
                If mv_SelLength > 0 Then
                    Try : mv_sSearch = mv_SourceControl.SelectedText : Catch : mv_sSearch = "" : End Try
                    .Items.AddRange(mv_List.FindAll(AddressOf FilterItems).ToArray)
                Else
                    .Items.AddRange(mv_List.ToArray)
                End If

                ' Selecting the first item raises SelectedIndexChanged, which fills the rest of
                ' that entry into the edit control as a selection.
                If .Items.Count >= 1 Then .SelectedIndex = 0

                .EndUpdate()
            End With

            ResizeAndMove()
        End If
    End Sub

    ''' <summary>
    ''' The order matters: Dirty is raised and focus is returned while the references still exist,
    ''' and only then are the WithEvents fields cleared, which unhooks their handlers.
    ''' </summary>
    Public Sub [Stop]()

        RaiseEvent Dirty()

        mv_SourceControl.Select()

        Try
            mv_SourceForm.Activate()
        Catch
        End Try

        mv_SourceControl.MouseWheelRedirectorAttach = False
        mv_SourceControl = Nothing
        mv_SourceCtrl = Nothing
        mv_SourceForm = Nothing

        ' Reset temp. selection
        mv_TempSelStart = -1
        mv_TempSelLength = -1
        mv_TempClick = False

        Me.Hide()
        Active = False

    End Sub

    ''' <summary>
    ''' With no argument it reuses the control of the open popup and does nothing if there is none.
    ''' Controls of any other type are ignored.
    ''' </summary>
    Public Sub AutoText(Optional ByVal SourceControl As Control = Nothing)
        Dim SourceEdit As EditControl
        Dim tbw As WPTextBox
        tbw = TryCast(SourceControl, WPTextBox)
        If tbw Is Nothing = False Then
            SourceEdit = New WPTextControl(tbw)
        ElseIf TypeOf SourceControl Is System.Windows.Forms.TextBox Then
            SourceEdit = New TextControl(DirectCast(SourceControl, System.Windows.Forms.TextBox))
        ElseIf TypeOf SourceControl Is ComboBox Then
            SourceEdit = New ComboControl(DirectCast(SourceControl, ComboBox))
        ElseIf SourceControl Is Nothing Then
            SourceEdit = mv_SourceControl
            If SourceEdit Is Nothing Then Exit Sub
            SourceControl = mv_SourceCtrl
        Else
            Exit Sub
        End If

        ' nur einen Suchstring verwenden (wenn etwas markiert ist, dann diesen Suchstring verwenden)
        With SourceEdit
            ' wenn kein String markiert ist, den Text um den Delimiter vor dem Cursor als Suchstring verwenden
            Dim StartPos As Integer
            Dim EndPos As Integer
            ' Example with delimiter "%", text "ab %Da" and the caret at 6: InStrRev finds "%" at
            ' 4, no earlier "%" exists, and InStr finds none after it. The search becomes
            ' Mid(text, 4, 3) = "%Da", and the selection is set to start 3 with length 3.
            If .SelectedText.Length = 0 And .SelectionStart > 0 Then
                Dim sFullString As String
                sFullString = .Text
                StartPos = InStrRev(sFullString, mv_Delimiter, .SelectionStart, CompareMethod.Text)
                ' No delimiter before the caret means there is no token to complete, so the popup
                ' is not opened.
                If StartPos = 0 Then Exit Sub
                EndPos = StartPos
                If StartPos > 1 Then
                    StartPos = InStrRev(sFullString, mv_Delimiter, StartPos - 1, CompareMethod.Text)
                    If StartPos = 0 Then
                        StartPos = EndPos
                        EndPos = InStr(StartPos + 1, sFullString, mv_Delimiter, CompareMethod.Text)
                    End If
                Else
                    StartPos = EndPos
                    EndPos = InStr(StartPos + 1, sFullString, mv_Delimiter, CompareMethod.Text)
                End If
                ' When a closing delimiter exists, the search runs up to and includes it;
                ' otherwise it runs from the opening delimiter up to the caret.
                If EndPos > 0 Then
                    .SelectionStart = StartPos - 1
                    mv_sSearch = Mid(sFullString, StartPos, EndPos - StartPos + 1)
                Else
                    mv_sSearch = Mid(sFullString, StartPos, .SelectionStart + 1 - StartPos)
                End If
                .SelectionStart = StartPos - 1
                .SelectionLength = mv_sSearch.Length
            End If
        End With

        ' Start takes the selection set above as its anchor and search text; if nothing was
        ' selected, it opens at the caret with the full list.
        Start(SourceControl.FindForm, SourceControl)

    End Sub

    Public ReadOnly Property ControlName As String
        Get
            If mv_SourceControl IsNot Nothing Then
                Return mv_SourceControl.Name
            End If
            Return gdo("")
        End Get
    End Property

    Public Property Delimiter As String
        Get
            Return mv_Delimiter
        End Get
        Set(value As String)
            ' A null or empty value is ignored and the previous delimiter is kept.
            If String.IsNullOrEmpty(value) Then Return
            mv_Delimiter = value
        End Set
    End Property

#End Region

#Region "INIListItem Klasse"
    ''' <summary>
    ''' One suggestion: Key is what typed text is compared against and what is shown while typing,
    ''' Value is what gets inserted, and Name (Key, a fixed separator and Value) is what the list
    ''' displays.
    ''' </summary>
    Public Class INIListItem

        Public View As Boolean = False

        Private mv_Name As String

        Public Value As String
        Public Key As String

        Public Sub New()
        End Sub

        Public Sub New(Name As String)
            mv_Name = Name
            Value = gdo("")
            View = False
        End Sub

        ''' <param name="Value">Wert des Eintrags in der INI-Datei (Bsp.: Deutschland)</param>
        ''' <param name="View">Legt fest ob der Eintrag angezeigt werden soll oder nicht</param>
        Public Sub New(Name As String, Value As String, Optional View As Boolean = True, Optional wildcard As String = "")
            ' With a wildcard such as "%" and the name "Date", Key becomes "%Date%".
            Me.Key = wildcard & Name & wildcard
            mv_Name = Me.Key & gdo("!") & Value
            Me.Value = Value
            Me.View = View
        End Sub

        Public Property Name As String
            Get
                Name = mv_Name
            End Get
            Set(ByVal Value As String)
                mv_Name = Value
            End Set
        End Property

        ''' <summary>
        ''' A case-sensitive prefix test against Name; it stores the result in View and also returns
        ''' it.
        ''' </summary>
        Public Function TestString(ByVal S As String) As Boolean
            Select Case Strings.Left(Me.Name, S.Length) = S
                Case True : Me.View = True
                Case Else : Me.View = False
            End Select
            TestString = Me.View
        End Function

        ''' <summary>
        ''' Matches items whose Name starts with this item's name, ignoring case, so an instance can
        ''' serve as a Predicate for List.FindAll.
        ''' </summary>
        Public Function FindAll(ByVal item As INIListItem) As Boolean
            FindAll = (InStr(1, item.Name, mv_Name, CompareMethod.Text) = 1)
        End Function

        Public Overrides Function ToString() As String
            Return mv_Name
        End Function

    End Class
#End Region

#Region "EditControl-Window-Handling"

    ''' <summary>
    ''' Adds the drop shadow class style to the popup window.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            With cp
                .ClassStyle = .ClassStyle Or CS_DROPSHADOW
            End With
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' wird ausgelöst, wenn sich der Text des EditControls ändert.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mv_SourceControl_TextChanged(sender As Object, e As EventArgs) Handles mv_SourceControl.TextChanged

        ' Only reacts after a key that KeyPress handled, so that after the list is refiltered the
        ' first match is selected and its remainder is filled in.
        If mv_ChangedByHandledKey Then
            With ListAutoComplete.Items
                If .Count > 0 Then ListAutoComplete.SelectedIndex = 0
            End With
            mv_ChangedByHandledKey = False
        End If
    End Sub

    ''' <summary>
    ''' Moving focus out of the edit control closes the popup.
    ''' </summary>
    Private Sub mv_SourceControl_Leave(sender As Object, e As EventArgs) Handles mv_SourceControl.Leave
        Me.Stop()
    End Sub

    ''' <summary>
    ''' fertigt die Eigenschaft __SelectedIndex__ der __ListAutoComplete__ - Eigenschaft ab zum bearbeiten des Indexes
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ListAutoComplete_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListAutoComplete.SelectedIndexChanged
        ' Any exception here is caught and ignored, so a failure while filling in the text leaves
        ' the popup open rather than raising an error.
        Try
            If mv_SourceControl Is Nothing Then Exit Sub
            Dim VonLinks As Integer
            Dim x As Integer
            With mv_SourceControl
                If ListAutoComplete.SelectedIndex > -1 Then
                    ' After a click into the list, the owner form is activated again and the
                    ' selection saved on Deactivate is restored before the entry is filled in.
                    If mv_TempSelStart > -1 Then
                        VonLinks = mv_TempSelStart
                        mv_SourceForm.Activate()
                        mv_SourceControl.SelectionStart = mv_TempSelStart
                        mv_SourceControl.SelectionLength = mv_TempSelLength
                    Else
                        mv_TempSelStart = -1
                        mv_TempSelLength = -1
                        VonLinks = .SelectionStart
                    End If

                    ' Die Markierung durch den Rest des ausgewählten Eintrags ersetzen
                    x = VonLinks - mv_CursorPos
                    If x > -1 Then
                        .Text = Strings.Left(.Text, .SelectionStart) & Mid(DirectCast(ListAutoComplete.SelectedItem, INIListItem).Key, x + 1) & Mid(.Text, .SelectionStart + .SelectionLength + 1)
                        .SelectionStart = VonLinks
                        .SelectionLength = RangeInt(DirectCast(ListAutoComplete.SelectedItem, INIListItem).Key.Length - x, 0, .Text.Length)
                    End If
                End If

                ' A mouse click ends the session at once: the entry is inserted and the popup
                ' closes.
                If mv_TempClick Then
                    mv_TempClick = False
                    InsertString(gdo(""))
                    Me.Stop()
                End If
            End With
        Catch : End Try
    End Sub

    ''' <summary>
    ''' fertigt die Eigenschaft __PreviewKeyDown__ der __ListAutoComplete__ - Eigenschaft ab zum festlegen auf *KeyData* __Keys[9]__ - Tab
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mv_SourceControl_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles mv_SourceControl.PreviewKeyDown
        ' Tab is caught in PreviewKeyDown, before focus moves on, so the selected entry is
        ' inserted first.
        Select Case e.KeyData
            Case Keys.Tab
                InsertString(gdo(""))
                Me.Stop()
        End Select
    End Sub

    ''' <summary>
    ''' fertigt die Eigenschaft __KeyDown__ der __ListAutoComplete__ - Eigenschaft ab für Pfeiltasten (oben, rechts, unten, links), Esc, Del, Enter, Space und Strg+Space
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mv_SourceControl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles mv_SourceControl.KeyDown
        ' Listbox Items durchklicken
        With ListAutoComplete
            Select Case e.KeyData
                Case Keys.Down
                    ' With an empty list NewIndex becomes -1, which clears the selection. Up and
                    ' Down reach the handled and suppressed lines at the end, so the caret in the
                    ' edit control does not move.
                    Dim NewIndex As Integer = .SelectedIndex + 1
                    If NewIndex >= .Items.Count Then NewIndex = .Items.Count - 1
                    .SelectedIndex = NewIndex
                Case Keys.Up
                    If .Items.Count > 0 Then
                        Dim NewIndex As Integer = .SelectedIndex - 1
                        If NewIndex < 0 Then NewIndex = 0
                        .SelectedIndex = NewIndex
                    End If
                ' Removes only the suggested remainder (the current selection), keeps the caret
                ' where it was, and closes the popup.
                Case Keys.Escape, Keys.Delete
                    Dim oldPos As Integer
                    With mv_SourceControl
                        oldPos = .SelectionStart
                        .Text = Strings.Left(.Text, .SelectionStart) & Mid(.Text, .SelectionStart + .SelectionLength + 1)
                        .SelectionStart = oldPos
                        .SelectionLength = 0
                    End With
                    Me.Stop()
                ' Arrow keys close the popup and are passed on to the edit control unchanged.
                Case Keys.Right, Keys.Left
                    Me.Stop()
                    Exit Sub
                ' The key is not suppressed, so the space is typed after the inserted value.
                Case Keys.Space
                    Me.InsertString(gdo(""))
                    Me.Stop()
                    Exit Sub
                Case Keys.Enter
                    Me.InsertString(gdo(""))
                    ' When SuppressEnter is False, Enter still reaches the control or form after
                    ' the value has been inserted.
                    If mv_SuppressEnter Then
                        e.SuppressKeyPress = True
                        e.Handled = True
                    End If
                    Me.Stop()
                    Exit Sub
                Case Keys.Control Or Keys.Space
                    Me.InsertString(gdo(""))
                    e.SuppressKeyPress = True
                    e.Handled = True
                    Me.Stop()
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
        End With
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' fertigt die Eigenschaft __KeyPress__ der __ListAutoComplete__ - Eigenschaft ab zur Filterung aller Sonderzeichen und eventuell Texteingabe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mv_SourceControl_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles mv_SourceControl.KeyPress
        Dim SelLength As Integer
        Select Case e.KeyChar
            ' CChar uses only the first character of the delimiter. These keys and the punctuation
            ' below are marked handled at the end of the method, so the control does not type them
            ' again.
            Case CChar(mv_Delimiter), ChrW(13)
                InsertString(gdo(""))
                Me.Stop()
                e.KeyChar = Nothing
            Case ","c, ";"c, "."c, ":"c, "-"c, "_"c, "!"c, "="c
                ' The punctuation character is inserted directly after the entry's Value, and then
                ' the popup closes.
                InsertString(e.KeyChar.ToString())
                Me.Stop()
            ' Backspace widens the selection one character to the left and refilters with the
            ' shortened prefix. Example: anchor 3, selection start 6 length 3 becomes start 5
            ' length 4, and the search becomes Mid(text, 4, 2). The key is not handled, so the
            ' control itself deletes the widened selection.
            Case ChrW(8)
                With ListAutoComplete
                    .BeginUpdate()
                    .Items.Clear()
                    With mv_SourceControl
                        If .SelectionStart > 0 Then
                            SelLength = .SelectionLength
                            .SelectionStart = .SelectionStart - 1
                            .SelectionLength = SelLength + 1
                        End If
                    End With
                    If mv_SourceControl.Text.Length > 0 Then
                        mv_sSearch = Mid(mv_SourceControl.Text, RangeInt(mv_CursorPos + 1, 1, mv_SourceControl.Text.Length), RangeInt(mv_SourceControl.SelectionStart - mv_CursorPos, 0, mv_SourceControl.Text.Length))
                        .Items.AddRange(mv_List.FindAll(AddressOf FilterItems).ToArray)
                    Else
                        .Items.AddRange(mv_List.ToArray)
                    End If
                    ResizeAndMove()
                    .EndUpdate()
                End With
                mv_ChangedByHandledKey = True
                ' Once the deletion reaches the anchor there is nothing left to search, so the
                ' popup closes.
                If mv_SourceControl.SelectionStart <= mv_CursorPos Then
                    Me.Stop()
                End If
                Exit Sub
            Case Else
                With ListAutoComplete
                    .BeginUpdate()
                    .Items.Clear()
                    If mv_SourceControl.Text.Length > 0 Then
                        ' The search is the text typed since the anchor plus the new key. Example:
                        ' anchor 3, text "ab %Da", caret 6, key "t" gives "%Da" & "t" = "%Dat".
                        mv_sSearch = Mid(mv_SourceControl.Text, RangeInt(mv_CursorPos + 1, 1, mv_SourceControl.Text.Length), RangeInt(mv_SourceControl.SelectionStart - mv_CursorPos, 0, mv_SourceControl.Text.Length)) & e.KeyChar
                        .Items.AddRange(mv_List.FindAll(AddressOf FilterItems).ToArray)
                    Else
                        .Items.AddRange(mv_List.ToArray)
                    End If
                    ' The old suggested remainder is deleted here; the typed character itself is
                    ' left for the control to insert, which is why this branch exits before the
                    ' handled flag is set.
                    mv_SourceControl.SelectedText = gdo("")
                    ResizeAndMove()
                    .EndUpdate()
                End With
                mv_ChangedByHandledKey = True
                Exit Sub
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Merkt sich die Auswahl im EditControl, wenn die Form den Fokus verliert.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mv_SourceForm_Deactivate(sender As Object, e As EventArgs) Handles mv_SourceForm.Deactivate
        ' Saves the selection while focus moves to the popup, so that SelectedIndexChanged can
        ' restore it.
        mv_TempSelStart = mv_SourceControl.SelectionStart
        mv_TempSelLength = mv_SourceControl.SelectionLength
    End Sub

    Private Sub ListAutoComplete_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListAutoComplete.MouseClick
        mv_TempClick = True
    End Sub

    ''' <summary>
    ''' Keeps the popup under the edit control while the owner form is moved.
    ''' </summary>
    Private Sub mv_SourceForm_Move(sender As Object, e As EventArgs) Handles mv_SourceForm.Move
        ' Positionieren der Form
        Me.Location = mv_SourceControl.PointToScreen(New Point(0, mv_SourceControl.Height))
    End Sub

    ''' <summary>
    ''' Clamps i to the range min to max, so that Mid gets a valid start and length.
    ''' </summary>
    Private Function RangeInt(ByVal i As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        If i < min Then Return min
        If i > max Then Return max
        Return i
    End Function

    Private Function FilterItems(ByVal item As INIListItem) As Boolean
        ' Case-insensitive prefix match on Key. An empty search matches every item, because InStr
        ' returns the start position for an empty search string.
        Return (InStr(1, item.Key, mv_sSearch, CompareMethod.Text) = 1)
    End Function

    ''' <summary>
    ''' Replaces everything from the anchor up to the end of the selection with the entry's Value
    ''' plus the given text, and puts the caret after it. Example: anchor 3, Value "2024" and an
    ''' empty argument put the caret at 7. Without a selected entry nothing changes.
    ''' </summary>
    Private Sub InsertString(Optional ByVal delimitor As String = "")
        If ListAutoComplete.SelectedIndex = -1 Then Exit Sub
        Dim NewCursorPos As Integer
        Dim OldCursorPos As Integer

        ' Zuerst die Position hinter der Markierung vermerken,
        ' dann den Eintrag aus der Listbox einfügen und den Cursor dahinter setzen

        Dim SourceEdit As EditControl = mv_SourceControl
        With SourceEdit
            OldCursorPos = .SelectionStart + .SelectionLength
            .Text = Strings.Left(.Text, mv_CursorPos) & DirectCast(ListAutoComplete.SelectedItem, INIListItem).Value & delimitor & Mid(.Text, OldCursorPos + 1)
            NewCursorPos = mv_CursorPos + DirectCast(ListAutoComplete.SelectedItem, INIListItem).Value.Length + delimitor.Length
            .SelectionStart = NewCursorPos
        End With

    End Sub

    ''' <summary>
    ''' Only the height is changed: it fits up to 7 items, and larger lists scroll. Example: 3 items
    ''' of height 15 give 45 plus the border offsets of the form and the list.
    ''' </summary>
    Private Sub ResizeAndMove()
        ' Formgröße fordern
        Dim FormHeightOffset As Int32 = Me.Height - ClientRectangle.Height
        ' Listboxöhe fordern
        Dim ListHeightOffset As Int32 = ListAutoComplete.Height - ListAutoComplete.ClientRectangle.Height
        ' Listboxitem-Höhe fordern
        Dim ItemHeight As Int32 = ListAutoComplete.ItemHeight
        ' Anzahl Items
        Dim ItemCount As Int32 = ListAutoComplete.Items.Count

        ' Sollten mehr als 7 Items in der Listbox vorhanden sein, wird sie nur noch 7 Items groß
        ' Solange sie kleiner als 7 Items ist, vergrößert sie sich dementsprechend
        If ItemCount > 7 Then
            Me.Height = ItemHeight * 7 + FormHeightOffset + ListHeightOffset
        Else
            Me.Height = ItemHeight * ListAutoComplete.Items.Count + FormHeightOffset + ListHeightOffset
        End If
    End Sub

    ''' <summary>
    ''' Kopiert ein Objekt vom Typ AutoComplete.
    ''' </summary>
    ''' <returns>Eine Kopie dieses Objekts</returns>
    Public Function Clone() As AutoComplete
        ' The new instance gets its own list holding the same INIListItem objects, with the same
        ' delimiter; it is not attached to any control.
        Return New AutoComplete(mv_List, mv_Delimiter)
    End Function

#End Region

End Class
