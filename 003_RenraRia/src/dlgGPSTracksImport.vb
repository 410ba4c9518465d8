' Imports a GPS track file into a GPS database kept under the data path and split by year, manages
' up to 32 numbered camera favorite sets, and shows the stored years and days in a sectioned grid.
' OnLoad reads the dialog settings, opens the camera data and favorites INI files, makes sure the
' database directory exists and builds the grid with ApplyDB. Picking a file in
' btnImportOpen_Click or calling Import chooses an importer and fills in the date range.
' btnAddImport_Click turns the selected favorites into a camera-group bitmask, writes the tracks
' within that range and rebuilds the grid. All user texts come from the shared _Resources array,
' indexed by ResourceIndex, and records of a day are only read when its grid section is expanded.
Imports RenraRia

Public Class dlgGPSTracksImport
    Implements Localization.ILocalizationResource

    ''' <summary>
    ''' Opened in OnLoad only when Camera.data exists, otherwise it stays Nothing;
    ''' btnCameraChange_Click takes the list of cameras to choose from out of its section names.
    ''' </summary>
    Protected _CameraData As INI.FileBase = Nothing
    ''' <summary>
    ''' Each section of this file is one camera favorite, holding a CameraGroupNumber key and a
    ''' CameraGroupName key array; the list box items are these section objects themselves.
    ''' </summary>
    Protected _CameraFavorites As INI.FileBase = Nothing
    ''' <summary>
    ''' Set in OnLoad to the "gpsdb" folder under the data path; every GPSBase opened by this dialog
    ''' is rooted here.
    ''' </summary>
    Protected _DBBaseDir As String

    ''' <summary>
    ''' Importer of the file chosen last; btnAddImport_Click returns at once while this is still
    ''' Nothing.
    ''' </summary>
    Protected _Import As GPS.Import.Import

#Region "ILocalizationResource"

#Region "Resource functions"

    ''' <summary>
    ''' Built-in strings chosen by the first two letters of the culture name: "de" gives the German
    ''' array and writes "de" to DefaultCultureName, any other name gives the English array and
    ''' writes "". Both arrays must keep the order and count of ResourceIndex, because callers index
    ''' them with its values.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef DefaultCultureName As String) As String()
        ' For "de-AT" the first two letters are "de"; a name shorter than two characters is
        ' compared as it stands and falls to the English case.
        Select Case Microsoft.VisualBasic.Strings.Left(cultureName, 2)
#Region "Culture DE"
            Case "de" : DefaultCultureName = "de"
                Return New String() {"Alle Dateien (*.*)|*.*", _
                    "Die Datenbank-Verzeichnis konnte nicht angelegt werden", _
                    "Maximal können 32 Kamera-Favoritensätze erzeugt werden.", _
                    "Wollen Sie wirklich folgende Kamera-Favoriten löschen:", _
                    "Das Importdatei konnte nicht identifiziert werden", _
                    "Datensätze", _
                    "von", _
                    "bis", _
                    "Der Import wurde vom Benutzer abgebrochen.", _
                    "Der Importvorgang ist abgeschlossen. Es wurden {0} Datensätze importiert.", _
                    "Fehler: ", _
                    "Fotos je gewählter Kamera", _
                    "Kamera", _
                    "Laden eines Datenaches gescheitert.", _
                    "Wollen Sie wirklich das gewählt Datenjahr löschen?", _
                    "Mit dem Löschen des Jahres {0} werden auch die zugehörigen Bilder gelöscht", _
                    "Zeitdatenbasis"}
#End Region
            Case Else
#Region "Culture EN"
                DefaultCultureName = ""
                Return New String() {"All files (*.*)|*.*", _
                    "The database directory could not be created", _
                    "A maximum of 32 camera favorite sets can be created.", _
                    "Is it truly your intend to delete the following camera favorites:", _
                    "The import file cnnot be identified", _
                    "Records", _
                    "From", _
                    "To", _
                    "The users canceled the import process.", _
                    "The import process finished of {0} records.", _
                    "Error ", _
                    "Photo´s of the camera group", _
                    "Camera", _
                    "Loading dataset failed.", _
                    "Is it truly your intend to delete the selected year?", _
                    "It the year is deleted, the associated pictures will be removed as well.", _
                    "Time database"}
#End Region
        End Select
    End Function

#End Region

#Region "Local Resources"

    ''' <summary>
    ''' The values are positions in the resource arrays, and the member names are the keys passed
    ''' with the localization section and exchanged in GetCultureData and SetCultureData, so
    ''' renaming a member changes which stored text it picks up.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        AllFiles = 0
        DataBaseDirCannotCreate = 1
        OnlyMax32Favorites = 2
        AskDeleteFavorites = 3
        ImportFileCannotBeIdentified = 4
        Records = 5
        From = 6
        Till = 7
        ImportCanceled = 8
        RecordsImported = 9
        [Error] = 10
        Groups = 11
        Group = 12
        ErrorOnDataSetLoad = 13
        DeleteFollowingData = 14
        DataDeletedWith = 15
        DataBase = 16
    End Enum

    ''' <summary>
    ''' This empty class name is the one passed to LoadResourceDataSection, both here and through
    ''' GetResourceClassName.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once during shared initialization; GetLocalizedResources also sets _LocalizationBase
    ''' and _CurrentCultureName while doing so.
    ''' </summary>
    Private Shared _Resources() As String = GetLocalizedResources()
    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

    ''' <summary>
    ''' Takes the language resource from the localization base and looks for a section for the
    ''' application culture. If one is found, the culture is recorded and the array is built from
    ''' that section, with the enum names and the built-in strings passed along. Otherwise the
    ''' built-in strings are returned.
    ''' </summary>
    Private Shared Function GetLocalizedResources() As String()
        _LocalizationBase = Localization.LocalizationBase.LanguageResource

        Dim currentCultureName = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim localeSect = _LocalizationBase.LoadResourceDataSection(currentCultureName, _ResourceClassName)
            If localeSect IsNot Nothing Then
                _CurrentCultureName = currentCultureName

                Return Localization.LanguageResourceBase.LoadLocalizationFromSection(localeSect, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(currentCultureName, Nothing))
            End If
        End If

        ' Passing _CurrentCultureName ByRef lets GetLocalResources store "de" or "" there, so the
        ' recorded culture matches the built-in array returned.
        Return GetLocalResources(currentCultureName, _CurrentCultureName)

    End Function

    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

