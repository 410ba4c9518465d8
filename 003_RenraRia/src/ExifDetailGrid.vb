' Shows image metadata in a WinForms DataGridView: either TIFF/Exif tags grouped into collapsible
' sections (pages, Exif, the interoperability extension, GPS and maker notes) or IPTC records,
' with custom painting, mouse and keyboard handling and a text filter. Each section is a
' GridSection stored in Cells(0).Tag of its header row. The data rows that belong to a section
' follow its header up to the next tagged row, and every expand, collapse, filter and navigation
' routine relies on that layout. SetExif or SetIPTC appends the header rows first and then inserts
' data rows, through ExpandSection for Exif sections; Clear records the scroll position and resets
' section state between images. Per-section expansion and tag filters persist through
' LoadProperties and SaveProperties, and captions come from the shared _Resources array in
' ResourceIndex order.
Imports System.IO
Imports System.Windows.Forms.VisualStyles
Imports RenraRia.Dialog.EditDialog
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types

''' <summary>
''' Manage exif data in a DataGridView control
''' </summary>
Partial Public Class ExifDetailGrid
    Implements Initable, ILocalizationResource

    ''' <summary>
    ''' Because the field is declared WithEvents, assigning the grid in a constructor wires every
    ''' Handles _Grid handler in this class to that grid.
    ''' </summary>
    Private WithEvents _Grid As Windows.Forms.DataGridView
    ''' <summary>
    ''' Provides the tag lists and formatted values for the Exif sections; while it is Nothing,
    ''' SetExif returns at once and leaves the grid's rows as they were.
    ''' </summary>
    Private _ExifTranslation As ExifTranslateTags
    ''' <summary>
    ''' SetExif sets it, while SetIPTC and Clear reset it to Nothing; painting, clicking and hover
    ''' handling test it to decide whether header rows carry the property icon and the filter
    ''' checkbox.
    ''' </summary>
    Private _Tiff As Tiff
    ' Endungen der Schlüssel, unter denen die Liste ihre Darstellung speichert (vor ihnen steht ihr Name)
    Private Const ListVisible As String = ".Visible"
    ''' <summary>
    ''' Keys are built as name, optional group, then ending: with _Name "Main" the page visibility
    ''' list sits under "Main.Pages.Visible" and the scroll row under "Main.FirstDisplayed".
    ''' </summary>
    Private Const ListFilterActive As String = ".FilterActive"
    Private Const ListFilter As String = ".Filter"
    Private Const ListFirstDisplayed As String = ".FirstDisplayed"
    Private Const ListFullRowClick As String = ".FullRowClick"
    Private Const ListHotTracking As String = ".HotTracking"
    ' Gruppe der Abschnitte, deren Darstellung unter den Schlüsseln steht (zwischen Name und Endung)
    Private Const ListPages As String = ".Pages"
    ''' <summary>
    ''' The Exif group stores exactly two entries, matching the two fixed items of _Exif.
    ''' </summary>
    Private Const ListExif As String = ".Exif"
    Private Const ListGPS As String = ".GPS"
    Private Const ListMakerNotes As String = ".MakerNotes"
    Private _IPTC As IPTC
    ''' <summary>
    ''' One section per TIFF page. SetExif and LoadProperties add to it and nothing removes entries,
    ''' so the settings for page 3 survive an image that has only one page.
    ''' </summary>
    Private _Pages As New List(Of GridSection)
    ''' <summary>
    ''' Always holds exactly two entries after construction: index 0 is the Exif IFD and index 1 its
    ''' interoperability extension. LoadProperties restores this group only while the count is two.
    ''' </summary>
    Private _Exif As New List(Of GridSection)
    ''' <summary>
    ''' A single section, because SetExif only looks for the GPS pointer on page 0.
    ''' </summary>
    Private _GPS As New GridSection
    ''' <summary>
    ''' One section per IPTC record met so far. SetIPTC finds a section again by its Page field,
    ''' which holds the record value here rather than a page number.
    ''' </summary>
    Private _IPTCHeads As New List(Of GridSection)
    ''' <summary>
    ''' Grown by SetExif to the translator's maker-note count; the entries are matched by index, so
    ''' entry 0 always stands for the first maker-note set.
    ''' </summary>
    Private _MakerNotes As New List(Of GridSection)
    ''' <summary>
    ''' Longest value shown in a cell. Longer values are cut to this length minus three and get a
    ''' three-character marker, so with 1024 a 5000-character value shows its first 1021 characters
    ''' plus the marker.
    ''' </summary>
    Private _MaxDataLength As Integer = 1024

    ''' <summary>
    ''' Index of the first displayed row. Clear captures it before removing rows, SetExif and
    ''' SetIPTC reapply it, and SaveProperties and LoadProperties persist it.
    ''' </summary>
    Private _SaveScrollPosition As Integer = 0

    ''' <summary>
    ''' Prefix of every settings key, so several grids can share one INI section.
    ''' </summary>
    Private _Name As String = ""
    ''' <summary>
    ''' When True, the tooltip of each data row's description cell carries a path of section
    ''' caption, page and tag name; otherwise it carries only the tag name.
    ''' </summary>
    Private _SetMarker As Boolean

    ''' <summary>
    ''' Creates its own ExifTranslateTags from the INI file. Without a file there is no translator,
    ''' the grid is disabled and SetExif will not fill it.
    ''' </summary>
    Public Sub New(Name As String, Grid As Windows.Forms.DataGridView, ExifInfo As INI.File, Optional SetMarker As Boolean = False)
        _Name = Name
        Me._Grid = Grid
        If ExifInfo IsNot Nothing Then
            _ExifTranslation = New ExifTranslateTags(ExifInfo)
            ' DisableGrid assigns its argument to Enabled, so True here enables the grid and the
            ' False below disables it.
            DisableGrid(True)
        Else
            DisableGrid(False)
        End If
        'Standard Exif Header
        _Exif.Add(New GridSection)
        ' Two entries are created up front because SetExif addresses _Exif(0) and _Exif(1)
        ' directly and LoadProperties checks for exactly two.
        _Exif.Add(New GridSection)

        _SetMarker = SetMarker
        ' Cell tooltips are switched on only when markers are requested; otherwise the grid keeps
        ' its own setting.
        If _SetMarker = True Then _Grid.ShowCellToolTips = True
    End Sub

