' Base for the per-tag editor controls. It holds one IPTC record/dataset pair, an optional
' checkbox, the values the dialog supplied, and the IPTC block and Tiff/Exif container given to
' SetIPTCReferenz. SaveToIPTC forwards to SaveToIPTCByReference, and the checkbox state decides
' what that method writes. A checked box writes the dialog values after ReplaceTagVars expands
' their $-delimited variables, merging in existing tag values if required. An indeterminate box
' writes the single text that GetExifValue builds from the Exif tag chosen with SetExifTagNr. A
' shared string table, built once at type initialization and replaceable through
' ILocalizationResource, supplies the localized messages indexed by ResourceIndex.
Imports RenraRia
Imports RenraRia.Localization

Partial Public Class BaseWorks
  Implements ILocalizationResource
  Implements IPTCControlWorks


#Region "Base Deklaration"
  ' Internes Modul

  ' DirtyWatcher Allgemein
  Protected mv_Dirty As Boolean = False
  Protected mv_DirtyFont As System.Drawing.Font = Nothing
  Protected mv_bInternWorks As Boolean = False
  ''' <summary>
  ''' Compared with the shared AutoComplete's ControlName in mv_AutoComplete_Dirty, so that only the
  ''' control being edited is flagged dirty.
  ''' </summary>
  Protected mv_ControlName As String = ""

  ''' <summary>
  ''' When true, SaveToIPTCByReference sorts the values case-insensitively before writing them.
  ''' </summary>
  Protected mv_bSorted As Boolean = False

  ''' <summary>
  ''' Grows by one element per AddIPTCTag call; Clear and ClearData reset it to an empty array.
  ''' </summary>
  Protected mv_IPTCTags() As IPTCTag = {}

  ' zuständig für die Formatierung
  Protected mv_IPTC As IPTC = Nothing
  ''' <summary>
  ''' Default Exif source used by SaveToIPTC, and by ReplaceTagVars when no Tiff argument is passed.
  ''' </summary>
  Protected mv_Exif As Picture.Tiff = Nothing

  'Für Datensichern und laden
  Protected mv_TagNr() As Byte = {}
  ''' <summary>
  ''' Its state selects what SaveToIPTCByReference writes: Checked writes the dialog values,
  ''' Indeterminate writes the Exif-derived value, and Unchecked writes nothing.
  ''' </summary>
  Protected mv_CheckBox As CheckBox = Nothing

  Protected mv_MultiTagDemiliter As String = ".ġ"

  '  CheckBox Events
  Protected mv_DirtySub As DirtyAction = Nothing
  Protected mv_KeySub As KeyAction = Nothing


  ' Properties
  Protected mv_Name As String = ""
  ''' <summary>
  ''' Values the dialog supplied, one IPTC entry each. An empty array has upper bound -1, so the
  ''' write loops over it do not run.
  ''' </summary>
  Protected mv_DialogValue() As String = {}
  ''' <summary>
  ''' When true, existing tag values are kept: they are merged in the Checked case and not deleted
  ''' in the Indeterminate case. ReadFromDialog recomputes this flag.
  ''' </summary>
  Protected mv_bAppendValue As Boolean = False

  ''' <summary>
  ''' GetExifValue returns "" until SetExifTagNr has set this.
  ''' </summary>
  Protected mv_ExifDefined As Boolean = False
  Protected mv_ExifPage As ListWorks_ExifPages = ListWorks_ExifPages.Page0
  ' ExifData
  Protected mv_ExifTag As Picture.ExifTag = Picture.ExifTag.VersionID
  ''' <summary>
  ''' Raw value of the last Exif tag read by GetExifValue; each call overwrites it.
  ''' </summary>
  Protected mv_ExifValue As Object = Nothing


  ' Replace Daten
  Protected mv_ReplaceAction As Boolean = False
  Protected mv_ReplaceDelimiter As String = """"
  Protected mv_ReplaceINISection As INI.Section
  ''' <summary>
  ''' Its Dirty event is handled by mv_AutoComplete_Dirty.
  ''' </summary>
  Protected WithEvents mv_AutoComplete As AutoComplete = Nothing
  Protected WithEvents mv_AutoCompleteExif As AutoComplete = Nothing


  ' Die Kulturen der eingebauten Texte
  Private Const CULTURE_DE As String = "de"
  Private Const CULTURE_EN As String = "en"

  ''' <summary>
  ''' Chooses the built-in table by the first two characters of Culture. "de..." yields German and
  ''' sets CultureName to "de"; anything else, including shorter or unknown names, yields English
  ''' and sets CultureName to "". Example: "de-AT" gives Left "de", so the German table. Both arrays
  ''' are ordered by ResourceIndex, so a new text must go at the same position in both arrays and in
  ''' the enum.
  ''' </summary>
  Public Shared Function GetLocalResources(ByVal Culture As String, ByRef CultureName As String) As String()
    Select Case Microsoft.VisualBasic.Strings.Left(Culture, 2)
      Case CULTURE_DE
        CultureName = CULTURE_DE
        Return {
          "ÜR Error #1",                                        ' Error
          "BENUTZERKOMMENTAR-Pflichtfeld im Exif-Header nach JIS-Standard.", ' UserCommentJISNotSupported
          "Sortieren in IPTC-Tag ""%TAG%"" (Enthält mehrer Schlagwörter)!", ' Sorting
          " AutoText Liste bearbeiten", ' EditAutoTextList
          "AutoText Liste", ' TitleAutoTextList
          "Das Laden ist fehlgeschlagen!", ' ErrorLoadKeywordsFavorite
          "Favoriten Verzeichnis",  ' TitleFavoriteSave
          "Schlagwörterliste besteht aus einzelnen Wörtern, die mit einem Semikolon getrennt werden!", ' MessageFavoriteNoSemicolon
         "Schlagwörterliste besteht aus einzelnen Wörtern, die nicht mehrfach vorhanden sein dürfen!", ' MessageFavoriteKeywordExists
          "Überschreiben", ' Override
          "de-DE", ' Language
          "Nicht ermittelt", ' Undetermined
          "Unbekannt", ' UnknownArea
          "Allgemein" ' Generally
        }
    End Select
    CultureName = ""
    Return {
      "ÜR; Error #1", ' Error
      "The INDIVIDUAL COMMENT-field is required in exif-header according to JIS-standard.", ' UserCommentJISNotSupported
      "Sorting of the Keywords in IPTC-Tag ""%TAG%""!", ' Sorting
      " Autotext list edit", ' EditAutoTextList
      "Autotext list", ' TitleAutoTextList
      "The loading has failed!", ' ErrorLoadKeywordsFavorite
      "Directory Favorites",  ' TitleFavoriteSave
      "Keywordlist consists of individual words which are separated with a semicolon!", ' MessageFavoriteNoSemicolon
      "Keywordlist consists of individual words which must not exist repeatedly!", ' MessageFavoriteKeywordExists
      "Overwrite", ' Override
      "", ' Language
      "Undetermined", ' Undetermined
      "Unknown area", ' UnknownArea
      "Common" ' Generally
    }
  End Function

  ''' <summary>
  ''' Positions in the resource arrays. The member names are also the keys used in INI localization
  ''' sections and by SetCultureData through Enum.TryParse, so renaming a member changes which
  ''' stored text it matches.
  ''' </summary>
  Public Enum ResourceIndex As Integer
    [Error]
    UserCommentJISNotSupported
    Sorting
    EditAutoTextList
    TitleAutoTextList
    ErrorLoadKeywordsFavorite
    TitleFavoriteSave
    MessageFavoriteNoSemicolon
    MessageFavoriteKeywordExists
    Override
    Language
    Undetermined
    UnknownArea
    Generally
  End Enum