#End Region


#Region "ILocalizationResource"

    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' The two cultures with built-in strings, where "" stands for the English fallback.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    ''' <summary>
    ''' Returns the culture recorded by the last load or set; before any is recorded it applies the
    ''' same "de" prefix rule as GetLocalResources.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        End If

        If My.Application.Culture.Name.StartsWith("de") Then
            Return "de"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Hands out the enum names and a copy of the current texts in the same order; returns True in
    ''' every case.
    ''' </summary>
    Private Function GetCultureData(ByVal cultureName As String, _
                ByRef ResourceNames() As String, _
                ByRef Values() As String) _
                As Boolean Implements Localization.ILocalizationResource.GetCultureData

        ResourceNames = System.Enum.GetNames(GetType(ResourceIndex))

        If _Resources IsNot Nothing Then
            ' Clone gives the caller its own array, so changing entries there leaves _Resources
            ' untouched.
            Values = CType(_Resources.Clone(), String())
        Else
            Dim current = GetCurrentCultureName()
            Values = GetLocalResources(current, Nothing)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in strings of newCultureName and overwrites each entry whose name
    ''' parses as a ResourceIndex member; names that don't parse are skipped. For example, names
    ''' {"Records", "Foo"} with values {"Rows", "x"} set entry 5 to "Rows" and ignore "Foo". Values
    ''' must have at least as many elements as ResourceNames.
    ''' </summary>
    Private Function SetCultureData(ByVal newCultureName As String, _
                ByVal ResourceNames() As String, _
                ByVal Values() As String) _
                As Boolean Implements Localization.ILocalizationResource.SetCultureData

        Dim ResIndex As ResourceIndex
        Dim data = GetLocalResources(newCultureName, Nothing)

        Dim names = System.Enum.GetNames(GetType(ResourceIndex))

        For i As Integer = 0 To ResourceNames.GetUpperBound(0)
            If System.Enum.TryParse(ResourceNames(i), ResIndex) Then
                data(ResIndex) = Values(i)
            End If
        Next

        ' Culture and texts are replaced together, so later lookups see the new culture's merged
        ' strings.
        _CurrentCultureName = newCultureName
        _Resources = data

        Return True
    End Function

    ''' <summary>
    ''' Same path as GetLocalizedResources but for the given culture: a matching localization
    ''' section wins and records the culture; without a section, or when loading from it yields
    ''' Nothing, the built-in strings are used.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
        If Section IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = CultureName
                Exit Sub
            End If
        End If
        ' The ByRef argument leaves "de" or "" in _CurrentCultureName, matching the built-in array
        ' chosen.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

