Imports RenraRia.MessageBox

Namespace Search

''' <summary>
''' Registerkarte "Suche" des Hauptfensters: stellt die Suchmaske (<see cref="SearchMask"/>) in die Registerkarte,
''' führt die Liste der Suchkriterien (lstSearch), die gespeicherten Suchen (Abschnitte der Such-INI) und die Suche
''' selbst aus. Gefundene Bilder werden in der Dateiansicht angezeigt.
''' </summary>
Public Class Formular
    Implements IDisposable

#Region "Sprachressourcen"
    ''' <summary>
    ''' The order of these members must match the order of the strings in both arrays returned by
    ''' GetLocalResources, because each member is cast to an integer and used to index _Resources.
    ''' </summary>
    Public Enum ResourceIndex
        MetaTypeIPTC
        MetaTypeExif
        MetaTypeMisc
        FilesFound
        SearchRunning
        NoSearchLocation
        SectionNameInvalid
        SectionNotFound
        SearchValueFailed
    End Enum

    ''' <summary>
    ''' Chooses German or English texts by culture name; LoadedCultureName reports which set was
    ''' returned, and callers can pass Nothing when they do not need it.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LoadedCultureName As String) As String()
        ' Only names beginning with "de" (for example "de-AT") give German. Nothing and every
        ' other culture fall through to English.
        If CultureName IsNot Nothing AndAlso CultureName.StartsWith("de") Then
            LoadedCultureName = "de"
            Return New String() {"IPTC", "Exif", "Sonstiges", "{0} von {1} Dateien gefunden", "Suche läuft: {0}",
                                 "Es ist kein vorhandener Ordner zum Durchsuchen angegeben.",
                                 "Der Name der Suche ist leer oder enthält unzulässige Zeichen: ",
                                 "Die Suche ""{0}"" gibt es nicht.", "Das Suchkriterium ist fehlerhaft und wird nicht übernommen."}
        End If
        LoadedCultureName = "en"
        Return New String() {"IPTC", "Exif", "Miscellaneous", "{0} of {1} files found", "Searching: {0}",
                             "No existing folder to search is given.",
                             "The name of the search is empty or holds invalid characters: ",
                             "The search ""{0}"" does not exist.", "The search criterion is faulty and is not taken."}
    End Function

    ''' <summary>
    ''' Filled once when the class is first used, from the application culture at that moment. All
    ''' instances share these texts, so a later change of culture does not change them.
    ''' </summary>
    Private Shared _Resources As String() = GetLocalResources(My.Application.Culture.Name, Nothing)
#End Region

#Region "Felder"
    ''' <summary>Name der INI-Datei der gespeicherten Suchen im Eigenschaftenverzeichnis</summary>
    Public Const SearchININame As String = "Search.ini"

    ''' <summary>
    ''' The found files are handed to this view at the end of Run. Its DirView folder changes also
    ''' feed the search location field of the mask.
    ''' </summary>
    Private WithEvents mv_FileView As Thumbnail.View
    Private WithEvents mv_ToolStrip As ToolStrip
    Private mv_ProgressBar As ToolStripProgressBar
    Private mv_Status As ToolStripStatusLabel

    ''' <summary>
    ''' Created in the constructor rather than found on the page. Its buttons are therefore wired
    ''' with AddHandler there, not with Handles.
    ''' </summary>
    Private WithEvents mv_Mask As SearchMask
    Private WithEvents mv_lstSearch As VelmeLix
    Private WithEvents mv_cmdSearchUp As Button
    Private WithEvents mv_cmdSearchDown As Button
    Private WithEvents mv_cmdSearchDelete As Button
    Private WithEvents mv_cmdRun As ToolStripButton
    Private WithEvents mv_cmdSectionAdd As ToolStripButton
    Private WithEvents mv_cmdSectionDel As ToolStripButton
    Private WithEvents mv_lstSection As ToolStripWPComboBox

    ''' <summary>
    ''' Holds the saved searches, one section per search name. It is loaded in the constructor and
    ''' saved by SaveSection, by section delete and by Dispose.
    ''' </summary>
    Private mv_INI As INI.FileBase
    Private mv_AutoComplete As AutoComplete
    ''' <summary>
    ''' True only while the file loop in Run is working. A second Run call during that time, for
    ''' example a Run click handled inside Application.DoEvents, turns into a stop request.
    ''' </summary>
    Private mv_Running As Boolean
    ''' <summary>
    ''' Read before each file in Run's loop. It is set by a Run call made while a search runs, and
    ''' by Dispose.
    ''' </summary>
    Private mv_Stop As Boolean
    ''' <summary>
    ''' Makes Dispose run its work at most once.
    ''' </summary>
    Private mv_Disposed As Boolean
#End Region