#Region "Localization"
  Private Shared WithEvents _LocalizationBase As LanguageResourceBase
  ''' <summary>
  ''' Must stay declared before _Resources: shared fields initialize in textual order, and
  ''' Load_Resources, run by the initializer of _Resources, reads this name.
  ''' </summary>
  Private Shared ReadOnly _ResourceClassName As String = "BaseWorks"
  Private Shared _CurrentCultureName As String
  ''' <summary>
  ''' Built once by Load_Resources when the class is first used; SetCultureData and
  ''' SetCurrentCultureName later replace the whole array.
  ''' </summary>
  Protected Shared _Resources As String() = Load_Resources()

  ''' <summary>
  ''' Looks for an INI section for the application culture through the shared LanguageResource. If
  ''' one exists, its entries are read by resource name, with the built-in table for that culture
  ''' passed as defaults, and _CurrentCultureName becomes the full culture name. Without a
  ''' localization base or a section, the built-in table is returned and _CurrentCultureName becomes
  ''' "de" or "".
  ''' </summary>
  Private Shared Function Load_Resources() As String()
    _LocalizationBase = LocalizationBase.LanguageResource
    Dim Local As INI.Section
    Dim Culture As String = My.Application.Culture.Name
    If _LocalizationBase IsNot Nothing Then
      Local = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
      If Local IsNot Nothing Then
        _CurrentCultureName = Culture
        Return LanguageResourceBase.LoadLocalizationFromSection(Local, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
      End If
    End If
    Return GetLocalResources(Culture, _CurrentCultureName)
  End Function


  ''' <summary>
  ''' Names in enum order, so position n names the text at index n.
  ''' </summary>
  Public Shared Function ResourceNames() As String()
    Return [Enum].GetNames(GetType(ResourceIndex))
  End Function

  Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
    Return _ResourceClassName
  End Function

  ''' <summary>
  ''' The two cultures for which built-in texts exist.
  ''' </summary>
  Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
    Return {CULTURE_DE, CULTURE_EN}
  End Function

  Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
    ' If() tests only for Nothing. After an English fallback _CurrentCultureName is "" and is
    ' returned as it is; only before any load is "de" or "en" guessed from the application
    ' culture.
    Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith(CULTURE_DE), CULTURE_DE, CULTURE_EN))
  End Function

  Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
    ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
    If _Resources Is Nothing Then
      Values = GetLocalResources(GetCurrentCultureName(), Nothing)
    Else
      ' A copy is handed out, so the caller can edit the values without changing the live table.
      Values = CType(_Resources.Clone, String())
    End If
    Return True
  End Function

  ''' <summary>
  ''' Starts from the built-in table for CultureName and overwrites each entry whose name parses to
  ''' a ResourceIndex member; unknown names are skipped and missing ones keep their defaults.
  ''' Example: names {"Sorting","Foo"} with values {"S","F"} change only index 2. Values needs at
  ''' least as many elements as ResourceNames. Enum.TryParse also accepts numeric strings such as
  ''' "3".
  ''' </summary>
  Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceNames As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
    Dim Names As String() = [Enum].GetNames(GetType(ResourceIndex))
    Dim DefaultResources As String() = GetLocalResources(CultureName, Nothing)
    Dim Index As ResourceIndex
    Dim x As Integer
    For x = 0 To ResourceNames.GetUpperBound(0)
      If [Enum].TryParse(ResourceNames(x), Index) Then
        DefaultResources(Index) = Values(x)
      End If
    Next
    _CurrentCultureName = CultureName
    _Resources = DefaultResources
    Return True
  End Function

  ''' <summary>
  ''' Prefers an INI section for CultureName, with the English table (GetLocalResources with "") as
  ''' defaults, and stores the culture name only when that load returns an array. Otherwise it falls
  ''' back to the built-in table, which also sets _CurrentCultureName to "de" or "".
  ''' </summary>
  Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
    Dim Local As INI.Section
    If _LocalizationBase IsNot Nothing Then
      Local = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
      If Local IsNot Nothing Then
        _Resources = LanguageResourceBase.LoadLocalizationFromSection(Local, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
        If _Resources IsNot Nothing Then
          _CurrentCultureName = CultureName
          Exit Sub
        End If
      End If
    End If
    _Resources = GetLocalResources(CultureName, _CurrentCultureName)
  End Sub
#End Region


#End Region

  Public Sub New()

  End Sub

#Region "CheckBox"
  Public Property CheckBox() As CheckBox
    Get
      Return mv_CheckBox
    End Get
    Set(ByVal Value As CheckBox)
      mv_CheckBox = Value
    End Set
  End Property

  ''' <summary>
  ''' Only one dirty callback is kept; a later call replaces the earlier one.
  ''' </summary>
  Public Overridable Sub AddDirtyEventSub(ByVal DirtySub As DirtyAction) Implements IPTCControlWorks.AddDirtyEventSub
    mv_DirtySub = DirtySub
  End Sub

  Public Overridable Sub AddKeysEventSub(ByVal KeySub As KeyAction) Implements IPTCControlWorks.AddKeysEventSub
    mv_KeySub = KeySub
  End Sub