#End Region

    ' Abschnitt und Schlüssel der Einstellungen des Dialogs und der Kamera-Favoriten
    Private NotInheritable Class Section
        ''' <summary>
        ''' Name of the section in the application property file that holds this dialog's settings.
        ''' </summary>
        Public Const key As String = "dlgGPSTracksImport"
    End Class

    ''' <summary>
    ''' Key names within that section and within each favorite section; MessageBoxName is handed to
    ''' every message box this dialog shows.
    ''' </summary>
    Private NotInheritable Class Key
        Public Const FullRowToggle As String = "FullRowToggle"
        Public Const CameraGroupName As String = "CameraGroupName"
        Public Const CameraGroupNumber As String = "CameraGroupNumber"
        Public Const MessageBoxName As String = "dlgGPSTracksImport"
    End Class

#Region "Class BaseData"

    ''' <summary>
    ''' Tree of years, day indexes and record positions that DisplayText renders as text. At each
    ''' level an entry marked complete stands for the whole year or day and takes no finer entries.
    ''' </summary>
    Private Class BaseData

        Public Years As New List(Of Year)

        ''' <summary>
        ''' A new year is created complete. For an existing year the setter sees the same value and
        ''' marks it complete: year 2020 holding two day entries loses both after AddYear(2020).
        ''' </summary>
        Public Sub AddYear(ByVal yr As Integer)
            Dim ind = Years.FindIndex(Function(v) v.YearNumber = yr)
            If ind = -1 Then
                Years.Add(New Year(yr))
            Else
                Years(ind).YearNumber = yr
            End If
        End Sub

        ''' <summary>
        ''' Adds a whole day. An unknown year is created with just this day, marked complete; a
        ''' known year passes the day on to Year.AddIndex.
        ''' </summary>
        Public Sub AddIndex(ByVal yr As Integer, ByVal indx As GPS.BaseIndex)
            Dim ind = Years.FindIndex(Function(v) v.YearNumber = yr)
            If ind = -1 Then
                Years.Add(New Year(yr, indx))
            Else
                Years(ind).AddIndex(indx)
            End If
        End Sub

        ''' <summary>
        ''' Adds a single record position of a day; an unknown year is created with one partial day
        ''' entry holding that position.
        ''' </summary>
        Public Sub AddIndex(ByVal yr As Integer, ByVal indx As GPS.BaseIndex, ByVal recPos As Integer)
            Dim ind = Years.FindIndex(Function(v) v.YearNumber = yr)
            If ind = -1 Then
                Years.Add(New Year(yr, indx, recPos))
            Else
                Years(ind).AddRecord(indx, recPos)
            End If
        End Sub

#Region "Class Year"

        Public Class Year

            ''' <summary>
            ''' Once True, AddIndex and AddRecord are ignored and the day list stays empty.
            ''' </summary>
            Protected _IsCompleteDB As Boolean = False
            Protected _BaseList As New List(Of IndexRef)

            ''' <summary>
            ''' Only this constructor creates a year that is complete from the start.
            ''' </summary>
            Public Sub New(ByVal yr As Integer)
                _Year = yr
                _IsCompleteDB = True
            End Sub

            Public Sub New(ByVal yr As Integer, ByVal indx As GPS.BaseIndex)
                _Year = yr
                _BaseList.Add(New IndexRef(indx))
            End Sub

            Public Sub New(ByVal yr As Integer, ByVal indx As GPS.BaseIndex, ByVal recPos As Integer)
                _Year = yr
                _BaseList.Add(New IndexRef(indx, recPos))
            End Sub

            Protected _Year As Integer = -1
            ''' <summary>
            ''' The setter ignores the value while the year is complete or when the value is
            ''' negative. A value equal to the current year marks it complete and clears its days.
            ''' Any other value is taken only while _Year is still -1, and every constructor sets
            ''' _Year, so Year(2020, idx) stays 2020 when set to 2021.
            ''' </summary>
            Public Property YearNumber As Integer
                Get
                    Return _Year
                End Get
                Set(ByVal value As Integer)
                    If _IsCompleteDB Then
                        Return
                    End If

                    If value < 0 Then
                        Return
                    End If

                    If _Year = value Then
                        _IsCompleteDB = True
                        _BaseList.Clear()
                    End If

                    If _Year > -1 Then
                        Return
                    End If

                    _Year = value
                End Set
            End Property

            ''' <summary>
            ''' One-way switch: setting False is ignored, and setting True clears the days.
            ''' </summary>
            Public Property CompleteDB As Boolean
                Get
                    Return _IsCompleteDB
                End Get
                Set(ByVal value As Boolean)
                    If Not value Then
                        Return
                    End If

                    _IsCompleteDB = True
                    _BaseList.Clear()
                End Set
            End Property

            ''' <summary>
            ''' Ignored for a complete year. A day already present, compared with BaseIndex.Equals,
            ''' gets the new index and is marked complete; otherwise a complete entry is added.
            ''' </summary>
            Public Sub AddIndex(ByVal Index As GPS.BaseIndex)

                If _IsCompleteDB Then
                    Return
                End If

                Dim ind = _BaseList.FindIndex(Function(v) v.BaseIndex.Equals(Index))
                If ind = -1 Then
                    _BaseList.Add(New IndexRef(Index))
                Else
                    _BaseList(ind).SetIndex(Index)
                End If

            End Sub

            ''' <summary>
            ''' Ignored for a complete year; adds the position to a matching day, or adds a new
            ''' partial entry holding it.
            ''' </summary>
            Public Sub AddRecord(ByVal Index As GPS.BaseIndex, ByVal RecPos As Integer)
                If _IsCompleteDB Then
                    Return
                End If

                Dim ind = _BaseList.FindIndex(Function(v) v.BaseIndex.Equals(Index))
                If ind = -1 Then
                    _BaseList.Add(New IndexRef(Index, RecPos))
                Else
                    _BaseList(ind).AddRecord(RecPos)
                End If
            End Sub

            ''' <summary>
            ''' Returns the live list, which DisplayText sorts in place.
            ''' </summary>
            Public ReadOnly Property Indicies() As List(Of IndexRef)
                Get
                    Return _BaseList
                End Get
            End Property

        End Class

#End Region

#Region "Class IndexRef"

        ''' <summary>
        ''' One day index that is either complete or carries the positions of the records selected
        ''' from it.
        ''' </summary>
        Public Class IndexRef

            Public RecordPositions As New List(Of Integer)

            ''' <summary>
            ''' Partial entry holding its first record position.
            ''' </summary>
            Public Sub New(ByVal baseIndex As GPS.BaseIndex, ByVal RecPos As Integer)
                _BaseIndex = baseIndex
                RecordPositions.Add(RecPos)
            End Sub

            ''' <summary>
            ''' Complete entry with no positions.
            ''' </summary>
            Public Sub New(ByVal baseIndex As GPS.BaseIndex)
                _IsCompleteIndex = True
                _BaseIndex = baseIndex
            End Sub

            Protected _IsCompleteIndex As Boolean = False
            ''' <summary>
            ''' One-way switch like Year.CompleteDB; setting True empties RecordPositions.
            ''' </summary>
            Public Property CompleteIndex As Boolean
                Get
                    Return _IsCompleteIndex
                End Get
                Set(ByVal value As Boolean)
                    If Not value Then
                        Return
                    End If

                    _IsCompleteIndex = True
                    RecordPositions.Clear()
                End Set
            End Property

            ''' <summary>
            ''' Ignored for a complete entry; duplicate positions are kept.
            ''' </summary>
            Public Sub AddRecord(ByVal RecPos As Integer)
                If _IsCompleteIndex Then
                    Return
                End If

                RecordPositions.Add(RecPos)
            End Sub

            ''' <summary>
            ''' Replaces the index and marks the entry complete; RecordPositions is left as it is,
            ''' and DisplayText doesn't print positions of complete entries.
            ''' </summary>
            Public Sub SetIndex(ByVal baseIndex As GPS.BaseIndex)
                _IsCompleteIndex = True
                _BaseIndex = baseIndex
            End Sub

            Protected _BaseIndex As GPS.BaseIndex
            Public ReadOnly Property BaseIndex As GPS.BaseIndex
                Get
                    Return _BaseIndex
                End Get
            End Property

        End Class

#End Region


        ''' <summary>
        ''' Lists the 1-based numbers of the set bits, each followed by a dot: value 5 (bits 0 and
        ''' 2) gives "1.3.".
        ''' </summary>
        Private Function CalcCameragroups(ByVal values As UInteger) As String
            Dim tmp As New System.Text.StringBuilder
            For i As Integer = 0 To 31
                ' 2 ^ i is a Double; for i up to 31 the value fits a UInteger exactly, so CUInt
                ' gives the single-bit mask.
                If (values And CUInt(2 ^ i)) <> 0 Then
                    tmp.Append((i + 1).ToString & ".")
                End If
            Next
            Return tmp.ToString.Trim(" "c, ","c)
        End Function

        ''' <summary>
        ''' Sorts years ascending and each year's days by DayOfYear, then writes one line per
        ''' complete year; for a partial year it writes a heading line followed by a line per day.
        ''' Partial days add a count line and their sorted positions. The final Trim removes CR and
        ''' LF characters at both ends.
        ''' </summary>
        Public Function DisplayText() As String

            ' This comparer never returns 0; AddYear and both AddIndex overloads search for the
            ' year before adding one, so no year number occurs twice.
            Years.Sort(Function(a, b)
                           If a.YearNumber < b.YearNumber Then
                               Return -1
                           Else
                               Return 1
                           End If
                       End Function)

            Dim ret As New System.Text.StringBuilder
            For i As Integer = 0 To Years.Count - 1

                With Years(i)
                    If .CompleteDB Then
                        ret.AppendLine(String.Concat(_Resources(ResourceIndex.DataBase), " ", Years(i).YearNumber, " ", Years(i).YearNumber, ""))
                        Continue For
                    End If

                    ret.AppendLine(String.Concat(_Resources(ResourceIndex.From), " ", _Resources(ResourceIndex.DataBase), " ", Years(i).YearNumber, " ", Years(i).YearNumber, ""))

                    .Indicies.Sort(Function(a, b)
                                       Dim c = a.BaseIndex.DayOfYear
                                       Dim d = b.BaseIndex.DayOfYear
                                       If c = d Then
                                           Return 0
                                       ElseIf c < d Then
                                           Return -1
                                       Else
                                           Return 1
                                       End If
                                   End Function)

                    For k As Integer = 0 To .Indicies.Count - 1
                        With .Indicies(k)
                            If .CompleteIndex Then
                                ' The record count is the index length divided by the marshalled
                                ' size of GPS.Record. The date is 1 January plus DayOfYear days:
                                ' DayOfYear 31 in 2020 prints 1 February 2020.
                                ret.AppendLine(String.Concat("####", _Resources(ResourceIndex.Group), " ", CalcCameragroups(.BaseIndex.CameraGroups), " - ", CStr(New Date(Years(i).YearNumber, 1, 1).AddDays(.BaseIndex.DayOfYear)), " = ", .BaseIndex.Length \ Runtime.InteropServices.Marshal.SizeOf(GetType(GPS.Record)), " ", _Resources(ResourceIndex.Records)))
                                Continue For
                            End If

                            ret.AppendLine(String.Concat("####", _Resources(ResourceIndex.From), " ", _Resources(ResourceIndex.Group), " ", CalcCameragroups(.BaseIndex.CameraGroups), " - ", CStr(New Date(Years(i).YearNumber, 1, 1).AddDays(.BaseIndex.DayOfYear))))

                            ' Sorted in place, so the positions are printed in ascending order.
                            .RecordPositions.Sort()
                            ret.AppendLine("########" & _Resources(ResourceIndex.Records) & ": " & .RecordPositions.Count)

                            ' Positions are laid out ten to a row: each row starts with ten spaces
                            ' and later numbers are separated by dots. With twelve positions the
                            ' first row holds ten and a second row holds two.
                            Dim rowCounter = 0
                            For j As Integer = 0 To .RecordPositions.Count - 1
                                If rowCounter = 10 Then
                                    rowCounter = 0
                                    ret.AppendLine()
                                    ret.Append(New String(" "c, 10))
                                ElseIf rowCounter = 0 Then
                                    ret.Append(New String(" "c, 10))
                                Else
                                    ret.Append(".")
                                End If

                                ret.Append(.RecordPositions(j).ToString)

                                rowCounter += 1
                            Next
                            ret.AppendLine()

                        End With
                    Next

                End With
            Next

            Return ret.ToString.Trim(vbCrLf.ToCharArray)
        End Function

    End Class

#End Region

#Region "Overrides/Event-Handlers/Constructor"

    ''' <summary>
    ''' These two handlers are attached here with AddHandler rather than with Handles clauses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler btnYearDelete.Click, AddressOf btnYearDelete_Click
        AddHandler grdData.LoadSectionData, AddressOf grdData_LoadSectionData
    End Sub

    ''' <summary>
    ''' Runs after the base load in this order: help namespace, saved grid setting, camera files,
    ''' favorites list, database directory, grid build with ApplyDB, and date picker limits.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        With AppFunctions.PropertyFile()
            ' The full-row toggle is read only when the dialog section exists; otherwise the grid
            ' keeps its designer value.
            If .SectionExists(Section.key) Then
                With .Item(Section.key, True)
                    grdData.ToggleFullRowClick = .KeyExt(Key.FullRowToggle, False)
                End With
            End If
        End With

        ' Both camera files sit in the "data" subfolder of the data path.
        Dim _CameraDataPath As String = AppFunctions.DataPath() & System.IO.Path.DirectorySeparatorChar & "data" & System.IO.Path.DirectorySeparatorChar & "Camera.data"

        Dim _CameraFavoritePath As String = AppFunctions.DataPath() & System.IO.Path.DirectorySeparatorChar & "data" & System.IO.Path.DirectorySeparatorChar & "Camera.ini"

        If System.IO.File.Exists(_CameraDataPath) Then
            _CameraData = New INI.FileBase(_CameraDataPath)
        End If

        Dim CameraFavInit As Boolean = False

        If System.IO.File.Exists(_CameraDataPath) Then
            _CameraData = New INI.FileBase(_CameraDataPath)
        End If

        ' When the favorites file is missing, its folder and an empty file are created; any
        ' failure there is swallowed so loading continues.
        If Not System.IO.File.Exists(_CameraFavoritePath) Then
            Try
                If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(_CameraFavoritePath)) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_CameraFavoritePath))
                End If
                With New INI.FileBase
                    .Create(_CameraFavoritePath)
                End With

            Catch : End Try
        End If

        ' CameraFavInit is False at this point, so the favorites file is opened and listed here.
        If Not CameraFavInit Then
            _CameraFavorites = New INI.FileBase(_CameraFavoritePath)

            Try
                lstCameraFavorites.BeginUpdate()

                ' The list box shows the CameraGroupName member of each section object added
                ' below.
                lstCameraFavorites.DisplayMember = "CameraGroupName"

                ' Starts at 1, so entry 0 is not listed; btnCameraFavoriteAdd_Click scans the same
                ' range when it looks for used group numbers.
                For i As Integer = 1 To _CameraFavorites.Count - 1
                    lstCameraFavorites.Items.Add(_CameraFavorites.Item(i))
                Next

            Finally
                lstCameraFavorites.EndUpdate()
            End Try
        End If

        ' If the database folder can't be created, a message is shown and Close is called.
        _DBBaseDir = IO.Path.Combine(AppFunctions.DataPath(), "gpsdb")
        Try

            If Not IO.Directory.Exists(_DBBaseDir) Then
                IO.Directory.CreateDirectory(_DBBaseDir)
            End If

        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.DataBaseDirCannotCreate), Me.Text, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
            Me.Close()
        End Try

        ApplyDB()

        ' Raises the upper limit of both pickers so the end time of any import can be assigned in
        ' Import and btnImportOpen_Click.
        datStartImport.MaxDate = Date.MaxValue
        datEndImport.MaxDate = Date.MaxValue

    End Sub

    ''' <summary>
    ''' Keeps the favorites selection in step with the typed name: empty text clears the selection,
    ''' other text selects the exact match, or nothing when no item matches. It returns at once
    ''' while lstCameraSelectionNew is itself changing the text box.
    ''' </summary>
    Private Sub lstCameraFavoritesEditTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCameraFavorite.TextChanged
        If _FavoriteListIntern Then
            Return
        End If

        Try
            ' Set while this handler changes the selection, so lstCameraSelectionNew leaves the
            ' text box as the user typed it.
            _TextIntern = True

            With DirectCast(sender, TextBox)
                Select Case .TextLength
                    Case 0
                        lstCameraFavorites.SelectedIndex = -1

                    Case Else
                        Dim ind = lstCameraFavorites.FindStringExact(.Text)

                        If ind <> lstCameraFavorites.SelectedIndex Then
                            lstCameraFavorites.SelectedIndex = ind
                        End If

                End Select
            End With

        Finally
            _TextIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' _TextIntern is set while the text box drives the selection and _FavoriteListIntern while the
    ''' list drives the text box; each handler checks the other's flag so the two don't call each
    ''' other in a loop.
    ''' </summary>
    Private _TextIntern As Boolean = False
    Private _FavoriteListIntern As Boolean = False

    ''' <summary>
    ''' Refills the associated cameras list from the selection. With no selection the list is empty
    ''' and the change button is off. With several selections it shows their cameras together on a
    ''' light yellow background and clears the name box. With one selection it shows that favorite's
    ''' cameras, copies its name into the text box and enables the change button.
    ''' </summary>
    Private Sub lstCameraSelectionNew(ByVal sender As Object, ByVal e As EventArgs) Handles lstCameraFavorites.SelectedIndexChanged
        Try
            ' Makes lstCameraFavoritesEditTextChanged ignore the text box changes this handler
            ' makes.
            _FavoriteListIntern = True

            With DirectCast(sender, VelmeLix)

                Try
                    lstAssociatedCameras.BeginUpdate()
                    lstAssociatedCameras.Clear()

                    Select Case .SelectedIndex
                        Case -1
                            If Not _TextIntern Then
                                txtCameraFavorite.Clear()
                            End If
                            btnCameraChange.Enabled = False

                            lstAssociatedCameras.BackColor = lstCameraFavorites.BackColor

                            ' Returning inside the Try still runs both Finally blocks, so
                            ' EndUpdate is called and the flag is reset.
                            Return

                        Case Else
                            If .SelectedIndices.Count > 1 Then
                                lstAssociatedCameras.BackColor = Color.LightYellow
                                For i As Integer = 0 To .SelectedIndices.Count - 1
                                    ' The camera arrays of all selected favorites are appended one
                                    ' after another, so a camera in two favorites is listed twice.
                                    lstAssociatedCameras.Items.AddRange(DirectCast(.Items(.SelectedIndices(i)), INI.Section).KeyArray(Key.CameraGroupName))
                                Next

                                If Not _TextIntern Then
                                    txtCameraFavorite.Clear()
                                End If
                                btnCameraChange.Enabled = False
                                Return
                            End If

                            lstAssociatedCameras.BackColor = lstCameraFavorites.BackColor
                            lstAssociatedCameras.Items.AddRange(DirectCast(.Items(.SelectedIndex), INI.Section).KeyArray(Key.CameraGroupName))
                            If Not _TextIntern Then
                                txtCameraFavorite.Text = .GetItemText(.SelectedItem)
                            End If
                            btnCameraChange.Enabled = True

                    End Select

                Finally
                    lstAssociatedCameras.EndUpdate()
                End Try
            End With

        Finally
            _FavoriteListIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the list editor on the selected favorite's cameras, offering the camera data section
    ''' names as choices. The edited list is stored in the section, the favorites file is saved at
    ''' once and the associated list is refilled.
    ''' </summary>
    Private Sub btnCameraChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCameraChange.Click
        If lstCameraFavorites.SelectedIndex = -1 Then
            Return
        End If

        Dim cameraList As String() = DirectCast(lstCameraFavorites.SelectedItem, INI.Section).KeyArray(Key.CameraGroupName)
        Dim without As New List(Of String)

        without.AddRange(DirectCast(_CameraData.Sections(VariantType.Array Or VariantType.String), String()))
        ' The first section name is removed before the names are offered as choices.
        without.RemoveAt(0)

        cameraList = RenraRia.Dialog.EditDialog.EditList(Me, cameraList, grpModelGroups.Text, without.ToArray, False, -1, True, False)

        DirectCast(lstCameraFavorites.SelectedItem, INI.Section).KeyArray(Key.CameraGroupName) = cameraList
        _CameraFavorites.Save(False)

        Try
            lstAssociatedCameras.BeginUpdate()
            lstAssociatedCameras.Clear()
            lstAssociatedCameras.Items.AddRange(cameraList)

        Finally
            lstAssociatedCameras.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a favorite named by the trimmed text box content. An existing name is only selected;
    ''' an invalid section name is reported. A new one gets a group number from 1 to 32, is added to
    ''' the list and saved.
    ''' </summary>
    Private Sub btnCameraFavoriteAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCameraFavoriteAdd.Click
        Dim favoriteName = txtCameraFavorite.Text
        If String.IsNullOrEmpty(favoriteName) Then
            Return
        End If

        favoriteName = favoriteName.Trim
        If String.IsNullOrEmpty(favoriteName) Then
            Return ' Sonderfall: Der Name enthält nicht darstellbare Zeichen, ich meine ALLE!
        End If

        If _CameraFavorites Is Nothing Then
            txtCameraFavorite.Text = ""
            Return
        End If

        With _CameraFavorites

            If .SectionExists(favoriteName) Then
                ' Diesen Modellgruppennamen gibt es bereits, also ist der Vorgang ok!
                lstCameraFavorites.SelectedItem = .Item(favoriteName, True)
                Return
            End If

            If Not INI.FileBase.TestSectionName(favoriteName) Then
                RenraRia.MessageBox.Message.Show(Me, INI.FileBase.InvalidSectionNameMessage(favoriteName), Me.grpModelGroups.Text, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                Return
            End If

            ' Collects every number from 1 to 32 already in use and the highest number found. For
            ' numbers {1, 2, 5} the new one is 6. For {1, 2, 32} the highest is 32, so the first
            ' gap, 3, is used, and when all 32 are taken the limit message is shown instead.
            Dim keyNrList = New List(Of Integer)
            Dim nrNew As Integer = 0

            ' Jetzt haben wir Alles, was benötigt wird, um eine Neueintrag im CameraDB-Index anlegen zu können

            ' Hier wird die höchte vorhande Zahl ausgelesen
            For i As Integer = 1 To .Count - 1
                With .Item(i)
                    ' A section without a group number counts as 0, which is neither collected nor
                    ' raises the highest number.
                    Dim keyNr = .KeyExt(Key.CameraGroupNumber, 0)

                    Select Case keyNr
                        Case 1 To 32
                            keyNrList.Add(keyNr)

                    End Select
                    nrNew = Math.Max(keyNr, nrNew)
                End With
            Next


            ' Jetzt ermitteln wir eine noch nicht benutzte Zahl
            If nrNew >= 32 Then
                ' Wenn die Objektcount 32 erreicht hat, wird die Fehlermeldung ausgegeben
                If keyNrList.Count >= 32 Then
                    ' Check, ob Anzahl der Kamera-Favoriten 32 erreicht hat!
                    RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.OnlyMax32Favorites), Me.grpModelGroups.Text, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                    Return
                End If

                ' Wenn es eine Lücke gibt, wird diese für den nächsen Eintrag benutzt.
                For i As Integer = 1 To 32
                    If Not keyNrList.Contains(i) Then
                        nrNew = i
                        Exit For
                    End If
                Next
            Else
                nrNew += 1
            End If

            ' The new section is given its number, added as an item to the list and written to
            ' disk right away.
            If .SectionAdd(favoriteName, True) Then
                With .Item(favoriteName, True)
                    .Key(Key.CameraGroupNumber) = nrNew
                    lstCameraFavorites.Items.Add(.Self)
                End With
                _CameraFavorites.Save(False)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Asks once for all selected favorites and, on Yes, deletes their sections, saves the file and
    ''' removes the selected items from the list.
    ''' </summary>
    Private Sub btnCameraFavoriteDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCameraFavoriteDelete.Click
        If lstCameraFavorites.SelectedIndices.Count = 0 Then
            Return
        End If

        Dim sections(lstCameraFavorites.SelectedIndices.Count - 1) As String
        For i As Integer = 0 To sections.GetUpperBound(0)
            ' The item texts shown in the list are the names passed to SectionDelete and listed in
            ' the question.
            sections(i) = lstCameraFavorites.GetItemText(lstCameraFavorites.Items(lstCameraFavorites.SelectedIndices(i)))
        Next

        Select Case RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.AskDeleteFavorites) & Environment.NewLine & String.Join(Environment.NewLine, sections), Me.grpModelGroups.Text, RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.No, Key.MessageBoxName)
            Case RenraRia.MessageBox.eButton.Yes
                For i As Integer = 0 To sections.GetUpperBound(0)
                    _CameraFavorites.SectionDelete(sections(i))
                Next
                _CameraFavorites.Save(False)

                lstCameraFavorites.SelectedItemsDelete()

            Case Else
                Return

        End Select
    End Sub

    ''' <summary>
    ''' Closing through this button always returns OK to the caller.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