#Region "Implements LocalizationResource"
    ''' <summary>
    ''' Members double as literal indices into _Resources throughout the class, from 0 for the page
    ''' caption to 12 for the IPTC date format and 13 for the filter caption. Reordering breaks
    ''' every numeric lookup and the name-based merge in SetCultureData.
    ''' </summary>
    Public Enum ResourceIndex 'MUST be the same order as in resources
        Page
        Exif
        ExifExt
        GPS
        Envelope
        Application
        NewsPhoto
        PreObject
        [Object]
        PostObject
        NotDefined
        Unknown
        DateFormat
        FilterValues
    End Enum
    ''' <summary>
    ''' Shared, so every grid instance uses the same language resource provider.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Shared field initializers run in declaration order, so this field must stay above
    ''' _Resources: LoadLocal reads it while _Resources is being initialized.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once when the class is first used. SetCultureData and SetCurrentCultureName replace
    ''' it, and the change reaches every instance because the field is shared.
    ''' </summary>
    Private Shared _Resources As String() = LoadLocal()
    ' Load the initial language file based on current Windows settings
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef ResourceCultureName As String) As String()
        Dim lang As String = Left(CultureName, 2)
        Select Case lang
            Case "de"
                ResourceCultureName = lang
                'Full file contents
                Return New String() {
                    "", 'Page
                    "Am", 'Exif
                    "", 'ExifExt
                    "D", 'GPS
                    "", 'Envelope
                    "@", 'Application
                    "", 'NewsPhoto
                    "", 'PreObject
                    "", 'Object
                    "", 'PostObject
                    "", 'NotDefined
                    "", 'Unknown
                    "n", 'DateFormat
                    ""} 'FilterValues
            Case Else
                ResourceCultureName = ""
                'Specific Culture named file contents
                Return New String() {
                    "Te", 'Page
                    "Ai", 'Exif
                    "", 'ExifExt
                    "D", 'GPS
                    "", 'Envelope
                    "@", 'Application
                    "", 'NewsPhoto
                    "", 'PreObject
                    "", 'Object
                    "", 'PostObject
                    "", 'NotDefined
                    "", 'Unknown
                    "Gn", 'DateFormat
                    ""} 'FilterValues
        End Select
    End Function

    ''' <summary>
    ''' Prefers a section for the current UI culture from the external language resource, passing
    ''' the built-in set along as defaults. When no provider or no section exists, it returns the
    ''' built-in set and records "de" or "" as the current culture through the ByRef argument.
    ''' </summary>
    Private Shared Function LoadLocal() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim CurrentCultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = CurrentCultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Enum names in declaration order, which is also the order of the entries in _Resources.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function
    ' Returns an array of all local cultures available to this program
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        ' Two local cultures are offered: "de" and the default set named "".
        Return New String() {"de", ""}
    End Function
    ''' <summary>
    ''' A culture set by loading or switching takes priority; otherwise the application culture
    ''' decides, using the same "de" prefix rule as GetLocalResources.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de"
        Return ""
    End Function
    Private Function GetCultureData(ByVal LocalCultureName As String,
                            ByRef Names As String(),
                            ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData

        Names = [Enum].GetNames(GetType(ResourceIndex))

        ' When nothing has been loaded yet, the built-in set for the current culture is handed out
        ' instead.
        If _Resources Is Nothing Then 'No data was loaded
            'Load defaults into Resources and retrieve the values
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            ' Clone gives the caller its own array, so edits to it leave the shared captions
            ' untouched.
            Values = DirectCast(_Resources.Clone, String())
        End If
        Return True
    End Function
    ''' <summary>
    ''' Starts from the built-in set for the culture and overwrites only entries whose name parses
    ''' as a ResourceIndex member; unknown names are skipped. Names {"GPS","Foo"} with Values
    ''' {"x","y"} change only index 3. Values must be at least as long as Names.
    ''' </summary>
    Private Function SetCultureData(ByVal LocalCultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim ResourceNames As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim NewResources As String() = GetLocalResources(LocalCultureName, Nothing)
        Dim Index As Integer
        ' Names are matched by name, not by position, so the caller may pass them in any order or
        ' leave some out.
        For Index = 0 To Names.GetUpperBound(0)
            Dim EnumValue As ResourceIndex
            If Not [Enum].TryParse(Names(Index), EnumValue) Then
                Continue For
            End If
            NewResources(EnumValue) = Values(Index)
        Next
        _CurrentCultureName = LocalCultureName
        _Resources = NewResources
        Return True
    End Function
    ''' <summary>
    ''' Tries the language resource section for the culture, with the default built-in set as
    ''' fallback entries. If no section loads, the built-in set for that culture is used and
    ''' _CurrentCultureName becomes "de" or "".
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        'Load defaults
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    ''' <summary>
    ''' Sets Enabled to the argument, so True enables the grid, on the grid's UI thread: through the
    ''' grid's own handle when it exists, else through the form's handle, else through the parent's
    ''' handle. Unless the form path ran, Enabled is also assigned directly, and any exception from
    ''' that assignment is swallowed.
    ''' </summary>
    Private Sub DisableGrid(ByVal Disabled As Boolean)
        If _Grid.IsHandleCreated = True Then
            ' Invoke runs synchronously, so Enabled has changed by the time DisableGrid returns.
            _Grid.Invoke(New AddEnable(AddressOf UpdateEnable), Disabled)
        Else
            ' Before the grid has a handle, the form or the direct parent may already have one to
            ' marshal through.
            Dim Parent As Windows.Forms.Form = _Grid.FindForm
            If Parent IsNot Nothing AndAlso Parent.IsHandleCreated = True Then
                Parent.Invoke(New AddEnable(AddressOf UpdateEnable), Disabled)
                Exit Sub
            End If
            If _Grid.Parent IsNot Nothing AndAlso _Grid.Parent.IsHandleCreated = True Then
                _Grid.Parent.Invoke(New AddEnable(AddressOf UpdateEnable), Disabled)
            End If
            Try
                _Grid.Enabled = Disabled
            Catch
            End Try
        End If
    End Sub
    Private Delegate Sub AddEnable(ByVal Disabled As Boolean)
    ''' <summary>
    ''' Target of the AddEnable delegate used by DisableGrid for the cross-thread call.
    ''' </summary>
    Private Sub UpdateEnable(ByVal Disabled As Boolean)
        _Grid.Enabled = Disabled
    End Sub

    ''' <summary>
    ''' Shares an existing translator. Unlike the other constructor, it leaves the grid's Enabled
    ''' state as it is.
    ''' </summary>
    Public Sub New(Name As String, Grid As Windows.Forms.DataGridView, ExifTranslate As ExifTranslateTags, Optional SetMarker As Boolean = False)
        _Name = Name
        _Grid = Grid
        _ExifTranslation = ExifTranslate
        'Standard Exif Header
        _Exif.Add(New GridSection)
        _Exif.Add(New GridSection)

        _SetMarker = SetMarker
        If _SetMarker = True Then _Grid.ShowCellToolTips = True
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for a TIFF. Header rows for each page and for the Exif, interoperability,
    ''' GPS and maker-note sections are appended first; then every section that exists and is marked
    ''' expanded gets its rows inserted beneath its header. Sections keep IsVisible and filters from
    ''' earlier images, and only IsExisting, Page, Definitionlist and Header are set here. Only
    ''' Clear resets IsExisting.
    ''' </summary>
    Public Sub SetExif(Tiff As Tiff)
        _IPTC = Nothing

        _Tiff = Tiff

        ' Without a translator the method returns before touching any row, so the previous content
        ' stays on screen.
        If _ExifTranslation Is Nothing Then Exit Sub

        ' The translator receives the Tiff before ExpandSection asks it for lists and values.
        _ExifTranslation.MakeSet(Tiff)

        Try
            ' Layout stays suspended until the Finally, including the early exit when Tiff is
            ' Nothing. Sections are then expanded with UpdateIFD False so they do not suspend it a
            ' second time.
            _Grid.SuspendLayout()

            If _Grid.RowCount > 0 Then _Grid.Rows.Clear()

            If Tiff Is Nothing Then Exit Sub

            ' Header rows appear in the order page 0, Exif, Exif extension, GPS, then pages 1 and
            ' up, followed by the maker-note headers.
            For y As Integer = 0 To _Tiff.Pages - 1
                Dim PageIFD As IFD = _Tiff.Page(y)

                ' Page sections are created on demand: an image with three pages shown after one
                ' with a single page adds two entries.
                If y > _Pages.Count - 1 Then _Pages.Add(New GridSection)

                With _Pages(y)
                    .IsExisting = True
                    .Page = y
                    .Definitionlist = ExifInfoBook.DefinitionList.IFD
                    ' The caption is the page caption, "!" and the page index, so page 2 shows the
                    ' caption followed by "!2". _ExifHeaderRow appends the row at the end of the
                    ' grid.
                    .Header = _ExifHeaderRow(_Resources(0) & "!" & y.ToString, Color.White, Color.Green, Text3DDirection.UpperLeft, _Pages(y))
                End With
                ' Only page 0 is checked for the Exif and GPS pointers; every other page gets just
                ' its page section.
                Select Case y
                    Case 0
                        If PageIFD.TagExists(ExifTag.EXIFIFDPointer) Then
                            'Exif
                            With _Exif(0)
                                .IsExisting = True
                                .Page = y
                                .Definitionlist = ExifInfoBook.DefinitionList.Exif
                                .Header = _ExifHeaderRow(_Resources(1), Color.Black, Color.Yellow, Text3DDirection.LowerRight, _Exif(0))
                            End With
                            ' The pointer tag's value is the Exif IFD itself. The interoperability
                            ' section is offered only when that IFD holds its own pointer.
                            Dim Exif As IFD = PageIFD.Tag(ExifTag.EXIFIFDPointer).Value
                            If Exif.TagExists(ExifTag.InteroperabilityIFDPointer) Then
                                'Exif extention
                                With _Exif(1)
                                    .IsExisting = True
                                    .Page = y
                                    .Definitionlist = ExifInfoBook.DefinitionList.IOP
                                    .Header = _ExifHeaderRow(_Resources(2), Color.Black, Color.Yellow, Text3DDirection.LowerRight, _Exif(1))
                                End With
                            End If
                        End If

                        ' GPS shares the page index 0, which ExpandSection passes on as the page
                        ' to read.
                        If PageIFD.TagExists(ExifTag.GPSIFDPointer) Then
                            'GPS
                            With _GPS
                                .IsExisting = True
                                .Page = y
                                .Definitionlist = ExifInfoBook.DefinitionList.GPS
                                .Header = _ExifHeaderRow(_Resources(3), Color.Black, Color.Cyan, Text3DDirection.LowerRight, _GPS)
                            End With
                        End If
                End Select
            Next

            Dim MakerCount As Integer = _ExifTranslation.SecMakerNotesCount

            ' Grows the list to at least MakerCount. Surplus entries from an earlier image keep
            ' their previous state.
            Do Until MakerCount <= _MakerNotes.Count
                _MakerNotes.Add(New GridSection)
            Loop

#Disable Warning IDE0059 ' Unnecessary assignment of a value
            Dim MakerNotes As MakerNotes = Nothing
            Dim firstifd As IFD = Tiff.Page(0)
            Dim ifd2 As IFD = Tiff.GetIFDByDef(IFDPos.ExifIFD)
            MakerNotes = Tiff.MakerNotes
#Enable Warning IDE0059 ' Unnecessary assignment of a value

            ' Page here holds the maker-note index y, which ExpandSection passes to the translator
            ' in place of a page number.
            For y As Integer = 0 To MakerCount - 1
                Select Case y
                    Case 0
                        'Makernotes
                        With _MakerNotes(y)
                            .IsExisting = True
                            .Page = y
                            .Definitionlist = ExifInfoBook.DefinitionList.MakerNotes
                            .Header = _ExifHeaderRow(_ExifTranslation.SecMakerNotesName(y), Color.White, Color.DarkRed, Text3DDirection.UpperLeft, _MakerNotes(y))
                        End With
                    Case Else
                        'Makernotes
                        With _MakerNotes(y)
                            ' Sets after the first are marked existing only when the maker-note
                            ' IFD is absent or carries the address tag that the translator gives
                            ' for that index.
                            If MakerNotes.IFD Is Nothing OrElse MakerNotes.IFD.TagExists(_ExifTranslation.SecMakerNoteAddress(y)) Then
                                .IsExisting = True
                                .Page = y
                                .Definitionlist = ExifInfoBook.DefinitionList.MakerNotes
                                .Header = _ExifHeaderRow(_ExifTranslation.SecMakerNotesName(y), Color.White, Color.DarkRed, Text3DDirection.UpperLeft, _MakerNotes(y))
                            End If
                        End With
                End Select
            Next

            ' Expansion starts after all headers exist. Each insert goes right after its header's
            ' current Index, which the grid keeps current, so rows inserted for an earlier section
            ' shift later headers without breaking their placement.
            For Each ex As GridSection In _Pages
                If ex.IsExisting = False OrElse ex.IsVisible = False Then Continue For
                ExpandSection(ex, False)
            Next

            For Each ex As GridSection In _Exif
                If ex.IsExisting = False OrElse ex.IsVisible = False Then Continue For
                ExpandSection(ex, False)
            Next

            For Each ex As GridSection In _MakerNotes
                If ex.IsExisting = False OrElse ex.IsVisible = False Then Continue For
                ExpandSection(ex, False)
            Next

            ' GPS is expanded last, after the maker notes, though its header sits before them;
            ' placement still follows its header's own index.
            If _GPS.IsExisting = True AndAlso _GPS.IsVisible = True Then ExpandSection(_GPS, False)

            ' Restores the row captured by Clear; if it lies beyond the new row count, the last
            ' row is shown instead. Exceptions from setting FirstDisplayedCell are ignored.
            If _Grid.Rows.Count > _SaveScrollPosition Then
                Try
                    _Grid.FirstDisplayedCell = _Grid.Rows(_SaveScrollPosition).Cells(0)
                Catch : End Try
            ElseIf _Grid.RowCount <> 0 Then
                Try
                    _Grid.FirstDisplayedCell = _Grid.Rows(_Grid.RowCount - 1).Cells(0)
                Catch : End Try
            End If
            ' Reapplies the text filter when the filter box is open, so freshly built rows obey
            ' it.
            Filter()
        Finally
            _Grid.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the section's full tag list for its definition list and page, formats each value
    ''' through the translator, skips tags without a value and inserts all rows in one InsertRange
    ''' right below the header. With IsFiltered set and a non-empty filter, only tags whose
    ''' description passes FilterTester are taken. UpdateIFD True makes it suspend layout itself;
    ''' callers that already suspended pass False.
    ''' </summary>
    Private Sub ExpandSection(ByVal ExifSection As GridSection, Optional ByVal UpdateIFD As Boolean = True)
        Dim definition As ExifInfoBook.DefinitionList = ExifSection.Definitionlist
        Dim FullList As List(Of ExifInfoNode) = _ExifTranslation.GetFullList(definition, ExifSection.Page)
        ' Rows go directly below the header, so the header row must already belong to the grid.
        Dim MarkPos As Integer = ExifSection.Header.Index + 1
        Dim Value As String = Nothing
        Dim ID As String = ""

        ' ID becomes the tooltip prefix: for the Exif section of page 0 it is the Exif caption
        ' followed by "0/", so a tag's tooltip reads that prefix plus the tag name.
        If _SetMarker = True Then
            Select Case definition
                Case ExifInfoBook.DefinitionList.IFD
                    ID = _Resources(0) & ExifSection.Page.ToString & "/" 'Page
                Case ExifInfoBook.DefinitionList.Exif
                    ID = _Resources(1) & ExifSection.Page.ToString & "/" 'Exif
                Case ExifInfoBook.DefinitionList.IOP
                    ID = _Resources(2) & ExifSection.Page.ToString & "/" 'Exif Ext
                Case ExifInfoBook.DefinitionList.GPS
                    ID = _Resources(3) & ExifSection.Page.ToString & "/" 'GPS
                Case ExifInfoBook.DefinitionList.MakerNotes
                    If _Tiff IsNot Nothing Then
                        ' For maker notes the prefix comes from the Make and Model tags of page 0
                        ' with "/" removed, since "/" separates the parts. Make "A/B", Model "C"
                        ' and section 1 give the caption, "AB/C/1/".
                        Dim FirstIFD As IFD = _Tiff.Page(0)

                        Dim maker As IFDTag = FirstIFD.Tag(ExifTag.Make)
                        If maker IsNot Nothing Then
                            ID = _Resources(4) & maker.Value.ToString.Replace("/", "") & "/"
                            Dim model As IFDTag = FirstIFD.Tag(ExifTag.Model)
                            If model Is Nothing Then
                                ' Without a Model tag another caption takes its place. Without a
                                ' Make tag, ID stays empty and the tooltip shows only the tag
                                ' name.
                                ID &= _Resources(5) & ExifSection.Page.ToString & "/"
                            Else
                                ID &= model.Value.ToString.Replace("/", "") & "/" & ExifSection.Page.ToString & "/"
                            End If
                        End If
                        FirstIFD = Nothing
                    End If
            End Select
        End If
        ' Rows are collected first and inserted in one call to keep the grid from relaying out per
        ' row.
        Dim newtexte As New List(Of DataGridViewRow)
        If ExifSection.IsFiltered = True AndAlso ExifSection.Filter.Length > 0 Then
            'Selective update
            Using tester As New FilterTester(ExifSection.Filter)
                Dim i As Integer
                Dim j As Integer
                For i = 0 To FullList.Count - 1
                    ' The test runs on the description, the text shown in the first column, not on
                    ' the tag name.
                    If tester.Test(FullList(i).Description) = True Then
                        Value = _ExifTranslation.GetStrValue(ExifSection.Definitionlist, FullList(i).Name, ExifSection.Page, True)
                        If Value Is Nothing Then Continue For
                        ' The value is cut at its first NUL character: "ABC" followed by two NULs
                        ' shows as "ABC".
                        j = Value.IndexOf(Chr(0))
                        If j >= 0 Then Value = Value.Substring(0, j)
                        ' A negative MaxDataLength turns truncation off.
                        If MaxDataLength >= 0 AndAlso Value.Length > _MaxDataLength Then Value = Value.Substring(0, _MaxDataLength - 3) & "-Ĭȯ"
                        newtexte.Add(_ExifWriteRow(FullList(i).Description, Value, ID & FullList(i).Name))
                    End If
                Next
            End Using
        Else
            'Full update
            Dim i As Integer
            For i = 0 To FullList.Count - 1
                ' Full update: every tag that has a value becomes a row.
                Value = _ExifTranslation.GetStrValue(ExifSection.Definitionlist, FullList(i).Name, ExifSection.Page, True)
                If Value Is Nothing Then Continue For
                Dim j As Integer = Value.IndexOf(Chr(0))
                If j >= 0 Then Value = Value.Substring(0, j)
                If MaxDataLength >= 0 AndAlso Value.Length > _MaxDataLength Then Value = Value.Substring(0, _MaxDataLength - 3) & "-Ĭȯ"
                newtexte.Add(_ExifWriteRow(FullList(i).Description, Value, ID & FullList(i).Name))
            Next
        End If

        ' The Finally marks the section loaded and expanded even if insertion throws, so Expand
        ' will not try to load it again.
        Try
            If UpdateIFD = True Then _Grid.SuspendLayout()
            _Grid.Rows.InsertRange(MarkPos, newtexte.ToArray)
        Finally
            If UpdateIFD = True Then _Grid.ResumeLayout()
            ExifSection.IsLoaded = True
            ExifSection.IsVisible = True
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from IPTC tags in their stored order. Whenever the record changes, a
    ''' header row is appended; each value row is then inserted at the running position i, which
    ''' equals the current row count because rows are only added in sequence. Row visibility follows
    ''' the record section's IsVisible, so a record collapsed earlier stays collapsed for the next
    ''' image.
    ''' </summary>
    Public Sub SetIPTC(ByVal Tags As IPTC)
        ' With _Tiff cleared, header rows get no icon or checkbox, and their hot spots do nothing.
        _Tiff = Nothing

        _Grid.SuspendLayout()

        If _Grid.RowCount > 0 Then _Grid.Rows.Clear()

        Try
            If Tags Is Nothing Then Exit Sub

            Dim LastSet As IPTCRecord = IPTCRecord.Undefined
            ' Remembers the previous tag number so that repeated values of one tag can be shown
            ' without repeating the label.
            Dim LastTag As Byte = &HFF
            Dim header As String = ""
            Dim exst As Boolean = False
            Dim vis As Boolean = False
            Dim v As String
            Dim i As Integer
            Dim istr As Integer
            ' Tags are not sorted here; the grid shows them in the order the IPTC object yields
            ' them.
            For Each datp As IPTCTag In Tags.Tags
                exst = False

                ' A change of record opens a new header; exst marks that the next value row is the
                ' first of its record.
                If datp.Section <> LastSet Then
                    exst = True
                    Select Case datp.Section
                        Case IPTCRecord.Envelope
                            header = _Resources(4)
                        Case IPTCRecord.Application
                            header = _Resources(5)
                        Case IPTCRecord.NewsPhoto
                            header = _Resources(6)
                        Case IPTCRecord.PreObject
                            header = _Resources(7)
                        Case IPTCRecord.[Object]
                            header = _Resources(8)
                        Case IPTCRecord.PostObject
                            header = _Resources(9)
                        Case IPTCRecord.Undefined
                            header = _Resources(10)
                        Case Else
                            header = _Resources(11)
                    End Select

                    ' LastSet is updated before the section lookup so that following tags of the
                    ' same record stay under this header.
                    LastSet = datp.Section

                    Dim exif As GridSection = Nothing
                    Dim e As GridSection
                    For Each e In _IPTCHeads
                        ' A record's section is found by the record value stored in Page; new
                        ' sections start expanded.
                        If e.Page = datp.Section Then
                            exif = e
                            Exit For
                        End If
                    Next

                    If exif Is Nothing Then
                        exif = New GridSection
                        exif.Page = datp.Section
                        exif.IsVisible = True
                        _IPTCHeads.Add(exif)
                    End If

                    With exif
                        .IsExisting = True
                        ' _ExifHeaderRow appends the header, which becomes row i because rows are
                        ' only appended in this loop; i then steps past it.
                        .Header = _ExifHeaderRow(header, Color.White, Color.DeepSkyBlue, Text3DDirection.UpperLeft, exif)
                        .IsExisting = True
                        .IsLoaded = True
                        ' The section's expanded state is copied so that every value row of this
                        ' record gets the same visibility.
                        vis = .IsVisible
                    End With

                    i += 1
                End If

                v = Nothing
                Select Case datp.ValueType
                    Case IPTCValueType.Binary
                        ' Each value type has its own conversion; dates use the format string at
                        ' resource index 12.
                        v = CType(datp.Value, Binary).getASCIIZ(0, 0)
                    Case IPTCValueType.[Byte]
                        v = CStr(datp.Value)
                    Case IPTCValueType.[Date]
                        v = CDate(datp.Value).ToString(_Resources(12))
                    Case IPTCValueType.[Integer]
                        v = CStr(datp.Value)
                    Case IPTCValueType.[Nothing]
                        v = ""
                    Case IPTCValueType.[String]
                        v = CStr(datp.Value)
                    Case IPTCValueType.[UShort]
                        v = CStr(datp.Value)
                    Case IPTCValueType.UTCDateTime
                        v = (CType(datp.Value, UTCDateTime)).ToString
                End Select

                If v IsNot Nothing Then
                    ' InStr is 1-based: a NUL at the fourth character returns 4, and Left keeps
                    ' the first three characters.
                    istr = InStr(v, Chr(0))
                    If istr > 0 Then v = Left(v, istr - 1)
                    If MaxDataLength >= 0 AndAlso v.Length > _MaxDataLength Then v = v.Substring(0, _MaxDataLength - 3) & "-Ĭȯ"
                    ' A value with the same tag number as the one before it in the same record
                    ' gets an empty description, so three values of one repeatable tag show their
                    ' label only once.
                    If exst = False AndAlso datp.Tag = LastTag Then
                        _ExifWriteData("", v, i, datp.Name).Visible = vis
                        i += 1
                    Else
                        _ExifWriteData(datp.Description, v, i, datp.Name).Visible = vis
                        i += 1
                    End If

                    ' LastTag changes only for tags that produced a value.
                    LastTag = datp.Tag
                End If
            Next

            ' Same scroll restore as in SetExif, using the position captured by Clear.
            If _Grid.Rows.Count > _SaveScrollPosition Then
                Try
                    _Grid.FirstDisplayedCell = _Grid.Rows(_SaveScrollPosition).Cells(0)
                Catch : End Try
            ElseIf _Grid.RowCount <> 0 Then
                Try
                    _Grid.FirstDisplayedCell = _Grid.Rows(_Grid.RowCount - 1).Cells(0)
                Catch : End Try
            End If
            ' Reapplies the open text filter to the new rows.
            Filter()
        Finally
            _Grid.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Records the scroll position, resets every section to not existing and not loaded and drops
    ''' its header reference, then removes all rows. Expanded state and filters survive. IPTC
    ''' sections keep their Page because it identifies their record, while the other sections go
    ''' back to -1.
    ''' </summary>
    Public Sub Clear()
        If _Grid.FirstDisplayedCell IsNot Nothing Then
            Try
                ' FirstDisplayedCell can be Nothing or fail while the grid changes; such
                ' exceptions leave the previous position in place.
                _SaveScrollPosition = _Grid.FirstDisplayedCell.RowIndex
            Catch ex As NullReferenceException
            Catch ex As ArgumentOutOfRangeException
            End Try
        End If

        For Each ex As GridSection In _Pages
            ex.Clear()
        Next

        For Each ex As GridSection In _Exif
            ex.Clear()
        Next

        _GPS.Clear()

        For Each ex As GridSection In _MakerNotes
            ex.Clear()
        Next

        ' ClearIsExisting False keeps Page, so SetIPTC finds these sections again by record value.
        For Each ex As GridSection In _IPTCHeads
            ex.Clear(False)
        Next

        If _Grid.Rows.Count > 0 Then _Grid.Rows.Clear()
        _Tiff = Nothing
        _IPTC = Nothing
    End Sub
    Public Property MaxDataLength() As Integer
        Get
            Return _MaxDataLength
        End Get
        Set(ByVal value As Integer)
            _MaxDataLength = value
        End Set
    End Property
    ''' <summary>
    ''' Appends a row with the caption in the first cell and tags that cell with the section, which
    ''' is how every other routine recognizes a header row. It stores the text shadow direction on
    ''' the section and makes every cell read-only, with selection colors equal to the normal colors
    ''' so a selected header keeps its look. The returned row is assigned to the section's Header,
    ''' whose setter adds the filter tooltip.
    ''' </summary>
    Private Function _ExifHeaderRow(ByVal Text As String, ByVal ForeColor As Color, ByVal BackColor As Color, ByVal Direction As Text3DDirection, ByVal Exif As GridSection) As DataGridViewRow
        Dim exifew As DataGridViewRow
        ' Rows.Add returns the index of the new row, which is then fetched as a row object.
        exifew = _Grid.Rows(_Grid.Rows.Add(Text))

        With exifew.Cells(0)
            .ToolTipText = Text
            .Value = Text
            .Style.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Tag = Exif
            Exif.Text3D = Direction
            .Style.WrapMode = DataGridViewTriState.[False]
        End With

        ' Colors go on every cell, because the custom painting of the header row reads each cell's
        ' own style.
        For c As Integer = 0 To exifew.Cells.Count - 1
            With exifew.Cells(c)
                With .Style
                    .BackColor = BackColor
                    .ForeColor = ForeColor
                    .SelectionBackColor = BackColor
                    .SelectionForeColor = ForeColor
                End With
                .ReadOnly = True
            End With
        Next

        Return exifew
    End Function

    ''' <summary>
    ''' Builds a detached two-cell row for ExpandSection's InsertRange. The description gets ";"
    ''' appended and the tooltip goes on the description cell. Returns Nothing when Value is Nothing
    ''' or building fails.
    ''' </summary>
    Private Function _ExifWriteRow(ByVal Description As String, ByVal Value As String, ByVal ToolTipp As String) As DataGridViewRow
        If Value Is Nothing Then Return Nothing
        Try
            Dim t As New DataGridViewRow
            Dim td As New DataGridViewTextBoxCell
            td.Value = Description & ";"
            td.ToolTipText = ToolTipp
            t.Cells.Add(td)
            td = New DataGridViewTextBoxCell
            td.Value = Value
            t.Cells.Add(td)
            Return t
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts a row directly at Pos with the description plus ";" (leading ":" trimmed) and the
    ''' value, and makes both cells read-only. Returns the row, or Nothing when Value is Nothing or
    ''' the insert fails.
    ''' </summary>
    Private Function _ExifWriteData(ByVal Description As String, ByVal Value As String, ByVal Pos As Integer, ByVal ToolTipp As String) As DataGridViewRow
        If Value Is Nothing Then Return Nothing
        Dim Data As DataGridViewRow
        Try
            _Grid.Rows.Insert(Pos, (Description & ";").TrimStart(":"c), Value)
            Data = _Grid.Rows(Pos)
            With Data
                With .Cells(0)
                    .ToolTipText = ToolTipp
                    .ReadOnly = True
                End With
                .Cells(1).ReadOnly = True
            End With
            Return Data
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Row -1 means the current row. Nothing happens unless the row is an expanded header. The
    ''' section is marked collapsed, the header is repainted for its glyph, and the rows below it up
    ''' to the next header are hidden but stay in the grid for quick re-expansion.
    ''' </summary>
    Public Sub Collapse(Optional ByVal Row As Integer = -1)
        If Row = -1 Then Row = _CurrentRow
        If Row < 0 Then Exit Sub
        If Row > _Grid.RowCount - 1 Then Exit Sub

        Dim grid As Windows.Forms.DataGridView = _Grid

        ' Only header rows carry a GridSection, so any other row is left alone.
        If TryCast(grid.Rows(Row).Cells(0).Tag, GridSection) Is Nothing Then Exit Sub

        Dim exif As GridSection = CType(grid.Rows(Row).Cells(0).Tag, GridSection)

        If exif.IsVisible = False Then Exit Sub

        exif.IsVisible = False

        With _Grid
            .InvalidateRow(Row)
            ' The loop stops at the next header, so only this section's rows are hidden.
            For i As Integer = Row + 1 To .Rows.Count - 1
                Dim O As GridSection = TryCast(.Rows(i).Cells(0).Tag, GridSection)
                If O IsNot Nothing Then Exit For
                .Rows(i).Visible = False
            Next
        End With
    End Sub

    ''' <summary>
    ''' If the section's rows are already loaded they are shown again, except while the filter box
    ''' is open, where Filter decides their visibility; otherwise ExpandSection loads them. Filter
    ''' then runs whenever the row index was in range, even when the row was not a header.
    ''' </summary>
    Public Sub Expand(Optional ByVal Row As Integer = -1)
        If Row = -1 Then Row = _CurrentRow
        If Row < 0 Then Exit Sub
        If Row > _Grid.RowCount - 1 Then Exit Sub

        Dim grid As Windows.Forms.DataGridView = _Grid

        If TryCast(grid.Rows(Row).Cells(0).Tag, GridSection) IsNot Nothing Then
            Dim exif As GridSection = CType(grid.Rows(Row).Cells(0).Tag, GridSection)

            If exif.IsVisible = True Then Exit Sub

            exif.IsVisible = True
            If exif.IsLoaded = True Then
                With _Grid
                    .InvalidateRow(Row)
                    For i As Integer = Row + 1 To .Rows.Count - 1
                        Dim O As GridSection = TryCast(.Rows(i).Cells(0).Tag, GridSection)
                        If O IsNot Nothing Then Exit For
                        ' While the filter box is open the rows stay as they are and Filter,
                        ' called below, shows only those that match.
                        If _FilterTextBoxVisible = True Then Continue For
                        .Rows(i).Visible = True
                    Next
                End With
            Else
                ' Unloaded sections are loaded now; ExpandSection marks them loaded and expanded.
                ExpandSection(CType(_Grid.Rows(Row).Cells(0).Tag, GridSection))
            End If
        End If
        Filter()
    End Sub

    ''' <summary>
    ''' Handles clicks on header rows only. In Tiff mode, two 12-pixel hot spots at the right end of
    ''' the row are tested first: the outer one opens the filter list editor and the one 13 pixels
    ''' further left toggles IsFiltered. Otherwise a click in the toggle area expands or collapses
    ''' the section. That area is the whole row when ToggleFullRowClick is on, else the square at
    ''' the left end whose side equals the row height.
    ''' </summary>
    Private Sub _Grid_CellClick(sender As Object, e As Windows.Forms.DataGridViewCellEventArgs) Handles _Grid.CellClick
        ' Passed as UpdateIFD, so ExpandSection suspends layout once more inside the suspension
        ' set here.
        Const thisView As Boolean = True
        If e.RowIndex = -1 Then Exit Sub
        If e.ColumnIndex = -1 Then Exit Sub

        If TypeOf _Grid.Rows(e.RowIndex).Cells(0).Tag Is GridSection Then
            Dim datoriginal As GridSection = CType(_Grid.Rows(e.RowIndex).Cells(0).Tag, GridSection)

            ' The mouse position is read at handling time in grid client coordinates, because the
            ' cell event args carry no point.
            Dim mp As Drawing.Point = _Grid.PointToClient(Control.MousePosition)

            Dim cr As Drawing.Rectangle = _Grid.GetRowDisplayRectangle(e.RowIndex, True)
            Dim width As Integer = cr.Width

            If _Tiff IsNot Nothing Then
                ' Shifts bind looser than subtraction in Visual Basic, so this is (Height - 12)
                ' halved. A 22-pixel row gives 5, so the hot spot starts 17 pixels left of the
                ' row's right edge and 3 pixels below its top.
                Dim halfv As Integer = cr.Height - 12 >> 1

                Dim ptr As New Rectangle(cr.X + cr.Width - halfv - 12,
                                         cr.Y + halfv - 2, 12, 12)

                If ptr.Contains(mp) = True Then
                    ' Every tag description of the section is offered as a choice. The returned
                    ' list replaces the filter, and the Filter setter refreshes the header
                    ' tooltip.
                    Dim header() As ExifInfoNode = _ExifTranslation.GetFullList(datoriginal.Definitionlist, datoriginal.Page).ToArray
                    Dim tag(0 To header.Length - 1) As String
                    For idx As Integer = 0 To tag.GetUpperBound(0)
                        tag(idx) = header(idx).Description
                    Next
                    datoriginal.Filter = EditList(_Grid.FindForm, datoriginal.Filter, _Resources(13), tag, True, -1, True, False)

                    ' Rows are rebuilt only when the filter is active and the rows are loaded.
                    ' Editing the list of an inactive filter just stores it for later.
                    If datoriginal.IsFiltered = True AndAlso datoriginal.IsLoaded = True Then
                        Try
                            _Grid.SuspendLayout()
                            Dim i As Integer = e.RowIndex + 1
                            Do While i < _Grid.RowCount
                                Dim O As GridSection = TryCast(_Grid.Rows(i).Cells(0).Tag, GridSection)
                                If O IsNot Nothing Then Exit Do
                                ' Removing at the same index walks through the section, because
                                ' each removal moves the next row up; the loop ends at the next
                                ' header or the grid's end.
                                _Grid.Rows.RemoveAt(i)
                            Loop
                            datoriginal.IsLoaded = False
                            ' After a rebuild, the rows are reloaded only for an expanded section;
                            ' a collapsed one loads on its next Expand.
                            If datoriginal.IsVisible = True Then ExpandSection(CType(_Grid.Rows(e.RowIndex).Cells(0).Tag, GridSection), thisView)
                        Finally
                            _Grid.ResumeLayout()
                        End Try
                    End If
                    Exit Sub
                End If
                ' The checkbox sits 13 pixels left of the property icon: 12 pixels of icon plus
                ' one pixel of gap.
                ptr.X = ptr.X - 13
                If ptr.Contains(mp) = True Then
                    ' Toggles the filter and repaints the checkbox. When rows are loaded they are
                    ' rebuilt the same way as after editing; unloaded sections pick up the setting
                    ' on their next expansion.
                    datoriginal.IsFiltered = Not datoriginal.IsFiltered
                    _Grid.InvalidateRow(e.RowIndex)

                    If datoriginal.IsLoaded = False Then Exit Sub
                    Try
                        _Grid.SuspendLayout()
                        Dim i As Integer = e.RowIndex + 1
                        Do While i < _Grid.RowCount
                            Dim O As GridSection = TryCast(_Grid.Rows(i).Cells(0).Tag, GridSection)
                            If O IsNot Nothing Then Exit Do
                            _Grid.Rows.RemoveAt(i)
                        Loop
                        datoriginal.IsLoaded = False
                        If datoriginal.IsVisible = True Then ExpandSection(CType(_Grid.Rows(e.RowIndex).Cells(0).Tag, GridSection), thisView)
                    Finally
                        _Grid.ResumeLayout()
                    End Try
                    Exit Sub
                End If
            End If

            ' _ToggleFullRowClick is the backing field of the ToggleFullRowClick auto-property.
            If _ToggleFullRowClick = False Then cr.Width = cr.Height

            ' Expand and Collapse without an argument act on _CurrentRow, which RowEnter sets.
            If cr.Contains(mp) Then
                If datoriginal.IsVisible = False Then
                    Expand()
                Else
                    Collapse()
                End If
            End If
            datoriginal = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Created once from the embedded byte array, and drawn at 12 by 12 pixels as the filter-edit
    ''' hot spot on header rows in Tiff mode.
    ''' </summary>
    Private Shared _PropertyImage As Image = LoadPropertyImage()

    Private Shared Function LoadPropertyImage() As Image
        Dim bytes As Byte() = New Byte() {
            137, 80, 78, 71, 13, 10, 26, 10, 0, 0,
            0, 13, 73, 72, 68, 82, 0, 0, 0, 12,
            0, 0, 0, 12, 8, 6, 0, 0, 1, 33,
            114, 108, 113, 0, 0, 0, 9, 112, 72, 89,
            115, 0, 0, 11, 18, 0, 0, 11, 18, 1,
            210, 221, 126, 252, 0, 0, 1, 220, 73, 68,
            65, 84, 120, 156, 133, 144, 93, 72, 147, 113,
            20, 198, 207, 204, 165, 140, 210, 116, 149, 225,
            133, 210, 7, 17, 93, 117, 97, 93, 152, 99,
            193, 110, 66, 165, 139, 202, 98, 22, 180, 48,
            114, 20, 162, 120, 145, 222, 88, 36, 148, 196,
            66, 150, 81, 96, 69, 212, 154, 20, 8, 21,
            46, 168, 222, 40, 133, 153, 66, 193, 118, 17,
            164, 17, 234, 106, 179, 54, 54, 63, 22, 50,
            63, 106, 251, 245, 238, 29, 149, 68, 208, 15,
            30, 254, 112, 254, 15, 231, 60, 231, 136, 168,
            52, 28, 54, 139, 56, 239, 41, 164, 17, 141,
            112, 108, 6, 25, 30, 137, 241, 89, 113, 112,
            178, 106, 87, 166, 108, 223, 111, 146, 10, 179,
            93, 228, 97, 247, 69, 162, 175, 58, 209, 23,
            216, 252, 242, 233, 203, 52, 225, 169, 185, 140,
            37, 43, 123, 165, 33, 39, 39, 119, 21, 201,
            129, 212, 236, 176, 131, 184, 255, 54, 181, 7,
            219, 144, 187, 158, 183, 120, 67, 41, 90, 91,
            207, 82, 87, 111, 255, 51, 107, 83, 89, 149,
            187, 162, 210, 218, 111, 170, 60, 170, 234, 72,
            191, 173, 241, 252, 128, 44, 103, 115, 113, 161,
            52, 90, 45, 82, 95, 189, 67, 74, 203, 111,
            138, 232, 86, 232, 13, 29, 54, 75, 11, 227,
            61, 68, 7, 157, 48, 214, 137, 97, 167, 130,
            196, 213, 158, 227, 119, 236, 60, 191, 122, 10,
            103, 93, 25, 251, 182, 234, 3, 178, 253, 241,
            188, 196, 147, 224, 114, 221, 231, 242, 153, 227,
            188, 15, 125, 103, 125, 201, 182, 43, 90, 239,
            116, 138, 80, 100, 134, 200, 244, 28, 17, 245,
            205, 55, 150, 118, 105, 31, 187, 247, 90, 95,
            102, 18, 213, 106, 169, 114, 13, 171, 155, 229,
            111, 116, 233, 227, 213, 152, 78, 36, 199, 158,
            76, 18, 126, 1, 1, 15, 169, 143, 189, 240,
            181, 131, 150, 102, 55, 197, 22, 31, 210, 55,
            20, 12, 126, 152, 90, 10, 142, 248, 222, 132,
            152, 112, 51, 239, 187, 69, 64, 185, 68, 232,
            105, 59, 137, 33, 7, 11, 222, 11, 240, 186,
            9, 115, 121, 19, 178, 209, 131, 60, 120, 230,
            103, 86, 205, 165, 244, 185, 184, 113, 218, 196,
            163, 246, 3, 244, 180, 213, 48, 120, 174, 154,
            67, 199, 26, 180, 203, 229, 21, 22, 93, 87,
            231, 23, 137, 46, 123, 143, 116, 247, 122, 89,
            88, 74, 49, 17, 93, 36, 182, 8, 225, 4,
            140, 78, 38, 8, 196, 146, 124, 251, 161, 249,
            89, 179, 97, 75, 215, 239, 220, 222, 119, 81,
            254, 71, 158, 177, 228, 218, 242, 93, 179, 84,
            25, 85, 173, 83, 181, 246, 31, 74, 215, 243,
            127, 153, 127, 2, 203, 157, 45, 89, 29, 105,
            131, 4, 0, 0, 0, 0, 73, 69, 78, 68,
            174, 66, 96, 130}
        Dim ms As New MemoryStream(bytes)
        Using ms
            Try
                LoadPropertyImage = Image.FromStream(ms)
            Finally
                ms.Close()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Row bounds are captured before the cells paint, so CellPainting can place icons relative to
    ''' the whole row rather than to one cell.
    ''' </summary>
    Private Sub _Grid_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles _Grid.RowPrePaint
        _RowBounds = e.RowBounds
    End Sub
    Private _RowBounds As Rectangle

    ''' <summary>
    ''' Takes over painting of every cell and sets Handled so default painting does not draw over
    ''' it. Header band cells are painted clipped one pixel short when rows exist. Header rows get a
    ''' bar, the expand glyph, a shadowed caption and, in Tiff mode, the property icon and filter
    ''' checkbox. Ordinary rows get the focus or hover bar with black text, and default painting
    ''' otherwise.
    ''' </summary>
    Private Sub _Grid_CellPainting(ByVal sender As Object, ByVal e As Windows.Forms.DataGridViewCellPaintingEventArgs) Handles _Grid.CellPainting
        Dim BarColor As Color
        Dim state As CheckBoxState
        Dim grid As DataGridView = CType(sender, DataGridView)
        If e.RowIndex = -1 Then
            Dim cb As Rectangle = e.CellBounds
            If _Grid.RowCount > 0 Then cb.Height -= 1
            e.Graphics.SetClip(cb)
            e.Paint(cb, e.PaintParts)
            e.Graphics.ResetClip()
            e.Handled = True
            Exit Sub
        End If

        ' Only header rows carry a GridSection in their first cell; all other rows take the Else
        ' branch.
        Dim ddt As GridSection = TryCast(grid.Rows(e.RowIndex).Cells(0).Tag, GridSection)
        If ddt IsNot Nothing Then
            With grid.Rows(e.RowIndex)
                Dim sf As Drawing.StringFormat
                Dim brush As New SolidBrush(e.CellStyle.ForeColor)
                Try
                    sf = New Drawing.StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
                    sf.Alignment = StringAlignment.Near
                    sf.LineAlignment = StringAlignment.Center
                    sf.Trimming = StringTrimming.EllipsisCharacter

                    ' For the 9-pixel glyph: a 22-pixel cell gives (22 - 9) halved, so 6 pixels of
                    ' inset.
                    Dim halfv As Integer = e.CellBounds.Height - 9 >> 1
                    Dim ptc As Rectangle = e.CellBounds
                    ' The bar is stretched leftwards to one pixel right of _LastBounds.X while its
                    ' right edge stays one pixel inside the cell: width grows by X - _LastBounds.X
                    ' - 2, and X moves to _LastBounds.X + 1.
                    ptc.Width = ptc.Width + (ptc.X - _LastBounds.X - 2)
                    ptc.X = _LastBounds.X + 1

                    ' Only the border is painted by the grid; the rest is drawn here.
                    e.Paint(e.CellBounds, DataGridViewPaintParts.Border)

                    Dim hove As Boolean = False
                    ' Priority is the hovered row first, then the focused current row, then the
                    ' cell's back color with a translucent highlight when the row is selected.
                    Select Case True
                        Case e.RowIndex = _MouseRow
                            hove = True
                            ' On the first displayed row the bar is moved down one pixel,
                            ' presumably to keep clear of the header band's bottom line, and is
                            ' restored right after drawing.
                            If _Grid.FirstDisplayedScrollingRowIndex = e.RowIndex Then
                                ptc.Y += 1
                                ptc.Height -= 1
                            End If
                            Select Case RenraRia.Skin.Skin.SkinStyle
                                Case RenraRia.Skin.Skin.SkinStyleMember.Windows8 'Aero
                                    If (Control.MouseButtons And MouseButtons.Left) <> 0 Then
                                        DrawWin8Bar(ptc, e.Graphics, BarType.Pressed, BarColor)
                                    Else
                                        DrawWin8Bar(ptc, e.Graphics, BarType.Hover, BarColor)
                                    End If
                                Case Else 'Classic
                                    If (Control.MouseButtons And MouseButtons.Left) <> 0 Then
                                        DrawVistaBar(ptc, e.Graphics, BarType.Pressed, BarColor)
                                    Else
                                        DrawVistaBar(ptc, e.Graphics, BarType.Hover, BarColor)
                                    End If
                            End Select
                            If _Grid.FirstDisplayedScrollingRowIndex = e.RowIndex Then
                                ptc.Y -= 1
                                ptc.Height += 1
                            End If
                        Case _FocusControl = True AndAlso _CurrentRow = e.RowIndex
                            hove = True
                            DrawGlassBarLight(ptc, Color.Gold, e.Graphics)
                        Case Else
                            DrawBarOS(ptc, e.CellStyle.BackColor, e.Graphics)
                            If .Selected = True Then
                                Dim HighlightColor As Color = Color.FromArgb(128, SystemColors.Highlight)
                                Using bgr As New SolidBrush(HighlightColor)
                                    e.Graphics.FillRectangle(bgr, ptc)
                                End Using
                            End If
                    End Select

                    ' The glyph and text area is raised by one pixel for the rest of the drawing.
                    ptc.Y -= 1

                    ' A minus glyph marks an expanded section and a plus glyph a collapsed one.
                    Select Case CType(.Cells(0).Tag, GridSection).IsVisible
                        Case True
                            e.Graphics.DrawImage(My.Resources.ListMinus, halfv + ptc.X, halfv + ptc.Y, 9, 9)
                        Case False
                            e.Graphics.DrawImage(My.Resources.ListPlus, halfv + ptc.X, halfv + ptc.Y, 9, 9)
                    End Select

                    ' Caption text, which may get the filter marker appended below.
                    Dim st As String = .Cells(0).FormattedValue.ToString
                    ' Icon coordinates come from the row bounds captured in RowPrePaint.
                    Dim y As Integer = _RowBounds.Y + halfv - 2
                    Dim x As Integer = (_RowBounds.X + _RowBounds.Width) - halfv

                    ' In Tiff mode a filtered caption gets a marker character and the filter
                    ' entries joined by ":" and closed by "|", so the filter {"iso","flash"}
                    ' appends the marker, "iso:flash|".
                    If _Tiff IsNot Nothing Then
                        x -= 12

                        halfv = (_RowBounds.Height - 12) >> 1
                        e.Graphics.DrawImage(_PropertyImage, x, y, 12, 12)
                        x -= 13
                        With CType(.Cells(0).Tag, GridSection)
                            Select Case .IsFiltered
                                Case True
                                    state = CheckBoxState.CheckedNormal
                                    st &= ChrW(10077) & String.Join(":", .Filter) & "|"
                                Case False
                                    state = CheckBoxState.UncheckedNormal
                            End Select
                            CheckBoxRenderer.DrawCheckBox(e.Graphics, New Point(x, y), state)
                        End With
                    End If
                    ' The text starts one row height in, past the glyph.
                    ptc.X += ptc.Height 'Leerzeichen zwischen Zeilentext
                    ' The text ends 4 pixels before the leftmost icon, or before the right margin
                    ' when no icons are drawn.
                    ptc.Width = x - ptc.X - 4

                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8 'Aero
                            ' With the Windows 8 skin, a caption wider than its area is moved down
                            ' one pixel.
                            Dim sizest As SizeF = e.Graphics.MeasureString(st, e.CellStyle.Font, ptc.Width << 1)
                            If sizest.Width > ptc.Width Then
                                ptc.Y += 1
                            End If
                    End Select

                    ' The caption is drawn twice, the second time offset by one pixel, for a
                    ' shadow: hovered rows get a white shadow under black text, UpperLeft a dark
                    ' shadow up and to the left, LowerRight a light shadow down and to the right.
                    Select Case True
                        Case hove
                            ptc.Offset(1, 1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, BrushWhiteTransparent, ptc, sf)
                            ptc.Offset(-1, -1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, Brushes.Black, ptc, sf)
                        Case CType(.Cells(0).Tag, GridSection).Text3D = Text3DDirection.UpperLeft
                            ptc.Offset(-1, -1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, BrushBlackTransparent, ptc, sf)
                            ptc.Offset(1, 1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, brush, ptc, sf)
                        Case CType(.Cells(0).Tag, GridSection).Text3D = Text3DDirection.LowerRight
                            ptc.Offset(1, 1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, BrushWhiteTransparent, ptc, sf)
                            ptc.Offset(-1, -1)
                            e.Graphics.DrawString(st, e.CellStyle.Font, brush, ptc, sf)
                        Case Else
                            e.Graphics.DrawString(st, e.CellStyle.Font, brush, ptc, sf)
                    End Select
                Finally
                    brush.Dispose()
                    sf = Nothing
                End Try
            End With
            With e
                .Handled = True
            End With
        Else
            ' Ordinary data rows.
            Dim r As Rectangle = e.CellBounds
            r.Width -= 1
            r.Height -= 1

            Select Case True
                ' Colors are changed only for this paint call and restored afterwards, so the
                ' override affects this cell only.
                Case _CurrentRow = e.RowIndex AndAlso _FocusControl = True
                    Dim SelForeColor As Color = Color.Black
                    DrawGlassBarLight(r, Color.Gold, e.Graphics)
                    With e
                        Dim DefSelForeColor As Color
                        DefSelForeColor = .CellStyle.SelectionForeColor

                        .CellStyle.SelectionForeColor = SelForeColor

                        .Paint(.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground)

                        .CellStyle.SelectionForeColor = DefSelForeColor
                    End With
                Case _MouseRow = e.RowIndex
                    r.Y += 1
                    r.Height -= 1
                    Dim HoverForeColor As Color = Color.Black
                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8 'Aero
                            DrawWin8Bar(r, e.Graphics, BarType.Hover, BarColor)
                        Case Else 'Classic
                            DrawVistaBar(r, e.Graphics, BarType.Hover, BarColor)
                    End Select
                    With e
                        Dim DefForeColor, DefSelForeColor As Color
                        DefSelForeColor = .CellStyle.SelectionForeColor
                        DefForeColor = .CellStyle.ForeColor
                        .CellStyle.SelectionForeColor = HoverForeColor
                        .CellStyle.ForeColor = HoverForeColor

                        .Paint(.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground)

                        .CellStyle.SelectionForeColor = DefSelForeColor
                        .CellStyle.ForeColor = DefForeColor
                    End With
                Case Else
                    ' Neither focused nor hovered: the grid paints the cell normally.
                    e.Paint(e.CellBounds, e.PaintParts)
            End Select
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Type-ahead search on the first column. A key pressed within 500 ms of the previous one
    ''' extends the search string. After a pause, or when the same key repeats, the search restarts
    ''' with that single character and begins after the selected row, so repeated presses step
    ''' through rows starting with that letter. The search runs to the end and then wraps from the
    ''' top to the selected row, and hidden rows are skipped because SelectDataGridRow refuses them.
    ''' </summary>
    Private Sub _GridKeyPress(ByVal sender As Object, ByVal e As Windows.Forms.KeyPressEventArgs) Handles _Grid.KeyPress
        Static KeyString As String = ""
        Static lastpresskey As Char = Nothing
        Static LastTime As Date = Now
        ' Checker is True only while a search is running and is reset in the Finally.
        Static Checker As Boolean = False

        Dim FirstVal As Integer
        Dim index As Integer
        Dim scan As Integer
        Dim test As Date = Now
        FirstVal = 0

        Dim checkkey As String = e.KeyChar.ToString.ToLower

        ' Only characters in these ranges and the listed extras take part; any other key empties
        ' the search string.
        If checkkey >= "`" AndAlso checkkey <= "{" _
                    OrElse checkkey >= "1" AndAlso checkkey <= "8" _
                    OrElse checkkey = "å" OrElse checkkey = "÷" OrElse checkkey = "ý" _
                    OrElse checkkey = "Å" OrElse checkkey = "×" OrElse checkkey = "Ý" OrElse checkkey = "Þ" Then
            Try
                If Checker = False AndAlso test >= LastTime Then
                    KeyString = CStr(e.KeyChar)
                    FirstVal = 1
                ElseIf e.KeyChar = lastpresskey Then
                    KeyString = CStr(e.KeyChar)
                    FirstVal = 1
                Else
                    KeyString += e.KeyChar
                    FirstVal = 0
                End If

                ' Comparison is case-insensitive: both the typed string and the cell text are
                ' lowercased.
                Dim searchtxt As String = KeyString.ToLower

                Checker = True
                With CType(sender, DataGridView)
                    If .RowCount = 0 Then Exit Sub
                    index = 0
                    ' The search starts at the first selected row, or at row 0 when nothing is
                    ' selected.
                    If .SelectedRows.Count > 0 Then index = .SelectedRows(0).Index

                    ' FirstVal 1 skips the selected row when the search restarts, so the next
                    ' match is found rather than the current one.
                    For scan = index + FirstVal To .RowCount - 1
                        If Left(CStr(.Rows(scan).Cells(0).Value), searchtxt.Length).ToLower = searchtxt _
                        AndAlso SelectDataGridRow(CType(sender, DataGridView), scan) = True Then
                            Exit Sub
                        End If
                    Next

                    ' Wraps around from the top up to and including the start row.
                    For scan = 0 To index
                        If Left(CStr(.Rows(scan).Cells(0).Value), searchtxt.Length).ToLower = searchtxt _
                        AndAlso SelectDataGridRow(CType(sender, DataGridView), scan) = True Then
                            Exit Sub
                        End If
                    Next
                End With
            Finally
                ' Opens the 500 ms window in which the next key extends the search.
                LastTime = Now.AddMilliseconds(500)
                lastpresskey = e.KeyChar
                Checker = False
            End Try
        Else
            ' Any other character ends the search, so the next valid key starts a fresh one.
            KeyString = ""
        End If
    End Sub

    ''' <summary>
    ''' The focus flag makes the current row paint with the gold bar. The header band is repainted
    ''' too.
    ''' </summary>
    Private Sub _Grid_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.Enter
        _FocusControl = True
        _Grid.Invalidate(New Rectangle(0, 0, _Grid.DisplayRectangle.Width, _Grid.ColumnHeadersHeight))
        If _CurrentRow > -1 AndAlso _CurrentRow < _Grid.RowCount Then
            _Grid.InvalidateRow(_CurrentRow)
        End If
    End Sub

    ''' <summary>
    ''' Repaints the header band, 2 pixels wider than the display area, when the grid becomes
    ''' visible.
    ''' </summary>
    Private Sub _Grid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.VisibleChanged
        With CType(sender, DataGridView)
            If .Visible = True Then
                .Invalidate(New Rectangle(0, 0, .DisplayRectangle.Width + 2, .ColumnHeadersHeight))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Without focus the current row goes back to normal painting.
    ''' </summary>
    Private Sub _Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.Leave
        _FocusControl = False
        If _CurrentRow > -1 AndAlso _CurrentRow < _Grid.RowCount Then
            _Grid.InvalidateRow(_CurrentRow)
        End If
    End Sub

    ''' <summary>
    ''' Stores the row used by Expand, Collapse, KeyDown and the focus painting; -1 means no row.
    ''' </summary>
    Private Sub _Grid_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _Grid.RowEnter
        _CurrentRow = e.RowIndex
        If e.RowIndex > -1 Then
            _Grid.InvalidateRow(e.RowIndex)
        End If
    End Sub

    Private Sub _Grid_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _Grid.RowLeave
        If e.RowIndex > -1 Then
            _Grid.InvalidateRow(e.RowIndex)
        End If
    End Sub
    ''' <summary>
    ''' Finds the displayed row under a client point by testing row display rectangles from the
    ''' first displayed row onwards. It counts visible rows and stops once past the number of
    ''' displayed rows. Returns -1 when no row contains the point; an empty grid makes the loop
    ''' start at -1, which is skipped.
    ''' </summary>
    Protected Function _dgmousePointtoRow(ByVal p As Drawing.Point) As Integer
        Dim visibpagecount As Integer = _Grid.DisplayedRowCount(True)
        Dim visibpage As Integer = 0

        For i As Integer = _Grid.FirstDisplayedScrollingRowIndex To _Grid.RowCount - 1
            If i = -1 Then Continue For

            Dim cr As Rectangle = _Grid.GetRowDisplayRectangle(i, True)

            If cr.Contains(p) Then
                Return i
            End If
            If _Grid.Rows(i).Visible = True Then visibpage += 1
            If visibpage > visibpagecount Then Exit For
        Next

        Return -1
    End Function
    ''' <summary>
    ''' The timer fires once: it is stopped, disposed and cleared so the next wheel event creates a
    ''' new one. Hover is then recomputed from the current cursor position, since scrolling moved
    ''' rows under a mouse that did not move.
    ''' </summary>
    Private Sub _MouseTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles _MouseTimer.Tick
        _MouseTimer.Stop()
        _MouseTimer.Dispose()
        _MouseTimer = Nothing

        _ReportGridMouseHover(_Grid.PointToClient(Control.MousePosition))
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so assigning a new timer hooks it to _MouseTimerTick.
    ''' </summary>
    Private WithEvents _MouseTimer As Windows.Forms.Timer

    ''' <summary>
    ''' -1 when no row is hovered.
    ''' </summary>
    Private _MouseRow As Integer = -1 'Variable f. RowPrePaint Ereignis
    Private _LastBounds As Rectangle = Rectangle.Empty 'Variable f. RowPrePaint Ereignis
    ''' <summary>
    ''' True between the grid's Enter and Leave events.
    ''' </summary>
    Private _FocusControl As Boolean = False
    Private _CurrentRow As Integer = -1
    ''' <summary>
    ''' Backed by _HotTracking, which is the field the code reads; LoadProperties and SaveProperties
    ''' persist it.
    ''' </summary>
    Public Property HotTracking As Boolean = True
    ''' <summary>
    ''' True: a click anywhere on a header row toggles it. False: only the square at its left end
    ''' does.
    ''' </summary>
    Public Property ToggleFullRowClick As Boolean = True

    ''' <summary>
    ''' Clears the hover row, repaints it and restores the default cursor.
    ''' </summary>
    Private Sub _GridMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.MouseLeave
        If _MouseRow > -1 AndAlso _MouseRow < _Grid.RowCount Then
            _Grid.InvalidateRow(_MouseRow)
        End If
        _MouseRow = -1
        If _Grid.Cursor IsNot Cursors.Default Then _Grid.Cursor = Cursors.Default
    End Sub
    Private Sub _GridMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Grid.MouseMove
        _ReportGridMouseHover(e.Location)
    End Sub
    ''' <summary>
    ''' Each wheel step restarts a 10 ms timer, so hover is updated once the scrolling has settled.
    ''' </summary>
    Private Sub _GridMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Grid.MouseWheel
        If _MouseTimer IsNot Nothing Then
            _MouseTimer.Stop()
        Else
            _MouseTimer = New Windows.Forms.Timer With {.Interval = 10}
        End If
        _MouseTimer.Start()
    End Sub
    ''' <summary>
    ''' Repaints the row under the mouse, so the pressed bar appears while the button is down.
    ''' </summary>
    Private Sub _GridMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Grid.MouseDown
        Dim idx As Integer = _dgmousePointtoRow(e.Location)
        If idx > -1 AndAlso idx < _Grid.RowCount Then
            _Grid.InvalidateRow(idx)
        End If
    End Sub
    ''' <summary>
    ''' Repaints the row so it goes from the pressed bar back to the hover bar.
    ''' </summary>
    Private Sub _GridMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _Grid.MouseUp
        Dim idx As Integer = _dgmousePointtoRow(e.Location)
        If idx > -1 AndAlso idx < _Grid.RowCount Then
            _Grid.InvalidateRow(idx)
        End If
    End Sub
    ''' <summary>
    ''' Updates the hovered row and the cursor for a client point.
    ''' </summary>
    Private Sub _ReportGridMouseHover(ByVal p As Drawing.Point)
        Dim idx As Integer = _dgmousePointtoRow(p)
        With _Grid
            ' A hover index beyond the rows left after a rebuild is dropped.
            If _MouseRow >= _Grid.RowCount Then _MouseRow = -1

            'Hat die Mausposition gewechselt?
            If _HotTracking = True AndAlso idx <> _MouseRow Then
                Dim r As Integer
                Try
                    ' When the hover row changes, the nearest visible row above the old hover row
                    ' is repainted as well as the old and new rows. Update then paints them at
                    ' once instead of waiting for the message loop.
                    For r = _MouseRow - 1 To 0 Step -1
                        If .Rows(r).Visible = True Then
                            .InvalidateRow(r)
                        Else
                            Continue For
                        End If
                        Exit For
                    Next

                    If _MouseRow > -1 AndAlso _MouseRow < _Grid.RowCount Then
                        _Grid.InvalidateRow(_MouseRow)
                    End If
                    _MouseRow = idx
                    If _MouseRow > -1 AndAlso _MouseRow < _Grid.RowCount Then
                        _Grid.InvalidateRow(_MouseRow)
                    End If
                    _Grid.Update()

                Catch : End Try
            End If
            'Hover Icon
            If idx > -1 Then
                ' Over a header row the cursor becomes a hand on the same hot spots CellClick
                ' reacts to, computed with the same geometry.
                Dim datoriginal As GridSection = TryCast(.Rows(idx).Cells(0).Tag, GridSection)
                If datoriginal IsNot Nothing Then
                    Dim cr As Rectangle = _Grid.GetRowDisplayRectangle(idx, True)
                    Dim widthv As Integer = cr.Width

                    Dim exif As GridSection = TryCast(_Grid.Rows(idx).Cells(0).Tag, GridSection)

                    If _Tiff IsNot Nothing Then
                        Dim halfv As Integer = cr.Height - 12 >> 1

                        Dim ptr As New Rectangle(cr.X + cr.Width - halfv - 12,
                                                 cr.Y + halfv - 2, 12, 12)

                        If ptr.Contains(p) = True Then
                            If _Grid.Cursor IsNot Cursors.Hand Then _Grid.Cursor = Cursors.Hand
                            Exit Sub
                        End If
                        ptr.X = ptr.X - 13
                        If ptr.Contains(p) = True Then
                            If _Grid.Cursor IsNot Cursors.Hand Then _Grid.Cursor = Cursors.Hand
                            Exit Sub
                        End If

                    End If
                    ' Same toggle area as in CellClick.
                    If _ToggleFullRowClick = False Then cr.Width = cr.Height
                    If cr.Contains(p) Then
                        If _Grid.Cursor IsNot Cursors.Hand Then _Grid.Cursor = Cursors.Hand
                        Exit Sub
                    End If
                End If
            End If
            If _Grid.Cursor IsNot Cursors.Default Then _Grid.Cursor = Cursors.Default
        End With
    End Sub

    ''' <summary>
    ''' A double click on a header row runs the click handling once more; other rows are ignored.
    ''' </summary>
    Private Sub _Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _Grid.CellDoubleClick
        If e.RowIndex = -1 Then Exit Sub
        If TryCast(_Grid.Rows(e.RowIndex).Cells(0).Tag, GridSection) Is Nothing Then Exit Sub
        _Grid_CellClick(sender, e)
    End Sub

    ''' <summary>
    ''' On a header row, the plus and minus keys expand or collapse it and consume the key. F3,
    ''' Ctrl+F and Ctrl+F3 toggle the filter box. Alt+Up and Alt+Down move the current cell to the
    ''' previous or next header row in the same column, falling back to the first or last row.
    ''' </summary>
    Private Sub _Grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Grid.KeyDown
        If _CurrentRow = -1 Then Exit Sub

        If _CurrentRow < _Grid.RowCount Then
            ' Only a header row reacts to the plus and minus keys; on other rows they fall through
            ' to the shortcuts below.
            If TryCast(_Grid.Rows(_CurrentRow).Cells(0).Tag, GridSection) IsNot Nothing Then
                With CType(_Grid.Rows(_CurrentRow).Cells(0).Tag, GridSection)
                    Select Case e.KeyData
                        Case Keys.Oemplus, Keys.Add
                            Expand()
                            e.SuppressKeyPress = True
                            Exit Sub
                        Case Keys.OemMinus, Keys.Subtract
                            Collapse()
                            e.SuppressKeyPress = True
                            Exit Sub
                    End Select
                End With
            End If
        End If

        Dim CurrentPosition As Point
        Select Case e.KeyData
            Case Keys.F3, Keys.Control Or Keys.F, Keys.Control Or Keys.F3
                'Toggle filter Textbox
                ToggleFilterTextBox()
                e.SuppressKeyPress = True
            Case Keys.Alt Or Keys.Up
                e.SuppressKeyPress = True
                If _Grid.RowCount = 0 Then Exit Sub
                CurrentPosition = _Grid.CurrentCellAddress
                ' With no current column the first column is used; with no current row the jump
                ' goes straight to the first row.
                If CurrentPosition.X = -1 Then CurrentPosition.X = 0

                If CurrentPosition.Y = -1 Then
                    _Grid.CurrentCell = _Grid.Rows(0).Cells(CurrentPosition.X)
                    Exit Sub
                End If
                ' Walks upwards and stops at the first header found.
                For i2 As Integer = CurrentPosition.Y - 1 To 0 Step -1
                    Dim exif As GridSection = TryCast(_Grid.Rows(i2).Cells(0).Tag, GridSection)
                    If exif Is Nothing Then
                        Continue For
                    Else
                        _Grid.CurrentCell = _Grid.Rows(i2).Cells(CurrentPosition.X)
                        Exit Sub
                    End If
                Next
                _Grid.CurrentCell = _Grid.Rows(0).Cells(CurrentPosition.X)
            Case Keys.Alt Or Keys.Down
                e.SuppressKeyPress = True
                If _Grid.RowCount = 0 Then Exit Sub
                CurrentPosition = _Grid.CurrentCellAddress
                If CurrentPosition.X = -1 Then CurrentPosition.X = 0

                If CurrentPosition.Y = -1 Then
                    _Grid.CurrentCell = _Grid.Rows(_Grid.RowCount - 1).Cells(CurrentPosition.X)
                    Exit Sub
                End If

                ' Walks downwards to the next header; without one the last row becomes current.
                For i2 As Integer = CurrentPosition.Y + 1 To _Grid.RowCount - 1
                    Dim exif As GridSection = TryCast(_Grid.Rows(i2).Cells(0).Tag, GridSection)
                    If exif Is Nothing Then
                        Continue For
                    Else
                        _Grid.CurrentCell = _Grid.Rows(i2).Cells(CurrentPosition.X)
                        Exit Sub
                    End If
                Next
                _Grid.CurrentCell = _Grid.Rows(_Grid.RowCount - 1).Cells(CurrentPosition.X)
        End Select
    End Sub

    Public Sub InitDefaults() Implements Initable.InitDefaults
    End Sub

    ''' <summary>
    ''' Reads the settings under keys built from _Name. Visibility lists are comma-separated
    ''' integers (nonzero means expanded; SaveProperties writes -1 and 0). Filter-active lists are
    ''' comma-separated Booleans. Filter lists hold one entry per section separated by ChrW(30),
    ''' with a section's entries separated by "|". Pages and maker notes are restored only while
    ''' their lists are still empty, so a later call does not override the current state. Missing or
    ''' unparsable values fall back to defaults.
    ''' </summary>
    Public Sub LoadProperties(ByVal Properties As INI.Section) Implements Initable.LoadProperties
        If Properties Is Nothing Then Exit Sub
        Try
            ' The scroll row defaults to "1", and a value that is not an integer is ignored.
            _SaveScrollPosition = CInt(Properties.KeyExt(_Name & ListFirstDisplayed, "1"))
        Catch
        End Try

        Dim Invis() As String
        Dim FilterInvis() As String
        Dim FilterInhalt() As String
        Dim VisibleValue As String
        Dim FilterActiveValue As String
        Dim FilterValue As String
        Dim Exifliste As List(Of GridSection)

        Exifliste = _Pages

        VisibleValue = Properties.KeyExt(_Name & ListPages & ListVisible, "")
        FilterActiveValue = Properties.KeyExt(_Name & ListPages & ListFilterActive, "")
        FilterValue = Properties.KeyExt(_Name & ListPages & ListFilter, "")

        ' Visible "-1,0", FilterActive "-1" and Filter "iso|flash" give two entries. FilterActive
        ' and Filter are padded to two, and a padding entry converts to False or to an empty
        ' filter. Page 0 then starts expanded with the filter {"iso","flash"} active, and page 1
        ' starts collapsed.
        If Exifliste.Count = 0 AndAlso String.IsNullOrEmpty(VisibleValue) = False Then
            Invis = VisibleValue.Split(","c)

            If String.IsNullOrEmpty(FilterActiveValue) = True Then
                ReDim FilterInvis(Invis.GetUpperBound(0))
            Else
                FilterInvis = FilterActiveValue.Split(","c)
                If FilterInvis.Length <> Invis.Length Then
                    ReDim Preserve FilterInvis(Invis.GetUpperBound(0))
                End If
            End If
            If String.IsNullOrEmpty(FilterValue) = True Then
                ReDim FilterInhalt(Invis.GetUpperBound(0))
            Else
                ' ChrW(30) separates the sections' lists because "|" already separates entries
                ' within one list.
                FilterInhalt = FilterValue.Split(ChrW(30))
                If FilterInhalt.Length <> Invis.Length Then
                    ReDim Preserve FilterInhalt(Invis.GetUpperBound(0))
                End If
            End If

            For i As Integer = 0 To Invis.GetUpperBound(0)
                Dim ivis As String = Invis(i)
                Dim fkb As Boolean
                Try
                    fkb = CBool(FilterInvis(i))
                Catch
                    fkb = False
                End Try
                Dim fkey() As String = New String() {}
                If String.IsNullOrEmpty(FilterInhalt(i)) = False Then fkey = FilterInhalt(i).Split("|"c)
                ' A non-numeric entry still adds a default section, so positions stay aligned with
                ' page numbers.
                If IsNumeric(ivis) = True Then
                    Exifliste.Add(New GridSection With {.IsVisible = CInt(ivis), .IsFiltered = fkb, .Filter = fkey})
                Else
                    Exifliste.Add(New GridSection)
                End If
            Next
        End If
        Exifliste = Nothing

        Exifliste = _Exif

        VisibleValue = Properties.KeyExt(_Name & ListExif & ListVisible, "")
        FilterActiveValue = Properties.KeyExt(_Name & ListExif & ListFilterActive, "")
        FilterValue = Properties.KeyExt(_Name & ListExif & ListFilter, "")

        ' Positions 0 and 1 map to the Exif and interoperability sections; a stored list of any
        ' other length is ignored.
        If Exifliste.Count = 2 AndAlso String.IsNullOrEmpty(VisibleValue) = False Then
            Invis = VisibleValue.Split(","c)

            If String.IsNullOrEmpty(FilterActiveValue) = True Then
                ReDim FilterInvis(1)
            Else
                FilterInvis = FilterActiveValue.Split(","c)
                If FilterInvis.Length <> 2 Then
                    ReDim Preserve FilterInvis(1)
                End If
            End If
            If String.IsNullOrEmpty(FilterValue) = True Then
                ReDim FilterInhalt(1)
            Else
                FilterInhalt = FilterValue.Split(ChrW(30))
                If FilterInhalt.Length <> 2 Then
                    ReDim Preserve FilterInhalt(1)
                End If
            End If

            If Invis.Length = 2 Then
                For i As Integer = 0 To 1
                    Dim fkb As Boolean
                    Try
                        fkb = CBool(FilterInvis(i))
                    Catch
                        fkb = False
                    End Try
                    Dim fkey() As String = New String() {}
                    If String.IsNullOrEmpty(FilterInhalt(i)) = False Then fkey = FilterInhalt(i).Split("|"c)

                    With _Exif(i)
                        ' CInt of the text becomes a Boolean: any nonzero number expands the
                        ' section.
                        If IsNumeric(Invis(i)) = True Then .IsVisible = CInt(Invis(i))
                        .IsFiltered = fkb
                        .Filter = fkey
                    End With
                Next
            End If
        End If
        Exifliste = Nothing

        'GPS
        Dim Val As String = Properties.KeyExt(_Name & ListGPS & ListVisible, "")
        ' GPS stores plain values rather than lists, because it is a single section.
        If String.IsNullOrEmpty(Val) = False Then
            If IsNumeric(Val) Then _GPS.IsVisible = CInt(Val)
            _GPS.IsFiltered = Properties.KeyExt(_Name & ListGPS & ListFilterActive, False)
            _GPS.Filter = Properties.KeyExt(_Name & ListGPS & ListFilter, "").Split("|"c)
        End If

        'Makernotes
        Exifliste = _MakerNotes

        VisibleValue = Properties.KeyExt(_Name & ListMakerNotes & ListVisible, "")
        FilterActiveValue = Properties.KeyExt(_Name & ListMakerNotes & ListFilterActive, "")
        FilterValue = Properties.KeyExt(_Name & ListMakerNotes & ListFilter, "")

        ' Maker notes follow the same scheme as pages, keyed by maker-note index.
        If Exifliste.Count = 0 AndAlso String.IsNullOrEmpty(VisibleValue) = False Then
            Invis = VisibleValue.Split(","c)

            If String.IsNullOrEmpty(FilterActiveValue) = True Then
                ReDim FilterInvis(Invis.GetUpperBound(0))
            Else
                FilterInvis = FilterActiveValue.Split(","c)
                If FilterInvis.Length <> Invis.Length Then
                    ReDim Preserve FilterInvis(Invis.GetUpperBound(0))
                End If
            End If
            If String.IsNullOrEmpty(FilterValue) = True Then
                ReDim FilterInhalt(Invis.GetUpperBound(0))
            Else
                FilterInhalt = FilterValue.Split(ChrW(30))
                If FilterInhalt.Length <> Invis.Length Then
                    ReDim Preserve FilterInhalt(Invis.GetUpperBound(0))
                End If
            End If

            For i As Integer = 0 To Invis.GetUpperBound(0)
                Dim val2 As String = Invis(i)
                Dim fkb As Boolean
                Try
                    fkb = CBool(FilterInvis(i))
                Catch
                    fkb = False
                End Try
                Dim fkey() As String = New String() {}
                If String.IsNullOrEmpty(FilterInhalt(i)) = False Then fkey = FilterInhalt(i).Split("|"c)
                If IsNumeric(val2) Then
                    Exifliste.Add(New GridSection With {.IsVisible = CInt(val2), .IsFiltered = fkb, .Filter = fkey})
                Else
                    Exifliste.Add(New GridSection)
                End If
            Next
        End If
        Exifliste = Nothing

        ' Name returns _Name; both options default to True when their keys are absent.
        _ToggleFullRowClick = Properties.KeyExt(Name & ListFullRowClick, True)
        _HotTracking = Properties.KeyExt(Name & ListHotTracking, True)
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' Collapses and unfilters every page, Exif, GPS and maker-note section, restores the option
    ''' defaults and hides every data row while header rows stay. IPTC sections are left as they
    ''' are.
    ''' </summary>
    Public Sub ResetProperties() Implements Initable.ResetProperties
        For Each v As GridSection In _Pages
            v.IsVisible = False
            v.IsFiltered = False
            v.Filter = New String() {}
        Next
        For Each v As GridSection In _Exif
            v.IsVisible = False
            v.IsFiltered = False
            v.Filter = New String() {}
        Next
        For Each v As GridSection In _MakerNotes
            v.IsFiltered = False
            v.Filter = New String() {}
            v.IsVisible = False
        Next

        _GPS.IsVisible = False
        _GPS.IsFiltered = False
        _GPS.Filter = New String() {}

        _ToggleFullRowClick = True
        _HotTracking = True

        ' Layout is suspended while each data row is hidden individually.
        _Grid.SuspendLayout()
        For Each row As DataGridViewRow In CType(_Grid.Rows, IEnumerable)
            Dim O As GridSection = TryCast(row.Cells(0).Tag, GridSection)
            If O IsNot Nothing Then Continue For
            row.Visible = False
        Next
        _Grid.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Mirror of LoadProperties. CInt(True) is -1 in Visual Basic, so expanded sections are written
    ''' as "-1". Group lists are written only when the group has sections; GPS is always written.
    ''' </summary>
    Public Sub SaveProperties(ByVal Prop As INI.Section) Implements Initable.SaveProperties
        If Prop Is Nothing Then Exit Sub
        Dim Result As New List(Of String)
        Dim ResultFilterActive As New List(Of String)
        Dim ResultFilter As New List(Of String)
        ' This is the position captured by the last Clear, not the row shown right now.
        Prop.Key(_Name & ListFirstDisplayed) = _SaveScrollPosition.ToString

        For Each ex As GridSection In _Pages
            Result.Add(CInt(ex.IsVisible).ToString)
            ResultFilterActive.Add(CInt(ex.IsFiltered).ToString)
            ResultFilter.Add(String.Join("|", ex.Filter))
        Next
        If Result.Count > 0 Then
            Prop.Key(_Name & ListPages & ListVisible) = String.Join(",", Result.ToArray)
            Prop.Key(_Name & ListPages & ListFilterActive) = String.Join(",", ResultFilterActive.ToArray)
            ' Each section's filter is joined by "|", and the sections by ChrW(30), matching the
            ' splits in LoadProperties.
            Prop.Key(_Name & ListPages & ListFilter) = String.Join(ChrW(30), ResultFilter.ToArray)
            Result.Clear()
            ResultFilter.Clear()
            ResultFilterActive.Clear()
        End If

        For Each ex As GridSection In _Exif
            Result.Add(CInt(ex.IsVisible).ToString)
            ResultFilterActive.Add(CInt(ex.IsFiltered).ToString)
            ResultFilter.Add(String.Join("|", ex.Filter))
        Next
        If Result.Count > 0 Then
            Prop.Key(_Name & ListExif & ListVisible) = String.Join(",", Result.ToArray)
            Prop.Key(_Name & ListExif & ListFilterActive) = String.Join(",", ResultFilterActive.ToArray)
            Prop.Key(_Name & ListExif & ListFilter) = String.Join(ChrW(30), ResultFilter.ToArray)
            Result.Clear()
            ResultFilter.Clear()
            ResultFilterActive.Clear()
        End If

        'GPS
        Prop.Key(_Name & ListGPS & ListVisible) = CInt(_GPS.IsVisible).ToString
        Prop.Key(_Name & ListGPS & ListFilterActive) = _GPS.IsFiltered
        Prop.Key(_Name & ListGPS & ListFilter) = String.Join("|", _GPS.Filter)

        'Makernotes
        For Each ex As GridSection In _MakerNotes
            Result.Add(CInt(ex.IsVisible).ToString)
            ResultFilterActive.Add(CInt(ex.IsFiltered).ToString)
            ResultFilter.Add(String.Join("|", ex.Filter))
        Next
        If Result.Count > 0 Then
            Prop.Key(_Name & ListMakerNotes & ListVisible) = String.Join(",", Result.ToArray)
            Prop.Key(_Name & ListMakerNotes & ListFilterActive) = String.Join(",", ResultFilterActive.ToArray)
            Prop.Key(_Name & ListMakerNotes & ListFilter) = String.Join(ChrW(30), ResultFilter.ToArray)
            Result.Clear()
            ResultFilter.Clear()
            ResultFilterActive.Clear()
        End If
        Prop.Key(Name & ListFullRowClick) = _ToggleFullRowClick
        Prop.Key(Name & ListHotTracking) = _HotTracking
    End Sub

    Public ReadOnly Property SourceType As System.Type Implements Initable.SourceType
        Get
            Return Me.GetType
        End Get
    End Property
    Public Property DoInit As Boolean = False Implements Initable.DoInit

    Protected _AttachMouseWheelRedirector As Boolean = False
    ''' <summary>
    ''' Attach and Detach are called only when the value changes, so setting the same value twice
    ''' does not attach the grid twice.
    ''' </summary>
    Public Property AttachMouseWheelRedirector As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            If value = _AttachMouseWheelRedirector Then Exit Property
            _AttachMouseWheelRedirector = value
            If value = True Then
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(_Grid)
            Else
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(_Grid)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Marks every page, Exif, maker-note and GPS section expanded, shows every row unless the
    ''' filter box is open, and loads sections that exist but are not loaded yet; then it reapplies
    ''' the filter.
    ''' </summary>
    Public Sub ExpandAll()
        For Each ex As GridSection In _Pages
            ex.IsVisible = True
        Next

        For Each ex As GridSection In _Exif
            ex.IsVisible = True
        Next

        For Each ex As GridSection In _MakerNotes
            ex.IsVisible = True
        Next

        _GPS.IsVisible = True

        _Grid.SuspendLayout()

        If _FilterTextBoxVisible = False Then
            For Each ex As DataGridViewRow In CType(_Grid.Rows, IEnumerable)
                ex.Visible = True
            Next
        End If

        For Each ex As GridSection In _Pages
            ' Each of these ExpandSection calls suspends layout itself, nested inside the
            ' suspension above.
            If ex.IsExisting = False OrElse ex.IsLoaded = True Then Continue For
            ExpandSection(ex)
        Next
        For Each ex As GridSection In _Exif
            If ex.IsExisting = False OrElse ex.IsLoaded = True Then Continue For
            ExpandSection(ex)
        Next
        For Each ex As GridSection In _MakerNotes
            If ex.IsExisting = False OrElse ex.IsLoaded = True Then Continue For
            ExpandSection(ex)
        Next

        If _GPS.IsExisting = True AndAlso _GPS.IsLoaded = False Then ExpandSection(_GPS)

        Filter()
        _Grid.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides every data row and marks every header's section collapsed. This also covers IPTC
    ''' sections, since it works from the grid rows; loaded rows stay in the grid.
    ''' </summary>
    Public Sub CollapseAll()
        _Grid.SuspendLayout()

        For Each ex As DataGridViewRow In CType(_Grid.Rows, IEnumerable)
            Dim datoriginal As GridSection = TryCast(ex.Cells(0).Tag, GridSection)
            If datoriginal Is Nothing Then
                With ex
                    .Visible = False
                End With
            Else
                Dim datoriginal2 As GridSection = DirectCast(ex.Cells(0).Tag, GridSection)
                datoriginal2.IsVisible = False
                datoriginal2 = Nothing
            End If
        Next

        _Grid.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Selects a row and makes it current, scrolling it into view. Returns False for an empty grid
    ''' or a hidden row; the Finally still resumes layout on that early exit. With forcenofocus
    ''' True, the existing selection is kept.
    ''' </summary>
    Private Function SelectDataGridRow(ByVal dgView As DataGridView, ByVal RowIndex As Integer, Optional ByVal forcenofocus As Boolean = False) As Boolean
        With dgView
            If .RowCount = 0 Then Return False

            Try
                .SuspendLayout()
                If forcenofocus = False Then .ClearSelection()
                With .Rows(RowIndex)
                    If .Visible = False Then
                        SelectDataGridRow = False
                        Exit Function
                    Else
                        .Selected = True
                        .Cells(1).Selected = True
                        .Cells(0).Selected = True
                    End If
                End With

                ' A row above the view becomes the first displayed row. A row below the view is
                ' scrolled to near the bottom, and failures there are ignored.
                If RowIndex < .FirstDisplayedScrollingRowIndex Then
                    .FirstDisplayedScrollingRowIndex = RowIndex
                ElseIf RowIndex > .FirstDisplayedScrollingRowIndex + .DisplayedRowCount(False) Then
                    Try
                        .FirstDisplayedScrollingRowIndex = RowIndex - .DisplayedRowCount(False)
                    Catch : End Try
                End If

                ' Making the first cell current scrolls it into view as well.
                .CurrentCell = .Rows(RowIndex).Cells(0) 'The cell positioned in the first column can be selected and Scroll into View .
                Return True
            Finally
                .ResumeLayout()
            End Try
        End With
    End Function

#Region "FilterTextbox"
    Protected WithEvents _FilterTextBox As TextBox
    Private _ColumnHeadersVisible As Boolean
    Private _ColumnHeadersHeight As Integer
    Private _HeaderSizing As DataGridViewColumnHeadersHeightSizeMode
    Private WithEvents _Panel As Panel
    ''' <summary>
    ''' The column header band is set 2 pixels taller than this panel so the panel fits inside it.
    ''' </summary>
    Private Const _cPanelHeight As Integer = 21
    Private WithEvents _VerticalSrollBar As VScrollBar
    Protected _FilterTextBoxVisible As Boolean = False
    ''' <summary>
    ''' Opening saves the column header settings, shows the header band at panel height plus 2 with
    ''' resizing disabled, places a panel with a borderless text box and a clear button over it,
    ''' focuses the text box, takes the form's CancelButton away and hooks the grid's vertical
    ''' scrollbar. Closing disposes those controls, restores the header settings and gives every
    ''' data row the visibility of its section, undoing the text filter; it then restores the
    ''' current cell and the CancelButton.
    ''' </summary>
    Public Sub ToggleFilterTextBox()
        If _FilterTextBoxVisible = True Then
            _FilterTextBoxVisible = False

            ' Dropping the scrollbar reference unhooks its VisibleChanged handler, because the
            ' field is WithEvents.
            _VerticalSrollBar = Nothing

            If _Panel IsNot Nothing Then
                If _FilterDelButton IsNot Nothing Then
                    _Panel.Controls.Remove(_FilterDelButton)
                    _FilterDelButton.Dispose()
                End If
                If _FilterTextBox IsNot Nothing Then
                    _Panel.Controls.Remove(_FilterTextBox)
                    _FilterTextBox.Dispose()
                End If

                _Grid.Controls.Remove(_Panel)

                _Panel.Dispose()
            End If

            _FilterTextBox = Nothing
            _Panel = Nothing
            _FilterDelButton = Nothing

            Try
                _Grid.SuspendLayout()
                _Grid.ColumnHeadersVisible = _ColumnHeadersVisible
                _Grid.ColumnHeadersHeight = _ColumnHeadersHeight
                _Grid.ColumnHeadersHeightSizeMode = _HeaderSizing

                Dim gc As DataGridViewCell = _Grid.CurrentCell
                Dim vis As Boolean = True
                ' vis carries the expanded state of the last header seen; rows before the first
                ' header are shown.
                For i As Integer = 0 To _Grid.RowCount - 1
                    With _Grid.Rows(i)
                        'If filtered make Visible again
                        Dim datoriginal As GridSection = TryCast(.Cells(0).Tag, GridSection)
                        If datoriginal IsNot Nothing Then
                            With CType(.Cells(0).Tag, GridSection)
                                vis = .IsVisible
                            End With
                        Else
                            .Visible = vis
                        End If
                    End With
                Next
                ' Restoring the current cell can fail when that cell is hidden now; the failure is
                ' ignored.
                Try
                    _Grid.CurrentCell = gc
                Catch ex As Exception
                End Try
                If _FormChangeCancel = True Then
                    _FormChangeCancel = False
                    _Grid.FindForm.CancelButton = _CancelControl
                End If
            Finally
                _Grid.ResumeLayout()
            End Try
        Else
            ' Saved before changing, so closing can restore exactly the previous header band.
            _ColumnHeadersHeight = _Grid.ColumnHeadersHeight
            _ColumnHeadersVisible = _Grid.ColumnHeadersVisible
            _HeaderSizing = _Grid.ColumnHeadersHeightSizeMode
            _Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            _Grid.ColumnHeadersHeight = _cPanelHeight + 2
            _Grid.ColumnHeadersVisible = True

            _Panel = New Panel
            _FilterTextBox = New TextBox
            _FilterDelButton = New Button

            With _Panel
                .Location = New Drawing.Point(1, 1)
                .Size = New Drawing.Size(_Grid.DisplayRectangle.Width - 2, _cPanelHeight)
                .BorderStyle = BorderStyle.None
                .Controls.Add(_FilterTextBox)
                .Controls.Add(_FilterDelButton)
                .BackColor = _FilterTextBox.BackColor
            End With
            _Grid.Controls.Add(_Panel)
            With _FilterTextBox
                .BorderStyle = BorderStyle.None
                Dim ds As Drawing.Size = TextRenderer.MeasureText("!", .Font)
                Dim _ButtonWidth As Integer = ds.Height
                ' Centers the text box vertically. The shift binds looser than the subtraction, so
                ' this is (panel height - line height) halved.
                .Location = New Drawing.Point(3 - _Panel.DisplayRectangle.X, _Panel.DisplayRectangle.Height - _ButtonWidth >> 1)
                ' The width leaves 3 pixels on the left plus room for the clear button, one line
                ' height wide, and gaps of 3, 4 and 3 pixels.
                .Width = _Panel.Width - 3 - _ButtonWidth - 3 - 4 - 3 'Borderstyle none
                .Show()
                _Panel.Show()
                .Select()
                ' _SendKeys makes TextChanged ignore the first change that leaves the box empty
                ' after this key is sent.
                _SendKeys = True
                SendKeys.Send("%")
            End With
            With _FilterDelButton
                .Size = New Drawing.Size(17, 17)
                .Location = New Drawing.Point(_FilterTextBox.Left + _FilterTextBox.Width + 3, _Panel.DisplayRectangle.Height - .Height >> 1)
                _FilterDelButtonState = VisualStyles.PushButtonState.Normal
                .Show()
                .Invalidate()
            End With
            With _Grid.FindForm
                ' The form's CancelButton is held in _CancelControl while the box is open, and
                ' Escape is left to the text box's KeyDown, which closes the box.
                If .CancelButton IsNot Nothing Then
                    _FormChangeCancel = True
                    _CancelControl = .CancelButton
                    .CancelButton = Nothing
                End If
                _FormChangeCancel = True
            End With

            ' The grid's own vertical scrollbar is found among its child controls. Assigning it to
            ' the WithEvents field hooks VisibleChanged, so the panel width follows when the
            ' scrollbar appears or disappears.
            For Each ctrl As Control In _Grid.Controls
                If Not TypeOf ctrl Is VScrollBar Then Continue For
                _VerticalSrollBar = CType(ctrl, VScrollBar)
                Exit For
            Next

            _FilterTextBoxVisible = True
        End If
    End Sub
    'Width adaptation to changes of grid width
    Private Sub _VerticalSrollBarVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _VerticalSrollBar.VisibleChanged
        ' The panel keeps the grid's display width minus 2.
        If _Panel IsNot Nothing Then
            With _Panel
                .Width = _Grid.DisplayRectangle.Width - 2
                _Panel.Invalidate()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Same width rule when the grid itself is resized.
    ''' </summary>
    Private Sub _GridResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.Resize
        If _Panel IsNot Nothing Then
            With _Panel
                .Width = _Grid.DisplayRectangle.Width - 2
                _Panel.Invalidate()
            End With
        End If
    End Sub

    ''' <summary>
    ''' The last text filtered. It is kept after the box closes, but Filter() reapplies it only
    ''' while the box is open.
    ''' </summary>
    Friend _Filtertext As String 'Store text to filter
    ''' <summary>
    ''' Reapplies the stored text after rows have been rebuilt or expanded. Does nothing when the
    ''' box is closed or no text has been typed.
    ''' </summary>
    Public Sub Filter()
        If _FilterTextBoxVisible = False Then Exit Sub
        If String.IsNullOrEmpty(_Filtertext) = True Then Exit Sub
        Filter(_Filtertext)
    End Sub

    ''' <summary>
    ''' Case-insensitive substring test on the formatted text of every cell of each data row under
    ''' an expanded header. A row is shown when any cell contains the text and hidden otherwise.
    ''' "iso" shows "ISO Speed;" and hides "Flash;" unless its value contains "iso". Header rows are
    ''' never hidden, and rows under collapsed headers or before the first header are left as they
    ''' are.
    ''' </summary>
    Public Sub Filter(ByVal Value As String)
        _Filtertext = Value
        Dim _TType As System.Type = GetType(String)
        Value = Value.ToLower
        ' v carries the expanded state of the most recent header.
        Dim v As Boolean = False

        Try
            _Grid.SuspendLayout()
            For i As Integer = 0 To _Grid.RowCount - 1
                With _Grid.Rows(i)
                    Dim datoriginal As GridSection = TryCast(.Cells(0).Tag, GridSection)
                    If datoriginal IsNot Nothing Then
                        With CType(.Cells(0).Tag, GridSection)
                            v = .IsVisible
                        End With
                        Continue For
                    End If

                    'If visible = True search visibility
                    If v = False Then Continue For
                    For j As Integer = 0 To .Cells.Count - 1
                        With .Cells(j)
                            ' The row is shown at the first matching cell; a mismatch hides it
                            ' until a later cell matches.
                            If .FormattedValue.ToString.ToLower.Contains(Value) = True Then
                                _Grid.Rows(i).Visible = True
                                Exit For
                            Else
                                _Grid.Rows(i).Visible = False
                            End If
                        End With
                    Next
                End With
            Next
        Finally
            _Grid.ResumeLayout()
        End Try
    End Sub
#Region "ToggleButton"
    Private WithEvents _FilterDelButton As Button
    Private _FilterDelButtonState As VisualStyles.PushButtonState
    Private _TextboxState As VisualStyles.TextBoxState = VisualStyles.TextBoxState.Normal
    ''' <summary>
    ''' The clear button simply closes the box, which also restores all rows.
    ''' </summary>
    Private Sub _FilterButtonClick(sender As Object, e As EventArgs) Handles _FilterDelButton.Click
        ToggleFilterTextBox()
    End Sub
    Private Sub _FilterDelButtonMouseEnter(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseEnter
        Select Case Control.MouseButtons
            Case MouseButtons.Left
                _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
            Case Else
                _FilterDelButtonState = VisualStyles.PushButtonState.Hot
        End Select
    End Sub
    ''' <summary>
    ''' Draws the button face only when the button is focused or hot or pressed, and the parent
    ''' background otherwise. On top goes a red X with maroon centre lines, inset 4 pixels and
    ''' shifted one pixel when pressed.
    ''' </summary>
    Private Sub _FilterDelButtonPaint(sender As Object, e As PaintEventArgs) Handles _FilterDelButton.Paint
        Dim r As Rectangle = Rectangle.Inflate(_FilterDelButton.ClientRectangle, -4, -4)

        If _FilterDelButtonState = VisualStyles.PushButtonState.Pressed Then
            r.X += 1
            r.Y += 1
        End If
        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        If True = _FilterDelButton.Focused Then
            ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle,
                       _FilterDelButtonState)
        Else
            If _FilterDelButtonState = VisualStyles.PushButtonState.Normal Then
                ButtonRenderer.DrawParentBackground(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButton)
            Else
                ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle,
                                      _FilterDelButtonState)
            End If
        End If

        'Draw X on top
        Dim p As New Pen(Color.Red, 2)
        Using p
            e.Graphics.DrawLine(p, r.X, r.Y, r.Right - 1, r.Bottom - 1)
            e.Graphics.DrawLine(Pens.Maroon, r.X, r.Y, r.Right - 1, r.Bottom - 1)
            e.Graphics.DrawLine(p, r.X, r.Bottom - 1, r.Right - 1, r.Y)
            e.Graphics.DrawLine(Pens.Maroon, r.X, r.Bottom - 1, r.Right - 1, r.Y)
        End Using
    End Sub
    Private Sub _FilterDelButtonMouseLeave(sender As Object, e As EventArgs) Handles _FilterDelButton.MouseLeave
        _FilterDelButtonState = VisualStyles.PushButtonState.Normal 'Normal
    End Sub
    Private Sub _FilterDelButtonMouseDown(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseDown
        _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
    End Sub
    ''' <summary>
    ''' Set while the code changes the text itself, so TextChanged ignores that change.
    ''' </summary>
    Private _FilterIntern As Boolean = False
    Private _SendKeys As Boolean = False
    Private _CancelControl As IButtonControl = Nothing
    ''' <summary>
    ''' True while the form's CancelButton is held in _CancelControl.
    ''' </summary>
    Private _FormChangeCancel As Boolean = False

    ''' <summary>
    ''' Pressed while the left button is down over the button, hot while hovering without it, normal
    ''' outside.
    ''' </summary>
    Private Sub _FilterDelButtonMouseMove(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseMove
        ' Show the image with the button border when the 
        ' mouse hovers over the button.
        Dim Test As Boolean
        With _FilterDelButton
            Test = .DisplayRectangle.Contains(e.Location)
        End With
        If Test = True Then
            Select Case e.Button
                Case MouseButtons.Left
                    _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
                Case Else
                    _FilterDelButtonState = VisualStyles.PushButtonState.Hot
            End Select
        Else
            _FilterDelButtonState = VisualStyles.PushButtonState.Normal 'Normal
        End If
    End Sub

    Private Sub _FilterDelButtonMouseHover(sender As Object, e As System.EventArgs) Handles _FilterDelButton.MouseHover
        Select Case Control.MouseButtons
            Case MouseButtons.Left
                _FilterDelButtonState = VisualStyles.PushButtonState.Pressed
            Case Else
                _FilterDelButtonState = VisualStyles.PushButtonState.Hot
        End Select
    End Sub

    Private Sub _FilterDelButtonMouseUp(sender As Object, e As MouseEventArgs) Handles _FilterDelButton.MouseUp
        Dim Test As Boolean
        With _FilterDelButton
            Test = .DisplayRectangle.Contains(e.Location)
        End With
        If Test = True Then
            _FilterDelButtonState = VisualStyles.PushButtonState.Hot
        Else
            _FilterDelButtonState = VisualStyles.PushButtonState.Normal 'Normal
        End If
    End Sub
    ''' <summary>
    ''' The text box has no border, so the panel draws a text box frame in the current state around
    ''' it.
    ''' </summary>
    Private Sub _PanelPaint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles _Panel.Paint
        TextBoxRenderer.DrawTextBox(e.Graphics,
            _Panel.ClientRectangle, _TextboxState)
    End Sub
    ''' <summary>
    ''' Uses the text box height as the button width, unlike opening, which measures one line of
    ''' text.
    ''' </summary>
    Private Sub _Resizer(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Panel.Resize
        _FilterTextBox.Width = _Panel.Width - 3 - _FilterTextBox.Height - 3 - 4 - 3 'Borderstyle none
        _FilterDelButton.Left = _FilterTextBox.Left + _FilterTextBox.Width + 3
        _Panel.Invalidate()
        _FilterDelButton.Invalidate()
    End Sub
    ''' <summary>
    ''' Enter and GotFocus both mark the frame as selected.
    ''' </summary>
    Private Sub _TextBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.Enter
        _TextboxState = VisualStyles.TextBoxState.Selected
        _Panel.Invalidate()
    End Sub

    Private Sub _TextBoxFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.GotFocus
        _TextboxState = VisualStyles.TextBoxState.Selected
        _Panel.Invalidate()
    End Sub

    Private Sub _TextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _FilterTextBox.KeyDown
        Select Case e.KeyData
            Case Windows.Forms.Keys.F3
                With e
                    .SuppressKeyPress = True
                End With
                ToggleFilterTextBox()
            Case Windows.Forms.Keys.Escape
                e.SuppressKeyPress = True
                ToggleFilterTextBox()
        End Select
    End Sub

    ''' <summary>
    ''' Ignores changes made by the code itself, changes while the box is closed and the first empty
    ''' change after opening. A text of "!" is left unfiltered, and one specific literal is cleared
    ''' without filtering. Emptying the box closes it, which restores all rows; any other text
    ''' filters.
    ''' </summary>
    Private Sub _TextBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.TextChanged
        If _FilterIntern = True Then Exit Sub
        If _FilterTextBoxVisible = False Then Exit Sub
        If _SendKeys = True AndAlso _FilterTextBox.TextLength = 0 Then
            _SendKeys = False
            Exit Sub
        End If
        If _FilterTextBox.Text = "!" Then Exit Sub
        If _FilterTextBox.Text = """ž" Then
            _FilterIntern = True
            _FilterTextBox.Text = ""
            _FilterIntern = False
            Exit Sub
        End If
        ' An empty box closes the filter instead of filtering with an empty string, which every
        ' row would match.
        If _FilterTextBox.TextLength = 0 Then
            ToggleFilterTextBox()
            Exit Sub
        End If
        Filter(_FilterTextBox.Text)
    End Sub

    Private Sub _TextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.LostFocus
        _TextboxState = VisualStyles.TextBoxState.Normal
        _Panel.Invalidate()
    End Sub

    Private Sub _TextBoxLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.Leave
        _TextboxState = VisualStyles.TextBoxState.Normal
        _Panel.Invalidate()
    End Sub

    ''' <summary>
    ''' Hovering the text box or the panel draws the frame as hot.
    ''' </summary>
    Private Sub _TextBoxMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.MouseEnter, _Panel.MouseEnter
        _TextboxState = VisualStyles.TextBoxState.Hot
        _Panel.Invalidate()
    End Sub

    Private Sub _TextBoxMouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.MouseHover, _Panel.MouseHover
        _TextboxState = VisualStyles.TextBoxState.Hot
        _Panel.Invalidate()
    End Sub

    ''' <summary>
    ''' On leaving, the frame goes back to selected when the text box has focus, else to normal.
    ''' </summary>
    Private Sub _FilterPanelMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _FilterTextBox.MouseLeave, _Panel.MouseLeave
        With _FilterTextBox
            If .Focused = True Then
                _TextboxState = VisualStyles.TextBoxState.Selected
            Else
                _TextboxState = VisualStyles.TextBoxState.Normal
            End If
        End With
        _Panel.Invalidate()
    End Sub
#End Region
#End Region

#Region "Filter"

    ''' <summary>
    ''' Lowercases a copy of the filter list once, so each Test only lowercases the description. An
    ''' entry matches when it equals the description exactly (ordinal comparison); an entry starting
    ''' with "+" matches when the description contains the entry from its third character on. A
    ''' Nothing filter leaves the list empty, so nothing matches. The entry "ISO Speed" matches "iso
    ''' speed" but not "ISO Speed Ratings".
    ''' </summary>
    Private Class FilterTester
        Implements IDisposable

        Private _Array As String() = New String() {}
        Private _sTestVar As String

        Private disposedValue As Boolean ' To detect redundant calls

        Public Sub New(Filter As String())
            If Filter Is Nothing Then Exit Sub
            ' Cloned, so lowercasing does not change the section's own filter array.
            _Array = DirectCast(Filter.Clone, String())
            For i As Integer = 0 To _Array.GetUpperBound(0)
                _Array(i) = _Array(i).ToLower
            Next
        End Sub
        ''' <summary>
        ''' Returns whether any entry matches; an empty description never matches.
        ''' </summary>
        Public Function Test(Inhalt As String) As Boolean
            _sTestVar = Inhalt.ToLower

            If String.IsNullOrEmpty(Inhalt) = True Then Return False

            ' The predicate reads the description from _sTestVar, set above, instead of receiving
            ' it as a parameter.
            Return Array.FindIndex(Of String)(_Array, AddressOf _Equals) > -1
        End Function

        Private Function _Equals(ByVal obj As String) As Boolean
            Select Case True
                Case obj.StartsWith("+")
                    Return _sTestVar.Contains(obj.Substring(2))
                Case Else
                    Return _sTestVar.Equals(obj, StringComparison.Ordinal)
            End Select
        End Function

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Dispose only drops the array reference; there are no unmanaged resources.
            If Me.disposedValue = False Then
                If disposing Then
                    _Array = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' One collapsible section. IsExisting means present in the current image, IsLoaded that its
    ''' rows are in the grid, IsVisible that it is expanded. Definitionlist and Page tell
    ''' ExpandSection what to read; Header is the row carrying this object in its first cell.
    ''' </summary>
    Private Class GridSection
        Public IsVisible As Boolean = False

        Public IsLoaded As Boolean = False
        Public IsExisting As Boolean = False

        Public Definitionlist As ExifInfoBook.DefinitionList = ExifInfoBook.DefinitionList.All
        ''' <summary>
        ''' TIFF page for page, Exif and GPS sections, maker-note index for maker notes and record
        ''' value for IPTC; -1 when unset.
        ''' </summary>
        Public Page As Integer = -1
        Public Text3D As Text3DDirection = Text3DDirection.None
        Protected _Filter As String() = New String() {}
        Protected _Header As DataGridViewRow
        Public IsFiltered As Boolean = False
        ''' <summary>
        ''' The setter refreshes the filter tooltip on the header's second cell: the filter
        ''' {"iso","flash"} gives the caption at index 13, ";" and then each entry on its own line.
        ''' An empty filter clears the tooltip, and rows with a single cell are skipped.
        ''' </summary>
        Public Property Header As DataGridViewRow
            Get
                Return _Header
            End Get
            Set(value As DataGridViewRow)
                _Header = value

                If _Header Is Nothing Then Exit Property
                If _Header.Cells.Count <= 1 Then Exit Property

                If _Filter.Length > 0 Then
                    _Header.Cells(1).ToolTipText = _Resources(13) & ";" & Environment.NewLine & String.Join(Environment.NewLine, _Filter)
                Else
                    _Header.Cells(1).ToolTipText = ""
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same tooltip refresh as the Header setter, so the header text stays current whichever is
        ''' set last.
        ''' </summary>
        Public Property Filter As String()
            Get
                Return _Filter
            End Get
            Set(value As String())
                _Filter = value

                If _Header Is Nothing Then Exit Property

                If _Filter.Length > 0 Then
                    With _Header.Cells
                        .Item(1).ToolTipText = _Resources(13) & ";" & Environment.NewLine & String.Join(Environment.NewLine, _Filter)
                    End With
                Else
                    _Header.Cells(1).ToolTipText = ""
                End If
            End Set
        End Property

        ''' <summary>
        ''' Drops the header and the state flags. Page is reset only when ClearIsExisting is True;
        ''' IPTC sections pass False so they are still found by record. IsVisible, IsFiltered and
        ''' Filter survive.
        ''' </summary>
        Public Sub Clear(Optional ByVal ClearIsExisting As Boolean = True)
            Header = Nothing
            IsLoaded = False
            IsExisting = False
            Definitionlist = ExifInfoBook.DefinitionList.All
            If ClearIsExisting = True Then Page = -1
        End Sub
    End Class

End Class
