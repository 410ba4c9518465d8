' Turns raw Exif tag values of a Tiff into display text, using definition books built from
' sections of an INI definition file. The constructor builds the standard books (IFD, Exif, GPS).
' MakeSet then binds a Tiff, reads make and model from page 0, and walks the INI sections through
' their alias, link and ID checks to build the maker-note books and the service entries for their
' sub-IFDs. GetStrValue looks up a node in a book, finds the matching IFD of the Tiff, decodes the
' tag bytes by the node's declared type and formats them, either through a %-placeholder
' expression evaluated by BASICResult or through a value-to-text lookup. Error and fallback texts
' come from a shared resource array that the ILocalizationResource members read and replace, and
' GetStrValue returns Nothing until MakeSet has bound a Tiff.
Imports System.Text
Imports INI
Imports RenraRia
Imports RenraRia.Picture

''' <summary>
''' Implements ILocalizationResource so the shared resource texts can be read and replaced per
''' culture; because _Resources is Shared, every instance sees the same texts.
''' </summary>
Public Class ExifTranslateTags
    Implements Localization.ILocalizationResource

    ' Namen der Einträge im Kontextmenü des Exif-Baums (Zwischenablage und deren Untermenü "Einfügen")
    Public Const ClipboardMenuKey As String = "cmiClipboard"
    Public Const ClpBrdInsertMenuKey As String = "cmiClipboardInsert"

    ''' <summary>
    ''' Shared and assigned when the type is first initialized by the parameterless
    ''' GetLocalResources; SetCurrentCultureName uses it only when it is not Nothing.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

    ''' <summary>
    ''' Culture whose texts are currently in _Resources; set when a resource section was loaded or
    ''' by SetCultureData, and otherwise overwritten through the ByRef argument of the two-argument
    ''' GetLocalResources.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Class name handed to LoadResourceDataSection and reported by GetResourceClassName.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "que-Latn-2.resources"
    ''' <summary>
    ''' Filled once when the type is first used; entries are read by position, so 0 must hold the
    ''' interpretation-error text, 1 the unsupported-type text, 2 the lookup-size text and 3 the
    ''' unknown-meaning text, as in ResourceIndex.
    ''' </summary>
    Private Shared _Resources As String() = GetLocalResources()

    ''' <summary>
    ''' Member order matters: the names are the keys used to load and set texts, and the numeric
    ''' values are positions in _Resources.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        InterpretationError

        DataTypeNotIncluded
        LookUpTabellenVarySize
        MeaningUnknown
    End Enum

    ''' <summary>
    ''' Links a maker-note sub-book to the tag in the maker-note IFD whose value is that sub-book's
    ''' IFD; service entry k belongs to mv_oSecMakerNotes(k + 1).
    ''' </summary>
    Private Structure IFDServiceEntry
        ''' <summary>
        ''' Display text taken from the key named in the 'MakerNotes 0' list; returned by
        ''' SecMakerNotesName.
        ''' </summary>
        Dim Name As String
        ''' <summary>
        ''' Tag read from the maker-note IFD to reach the sub-IFD for this book; returned by
        ''' SecMakerNoteAddress.
        ''' </summary>
        Dim Access As ExifTag
        ''' <summary>
        ''' Position the matching book received in mv_oSecMakerNotes when it was added.
        ''' </summary>
        Dim Index As Integer
    End Structure

    ''' <summary>
    ''' Without a definition file MakeSet does nothing.
    ''' </summary>
    Private mv_oINIDefinition As File = Nothing
    ''' <summary>
    ''' Bound by MakeSet; while it is Nothing, GetStrValue returns Nothing.
    ''' </summary>
    Private mv_oExif As Tiff = Nothing

    ''' <summary>
    ''' Binary maker-note layout built by MakeSet for sections whose IFD key is '0MIF'; maker-note
    ''' page 0 falls back to it when the maker notes have no parsed IFD.
    ''' </summary>
    Private mv_BINIFD As MetaData.BIN = Nothing

    ''' <summary>
    ''' Indexed with the numeric DefinitionList value by GetStrValue, GetList and GetFullList, so
    ''' the constructor's Add order (IFD, Exif, GPS) fixes each book's position.
    ''' </summary>
    Private mv_oSecStandard As New List(Of ExifInfoBook)
    ''' <summary>
    ''' Book 0 holds the resolved maker-note section; books from 1 on are sub-IFD books, each added
    ''' together with one mv_oIFDService entry.
    ''' </summary>
    Private mv_oSecMakerNotes As New List(Of ExifInfoBook)
    ''' <summary>
    ''' Kept one shorter than mv_oSecMakerNotes once book 0 exists: entry k describes book k + 1,
    ''' which GetStrValue, SecMakerNotesName and SecMakerNoteAddress reach with Index - 1.
    ''' </summary>
    Private mv_oIFDService As New List(Of IFDServiceEntry)

    ''' <summary>
    ''' Make from page 0, cut at the first NUL; it is also the first INI section name MakeSet tries.
    ''' </summary>
    Private mv_sMake As String = ""
    ''' <summary>
    ''' Model from page 0 as read; used by the model table, the model filter and the 'Model'
    ''' placeholder.
    ''' </summary>
    Private mv_sModel As String = ""

    ''' <summary>
    ''' Both Friend fields are reset by every MakeSet call; nothing in this class assigns them other
    ''' values.
    ''' </summary>
    Friend CanonBlockSection As Section = Nothing
    Friend CanonTiffTag As UShort = 0

    ''' <summary>
    ''' Builds the three standard books from the INI sections 'IFD', 'Exif' and 'GPS', each sorted
    ''' by description. A Nothing file leaves every list empty, so GetFullList returns empty lists
    ''' and MakeSet returns at once.
    ''' </summary>
    Public Sub New(ByVal NewFile As File)
        If NewFile IsNot Nothing Then
            mv_oINIDefinition = NewFile

            ' A missing section still adds an entry (Nothing) so that Exif and GPS keep positions
            ' 1 and 2.
            If NewFile.SectionExists("IFD") Then
                Dim objIFD As New ExifInfoBook(NewFile.Item("IFD", True), Nothing, ExifInfoBook.DefinitionList.IFD, ExifInfoBook.SortFlag.Description)
                mv_oSecStandard.Add(objIFD)
            Else
                mv_oSecStandard.Add(Nothing)
            End If

            If NewFile.SectionExists("Exif") Then
                mv_oSecStandard.Add(New ExifInfoBook(NewFile.Item("Exif", True), Nothing, ExifInfoBook.DefinitionList.Exif, ExifInfoBook.SortFlag.Description))
            Else
                mv_oSecStandard.Add(Nothing)
            End If

            If NewFile.SectionExists("GPS") Then
                mv_oSecStandard.Add(New ExifInfoBook(NewFile.Item("GPS", True), Nothing, ExifInfoBook.DefinitionList.GPS, ExifInfoBook.SortFlag.Description))
            Else
                mv_oSecStandard.Add(Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The standard books and the definition file must be set first, because MakeSet returns
    ''' immediately while mv_oINIDefinition is Nothing.
    ''' </summary>
    Public Sub New(ByVal NewFile As File, ByVal NewObject As Tiff)
        Me.New(NewFile)

        MakeSet(NewObject)
    End Sub

    ''' <summary>
    ''' Returns the four built-in texts in ResourceIndex order. Only the first two letters of
    ''' CultureName choose between the two sets. Both branches set LocalCultureName to String.Empty,
    ''' so a caller passing _CurrentCultureName by reference clears the recorded culture.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalCultureName As String) As String()
        Select Case Microsoft.VisualBasic.Strings.Left(CultureName, 2)
            Case String.Empty
                Dim arResources(3) As String

                arResources(0) = "Interpretation error: "
                arResources(1) = "Data type not included: "
                arResources(2) = "Look up tabell(en) had varying sizes"
                arResources(3) = "Meating unknown/unbekannt"

                GetLocalResources = arResources
                LocalCultureName = String.Empty

            Case Else
                'English (default)
                Dim arResources(3) As String

                arResources(0) = "Interpretation error: "
                arResources(1) = "Data type not included: "
                arResources(2) = "Look up table(s) had varying sizes"
                arResources(3) = "Meating unknown"

                GetLocalResources = arResources
                LocalCultureName = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Fills _Resources during type initialization. When the localization base offers a resource
    ''' section for the application culture, the texts are loaded from it with the built-in texts as
    ''' defaults and that culture is recorded; otherwise the built-in texts are used and
    ''' _CurrentCultureName is set through the ByRef argument.
    ''' </summary>
    Private Shared Function GetLocalResources() As String()
        ' Kept in the Shared field so later SetCurrentCultureName calls can load sections without
        ' fetching it again.
        _LocalizationBase = Localization.LocalizationBase.LanguageResource

        Dim CurrentCultureName As String = My.Application.Culture.Name, resSection As Section

        If _LocalizationBase IsNot Nothing Then
            resSection = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)

            If resSection IsNot Nothing Then
                _CurrentCultureName = CurrentCultureName

                ' The enum names are the keys looked up in the section; the built-in array
                ' supplies the text for any key the section lacks, as far as
                ' LoadLocalizationFromSection uses its third argument.
                Return Localization.LanguageResourceBase.LoadLocalizationFromSection(resSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If

        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' The names equal the ResourceIndex members, so their order matches the positions in
    ''' _Resources.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    ''' <summary>
    ''' Prefers the culture recorded by the loaders and setters over the application culture.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        Else
            Select Case My.Application.Culture.Name.StartsWith("")
                Case True
                    Return ""
                Case Else
                    Return String.Empty
            End Select
        End If
    End Function

    ''' <summary>
    ''' Always returns True. Hands out a clone of _Resources, so writes to the returned array don't
    ''' reach the shared one, and rebuilds the built-in texts when _Resources is not set yet.
    ''' </summary>
    Private Function GetCultureData(ByVal cultureName As String, ByRef names() As String, ByRef values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            values = _Resources.Clone
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts for cultureName and overwrites each entry whose name parses
    ''' as a ResourceIndex member; names that don't parse are skipped. Example: names
    ''' {'MeaningUnknown'} with values {'x'} replace entry 3 only. The result becomes the shared
    ''' _Resources and cultureName is recorded even when no name matched; values needs at least as
    ''' many entries as names.
    ''' </summary>
    Private Function SetCultureData(ByVal cultureName As String, ByVal names() As String, ByVal values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
        Dim EnumResourceNames() As String = [Enum].GetNames(GetType(ResourceIndex)), NewResources() As String = GetLocalResources(cultureName, Nothing)
        Dim ParsedIndex As ResourceIndex

        For i As Integer = 0 To names.GetUpperBound(0)
            ' Generic Enum.TryParse is case-sensitive here, so names must match the member
            ' spelling; a numeric string also parses and selects that position directly.
            Select Case [Enum].TryParse(names(i), ParsedIndex)
                Case True
                    NewResources(ParsedIndex) = values(i)
            End Select
        Next

        _CurrentCultureName = cultureName
        _Resources = NewResources

        Return True
    End Function

    ''' <summary>
    ''' Tries the localization resource section for cultureName first, with the built-in texts of
    ''' GetLocalResources as defaults. If there is no section or nothing loads, it falls back to the
    ''' built-in texts for cultureName, which also resets _CurrentCultureName through the ByRef
    ''' argument.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal cultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
        Dim CurrentCultureName As String = cultureName, resSection As Section

        If _LocalizationBase IsNot Nothing Then
            resSection = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, GetResourceClassName())

            If resSection IsNot Nothing Then
                Dim DefaultLanguage() As String = GetLocalResources("", Nothing)

                _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(resSection, [Enum].GetNames(GetType(ResourceIndex)), DefaultLanguage)

                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CurrentCultureName
                    Return
                End If
            End If
        End If

        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

    ''' <summary>The byte order ("II" or "MM") an IFD was read in; that of the whole Exif block where the IFD does not keep one.</summary>
    Private Function ByteOrderOf(Ifd As UNI_IFD) As String
        ' IFDs that are not RenraRia.Picture.IFD use the byte order of the whole Tiff.
        Dim Own As RenraRia.Picture.IFD = TryCast(Ifd, RenraRia.Picture.IFD)
        If Own IsNot Nothing Then Return Own.ByteOrder()
        Return mv_oExif.ByteOrder
    End Function

    ''' <summary>
    ''' Returns the display text of one definition node for a page, or Nothing when the book, page,
    ''' IFD, node or tag is missing. It works in three stages: choose the definition book and IFD
    ''' for Container and Page, choose the byte order, then decode and format by the node's Access.
    ''' 'obit' builds a %-placeholder expression for BASICResult, 'reff' produces nothing, and any
    ''' other Access is read as 'tag[,field]' and mapped through ParseStringValue. Decoding failures
    ''' return the interpretation-error text; declared types without a decoder return the
    ''' unsupported-type text plus the type name.
    ''' </summary>
    Public Function GetStrValue(ByVal Container As ExifInfoBook.DefinitionList, ByVal Node As String, Optional ByVal Page As Integer = 0, Optional ByVal CharSetConvertion As Boolean = True) As String
        Dim IFile As ExifInfoNode = Nothing
        Dim Ifd As UNI_IFD = Nothing
        Dim bCharSetConvert As Boolean = True
        Dim strByteOrder As String
        ' Static, so one separator array is built once and shared by all calls.
        Static arSeparator() As String = New String() {"~"}

        ' No Tiff has been bound by MakeSet yet.
        If mv_oExif Is Nothing Then Return Nothing

        Select Case Container
            Case ExifInfoBook.DefinitionList.IFD

                ' The node lookup happens before the page check; an unknown node still ends at the
                ' IFile check further down.
                IFile = mv_oSecStandard(Container).SearchDefinition(Node)

                ' Non-short-circuit And; Page must be in 0 to Pages - 1.
                Select Case Page < mv_oExif.Pages And Page > -1
                    Case True
                        Ifd = mv_oExif.Page(Page)
                    Case Else
                        Return Nothing
                End Select

            ' Exif tags live in the IFD that the page's EXIFIFDPointer tag points to; without that
            ' pointer the result is Nothing.
            Case ExifInfoBook.DefinitionList.Exif

                IFile = mv_oSecStandard(Container).SearchDefinition(Node)

                Select Case Page
                    Case Is > (mv_oExif.Pages - 1), Is < 0
                        Return Nothing
                    Case Else
                        Select Case mv_oExif.Page(Page).TagExists(ExifTag.EXIFIFDPointer)
                            Case True
                                Ifd = CType(mv_oExif.Page(Page).Tag(ExifTag.EXIFIFDPointer).Value, RenraRia.Picture.IFD)
                            Case Else
                                Return Nothing
                        End Select
                End Select

            ' Interoperability nodes are looked up in the Exif book at position 1, and their IFD
            ' is reached through the Exif IFD's InteroperabilityIFDPointer. Without that inner
            ' pointer Ifd stays Nothing and the call ends at the Ifd check below.
            Case ExifInfoBook.DefinitionList.IOP

                IFile = mv_oSecStandard(1).SearchDefinition(Node)

                Select Case Page
                    Case Is > (mv_oExif.Pages - 1), Is < 0
                        Return Nothing
                    Case Else
                        Select Case mv_oExif.Page(Page).TagExists(ExifTag.EXIFIFDPointer)
                            Case True
                                Dim ExifIFD As RenraRia.Picture.IFD = CType(mv_oExif.Page(Page).Tag(ExifTag.EXIFIFDPointer).Value, RenraRia.Picture.IFD)

                                Select Case ExifIFD.TagExists(ExifTag.InteroperabilityIFDPointer)
                                    Case True
                                        Ifd = CType(ExifIFD.Tag(ExifTag.InteroperabilityIFDPointer).Value, RenraRia.Picture.IFD)
                                End Select

                                ExifIFD = Nothing

                            Case Else
                                Return Nothing
                        End Select
                End Select

            ' GPS values come from the IFD named by the page's GPSIFDPointer tag.
            Case ExifInfoBook.DefinitionList.GPS

                IFile = mv_oSecStandard(Container).SearchDefinition(Node)

                Select Case Page
                    Case Is > (mv_oExif.Pages - 1), Is < 0
                        Return Nothing
                    Case Else
                        Select Case mv_oExif.Page(Page).TagExists(ExifTag.GPSIFDPointer)
                            Case True
                                Ifd = CType(mv_oExif.Page(Page).Tag(ExifTag.GPSIFDPointer).Value, RenraRia.Picture.IFD)
                            Case Else
                                Return Nothing
                        End Select
                End Select

            ' Here Page selects a maker-note book, not a Tiff page: 0 is the main maker-note book
            ' and k > 0 the sub-book reached through service entry k - 1.
            Case ExifInfoBook.DefinitionList.MakerNotes

                If mv_oSecMakerNotes Is Nothing OrElse Page < 0 OrElse Page >= mv_oSecMakerNotes.Count OrElse mv_oSecMakerNotes(Page) Is Nothing Then Return Nothing 'Kein Wert

                ' Names that GetList builds for sub-books carry 'k' and Scr_Union in front. A
                ' numeric k replaces Page and the second part becomes the node name. Example: node
                ' '2' & Scr_Union & 'X' looks up 'X' in book 2 and reads from that book's sub-IFD.
                If Node.Contains(ExifInfoNode.Scr_Union) Then
                    Dim bTmp() As String = Node.Split(ExifInfoNode.Scr_Union)

                    Select Case IsNumeric(bTmp(0))
                        Case True
                            Page = CInt(bTmp(0))
                            Node = bTmp(1)
                    End Select

                    bTmp = Nothing
                End If

                IFile = mv_oSecMakerNotes(Page).SearchDefinition(Node)

                ' With no maker notes in the Tiff, Ifd stays Nothing and the call ends at the Ifd
                ' check.
                Dim MKN As MakerNotes = mv_oExif.MakerNotes

                If MKN IsNot Nothing Then
                    Select Case Page
                        Case 0
                            ' Page 0 reads the parsed maker-note IFD, or the binary layout built
                            ' by MakeSet when no IFD was parsed.
                            Ifd = MKN.IFD

                            If Ifd Is Nothing Then
                                Ifd = mv_BINIFD
                            End If

                        Case Else
                            Dim BaseIFD As RenraRia.Picture.IFD = MKN.IFD

                            If BaseIFD Is Nothing Then
                                Return Nothing
                            End If

                            ' The service entry's tag must exist in the maker-note IFD. Its value
                            ' is cast to an IFD, and any exception while reading or casting it
                            ' returns Nothing.
                            Select Case BaseIFD.TagExists(mv_oIFDService(Page - 1).Access)
                                Case True
                                    Try
                                        Ifd = CType(BaseIFD.Tag(mv_oIFDService(Page - 1).Access).Value, RenraRia.Picture.IFD)
                                    Catch ex As Exception
                                        'Beim binären IFD wird die Adresse überprüft, muss aber nicht stimmen
                                        Return Nothing
                                    End Try
                                Case Else
                                    Return Nothing
                            End Select
                    End Select
                End If
            Case Else
                Return Nothing
        End Select

        ' Decoding starts only when both the definition node and the IFD were found.
        If IFile Is Nothing Then Return Nothing
        If Ifd Is Nothing Then Return Nothing

        ' The node can force one of the two fixed orders from cByteOrder; Standard and any other
        ' setting use the IFD's own order. The chosen order goes to every Write2ByteArray and
        ' Binary call below.
        Select Case IFile.ByteOrder
            Case ExifInfoNode.NodeByteOrder.Standard
                strByteOrder = ByteOrderOf(Ifd)
            Case ExifInfoNode.NodeByteOrder.Intel
                strByteOrder = cByteOrder.Intel
            Case ExifInfoNode.NodeByteOrder.Motorola
                strByteOrder = cByteOrder.Motorola
            Case Else
                strByteOrder = ByteOrderOf(Ifd)
        End Select

        ' Access chooses the formatting path and is compared in lower case.
        Select Case IFile.Access.ToLower
            Case "obit"
                ' An 'obit' node without an expression has no value.
                If IFile.Expression.Length = 0 Then
                    Return Nothing
                End If

                ' Tildes mark guard references. Every odd-indexed piece must be 'tag' or
                ' 'tag,index', where the tag exists in Ifd and, when an index is given, TagLength
                ' - 1 >= index; any failed guard returns Nothing. Example: 'a~300,2~b' needs tag
                ' 300 with at least 3 entries.
                Dim arTmpStrings() As String = IFile.Expression.Split(arSeparator, StringSplitOptions.None)
                Dim Tmp As String

                Select Case arTmpStrings.Length
                    Case Is > 1
                        For i As Integer = 1 To arTmpStrings.GetUpperBound(0) Step 2
                            Select Case IsNumeric(arTmpStrings(i).Replace("-", ""))
                                Case True
                                    Dim arTmp() As String = arTmpStrings(i).Split(","c)

                                    Select Case Ifd.TagExists(CUShort(arTmp(0)))
                                        Case False
                                            Return Nothing
                                    End Select

                                    Select Case arTmp.Length
                                        Case Is > 1
                                            Select Case Ifd.TagLength(CUShort(arTmp(0))) - 1 >= CInt(arTmp(1))
                                                Case False
                                                    Return Nothing
                                            End Select
                                    End Select
                                Case Else
                                    Return Nothing
                            End Select
                        Next

                        ' The pieces are joined with the tildes dropped, so the guard text stays
                        ' in the expression passed to the % stage.
                        Tmp = String.Join("", arTmpStrings)
                    Case Else
                        Tmp = IFile.Expression
                End Select

                ' Percent signs delimit placeholders: odd-indexed pieces are replaced and
                ' even-indexed pieces stay literal. Example: 'W=%256% px' splits into {'W=',
                ' '256', ' px'}, and the middle piece becomes the text of tag 256.
                Dim arIndexs() As String = Tmp.Split("%"c)

                Select Case arIndexs.Length
                    Case Is > 1
                        For i As Integer = 1 To arIndexs.GetUpperBound(0) Step 2
                            ' Numeric placeholders are 'tag' or 'tag,index' (hyphens are ignored
                            ' for the check); all other placeholders are handled by the named
                            ' branch further down.
                            Select Case IsNumeric(arIndexs(i).Replace("-", ""))
                                Case True
                                    Dim arIndex() As String = arIndexs(i).Split(","c)
                                    ' A tag missing from Ifd returns Nothing for the whole value.
                                    Dim UniTag As UNI_Tag = Ifd.Tag(CUShort(arIndex(0)))

                                    If UniTag Is Nothing Then
                                        Return Nothing
                                    End If

                                    Dim Value As Object = UniTag.Value
                                    Dim badr As Integer = UniTag.Length
                                    Dim varTifftype As TIFF_IFDType = UniTag.ValueType

                                    ' Unknown keeps the value as UniTag decoded it. Every other
                                    ' declared type rereads the tag's raw bytes in the chosen
                                    ' order, reinterprets them and sets varTifftype to the
                                    ' declared type, so the formatting below follows the
                                    ' definition rather than the stored type.
                                    Select Case IFile.ValueType
                                        Case TIFF_IFDType.Unknown
                                            ' A nonzero node Length shorter than the tag's Length
                                            ' trims an array value to its first Length elements.
                                            ' Length 0, a scalar value or a longer Length leaves
                                            ' it as it is. Example: Length 2 on a 4-element SHORT
                                            ' tag keeps elements 0 and 1.
                                            Select Case IFile.Length
                                                Case Is <> 0
                                                    Select Case TypeOf Value Is Array
                                                        Case True
                                                            Select Case IFile.Length >= badr
                                                                Case False
                                                                    Select Case varTifftype
                                                                        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED 'BYTE und UNDEFINED
                                                                            Dim arTmpOBJ() As Byte = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.SBYTE
                                                                            Dim arTmpOBJ() As SByte = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.SHORT
                                                                            Dim arTmpOBJ() As UShort = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.SSHORT
                                                                            Dim arTmpOBJ() As Short = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.LONG
                                                                            Dim arTmpOBJ() As UInteger = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.SLONG
                                                                            Dim arTmpOBJ() As Integer = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                                                            Dim arTmpOBJ() As RenraRia.Types.Bruch = Value

                                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                                            Value = arTmpOBJ

                                                                        Case TIFF_IFDType.ASCIIZ
                                                                            'Wird als Array interpretiert

                                                                    End Select
                                                            End Select
                                                    End Select
                                            End Select

                                        ' Raw bytes, cut to Length when Length is nonzero and
                                        ' smaller. One byte becomes a scalar Byte; more stay a
                                        ' Byte array.
                                        Case TIFF_IFDType.UNDEFINED
                                            Try
                                                Dim ContBuffer() As Byte = UniTag.Write2ByteArray(strByteOrder)
                                                Dim ContLength As Integer = ContBuffer.Length

                                                If ContLength > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    ContLength = IFile.Length
                                                    ReDim Preserve ContBuffer(ContLength - 1)
                                                End If

                                                badr = ContLength

                                                varTifftype = IFile.ValueType

                                                Select Case ContBuffer.Length
                                                    Case 1
                                                        Value = ContBuffer(0)
                                                    Case Else
                                                        Value = ContBuffer
                                                End Select
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Each byte is copied into a Char array one to one, so no
                                        ' text encoding is applied; every '#' is then removed.
                                        Case TIFF_IFDType.ASCIIZ, TIFF_IFDType.ASCII
                                            Try
                                                Dim ContBytes() As Byte = UniTag.Write2ByteArray(strByteOrder)
                                                Dim ContChars(ContBytes.Length - 1) As Char

                                                Array.Copy(ContBytes, 0, ContChars, 0, ContBytes.Count)

                                                Value = New String(ContChars)

                                                Dim ContTMP As String = CStr(Value)

                                                Select Case ContTMP.Contains("#")
                                                    Case True
                                                        Value = ContTMP.Replace("#", "")
                                                End Select

                                                ContTMP = Nothing

                                                varTifftype = IFile.ValueType
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Decoded as UTF-8. Because the result is a scalar string,
                                        ' the formatting below clears bCharSetConvert unless
                                        ' Convert is Single, so the final UTF-8 to ANSI step does
                                        ' not run on it.
                                        Case TIFF_IFDType.UTF8
                                            Try
                                                Dim ContBytes() As Byte = UniTag.Write2ByteArray(strByteOrder)

                                                Value = System.Text.Encoding.UTF8.GetString(ContBytes)

                                                Dim ContTMP As String = CStr(Value)

                                                Select Case ContTMP.Contains("#")
                                                    Case True
                                                        Value = ContTMP.Replace("#", "")
                                                End Select

                                                ContTMP = Nothing

                                                varTifftype = IFile.ValueType
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Handled the same way as UNDEFINED.
                                        Case TIFF_IFDType.BYTE
                                            Try
                                                Dim ContBuffer() As Byte = UniTag.Write2ByteArray(strByteOrder)
                                                Dim ContLength As Integer = ContBuffer.Length

                                                If ContLength > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    ContLength = IFile.Length
                                                    ReDim Preserve ContBuffer(ContLength - 1)
                                                End If

                                                badr = ContLength

                                                varTifftype = IFile.ValueType

                                                Select Case ContBuffer.Length
                                                    Case 1
                                                        Value = ContBuffer(0)
                                                    Case Else
                                                        Value = ContBuffer
                                                End Select
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' One signed value per byte; the count is capped at a
                                        ' nonzero Length.
                                        Case TIFF_IFDType.SBYTE
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As SByte

                                                For j As Integer = 0 To nCount
                                                    vals(j) = bin.getSByte(j)
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Two bytes per value: count = bytes \ 2, capped at a
                                        ' nonzero Length, read at offsets 0, 2, 4 and so on.
                                        ' Example: 6 bytes with Length 0 give three values; with
                                        ' Length 2 they give two. A single value becomes a scalar.
                                        Case TIFF_IFDType.SSHORT
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 2

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As Short
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = bin.getShort(addr)
                                                    addr += 2
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Same layout as SSHORT, read unsigned.
                                        Case TIFF_IFDType.SHORT
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 2

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As UShort
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = bin.getUShort(addr)
                                                    addr += 2
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Four bytes per value at offsets 0, 4, 8 and so on; the
                                        ' integer division drops a trailing partial group.
                                        Case TIFF_IFDType.SLONG
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 4

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As Integer
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = bin.getInteger(addr)
                                                    addr += 4
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Same layout as SLONG, read unsigned.
                                        Case TIFF_IFDType.LONG
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 4

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As UInteger
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = bin.getUInteger(addr)
                                                    addr += 4
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Eight bytes per value, with the signed numerator at addr
                                        ' and the signed denominator at addr + 4. Example: 16
                                        ' bytes give two Bruch_INT values.
                                        Case TIFF_IFDType.SRATIONAL
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 8

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As RenraRia.Types.Bruch_INT
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = New RenraRia.Types.Bruch_INT(bin.getInteger(addr), bin.getInteger(addr + 4))
                                                    addr += 8
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Same as SRATIONAL with unsigned numerator and
                                        ' denominator.
                                        Case TIFF_IFDType.RATIONAL
                                            Try
                                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                                Dim nCount As Integer = bin.Count \ 8

                                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                                    nCount = IFile.Length
                                                End If

                                                badr = nCount
                                                varTifftype = IFile.ValueType

                                                nCount -= 1

                                                Dim vals(nCount) As RenraRia.Types.Bruch_UINT
                                                Dim addr As Integer = 0

                                                For j As Integer = 0 To nCount
                                                    vals(j) = New RenraRia.Types.Bruch_UINT(bin.getUInteger(addr), bin.getUInteger(addr + 4))
                                                    addr += 8
                                                Next

                                                Select Case vals.Length
                                                    Case 1
                                                        Value = vals(0)
                                                    Case Else
                                                        Value = vals
                                                End Select

                                                bin = Nothing
                                            Catch ex As Exception
                                                Return String.Concat(_Resources(0), "")
                                            End Try

                                        ' Declared types without a decoder in this path, FLOAT
                                        ' among them, return the unsupported-type text followed by
                                        ' the type name.
                                        Case Else
                                            Return String.Concat(_Resources(1), "", IFile.ValueType.ToString)
                                    End Select

                                    ' An array with an index yields one element, cast by
                                    ' varTifftype; an index at or past the end returns Nothing. An
                                    ' array without an index is joined with '!' by ArrayToString.
                                    Select Case IsArray(Value)
                                        Case True
                                            Select Case arIndex.Length
                                                Case Is > 1
                                                    Select Case CInt(arIndex(1))
                                                        Case Is >= CType(Value, Array).Length
                                                            Return Nothing
                                                        Case Else
                                                            ' The element is read through the array type that
                                                            ' matches varTifftype, so the decoded array must
                                                            ' have that element type; types not listed are read
                                                            ' from a Byte array.
                                                            Select Case varTifftype
                                                                Case TIFF_IFDType.BYTE
                                                                    arIndexs(i) = CStr(CType(Value, Byte())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.SHORT
                                                                    arIndexs(i) = CStr(CType(Value, UShort())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.LONG
                                                                    arIndexs(i) = CStr(CType(Value, UInteger())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.RATIONAL
                                                                    arIndexs(i) = CType(Value, RenraRia.Types.Bruch_UINT())(CInt(arIndex(1))).ToString
                                                                Case TIFF_IFDType.SBYTE
                                                                    arIndexs(i) = CStr(CType(Value, SByte())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.SSHORT
                                                                    arIndexs(i) = CStr(CType(Value, Short())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.SLONG
                                                                    arIndexs(i) = CStr(CType(Value, Integer())(CInt(arIndex(1))))
                                                                Case TIFF_IFDType.SRATIONAL
                                                                    arIndexs(i) = CType(Value, RenraRia.Types.Bruch_INT())(CInt(arIndex(1))).ToString
                                                                Case Else
                                                                    arIndexs(i) = CStr(CType(Value, Byte())(CInt(arIndex(1))))
                                                            End Select
                                                    End Select
                                                Case Else
                                                    arIndexs(i) = ArrayToString(Value, "!", varTifftype, IFile.Convert)
                                            End Select

                                        Case Else
                                            ' A scalar fraction becomes a decimal under Convert
                                            ' Single and stays fraction text otherwise. Other
                                            ' scalars try CSng under Single and fall back to CStr.
                                            If TypeOf Value Is RenraRia.Types.Bruch_UINT Then
                                                Select Case IFile.Convert
                                                    Case ExifInfoNode.eConvert.Single
                                                        arIndexs(i) = CType(Value, RenraRia.Types.Bruch_UINT).ToDouble.ToString
                                                    Case Else
                                                        arIndexs(i) = CType(Value, RenraRia.Types.Bruch_UINT).ToString
                                                End Select
                                            ElseIf TypeOf Value Is RenraRia.Types.Bruch_INT Then
                                                Select Case IFile.Convert
                                                    Case ExifInfoNode.eConvert.Single
                                                        arIndexs(i) = CType(Value, RenraRia.Types.Bruch_INT).ToDouble.ToString
                                                    Case Else
                                                        arIndexs(i) = CType(Value, RenraRia.Types.Bruch_INT).ToString
                                                End Select
                                            Else
                                                Select Case IFile.Convert
                                                    Case ExifInfoNode.eConvert.Single
                                                        Try
                                                            arIndexs(i) = CSng(Value).ToString
                                                        Catch ex As Exception
                                                            arIndexs(i) = CStr(Value)
                                                        End Try

                                                    Case Else
                                                        arIndexs(i) = CStr(Value)

                                                        ' UTF-8 text is marked so the final charset step
                                                        ' leaves it unchanged.
                                                        Select Case varTifftype
                                                            Case TIFF_IFDType.UTF8
                                                                bCharSetConvert = False
                                                        End Select
                                                End Select
                                            End If
                                    End Select

                                Case Else
                                    ' Named placeholders: 'Model' becomes the model passed through
                                    ' TextExtension.ASCIIZ and trimmed, 'ByteOrder' becomes the
                                    ' IFD's byte order, and any other name stays in the expression
                                    ' as '$name$'.
                                    If arIndexs(i).Equals("Model", StringComparison.OrdinalIgnoreCase) Then
                                        arIndexs(i) = TextExtension.ASCIIZ(mv_sModel).Trim
                                    ElseIf arIndexs(i).Equals("ByteOrder", StringComparison.OrdinalIgnoreCase) Then
                                        arIndexs(i) = ByteOrderOf(Ifd)
                                    Else
                                        arIndexs(i) = String.Concat("$", arIndexs(i), "$")
                                    End If
                            End Select
                        Next

                        ' The replaced pieces are joined back without the percent signs.
                        Tmp = String.Join("", arIndexs)
                End Select

                ' BASICResult evaluates the finished expression with access to this object, the
                ' IFD and the node; its Result, shaped by Convert, is the raw text.
                Dim tmpResult As BASICResult = New BASICResult(Tmp, Me, Ifd, IFile)

                tmpResult.Parse()

                Dim strValue As String = tmpResult.Result(IFile.Convert)

                ' Nothing passes through. Text marked not to convert, or not detected as UTF-8,
                ' only gets the prefix and suffix; detected UTF-8 is converted to ANSI first.
                Select Case True
                    Case strValue Is Nothing
                        Return Nothing
                    Case Not bCharSetConvert
                        Return String.Concat(IFile.Prefix, strValue, IFile.Suffix)
                    Case TextExtension.IsCharSetUTF8(strValue)
                        Return String.Concat(IFile.Prefix, TextExtension.ConvertUTF82Ansi(strValue), IFile.Suffix)
                    Case Else
                        Return String.Concat(IFile.Prefix, strValue, IFile.Suffix)
                End Select

            ' 'reff' nodes run no code here and end at the final Return Nothing.
            Case "reff"

            Case Else
                ' Access is 'tag[,field]'. A non-numeric tag part leaves the tag at VersionID, and
                ' a missing or non-numeric field leaves -1, which selects the whole value.
                ' Example: '300,1' reads element 1 of tag 300.
                Dim nTag As ExifTag = ExifTag.VersionID
                Dim ExifField As Integer = -1
                Dim arTmpStrings() As String = IFile.Access.Split(","c)
                Dim strResult As String = Nothing

                Select Case IsNumeric(arTmpStrings(0))
                    Case True
                        nTag = CUShort(arTmpStrings(0))
                End Select

                Select Case arTmpStrings.Length
                    Case Is > 1
                        Select Case IsNumeric(arTmpStrings(1))
                            Case True
                                ExifField = CInt(arTmpStrings(1))
                        End Select
                End Select

                ' A missing tag leaves strResult Nothing, so the method ends with Nothing.
                Dim UniTag As UNI_Tag = Ifd.Tag(nTag)

                If UniTag IsNot Nothing Then
                    Dim Value As Object = UniTag.Value
                    Dim badr As Integer = UniTag.Length
                    Dim varTifftype As TIFF_IFDType = UniTag.ValueType

                    Select Case IFile.ValueType
                        ' Same trimming rule as in the 'obit' path, with FLOAT covered as well.
                        Case TIFF_IFDType.Unknown
                            Select Case IFile.Length
                                Case Is <> 0
                                    Select Case TypeOf Value Is Array
                                        Case True
                                            Select Case IFile.Length >= badr
                                                Case False
                                                    Select Case varTifftype
                                                        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED 'BYTE und UNDEFINED
                                                            Dim arTmpOBJ() As Byte = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.SBYTE
                                                            Dim arTmpOBJ() As SByte = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.SHORT
                                                            Dim arTmpOBJ() As UInt16 = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.SSHORT
                                                            Dim arTmpOBJ() As Int16 = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.LONG
                                                            Dim arTmpOBJ() As UInt32 = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.SLONG
                                                            Dim arTmpOBJ() As Int32 = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                                                            Dim arTmpOBJ() As RenraRia.Types.Bruch = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.FLOAT
                                                            Dim arTmpOBJ() As Single = Value

                                                            ReDim Preserve arTmpOBJ(IFile.Length - 1)

                                                            Value = arTmpOBJ

                                                        Case TIFF_IFDType.ASCIIZ
                                                            'Wird als Array interpretiert

                                                    End Select
                                            End Select
                                    End Select
                            End Select

                        ' Same handling as UNDEFINED in the 'obit' path: raw bytes cut to a
                        ' nonzero smaller Length, scalar for a single byte.
                        Case TIFF_IFDType.UNDEFINED
                            Try
                                Dim ContBuffer() As Byte = UniTag.Write2ByteArray(strByteOrder)
                                Dim ContLength As Integer = ContBuffer.Length

                                If ContLength > IFile.Length AndAlso IFile.Length <> 0 Then
                                    ContLength = IFile.Length
                                    ReDim Preserve ContBuffer(ContLength - 1)
                                End If

                                badr = ContLength

                                varTifftype = IFile.ValueType

                                Select Case ContBuffer.Length
                                    Case 1
                                        Value = ContBuffer(0)
                                    Case Else
                                        Value = ContBuffer
                                End Select
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Here text is read through Binary.getString and trailing NUL characters
                        ' are removed; '#' stays, unlike in the 'obit' path, and no UTF8 case
                        ' exists in this path.
                        Case TIFF_IFDType.ASCIIZ, TIFF_IFDType.ASCII
                            Try
                                Dim ContTMP As String = New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1).getString(0, -1)

                                Value = ContTMP.TrimEnd(vbNullChar)

                                varTifftype = IFile.ValueType
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Same as UNDEFINED above.
                        Case TIFF_IFDType.BYTE
                            Try
                                Dim ContBuffer() As Byte = UniTag.Write2ByteArray(strByteOrder)
                                Dim ContLength As Integer = ContBuffer.Length

                                If ContLength > IFile.Length AndAlso IFile.Length <> 0 Then
                                    ContLength = IFile.Length
                                    ReDim Preserve ContBuffer(ContLength - 1)
                                End If

                                badr = ContLength

                                varTifftype = IFile.ValueType

                                Select Case ContBuffer.Length
                                    Case 1
                                        Value = ContBuffer(0)
                                    Case Else
                                        Value = ContBuffer
                                End Select
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' One signed value per byte, capped at a nonzero Length; a single value
                        ' becomes a scalar.
                        Case TIFF_IFDType.SBYTE
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As SByte

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getSByte(j)
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Two bytes per value, signed, at offsets 0, 2, 4 and so on, capped at a
                        ' nonzero Length.
                        Case TIFF_IFDType.SSHORT
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 2

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As Short
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getShort(addr)
                                    addr += 2
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Two bytes per value, unsigned; example: 4 bytes with Length 0 give two
                        ' UShort values.
                        Case TIFF_IFDType.SHORT
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 2

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As UShort
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getUShort(addr)
                                    addr += 2
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Four bytes per value, signed; leftover bytes that don't fill a group are
                        ' ignored.
                        Case TIFF_IFDType.SLONG
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 4

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As Integer
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getInteger(addr)
                                    addr += 4
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Four bytes per value, unsigned, capped at a nonzero Length.
                        Case TIFF_IFDType.LONG
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 4

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As UInteger
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getUInteger(addr)
                                    addr += 4
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Eight bytes per fraction, signed numerator then signed denominator.
                        Case TIFF_IFDType.SRATIONAL
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 8

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As RenraRia.Types.Bruch_INT
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = New RenraRia.Types.Bruch_INT(bin.getInteger(addr), bin.getInteger(addr + 4))
                                    addr += 8
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Eight bytes per fraction, unsigned numerator then unsigned denominator.
                        Case TIFF_IFDType.RATIONAL
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 8

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As RenraRia.Types.Bruch_UINT
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = New RenraRia.Types.Bruch_UINT(bin.getUInteger(addr), bin.getUInteger(addr + 4))
                                    addr += 8
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Four bytes per value read with getSingle, capped at a nonzero Length.
                        Case TIFF_IFDType.FLOAT
                            Try
                                Dim bin As New Binary(UniTag.Write2ByteArray(strByteOrder), strByteOrder, "", BinaryCharSet.Default, -1)
                                Dim nCount As Integer = bin.Count \ 4

                                If nCount > IFile.Length AndAlso IFile.Length <> 0 Then
                                    nCount = IFile.Length
                                End If

                                badr = nCount
                                varTifftype = IFile.ValueType

                                nCount -= 1

                                Dim vals(nCount) As Single
                                Dim addr As Integer = 0

                                For j As Integer = 0 To nCount
                                    vals(j) = bin.getSingle(addr)
                                    addr += 4
                                Next

                                Select Case vals.Length
                                    Case 1
                                        Value = vals(0)
                                    Case Else
                                        Value = vals
                                End Select

                                bin = Nothing
                            Catch ex As Exception
                                Return String.Concat(_Resources(0), "")
                            End Try

                        ' Declared types with no case here return the unsupported-type text with
                        ' the type name.
                        Case Else
                            Return String.Concat(_Resources(1), "", IFile.ValueType.ToString)
                    End Select

                    ' An array with a field index yields one element, and fractions follow Convert
                    ' Single. Without a field the whole array is joined with '!'.
                    Select Case IsArray(Value)
                        Case True
                            Select Case ExifField
                                Case Is > (-1)
                                    Select Case ExifField
                                        Case Is >= CType(Value, Array).Length
                                            Return Nothing
                                        Case Else
                                            Select Case varTifftype
                                                Case TIFF_IFDType.BYTE
                                                    strResult = CStr(CType(Value, Byte())(ExifField))
                                                Case TIFF_IFDType.SHORT
                                                    strResult = CStr(CType(Value, UInt16())(ExifField))
                                                Case TIFF_IFDType.LONG
                                                    strResult = CStr(CType(Value, UInt32())(ExifField))
                                                Case TIFF_IFDType.RATIONAL
                                                    Select Case IFile.Convert
                                                        Case ExifInfoNode.eConvert.Single
                                                            strResult = CStr(CType(Value, RenraRia.Types.Bruch_UINT())(ExifField).ToDouble)
                                                        Case Else
                                                            strResult = CType(Value, RenraRia.Types.Bruch_UINT())(ExifField).ToString
                                                    End Select
                                                Case TIFF_IFDType.SBYTE
                                                    strResult = CStr(CType(Value, SByte())(ExifField))
                                                Case TIFF_IFDType.SSHORT
                                                    strResult = CStr(CType(Value, Int16())(ExifField))
                                                Case TIFF_IFDType.SLONG
                                                    strResult = CStr(CType(Value, Int32())(ExifField))
                                                Case TIFF_IFDType.SRATIONAL
                                                    Select Case IFile.Convert
                                                        Case ExifInfoNode.eConvert.Single
                                                            strResult = CStr(CType(Value, RenraRia.Types.Bruch_INT())(ExifField).ToDouble)
                                                        Case Else
                                                            strResult = CType(Value, RenraRia.Types.Bruch_INT())(ExifField).ToString
                                                    End Select
                                                Case TIFF_IFDType.FLOAT
                                                    strResult = CStr(CType(Value, Single())(ExifField))
                                                Case Else
                                                    strResult = CStr(CType(Value, Byte())(ExifField))
                                            End Select
                                    End Select
                                Case Else
                                    strResult = ArrayToString(Value, "!", varTifftype, IFile.Convert)
                            End Select
                        Case Else
                            If Value Is Nothing Then
                                Return Nothing
                            End If

                            ' A tag whose value is an IFD is shown as the address it was read
                            ' from, in decimal.
                            Select Case TypeOf Value Is RenraRia.Picture.IFD
                                Case True
                                    strResult = CStr(CType(Value, RenraRia.Picture.IFD).ReadAddress)
                                Case Else
                                    Select Case IFile.Convert
                                        Case ExifInfoNode.eConvert.Single
                                            Try
                                                Select Case TypeOf Value Is RenraRia.Types.Bruch
                                                    Case True
                                                        strResult = CType(Value, RenraRia.Types.Bruch).ToDouble.ToString
                                                    Case Else
                                                        strResult = CSng(Value).ToString
                                                End Select
                                            Catch ex As Exception
                                                strResult = Value.ToString
                                            End Try
                                        Case Else
                                            ' UTF-8 scalars skip the later UTF-8 to ANSI
                                            ' conversion.
                                            Select Case varTifftype
                                                Case TIFF_IFDType.UTF8
                                                    bCharSetConvert = False
                                            End Select
                                            strResult = Value.ToString
                                    End Select

                            End Select

                    End Select
                End If

                ' The text is mapped through the node's Value/Expression lookup before the charset
                ' step; a result detected as UTF-8 is converted to ANSI unless the flag was
                ' cleared above.
                If strResult IsNot Nothing Then
                    Dim strParseResult As String = ParseStringValue(strResult, IFile)

                    Select Case True
                        Case strParseResult Is Nothing
                            Return Nothing
                        Case Not bCharSetConvert
                            Return strParseResult
                        Case TextExtension.IsCharSetUTF8(strParseResult)
                            Return TextExtension.ConvertUTF82Ansi(strParseResult)
                        Case Else
                            Return strParseResult
                    End Select
                End If

        End Select

        ' Reached by 'reff', by a missing tag, and by any path that produced no text.
        Return Nothing
    End Function

#Region "Friend Function"
    ''' <summary>
    ''' Maps a raw value to display text. Unless the node has both a Value list and an Expression
    ''' list, the raw value only gets the prefix and suffix. Otherwise both comma lists must be the
    ''' same length: the first match returns its expression with prefix and suffix, no match returns
    ''' the unknown-meaning text plus the raw value, and unequal lengths return the lookup-size text
    ''' with the node name. Example: Value '1,2,3' and Expression 'Auto,Manual,Off' turn '2' into
    ''' 'Manual'.
    ''' </summary>
    Private Function ParseStringValue(ByVal Value As String, ByVal ini As ExifInfoNode) As String
        Select Case String.IsNullOrEmpty(ini.Value) OrElse String.IsNullOrEmpty(ini.Expression)
            Case True
                Return String.Concat(ini.Prefix, Value, ini.Suffix)
            Case Else
                Dim arValue() As String = ini.Value.Split(","c)
                Dim arExpression() As String = ini.Expression.Split(","c)

                Select Case arValue.Length = arExpression.Length
                    Case True
                        For i As Integer = 0 To arValue.GetUpperBound(0)
                            ' Entries are compared as strings, so spaces around entries in the INI
                            ' list prevent a match.
                            Select Case Value = arValue(i)
                                Case True
                                    Return String.Concat(ini.Prefix, arExpression(i), ini.Suffix)
                            End Select
                        Next

                        ' This path adds no prefix or suffix.
                        Return String.Concat(_Resources(3), "", Value)
                    Case Else
                        Return String.Concat(_Resources(2), "(", ini.Name, ")! ", Value)
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Joins array elements with Delimiter. Convert None writes elements with CStr and fractions
    ''' with Bruch.ToString; Convert Single writes fractions as decimals and other elements with
    ''' CStr. A non-array value returns a single text, under Single as a Single when CSng succeeds.
    ''' Example: UShort {1, 2, 3} with '!' gives '1!2!3'.
    ''' </summary>
    Private Function ArrayToString(ByVal Data As Object, ByVal Delimiter As String, ByVal DataType As TIFF_IFDType, ByVal Convert As ExifInfoNode.eConvert) As String
        Dim listOut As New List(Of String)

        Select Case Convert
            Case ExifInfoNode.eConvert.None
                Select Case TypeOf Data Is Array
                    Case False
                        Return CStr(Data)
                End Select

                Dim varData As Array = CType(Data, Array)

                ' The capacity is set in advance because exactly one entry per element follows.
                listOut.Capacity = varData.Length

                Select Case DataType
                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                        For i As Integer = 0 To varData.GetUpperBound(0)
                            listOut.Add(CType(varData.GetValue(i), RenraRia.Types.Bruch).ToString)
                        Next
                    Case Else
                        For i As Integer = 0 To varData.GetUpperBound(0)
                            listOut.Add(CStr(varData.GetValue(i)))
                        Next
                End Select

                varData = Nothing
            Case ExifInfoNode.eConvert.Single

                Select Case TypeOf Data Is Array
                    Case False
                        Dim Tmp As Single

                        Try
                            Tmp = CSng(Data)

                            Return Tmp.ToString
                        Catch ex As Exception
                            Return CStr(Data)
                        End Try
                End Select

                Dim varData As Array = CType(Data, Array)

                listOut.Capacity = varData.Length

                Select Case DataType
                    Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
                        For i As Integer = 0 To varData.GetUpperBound(0)
                            listOut.Add(CType(varData.GetValue(i), RenraRia.Types.Bruch).ToDouble.ToString)
                        Next
                    Case Else
                        For i As Integer = 0 To varData.GetUpperBound(0)
                            listOut.Add(CStr(varData.GetValue(i)))
                        Next
                End Select

                varData = Nothing

        End Select

        ' Convert values other than None and Single add no elements to the list.
        Return String.Join(Delimiter, listOut.ToArray)
    End Function
#End Region

#Region "Initialize exif"

#Region "Macher"
    ''' <summary>
    ''' Binds a Tiff and resolves its maker-note definitions; both the definition file and the Tiff
    ''' are required. Each call clears the maker-note books, the service entries, the make and the
    ''' model, so entries from an earlier image don't remain. The Tiff stays bound even when the
    ''' method stops early because page 0 lacks Make or the Exif pointer, or because the Tiff has no
    ''' maker notes.
    ''' </summary>
    Public Sub MakeSet(ByVal NewObject As Tiff)
        If mv_oINIDefinition Is Nothing Then Return
        If NewObject Is Nothing Then Return

        Dim exitIFD As RenraRia.Picture.IFD
        Dim ExifIFD As RenraRia.Picture.IFD

        CanonBlockSection = Nothing
        CanonTiffTag = 0

        mv_oExif = NewObject

        mv_oSecMakerNotes.Clear()
        mv_oIFDService.Clear()

        mv_sMake = ""
        mv_sModel = ""

        ' Make and model are read from page 0 only.
        exitIFD = NewObject.Page(0)

        Select Case exitIFD.TagExists(ExifTag.Make)
            Case False
                Return
        End Select

        ' Cut at the first NUL so the make can be used as an INI section name.
        mv_sMake = CStr(exitIFD.Tag(ExifTag.Make).Value)
        Select Case String.IsNullOrEmpty(mv_sMake)
            Case False
                Select Case mv_sMake.Contains(Chr(0))
                    Case True
                        mv_sMake = mv_sMake.Substring(0, mv_sMake.IndexOf(Chr(0)))
                End Select
        End Select

        ' The model is read only after the Exif pointer check, so without that pointer the model
        ' stays empty.
        Select Case exitIFD.TagExists(ExifTag.EXIFIFDPointer)
            Case False
                Return
        End Select

        ExifIFD = CType(exitIFD.Tag(ExifTag.EXIFIFDPointer).Value, RenraRia.Picture.IFD)

        Select Case exitIFD.TagExists(ExifTag.Model)
            Case True
                mv_sModel = CStr(exitIFD.Tag(ExifTag.Model).Value)
        End Select

        exitIFD = Nothing

        Dim strMakerNote As String = mv_sMake
        Dim bIFDMakerNote As RenraRia.Picture.IFD = ExifIFD
        Dim MKN As MakerNotes = NewObject.MakerNotes

        ' Without parsed maker notes no maker-note book is built, and maker-note lookups return
        ' Nothing.
        If MKN Is Nothing Then Return

        ' Walks INI sections starting from the make. Each Continue Do restarts with a new section
        ' name taken from Alias or Link; the final Exit Do makes the rest of the body run once on
        ' the resolved section. An empty name or a missing section ends the walk without adding
        ' books.
        Do
            If String.IsNullOrEmpty(strMakerNote) Then Exit Do
            If Not mv_oINIDefinition.SectionExists(strMakerNote) Then Exit Do

            Dim MakerSection As Section = mv_oINIDefinition.Item(strMakerNote, True)

            With MakerSection
                ' 'Macher Tabelle' lists the models this section accepts. The model with hyphens
                ' removed must equal one entry, else the walk follows Alias. Example: model 'AB-1'
                ' matches entry 'AB1'.
                If .KeyExists("Macher Tabelle") Then
                    Dim tmp() As String = .Item("Macher Tabelle").Value.Split(","c)
                    Dim bFind As Boolean = False
                    Dim strModel As String = mv_sModel.Replace("-", "")

                    For i As Integer = 0 To tmp.GetUpperBound(0)
                        Select Case tmp(i) = strModel
                            Case True
                                bFind = True
                                Exit For
                        End Select
                    Next

                    Select Case bFind
                        Case False
                            strMakerNote = .KeyExt("Alias", "")
                            Continue Do
                    End Select
                End If

                ' 'ID' holds space-separated character codes. With a parsed maker-note ID, that
                ' ID's leading text must match. Without one, only sections whose IFD key is '0MIF'
                ' are tried, matched against the start of the binary maker-note data. A mismatch
                ' or missing data follows Alias.
                If .KeyExists("ID") Then
                    Dim MakerID As MakerNotes = MKN
                    Dim searchStr As String = BinaryStringConvert(.Item("ID").Value)

                    If MakerID.ID IsNot Nothing Then
                        If Left(MakerID.ID.getString(0, -1), searchStr.Length) <> searchStr Then
                            strMakerNote = .KeyExt("Alias", "")
                            Continue Do
                        End If
                    ElseIf .KeyExt("IFD", "") = "0MIF" Then
                        If MakerID.BinData Is Nothing Then
                            strMakerNote = .KeyExt("Alias", "")
                            Continue Do
                        ElseIf MakerID.BinData.getString(0, searchStr.Length) <> searchStr Then
                            strMakerNote = .KeyExt("Alias", "")
                            Continue Do
                        End If
                    Else
                        strMakerNote = .KeyExt("Alias", "")
                        Continue Do
                    End If

                    MakerID = Nothing
                End If

                ' A Link forwards to another section unconditionally, once the table and ID checks
                ' have passed.
                If .KeyExists("Link") Then
                    strMakerNote = .Item("Link").Value
                    Continue Do
                End If

                ' For '0MIF' sections the binary layout is built from this section and then given
                ' the maker notes' binary data; other sections clear it.
                Select Case .KeyExt("IFD", "") = "0MIF"
                    Case True
                        mv_BINIFD = New MetaData.BIN
                        Dim BINSection As Section = mv_oINIDefinition.Item(strMakerNote, True)
                        mv_BINIFD.Create(BINSection, mv_oINIDefinition)
                        mv_BINIFD.SetData(MKN.BinData)
                    Case Else
                        mv_BINIFD = Nothing
                End Select

                ' 'IFD Address' names the section whose definitions form book 0; an empty or
                ' unknown name ends the walk before any book is added.
                If .KeyExists("IFD Address") Then
                    strMakerNote = .Item("IFD Address").Value

                    If strMakerNote.Length = 0 Then Exit Do
                    If Not mv_oINIDefinition.SectionExists(strMakerNote) Then Exit Do
                End If

                Dim arSections() As Section = New Section() {}

                ' 'Modell Filter' and 'Modell Tabelle' are parallel comma lists: filter i holds
                ' '|'-separated model names, and each match appends table section i as an extra
                ' definition source for book 0. A leading '+' matches any model containing the
                ' rest; other entries must equal the lower-cased model. Lists of unequal length
                ' are ignored. Example: filter '+ab|xy' with table 'S1' adds S1 for models
                ' containing 'ab' or equal to 'xy'.
                If .KeyExists("Modell Filter") Then
                    Dim arFilter() As String = CType(.Key("Modell Filter"), INI.Key).Value.ToLower.Split(","c)
                    Dim arFilterSections() As String = .KeyExt("Modell Tabelle", "").Split(","c)

                    If arFilterSections.Length = arFilter.Length Then
                        Dim strModel As String = mv_sModel.ToLower

                        For i As Integer = 0 To arFilter.GetUpperBound(0)
                            If Not String.IsNullOrEmpty(arFilter(i)) Then
                                Dim arModels() As String = arFilter(i).Split("|"c)

                                For j As Integer = 0 To arModels.GetUpperBound(0)
                                    If (arModels(j).Substring(0, 1) = "+" AndAlso strModel.Contains(arModels(j).Substring(1))) OrElse String.Compare(arModels(j), strModel, False) = 0 Then
                                        ' Grows the array by one slot for each match.
                                        ReDim Preserve arSections(arSections.Length)
                                        arSections(arSections.GetUpperBound(0)) = mv_oINIDefinition.Item(arFilterSections(i), True)
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If

                ' Book 0 comes from the resolved section plus any filtered sections, and is always
                ' added before the sub-books.
                mv_oSecMakerNotes.Add(New ExifInfoBook(mv_oINIDefinition.Item(strMakerNote, True), arSections, ExifInfoBook.DefinitionList.MakerNotes, ExifInfoBook.SortFlag.Description))

                ' 'MakerNotes 0' lists keys. For each key K, K gives the display name, and K &
                ' 'tag' and K & 'access' give the tag numbers and section names as parallel comma
                ' lists. Each pair whose section exists adds a book and a service entry together,
                ' which keeps entry k aligned with book k + 1.
                If .KeyExists("MakerNotes 0") Then
                    Dim BinFiles() As String = .Item("MakerNotes 0").Value.Split(","c)

                    For i As Integer = 0 To BinFiles.GetUpperBound(0)
                        ' Sub-books get no filtered sections.
                        arSections = Nothing

                        Dim strName As String = .KeyExt(BinFiles(i), "")
                        Dim arListTag() As String = .KeyExt(BinFiles(i) & "tag", "").Split(","c)
                        Dim arListAccess() As String = .KeyExt(BinFiles(i) & "access", "").Split(","c)

                        ' If the tag and access lists differ in length, the key is skipped.
                        If arListTag.Length = arListAccess.Length Then
                            For j As Integer = 0 To arListTag.GetUpperBound(0)
                                If mv_oINIDefinition.SectionExists(arListAccess(j)) Then
                                    Dim Service As New IFDServiceEntry

                                    Service.Name = strName
                                    ' Tag numbers must be numeric; CUShort throws otherwise.
                                    Service.Access = CType(CUShort(arListTag(j)), ExifTag)
                                    ' Count before the Add, which is the index the new book
                                    ' receives.
                                    Service.Index = mv_oSecMakerNotes.Count

                                    mv_oSecMakerNotes.Add(New ExifInfoBook(mv_oINIDefinition.Item(arListAccess(j), True), arSections, ExifInfoBook.DefinitionList.MakerNotes, ExifInfoBook.SortFlag.Description))
                                    mv_oIFDService.Add(Service)
                                End If
                            Next

                            arListTag = Nothing
                            arListAccess = Nothing
                        End If
                    Next
                End If
            End With

            ' Leaves the loop once the resolved section has been applied.
            Exit Do
        Loop

        bIFDMakerNote = Nothing
    End Sub
#End Region

#Region "Getter"
    ''' <summary>
    ''' Name of book 0, or an empty string when no maker-note book was resolved.
    ''' </summary>
    Public Function MakeGet() As String
        If mv_oSecMakerNotes IsNot Nothing AndAlso mv_oSecMakerNotes.Count > 0 AndAlso mv_oSecMakerNotes(0) IsNot Nothing Then
            Return mv_oSecMakerNotes(0).Name
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns node names. Standard books return their names in book order. Maker notes return the
    ''' names of every book in sequence, those of book i &gt; 0 prefixed with i and Scr_Union, which
    ''' is the form GetStrValue's maker-note branch splits apart. Example: book 0 {'A'} and book 1
    ''' {'B'} give {'A', '1' &amp; Scr_Union &amp; 'B'}. Other books, or a missing book, return an
    ''' empty array.
    ''' </summary>
    Public Function GetList(ByVal Book As ExifInfoBook.DefinitionList) As String()
        Select Case Book
            Case ExifInfoBook.DefinitionList.IFD, ExifInfoBook.DefinitionList.Exif, ExifInfoBook.DefinitionList.GPS
                If mv_oSecStandard(Book) IsNot Nothing Then
                    Dim PartList As List(Of ExifInfoNode) = mv_oSecStandard(Book).GetList
                    Dim arList(PartList.Count - 1) As String

                    For i As Integer = 0 To PartList.Count - 1
                        arList(i) = PartList(i).Name
                    Next

                    PartList = Nothing

                    Return arList
                End If
            Case ExifInfoBook.DefinitionList.MakerNotes
                If mv_oSecMakerNotes IsNot Nothing AndAlso mv_oSecMakerNotes.Count <> 0 AndAlso mv_oSecMakerNotes(0) IsNot Nothing Then
                    Dim dc As Integer = 0
                    Dim tmpList(mv_oSecMakerNotes.Count - 1) As List(Of ExifInfoNode)

                    For i As Integer = 0 To mv_oSecMakerNotes.Count - 1
                        tmpList(i) = mv_oSecMakerNotes(i).GetList
                        dc += tmpList(i).Count
                    Next

                    ' dc is the total node count over all books, so every name gets one slot.
                    Dim arListR(dc - 1) As String
                    Dim tmpIDX As Integer = 0
                    Dim tmpNEST As String = ""

                    For i As Integer = 0 To tmpList.GetUpperBound(0)
                        For j As Integer = 0 To tmpList(i).Count - 1
                            arListR(tmpIDX) = tmpNEST & tmpList(i)(j).Name
                            tmpIDX += 1
                        Next

                        tmpList(i) = Nothing

                        ' The prefix for the next book is set after the current one is written, so
                        ' book 0's names get none.
                        tmpNEST = CStr(i + 1) & ExifInfoNode.Scr_Union
                    Next

                    tmpList = Nothing

                    Return arListR
                End If
        End Select

        Return New String() {}
    End Function

    ''' <summary>
    ''' Returns the node objects of one book. IOP reuses the Exif book at position 1; MakerNote
    ''' selects a maker-note book by index, and a missing book gives an empty list.
    ''' </summary>
    Public Function GetFullList(ByVal Book As ExifInfoBook.DefinitionList, Optional ByVal MakerNote As Integer = 0) As List(Of ExifInfoNode)
        Select Case Book
            Case ExifInfoBook.DefinitionList.IFD, ExifInfoBook.DefinitionList.Exif, ExifInfoBook.DefinitionList.GPS
                If mv_oSecStandard.Count = 0 Then Return New List(Of ExifInfoNode)

                If mv_oSecStandard(Book) IsNot Nothing Then
                    Return mv_oSecStandard(Book).GetList
                End If

                Return New List(Of ExifInfoNode) 'leere Liste zurückgeben
            Case ExifInfoBook.DefinitionList.IOP
                If mv_oSecStandard.Count = 0 Then Return New List(Of ExifInfoNode)

                If mv_oSecStandard(1) IsNot Nothing Then
                    Return mv_oSecStandard(1).GetList
                End If

                Return New List(Of ExifInfoNode) 'leere Liste zurückgeben
            Case ExifInfoBook.DefinitionList.MakerNotes
                If mv_oSecMakerNotes IsNot Nothing AndAlso mv_oSecMakerNotes.Count <> 0 AndAlso mv_oSecMakerNotes.Count >= MakerNote + 1 Then
                    Dim MKN As ExifInfoBook = mv_oSecMakerNotes(MakerNote)

                    If MKN IsNot Nothing Then
                        Return mv_oSecMakerNotes(MakerNote).GetList
                    End If
                End If

                Return New List(Of ExifInfoNode) 'leere Liste zurückgeben
            Case Else
                Return New List(Of ExifInfoNode)
        End Select
    End Function

    ''' <summary>
    ''' Includes book 0, so once maker notes are resolved it is one more than the number of service
    ''' entries.
    ''' </summary>
    Public ReadOnly Property SecMakerNotesCount() As Integer
        Get
            Return mv_oSecMakerNotes.Count
        End Get
    End Property

    ''' <summary>
    ''' Page 0 of the Tiff bound by MakeSet.
    ''' </summary>
    Public ReadOnly Property RootIFD() As RenraRia.Picture.IFD
        Get
            Return mv_oExif.Page(0)
        End Get
    End Property

    Public ReadOnly Property Root() As Tiff
        Get
            Return mv_oExif
        End Get
    End Property

    'index 1 based, 0 orginal
    Public Function SecMakerNotesName(ByVal Index As Integer) As String
        ' Index 0 and indexes outside 1 to Count - 1 return an empty string; index k returns the
        ' name of service entry k - 1, which belongs to book k.
        Select Case Index = 0
            Case False
                If Index > 0 And Index < mv_oSecMakerNotes.Count Then
                    Return mv_oIFDService(Index - 1).Name
                End If
        End Select
        Return ""
    End Function

    'index 1 based, 0 orginal
    Public Function SecMakerNoteAddress(ByVal Index As Integer) As ExifTag
        ' Same index rule as SecMakerNotesName; returns tag 0 where there is no service entry.
        Select Case Index = 0
            Case False
                If Index > 0 And Index < mv_oSecMakerNotes.Count Then
                    Return mv_oIFDService(Index - 1).Access
                End If
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Turns space-separated decimal codes into characters via Chr. Example: '65 66' gives 'AB'.
    ''' Every part must be numeric, so a double space, which yields an empty part, makes CInt throw.
    ''' </summary>
    Private Function BinaryStringConvert(ByVal BinaryValues As String) As String
        'Annahme:Strling kann nur aus 0-9 bestehen
        Dim sResult As StringBuilder
        Dim arValue() As String = BinaryValues.Split(" "c)

        sResult = New StringBuilder(arValue.Length)

        For i As Integer = 0 To arValue.GetUpperBound(0)
            sResult.Append(Chr(CInt(arValue(i))))
        Next

        Return sResult.ToString
    End Function
#End Region

    ''' <summary>
    ''' The definition file given to the constructor.
    ''' </summary>
    Public ReadOnly Property DefFile() As File
        Get
            DefFile = mv_oINIDefinition
        End Get
    End Property
#End Region

End Class