#Region "Konstruktor, Dispose"
    ''' <summary>
    ''' Baut die Suche in die Registerkarte ein.
    ''' </summary>
    ''' <param name="FileView">Dateiansicht, in der die gefundenen Bilder gezeigt werden</param>
    ''' <param name="Page">Registerkarte "tabSearch" mit dem Teiler SeekMaster und der Kriterienliste lstSearch</param>
    ''' <param name="Tools">Werkzeugleiste der Suche (Start, gespeicherte Suchen)</param>
    ''' <param name="Progress">Fortschrittsanzeige des Hauptfensters</param>
    ''' <param name="Status">Statusfeld des Hauptfensters</param>
    Public Sub New(ByVal FileView As Thumbnail.View, ByVal Page As TabPage, ByVal Tools As ToolStrip,
                   ByVal Progress As ToolStripProgressBar, ByVal Status As ToolStripStatusLabel)
        mv_FileView = FileView
        mv_ToolStrip = Tools
        mv_ProgressBar = Progress
        mv_Status = Status

        ' Controls.Find(...)(0) requires every named control to exist on the page. A missing name
        ' leaves an empty array, and indexing it throws.
        Dim Split As SplitContainer = CType(Page.Controls.Find("SeekMaster", True)(0), SplitContainer)
        mv_Mask = New SearchMask With {.Dock = DockStyle.Fill}
        Split.Panel1.Controls.Add(mv_Mask)
        mv_lstSearch = CType(Page.Controls.Find("lstSearch", True)(0), VelmeLix)
        mv_cmdSearchUp = CType(Page.Controls.Find("cmdSearchUp", True)(0), Button)
        mv_cmdSearchDown = CType(Page.Controls.Find("cmdSearchDown", True)(0), Button)
        mv_cmdSearchDelete = CType(Page.Controls.Find("cmdSearchDelete", True)(0), Button)

        ' The toolbar items are looked up by key. CType yields Nothing for a missing key, and
        ' WithEvents then has nothing to hook.
        With mv_ToolStrip.Items
            mv_cmdRun = CType(.Item("tsbSearchWorkRun"), ToolStripButton)
            mv_lstSection = CType(.Item("tscmbSearchSection"), ToolStripWPComboBox)
            mv_cmdSectionAdd = CType(.Item("tsbSearchSectionAdd"), ToolStripButton)
            mv_cmdSectionDel = CType(.Item("tsbSearchSectionDel"), ToolStripButton)
        End With

        With mv_Mask
            ' The three texts are added in the order IPTC, Exif, Misc.
            ' lstSearchMetaType_SelectedIndexChanged and ItemFromMask depend on these positions
            ' (0, 1, 2).
            .lstSearchMetaType.Items.AddRange(New Object() {_Resources(ResourceIndex.MetaTypeIPTC), _Resources(ResourceIndex.MetaTypeExif), _Resources(ResourceIndex.MetaTypeMisc)})
            .radSearchFind.Checked = True
            .radOR.Checked = True
            .radTextSearch.Checked = True
            .chkRekursiv.Checked = True
            ' By default the time span runs from one year back to tomorrow, so files written today
            ' still fall inside the inclusive check in CollectFiles.
            .dtSearchStartTime.Value = Date.Today.AddYears(-1)
            .dtSearchEndTime.Value = Date.Today.AddDays(1)
            ' die Schaltflächen der Maske, die erst hier entsteht
            AddHandler .lstSearchMetaType.SelectedIndexChanged, AddressOf lstSearchMetaType_SelectedIndexChanged
            AddHandler .cmdSearchAdd.Click, AddressOf cmdSearchAdd_Click
            AddHandler .cmdSearchEdit.Click, AddressOf cmdSearchEdit_Click
            AddHandler .cmdSearchLocationAdd.Click, AddressOf cmdSearchLocationAdd_Click
            AddHandler .cmdSearchLocationDel.Click, AddressOf cmdSearchLocationDel_Click
            AddHandler .cmdSearchLocationUp.Click, AddressOf cmdSearchLocationUp_Click
            AddHandler .cmdSearchLocationDown.Click, AddressOf cmdSearchLocationDown_Click
            AddHandler .cmdSearchFilterAdd.Click, AddressOf cmdSearchFilterAdd_Click
            AddHandler .cmdSearchFilterDel.Click, AddressOf cmdSearchFilterDel_Click
            AddHandler .txtSearchValue.KeyDown, AddressOf txtSearchValue_KeyDown
        End With
        ' das schreibgeschützte Feld zeigt den Ordner des Ordnerbaums, Add übernimmt ihn in die Liste
        AddHandler mv_FileView.DirView.ChangeFolder, Sub(Path As String, Node As TreeNode) mv_Mask.txtSearchLocation.Text = Path

        ' If the file of saved searches does not exist yet, an empty one is created and saved
        ' first, so that the constructor below always has a file to read.
        Dim FileName As String = System.IO.Path.Combine(AppFunctions.PropertyPath, SearchININame)
        If Not System.IO.File.Exists(FileName) Then
            With New INI.FileBase
                .Create(FileName)
                .Save(False)
            End With
        End If
        mv_INI = New INI.FileBase(FileName)
        ' The section names of the INI file become the entries of the saved-search combo box.
        mv_lstSection.Items.AddRange(CType(mv_INI.Sections(VariantType.Array Or VariantType.String), String()))
    End Sub

    ''' <summary>
    ''' Stops a running search at its next file and writes unsaved INI changes. It then disposes the
    ''' mask and drops the references, so Run and GetValue paths that check mv_FileView skip the
    ''' view afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mv_Disposed Then Exit Sub
        mv_Disposed = True
        mv_Stop = True
        If mv_INI IsNot Nothing AndAlso mv_INI.IsChanged Then mv_INI.Save(False)
        If mv_Mask IsNot Nothing Then mv_Mask.Dispose()
        mv_Mask = Nothing
        mv_FileView = Nothing
    End Sub
#End Region