#End Region

#Region "Import GPS-Data"

#Region "Functions"

    ''' <summary>
    ''' Chooses an importer by file extension: .gpx, .nmea or .txt, or .kml, with any other
    ''' extension going to CreateImport. An exception from an importer is shown and ends the call,
    ''' and a Nothing result shows the "cannot be identified" message. On success the importer is
    ''' stored and the status text, path and date range are filled in.
    ''' </summary>
    Public Sub Import(ByVal ImportFile As String)

        Dim ImporterSelection As GPS.Import.Import

        Try
            ' ToLower lets ".GPX" and ".gpx" pick the same importer.
            Dim extension As String = IO.Path.GetExtension(ImportFile).ToLower
            Select Case extension
                Case ".gpx"
                    ImporterSelection = New GPS.Import.GPXImport(ImportFile)

                Case ".nmea", ".txt"
                    ImporterSelection = New GPS.Import.NMEAImport(ImportFile)

                Case ".kml"
                    ImporterSelection = New GPS.Import.KMLImport(ImportFile)

                Case Else
                    Dim e As String = IO.Path.GetExtension(ImportFile).ToLower
                    Select Case e
                        Case ".gpx"
                            ImporterSelection = New GPS.Import.GPXImport(ImportFile)

                        Case ".nmea", ".txt"
                            ImporterSelection = New GPS.Import.NMEAImport(ImportFile)

                        Case ".kml"
                            ImporterSelection = New GPS.Import.KMLImport(ImportFile)

                        Case Else
                            ImporterSelection = GPS.Import.Import.CreateImport(ImportFile)

                    End Select

            End Select

        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me, ex.Message, String.Empty, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
            Return

        End Try
        If ImporterSelection Is Nothing Then
            RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ImportFileCannotBeIdentified), Me.Text, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
            Return
        End If

        _Import = ImporterSelection

        ' Shows the record count and time span, for example "Records: 120 - From: <start> - To:
        ' <end>".
        staImportFile.Text = String.Format("{0}: {1} - {2}: {3} - {4}: {5}", _Resources(ResourceIndex.Records), _Import.Count, _Resources(ResourceIndex.From), _Import.StartTime, _Resources(ResourceIndex.Till), _Import.Endtime)
        txtImportFile.Text = ImportFile
        ' The pickers start at the full time span of the file, and btnAddImport_Click imports only
        ' what lies between them.
        datStartImport.Value = _Import.StartTime
        datEndImport.Value = _Import.Endtime

    End Sub