#End Region

#Region "Replace Class"
  ''' <summary>
  ''' A non-null INI section turns variable replacement and autocomplete on. Nothing turns them off
  ''' and restores the default delimiter, a single double-quote character.
  ''' </summary>
  Public Overridable Sub SetReplaceReferenz(ByVal AutoComplete As AutoComplete, ByVal INISection As INI.Section, ByVal Delimiter As String) Implements IPTCControlWorks.SetReplaceReferenz
    If INISection IsNot Nothing Then
      mv_ReplaceAction = True
      mv_ReplaceDelimiter = Delimiter
      mv_ReplaceINISection = INISection
      mv_AutoComplete = AutoComplete
    Else
      mv_ReplaceAction = False
      mv_ReplaceDelimiter = """"
      mv_ReplaceINISection = Nothing
      mv_AutoComplete = Nothing
    End If
  End Sub

  Public Overridable Sub SetExifVarReferenz(ByVal AutoComplete As AutoComplete) Implements IPTCControlWorks.SetExifVarReferenz
    mv_AutoCompleteExif = AutoComplete
  End Sub

#End Region

#Region "IPTC-Kontrollklassenfunktionen"

  ''' <summary>
  ''' Not part of IPTCControlWorks; these are the references that SaveToIPTC and ReplaceTagVars fall
  ''' back to.
  ''' </summary>
  Public Overridable Sub SetIPTCReferenz(ByVal IPTC As IPTC, ByVal Tiff As Picture.Tiff)
    mv_IPTC = IPTC
    mv_Exif = Tiff
  End Sub

  Public Overridable Sub SetIPTCTagNr(ByVal Record As IPTCRecord, ByVal TagNr As Byte) Implements IPTCControlWorks.SetIPTCTagNr
    ' Stores two bytes, the record number and then the dataset number; the rest of the class reads
    ' indexes 0 and 1.
    mv_TagNr = {CByte(Record), TagNr}
  End Sub

  Public Overridable Sub SetExifTagNr(ByVal ExifPage As ListWorks_ExifPages, ByVal ExifTag As Picture.ExifTag) Implements IPTCControlWorks.SetExifTagNr
    mv_ExifDefined = True
    mv_ExifPage = ExifPage
    mv_ExifTag = ExifTag
  End Sub

  ' Funktionen für die interne Zugriffe
  Public Sub SetIPTCTagNr(ByVal TagNr As String) Implements IPTCControlWorks.SetIPTCTagNr
    ' Parsing of the string form is left to IPTCTag.TagNr.
    mv_TagNr = IPTCTag.TagNr(TagNr)
  End Sub

  Public Overridable Sub AddIPTCTag(ByVal Tag As IPTCTag) Implements IPTCControlWorks.AddIPTCTag
    ' Each call copies the array into one that is one element larger. Example: with 2 tags,
    ' LastTagNo is 2, ReDim Preserve to upper bound 2 gives 3 slots, and the new tag goes to index
    ' 2.
    Dim LastTagNo As Integer = mv_IPTCTags.Length
    ReDim Preserve mv_IPTCTags(LastTagNo)
    mv_IPTCTags(LastTagNo) = Tag
  End Sub

  Public Overridable Sub Clear() Implements IPTCControlWorks.Clear
    ' Drops only the IPTC reference and the tag list; mv_Exif and the dialog values stay.
    mv_IPTC = Nothing
    ReDim mv_IPTCTags(-1)
  End Sub

  Public Overridable Sub ClearData() Implements IPTCControlWorks.ClearData  'von Folgeklassen geerbt
    mv_IPTC = Nothing
    ReDim mv_IPTCTags(-1)
  End Sub

  Public Overridable Sub ClearSelection() Implements IPTCControlWorks.ClearSelection

  End Sub

#End Region

#Region "Daten"

  Public Overridable Property Dirty() As Boolean Implements IPTCControlWorks.Dirty
    Get
      Return mv_Dirty
    End Get
    Set(ByVal Value As Boolean)
      ' Notifies the callback only when set to true, passing Me. Setting false clears the flag
      ' without notification.
      mv_Dirty = Value
      If mv_Dirty Then
        If mv_DirtySub IsNot Nothing Then
          mv_DirtySub.Invoke(True, Me)
        End If
      End If
    End Set
  End Property

  Public Overridable Property Appendable() As Boolean Implements IPTCControlWorks.Appendable
    Get
      Return mv_bAppendValue
    End Get
    Set(ByVal Value As Boolean)
      mv_bAppendValue = Value
    End Set
  End Property

  Public Overridable Sub Load(ByVal Section As INI.Section) Implements IPTCControlWorks.Load

  End Sub

  Public Overridable Sub LoadFromIPTC(Optional ByVal Clear As Boolean = True) Implements IPTCControlWorks.LoadFromIPTC

  End Sub

  Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer
    Dim Comparer As New CaseInsensitiveComparer
    Return Comparer.Compare(x, y)
  End Function

  Protected Overridable Sub PostProcessing(ByVal IPTCData As IPTC, ByVal Values() As String)

  End Sub

  Public Overridable Sub SaveToIPTCByReference(ByVal IPTCData As IPTC, ByVal Exif As Picture.Tiff)
    Dim Values() As String
    Dim LastIndex As Integer
    Dim x As Integer
    Dim Tags() As IPTCTag
    Dim ValueIndex As Integer
    Dim TagIndex As Integer
    Dim ExifValue As String

    ' CheckBox.Checked is true for both the Checked and the Indeterminate state, so both branches
    ' below can run and only Unchecked is excluded. mv_TagNr must have been set before.
    If mv_TagNr.Length > 0 AndAlso mv_CheckBox IsNot Nothing AndAlso mv_CheckBox.Checked Then
      Select Case mv_CheckBox.CheckState
        Case System.Windows.Forms.CheckState.Checked
          ' Also requires the stored mv_IPTC, although values are written to IPTCData.
          If IPTCData IsNot Nothing AndAlso mv_IPTC IsNot Nothing Then
            LastIndex = mv_DialogValue.GetUpperBound(0)
            ReDim Values(LastIndex)
            For x = 0 To LastIndex
              ' Each dialog value has its $-variables expanded against the given Exif and IPTC
              ' data before it is written.
              Values(x) = ReplaceTagVars(mv_DialogValue(x), Exif, IPTCData)
            Next
            If mv_bAppendValue Then
              ' Existing values of the same tag are appended unless a value already present
              ' matches case-insensitively; empty ones are dropped. Example: dialog {"A","b"} and
              ' existing {"B","c"} give {"A","b","c"}.
              Tags = IPTCData.Tag(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
              If Tags.Length > 0 Then
                ValueIndex = Values.GetUpperBound(0)
                ' Reserves room for every existing value; unfilled slots are Nothing and are cut
                ' off by the ReDim below. StrComp treats Nothing as empty, and TagValue is
                ' non-empty here, so those slots never match.
                ReDim Preserve Values(LastIndex + Tags.Length)
                For TagIndex = 0 To Tags.GetUpperBound(0)
                  Dim TagValue As String
                  If TypeOf Tags(TagIndex).Value Is Binary Then
                    TagValue = DirectCast(Tags(TagIndex).Value, Binary).getASCIIZ(0, 0)
                  Else
                    TagValue = CStr(Tags(TagIndex).Value)
                  End If
                  If TagValue.Length > 0 Then
                    If Not Array.Exists(Values, Function(Item As String) StrComp(Item, TagValue, CompareMethod.Text) = 0) Then
                      ValueIndex += 1
                      Values(ValueIndex) = TagValue
                    End If
                  End If
                Next
                ReDim Preserve Values(ValueIndex)
                LastIndex = Values.GetUpperBound(0)
                Tags = Nothing
              End If
            End If
            ' The old entries are removed first, so the merged list replaces them instead of being
            ' added twice.
            IPTCData.TagDelete(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
            If mv_bSorted Then
              Try
                ' CaseInsensitiveComparer compares with the current culture. An
                ' ArgumentNullException from the sort is swallowed, and the values are then
                ' written in their current order.
                Array.Sort(Of String)(Values, AddressOf Compare)
              Catch ex As ArgumentNullException
              End Try
            End If
            ' Writes one IPTCTag per value with the target's code set and code page. Duplicates
            ' within the dialog values themselves are not removed.
            For x = 0 To LastIndex
              IPTCData.TagAdd(New IPTCTag(mv_TagNr, Values(x), IPTCData.CodeSet, IPTCData.CodePageNumber))
            Next
            ' Hook for derived classes, called after all values have been written.
            PostProcessing(IPTCData, Values)
            Values = Nothing
          End If
        Case System.Windows.Forms.CheckState.Indeterminate
          If IPTCData IsNot Nothing Then
            ' In append mode the Exif value is added beside the existing entries instead of
            ' replacing them.
            If Not mv_bAppendValue Then
              IPTCData.TagDelete(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
            End If
            ExifValue = GetExifValue(Exif)
            ' An empty Exif value writes nothing; outside append mode the tag is then left
            ' deleted.
            If ExifValue.Length > 0 Then
              IPTCData.TagAdd(New IPTCTag(mv_TagNr, ExifValue, IPTCData.CodeSet, IPTCData.CodePageNumber))
            End If
          End If
      End Select
    End If
  End Sub

  ' Schreibt den Wert des Steuerelements in die bei SetIPTCReferenz übergebenen IPTC- und Exif-Daten.
  Public Overridable Sub SaveToIPTC() Implements IPTCControlWorks.SaveToIPTC
    SaveToIPTCByReference(mv_IPTC, mv_Exif)
  End Sub

  ''' <summary>
  ''' With OnlyChecked, an absent or unchecked box gives an empty array. Otherwise ReadFromDialog
  ''' runs first, which also recomputes Appendable.
  ''' </summary>
  Public Overridable Function GetValues(Optional ByVal OnlyChecked As Boolean = False) As String() Implements IPTCControlWorks.GetValues
    If OnlyChecked Then
      If mv_CheckBox Is Nothing OrElse Not mv_CheckBox.Checked Then
        Return New String() {}
      End If
    End If
    ReadFromDialog()
    Return mv_DialogValue
  End Function

  Public Overridable Sub SetValues(ByVal Values() As String, Optional ByVal Append As Boolean = False) Implements IPTCControlWorks.SetValues

  End Sub

  ''' <summary>
  ''' When there is more than one entry, removes every entry that contains the marker text passed to
  ''' Filter, and sets the append flag if any entry was removed. Example: three entries, one holding
  ''' the marker, leave two and set Appendable to true. With zero or one entries the flag stays
  ''' false.
  ''' </summary>
  Public Overridable Sub ReadFromDialog() Implements IPTCControlWorks.ReadFromDialog
    mv_bAppendValue = False
    Dim Count As Integer = mv_DialogValue.Length
    If Count > 1 Then
      mv_DialogValue = Filter(mv_DialogValue, "&ĨȤ", False, CompareMethod.Binary)
      If Count <> mv_DialogValue.Length Then
        mv_bAppendValue = True
      End If
    End If
  End Sub

  Public Overridable Property CheckState() As CheckState Implements IPTCControlWorks.CheckState
    Get
      If mv_CheckBox IsNot Nothing Then
        Return mv_CheckBox.CheckState
      End If
      ' Without a checkbox the state reads as Unchecked, and setting a state is ignored.
      Return System.Windows.Forms.CheckState.Unchecked
    End Get
    Set(ByVal Value As CheckState)
      If mv_CheckBox IsNot Nothing Then
        mv_CheckBox.CheckState = Value
      End If
    End Set
  End Property

  Public Overridable ReadOnly Property Name() As String
    Get
      Return mv_Name
    End Get
  End Property

  Public Overridable Sub Save(ByVal Section As INI.Section) Implements IPTCControlWorks.Save

  End Sub

  Public Overridable Sub BeginUpdate() Implements IPTCControlWorks.BeginUpdate

  End Sub

  Public Overridable Sub EndUpdate() Implements IPTCControlWorks.EndUpdate

  End Sub

#End Region

#Region "Variablen"

  ''' <summary>
  ''' Splits Value at "$": odd indexes are variable names, compared in lower case, and even indexes
  ''' are literal text. Each recognized name is replaced by data from the Exif container or the
  ''' current IPTC tag. Missing arguments fall back to mv_Exif and mv_IPTC. Example: "a$x$b" gives
  ''' {"a","x","b"}, and index 1 is looked up.
  ''' </summary>
  Protected Function ReplaceTagVars(ByVal Value As String, Optional ByVal Exif As Picture.Tiff = Nothing, Optional ByVal IPTCData As IPTC = Nothing) As String
    Dim Parts() As String
    Dim ExifExists As Boolean = False
    If Not mv_ReplaceAction Then
      Return Value
    End If
    If Exif Is Nothing Then
      Exif = mv_Exif
    End If
    If Exif IsNot Nothing Then
      ExifExists = True
    End If
    If IPTCData Is Nothing Then
      IPTCData = mv_IPTC
    End If
    Parts = Split(Value, "$")
    ' Without any "$" there is nothing to replace.
    If Parts.Length < 2 Then
      Return Value
    End If

    Dim ExifIFD As Picture.IFD = Nothing
    Dim Tag As Picture.IFDTag
    Dim x As Integer
    Dim Tags() As IPTCTag
    Dim LensValues() As RenraRia.Types.Bruch_UINT
    Dim LensTag As Picture.IFDTag
    Dim LensText As String
    Dim FocalLengthValue As Double
    Dim CameraName As String
    Dim CropFactor As String

    ' The Exif sub-IFD, reached through the pointer tag on page 0, holds the capture date, lens,
    ' owner and serial tags. Branches that need it leave Parts(x) untouched when it is absent, so
    ' the bare variable name stays in the result without its dollar signs.
    If ExifExists Then
      Dim Page As Picture.IFD = Exif.Page(0)
      If Page.TagExists(Picture.ExifTag.ExifIFDPointer) Then
        ExifIFD = CType(Page.Tag(Picture.ExifTag.ExifIFDPointer).Value, Picture.IFD)
      End If
      Page = Nothing
    End If

    ' Step 2 visits only the names between delimiters. Example: "$a$-$b$" gives
    ' {"","a","-","b",""}, and indexes 1 and 3 are visited.
    For x = 1 To Parts.GetUpperBound(0) Step 2
      Select Case Parts(x).ToLower()
        Case "+"
          ' Inserts the first existing value of this control's own tag, so new text can build on
          ' the old one. Binary values are read as zero-terminated ASCII.
          Tags = IPTCData.Tag(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
          If Tags.Length > 0 Then
            If TypeOf Tags(0).Value Is Binary Then
              Parts(x) = DirectCast(Tags(0).Value, Binary).getASCIIZ(0, 0)
            Else
              Parts(x) = CStr(Tags(0).Value)
            End If
          Else
            Parts(x) = ""
          End If

        Case ""
          If ExifExists Then
            Tag = Exif.Page(0).Tag(Picture.ExifTag.Software)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value))
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists Then
            Tag = Exif.Page(0).Tag(Picture.ExifTag.Artist)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value))
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = FormatDateTime(ExifDate(CStr(Tag.Value)), DateFormat.GeneralDate)
            Else
              Parts(x) = ""
            End If
          End If

        Case "`Ţɶͤ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = FormatDateTime(ExifDate(CStr(Tag.Value)), DateFormat.ShortDate)
            Else
              Parts(x) = ""
            End If
          End If

        Case "pŪɯͤ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = FormatDateTime(ExifDate(CStr(Tag.Value)), DateFormat.ShortTime)
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists Then
            Tag = Exif.Page(0).Tag(Picture.ExifTag.Copyright)
            If Tag IsNot Nothing Then
              Parts(x) = Split(CStr(Tag.Value), ChrW(1))(0)
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists Then
            Tag = Exif.Page(0).Tag(Picture.ExifTag.Copyright)
            If Tag IsNot Nothing Then
              If InStr(CStr(Tag.Value), ChrW(1)) > 0 Then
                ' Uses the part after ChrW(1), and only when that separator is present; otherwise
                ' the result is empty.
                Parts(x) = Split(CStr(Tag.Value), ChrW(1))(1)
              Else
                Parts(x) = ""
              End If
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists Then
            Tag = Exif.Page(0).Tag(Picture.ExifTag.ImageDescription)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value))
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.CameraOwnerName)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.BodySerialNumber)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            With ExifIFD
              Try
                ' Reads the four rationals as a focal-length range followed by an F-number pair.
                ' Each pair collapses to one number when both are equal and is otherwise joined
                ' with a comma, each number rounded to one decimal, with a fixed text between the
                ' two parts. Example: {24,70,2.8,4} gives "24,70" plus that text plus "2.8,4". Any
                ' exception yields "".
                LensTag = .Tag(Picture.ExifTag.LensSpecification)
                If LensTag IsNot Nothing Then
                  LensValues = TryCast(LensTag.Value, RenraRia.Types.Bruch_UINT())
                  If LensValues IsNot Nothing AndAlso LensValues.Length = 4 Then
                    LensText = Nothing
                    If LensValues(0).ToDouble() = LensValues(1).ToDouble() Then
                      LensText = Math.Round(LensValues(0).ToDouble(), 1).ToString() & "&Ũɩ̣ѤԮ"
                    Else
                      LensText = Math.Round(LensValues(0).ToDouble(), 1).ToString() & "," & Math.Round(LensValues(1).ToDouble(), 1).ToString() & "&Ũɩ̣ѤԮ"
                    End If
                    If LensValues(2).ToDouble() = LensValues(3).ToDouble() Then
                      LensText = LensText & Math.Round(LensValues(2).ToDouble(), 1).ToString()
                    Else
                      LensText = LensText & Math.Round(LensValues(2).ToDouble(), 1).ToString() & "," & Math.Round(LensValues(3).ToDouble(), 1).ToString()
                    End If
                    Parts(x) = LensText
                  Else
                    Parts(x) = ""
                  End If
                Else
                  Parts(x) = ""
                End If
              Catch ex As NullReferenceException
                Parts(x) = ""
              Catch ex As Exception
                Parts(x) = ""
              End Try
            End With
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.LensMake)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.LensModel)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.LensSerialNumber)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Parts(x) = ""
            End If
          End If

        Case ""
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            ' Uses the recorded 35 mm equivalent if present. Otherwise it multiplies FocalLength
            ' by a crop factor looked up under "Make/Model" in LensData. Example: 35 with factor
            ' "1.5" gives 52.5, which Math.Round (banker's rounding) turns into "52". Val always
            ' reads a period as the decimal separator.
            Tag = ExifIFD.Tag(Picture.ExifTag.FocalLengthIn35mmFilm)
            If Tag IsNot Nothing Then
              Parts(x) = TextExtension.ASCIIZ(CStr(Tag.Value)).Trim()
            Else
              Tag = ExifIFD.Tag(Picture.ExifTag.FocalLength)
              If Tag IsNot Nothing Then
                FocalLengthValue = DirectCast(Tag.Value, RenraRia.Types.Bruch).ToDouble()
                CameraName = ""
                With Exif.Page(0)
                  Tag = .Tag(Picture.ExifTag.Make)
                  If Tag IsNot Nothing Then
                    ' Form-feed and vertical-tab characters become "!", and the text is cut at the
                    ' first NUL. A Model without a Make yields "/Model".
                    CameraName = CStr(Tag.Value).Replace(ChrW(12), "!").Replace(ChrW(11), "!").Split(ChrW(0))(0)
                  End If
                  Tag = .Tag(Picture.ExifTag.Model)
                  If Tag IsNot Nothing Then
                    CameraName = CameraName & "/" & CStr(Tag.Value).Replace(ChrW(12), "!").Replace(ChrW(11), "!").Split(ChrW(0))(0)
                  End If
                End With
                If String.IsNullOrEmpty(CameraName) Then
                  Parts(x) = ""
                Else
                  With RenraRia.Camera.LensDataSettings.LensData()
                    ' Without a crop-factor entry for this camera the result is empty.
                    CropFactor = .KeyExt(CameraName.Trim(), "")
                    If String.IsNullOrEmpty(CropFactor) Then
                      Parts(x) = ""
                    Else
                      Parts(x) = Math.Round(Val(CropFactor) * FocalLengthValue, 0).ToString()
                    End If
                  End With
                End If
              Else
                Parts(x) = ""
              End If
            End If
          End If

        Case "{Ť"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              ' Exif stores dates as "YYYY:MM:DD hh:mm:ss". Left 4 is the year, and the branches
              ' below take Mid(3,2) for the last two year digits, Mid(6,2) for the month and
              ' Mid(9,2) for the day.
              Parts(x) = Left(CStr(Tag.Value), 4)
            Else
              Parts(x) = ""
            End If
          End If

        Case "zŧȳ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = Mid(CStr(Tag.Value), 3, 2)
            Else
              Parts(x) = ""
            End If
          End If

        Case "oŮ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = Mid(CStr(Tag.Value), 6, 2)
            Else
              Parts(x) = ""
            End If
          End If

        Case "fŠ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Parts(x) = Mid(CStr(Tag.Value), 9, 2)
            Else
              Parts(x) = ""
            End If
          End If

        Case "můɮ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Try
                Parts(x) = Format(ExifDate(CStr(Tag.Value)), "IŎɏ͌")
              Catch ex As Exception
                Parts(x) = ""
              End Try
            Else
              Parts(x) = ""
            End If
          End If

        Case "mŦɠ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Try
                Parts(x) = Format(ExifDate(CStr(Tag.Value)), "`ŧɦͥ")
              Catch ex As Exception
                Parts(x) = ""
              End Try
            Else
              Parts(x) = ""
            End If
          End If

        Case "uŤ"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Try
                ' Week number with Sunday as the first day and week 1 containing January 1. A date
                ' ExifDate cannot parse becomes Date.MinValue, so the result is "1" rather than an
                ' error; the year and quarter branches below behave the same way.
                Parts(x) = DatePart(DateInterval.WeekOfYear, ExifDate(CStr(Tag.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
              Catch ex As Exception
                Parts(x) = ""
              End Try
            Else
              Parts(x) = ""
            End If
          End If

        Case "x"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Try
                Parts(x) = DatePart(DateInterval.Year, ExifDate(CStr(Tag.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
              Catch ex As Exception
                Parts(x) = ""
              End Try
            Else
              Parts(x) = ""
            End If
          End If

        Case "p"
          If ExifExists AndAlso ExifIFD IsNot Nothing Then
            Tag = ExifIFD.Tag(Picture.ExifTag.DateTimeOriginal)
            If Tag IsNot Nothing Then
              Try
                Parts(x) = DatePart(DateInterval.Quarter, ExifDate(CStr(Tag.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString()
              Catch ex As Exception
                Parts(x) = ""
              End Try
            Else
              Parts(x) = ""
            End If
          End If

        ' Unrecognized names get their dollar signs back. The last part gets only a leading one,
        ' because no closing "$" followed it. Example: "Cost $5" gives {"Cost ","5"}, which is
        ' rebuilt as "Cost $5".
        Case Else
          If x = Parts.GetUpperBound(0) Then
            Parts(x) = "$" & Parts(x)
          Else
            Parts(x) = "$" & Parts(x) & "$"
          End If
      End Select
    Next
    Tag = Nothing
    ExifIFD = Nothing
    Return String.Join("", Parts)
  End Function

  ''' <summary>
  ''' Reads the tag set with SetExifTagNr from the chosen page and turns it into text suited to the
  ''' target IPTC tag. Returns "" when Exif, the page or the tag is missing.
  ''' </summary>
  Protected Function GetExifValue(ByVal Exif As Picture.Tiff) As String
    If Exif Is Nothing OrElse Not mv_ExifDefined Then
      Return ""
    End If

    Dim Value As String
    Dim Page As Picture.IFD
    Dim DateValue As Date
    Dim Offset As String
    Dim Length As Integer
    Dim Code As String
    Dim ExifIFD As Picture.IFD

    Select Case mv_ExifPage
      ' Numbered pages are matched first by Is >= 0, so the named pages below are reached only
      ' through negative enum values. Example: page 2 of a file with 2 pages gives "".
      Case Is >= 0
        If mv_ExifPage < Exif.Pages() Then
          Page = Exif.Page(CUInt(mv_ExifPage))
        Else
          Return ""
        End If
      Case ListWorks_ExifPages.Exif
        If Exif.ExifExists() Then
          Page = CType(Exif.Page(0).Tag(Picture.ExifTag.ExifIFDPointer).Value, Picture.IFD)
        Else
          Return ""
        End If
      Case ListWorks_ExifPages.GPS
        If Exif.GPSExists() Then
          Page = CType(Exif.Page(0).Tag(Picture.ExifTag.GPSInfoIFDPointer).Value, Picture.IFD)
        Else
          Return ""
        End If
      Case ListWorks_ExifPages.IOP
        Page = CType(Exif.Page(0).Tag(Picture.ExifTag.InteroperabilityIFDPointer).Value, Picture.IFD)
      Case Else
        Return ""
    End Select

    If Not Page.TagExists(mv_ExifTag) Then
      Page = Nothing
      Return ""
    End If

    mv_ExifValue = Page.Tag(mv_ExifTag).Value
    Select Case mv_ExifTag
      Case Picture.ExifTag.DateTimeOriginal, Picture.ExifTag.DateTime, Picture.ExifTag.DateTimeDigitized
        ' Date tags are shaped by the value type of the target IPTC tag: a UTC date-time with
        ' optional offset, a short date, or a general date. Numeric targets get "".
        Select Case IPTCTag.ValueType(CType(mv_TagNr(0), IPTCRecord), mv_TagNr(1))
          Case IPTCValueType.UTCDateTime
            DateValue = ExifDate(CStr(Page.Tag(mv_ExifTag).Value))
            Offset = ""
            Try
              Select Case mv_ExifTag
                Case Picture.ExifTag.DateTime
                  Try
                    ' DateTime sits on the main page while its offset tag is in the Exif sub-IFD,
                    ' so the offset is looked up there; any failure leaves the offset empty.
                    ExifIFD = Page.Root.GetIFDByDef(Picture.IFDPos.ExifIFD)
                    If ExifIFD.TagExists(Picture.ExifTag.OffsetTime) Then
                      Offset = ExifIFD.Tag(Picture.ExifTag.OffsetTime).Value.ToString()
                    End If
                    ExifIFD = Nothing
                  Catch ex As Exception
                  End Try
                Case Picture.ExifTag.DateTimeOriginal
                  If Page.TagExists(Picture.ExifTag.OffsetTimeOriginal) Then
                    Offset = Page.Tag(Picture.ExifTag.OffsetTimeOriginal).Value.ToString()
                  End If
                Case Picture.ExifTag.DateTimeDigitized
                  If Page.TagExists(Picture.ExifTag.OffsetTimeDigitized) Then
                    Offset = Page.Tag(Picture.ExifTag.OffsetTimeDigitized).Value.ToString()
                  End If
              End Select
              ' An empty offset, or one containing "!", is ignored, and the time is written
              ' without an offset.
              If Offset.Length = 0 OrElse Offset.Contains("!") Then
                Value = New RenraRia.Types.UTCDateTime(DateValue).ToString()
              Else
                Value = New RenraRia.Types.UTCDateTime(DateValue, Offset).ToString()
              End If
            Catch ex As Exception
              Value = New RenraRia.Types.UTCDateTime(DateValue).ToString()
            End Try
            Return Value
          Case IPTCValueType.Date
            Return FormatDateTime(ExifDate(CStr(Page.Tag(mv_ExifTag).Value)), DateFormat.ShortDate)
          Case IPTCValueType.String
            Return FormatDateTime(ExifDate(CStr(Page.Tag(mv_ExifTag).Value)), DateFormat.GeneralDate)
          Case IPTCValueType.Integer, IPTCValueType.UShort, IPTCValueType.Byte
        End Select
        Return ""

      Case Picture.ExifTag.UserComment
        ' The first 8 bytes are a character-code prefix, NUL-padded and upper-cased here, and the
        ' content starts at byte 8; exactly 8 bytes therefore give "". One code is decoded with
        ' the system default encoding and has ChrW(1) removed, another is decoded as UTF-16, and a
        ' third returns the localized UserCommentJISNotSupported text.
        Length = DirectCast(mv_ExifValue, Byte()).Length
        If Length >= 8 Then
          Code = System.Text.Encoding.Default.GetString(DirectCast(mv_ExifValue, Byte()), 0, 8).TrimEnd(ChrW(0)).ToUpper()
          If Length > 8 Then
            Select Case Code
              Case "Dŗɀ͋ш"
                Return System.Text.Encoding.Default.GetString(DirectCast(mv_ExifValue, Byte()), 8, Length - 8).Replace(ChrW(1), "")
              Case ""
                Return System.Text.Encoding.Unicode.GetString(DirectCast(mv_ExifValue, Byte()), 8, Length - 8)
              Case "Iŋɒ"
                Return _Resources(ResourceIndex.UserCommentJISNotSupported)
            End Select
          End If
        End If
        Return ""

      Case Picture.ExifTag.Copyright
        If String.IsNullOrEmpty(mv_ExifValue.ToString()) Then
          Return ""
        End If
        Return TextExtension.ASCIIZ(CStr(mv_ExifValue))

      Case Else
        ' Any other tag is returned as the ToString of its raw value.
        Return mv_ExifValue.ToString()
    End Select
  End Function

  ''' <summary>
  ''' Reads fixed positions of "YYYY:MM:DD hh:mm:ss": the year at 0, month at 5, day at 8, hours at
  ''' 11, minutes at 14 and seconds at 17. Input shorter than 10 characters, input of 10 to 18
  ''' characters, non-numeric parts or an invalid date yield Date.MinValue instead of an exception.
  ''' </summary>
  Protected Function ExifDate(ByVal Value As String) As Date
    If Value.Length < 10 Then
      Return Date.MinValue
    End If
    Dim Result As Date
    Try
      Result = New Date(CInt(Value.Substring(0, 4)), CInt(Value.Substring(5, 2)), CInt(Value.Substring(8, 2)), CInt(Value.Substring(11, 2)), CInt(Value.Substring(14, 2)), CInt(Value.Substring(17, 2)))
    Catch ex As Exception
      Result = Date.MinValue
    End Try
    Return Result
  End Function

#End Region

#Region "AutoComplete"

  ''' <summary>
  ''' Starts autocomplete only while replacement is active; the form is found from the control.
  ''' </summary>
  Protected Sub StartAutoComplete(ByVal Control As ComboBox, Optional ByVal Show As Boolean = True)
    If mv_ReplaceAction Then
      mv_AutoComplete.Start(Control.FindForm(), Control, Show)
    End If
  End Sub

  Protected Sub StartAutoComplete(ByVal Control As TextBox, Optional ByVal Show As Boolean = True)
    If mv_ReplaceAction Then
      mv_AutoComplete.Start(Control.FindForm(), Control, Show)
    End If
  End Sub

  Protected Sub StopAutoComplete()
    If mv_ReplaceAction Then
      mv_AutoComplete.Stop()
    End If
  End Sub

  ''' <summary>
  ''' Exif-variable autocomplete is gated by the same replacement flag.
  ''' </summary>
  Protected Sub StartExifAutoComplete(ByVal Control As ComboBox, Optional ByVal Show As Boolean = True)
    If mv_ReplaceAction Then
      mv_AutoCompleteExif.Start(Control.FindForm(), Control, Show)
    End If
  End Sub

  Protected Sub StartExifAutoComplete(ByVal Control As TextBox, Optional ByVal Show As Boolean = True)
    If mv_ReplaceAction Then
      mv_AutoCompleteExif.Start(Control.FindForm(), Control, Show)
    End If
  End Sub

  Protected Sub StopExifAutoComplete()
    If mv_ReplaceAction Then
      mv_AutoCompleteExif.Stop()
    End If
  End Sub

  ''' <summary>
  ''' One AutoComplete can serve several controls. Its Dirty event marks this object only when the
  ''' attached control carries this object's control name, and setting Dirty also fires the
  ''' registered callback.
  ''' </summary>
  Private Sub mv_AutoComplete_Dirty() Handles mv_AutoComplete.Dirty
    If mv_AutoComplete.ControlName = mv_ControlName Then
      Dirty = True
    End If
  End Sub

#End Region

End Class