#Region "Öffentliche Routinen"
    ''' <summary>
    ''' Autovervollständigung für die Eingabe des Suchwertes
    ''' </summary>
    Public Sub SetAutoComplete(ByVal Value As AutoComplete)
        mv_AutoComplete = Value
    End Sub

    ''' <summary>
    ''' Hängt ein Suchkriterium an die Liste an (aus der Suchmaske oder von anderen Fenstern).
    ''' </summary>
    Public Sub SearchAdd(ByVal Item As SearchListItem)
        ' Nothing, faulty and empty criteria are dropped without a message. This applies to
        ' criteria from the mask, from other windows and from LoadSection alike.
        If Item Is Nothing OrElse Item.Failed OrElse Item.IsEmpty Then Exit Sub
        mv_lstSearch.Items.Add(Item)
    End Sub

    ''' <summary>
    ''' Die Suchkriterien der Liste in ihrer Reihenfolge
    ''' </summary>
    Public Function SearchItems() As SearchListItem()
        ' Cast works only while the list holds just SearchListItem objects. SearchAdd and
        ' cmdSearchEdit_Click add nothing else.
        Return mv_lstSearch.Items.Cast(Of SearchListItem).ToArray
    End Function

    ''' <summary>
    ''' Durchsucht die Ordner der Suchmaske (mit Unterordnern, wenn gewählt) nach Dateien des Filters, die in der
    ''' Zeitspanne geändert wurden, nicht in ausgeschlossenen Ordnern liegen und die Suchkriterien erfüllen, und zeigt
    ''' sie in der Dateiansicht.
    ''' </summary>
    ''' <returns>Die gefundenen Dateien</returns>
    Public Function Run() As String()
        ' Each early return below yields an empty array rather than Nothing.
        Dim Found As New List(Of String)
        ' Run doubles as a stop toggle. A call while the loop runs sets mv_Stop and returns at
        ' once, and the running call finishes with the files it has found so far.
        If mv_Running Then
            mv_Stop = True
            Return Found.ToArray
        End If

        ' Only listed folders that exist are searched. The read-only location field is used only
        ' when no listed folder exists.
        Dim Folders As New List(Of String)
        For Each Folder As Object In mv_Mask.lstSearchLocation.Items
            If System.IO.Directory.Exists(CStr(Folder.ToString)) Then Folders.Add(Folder.ToString)
        Next
        If Folders.Count = 0 AndAlso System.IO.Directory.Exists(mv_Mask.txtSearchLocation.Text) Then Folders.Add(mv_Mask.txtSearchLocation.Text)
        If Folders.Count = 0 Then
            Message.Show(mv_Mask.FindForm, _Resources(ResourceIndex.NoSearchLocation), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return Found.ToArray
        End If

        ' Files and criteria are gathered before mv_Running is set. So a collection that takes
        ' long cannot yet be stopped through mv_Stop.
        Dim Files As List(Of String) = CollectFiles(Folders)
        Dim Criteria() As SearchListItem = SearchItems()

        mv_Running = True
        mv_Stop = False
        Try
            If mv_ProgressBar IsNot Nothing Then
                ' Kept at least 1 so the bar has a valid range when no file was collected.
                mv_ProgressBar.Maximum = Math.Max(Files.Count, 1)
                mv_ProgressBar.Value = 0
                mv_ProgressBar.Visible = True
            End If
            ' The status text names each file before its test; the found count is shown only after
            ' the loop.
            For Each FileName As String In Files
                If mv_Stop Then Exit For
                If mv_Status IsNot Nothing Then mv_Status.Text = String.Format(_Resources(ResourceIndex.SearchRunning), FileName)
                ' Files are tested in collection order, so Found keeps the order of folders, then
                ' patterns, then GetFiles.
                If Matches(FileName, Criteria) Then Found.Add(FileName)
                If mv_ProgressBar IsNot Nothing Then mv_ProgressBar.Increment(1)
                ' Lets the window repaint and handle clicks during the loop. Among them is a
                ' further Run that sets mv_Stop.
                Application.DoEvents()
            Next
        Finally
            ' Runs even when Matches or the UI throws, so a failed search never leaves Run locked
            ' in stop-toggle mode.
            mv_Running = False
            If mv_ProgressBar IsNot Nothing Then mv_ProgressBar.Visible = False
        End Try

        ' Shows found of collected, for example "3 of 120 files found". After a stop the second
        ' number still counts all collected files, not only the tested ones.
        If mv_Status IsNot Nothing Then mv_Status.Text = String.Format(_Resources(ResourceIndex.FilesFound), Found.Count, Files.Count)
        If mv_FileView IsNot Nothing Then mv_FileView.CreateItems(Found.ToArray, Nothing)
        Return Found.ToArray
    End Function

    ''' <summary>
    ''' Prüft eine Datei gegen die Suchkriterien: das erste Kriterium gibt das Ergebnis vor, jedes weitere wird mit
    ''' seiner Verknüpfung (UND/ODER) angeschlossen. Ohne Kriterien erfüllt jede Datei die Suche.
    ''' </summary>
    Public Shared Function Matches(ByVal FileName As String, ByVal Criteria() As SearchListItem) As Boolean
        ' With no criteria, every collected file matches, even one that is not a picture, because
        ' this check comes before the file-type test.
        If Criteria Is Nothing OrElse Criteria.Length = 0 Then Return True
        If Not RenraRia.Picture.Picture.TestFileType(FileName) Then Return False

        Dim Result As Boolean
        ' The picture is opened once per file and shared by all criteria. The IPTC wrapper is
        ' built only when the picture has IPTC data, otherwise it stays Nothing for GetValue.
        Using Pic As New RenraRia.Picture.Picture(FileName, True, False)
            Dim IPTCData As IPTC = Nothing
            If Pic.HasIPTC Then IPTCData = New IPTC(Pic.IPTCObject)
            ' All criteria are always evaluated, even when the result can no longer change.
            For i As Integer = 0 To Criteria.GetUpperBound(0)
                Dim Found As Boolean
                Try
                    ' Any exception from reading the value or from Test counts as "not found" for
                    ' this criterion, so one bad tag does not abort the search.
                    Found = Criteria(i).Test(GetValue(Criteria(i), Pic, IPTCData))
                Catch
                    Found = False
                End Try
                ' The Link of the first criterion is ignored. Later ones are combined strictly
                ' left to right without precedence. Example: A true, B OR false, C AND false gives
                ' true, then true, then false, that is (A OR B) AND C.
                If i = 0 Then
                    Result = Found
                ElseIf Criteria(i).Link = SearchBoolean.AND Then
                    Result = Result AndAlso Found
                Else
                    ' Every Link other than AND is treated as OR.
                    Result = Result OrElse Found
                End If
            Next
        End Using
        Return Result
    End Function
#End Region

#Region "Werte der Bilder"
    ''' <summary>
    ''' Wert, den ein Suchkriterium in einem Bild prüft: der Text (bei mehreren Einträgen die Texte) eines IPTC-Feldes,
    ''' der Wert eines Exif-Tags oder die Eigenschaft des Bildes, nach der ein sonstiges Kriterium fragt.
    ''' Nothing, wo das Bild den Wert nicht hat.
    ''' </summary>
    Public Shared Function GetValue(ByVal Item As SearchListItem, ByVal Pic As RenraRia.Picture.Picture, ByVal IPTCData As IPTC) As Object
        ' The Case Else branch treats every other MetaType as Misc, and the DirectCast there
        ' requires the item to be a SearchMisc.
        Select Case Item.MetaType
            Case Batch.MetaType.IPTC
                If IPTCData Is Nothing Then Return Nothing
                ' The item's IPTC tag may occur several times in the record, so an array of
                ' entries comes back.
                Dim Entries() As IPTCTag = IPTCData.Tag(DirectCast(Item, SearchIPTC).IPTCTag)
                If Entries Is Nothing OrElse Entries.Length = 0 Then Return Nothing
                Dim Values(Entries.GetUpperBound(0)) As String
                For i As Integer = 0 To Values.GetUpperBound(0)
                    ' Binary values are read as zero-terminated text, all others are converted
                    ' with CStr.
                    If TypeOf Entries(i).Value Is Binary Then
                        Values(i) = DirectCast(Entries(i).Value, Binary).getASCIIZ(0, 0)
                    Else
                        Values(i) = CStr(Entries(i).Value)
                    End If
                Next
                ' One entry is returned as a plain String, several as a String array. The
                ' criterion's Test gets whichever shape applies.
                If Values.Length = 1 Then Return Values(0)
                Return Values

            Case Batch.MetaType.EXIF
                If Not Pic.HasExif Then Return Nothing
                Dim Exif As SearchExif = DirectCast(Item, SearchExif)
                Dim Dir As RenraRia.Picture.IFD
                ' Page and Page_Unicode tags are read from the first page IFD and GPS tags from
                ' the GPS sub-IFD. Every other location reads from the Exif sub-IFD.
                Select Case Exif.IfDType
                    Case SearchTiffLocation.Page, SearchTiffLocation.Page_Unicode
                        Dir = Pic.ExifObject.Page(0)
                    Case SearchTiffLocation.GPS
                        Dir = SubIFD(Pic.ExifObject.Page(0), GPSIFDPointer)
                    Case Else
                        Dir = SubIFD(Pic.ExifObject.Page(0), ExifIFDPointer)
                End Select
                If Dir Is Nothing OrElse Not Dir.TagExists(CInt(Exif.TiffTag)) Then Return Nothing
                Dim Value As Object = Dir.Tag(CInt(Exif.TiffTag)).Value
                ' Only byte arrays are decoded, and only for Page_Unicode and UserComment. Byte
                ' arrays of other locations drop out of the inner Select and are returned
                ' unchanged by the last line of this Case.
                If TypeOf Value Is Byte() Then
                    Select Case Exif.IfDType
                        Case SearchTiffLocation.Page_Unicode
                            ' Encoding.Unicode is UTF-16 little endian, and trailing NUL
                            ' characters from padding are cut off.
                            Return System.Text.Encoding.Unicode.GetString(DirectCast(Value, Byte())).TrimEnd(Chr(0))
                        Case SearchTiffLocation.Exif_UserComment
                            ' 8 Bytes Zeichensatzkennung vor dem Text
                            Dim Bytes() As Byte = DirectCast(Value, Byte())
                            ' A comment that holds only its 8-byte charset id, or less, yields an
                            ' empty string, not Nothing.
                            If Bytes.Length <= 8 Then Return ""
                            ' Only the first byte of the id is checked. An id starting with "U" is
                            ' decoded as UTF-16 from byte 8 on.
                            If Bytes(0) = AscW("U"c) Then Return System.Text.Encoding.Unicode.GetString(Bytes, 8, Bytes.Length - 8).TrimEnd(Chr(0))
                            ' All other ids are read as ASCII. Example: "ASCII" padded to 8 bytes
                            ' with NULs, then "Hello  " and a NUL, gives "Hello".
                            Return System.Text.Encoding.ASCII.GetString(Bytes, 8, Bytes.Length - 8).TrimEnd(Chr(0), " "c)
                    End Select
                ElseIf TypeOf Value Is String Then
                    Return CStr(Value).TrimEnd(Chr(0))
                End If
                Return Value

            Case Else
                Select Case DirectCast(Item, SearchMisc).MiscTag
                    Case SearchMiscEnum.ExifExist : Return Pic.HasExif
                    Case SearchMiscEnum.IPTCExist : Return Pic.HasIPTC
                    Case SearchMiscEnum.XMPExist : Return Pic.HasXMP
                    Case SearchMiscEnum.XMPSideCarFileExist : Return Pic.HasXMPSideCar
                    ' Both tests are strict, so a square picture is neither portrait nor
                    ' landscape.
                    Case SearchMiscEnum.FormatPortrait : Return Pic.Height > Pic.Width
                    Case SearchMiscEnum.FormatLandscape : Return Pic.Width > Pic.Height
                    Case SearchMiscEnum.IPTCCharUTF8, SearchMiscEnum.IPTCCharSystem, SearchMiscEnum.IPTCCharOther
                        If IPTCData Is Nothing Then Return Nothing
                        ' 65001 is the code page number of UTF-8. UTF8 is True only when the
                        ' record declares a code sequence with that page.
                        Dim UTF8 As Boolean = IPTCData.CodeSequence IsNot Nothing AndAlso IPTCData.CodeSequence.CodePage = 65001
                        Select Case DirectCast(Item, SearchMisc).MiscTag
                            Case SearchMiscEnum.IPTCCharUTF8 : Return UTF8
                            ' "System" means the record declares no code sequence at all. "Other"
                            ' means it declares one that is not UTF-8, so exactly one of the three
                            ' holds for any picture with IPTC.
                            Case SearchMiscEnum.IPTCCharSystem : Return IPTCData.CodeSequence Is Nothing
                            Case Else : Return IPTCData.CodeSequence IsNot Nothing AndAlso Not UTF8
                        End Select
                    Case SearchMiscEnum.GPSDistance
                        If Not Pic.HasExif Then Return Nothing
                        Dim GPS As RenraRia.Picture.IFD = SubIFD(Pic.ExifObject.Page(0), GPSIFDPointer)
                        ' Only the value tags 2 and 4 are required. A missing reference tag makes
                        ' GPSText treat the coordinate as north or east.
                        If GPS Is Nothing OrElse Not GPS.TagExists(2) OrElse Not GPS.TagExists(4) Then Return Nothing
                        ' Breite;Länge, wie GeographicDistance.Test sie als Text liest
                        Return GPSText(GPS, 1, 2) & ";" & GPSText(GPS, 3, 4)
                End Select
                ' Reached by the Misc tags that no Case handles. The criterion then tests Nothing.
                Return Nothing
        End Select
    End Function

    ''' <summary>Tag-Nummern der Verweise der ersten Seite auf das Exif- und das GPS-Verzeichnis</summary>
    Private Const ExifIFDPointer As Integer = &H8769
    Private Const GPSIFDPointer As Integer = &H8825

    ''' <summary>
    ''' Unterverzeichnis, auf das ein Tag der ersten Seite verweist
    ''' </summary>
    Private Shared Function SubIFD(ByVal Page As RenraRia.Picture.IFD, ByVal Pointer As Integer) As RenraRia.Picture.IFD
        ' Returns Nothing when the page is missing, when the pointer tag is absent, or when its
        ' value is not an IFD.
        If Page Is Nothing OrElse Not Page.TagExists(Pointer) Then Return Nothing
        Return TryCast(Page.Tag(Pointer).Value, RenraRia.Picture.IFD)
    End Function

    ''' <summary>
    ''' Grad einer GPS-Koordinate (Tag Wert: Grad, Minuten, Sekunden; Tag Ref: N/S bzw. E/W) als Dezimalzahl
    ''' </summary>
    Private Shared Function GPSText(ByVal GPS As RenraRia.Picture.IFD, ByVal RefTag As Integer, ByVal ValueTag As Integer) As String
        ' The value tag must hold at least three rationals (degrees, minutes, seconds); fewer make
        ' the indexing below throw, which Matches catches as "not found".
        Dim Parts() As RenraRia.Types.Bruch_UINT = CType(GPS.Tag(ValueTag).Value, RenraRia.Types.Bruch_UINT())
        ' Example: 48, 30 and 36 give 48 + 30/60 + 36/3600 = 48.51.
        Dim Degree As Double = Parts(0).ToDouble + Parts(1).ToDouble / 60 + Parts(2).ToDouble / 3600
        Dim Ref As String = If(GPS.TagExists(RefTag), CStr(GPS.Tag(RefTag).Value).TrimEnd(Chr(0)), "")
        ' South latitudes and west longitudes become negative, for example 48.51 with reference
        ' "S" gives -48.51.
        If Ref = "S" OrElse Ref = "W" Then Degree = -Degree
        ' The invariant culture keeps the point as decimal separator, so the ";" joined text reads
        ' the same under any UI culture.
        Return Degree.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "Dateien sammeln"
    ''' <summary>
    ''' Dateien der Ordner, die zum Filter passen, nicht in einem ausgeschlossenen Ordner liegen und, wenn gewählt,
    ''' in der Zeitspanne zuletzt geändert wurden.
    ''' </summary>
    Private Function CollectFiles(ByVal Folders As List(Of String)) As List(Of String)
        Dim Result As New List(Of String)
        ' Patterns are split at semicolons, commas and spaces. "*.jpg; *.tif" gives "*.jpg" and
        ' "*.tif", and a single pattern therefore cannot contain a space.
        Dim Patterns() As String = mv_Mask.cmbSearchFilter.Text.Split(New Char() {";"c, ","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
        ' An empty filter means all files.
        If Patterns.Length = 0 Then Patterns = New String() {"*.*"}

        Dim Excluded As New List(Of FolderSearchItem)
        If mv_Mask.chkSearchNoPath.Checked Then
            For Each Name As String In mv_Mask.txtSearchNoPath.Text.Split(";"c)
                If Name.Trim.Length = 0 Then Continue For
                ' Names with "*" are matched as patterns by FolderSearchTile, all others as exact
                ' names by FolderSearchExact.
                If Name.Contains("*") Then
                    Excluded.Add(New FolderSearchTile(Name))
                Else
                    Excluded.Add(New FolderSearchExact(Name))
                End If
            Next
        End If

        ' The recursion box decides whether GetFiles goes into all subfolders or only the folder
        ' itself.
        Dim Depth As System.IO.SearchOption = If(mv_Mask.chkRekursiv.Checked, System.IO.SearchOption.AllDirectories, System.IO.SearchOption.TopDirectoryOnly)
        For Each Folder As String In Folders
            For Each Pattern As String In Patterns
                Dim Names() As String
                Try
                    ' An access or IO error skips only this pattern in this folder. Other patterns
                    ' and folders are still searched.
                    Names = System.IO.Directory.GetFiles(Folder, Pattern.Trim, Depth)
                Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is System.IO.IOException
                    Continue For
                End Try
                For Each Name As String In Names
                    ' A file found by two patterns or under two overlapping folders is kept once.
                    ' The check compares the path strings exactly.
                    If Result.Contains(Name) Then Continue For
                    If IsExcluded(Folder, Name, Excluded) Then Continue For
                    If mv_Mask.chkTimeBounds.Checked Then
                        Dim Item As New FileItem(Name, System.IO.File.GetLastWriteTime(Name))
                        ' Both bounds are inclusive, and the bounds are used with the time of day
                        ' the pickers hold.
                        If Item.LastWriteTime < mv_Mask.dtSearchStartTime.Value OrElse Item.LastWriteTime > mv_Mask.dtSearchEndTime.Value Then Continue For
                    End If
                    Result.Add(Name)
                Next
            Next
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Liegt die Datei (unterhalb des durchsuchten Ordners) in einem Ordner, dessen Name ausgeschlossen ist?
    ''' </summary>
    Private Shared Function IsExcluded(ByVal Root As String, ByVal FileName As String, ByVal Excluded As List(Of FolderSearchItem)) As Boolean
        ' The names are tested only on the part of the path below Root, so the searched folder and
        ' its parents can never exclude a file.
        If Excluded.Count = 0 Then Return False
        Dim Relative As String = System.IO.Path.GetDirectoryName(FileName)
        ' Files lying directly in Root have no relative part and are never excluded.
        If Relative.Length <= Root.TrimEnd(System.IO.Path.DirectorySeparatorChar).Length Then Return False
        ' Example: Root "C:\Pics\" is trimmed to "C:\Pics" (7 characters). The folder
        ' "C:\Pics\2020\Raw" of a file becomes "\2020\Raw" and is split into "2020" and "Raw".
        Relative = Relative.Substring(Root.TrimEnd(System.IO.Path.DirectorySeparatorChar).Length)
        For Each Folder As String In Relative.Split(New Char() {System.IO.Path.DirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            For Each Test As FolderSearchItem In Excluded
                ' Faulty exclusion entries are skipped. Any single folder name matching any entry
                ' excludes the file.
                If Not Test.Failed AndAlso Test.Test(Folder) Then Return True
            Next
        Next
        Return False
    End Function
#End Region

#Region "Suchmaske"
    Private Sub lstSearchMetaType_SelectedIndexChanged(sender As Object, e As EventArgs)
        With mv_Mask.lstSearchVariable
            .BeginUpdate()
            .Items.Clear()
            ' The indexes follow the order of the texts added to lstSearchMetaType in the
            ' constructor: 0 IPTC, 1 Exif, 2 Misc.
            Select Case mv_Mask.lstSearchMetaType.SelectedIndex
                Case 0 : .Items.AddRange([Enum].GetNames(GetType(IPTCApplicationTag)))
                Case 1
                    .Items.AddRange([Enum].GetNames(GetType(RenraRia.Picture.ExifTag)))
                    ' The Exif choice lists the Exif tag names followed by the GPS tag names.
                    .Items.AddRange([Enum].GetNames(GetType(RenraRia.Picture.GPSTag)))
                ' The first name of SearchMiscEnum is not offered.
                Case 2 : .Items.AddRange([Enum].GetNames(GetType(SearchMiscEnum)).Skip(1).ToArray)
            End Select
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Suchkriterium aus den Eingaben der Suchmaske
    ''' </summary>
    Private Function ItemFromMask() As SearchListItem
        With mv_Mask
            ' No criterion can be built until a variable is chosen, and callers treat Nothing as
            ' "do nothing".
            If .lstSearchVariable.SelectedIndex < 0 Then Return Nothing
            Dim Variable As String = .lstSearchVariable.SelectedItem.ToString
            ' "Not found" wins over "empty", and with neither chosen the criterion means "found".
            Dim Find As SearchFind = If(.radSearchNotFind.Checked, SearchFind.False, If(.radEmpty.Checked, SearchFind.Empty, SearchFind.True))
            ' Anything other than AND becomes OR.
            Dim Link As SearchBoolean = If(.radAND.Checked, SearchBoolean.AND, SearchBoolean.OR)
            Dim Compare As CompareMethod = If(.radBinarySearch.Checked, CompareMethod.Binary, CompareMethod.Text)
            ' A meta type index outside 0 to 2 ends at the Return Nothing after the Select.
            Select Case .lstSearchMetaType.SelectedIndex
                Case 0
                    Dim Item As New SearchIPTC With {.Variable = Variable, .FindIt = Find, .Link = Link, .Compare = Compare}
                    Item.Value = .txtSearchValue.Text
                    Return Item
                Case 1
                    Dim Item As New SearchExif With {.Variable = Variable, .FindIt = Find, .Link = Link, .Compare = Compare}
                    Item.Value = .txtSearchValue.Text
                    Return Item
                Case 2
                    Dim Item As New SearchMisc With {.Variable = Variable, .FindIt = Find, .Link = Link, .Compare = Compare}
                    Item.Value = .txtSearchValue.Text
                    Return Item
            End Select
        End With
        Return Nothing
    End Function

    Private Sub cmdSearchAdd_Click(sender As Object, e As EventArgs)
        Dim Item As SearchListItem = ItemFromMask()
        If Item Is Nothing Then Exit Sub
        ' Only adding reports a faulty criterion. Editing below drops it silently.
        If Item.Failed Then
            Message.Show(mv_Mask.FindForm, _Resources(ResourceIndex.SearchValueFailed), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End If
        SearchAdd(Item)
    End Sub

    Private Sub cmdSearchEdit_Click(sender As Object, e As EventArgs)
        ' Edit needs a selected criterion and overwrites it in place, so the list keeps its order.
        If mv_lstSearch.SelectedIndex < 0 Then Exit Sub
        Dim Item As SearchListItem = ItemFromMask()
        If Item Is Nothing OrElse Item.Failed Then Exit Sub
        mv_lstSearch.Items(mv_lstSearch.SelectedIndex) = Item
    End Sub

    Private Sub cmdSearchLocationAdd_Click(sender As Object, e As EventArgs)
        Dim Folder As String = mv_Mask.txtSearchLocation.Text.Trim
        ' The folder must be non-blank and exist. A folder already in the list, compared as exact
        ' text, is not added twice.
        If Folder.Length = 0 OrElse Not System.IO.Directory.Exists(Folder) Then Exit Sub
        If Not mv_Mask.lstSearchLocation.Items.Contains(Folder) Then mv_Mask.lstSearchLocation.Items.Add(Folder)
    End Sub

    Private Sub cmdSearchLocationDel_Click(sender As Object, e As EventArgs)
        mv_Mask.lstSearchLocation.SelectedItemsDelete()
    End Sub

    Private Sub cmdSearchLocationUp_Click(sender As Object, e As EventArgs)
        mv_Mask.lstSearchLocation.SelectedItemsMoveUp()
    End Sub

    Private Sub cmdSearchLocationDown_Click(sender As Object, e As EventArgs)
        mv_Mask.lstSearchLocation.SelectedItemsMoveDown()
    End Sub

    Private Sub cmdSearchFilterAdd_Click(sender As Object, e As EventArgs)
        Dim Filter As String = mv_Mask.cmbSearchFilter.Text.Trim
        If Filter.Length > 0 AndAlso Not mv_Mask.cmbSearchFilter.Items.Contains(Filter) Then mv_Mask.cmbSearchFilter.Items.Add(Filter)
    End Sub

    Private Sub cmdSearchFilterDel_Click(sender As Object, e As EventArgs)
        With mv_Mask.cmbSearchFilter
            ' FindStringExact ignores case, so the filter removed may differ in case from the
            ' typed text. The text is cleared even when nothing matched.
            Dim Index As Integer = .FindStringExact(.Text)
            If Index > -1 Then .Items.RemoveAt(Index)
            .Text = ""
        End With
    End Sub

    Private Sub txtSearchValue_KeyDown(sender As Object, e As KeyEventArgs)
        ' Ctrl+Space opens the autocompletion, but only when one has been set through
        ' SetAutoComplete and it is not already showing.
        If e.KeyData = (Keys.Control Or Keys.Space) AndAlso mv_AutoComplete IsNot Nothing AndAlso Not mv_AutoComplete.Active Then
            mv_AutoComplete.AutoText(mv_Mask.txtSearchValue)
            ' Handled and SuppressKeyPress keep the space from being typed into the value field.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

#End Region

#Region "Kriterienliste und gespeicherte Suchen"
    Private Sub mv_cmdSearchUp_Click(sender As Object, e As EventArgs) Handles mv_cmdSearchUp.Click
        mv_lstSearch.SelectedItemsMoveUp()
    End Sub

    Private Sub mv_cmdSearchDown_Click(sender As Object, e As EventArgs) Handles mv_cmdSearchDown.Click
        mv_lstSearch.SelectedItemsMoveDown()
    End Sub

    Private Sub mv_cmdSearchDelete_Click(sender As Object, e As EventArgs) Handles mv_cmdSearchDelete.Click
        mv_lstSearch.SelectedItemsDelete()
    End Sub

    Private Sub mv_cmdRun_Click(sender As Object, e As EventArgs) Handles mv_cmdRun.Click
        Run()
    End Sub

    ''' <summary>
    ''' Speichert die Kriterienliste unter dem Namen im Auswahlfeld (ein Schlüssel je Kriterium: Art|gespeichertes Kriterium).
    ''' </summary>
    Public Function SaveSection(ByVal Name As String) As Boolean
        ' The message appends the characters that INI.FileBase does not allow in a section name.
        If Not INI.FileBase.TestSectionName(Name) Then
            Message.Show(mv_Mask.FindForm, _Resources(ResourceIndex.SectionNameInvalid) & INI.FileBase.SectionNameInvalidLiterals, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return False
        End If
        ' An existing search of the same name is removed first, so criteria it held beyond the
        ' current list do not linger.
        If mv_INI.SectionExists(Name) Then mv_INI.SectionDelete(Name)
        mv_INI.SectionAdd(Name, True)
        Dim Section As INI.Section = mv_INI.Item(Name, True)
        Dim Items() As SearchListItem = SearchItems()
        For i As Integer = 0 To Items.GetUpperBound(0)
            ' The keys are "0", "1", and so on, in list order. The value is the MetaType number,
            ' "|" and the criterion's saved text, which LoadSection splits again at the first "|".
            Section.KeyAdd(CStr(i), CInt(Items(i).MetaType).ToString & "|" & Items(i).Save, "")
        Next
        mv_INI.IsChanged = True
        mv_INI.Save(False)
        ' The name enters the combo box only once, and FindStringExact ignores case in that check.
        If mv_lstSection.FindStringExact(Name) < 0 Then mv_lstSection.Items.Add(Name)
        Return True
    End Function

    ''' <summary>
    ''' Lädt eine gespeicherte Suche in die Kriterienliste.
    ''' </summary>
    Public Function LoadSection(ByVal Name As String) As Boolean
        If Not mv_INI.SectionExists(Name) Then
            Message.Show(mv_Mask.FindForm, String.Format(_Resources(ResourceIndex.SectionNotFound), Name), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return False
        End If
        ' The current criteria are replaced, not extended.
        mv_lstSearch.Items.Clear()
        For Each Key As INI.Key In mv_INI.Item(Name, True).Keys
            ' The split happens only at the first "|", so the criterion's saved text may itself
            ' contain "|". Values without "|" are skipped.
            Dim Parts() As String = Key.Value.Split(New Char() {"|"c}, 2)
            If Parts.Length < 2 Then Continue For
            Dim Item As Batch.BatchListItem = Nothing
            ' Unknown MetaType numbers leave Item as Nothing, and that key is skipped.
            Select Case CType(CInt(Parts(0)), Batch.MetaType)
                Case Batch.MetaType.IPTC : Item = New SearchIPTC().Load(Parts(1))
                Case Batch.MetaType.EXIF : Item = New SearchExif().Load(Parts(1))
                Case Batch.MetaType.Misc : Item = New SearchMisc().Load(Parts(1))
            End Select
            ' Loaded criteria pass through SearchAdd, so faulty or empty ones are dropped without
            ' a message.
            If Item IsNot Nothing Then SearchAdd(DirectCast(Item, SearchListItem))
        Next
        ' True means only that the section existed; it may have added no criterion at all.
        Return True
    End Function

    Private Sub mv_cmdSectionAdd_Click(sender As Object, e As EventArgs) Handles mv_cmdSectionAdd.Click
        ' The button saves under the text typed or chosen in the combo box, and SaveSection checks
        ' that name.
        SaveSection(mv_lstSection.Text.Trim)
    End Sub

    Private Sub mv_cmdSectionDel_Click(sender As Object, e As EventArgs) Handles mv_cmdSectionDel.Click
        Dim Name As String = mv_lstSection.Text.Trim
        Dim Index As Integer = mv_lstSection.FindStringExact(Name)
        ' Only names already in the combo box can be deleted. Typed text that matches no entry
        ' does nothing.
        If Index < 0 Then Exit Sub
        If mv_INI.SectionExists(Name) Then mv_INI.SectionDelete(Name)
        mv_INI.IsChanged = True
        mv_INI.Save(False)
        ' The INI file is saved before the entry is removed, so the deletion is on disk even if
        ' the combo box throws.
        mv_lstSection.Items.RemoveAt(Index)
    End Sub

    Private Sub mv_lstSection_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles mv_lstSection.SelectionChangeCommitted
        ' SelectionChangeCommitted fires only on the user's choice, so entries added by
        ' SaveSection do not load a search.
        If mv_lstSection.SelectedIndex > -1 Then LoadSection(mv_lstSection.SelectedItem.ToString)
    End Sub
#End Region

End Class

End Namespace