#End Region

#Region "Event-Handlers"

    ''' <summary>
    ''' Starts empty, so the first dialog opens on the desktop; afterwards it holds the folder of
    ''' the last chosen file.
    ''' </summary>
    Private _LastImportDir As String = Nothing

    Private Sub btnImportOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenImport.Click

        If String.IsNullOrEmpty(_LastImportDir) Then
            _LastImportDir = My.Computer.FileSystem.SpecialDirectories.Desktop
        End If

        Using ofd As New OpenFileDialog
            With ofd
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .DefaultExt = ".gpx"
                .DereferenceLinks = True
                .Multiselect = False
                .RestoreDirectory = True
                .Title = Me.Text
                .SupportMultiDottedExtensions = True
                .Filter = String.Concat("", _Resources(ResourceIndex.AllFiles), "|*.gpx|NMEA-Format|*.NMEA|KML-Format|*.kml")

                ' With no path entered, the dialog opens in the last folder with filter 1.
                ' Otherwise it opens at the entered path, and that path's extension picks the
                ' filter index: 1 for .gpx, 2 for .nmea and .txt, 3 for .kml, 4 for anything else.
                Select Case txtImportFile.TextLength
                    Case 0
                        .FilterIndex = 1
                        .InitialDirectory = _LastImportDir

                    Case Else
                        .InitialDirectory = IO.Path.GetDirectoryName(txtImportFile.Text)
                        .FileName = IO.Path.GetFileName(txtImportFile.Text)

                        Dim extension As String = IO.Path.GetExtension(txtImportFile.Text).ToLower
                        Select Case extension
                            Case ".gpx"
                                .FilterIndex = 1

                            Case ".nmea", ".txt"
                                .FilterIndex = 2

                            Case ".kml"
                                .FilterIndex = 3

                            Case Else
                                .FilterIndex = 4

                        End Select

                End Select

                Select Case ofd.ShowDialog(Me)
                    Case DialogResult.OK

                        Dim myFile As GPS.Import.Import

                        _LastImportDir = IO.Path.GetDirectoryName(.FileName)

                        Try
                            ' The filter index on return picks the importer: 1 GPX, 2 NMEA, 3 KML;
                            ' any other index decides by extension as Import does.
                            Select Case .FilterIndex
                                Case 1
                                    myFile = New GPS.Import.GPXImport(.FileName)

                                Case 2
                                    myFile = New GPS.Import.NMEAImport(.FileName)

                                Case 3
                                    myFile = New GPS.Import.KMLImport(.FileName)

                                Case Else
                                    Dim extension As String = IO.Path.GetExtension(.FileName).ToLower
                                    Select Case extension
                                        Case ".gpx"
                                            myFile = New GPS.Import.GPXImport(.FileName)

                                        Case ".nmea", ".txt"
                                            myFile = New GPS.Import.NMEAImport(.FileName)

                                        Case ".kml"
                                            myFile = New GPS.Import.KMLImport(.FileName)

                                        Case Else
                                            myFile = GPS.Import.Import.CreateImport(.FileName)

                                    End Select

                            End Select

                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(Me, ex.Message, String.Empty, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                            Return

                        End Try

                        ' Same handling as Import: a Nothing importer leaves the earlier _Import
                        ' and the fields unchanged.
                        If myFile Is Nothing Then
                            RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ImportFileCannotBeIdentified), Me.Text, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                            Return
                        End If

                        _Import = myFile

                        staImportFile.Text = String.Format("{0}: {1} - {2}: {3} - {4}: {5}", _Resources(ResourceIndex.Records), _Import.Count, _Resources(ResourceIndex.From), _Import.StartTime, _Resources(ResourceIndex.Till), _Import.Endtime)
                        txtImportFile.Text = .FileName
                        datStartImport.Value = _Import.StartTime
                        datEndImport.Value = _Import.Endtime

                End Select

            End With

        End Using
    End Sub

    ''' <summary>
    ''' Builds the camera-group mask from the selected favorites: favorite number n sets bit n-1, so
    ''' favorites 1 and 3 give 5, and numbers of 0 or less are skipped. The tracks between the two
    ''' pickers are added under that mask. A failure with no error text counts as a cancel,
    ''' otherwise the error text is shown. On success the count is shown and the grid is rebuilt.
    ''' </summary>
    Private Sub btnAddImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddImport.Click
        If _Import Is Nothing Then
            Return
        End If

        Dim GroupBit As UInteger = 0
        For i As Integer = 0 To lstCameraFavorites.SelectedIndices.Count - 1
            Dim index As Integer = DirectCast(lstCameraFavorites.Items(lstCameraFavorites.SelectedIndices(i)), INI.Section).KeyExt(Key.CameraGroupNumber, 0)

            Select Case index
                Case Is > 0
                    GroupBit = GroupBit Or CUInt(2 ^ (index - 1))

            End Select
        Next

        Using GPSDB As New GPS.GPSBase(_DBBaseDir)
            Dim [error] As String = Nothing
            Dim success As Integer = 0

            ' AddTable reports failures through [error] and the number of stored records through
            ' success; both are read only after it returns.
            If Not GPSDB.AddTable(_Import.Tracks(datStartImport.Value, datEndImport.Value).ToArray, GroupBit, [error], success) Then
                If String.IsNullOrEmpty([error]) Then
                    RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ImportCanceled), Me.Text, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                Else
                    RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.[Error]) & " " & [error], Me.Text, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)
                End If
                Return
            End If
            RenraRia.MessageBox.Message.ShowPopup(Me, 10.0F, String.Format(_Resources(ResourceIndex.RecordsImported), success), Me.Text, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, Key.MessageBoxName)

            ApplyDB()

        End Using
    End Sub

#End Region

#End Region

#Region "ApplyDB"

    ''' <summary>
    ''' Rebuilds the grid from the database: one collapsed section per year whose table loads,
    ''' tagged with the year number, and inside it one child section per day index, tagged with its
    ''' BaseIndex. Years that fail to load are skipped without a message. Day sections start
    ''' unloaded, so their rows come from grdData_LoadSectionData.
    ''' </summary>
    Private Sub ApplyDB()
        Using GPSDB As New GPS.GPSBase(_DBBaseDir)
            ' An empty year array has upper bound -1, so the loop adds no sections and the grid
            ' stays empty.
            Dim _TmpYearlist() As Integer = GPSDB.Years

            With Me.grdData
                Try
                    .SuspendLayout()
                    .Sections.Clear()

                    For i As Integer = 0 To _TmpYearlist.GetUpperBound(0)

                        Dim loadError As String = Nothing
                        If Not GPSDB.LoadTable(_TmpYearlist(i), loadError) Then
                            Continue For
                        End If

                        With .Sections.Add(_TmpYearlist(i).ToString)
                            ' SetsOfYear and the default indexer below refer to the year table
                            ' loaded just above.
                            .DisplayText = .Name & " " & GPSDB.SetsOfYear & " " & _Resources(ResourceIndex.Groups)
                            .Collapse(True)

                            With .HeaderRow
                                .BackColor = Color.Maroon
                                .ForeColor = Color.White
                                .Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
                                .Tag = _TmpYearlist(i)
                            End With

                            .UseVirtualMode = True

                            For j As Integer = 0 To GPSDB.SetsOfYear - 1

                                Dim _TmpBaseIndex As GPS.BaseIndex = GPSDB(j)

                                Dim groups As New System.Text.StringBuilder

                                ' Same bit-to-number listing as CalcCameragroups: groups 6 (bits 1
                                ' and 2) give "2.3.".
                                For k As Integer = 0 To 31
                                    If (_TmpBaseIndex.CameraGroups And CUInt(2 ^ k)) <> 0 Then
                                        groups.Append((k + 1).ToString & ".")
                                    End If
                                Next

                                ' The section name joins the group mask and the day padded to
                                ' three digits: mask 5 on day 7 gives "5 007".
                                With .Sections.Add(_TmpBaseIndex.CameraGroups.ToString & " " & _TmpBaseIndex.DayOfYear.ToString.PadLeft(3, "0"c))

                                    ' The date is 1 January plus DayOfYear - 1 days, so day 1 is 1
                                    ' January. The record count is the index length shifted right
                                    ' by 5, that is divided by 32: a length of 3200 gives 100
                                    ' records.
                                    .DisplayText = groups.ToString.Trim(","c) & " " & New Date(_TmpYearlist(i), 1, 1).AddDays(_TmpBaseIndex.DayOfYear - 1) & " = " & (_TmpBaseIndex.Length >> 5) & " " & _Resources(ResourceIndex.Records)

                                    .IsLoaded = False    'Wenn IsLoaded auf false steht, wird das Grid MAnuell gefüllt. Bei trues kümmert er sich selber drum!
                                    .UseVirtualMode = True

                                    With .HeaderRow
                                        .BackColor = Color.ForestGreen
                                        .ForeColor = Color.White
                                        .Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
                                        .Tag = _TmpBaseIndex
                                    End With
                                End With
                            Next

                        End With
                    Next
                Finally
                    ' In Finally so layout resumes even when building a section throws.
                    .ResumeLayout()
                End Try
            End With
        End Using
    End Sub

#Region "grdData"

    ' Die Datensätze eines Tages werden erst gelesen, wenn sein Abschnitt aufgeklappt wird.
    Private Sub grdData_LoadSectionData(ByVal sender As Object, ByVal e As RenraRia.Dialog.Routinen.Controls.Grid.DataGridSectionEventArgs)
        ' Reads only day sections, which have a parent year section and a BaseIndex tag. It loads
        ' the year named by the parent tag, then the day for that index's groups and day number,
        ' and replaces the rows with one row per record: groups, time, latitude, longitude and
        ' altitude.
        Dim Day As RenraRia.Dialog.Routinen.Controls.Grid.Section = e.Section
        If Day Is Nothing OrElse Day.Parent Is Nothing OrElse Not TypeOf Day.HeaderRow.Tag Is GPS.BaseIndex Then Return
        Dim Index As GPS.BaseIndex = DirectCast(Day.HeaderRow.Tag, GPS.BaseIndex)
        Using GPSDB As New GPS.GPSBase(_DBBaseDir)
            ' If the year or the day can't be loaded, the handler returns and the section's
            ' existing rows stay as they were.
            If Not GPSDB.LoadTable(CInt(Day.Parent.HeaderRow.Tag)) OrElse Not GPSDB.LoadDay(Index.CameraGroups, Index.DayOfYear) Then Return
            ' Cleared first so loading the same day again doesn't add its records twice.
            Day.Rows.Clear()
            For Each Record As GPS.Record In GPSDB.DayRecords
                Dim Row As New DataGridViewRow
                Row.CreateCells(grdData, Record.CameraGroups, Record.Time, Record.Latitude, Record.Longitude, Record.Altitude)
                Day.Rows.Add(Row)
            Next
        End Using
    End Sub

    ' Löscht die Datensätze des gewählten Jahres oder Tages aus der GPS-Datenbank.
    Private Sub btnYearDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Works on the section of the current grid row. A day section removes its BaseIndex from
        ' the parent year; a year section, tagged with an Integer, gathers all its day indexes and
        ' removes them in one call. The grid is then rebuilt from the database.
        Dim Row As DataGridViewRow = grdData.CurrentRow
        If Row Is Nothing Then Return
        Dim Selected As RenraRia.Dialog.Routinen.Controls.Grid.Section = grdData.GetSectionOfRow(Row)
        If Selected Is Nothing Then Return
        Using GPSDB As New GPS.GPSBase(_DBBaseDir)
            If TypeOf Selected.HeaderRow.Tag Is GPS.BaseIndex AndAlso Selected.Parent IsNot Nothing Then
                GPSDB.RemoveBaseIndex(CInt(Selected.Parent.HeaderRow.Tag), DirectCast(Selected.HeaderRow.Tag, GPS.BaseIndex))
            ElseIf TypeOf Selected.HeaderRow.Tag Is Integer Then
                Dim Year As Integer = CInt(Selected.HeaderRow.Tag)
                If Not GPSDB.LoadTable(Year) Then Return
                ' Sized to the loaded year's day count; a count of 0 gives an empty array.
                Dim Days(GPSDB.SetsOfYear - 1) As GPS.BaseIndex
                For i As Integer = 0 To Days.Length - 1
                    Days(i) = GPSDB(i)
                Next
                GPSDB.RemoveBaseIndex(Year, Days)
            End If
        End Using
        ' Runs after the Using block has disposed this GPSBase, and ApplyDB opens its own.
        ApplyDB()
    End Sub

    ''' <summary>
    ''' Attached through Handles with an empty body, so unloading a section runs no code here.
    ''' </summary>
    Private Sub grdData_UnloadSectionData(ByVal sender As Object, ByVal e As RenraRia.Dialog.Routinen.Controls.Grid.DataGridSectionEventArgs) Handles grdData.UnloadSectionData
    End Sub

#End Region

#End Region

End Class
