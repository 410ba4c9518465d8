Imports System.Text
Imports System.Xml
Imports INI
Imports RenraRia.Picture.Exif
Imports RenraRia.Localization

Namespace RenraRia.Picture.XMP
    ''' <summary>
    ''' ILocalizationResource lets a localization manager read and replace the two texts listed in
    ''' ResourceIndex; ICloneable is served by Clone, which copies the XML and the INI mirror into
    ''' an independent instance.
    ''' </summary>
    Public Class Document : Implements ILocalizationResource, ICloneable
        ''' <summary>
        ''' True while the class itself loads, walks or redraws. The guarded Refresh returns at once
        ''' while it is set, and the three XmlDocument handlers ignore events, so edits the class
        ''' makes inside these blocks don't trigger another full rebuild.
        ''' </summary>
        Private _Intern As Boolean = False
        ''' <summary>
        ''' Declared WithEvents so OnXMPNodeChanged, OnXMPNodeInserted and OnXMPNodeRemoved receive
        ''' the document's events; VB moves these handlers to whatever document is assigned to the
        ''' field, including the one the private constructor receives.
        ''' </summary>
        Private WithEvents _XMP As XmlDocument
        ''' <summary>
        ''' Raised after edits made through this class, mostly only while _SuspendCounter is zero;
        ''' FireChanged raises it unconditionally.
        ''' </summary>
        Public Event Changed()
        Public Event NodeChanged(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs)
        Public Event NodeInserted(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs)
        Public Event NodeRemoved(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs)
        ''' <summary>
        ''' Raised at the end of every Refresh that actually ran, after the INI and the tree have
        ''' been rebuilt, with Source telling which operation caused the rebuild.
        ''' </summary>
        Public Event DataRefresh(ByVal sender As Object, ByVal e As XMPRefreshEventArgs)
        ''' <summary>
        ''' Fixed text that BuildXMP puts in front of the serialized XML when _hasXMPHeader is set;
        ''' it is assembled from character codes and is only ever concatenated, never parsed.
        ''' </summary>
        Private Shared ReadOnly _XMPPrefix As String = _
            ChrW(60) & ChrW(63) & ChrW(120) & ChrW(112) & ChrW(97) & ChrW(99) & ChrW(107) & _
            ChrW(101) & ChrW(116) & ChrW(32) & ChrW(98) & ChrW(101) & ChrW(103) & ChrW(105) & _
            ChrW(110) & ChrW(61) & ChrW(34) & ChrW(239) & ChrW(187) & ChrW(191) & ChrW(34) & _
            ChrW(32) & ChrW(105) & ChrW(100) & ChrW(61) & ChrW(34) & ChrW(87) & ChrW(53) & _
            ChrW(77) & ChrW(48) & ChrW(77) & ChrW(112) & ChrW(67) & ChrW(101) & ChrW(104) & _
            ChrW(105) & ChrW(72) & ChrW(122) & ChrW(114) & ChrW(101) & ChrW(83) & ChrW(122) & _
            ChrW(78) & ChrW(84) & ChrW(99) & ChrW(122) & ChrW(107) & ChrW(99) & ChrW(57) & _
            ChrW(100) & ChrW(34) & ChrW(63) & ChrW(62) & ChrW(10)
        ''' <summary>
        ''' Fixed text that BuildXMP appends after the XML and the writer's newline characters when
        ''' _hasXMPHeader is set.
        ''' </summary>
        Private Shared ReadOnly _XMPPostfix As String = ChrW(10) & ChrW(60) & ChrW(63) & _
            ChrW(120) & ChrW(112) & ChrW(97) & ChrW(99) & ChrW(107) & ChrW(101) & ChrW(116) & _
            ChrW(32) & ChrW(101) & ChrW(110) & ChrW(100) & ChrW(61) & ChrW(34) & ChrW(119) & _
            ChrW(34) & ChrW(63) & ChrW(62)

        ''' <summary>
        ''' The name of the embedded Resource-Ini-File.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = "WPFormatXMP"

        ''' <summary>
        ''' Contains the localized texts from Resource. 
        ''' </summary>
        Private Shared _Resources As String() = LoadLocales()

        ''' <summary>
        ''' Array index for localized texts.
        ''' </summary>
        ''' <remarks>
        ''' The array indices must match the order of the localized Strings
        ''' in the Resource-Ini-File!
        ''' </remarks>
        Public Enum ResourceIndex
            ''' <summary>
            ''' Text of the single context menu entry created by SetMenu.
            ''' </summary>
            mnuDelete = 0
            ''' <summary>
            ''' Format string for the message shown by RemoveSection; {0} receives the section name.
            ''' </summary>
            DeleteSectionFailed = 1
        End Enum

        ''' <summary>
        ''' RDF namespace URI passed to CreateElement by the Format methods and by CreateDefinition,
        ''' so the rdf elements they create belong to that namespace.
        ''' </summary>
        Protected Shared ReadOnly _URI_Rdf As String = ChrW(104) & ChrW(116) & _
            ChrW(116) & ChrW(112) & ChrW(58) & ChrW(47) & ChrW(47) & ChrW(119) & ChrW(119) & _
            ChrW(119) & ChrW(46) & ChrW(119) & ChrW(51) & ChrW(46) & ChrW(111) & ChrW(114) & ChrW(103) & ChrW(47) & _
            ChrW(49) & ChrW(57) & ChrW(57) & ChrW(57) & ChrW(47) & ChrW(48) & ChrW(50) & ChrW(47) & ChrW(45) & _
            ChrW(50) & ChrW(50) & ChrW(45) & ChrW(114) & ChrW(100) & ChrW(102) & ChrW(45) & ChrW(115) & ChrW(121) & _
            ChrW(110) & ChrW(116) & ChrW(97) & ChrW(120) & ChrW(45) & ChrW(110) & ChrW(115)
        Protected Shared ReadOnly _Prefix_Rdf As String = ChrW(103) & ChrW(105) & ChrW(102) & ChrW(58) & ChrW(106) & ChrW(115)
        ''' <summary>
        ''' Namespace URI written with _Prefix_XMP when AddHeader adds its values.
        ''' </summary>
        Protected Shared ReadOnly _URI_XMP As String = ChrW(104) & ChrW(116) & _
            ChrW(116) & ChrW(112) & ChrW(58) & ChrW(47) & ChrW(47) & ChrW(110) & ChrW(115) & ChrW(46) & ChrW(97) & _
            ChrW(100) & ChrW(111) & ChrW(98) & ChrW(101) & ChrW(46) & ChrW(99) & ChrW(111) & ChrW(109) & ChrW(47) & ChrW(120) & ChrW(97) & ChrW(112) & ChrW(47) & _
            ChrW(49) & ChrW(46) & ChrW(48) & ChrW(47)
        ''' <summary>
        ''' Shared and writable: the XMPNode getter may overwrite it, which changes it for every
        ''' instance in the process.
        ''' </summary>
        Protected Shared _Prefix_XMP As String = ChrW(120) & ChrW(109) & ChrW(112)
        ''' <summary>
        ''' Attribute name the XMPNode getter looks for on rdf:Description elements; shared and
        ''' possibly cleared by that getter, so it affects all instances.
        ''' </summary>
        Protected Shared _Def_XMP As String = ChrW(120) & ChrW(109) & ChrW(112)

        ' Names of the XMP packet and its RDF structure (XMP specification, part 1) that the methods below use.
        Private Const XPacketStart As String = "<?xpacket begin="
        ''' <summary>
        ''' Qualified element name BuildXMP searches for; when such elements exist, every "x:" tag
        ''' prefix is stripped from the serialized output.
        ''' </summary>
        Private Const XMPToolKit As String = "x:xmpmeta"
        Private Const Prefix_xmptk As String = "x:"
        Private Const _Prefix_Sx As String = "tk"
        ''' <summary>
        ''' Despite the constant's name this is the qualified name "rdf:RDF"; Refresh, Definitions,
        ''' CreateDefinition, XMPNodeEx and ImportXMP use it to find the RDF root element.
        ''' </summary>
        Private Const XMPMetaToolKit As String = "rdf:RDF"
        Private Const RDFDescription As String = "rdf:Description"
        Private Const RDFAbout As String = "about"
        Private Const RDFStructure As String = "rdf:Description"
        Private Const RDFPropertyName As String = "rdf:value"
        Private Const Prefix_Rdf As String = "rdf"
        ''' <summary>
        ''' Prefix of namespace declaration attributes. Refresh turns each such attribute into a
        ''' section named after its local name, holding a key with this name whose Value is the URI
        ''' and whose Tag is the declaring element; RemoveSection and RemoveXMPNode rely on that
        ''' key.
        ''' </summary>
        Private Const Prefix_ini As String = "xmlns"
        ''' <summary>
        ''' Prepended to a prefix to form the qualified name of its declaration attribute, as
        ''' XMPNodeEx does.
        ''' </summary>
        Private Const NoPrefix_ini As String = "xmlns:"
        Private Const Prefix_XMP As String = "xmp"
        Private Const Prefix_Exif As String = "exif"
        Private Const Separator As String = ":"
        ''' <summary>
        ''' Lower-case so that comparisons against Name.ToLower in DrawItem match list items
        ''' whatever their case.
        ''' </summary>
        Private Const Item As String = "rdf:li"
        ''' <summary>
        ''' Name of the container element that FormatSequence(String) creates around its single
        ''' value.
        ''' </summary>
        Private Const XMPItem As String = "rdf:Alt"
        ''' <summary>
        ''' Seq, Bag and Alt are lower-case because the walkers compare them against the lower-cased
        ''' child name.
        ''' </summary>
        Private Const Seq As String = "rdf:seq"
        Private Const Bag As String = "rdf:bag"
        Private Const Alt As String = "rdf:alt"
        ''' <summary>
        ''' Container type names written at the start of a key's comment by DrawItem, before the "%"
        ''' marker.
        ''' </summary>
        Private Const Type_Sequence As String = "Seq"
        Private Const Type_Bag As String = "Bag"
        Private Const Type_Alt As String = "Alt"
        ''' <summary>
        ''' Joins the elements of an array value when FormatLFValue writes it into a single
        ''' attribute.
        ''' </summary>
        Private Const Delimiter As String = ", "
        ''' <summary>
        ''' Every Format method that strips this character removes all its occurrences from a value
        ''' before the value reaches the XML.
        ''' </summary>
        Private Shared ReadOnly Val_Separator As String = ChrW(1)
        ''' <summary> Name of a tree node that stands for an attribute (TreeViewContextMenuClickEvent). </summary>
        Private Const Attribute As String = "Attribute"

        ''' <summary>
        ''' Replaced by a new FileBase on every Refresh that runs, so a reference taken earlier from
        ''' XMPItems keeps pointing at the old, stale mirror.
        ''' </summary>
        Private _oINI As New INI.FileBase
        ''' <summary>
        ''' Section that receives keys while the walkers run; it is reset to the INI's first item
        ''' before each walk and moved to a prefix section whenever a prefixed attribute or element
        ''' is met.
        ''' </summary>
        Private _ActiveSection As Section
        ''' <summary>
        ''' Doubles as a marker: DrawXMLNodes paints attribute nodes with this color and
        ''' TreeViewAfterLabelEdit treats any node with this back color as an attribute, so changing
        ''' it needs no other edit but both places read it.
        ''' </summary>
        Private _AttributeColor As Color = Color.GreenYellow
        ''' <summary>
        ''' Read live by the Enter/F2 handler, but applied to TreeView.LabelEdit only when a
        ''' TreeView is assigned.
        ''' </summary>
        Private _ReadOnly As Boolean = False
        ''' <summary>
        ''' Set by either LoadXML when the data starts with XPacketStart; BuildXMP then wraps its
        ''' output with _XMPPrefix and _XMPPostfix, otherwise it returns bare XML.
        ''' </summary>
        Private _hasXMPHeader As Boolean = False
        ''' <summary>
        ''' Nesting depth of SuspendEvents calls; while it is not zero the node handlers do nothing
        ''' and most code paths skip raising Changed.
        ''' </summary>
        Public _SuspendCounter As Integer = 0
        ''' <summary>
        ''' Cache for the XMPNode property; only that getter assigns it, so once set it is kept for
        ''' the life of the instance, also across later LoadXML calls.
        ''' </summary>
        Private _XMPNode As XmlNode = Nothing

        ''' <summary>
        ''' Changing this after a TreeView was attached doesn't update the control's LabelEdit; only
        ''' the TreeView setter copies it there.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
            Get
                Return _ReadOnly
            End Get
            Set(value As Boolean)
                _ReadOnly = value
            End Set
        End Property
        ''' <summary>
        ''' Copied by Clone and CloneMe; setting it by hand decides whether BuildXMP adds the packet
        ''' texts.
        ''' </summary>
        Public Property hasXMPHeader As Boolean
            Get
                Return _hasXMPHeader
            End Get
            Set(value As Boolean)
                _hasXMPHeader = value
            End Set
        End Property

#Region "Localization"
        ''' <summary>
        ''' Taken from LocalizationBase.LanguageResource by LoadLocales; while it is Nothing, only
        ''' the built-in texts of GetLocalResources are used.
        ''' </summary>
        Private Shared WithEvents _LocalizationBase As LanguageResourceBase
        Private Shared _CurrentCultureName As String


        ''' <summary>
        ''' Returns an array of all locally avalaibly cultures, depending on the
        ''' specified name of a culture, and the correspondig name of culture code.
        ''' </summary>
        ''' <param name="CultureName">The name of a culture whose applicability is to be checked.</param>
        ''' <param name="Name">Returns the name of culture code, if <paramref name="CultureName"/> are beginning with this code.</param>
        ''' <returns>Returns an array with the names of the cultures.</returns>
        Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef Name As String) As String()
            ' Only the first two characters are compared: "de-AT" selects the German texts and
            ' sets Name to "de", while any other culture, including a string shorter than two
            ' characters, yields the English texts and an empty Name.
            Select Case Left(CultureName, 2)
                Case "de"
                    Name = "de"
                    ' Both arrays follow ResourceIndex order, so a new enum member needs a text at
                    ' the same position in each array.
                    Return New String() {"Löschen", "Das Löschen des Abschnitts '{0}' ist fehlgeschlagen. Ein nicht löschbares Attribut konnte nicht gerettet werden."}
                Case Else
                    Name = ""
                    Return New String() {"Delete", "Deleting section '{0}' failed. Cannot move node with only one attribute."}
            End Select
        End Function

        ''' <summary>
        ''' Runs once, from the shared initializer of _Resources. It asks the localization base for
        ''' this class's section in the application culture and builds the texts from it with the
        ''' enum names and the built-in texts as inputs; without a base or a section it returns the
        ''' built-in texts directly.
        ''' </summary>
        Private Shared Function LoadLocales() As String()
            _LocalizationBase = LocalizationBase.LanguageResource
            Dim Data As Section
            Dim CultureName As String = My.Application.Culture.Name
            If _LocalizationBase IsNot Nothing Then
                Data = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
                If Data IsNot Nothing Then
                    ' In this path the full culture name is stored, for example "de-DE", whereas
                    ' the fallback below stores the two-letter code or an empty name.
                    _CurrentCultureName = CultureName
                    Return LanguageResourceBase.LoadLocalizationFromSection( _
                        Data, _
                        [Enum].GetNames(GetType(ResourceIndex)), _
                        GetLocalResources(CultureName, Nothing))
                End If
            End If
            ' The ByRef argument writes the matched code straight into the shared
            ' _CurrentCultureName.
            Return GetLocalResources(CultureName, _CurrentCultureName)
        End Function

        ''' <summary>
        ''' Returns the literal, plain text resource names.
        ''' </summary>
        ''' <returns>The array with the resource names.</returns>
        Public Shared Function ResourceNames() As String()
            ' The names come back in declaration order, which is the order of the indexes into
            ' _Resources.
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function

        Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        ''' <summary>
        ''' The cultures that GetLocalResources has built-in texts for.
        ''' </summary>
        Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
            Return New String() {"de", ""}
        End Function

        ''' <summary>
        ''' Falls back to the application culture when no culture has been stored yet: names
        ''' starting with "de" give "de", all others an empty name.
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
            If My.Application.Culture.Name.StartsWith("de") Then Return "de"
            Return ""
        End Function

        ''' <summary>
        ''' CultureName is not consulted: the values are always those currently loaded, or the
        ''' built-in texts of the current culture when nothing is loaded yet.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef CodeNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
            CodeNames = System.Enum.GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName, Nothing)
            Else
                ' Returns a copy so a caller that alters the array can't change the texts this
                ' class shows.
                Values = CType(_Resources.Clone, String())
            End If
            Return True
        End Function

        ''' <summary>
        ''' Starts from the built-in texts of CultureName and overwrites only the positions whose
        ''' code names parse as ResourceIndex, so unknown names are skipped. For example, CodeNames
        ''' {"DeleteSectionFailed"} with Values {"X"} and a non-German culture yields {"Delete",
        ''' "X"}. Values needs at least as many entries as CodeNames.
        ''' </summary>
        Private Function SetCultureData(ByVal CultureName As String, ByVal CodeNames() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
            Dim Names() As String = [Enum].GetNames(GetType(ResourceIndex))
            Dim CultureIndex As Document.ResourceIndex
            Dim LocalValues() As String = GetLocalResources(CultureName, Nothing)

            For Count As Integer = 0 To CodeNames.GetUpperBound(0)
                ' Enum.TryParse without the ignore-case argument matches member names
                ' case-sensitively.
                If [Enum].TryParse(Of Document.ResourceIndex)(CodeNames(Count), CultureIndex) Then
                    LocalValues(CultureIndex) = Values(Count)
                End If
            Next
            ' The new texts take effect for menus built afterwards; an already built context menu
            ' keeps its text until SetMenu runs again.
            _CurrentCultureName = CultureName
            _Resources = LocalValues
            Return True
        End Function

        ''' <summary>
        ''' Same lookup as LoadLocales but for the requested culture; on failure the built-in texts
        ''' are used and the ByRef argument stores the matched code.
        ''' </summary>
        Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
            Dim Data As Section

            If _LocalizationBase IsNot Nothing Then
                Data = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
                If Data IsNot Nothing Then
                    ' The English built-in texts, requested with an empty culture name, are passed
                    ' as the second input here rather than those of the requested culture.
                    _Resources = LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(Document.ResourceIndex)), GetLocalResources("", Nothing))
                    If _Resources IsNot Nothing Then
                        _CurrentCultureName = CultureName
                        Exit Sub
                    End If
                End If
            End If
            ' Reached when there is no localization base, no section, or no result from the
            ' section.
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End Sub
#End Region

#Region "Suspend/Resume"
        ''' <summary>
        ''' Stops the class from generating system events.
        ''' </summary>
        Public Sub SuspendEvents()
            ' Calls nest; each must be paired with ResumeEvents, which only re-enables events when
            ' the count is back at zero.
            _SuspendCounter += 1
            ' LoadXML and the guarded Refresh clear _Intern again when they finish, so during a
            ' suspension the counter, not this flag, is what reliably silences the handlers.
            _Intern = True
        End Sub

        ''' <summary>
        ''' Allows the class to generate system events again.
        ''' </summary>
        Public Sub ResumeEvents()
            ' Extra calls can't drive the counter below zero because it is clamped to zero.
            _SuspendCounter -= 1
            If _SuspendCounter <= 0 Then
                _SuspendCounter = 0
                _Intern = False
            End If
        End Sub
#End Region
        ''' <summary>
        ''' Appears in the toolkit text that BuildXMP writes into the toolkit attribute.
        ''' </summary>
        Public Shared ReadOnly Property Version As String
            Get
                Return "1.0"
            End Get
        End Property

#Region "Constructors"
        ''' <summary>
        ''' Declared WithEvents so the label edit, key, mouse and draw handlers below follow
        ''' whatever control is assigned through the TreeView property.
        ''' </summary>
        Private WithEvents _TreeView As TreeView

        ''' <summary>
        ''' Initializes an empty new instance of the <see cref="Document" />class.
        ''' </summary>
        Public Sub New()
            ' No data is loaded and no Refresh runs, so _ActiveSection stays Nothing until the
            ' first LoadXML or Refresh.
            _XMP = New XmlDocument
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="Data">The string containing the XMP information.</param>
        Public Sub New(ByVal Data As String)
            ' _oINI already exists here because instance field initializers run before the rest of
            ' the constructor body.
            _XMP = New XmlDocument
            _ActiveSection = _oINI.Item(0)
            LoadXML(Data)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class
        ''' </summary>
        ''' <param name="Data">The binary data containing the XMP information.</param>
        Public Sub New(ByVal Data As Binary)
            ' Same sequence as the string constructor; a Nothing or empty Binary leaves the
            ' document empty without a Refresh.
            _XMP = New XmlDocument
            _ActiveSection = _oINI.Item(0)
            LoadXML(Data)
        End Sub

        ''' <summary>
        ''' Used only by Clone and CloneMe. It adopts the given document and INI without loading or
        ''' refreshing, so no events are raised and the caller has to restore _ActiveSection.
        ''' </summary>
        Private Sub New(ByVal Document As XmlDocument, ByVal IniFile As INI.FileBase)
            _XMP = Document
            _oINI = IniFile
        End Sub
#End Region

#Region "Load"
        ''' <summary>
        ''' Declaration the context menu object and localizes its entries.
        ''' </summary>
        Protected Sub SetMenu()
            ' The list is cleared first so that assigning a TreeView again doesn't add a second
            ' entry.
            With _TreeViewContextMenu.Items
                .Clear()
                ' The item's Name "Delete" is what TreeViewContextMenuClickEvent switches on; only
                ' its Text is localized.
                .Add(New ToolStripMenuItem With {.Text = _Resources(ResourceIndex.mnuDelete), .Name = "Delete", _
                    .Image = CType(Global.RenraRia.Resources.Resources.ResImage.Delete(), Image)})
            End With
        End Sub

        ''' <summary>
        ''' Replaces the document with the XMP in Data. Null or empty data returns True and leaves
        ''' the previous contents and mirror untouched; otherwise the method returns True whenever
        ''' it finishes, because a parse error is swallowed and Refresh still runs.
        ''' </summary>
        Public Function LoadXML(ByVal Data As String) As Boolean
            If String.IsNullOrEmpty(Data) Then Return True
            ' Data that starts with the packet opening text is trimmed to the part between the
            ' header and the trailer and then re-decoded.
            If Data.StartsWith(XPacketStart) Then
                _hasXMPHeader = True
                Dim Pos, Len As Integer, sData() As String
                ' The "?" of the opening text is at index 1, so Pos is 2; if the last "=" is at
                ' index 500, Len becomes 498 and Substring(2, 498) is kept. When fewer than 72
                ' characters separate the two positions, the whole string is used instead.
                Pos = Data.IndexOf("?") + 1
                Len = Data.LastIndexOf("=")
                Len -= Pos
                If Pos < 0 OrElse Len < 72 Then
                    Pos = 0
                    Len = Data.Length
                End If

                ' Converts the text to bytes in the system default code page and decodes those
                ' bytes as UTF-8, which assumes the string holds UTF-8 bytes that were read one
                ' byte per character.
                Data = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(Data.Substring(Pos, Len)))
                ' Repeats two split passes until neither character listed in the IndexOfAny
                ' argument is left: after each split point, the marker of the other pass and the
                ' piece's first character are re-decoded the same way, and the rest of the piece
                ' is kept unchanged.
                While Data.IndexOfAny((ChrW(195) & ChrW(17663)).ToCharArray) > -1
                    sData = Data.Split(ChrW(195))
                    For n As Integer = 1 To sData.GetUpperBound(0)
                        sData(n) = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(ChrW(194) & sData(n)(0))) & sData(n).Substring(1)
                    Next
                    Data = String.Join("", sData)
                    sData = Data.Split(ChrW(194))
                    For n As Integer = 1 To sData.GetUpperBound(0)
                        sData(n) = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(ChrW(195) & sData(n)(0))) & sData(n).Substring(1)
                    Next
                    Data = String.Join("", sData)
                End While
            End If
            ' Reset before parsing so that a failed parse still refreshes from a defined start
            ' section.
            _ActiveSection = _oINI.Item(0)
            Try
                ' Suppresses the NodeInserted handler for every node LoadXml creates; the single
                ' Refresh below rebuilds everything once.
                _Intern = True

                _XMP.LoadXml(Data)
            Catch

            Finally
                _Intern = False
            End Try
            ' _Intern was cleared in the Finally block, so Refresh runs and its True is returned.
            Return Refresh(RefreshSource.DataLoaded)
        End Function

        ''' <summary>
        ''' Binary counterpart of LoadXML(String). Here _ActiveSection is reset before the empty
        ''' check, and any exception, including those of the encoding repair, is swallowed before
        ''' Refresh runs.
        ''' </summary>
        Public Function LoadXML(ByVal Data As Binary) As Boolean
            Dim Pos, Len As Integer, sData As String(), xmlText As String

            ' Null or empty data returns True without a Refresh and without touching the document.
            _ActiveSection = _oINI.Item(0)
            If Data Is Nothing OrElse Data.Count = 0 Then
                Return True
            End If
            Try
                ' XPacketStart is 16 characters long, so the first 16 characters decide whether
                ' the data has a packet header.
                Select Case Data.getString(0, 16)
                    Case XPacketStart
                        _hasXMPHeader = True
                        ' Pos follows the first ">", which ends the header instruction, and Len
                        ' reaches up to the last "<", where the trailer begins. For ">" at 60 and
                        ' the last "<" at 900, Pos is 61 and Len 839; under 72 characters the
                        ' whole content is taken.
                        Pos = Data.IndexOf(">"c, 0) + 1
                        Len = Data.LastIndexOf("<"c, Data.Count - 1)
                        Len -= Pos
                        If Pos < 0 OrElse Len < 72 Then
                            Pos = 0
                            Len = Data.Count
                        End If
                        ' The charset is switched to UTF8 before the payload is read so that
                        ' multi-byte characters in it are decoded as UTF-8.
                        Data.CharSet = BinaryCharSet.UTF8
                        xmlText = Data.getString(Pos, Len)
                    Case Else
                        xmlText = Data.getString(0, -1)
                End Select

                ' Same two-pass rewrite as in the string overload; here any failure is caught by
                ' the outer Try and ends in the Refresh below.
                While xmlText.Contains(ChrW(194)) OrElse xmlText.Contains(ChrW(195))
                    sData = xmlText.Split(ChrW(195))
                    For n As Integer = 1 To sData.GetUpperBound(0)
                        sData(n) = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(ChrW(194) & sData(n)(0))) & sData(n).Substring(1)
                    Next
                    xmlText = String.Join("", sData)
                    sData = xmlText.Split(ChrW(194))
                    For n As Integer = 1 To sData.GetUpperBound(0)
                        sData(n) = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(ChrW(195) & sData(n)(0))) & sData(n).Substring(1)
                    Next
                    xmlText = String.Join("", sData)
                End While
                ' _Intern keeps the node handlers silent while LoadXml builds the tree; the inner
                ' Finally clears it even when parsing throws.
                Try
                    _Intern = True

                    _XMP.LoadXml(xmlText)
                Finally
                    _Intern = False
                End Try
            Catch

            End Try
            ' Runs even after a failed load, so the mirror and the tree always reflect whatever
            ' the document holds now.
            Return Refresh(RefreshSource.DataLoaded)
        End Function
#End Region

#Region "Refresh"
        ''' <summary>
        ''' Carried in XMPRefreshEventArgs.Source so DataRefresh listeners can tell why the mirror
        ''' was rebuilt; None is passed by Structure and Extern by the public Refresh.
        ''' </summary>
        Public Enum RefreshSource
            None = 0
            DataLoaded = 1
            NodeInserted = 2
            NodeRemoved = 3
            Extern = 4
            RemoveSection = 5
            RemoveXMPNode = 6
        End Enum

        ''' <summary>
        ''' Rebuilds the metadata of the <see cref="XMPItems" /> property from the XMP data.
        ''' </summary>
        Public Sub Refresh()
            ' The result of the guarded overload is discarded, so a call made while _Intern is set
            ' does nothing and reports nothing.
            Refresh(RefreshSource.Extern)
        End Sub

        ''' <summary>
        ''' Rebuilds the INI mirror from scratch: it collects the alias names declared on the first
        ''' rdf:RDF element, walks every rdf:Description, drops the rdf section, redraws an attached
        ''' tree and finally raises DataRefresh.
        ''' </summary>
        Private Function Refresh(ByVal Src As RefreshSource) As Boolean
            ' Re-entrance guard: while the class is inside its own load or walk, nothing is
            ' rebuilt, no event is raised and False is returned.
            If _Intern Then Return False
            ' Every key of the old mirror is discarded together with it, so Tags taken from it
            ' stay attached to the old objects only.
            _oINI = Nothing
            _oINI = New INI.FileBase
            _ActiveSection = _oINI.Item(0)
            Dim allProperties As New List(Of String)

            'Collect all namespace aliases.
            Try
                ' Without an rdf:RDF element the list indexer yields Nothing, the member access
                ' throws and the Catch leaves the alias list empty.
                With CType(_XMP.GetElementsByTagName(XMPMetaToolKit)(0), XmlElement)
                    For Each Attr As XmlAttribute In .Attributes
                        ' The local name is used for every attribute of rdf:RDF, not only for
                        ' declarations: xmlns:rdf and xmlns:dc on it give the list {"dc"}, because
                        ' "rdf" is skipped.
                        Select Case Attr.LocalName
                            Case Prefix_Rdf
                                'Ignore.
                            Case Else
                                allProperties.Add(Attr.LocalName)
                        End Select
                    Next
                End With
            Catch

            End Try
            ' GetElementsByTagName compares the qualified name, so only Description elements
            ' written with the rdf prefix are walked.
            Dim rdfNodes As XmlNodeList = _XMP.GetElementsByTagName(RDFDescription)
            If rdfNodes.Count > 0 Then
                ' Set for the whole walk and redraw so the node handlers and this overload stay
                ' inert even if something in them touches the document.
                _Intern = True
                Try
                    Refresh(rdfNodes, allProperties.ToArray)
                Finally
                    _Intern = False
                End Try
                _ActiveSection = _oINI.Item(0)
            End If
            ' The walkers file rdf-prefixed attributes, such as rdf:about, under an "rdf" section;
            ' deleting it keeps RDF's own syntax out of the metadata namespaces.
            _oINI.SectionDelete(Prefix_Rdf)
            Try
                _Intern = True

                ' The tree is redrawn from the XML, not from the INI, on every refresh.
                If _TreeView IsNot Nothing Then DrawXMLTree(_TreeView)
            Finally
                _Intern = False
            End Try
            ' Raised only after both the mirror and the tree are up to date, so listeners can read
            ' XMPItems right away.
            RaiseEvent DataRefresh(Me, New XMPRefreshEventArgs With {.Source = Src})
            Return True
        End Function

        ''' <summary>
        ''' Walker for a Description element that declares namespaces itself; DrawItem also calls it
        ''' for nested nodes. PropertyName is the path written in front of key names, and CheckName
        ''' allows switching the active section to the prefix of each attribute or element met.
        ''' </summary>
        Private Sub Refresh(ByVal xmpNode As XmlNode, Optional ByVal PropertyName As String = Nothing, Optional ByVal CheckName As Boolean = True)
            Dim Found As Boolean = False

            ' Every node other than an rdf:Description returns here, so of the children handed to
            ' the recursive calls below only nested Description elements produce keys.
            If xmpNode.Name <> RDFDescription Then Exit Sub
            If PropertyName Is Nothing Then PropertyName = ""
            Dim T As String = PropertyName
            'Any Attributes?
            If xmpNode.Attributes IsNot Nothing Then
                'Yes, collect it.
                For Each Attr As XmlAttribute In xmpNode.Attributes
                    ' A namespace declaration such as xmlns:dc creates or reuses section "dc" and
                    ' adds an xmlns key with the URI, tagged with this element; RemoveSection and
                    ' RemoveXMPNode find the element through that Tag.
                    If String.Equals(Attr.Prefix, Prefix_ini, StringComparison.OrdinalIgnoreCase) Then
                        Dim S As String = Attr.LocalName
                        _oINI.SectionAdd(S, True)
                        With _oINI.Item(S, True)
                            .KeyAdd(New Key() With {.Name = Prefix_ini, .Value = Attr.Value, .Comment = "", .Tag = xmpNode})
                        End With
                    ElseIf Attr.Prefix.Length > 0 Then
                        ' A prefixed attribute moves the active section to its prefix, so
                        ' dc:format on a Description lands in section "dc"; with CheckName False
                        ' the section chosen by the caller is kept.
                        Dim CheckSection As String = Attr.Prefix
                        If CheckName Then
                            If CheckSection <> _ActiveSection.Name Then
                                'Neue Section anlegen, ggf. den vorgefundenen Namensraum.
                                If Not _oINI.SectionExists(CheckSection) Then
                                    _oINI.SectionAdd(CheckSection, True)
                                End If
                                _ActiveSection = _oINI.Item(CheckSection, True)
                            End If
                        End If
                        If Attr.LocalName = RDFDescription Then
                            Found = True
                            T = PropertyName & "/" & xmpNode.LocalName
                            T = T.Trim("."c)
                            If CheckName Then
                                If Not String.IsNullOrEmpty(xmpNode.Prefix) Then
                                    CheckSection = xmpNode.Prefix
                                    If CheckSection <> _ActiveSection.Name Then
                                        'Neue Section anlegen, ggf. den vorgefundenen Namensraum.
                                        If Not _oINI.SectionExists(CheckSection) Then
                                            _oINI.SectionAdd(CheckSection, True)
                                        End If
                                        _ActiveSection = _oINI.Item(CheckSection, True)
                                    End If
                                End If
                            End If
                            CheckName = False
                        Else
                            ' For a Description or rdf:value node the key is the attribute's local
                            ' name, with the path in front when there is one. Attribute
                            ' dc:format="image/jpeg" with an empty path gives key "format" with
                            ' value "image/jpeg"; with the path "subject)0(" from DrawItem it
                            ' gives "subject)0(/format".
                            Dim Key As Key
                            Select Case xmpNode.Name
                                Case RDFStructure, RDFPropertyName
                                    If String.IsNullOrEmpty(T) Then
                                        Key = New Key(Attr.LocalName, Attr.Value, "")
                                    Else
                                        Key = New Key(T & "/" & Attr.LocalName, Attr.Value, "")
                                    End If
                                Case Else
                                    If String.IsNullOrEmpty(T) Then
                                        Key = New Key(xmpNode.LocalName & "/" & Attr.LocalName, Attr.Value, "")
                                    Else
                                        Key = New Key(T & "/" & xmpNode.LocalName & "/" & Attr.LocalName, Attr.Value, "")
                                    End If
                            End Select
                            ' The Tag links the key to the attribute so OnXMPNodeChanged can find
                            ' the key and update its value when that attribute changes.
                            Key.Tag = Attr
                            _ActiveSection.KeyAdd(Key)
                        End If
                    ElseIf Attr.LocalName = RDFDescription Then
                        Found = True
                        T = PropertyName & "/" & xmpNode.LocalName
                        T = T.TrimStart("."c)
                    End If
                Next
            End If

            ' After the attributes, the element's own prefix selects the section for its children;
            ' for a Description element written as rdf:Description this is the "rdf" section,
            ' which Refresh deletes at the end.
            If Not String.IsNullOrEmpty(xmpNode.Prefix) Then
                Dim CheckSection As String = xmpNode.Prefix
                If CheckName Then
                    If CheckSection <> _ActiveSection.Name Then
                        'Neue Section anlegen.
                        If Not _oINI.SectionExists(CheckSection) Then
                            _oINI.SectionAdd(CheckSection, True)
                        End If
                        _ActiveSection = _oINI.Item(CheckSection, True)
                    End If
                End If
                ' Children are dispatched by lower-cased name: rdf:Seq, rdf:Bag and rdf:Alt
                ' containers are expanded by DrawItem under this element's local name, and
                ' everything else is handed back to this walker.
                If xmpNode.HasChildNodes Then
                    For Each xnChild As XmlNode In xmpNode.ChildNodes
                        Select Case xnChild.Name.ToLower
                            Case Separator
                                If String.IsNullOrEmpty(T) Then
                                    Dim Key As New Key(xmpNode.LocalName, xnChild.Value, "")
                                    Key.Tag = xnChild
                                    _ActiveSection.KeyAdd(Key)
                                Else
                                    Dim Key As New Key(T & "/" & xmpNode.LocalName, xnChild.Value, "")
                                    Key.Tag = xnChild
                                    _ActiveSection.KeyAdd(Key)
                                End If

                            Case Seq
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Sequence)
                            Case Bag
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Bag)
                            Case Alt
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Alt)
                            ' The path is carried on when the walk is already inside a structure
                            ' or section switching is off; otherwise the child starts with an
                            ' empty path and switching enabled.
                            Case Else
                                If Found OrElse Not CheckName Then
                                    Refresh(xnChild, T, CheckName)
                                Else
                                    Refresh(xnChild)
                                End If
                        End Select
                    Next

                ElseIf Not String.IsNullOrEmpty(xmpNode.InnerText) Then
                    Dim Key As New Key(xmpNode.LocalName, xmpNode.Value, "")
                    Key.Tag = xmpNode
                    _ActiveSection.KeyAdd(Key)
                ElseIf xmpNode.Value IsNot Nothing Then
                    Dim Key As New Key(xmpNode.LocalName, xmpNode.Value, "")
                    Key.Tag = xmpNode
                    _ActiveSection.KeyAdd(Key)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Walker for Description elements without their own namespace declarations. Before reading
        ''' the attributes it makes sure each alias collected from rdf:RDF has a section with an
        ''' xmlns key, without a value, tagged with this Description; the rest matches the other
        ''' walker, with FullCheck in place of CheckName.
        ''' </summary>
        Private Sub Refresh(ByVal xmpNode As XmlNode, ByVal allProperties() As String, Optional ByVal PropertyName As String = Nothing, Optional ByVal FullCheck As Boolean = True)
            Dim Found As Boolean = False

            If xmpNode.Name <> RDFDescription Then Exit Sub
            If PropertyName Is Nothing Then PropertyName = ""
            Dim T As String = PropertyName
            ' Runs once per call, so with several such Description elements each alias section
            ' gets one such key per element, each tagged with a different element.
            If allProperties.Length > 0 Then
                For Count As Integer = 0 To allProperties.Length - 1
                    _oINI.SectionAddIfNotExist(allProperties(Count), True)
                    With _oINI.Item(allProperties(Count), True)
                        .KeyAdd(New Key() With {.Name = Prefix_ini, .Comment = "", .Tag = xmpNode})
                    End With
                Next
            End If
            'Any Attributes?
            If xmpNode.Attributes IsNot Nothing Then
                'Yes, collect it.
                For Each Attr As XmlAttribute In xmpNode.Attributes
                    ' A declaration found on the Description itself overrides nothing: it adds a
                    ' further xmlns key, this time carrying the URI.
                    If String.Equals(Attr.Prefix, Prefix_ini, StringComparison.OrdinalIgnoreCase) Then
                        Dim S As String = Attr.LocalName
                        _oINI.SectionAdd(S, True)
                        With _oINI.Item(S, True)
                            .KeyAdd(New Key() With {.Name = Prefix_ini, .Value = Attr.Value, .Comment = "", .Tag = xmpNode})
                        End With
                    ElseIf Attr.Prefix.Length > 0 Then
                        ' Prefixed attributes are filed exactly as in the other walker; see the
                        ' worked key names there.
                        Dim CheckSection As String = Attr.Prefix
                        If FullCheck Then
                            If CheckSection <> _ActiveSection.Name Then
                                'Neue Section anlegen, ggf. den vorgefundenen Namensraum.
                                If Not _oINI.SectionExists(CheckSection) Then
                                    _oINI.SectionAdd(CheckSection, True)
                                End If
                                _ActiveSection = _oINI.Item(CheckSection, True)
                            End If
                        End If
                        If Attr.LocalName = RDFDescription Then
                            Found = True
                            T = PropertyName & "/" & xmpNode.LocalName
                            T = T.Trim("."c)
                            If FullCheck Then
                                If Not String.IsNullOrEmpty(xmpNode.Prefix) Then
                                    CheckSection = xmpNode.Prefix
                                    If CheckSection <> _ActiveSection.Name Then
                                        'Neue Section anlegen, ggf. den vorgefundenen Namensraum.
                                        If Not _oINI.SectionExists(CheckSection) Then
                                            _oINI.SectionAdd(CheckSection, True)
                                        End If
                                        _ActiveSection = _oINI.Item(CheckSection, True)
                                    End If
                                End If
                            End If
                            FullCheck = False
                        Else
                            Dim Key As Key
                            Select Case xmpNode.Name
                                Case RDFStructure, RDFPropertyName
                                    If String.IsNullOrEmpty(T) Then
                                        Key = New Key(Attr.LocalName, Attr.Value, "")
                                    Else
                                        Key = New Key(T & "/" & Attr.LocalName, Attr.Value, "")
                                    End If
                                Case Else
                                    If String.IsNullOrEmpty(T) Then
                                        Key = New Key(xmpNode.LocalName & "/" & Attr.LocalName, Attr.Value, "")
                                    Else
                                        Key = New Key(T & "/" & xmpNode.LocalName & "/" & Attr.LocalName, Attr.Value, "")
                                    End If
                            End Select
                            Key.Tag = Attr
                            _ActiveSection.KeyAdd(Key)
                        End If
                    ElseIf Attr.LocalName = RDFDescription Then
                        Found = True
                        T = PropertyName & "/" & xmpNode.LocalName
                    End If
                Next
            End If
            ' Unlike the attribute loop, this block requires the element itself to be prefixed
            ' before any of its children are read.
            If Not String.IsNullOrEmpty(xmpNode.Prefix) Then
                Dim CheckSection As String = xmpNode.Prefix
                If FullCheck Then
                    If CheckSection <> _ActiveSection.Name Then
                        'Neue Section anlegen.
                        If Not _oINI.SectionExists(CheckSection) Then
                            _oINI.SectionAdd(CheckSection, True)
                        End If
                        _ActiveSection = _oINI.Item(CheckSection, True)
                    End If
                End If
                If xmpNode.HasChildNodes Then
                    ' The recursive calls in this loop use the three-argument overload, so nested
                    ' nodes are always handled by the other walker.
                    For Each xnChild As XmlNode In xmpNode.ChildNodes
                        Select Case xnChild.Name.ToLower
                            Case Separator
                                If String.IsNullOrEmpty(T) Then
                                    Dim Key As New Key(xmpNode.LocalName, xnChild.Value, "")
                                    Key.Tag = xnChild
                                    _ActiveSection.KeyAdd(Key)
                                Else
                                    Dim Key As New Key(T & "/" & xmpNode.LocalName, xnChild.Value, "")
                                    Key.Tag = xnChild
                                    _ActiveSection.KeyAdd(Key)
                                End If
                            Case Seq
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Sequence)
                            Case Bag
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Bag)
                            Case Alt
                                DrawItem(_ActiveSection, xmpNode.LocalName, xnChild, Type_Alt)
                            Case Else
                                If Found OrElse Not FullCheck Then
                                    Refresh(xnChild, T, FullCheck)
                                Else
                                    Refresh(xnChild)
                                End If
                        End Select
                    Next
                ElseIf Not String.IsNullOrEmpty(xmpNode.InnerText) Then
                    Dim Key As New Key(xmpNode.LocalName, xmpNode.Value, "")
                    Key.Tag = xmpNode
                    _ActiveSection.KeyAdd(Key)
                ElseIf xmpNode.Value IsNot Nothing Then
                    Dim Key As New Key(xmpNode.LocalName, xmpNode.Value, "")
                    Key.Tag = xmpNode
                    _ActiveSection.KeyAdd(Key)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Chooses the walker per Description: any attribute with the xmlns prefix, compared
        ''' without regard to case, means the element declares its own namespaces and goes to the
        ''' first walker; all others get the alias list collected from rdf:RDF.
        ''' </summary>
        Private Sub Refresh(ByVal xmpNodes As XmlNodeList, ByVal Properties() As String)
            For Each xmpNode As XmlNode In xmpNodes
                Dim IsDescription As Boolean = False
                For Each Attr As XmlAttribute In xmpNode.Attributes
                    If String.Equals(Attr.Prefix, Prefix_ini, StringComparison.OrdinalIgnoreCase) Then
                        Refresh(xmpNode)
                        IsDescription = True
                        Exit For
                    End If
                Next
                If Not IsDescription Then Refresh(xmpNode, Properties)
            Next
        End Sub

        Private Function BuildXMP(xmpNode As XmlNode, Optional ByVal NodeCount As Integer = 0) As String
            Dim Data As String = StrDup(NodeCount * 2, "_"c) & xmpNode.Name

            NodeCount += 1
            If xmpNode.HasChildNodes Then
                For Each xnChild As XmlNode In xmpNode.ChildNodes
                    Data = Data & vbCr & BuildXMP(xnChild, NodeCount)
                Next
            End If
            Return Data
        End Function
#End Region

#Region "Export XMP"
        ''' <summary>
        ''' Turns an rdf container into keys in the given section. Each child gets the index Count,
        ''' which counts every child node, including non-item nodes, so the third child of Basis
        ''' "subject" is addressed as "subject)2(". The key comment starts with the container type
        ''' and "%".
        ''' </summary>
        Protected Sub DrawItem(ByVal Schnittmuster As INI.Section, ByVal Basis As String, ByVal Node As XmlNode, ByVal Type As String)
            If Node.HasChildNodes Then
                Dim Count As Integer = 0

                ' Only rdf:li children produce keys, compared case-insensitively through the
                ' lower-cased name; other children still advance Count.
                For Each xnChild As XmlNode In Node.ChildNodes
                    ' An item whose first child is itself an rdf:li becomes one key holding the
                    ' value of that inner item; otherwise each child of the item is walked with
                    ' the indexed base as path, which yields keys only for rdf:Description
                    ' children.
                    If xnChild.Name.ToLower = Item Then
                        If xnChild.HasChildNodes Then
                            If xnChild.FirstChild.Name = Item Then
                                Dim KeyText As String = ""
                                If xnChild.Attributes IsNot Nothing Then
                                    ' Element attribute collections are never Nothing, so the
                                    ' attribute text always starts with ";"; each attribute adds
                                    ' "!" name "<" value, giving ";!xml:lang<x-default" for one
                                    ' language attribute and just ";" for none.
                                    KeyText = ";"
                                    For Each Attr As XmlAttribute In xnChild.Attributes
                                        KeyText &= "!" & Attr.Name & "<" & Attr.Value
                                    Next
                                End If
                                Dim Key As New Key(Basis & ")" & Count.ToString & "(", xnChild.FirstChild.Value, Type & "%" & KeyText)
                                Key.Tag = xnChild.FirstChild
                                Schnittmuster.KeyAdd(Key)
                            Else
                                ' Section switching is turned off so the keys of the nested
                                ' structure stay in the container's section.
                                For Each rdfNode As XmlNode In xnChild.ChildNodes
                                    Refresh(rdfNode, Basis & ")" & Count.ToString & "(", False)
                                Next
                            End If
                        ElseIf xnChild.Attributes IsNot Nothing Then
                            ' An empty item with attributes: an attribute named rdf:li supplies a
                            ' value, and every other attribute becomes its own key.
                            Dim Attributes As New List(Of String)
                            Dim AttributeValue As String = ""
                            Dim Found As Boolean = False

                            ' Attributes are visited in document order, so an rdf:li attribute
                            ' only reaches the comment of the attributes that follow it.
                            For Each Attr As XmlAttribute In xnChild.Attributes
                                If Attr.Name = Item Then
                                    AttributeValue = Attr.Value
                                Else
                                    Found = True
                                    ' Key names have the form base ")" index, a marker and the
                                    ' attribute name; for Bags with an rdf:li value the comment
                                    ' ends in ")" value "(", for example "Bag%)red(".
                                    Dim Key As New Key(Basis & ")" & Count.ToString & "+į" & Attr.Name, Attr.Value, Type & "%" & CStr(IIf(Type = Type_Bag AndAlso AttributeValue.Length > 0, ")" & AttributeValue & "(", "")))
                                    Key.Tag = Attr
                                    Schnittmuster.KeyAdd(Key)
                                End If
                            Next
                            ' A Bag item that has only an rdf:li attribute still gets a
                            ' placeholder key with an empty value, so the value survives in the
                            ' key comment.
                            If Type = Type_Bag _
                                    AndAlso AttributeValue.Length > 0 AndAlso Not Found Then
                                Dim Key As New Key(Basis & "+ĲȨ", "", Type & "%" & CStr(IIf(Type = Type_Bag AndAlso AttributeValue.Length > 0, ")" & AttributeValue & "(", "")))
                                Schnittmuster.KeyAdd(Key)
                            End If
                        End If
                    End If
                    ' Incremented for every child, keys or not, so indexes match child positions.
                    Count += 1
                Next
            End If
        End Sub

        Private Sub AddElement(ByVal xmpNode As XmlNode, ByVal NewName As String)
            Dim newNode As XmlNode = _XMP.CreateElement(NewName)

            'Attribute kopieren:
            If xmpNode.Attributes IsNot Nothing Then
                For Each Attr As XmlAttribute In xmpNode.Attributes
                    newNode.Attributes.Append(CType(Attr.CloneNode(True), XmlAttribute))
                Next
            End If
            If xmpNode.ChildNodes IsNot Nothing Then
                For Each xnChild As XmlNode In xmpNode.ChildNodes
                    newNode.AppendChild(xnChild)
                Next
            End If
        End Sub
#End Region

#Region "XMP Definitions"
        <DebuggerDisplay("XMPDefinitionBag: Name={Name}, Url={Url}")>
        Public Class XMPDefinitionsBag
            ''' <summary>
            ''' Filled by Definitions from a declaration attribute: Definition is its qualified name
            ''' such as "xmlns:dc", Prefix its local name "dc" and Uri its value.
            ''' </summary>
            Public Definition As String
            Public Prefix As String
            Public Uri As String
        End Class

        ''' <summary>
        ''' Returns a list of all available XMP Definitions in the <see cref="Document" />
        ''' with <see cref="XMPDefinitionsBag" />
        ''' </summary>
        ''' <returns>List(Of <see cref="XMPDefinitionsBag" />)</returns>
        ''' <remarks>For each XMP Definition a <see cref="XMPDefinitionsBag" />
        ''' will be generated. This includes the aliases.</remarks>
        Public Function Definitions() As List(Of XMPDefinitionsBag)
            ' Collects every namespace declaration on every rdf:RDF element, aliases included, in
            ' document order; an exception ends the scan and returns what was collected up to
            ' then.
            Dim retList As New List(Of XMPDefinitionsBag)

            Try
                ' Only rdf:RDF elements are read here, while HasDefinition looks at
                ' rdf:Description elements, so the two can disagree about the same prefix.
                Dim rdfNodes As XmlNodeList = _XMP.GetElementsByTagName(XMPMetaToolKit)
                For Each rdfNode As XmlNode In rdfNodes
                    If rdfNode.Attributes Is Nothing Then
                        Continue For
                    Else
                        For Each Attr As XmlAttribute In rdfNode.Attributes
                            ' The prefix is compared exactly here, while Refresh compares it
                            ' without regard to case.
                            If Attr.Prefix = Prefix_ini Then
                                retList.Add(New XMPDefinitionsBag() With {.Definition = Attr.Name, .Uri = Attr.Value, .Prefix = Attr.LocalName})
                            End If
                        Next
                    End If
                Next
            Catch

            End Try
            Return retList
        End Function

        ''' <summary>
        ''' Returns a <see cref="System.Collections.Generic.List(Of System.Xml.XmlNode)"/>, which
        ''' contains all matching child nodes and its attributes.
        ''' </summary>
        ''' <param name="prefix">Return all child nodes with the specified prefix.</param>
        ''' <returns><see cref="System.Collections.Generic.List(Of System.Xml.XmlNode)"/> which
        ''' contains all child nodes of the specified prefix.</returns>
        ''' <remarks>This method searches the child nodes of the XmpToolkit and collects all nodes with the specified prefix.
        ''' Additionally also the attributes of the description node to be checked.</remarks>
        Public Function GetElementsByPrefix(prefix As String) As List(Of XmlNode)
            ' Looks up the RDF root by its qualified name plus an attribute built from that name
            ' and the prefix, then collects its attributes and direct children with the requested
            ' prefix; deeper descendants are not included.
            Dim retVal As New List(Of XmlNode)
            Dim xmpRoot As XmlNode = GetXMPNode(XMPMetaToolKit, XMPMetaToolKit & ":" & prefix)

            If xmpRoot.Attributes IsNot Nothing Then
                For Each Attr As XmlAttribute In xmpRoot.Attributes
                    ' Attributes are returned as XmlNode too, which ImportXMP relies on when it
                    ' decides whether to append an attribute or a child.
                    If Attr.Prefix = prefix Then
                        retVal.Add(Attr)
                    End If
                Next
            End If
            ' Only direct children are checked, in document order, and they follow the attributes
            ' in the list.
            If xmpRoot.HasChildNodes Then
                For Each child As XmlNode In xmpRoot.ChildNodes
                    If child.Prefix = prefix Then
                        retVal.Add(child)
                    End If
                Next
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Checks if the XMP document contains the specified property.
        ''' </summary>
        ''' <param name="prefix">Check if the specified XMP document has the specified property.</param>
        ''' <returns>Returns a boolean value that indicates whether the XMP document includes the specified property.</returns>
        Public Overridable Function HasDefinition(prefix As String) As Boolean
            ' True as soon as any rdf:Description carries an attribute whose qualified name equals
            ' the argument, so callers pass declaration names such as "xmlns:dc" as well as plain
            ' names. The indexer returns Nothing for a missing name, which the TypeOf test treats
            ' as absent.
            If _XMP IsNot Nothing Then
                Dim rdfNodes As XmlNodeList = _XMP.GetElementsByTagName(RDFDescription)

                For Each rdfNode As XmlNode In rdfNodes
                    If rdfNode.Attributes Is Nothing Then
                        Continue For
                    Else
                        Dim attr As Object = rdfNode.Attributes(prefix)
                        If TypeOf attr Is XmlAttribute Then Return True
                    End If
                Next
            End If
            Return False
        End Function
#End Region

#Region "Auxiliary functions"
        ''' <summary>
        ''' Not derived from EventArgs; it only carries the reason for a refresh.
        ''' </summary>
        Public Class XMPRefreshEventArgs
            Public Source As RefreshSource = RefreshSource.None
        End Class

        ''' <summary>
        ''' Returns an empty string for Nothing or an empty array; otherwise the elements are joined
        ''' through ToString, so {1, 2, 3} with ", " gives "1, 2, 3".
        ''' </summary>
        Protected Shared Function Join(ByVal Values As Array, Optional ByVal Separator As String = " ") As String
            Dim sb As New System.Text.StringBuilder

            ' Both early exits return the empty builder's text.
            If Values Is Nothing Then Return sb.ToString
            If Values.Length = 0 Then Return sb.ToString
            sb.Append(Values.GetValue(0).ToString)
            For n As Integer = 1 To Values.GetUpperBound(0)
                sb.Append(Separator & Values.GetValue(n).ToString)
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The global export layout decides the form: Classic writes child elements through
        ''' FormatCRValue, Modern attributes through FormatLFValue, and any other layout writes
        ''' nothing.
        ''' </summary>
        Protected Sub FormatValue(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As Object)
            Select Case ConvertData.ExportLayout
                Case ConvertData.Layout.Classic
                    Call FormatCRValue(xmpNode, Prefix, Name, URI, Value)
                Case ConvertData.Layout.Modern
                    Call FormatLFValue(xmpNode, Prefix, Name, URI, Value)
            End Select
        End Sub

        ''' <summary>
        ''' Writes one value as an attribute of an element. An array with more than one entry is
        ''' joined with Delimiter, an empty array gives an empty attribute, and a single entry is
        ''' unwrapped; non-elements, Nothing values and empty names are ignored.
        ''' </summary>
        Protected Sub FormatLFValue(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As Object)
            Dim Attr As XmlAttribute

            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Value Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(Name) Then Exit Sub
            ' An array {"a", "b"} becomes the attribute text "a, b".
            If TypeOf Value Is Array Then
                With CType(Value, Array)
                    Select Case .Length
                        Case Is > 1
                            Value = Join(CType(Value, Array), Delimiter)
                        Case 0
                            Value = ""
                        Case 1
                            Value = .GetValue(0)
                    End Select
                End With
            End If
            ' XmlAttributeCollection.Append replaces an existing attribute of the same name, so
            ' writing a property twice keeps only the last value.
            Attr = _XMP.CreateAttribute(Prefix, Name, URI)
            Attr.Value = Value.ToString.Replace(Val_Separator, "")
            xmpNode.Attributes.Append(Attr)
        End Sub

        ''' <summary>
        ''' Writes one value as a child element with a text node. An array with more than one entry
        ''' goes to FormatBag instead, and an empty array writes nothing, unlike FormatLFValue,
        ''' which writes an empty attribute.
        ''' </summary>
        Protected Sub FormatCRValue(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As Object)
            If Value Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(Name) Then Exit Sub
            If TypeOf Value Is Array Then
                Select Case CType(Value, Array).Length
                    Case Is > 1
                        ' Value is typed Object here, so the Object overload of FormatBag is
                        ' chosen, which converts each entry with ToString.
                        FormatBag(xmpNode, Prefix, Name, URI, Value)
                        Exit Sub
                    Case 0
                        Exit Sub
                    Case 1
                        Value = CType(Value, Array).GetValue(0)
                End Select
            End If
            ' Creates a new element on every call, so calling twice for the same property gives
            ' two elements.
            With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                .AppendChild(_XMP.CreateTextNode(Value.ToString.Replace(Val_Separator, "")))
            End With
        End Sub

        ''' <summary>
        ''' Writes a single value into an rdf:Alt container whose one entry carries xml:lang
        ''' "x-default".
        ''' </summary>
        Protected Sub FormatSequence(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As String)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Value Is Nothing Then Exit Sub
            With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                ' The container is created in the RDF namespace, so it is serialized with whatever
                ' prefix the document binds to that URI.
                With .AppendChild(_XMP.CreateElement(XMPItem, _URI_Rdf))
                    With CType(.AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf)), XmlElement)
                        .SetAttribute("xml:lang", "x-default")
                        .AppendChild(_XMP.CreateTextNode(Value))
                    End With
                End With
            End With
        End Sub

        ''' <summary>
        ''' Writes a list of values with a language attribute on each item. All checks are silent:
        ''' non-elements, missing arrays, arrays of different lengths or empty arrays write nothing.
        ''' </summary>
        Protected Sub FormatSequence(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Values() As String, ByVal Types() As String, Optional ByVal Lang() As String = Nothing)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Values Is Nothing Then Exit Sub
            If Types Is Nothing Then Exit Sub
            ' Values and Types must match one-to-one; Lang may be shorter or missing.
            If Values.Length <> Types.Length Then Exit Sub
            If Values.Length = 0 Then Exit Sub
            ' ReDim Preserve keeps the given languages and adds empty entries, so the loop below
            ' can treat every missing language alike.
            If Lang Is Nothing OrElse Lang.Length < Values.Length Then
                ReDim Preserve Lang(Values.GetUpperBound(0))
            End If
            ' Without a language, the type is lower-cased in the caller's array; type "y" gets an
            ' empty language, any other its upper-cased form. Types {"Y", "de"} without Lang give
            ' {"y", "de"} and languages {"", "DE"}, written as "y," and "de,DE". Given languages
            ' other than "x-default" are upper-cased.
            For lgCount As Integer = 0 To Types.GetUpperBound(0)
                If String.IsNullOrEmpty(Lang(lgCount)) Then
                    Types(lgCount) = Types(lgCount).ToLower
                    If Types(lgCount) = "y" Then
                        Lang(lgCount) = ""
                    Else
                        Lang(lgCount) = Types(lgCount).ToUpper
                    End If
                ElseIf Lang(lgCount) <> "x-default" Then
                    Lang(lgCount) = Lang(lgCount).ToUpper
                End If
            Next
            With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                With .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                    For Count As Integer = 0 To Values.GetUpperBound(0)
                        With CType(.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                            ' The attribute joins type and language with a comma, so both appear
                            ' in one xml:lang value.
                            .SetAttribute("xml:lang", Types(Count) & "," & Lang(Count))
                            .AppendChild(_XMP.CreateTextNode(Values(Count)))
                        End With
                    Next
                End With
            End With
        End Sub

        ''' <summary>
        ''' Adds values to a bag, reusing the first element with that local name and namespace
        ''' anywhere in the document, and that element's first child as container. Values already
        ''' present are skipped: an existing "a" with values {"a", "b"} appends only "b". The
        ''' String() overload doesn't strip Val_Separator.
        ''' </summary>
        Protected Sub FormatBag(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Values() As String)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Values Is Nothing Then Exit Sub
            If Values.Length = 0 Then Exit Sub
            Dim Element As XmlNode
            ' The search covers the whole document, not only xmpNode, so the bag can grow under
            ' another parent than the one passed in.
            Dim Elements As XmlNodeList = _XMP.GetElementsByTagName(Name, URI)
            If Elements.Count > 0 Then
                Element = Elements(0)
            Else
                Element = xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
            End If
            With Element
                Dim ChildObject As XmlNode
                ' A container is created only for a new or empty element; an existing first child
                ' is used as it is.
                If Element.HasChildNodes Then
                    ChildObject = Element.ChildNodes(0)
                Else
                    ChildObject = .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                End If
                For Count As Integer = 0 To Values.GetUpperBound(0)
                    ' Empty values pass ExistBag, so they are always appended.
                    If ExistBag(ChildObject, Values(Count)) Then Continue For
                    With CType(ChildObject.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                        .AppendChild(_XMP.CreateTextNode(Values(Count)))
                    End With
                Next
            End With
        End Sub

        ''' <summary>
        ''' Object overload of FormatBag: an array adds each entry through ToString and a scalar
        ''' adds one item, skipping values already present and stripping Val_Separator from what is
        ''' written.
        ''' </summary>
        Protected Sub FormatBag(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As Object)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Value Is Nothing Then Exit Sub
            Dim Element As XmlNode
            Dim Elements As XmlNodeList = _XMP.GetElementsByTagName(Name, URI)
            If Elements.Count > 0 Then
                Element = Elements(0)
            Else
                Element = xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
            End If
            With Element
                Dim ChildObject As XmlNode
                Dim arrValue As Array

                If Element.HasChildNodes Then
                    ChildObject = Element.ChildNodes(0)
                Else
                    ChildObject = .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                End If
                ' The duplicate check compares the text before Val_Separator is removed, while the
                ' stored text has it removed.
                If TypeOf Value Is Array Then
                    arrValue = CType(Value, Array)
                    For Count As Integer = 0 To arrValue.GetUpperBound(0)
                        ' Entries are converted with ToString, so numbers and other objects are
                        ' stored in their default string form.
                        If ExistBag(ChildObject, arrValue.GetValue(Count).ToString) Then Continue For
                        With CType(ChildObject.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                            .AppendChild(_XMP.CreateTextNode(arrValue.GetValue(Count).ToString.Replace(Val_Separator, "")))
                        End With
                    Next
                ElseIf Not ExistBag(ChildObject, Value.ToString) Then
                    With CType(ChildObject.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                        .AppendChild(_XMP.CreateTextNode(Value.ToString.Replace(Val_Separator, "")))
                    End With
                End If
            End With
        End Sub

        ''' <summary>
        ''' Checks whether a container already holds an item whose first child has exactly the given
        ''' value; comparison is case-sensitive.
        ''' </summary>
        Protected Function ExistBag(ByVal xmpNode As XmlNode, ByVal Value As String) As Boolean
            ' Nothing and empty values are reported as absent, so callers always append them.
            If String.IsNullOrEmpty(Value) Then Return False

            If xmpNode.HasChildNodes Then
                For Each Child As XmlNode In xmpNode.ChildNodes
                    ' Looks only at the first child of each item, which is the text node for plain
                    ' items.
                    If Child.FirstChild.Value = Value Then Return True
                Next
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' Adds a new alternative container on every call, one item per value, in array order;
        ''' unlike FormatBag it neither reuses existing elements nor skips duplicates nor strips
        ''' Val_Separator.
        ''' </summary>
        Protected Sub FormatAlternative(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Values() As String)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Values Is Nothing Then Exit Sub
            If Values.Length = 0 Then Exit Sub
            With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                With .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                    For Count As Integer = 0 To Values.GetUpperBound(0)
                        With CType(.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                            .AppendChild(_XMP.CreateTextNode(Values(Count)))
                        End With
                    Next
                End With
            End With
        End Sub

        ''' <summary>
        ''' Object overload: an array becomes one item per entry via ToString, and any other value
        ''' one item.
        ''' </summary>
        Protected Sub FormatAlternative(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As Object)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Value Is Nothing Then Exit Sub
            ' Strings are arrays of nothing here; a String argument resolves to the String
            ' overload at compile time, so only typed arrays take this path.
            If TypeOf Value Is Array Then
                With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                    With .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                        Dim arrValue As Array = CType(Value, Array)
                        For Count As Integer = 0 To arrValue.GetUpperBound(0)
                            With CType(.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                                .AppendChild(_XMP.CreateTextNode(arrValue.GetValue(Count).ToString))
                            End With
                        Next
                    End With
                End With
            Else
                With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                    With .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                        With CType(.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                            .AppendChild(_XMP.CreateTextNode(Value.ToString()))
                        End With
                    End With
                End With
            End If
        End Sub

        ''' <summary>
        ''' Single-string form; an empty string still produces an item with an empty text node, only
        ''' Nothing writes nothing.
        ''' </summary>
        Protected Sub FormatAlternative(ByVal xmpNode As XmlNode, ByVal Prefix As String, ByVal Name As String, ByVal URI As String, ByVal Value As String)
            If xmpNode.NodeType <> XmlNodeType.Element Then Exit Sub
            If Value Is Nothing Then Exit Sub
            With xmpNode.AppendChild(_XMP.CreateElement(Prefix & Separator & Name, URI))
                With .AppendChild(_XMP.CreateElement(Prefix_Rdf, _URI_Rdf))
                    With CType(.AppendChild(_XMP.CreateElement(Item, _URI_Rdf)), XmlElement)
                        .AppendChild(_XMP.CreateTextNode(Value))
                    End With
                End With
            End With
        End Sub
#End Region

#Region "Editing XMP data."
        ''' <summary>
        ''' Lazily finds the description node that holds the properties of _Prefix_XMP, creating its
        ''' definition when no Description carries _Def_XMP. Both shared fields may be rewritten
        ''' here, which affects all instances, and the result is cached in _XMPNode.
        ''' </summary>
        Protected ReadOnly Property XMPNode As XmlNode
            Get
                ' Once found, the cached node is returned even if it has since been removed from
                ' the document.
                If _XMPNode IsNot Nothing Then Return _XMPNode
                ' A second lookup decides whether an existing node can be reused with the shared
                ' fields reset, before a new definition is created.
                If Not HasDefinition(_Def_XMP) Then
                    If HasDefinition("") Then
                        _Prefix_XMP = Prefix_XMP
                        _Def_XMP = ""
                        _XMPNode = GetXMPNode("", "")
                        Return _XMPNode
                    End If
                    ' CreateDefinition adds a Description carrying _Def_XMP with the URI, which
                    ' the lookup below then finds.
                    CreateDefinition(_Def_XMP, _URI_XMP)
                End If
                _XMPNode = GetXMPNode("", _Def_XMP)
                Return _XMPNode
            End Get
        End Property

        ''' <summary>
        ''' Builds the structure CreateDefinition needs: a root element, an RDF element under it,
        ''' the description returned by XMPNode, and then two values in the configured export
        ''' layout.
        ''' </summary>
        Protected Sub AddHeader()
            Dim Root As XmlNode = GetXMPNode("", Nothing)
            Dim xmpDescription As XmlNode
            Dim Attr As XmlAttribute
            Dim rdfRoot As XmlNode

            If Root Is Nothing Then Root = GetXMPNode("", Nothing)
            If Root Is Nothing Then
                Root = _XMP.CreateElement("y", "", "")
                _XMP.AppendChild(Root)
                Attr = _XMP.CreateAttribute("")
                Attr.Value = Application.CompanyName & "!" & Application.ProductName & " Version " & _
                    My.Application.Info.Version.ToString & " with librarie @ " & Version
                Root.Attributes.Append(Attr)
            End If
            rdfRoot = GetXMPNode("", Nothing)
            If rdfRoot Is Nothing Then
                rdfRoot = _XMP.CreateElement(Prefix_Rdf, "", _URI_Rdf)
                Root.AppendChild(rdfRoot)
            End If
            xmpDescription = XMPNode
            If GetXMPNode(_Prefix_XMP & "", Nothing) IsNot Nothing Then Exit Sub
            ' Writes the current time in XMP form and an application identifier made from company,
            ' product and version joined with "!", as child elements for Classic and as attributes
            ' for Modern.
            Select Case ConvertData.ExportLayout
                Case ConvertData.Layout.Classic
                    FormatCRValue(xmpDescription, _Prefix_XMP, "", _URI_XMP, New RenraRia.Types.UTCDateTime(Now, Nothing).XMPTime())
                    FormatCRValue(xmpDescription, _Prefix_XMP, "", _URI_XMP, Application.CompanyName & "!" & Application.ProductName & "!" & My.Application.Info.Version.ToString)
                Case ConvertData.Layout.Modern
                    FormatLFValue(xmpDescription, _Prefix_XMP, "", _URI_XMP, New RenraRia.Types.UTCDateTime(Now, Nothing).XMPTime())
                    FormatLFValue(xmpDescription, _Prefix_XMP, "", _URI_XMP, Application.CompanyName & "!" & Application.ProductName & "!" & My.Application.Info.Version.ToString)
            End Select
        End Sub

        ''' <summary>
        ''' Adds a namespace definition unless some Description already carries Prefix. Prefix is
        ''' the qualified declaration name as ImportXMP passes it, for example "xmlns:dc", so the
        ''' new Description carries xmlns:dc with the URI and later HasDefinition("xmlns:dc") finds
        ''' it.
        ''' </summary>
        Public Overridable Sub CreateDefinition(ByVal Prefix As String, ByVal URI As String)
            Dim Node As XmlNode
            Dim Exists As Boolean

            ' The loop ends only once an rdf:RDF element exists, so AddHeader has to create one.
            Do
                Node = GetXMPNode(XMPMetaToolKit, Nothing)
                If Node IsNot Nothing Then
                    Exists = HasDefinition(Prefix)
                    Exit Do
                End If
                AddHeader()
            Loop
            If Exists Then Exit Sub
            ' The new Description gets an empty rdf:about attribute before the declaration is set.
            Dim rdfNode As XmlElement = _XMP.CreateElement(Prefix_Rdf, RDFDescription, _URI_Rdf)

            FormatLFValue(rdfNode, Prefix_Rdf, RDFAbout, _URI_Rdf, "")
            ' SetAttribute with a qualified xmlns name makes the attribute a namespace declaration
            ' on the new element.
            rdfNode.SetAttribute(Prefix, URI)
            Node.AppendChild(rdfNode)
        End Sub
#End Region

#Region "Attribute management"
        ''' <summary>
        ''' Searches for an element of the XML structure of the XMP data, optionally one that has the specified attribute.
        ''' </summary>
        ''' <param name="Name">The tag name of the element.</param>
        ''' <param name="Prefix">The name of the attribute the element must have.</param>
        ''' <returns>Returns the element as <see cref="System.Xml.XmlNode" />.</returns>
        Protected Function GetXMPNode(ByVal Name As String, Optional ByVal Prefix As String = Nothing) As XmlNode
            ' Looks up elements by qualified name, for example GetXMPNode("rdf:Description",
            ' "xmlns:dc"), and returns the first one carrying that attribute; without Prefix the
            ' first element of that name is returned, and Nothing when none matches.
            If _XMP Is Nothing Then Return Nothing

            Dim xmpList As XmlNodeList = _XMP.GetElementsByTagName(Name)

            If xmpList.Count <= 0 Then Return Nothing
            ' Without an attribute filter the first element in document order wins.
            If Prefix Is Nothing Then Return xmpList(0)

            For Each toolKit As XmlNode In xmpList
                Dim tmpAttr As Object

                If toolKit.Attributes Is Nothing Then
                    Continue For
                Else
                    ' The attribute indexer returns Nothing for a missing name, which the TypeOf
                    ' test treats as not found.
                    tmpAttr = toolKit.Attributes(Prefix)
                    If TypeOf tmpAttr Is XmlAttribute Then
                        Return toolKit
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds a property on an rdf:RDF element that declares the namespace Prefix: first an
        ''' attribute Prefix:Name, then an attribute Name, and otherwise the first element named
        ''' Prefix:Name anywhere in the document. The result can therefore be an attribute or an
        ''' element.
        ''' </summary>
        Protected Function XMPNodeEx(ByVal Prefix As String, ByVal Name As String) As XmlNode
            If _XMP Is Nothing Then Return Nothing

            ' Qualified name of the declaration, for example "xmlns:dc" for Prefix "dc".
            Dim NoPrefix As String = NoPrefix_ini & Prefix
            Dim xmpList As XmlNodeList = _XMP.GetElementsByTagName(XMPMetaToolKit)

            If xmpList.Count <= 0 Then Return Nothing

            For Each toolKit As XmlNode In xmpList
                Dim tmpAttr As Object

                If toolKit.Attributes Is Nothing Then Continue For
                tmpAttr = toolKit.Attributes(NoPrefix)
                If TypeOf tmpAttr Is XmlAttribute Then
                    ' The qualified attribute name is tried before the plain one, so a prefixed
                    ' attribute wins when both exist.
                    Dim foundAttr As XmlAttribute = toolKit.Attributes(Prefix & Separator & Name)

                    If foundAttr Is Nothing Then
                        foundAttr = toolKit.Attributes(Name)
                    End If
                    If foundAttr IsNot Nothing Then
                        Return foundAttr
                    End If
                    'Not Found. Search the element tag.
                    xmpList = _XMP.GetElementsByTagName(Prefix & Separator & Name)
                    ' This fallback is reached only for an rdf:RDF element that declares the
                    ' prefix, so undeclared prefixes are never searched as elements.
                    If xmpList.Count > 0 Then
                        Return xmpList(0)
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Imports all XMP fields from another document to the current one. Overwrite any existing ones.
        ''' </summary>
        ''' <param name="Document">The document whose fields are imported.</param>
        ''' <returns>Returns True, it was successful, otherwise false.</returns>
        Public Function ImportXMP(ByVal Document As Document) As Boolean
            Dim srcDef As List(Of XMPDefinitionsBag)
            Dim target As XmlNode

            srcDef = Document.Definitions
            ' A source without declarations changes nothing and raises no event.
            If srcDef.Count = 0 Then Return False
            For Each XMPDefinitionsBag As XMPDefinitionsBag In srcDef
                Dim newPrefix As String
                Dim foundElements As XmlNodeList
                Dim srcNodes As List(Of XmlNode)

                target = Nothing
                ' Definition is the qualified declaration name, for example "xmlns:dc", which
                ' HasDefinition looks for on rdf:Description elements.
                If Not HasDefinition(XMPDefinitionsBag.Definition) Then
                    ' The xmp namespace is handled apart from the others: its nodes get the exif
                    ' prefix below when they are appended.
                    If XMPDefinitionsBag.Prefix = Prefix_XMP Then
                        If Not HasDefinition(Prefix_XMP) Then
                            CreateDefinition(Prefix_XMP, XMPDefinitionsBag.Uri)
                        End If
                        target = GetXMPNode(XMPMetaToolKit, XMPMetaToolKit)
                        newPrefix = Prefix_Exif
                    Else
                        CreateDefinition(XMPDefinitionsBag.Definition, XMPDefinitionsBag.Uri)
                        target = GetXMPNode(XMPMetaToolKit, XMPDefinitionsBag.Definition)
                        newPrefix = XMPDefinitionsBag.Prefix
                    End If
                Else
                    target = GetXMPNode(XMPMetaToolKit, XMPDefinitionsBag.Definition)
                    newPrefix = XMPDefinitionsBag.Prefix
                End If
                ' Namespaces without a usable target element are skipped, while the others are
                ' still imported.
                If target Is Nothing Then Continue For
                ' Source attributes and direct children of the source RDF root with this prefix
                ' are imported; deeper nodes come along only as part of an imported child.
                srcNodes = Document.GetElementsByPrefix(XMPDefinitionsBag.Prefix)
                For Each Node As XmlNode In srcNodes
                    ' Only elements are found by this search; a same-named attribute on the target
                    ' is replaced later by Attributes.Append, which removes an existing attribute
                    ' of the same name.
                    foundElements = _XMP.GetElementsByTagName(Node.Name)
                    'Delete all fields.
                    If foundElements.Count > 0 Then
                        ' The node list from GetElementsByTagName is live and shrinks as nodes are
                        ' removed, so it is copied into a plain list first.
                        Dim delList As New List(Of XmlNode)

                        For delNode As Integer = 0 To foundElements.Count - 1
                            delList.Add(foundElements(delNode))
                        Next
                        'Remove the choosen Fields.
                        For delNode As Integer = 0 To delList.Count - 1
                            ' Each removal goes through the INI mirror and refreshes it, so the
                            ' section lookup for the next removal sees the current document.
                            RemoveXMPNode(delList(delNode).Name)
                        Next
                    End If
                    'Add XMP NodeTree from "Node" to the Element.
                    Dim newNode As XmlNode = AddNode(Node)

                    ' A prefix can be set on an imported element or attribute, so the copied xmp
                    ' nodes are renamed to exif before they are appended.
                    If newNode.Prefix = Prefix_XMP Then newNode.Prefix = Prefix_Exif

                    ' Attributes and elements need different insertion calls; any other node type
                    ' is imported but not appended.
                    Select Case True
                        Case TypeOf Node Is XmlAttribute
                            target.Attributes.Append(CType(newNode, XmlAttribute))
                        Case TypeOf Node Is XmlElement
                            target.AppendChild(newNode)
                    End Select
                Next
            Next
            ' Raised once for the whole import rather than once per node.
            If _SuspendCounter = 0 Then RaiseEvent Changed()
            Return True
        End Function

        ''' <summary>
        ''' ImportNode makes a deep copy owned by this document; nodes from another XmlDocument
        ''' can't be appended directly.
        ''' </summary>
        Private Function AddNode(ByVal Node As XmlNode) As XmlNode
            Return _XMP.ImportNode(Node, True)
        End Function

        ''' <summary>
        ''' Returns a string with the XMP-Code.
        ''' </summary>
        ''' <param name="Optimie">To determine how the XML code should be generated.</param>
        ''' <param name="Indentation">The indentation characters used with <see cref="Optimize.Individual"/>.</param>
        ''' <returns>The XML string.</returns>
        Public Function BuildXMP(Optional ByVal Optimie As Optimize = Optimize.Default, Optional ByVal Indentation As String = vbTab) As String
            ' After this replacement, the Default case below is reached only when Control.Optimize
            ' itself is Default.
            If Optimie = Optimize.Default Then Optimie = Control.Optimize

            Dim xmpData As New StringBuilder
            Dim withPrefix As XmlNodeList = _XMP.GetElementsByTagName(XMPToolKit)
            Dim xmpChange As Boolean = False

            'Version feststellen:
            If withPrefix.Count > 0 Then xmpChange = True
            ' Documents without an x:xmpmeta element use the first rdf:Description for the toolkit
            ' attribute instead.
            If withPrefix.Count = 0 Then
                withPrefix = _XMP.GetElementsByTagName(RDFDescription)
            End If
            ' The attribute name is "x:" plus the first three letters of the element's local name
            ' plus "tk": "xmpmeta" gives "x:xmptk", "Description" gives "x:Destk". It is only
            ' updated when it already exists.
            If withPrefix.Count > 0 AndAlso withPrefix(0).Attributes(Prefix_xmptk & withPrefix(0).LocalName.Substring(0, 3) & _Prefix_Sx) IsNot Nothing Then
                withPrefix(0).Attributes(Prefix_xmptk & withPrefix(0).LocalName.Substring(0, 3) & _Prefix_Sx).Value = Application.CompanyName & "!" & _
                    Application.ProductName & " Version " & My.Application.Info.Version.ToString & " with librarie @ " & Version
            End If
            Try
                ' The default code page encoding applies to every mode except Individual, which
                ' switches to Unicode.
                Dim settings As New XmlWriterSettings With {.Encoding = System.Text.Encoding.Default}

                ' Mode to settings: CR and LF indent with tabs and write that newline, Space turns
                ' newlines into entities and doesn't indent, No and Default keep newlines as they
                ' are, and Individual uses the given indentation with entitized newlines.
                ' OptimizeIPTC has no case here and keeps the initial settings.
                Select Case Optimie
                    Case Optimize.CR
                        settings.NewLineHandling = NewLineHandling.Replace
                        settings.NewLineChars = vbCr
                        settings.Indent = True
                        settings.IndentChars = vbTab
                    Case Optimize.LF
                        settings.NewLineHandling = NewLineHandling.Replace
                        settings.NewLineChars = vbLf
                        settings.Indent = True
                        settings.IndentChars = vbTab
                    Case Optimize.Space
                        settings.NewLineHandling = NewLineHandling.Entitize
                        settings.NewLineChars = " "
                        settings.Indent = False
                        settings.IndentChars = vbTab
                    Case Optimize.No
                        settings.NewLineHandling = NewLineHandling.None
                        settings.NewLineChars = ""
                        settings.Indent = True
                        settings.IndentChars = vbTab
                    Case Optimize.Default
                        settings.NewLineHandling = NewLineHandling.None
                        settings.NewLineChars = ""
                        settings.Indent = True
                        settings.IndentChars = vbTab
                    Case Optimize.Individual
                        settings.Indent = True
                        settings.IndentChars = Indentation
                        settings.NewLineChars = ""
                        settings.NewLineHandling = NewLineHandling.Entitize
                        settings.Encoding = System.Text.Encoding.Unicode
                End Select
                ' _XMP.Save writes the whole document, XML declaration included, into the builder.
                Using Writer As XmlWriter = XmlWriter.Create(xmpData, settings)
                    _XMP.Save(Writer)
                    Writer.Close()
                End Using
                ' An empty document produces no text at all, not even the packet texts.
                If xmpData.Length = 0 Then
                    'XMP exists not.
                    Return ""
                End If
                ' Removes "x:" from every opening and closing tag in the text, including any that
                ' occur inside attribute values or text.
                If xmpChange Then
                    xmpData.Replace("<x:", "<")
                    xmpData.Replace("</x:", "</")
                End If
                ' The first 60 characters are searched for the ">" that ends the XML declaration;
                ' Remove(0, IndexOf + 1) then drops it. Without a ">" in that range, IndexOf is
                ' -1, nothing is removed and the text stays whole.
                Dim Found As String = xmpData.ToString(0, Math.Min(xmpData.Length, 60))

                ' Any failure while wrapping or trimming yields an empty string rather than an
                ' exception.
                If _hasXMPHeader Then
                    Try
                        Select Case Optimie
                            Case Optimize.OptimizeIPTC
                                ' OptimizeIPTC keeps the text as serialized; every other mode
                                ' re-encodes it as UTF-8 bytes read in the default code page, the
                                ' inverse of the repair done when loading.
                                Found = _XMPPrefix & xmpData.Remove(0, Found.IndexOf(">"c) + 1).ToString & settings.NewLineChars & _XMPPostfix
                            Case Else
                                Found = _XMPPrefix & System.Text.Encoding.Default.GetString(System.Text.Encoding.UTF8.GetBytes(xmpData.Remove(0, Found.IndexOf(">"c) + 1).ToString)) & settings.NewLineChars & _XMPPostfix
                        End Select
                    Catch
                        Found = ""
                    End Try
                Else
                    Try
                        ' With empty NewLineChars, TrimStart receives an empty character array and
                        ' then trims leading white space of any kind.
                        Found = xmpData.Remove(0, Found.IndexOf(">"c) + 1).ToString.TrimStart(settings.NewLineChars.ToCharArray)
                    Catch
                        Found = ""
                    End Try
                End If
                Return Found
            Finally
            End Try
        End Function

#End Region

#Region "TreeView"

        ''' <summary>
        ''' Rebuilds the tree from the XML under a new root node; each XML node becomes a tree node
        ''' tagged with it. The layout is suspended for the rebuild and resumed in Finally, and
        ''' expansion and scrolling errors are ignored.
        ''' </summary>
        Public Sub DrawXMLTree(ByVal View As TreeView)
            Try
                View.SuspendLayout()
                View.Nodes.Clear()
                ' The root tree node has no Tag, so the Delete handler does nothing for it and
                ' only refreshes.
                Dim rootNode As TreeNode = View.Nodes.Add("")
                DrawXMLNodes(rootNode, _XMP.ChildNodes)
                View.ShowNodeToolTips = True
                View.CollapseAll()
                Try
                    ' Searches all levels by node Name; the first match is expanded together with
                    ' all its ancestors.
                    Dim foundNodes() As TreeNode = View.Nodes.Find("", True)
                    If foundNodes.Length > 0 Then
                        rootNode = foundNodes(0)
                        rootNode.Expand()
                        Do
                            rootNode = rootNode.Parent
                            rootNode.Expand()
                        Loop While rootNode.Parent IsNot Nothing
                    End If
                Catch
                End Try
                Try
                    View.Nodes(0).EnsureVisible()
                Catch
                End Try
            Finally
                ' ResumeLayout runs even when drawing throws, so the control doesn't stay frozen.
                View.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Draws the INI mirror rather than the XML: one green node per named section, and per key
        ''' either a plain node or a node grouped by the text before "(". The key name is parsed as
        ''' name "(" index ")" rest: "list(2)/a.b" gives group "list", yellow item "2(" and leaf
        ''' "b", while "list(0)" adds its value directly under group "list".
        ''' </summary>
        Public Sub DrawItemTree(ByVal View As TreeView)
            Try
                View.SuspendLayout()
                View.Nodes.Clear()
                Dim LastIndex As Integer
                Dim ItemNode, GroupNode As TreeNode
                Dim SectionNode As TreeNode
                Dim LastName As String
                Dim NameParts() As String
                Dim Index As Integer

                For Each iniSection As INI.Section In CType(_oINI.Sections(VariantType.Array Or VariantType.Object), INI.Section())
                    ' Sections without a name, such as the INI's first section, are skipped.
                    If String.IsNullOrEmpty(iniSection.Name) Then Continue For
                    SectionNode = View.Nodes.Add(iniSection.Name)
                    ItemNode = SectionNode
                    GroupNode = Nothing
                    With SectionNode
                        .BackColor = Color.Green
                        .ForeColor = Color.White
                    End With
                    LastName = ""
                    LastIndex = 0
                    ' Keys without a name and comment-only keys are not shown.
                    For Each iniKey As INI.Key In iniSection.Keys
                        If String.IsNullOrEmpty(iniKey.Name) Then Continue For
                        If iniKey.IsCommentOnly Then Continue For
                        Dim IsPlain As Boolean = False
                        ' Splitting on "(" separates the group name from the index part; a name
                        ' without "(" gives a single part and is drawn as a plain key.
                        NameParts = iniKey.Name.Split("("c)
                        ' A repeated group name without an index is added directly under the
                        ' section, with its value as child.
                        If LastName = NameParts(0) Then
                            If NameParts.Length <= 1 Then
                                With SectionNode.Nodes.Add(iniKey.Name)
                                    .Nodes.Add(iniKey.Value)
                                End With
                                Continue For
                            End If
                        Else
                            ' LastIndex is reset to -1 for each new group so the first indexed key
                            ' always creates its item node.
                            LastIndex = -1
                            If NameParts.Length <= 1 Then
                                IsPlain = True
                            Else
                                ' The group node is remembered so later keys with the same name
                                ' and other indexes are added beneath it.
                                GroupNode = SectionNode.Nodes.Add(NameParts(0))
                                ItemNode = GroupNode
                                LastName = NameParts(0)
                            End If
                        End If
                        If Not IsPlain Then
                            Index = -1
                            ' Only a numeric index before ")" groups the key; otherwise the key
                            ' falls through to the plain drawing below.
                            If Integer.TryParse(NameParts(1).Split(")"c)(0), Index) Then
                                ' A path after the index places the key under an item node per
                                ' index; the leaf text is the part after the first "." of the
                                ' index part.
                                If NameParts(1).Contains("/") Then
                                    If LastIndex <> Index Then
                                        ItemNode = GroupNode.Nodes.Add(CStr(Index) & "(")
                                        ItemNode.BackColor = Color.Yellow
                                        LastIndex = Index
                                        With ItemNode.Parent
                                            .BackColor = Color.Orange
                                            .ToolTipText = iniKey.Comment & vbCr & NameParts(0)
                                        End With
                                    End If
                                    ' Each leaf shows the key's comment, name and value as tooltip
                                    ' and its value as child node.
                                    With ItemNode.Nodes.Add(NameParts(1).Split("."c)(1))
                                        .ToolTipText = iniKey.Comment & vbCr & iniKey.Name & vbCr & iniKey.Value
                                        .Nodes.Add(iniKey.Value)
                                    End With
                                Else
                                    ' Without a path, the value is added directly to the group,
                                    ' which is colored orange to mark a container.
                                    With GroupNode.Nodes.Add(iniKey.Value).Parent
                                        .BackColor = Color.Orange
                                        .ToolTipText = iniKey.Comment & vbCr & iniKey.Name & vbCr & iniKey.Value
                                    End With
                                End If
                                Continue For
                            End If
                        End If
                        ' Plain keys end any current group, so a later indexed key starts a new
                        ' one.
                        ItemNode = SectionNode
                        GroupNode = Nothing
                        With SectionNode.Nodes.Add(iniKey.Name)
                            .ToolTipText = iniKey.Comment & vbCr & iniKey.Name & vbCr & iniKey.Value
                            .Nodes.Add(iniKey.Value)
                            .Collapse()
                            Select Case iniKey.Comment.Split(" "c)(0)
                                Case ""
                                    .BackColor = Color.Gold
                                Case ""
                                    .BackColor = _AttributeColor
                                Case ""
                                    .BackColor = Color.DarkBlue
                                    .ForeColor = Color.White
                            End Select
                        End With
                        LastName = NameParts(0)
                    Next
                Next
                View.ShowNodeToolTips = True
            Finally
                View.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Recursively adds one tree node per XML node. The text is the node name when it has no
        ''' value, and name plus value otherwise; Tag holds the XML node and Name its qualified
        ''' name, which editing, deleting and UpdateTreeNode rely on.
        ''' </summary>
        Private Sub DrawXMLNodes(ByVal Parent As TreeNode, ByVal Nodes As XmlNodeList)
            For Each xmlItem As XmlNode In Nodes
                Dim viewNode As TreeNode
                Dim NodeText As String = xmlItem.Value
                Dim AttributeText As String

                ' Select Case True runs only the first matching case, so a node without a value
                ' always shows its name.
                Select Case True
                    Case String.IsNullOrEmpty(NodeText)
                        NodeText = xmlItem.Name
                    Case xmlItem.Name = ""
                        'Keep the value only.
                    Case Else
                        NodeText = xmlItem.Name & "" & NodeText
                End Select
                ' Tree and XML keep the same order because nodes are added in document order.
                viewNode = Parent.Nodes.Add(NodeText)
                ' The Tag is the link back to the XML; the editors and the Delete handler read or
                ' write the node through it.
                viewNode.Tag = xmlItem
                viewNode.Name = xmlItem.Name
                If xmlItem.Attributes IsNot Nothing Then
                    AttributeText = ""
                    For Each Attr As XmlAttribute In xmlItem.Attributes
                        If Attr.Prefix = Prefix_ini Then
                            AttributeText = AttributeText & "" & Attr.LocalName
                        End If
                        ' Attributes are shown as "name<value" children in _AttributeColor;
                        ' TreeViewAfterLabelEdit splits on this "<" and recognizes attributes by
                        ' the color.
                        With viewNode.Nodes.Add(Attr.Name & "<" & Attr.Value)
                            .Tag = Attr
                            .BackColor = _AttributeColor
                        End With
                    Next
                    If Not String.IsNullOrEmpty(AttributeText) Then
                        viewNode.Text = viewNode.Text & "" & Mid(AttributeText, 3) & "("
                    End If
                End If
                ' Children are drawn beneath their node, attributes first, then child nodes.
                If xmlItem.HasChildNodes Then DrawXMLNodes(viewNode, xmlItem.ChildNodes)
            Next
        End Sub

        ''' <summary>
        ''' Classifies a string value by its characters and returns a typed value: date kinds set
        ''' ResultType, a value such as "10.0/4" becomes a fraction from 10 and 4, "true" or "false"
        ''' in any case becomes a Boolean, and geo values become a GeoCoordinate. When nothing
        ''' matches the string itself is returned, and Nothing returns Nothing.
        ''' </summary>
        Public Shared Function GenerateCheckedValue(ByVal Value As String, Optional ByRef ResultType As Object = Nothing) As Object
            If Value Is Nothing Then Return Nothing

            Dim IsArray As Boolean
            Dim hasSemicolon As Boolean = Value.Contains(";")
            Dim hasMinus As Boolean
            Dim hasComma As Boolean = Value.Contains(",")
            hasMinus = Value.Contains("-")
            Dim hasSlash As Boolean = Value.Contains("/")
            Dim IsDateTime As Boolean
            Dim hasU As Boolean = Value.Contains("U")
            Dim hasZone As Boolean
            Dim endsBracket As Boolean = Value.EndsWith("[")
            IsDateTime = Value.Contains(".")
            IsArray = Value.EndsWith("O") OrElse Value.EndsWith("V") OrElse Value.EndsWith("R") OrElse Value.EndsWith("D")
            hasZone = False
            Dim cValue As Object
            Dim DayValue, DateTimeValue As DateTime
            Dim Zone As String
            Dim DateValue As DateTime
            Dim Temp() As String
            Dim Number() As Long

            ' Only the first matching case runs; if its inner parse fails, the later cases are not
            ' tried and the original string is returned.
            Select Case True
                ' A value ending in "[" that contains a comma and a semicolon and that IsDate
                ' accepts is parsed without a trailing "Z".
                Case endsBracket AndAlso hasComma AndAlso hasSemicolon
                    If IsDate(Value) Then
                        If DateTime.TryParse(Value.TrimEnd("Z"c), DayValue) Then
                            ResultType = RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPDateTimeZ
                            Return DayValue
                        End If
                    End If
                ' The last six characters are a zone suffix when they start with "," or "*", have
                ' ":" at position 3 and digits at 1 to 2 and 4 to 5, as in "*05:30"; the suffix is
                ' cut off before parsing and passed on with the date.
                Case hasU AndAlso hasComma AndAlso hasSemicolon
                    Zone = Right(Value, 6)
                    If Zone.StartsWith(",") OrElse Zone.StartsWith("*") Then
                        If Zone.IndexOf(":"c) = 3 AndAlso _
                            IsNumeric(Zone.Substring(1, 2)) AndAlso _
                            IsNumeric(Zone.Substring(4, 2)) Then

                            Value = Value.Substring(0, Value.Length - 6)
                            hasZone = True
                        End If
                    End If
                    ' With a zone, the result is a UTCDateTime carrying the zone text; without
                    ' one, a plain DateTime.
                    If DateTime.TryParse(Value, DateTimeValue) Then
                        If hasZone Then
                            ResultType = RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPFull
                            Return New RenraRia.Types.UTCDateTime(DateTimeValue, Zone)
                        End If
                        ResultType = RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPDateTime
                        Return DateTimeValue
                    End If
                ' Ten characters with hyphens at positions 4 and 7 return only the date part of
                ' the parsed value as a string in the current culture's format.
                Case hasComma AndAlso Value.Length = 10 AndAlso _
                    Value.IndexOf("-"c) = 4 AndAlso Value.LastIndexOf("-"c) = 7
                    If DateTime.TryParse(Value, DateValue) Then
                        ResultType = RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPDate
                        Return DateValue.Date.ToString.Split(" "c)(0)
                    End If
                ' Requires a "." somewhere and a numeric part before "/"; both parts of a two-part
                ' split are converted with CLng, which rounds decimals.
                Case IsDateTime AndAlso IsNumeric(Value.Split("/"c)(0))
                    Temp = Value.Split("/"c)
                    If Temp.Length = 2 AndAlso IsNumeric(Temp(0)) AndAlso IsNumeric(Temp(1)) Then
                        Number = New Long(1) {}
                        Number(0) = CLng(Temp(0))
                        Number(1) = CLng(Temp(1))
                        ' A negative numerator or denominator gives a signed fraction, otherwise
                        ' an unsigned one; both are reduced.
                        If Math.Sign(Number(0)) = -1 OrElse Math.Sign(Number(1)) = -1 Then
                            'Display all negative values as signed.
                            Return New RenraRia.Types.Bruch_INT(CInt(Number(0)), CInt(Number(1))).ReducedFraction
                        Else
                            'Display all positive values as unsigned.
                            Return New RenraRia.Types.Bruch_UINT(CUInt(Number(0)), CUInt(Number(1))).ReducedFraction
                        End If
                    End If
                ' String.Compare with ignoreCase True accepts "TRUE", "true" and so on.
                Case String.Compare(Value, Boolean.TrueString, True) = 0
                    Return True
                Case String.Compare(Value, Boolean.FalseString, True) = 0
                    Return False
                ' If FromXMPValue throws for a value that IsXMPValue accepted, the original string
                ' is returned.
                Case RenraRia.Types.GeoCoordinate.IsXMPValue(Value)
                    Try
                        cValue = RenraRia.Types.GeoCoordinate.FromXMPValue(Value)
                    Catch ex As Exception
                        Return Value
                    End Try
                    Return cValue
            End Select
            ' Reached both when no case matched and when a matching case's inner parse failed.
            Return Value
        End Function

        ''' <summary>
        ''' Keeps the tree and the INI mirror in step with a changed XML value and then raises
        ''' Changed and NodeChanged. Suspension or internal work ends it at once.
        ''' </summary>
        Private Sub OnXMPNodeChanged(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs) Handles _XMP.NodeChanged
            If _SuspendCounter <> 0 Then Exit Sub
            If _Intern Then Exit Sub

            Dim changedNode As XmlNode = e.Node
            Dim checkNode As XmlNode
            Dim sectionName As String

            ' Editing an attribute changes its text child; the attribute is what tree nodes and
            ' keys are tagged with, so the search continues with it.
            If changedNode.NodeType = XmlNodeType.Text AndAlso changedNode.ParentNode IsNot Nothing _
                    AndAlso changedNode.ParentNode.NodeType = XmlNodeType.Attribute Then
                changedNode = changedNode.ParentNode
            End If
            ' The first tree node tagged with the changed node gets its text updated.
            If _TreeView IsNot Nothing Then
                For Each viewNode As TreeNode In _TreeView.Nodes
                    If UpdateTreeNode(viewNode, changedNode) Then Exit For
                Next
            End If
            ' The section is the first prefix found walking upward, with the rdf prefix of an
            ' ancestor skipped; a dc:format attribute on a Description resolves to section "dc".
            sectionName = changedNode.Prefix
            checkNode = changedNode
            Do While String.IsNullOrEmpty(sectionName)
                checkNode = checkNode.ParentNode
                If checkNode Is Nothing Then Exit Do
                sectionName = checkNode.Prefix
                ' The rdf prefix of a Description ancestor is skipped, so the walk continues
                ' upward instead of selecting the rdf section, which Refresh deletes.
                If sectionName = Prefix_Rdf Then sectionName = ""
            Loop
            If Not String.IsNullOrEmpty(sectionName) AndAlso _oINI.SectionExists(sectionName) Then
                Dim changedSection As INI.Section = _oINI.Item(sectionName, True)
                If changedSection IsNot Nothing Then
                    For Each changedKey As INI.Key In changedSection.Keys
                        ' Keys are matched by Tag reference; only the first match in the section
                        ' is updated, with the value of the node the event reported.
                        If changedKey.Tag Is changedNode Then
                            changedKey.Value = e.Node.Value
                            Exit For
                        End If
                    Next
                End If
            End If
            If _SuspendCounter = 0 Then
                RaiseEvent Changed()
                RaiseEvent NodeChanged(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' Depth-first search for the tree node whose Tag is the changed XML node; True stops the
        ''' search at the first match.
        ''' </summary>
        Private Function UpdateTreeNode(ByVal viewNode As TreeNode, ByVal changedNode As XmlNode) As Boolean
            If viewNode.Tag Is changedNode Then
                viewNode.TreeView.SuspendLayout()
                Dim nodeText As String
                ' Attributes get the same "name<value" text that DrawXMLNodes writes; other nodes
                ' get their value only.
                If changedNode.NodeType = XmlNodeType.Attribute Then
                    nodeText = changedNode.Name & "<" & changedNode.Value
                Else
                    nodeText = changedNode.Value
                End If
                If nodeText <> viewNode.Text Then viewNode.Text = nodeText
                viewNode.TreeView.ResumeLayout()
                Return True
            End If
            ' Children are searched in order, so the first tagged node found wins.
            For Each childNode As TreeNode In viewNode.Nodes
                If UpdateTreeNode(childNode, changedNode) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' An insertion made from outside the class rebuilds the mirror and the tree before Changed
        ''' and NodeInserted are raised.
        ''' </summary>
        Private Sub OnXMPNodeInserted(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs) Handles _XMP.NodeInserted
            If _SuspendCounter <> 0 OrElse _Intern Then Exit Sub
            ' Refresh also redraws an attached tree, and the tree is then drawn once more in the
            ' next line.
            Call Refresh(RefreshSource.NodeInserted)
            If _TreeView IsNot Nothing Then DrawXMLTree(_TreeView)
            If _SuspendCounter = 0 Then
                RaiseEvent Changed()
                RaiseEvent NodeInserted(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' A removal made from outside the class rebuilds the mirror and the tree before Changed
        ''' and NodeRemoved are raised; RemoveXMPNode and RemoveSection get here too unless events
        ''' are suspended.
        ''' </summary>
        Private Sub OnXMPNodeRemoved(ByVal sender As Object, ByVal e As XmlNodeChangedEventArgs) Handles _XMP.NodeRemoved
            If _SuspendCounter <> 0 OrElse _Intern Then Exit Sub
            Call Refresh(RefreshSource.NodeRemoved)
            If _TreeView IsNot Nothing Then DrawXMLTree(_TreeView)
            If _SuspendCounter = 0 Then
                RaiseEvent Changed()
                RaiseEvent NodeRemoved(sender, e)
            End If
        End Sub

        ''' <summary>
        ''' Sets the highlighting of a changed node.
        ''' </summary>
        ''' <param name="controlItem">The node to be modified.</param>
        Private Sub TreeViewBold(ByVal controlItem As TreeNode)
            ' Marks an edited tree node bold: the node's own font, or else the tree's font, is
            ' replaced by a new bold Font on every call.
            If controlItem Is Nothing Then Exit Sub
            Try
                controlItem.TreeView.SuspendLayout()
                Dim currentFont As Font = controlItem.NodeFont

                If currentFont Is Nothing Then currentFont = controlItem.TreeView.Font
                controlItem.NodeFont = New Font(currentFont, FontStyle.Bold)
            Finally
                controlItem.TreeView.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Writes an edited label back to the tagged XML node. A label of Nothing means the edit
        ''' was left without change and is cancelled.
        ''' </summary>
        Private Sub TreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles _TreeView.AfterLabelEdit
            If e.Label Is Nothing Then
                e.CancelEdit = True
                Exit Sub
            End If

            Dim node As XmlNode = CType(e.Node.Tag, XmlNode)
            ' Attribute nodes are recognized only by their back color, so any other node drawn in
            ' _AttributeColor is also treated as an attribute.
            Dim isAttribute As Boolean = e.Node.BackColor = _AttributeColor

            If isAttribute Then
                ' Splits into at most two parts at the first "<", so further "<" characters stay
                ' in the value part.
                Dim sData() As String = Split(e.Label, "<", 2)
                Select Case True
                    Case sData Is Nothing
                        'Error in the label format.
                        e.CancelEdit = True
                        Exit Sub
                    Case sData.Length = 0
                        'Clear the attribute value.
                        e.CancelEdit = True
                        TreeViewBold(e.Node)
                        e.Node.Text = Split(e.Node.Text, "<", 2)(0) & "<"
                        If String.IsNullOrEmpty(node.Value) Then Exit Sub
                        node.Value = ""
                        Exit Sub
                    ' A label without "<" is the new value: the node text is rebuilt as the old
                    ' name, "<" and the label, and the attribute value is set when it differs.
                    Case sData.Length = 1
                        e.CancelEdit = True
                        TreeViewBold(e.Node)
                        e.Node.Text = Split(e.Node.Text, "<", 2)(0) & "<" & e.Label
                        If node.Value = e.Label Then Exit Sub
                        node.Value = e.Label
                        Exit Sub
                    ' A label "dc:format<image/png" sets the value to "image/png"; the name part
                    ' is ignored, so attributes can't be renamed here.
                    Case sData.Length = 2
                        e.CancelEdit = True
                        TreeViewBold(e.Node)
                        If node.Value = sData(1) Then Exit Sub
                        e.Node.Text = Split(e.Node.Text, "<", 2)(0) & "<" & sData(1)
                        node.Value = sData(1)
                        Exit Sub
                End Select
            Else
                ' For other nodes the label is assigned directly as the node's value; the
                ' XmlDocument then raises its change events, which the handlers above process.
                TreeViewBold(e.Node)
                If e.Label = node.Value Then Exit Sub
                node.Value = e.Label
            End If
        End Sub

        ''' <summary>
        ''' Opens a specialised editor for values that GenerateCheckedValue recognizes: date kinds
        ''' get a WPDateTimePicker, GeoCoordinate a GeoField and Bruch a RationalField. Other values
        ''' use the normal label editor, and nodes without an XmlNode tag can't be edited.
        ''' </summary>
        Private Sub TreeViewBeforeLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles _TreeView.BeforeLabelEdit
            Dim node As XmlNode

            node = TryCast(e.Node.Tag, XmlNode)
            ' Tree nodes without an XML node, such as the root, are never editable.
            If node Is Nothing Then
                e.CancelEdit = True
                Exit Sub

            Else
                Dim ResultType As Object = Nothing
                ' The value is classified once, and the result type picks the editor below.
                Dim Val As Object = GenerateCheckedValue(CType(e.Node.Tag, XmlNode).Value, ResultType)

                ' For each editor, the built-in label edit is cancelled and the control is placed
                ' on the node; Top + ((nodeHeight - editorHeight) >> 1) centers it, so a 20 pixel
                ' row and a 16 pixel editor give Top + 2.
                Select Case True
                    Case TypeOf ResultType Is RenraRia.Dialog.Routinen.TimeBasics.DateTimeType
                        e.CancelEdit = True
                        e.Node.EnsureVisible()
                        _TreeViewDateTimeEdit = New WPDateTimePicker
                        With _TreeViewDateTimeEdit
                            .Tag = e.Node
                            .BorderStyle = BorderStyle.FixedSingle
                            .Height = 16
                            _TreeViewDateTime_TimeFormat = CType(ResultType, RenraRia.Dialog.Routinen.TimeBasics.DateTimeType)
                            _TreeViewDateTimeEdit(_TreeViewDateTime_TimeFormat) = CType(e.Node.Tag, XmlNode).Value

                            With .GMTControl
                                .MaxDropDownItems = 8
                                .DropDownAutoSize = True
                            End With

                            _TreeView.Controls.Add(_TreeViewDateTimeEdit)
                            'Positioniert den Editor in der Zeile, und zwar an der selben Stelle, an der sich der Zeilentext befindet.
                            .Location = e.Node.Bounds.Location
                            'Zentriert den Editor Senkrecht.
                            .Top = .Top + ((e.Node.Bounds.Height - .Height) >> 1)
                            ' The current draw mode is saved and OwnerDrawAll set, so
                            ' TreeViewOwnerDrawEditor sees every node draw while the editor is
                            ' open; the Leave handler restores the saved mode.
                            _TreeViewOwnerDraw = _TreeView.DrawMode
                            _TreeView.DrawMode = TreeViewDrawMode.OwnerDrawAll
                            _TreeViewEditBounds = e.Node.Bounds
                            .Focus()
                        End With

                    ' Geo values are recognized by the returned object, not by ResultType.
                    Case TypeOf Val Is RenraRia.Types.GeoCoordinate
                        e.CancelEdit = True
                        e.Node.EnsureVisible()
                        _TreeViewGeoEdit = New GeoField()
                        _TreeViewGeoEdit.Button.UserResize = New Size(-2, -2)
                        With _TreeViewGeoEdit
                            .Tag = e.Node
                            .BorderStyle = BorderStyle.FixedSingle
                            .Value = CType(Val, RenraRia.Types.GeoCoordinate)
                            _TreeView.Controls.Add(_TreeViewGeoEdit)
                            'Positioniert den Editor in der Zeile, und zwar an der selben Stelle, an der sich der Zeilentext befindet.
                            .Location = e.Node.Bounds.Location
                            'Zentriert den Editor Senkrecht.
                            .Top = .Top + ((e.Node.Bounds.Height - .Height) >> 1)
                            _TreeViewOwnerDraw = _TreeView.DrawMode
                            _TreeView.DrawMode = TreeViewDrawMode.OwnerDrawAll
                            _TreeViewEditBounds = e.Node.Bounds
                            .Focus()
                        End With

                    ' Fraction values are also recognized by the returned object.
                    Case TypeOf Val Is RenraRia.Types.Bruch
                        e.CancelEdit = True
                        e.Node.EnsureVisible()
                        _TreeViewRationalEdit = New RationalField()
                        _TreeViewRationalEdit.Button.UserResize = New Size(-2, -2)
                        With _TreeViewRationalEdit
                            .Tag = e.Node
                            .BorderStyle = BorderStyle.FixedSingle
                            .Value = CType(Val, RenraRia.Types.Bruch)
                            _TreeView.Controls.Add(_TreeViewRationalEdit)
                            'Positioniert den Editor in der Zeile, und zwar an der selben Stelle, an der sich der Zeilentext befindet.
                            .Location = e.Node.Bounds.Location
                            'Zentriert den Editor Senkrecht.
                            .Top = .Top + ((e.Node.Bounds.Height - .Height) >> 1)
                            _TreeViewOwnerDraw = _TreeView.DrawMode
                            _TreeView.DrawMode = TreeViewDrawMode.OwnerDrawAll
                            _TreeViewEditBounds = e.Node.Bounds
                            .Focus()
                        End With

                    Case Else
                        'Nothing to do here.
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Enter or F2 starts label editing on the selected node unless the document is read-only,
        ''' and the context menu key opens the menu below the selected node.
        ''' </summary>
        Private Sub TreeViewOnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _TreeView.KeyDown
            Dim selectNode As TreeNode
            Dim editPosition As Point
            Select Case e.KeyData
                ' The key is consumed only when editing is allowed, so in read-only mode Enter
                ' keeps its default behavior.
                Case Keys.Enter, Keys.F2
                    ' Nodes that are already being edited are not restarted.
                    If Not _ReadOnly Then
                        selectNode = _TreeView.SelectedNode
                        If selectNode IsNot Nothing AndAlso Not selectNode.IsEditing Then
                            selectNode.BeginEdit()
                        End If
                        e.Handled = True
                        e.SuppressKeyPress = True
                    End If
                ' The menu is placed at the left edge of the node, one row lower: a node at (40,
                ' 60) with height 18 opens it at (40, 78) in tree coordinates.
                Case Keys.Apps
                    With _TreeView
                        If .SelectedNode IsNot Nothing Then
                            With .SelectedNode
                                .EnsureVisible()
                                editPosition = .Bounds.Location
                                ' The tree node is passed to the click handler through the menu's
                                ' Tag.
                                editPosition.Offset(0, .Bounds.Height)
                            End With
                            _TreeViewContextMenu.Tag = .SelectedNode
                            _TreeViewContextMenu.Show(_TreeView.PointToScreen(editPosition))
                        End If
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' At most one editor of each kind exists; each is created in TreeViewBeforeLabelEdit and
        ''' set back to Nothing in its Leave handler.
        ''' </summary>
        Private WithEvents _TreeViewGeoEdit As GeoField
        Private WithEvents _TreeViewRationalEdit As RationalField
        Private WithEvents _TreeViewDateTimeEdit As WPDateTimePicker
        ''' <summary>
        ''' Format used both to fill the picker and to read its value back into the XML node.
        ''' </summary>
        Private _TreeViewDateTime_TimeFormat As RenraRia.Dialog.Routinen.TimeBasics.DateTimeType
        ''' <summary>
        ''' Draw mode saved before an editor switches to OwnerDrawAll; restored when the editor
        ''' loses focus.
        ''' </summary>
        Private _TreeViewOwnerDraw As TreeViewDrawMode
        ''' <summary>
        ''' Node bounds at the time the editor opened; TreeViewOwnerDrawEditor compares them against
        ''' the current bounds to notice scrolling.
        ''' </summary>
        Private _TreeViewEditBounds As Rectangle
        ''' <summary>
        ''' Created once with the instance; SetMenu fills its items each time a TreeView is
        ''' attached.
        ''' </summary>
        Private WithEvents _TreeViewContextMenu As New ContextMenuStrip

        ''' <summary>
        ''' A right click opens the context menu for the node under the cursor, at the cursor;
        ''' clicks beside all nodes do nothing.
        ''' </summary>
        Private Sub TreeViewMouseDown(sender As Object, e As MouseEventArgs) Handles _TreeView.MouseDown
            Dim node As TreeNode

            If e.Button = MouseButtons.Right Then
                node = _TreeView.GetNodeAt(e.X, e.Y)
                If node IsNot Nothing Then
                    _TreeViewContextMenu.Tag = node
                    _TreeViewContextMenu.Show(_TreeView.PointToScreen(New Point(e.X, e.Y)))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles the Delete entry: removes the XML node or attribute behind the clicked tree node
        ''' with events suspended, then refreshes once.
        ''' </summary>
        Private Sub TreeViewContextMenuClickEvent(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles _TreeViewContextMenu.ItemClicked
            Dim ctxNode As TreeNode
            Dim xmpNode, newXmpNode As XmlNode

            ' The menu is closed and its Tag cleared first, so a second click can't act on the
            ' same node.
            _TreeViewContextMenu.Close()
            Select Case e.ClickedItem.Name
                Case "Delete"
                    ctxNode = TryCast(_TreeViewContextMenu.Tag, TreeNode)
                    If ctxNode Is Nothing Then Exit Sub
                    _TreeViewContextMenu.Tag = Nothing
                    Try
                        ' While suspended, OnXMPNodeRemoved neither refreshes nor raises events,
                        ' so the single Refresh after ResumeEvents does all the rebuilding.
                        SuspendEvents()

                        ' A tree node named Attribute is replaced by its parent before the XML
                        ' node is read.
                        If ctxNode.Name = Attribute Then
                            ctxNode = ctxNode.Parent
                        End If
                        xmpNode = CType(ctxNode.Tag, XmlNode)
                        If xmpNode Is Nothing Then Exit Try
                        ' An attribute is removed by name from the element of the parent tree
                        ' node; any other node is removed from its parent document or element.
                        Select Case xmpNode.NodeType
                            Case XmlNodeType.Attribute
                                ctxNode = ctxNode.Parent
                                ' DrawXMLNodes tags each attribute's parent tree node with the
                                ' owning element, which makes this cast hold for attributes drawn
                                ' there.
                                CType(ctxNode.Tag, XmlElement).RemoveAttribute(xmpNode.Name)
                                If _SuspendCounter = 0 Then RaiseEvent Changed()
                            Case Else
                                ' A node without a parent can't be removed and is left as it is.
                                newXmpNode = xmpNode.ParentNode
                                Select Case True
                                    Case newXmpNode Is Nothing
                                        'To nothing!
                                    Case newXmpNode.NodeType = XmlNodeType.Document
                                        CType(newXmpNode, XmlDocument).RemoveChild(xmpNode)
                                        If _SuspendCounter = 0 Then RaiseEvent Changed()
                                    Case newXmpNode.NodeType = XmlNodeType.Element
                                        CType(xmpNode.ParentNode, XmlElement).RemoveChild(xmpNode)
                                        If _SuspendCounter = 0 Then RaiseEvent Changed()
                                    Case newXmpNode.NodeType = XmlNodeType.Comment
                                        CType(xmpNode.ParentNode, XmlComment).RemoveChild(xmpNode)
                                        If _SuspendCounter = 0 Then RaiseEvent Changed()
                                End Select
                        End Select
                    Finally
                        ResumeEvents()
                    End Try
                    ' Runs after the Finally block, so the mirror and the tree are rebuilt even
                    ' when there was nothing to delete.
                    Call Refresh(RefreshSource.RemoveXMPNode)
            End Select
        End Sub

        ''' <summary>
        ''' Abort only hides the picker; removing and disposing it is left to the Leave handler.
        ''' </summary>
        Private Sub TreeViewEditEndEvent(ByVal sender As System.Windows.Forms.Control) Handles _TreeViewDateTimeEdit.AbortEdit
            With CType(sender, WPDateTimePicker)
                .Hide()
            End With
        End Sub

        ''' <summary>
        ''' Runs when the picker loses focus: it restores the draw mode, removes the picker from the
        ''' tree, disposes it and clears the field, so the next edit creates a new one.
        ''' </summary>
        Private Sub TreeViewEditCompleteEvent(sender As Object, e As EventArgs) Handles _TreeViewDateTimeEdit.Leave
            Dim treeNode As TreeNode

            ' Restored first so the tree is drawn normally again once the editor is gone.
            _TreeView.DrawMode = _TreeViewOwnerDraw
            treeNode = TryCast(_TreeViewDateTimeEdit.Tag, TreeNode)
            If treeNode IsNot Nothing Then
                treeNode.Text = treeNode.Text
            End If
            ' Removed from the tree's controls before disposal so the tree no longer holds the
            ' disposed control.
            _TreeView.Controls.Remove(_TreeViewDateTimeEdit)
            With CType(sender, WPDateTimePicker)
                .Dispose()
            End With
            _TreeViewDateTimeEdit = Nothing
        End Sub

        ''' <summary>
        ''' Writes the picked value, formatted for the date kind chosen when editing began, into the
        ''' XML node behind the edited tree node; the document's change events then update the
        ''' mirror.
        ''' </summary>
        Private Sub TreeViewEditValueEvent(sender As Object) Handles _TreeViewDateTimeEdit.ValueChanged
            Dim treeNode As TreeNode
            Dim picker As WPDateTimePicker = CType(sender, WPDateTimePicker)

            treeNode = TryCast(_TreeViewDateTimeEdit.Tag, TreeNode)
            If treeNode IsNot Nothing Then
                ' The indexer with the saved format reads the value in the same form it was
                ' written into the picker.
                CType(treeNode.Tag, XmlNode).Value = picker(_TreeViewDateTime_TimeFormat)
                TreeViewBold(treeNode)
            End If
            ' The picker hides after the first change; the Leave handler then cleans it up.
            picker.Hide()
        End Sub

        Private Sub TreeViewGeoEditEndEvent(ByVal sender As Object) Handles _TreeViewGeoEdit.AbortEdit
            With CType(sender, GeoField)
                .Hide()
            End With
        End Sub

        Private Sub TreeViewGeoEditCompleteEvent(sender As Object, e As EventArgs) Handles _TreeViewGeoEdit.Leave
            Dim treeNode As TreeNode

            _TreeView.DrawMode = _TreeViewOwnerDraw
            treeNode = TryCast(_TreeViewGeoEdit.Tag, TreeNode)
            If treeNode IsNot Nothing Then
                treeNode.Text = treeNode.Text
            End If
            _TreeView.Controls.Remove(_TreeViewGeoEdit)
            With CType(sender, GeoField)
                .Dispose()
            End With
            _TreeViewGeoEdit = Nothing
        End Sub

        ''' <summary>
        ''' Clears the node text, writes the coordinate in XMP form into the XML node, marks the
        ''' node bold and hides the editor.
        ''' </summary>
        Private Sub TreeViewGeoEditValueEvent(sender As Object) Handles _TreeViewGeoEdit.ValueChanged
            Dim treeNode As TreeNode

            With CType(sender, GeoField)
                treeNode = TryCast(_TreeViewGeoEdit.Tag, TreeNode)
                If treeNode IsNot Nothing Then
                    treeNode.Text = ""
                    ' The XMP view format is used so GenerateCheckedValue can recognize the value
                    ' again when the node is next edited.
                    CType(treeNode.Tag, XmlNode).Value = .Value.ToString(RenraRia.Types.GeoCoordinate.ViewFormat.XMP)
                    TreeViewBold(treeNode)
                End If
                .Hide()
            End With
        End Sub

        Private Sub TreeViewRationalEditEndEvent(ByVal sender As Object) Handles _TreeViewRationalEdit.AbortEdit
            With CType(sender, RationalField)
                .Hide()
            End With
        End Sub

        Private Sub TreeViewRationalEditCompleteEvent(sender As Object, e As EventArgs) Handles _TreeViewRationalEdit.Leave
            Dim treeNode As TreeNode

            _TreeView.DrawMode = _TreeViewOwnerDraw
            treeNode = TryCast(_TreeViewRationalEdit.Tag, TreeNode)
            If treeNode IsNot Nothing Then
                treeNode.Text = treeNode.Text
            End If
            _TreeView.Controls.Remove(_TreeViewRationalEdit)
            With CType(sender, RationalField)
                .Dispose()
            End With
            _TreeViewRationalEdit = Nothing
        End Sub

        ''' <summary>
        ''' Same sequence as the geo editor, with the fraction written through its ToString.
        ''' </summary>
        Private Sub TreeViewRationalEditValueEvent(sender As Object) Handles _TreeViewRationalEdit.ValueChanged
            Dim treeNode As TreeNode

            With CType(sender, RationalField)
                treeNode = TryCast(_TreeViewRationalEdit.Tag, TreeNode)
                If treeNode IsNot Nothing Then
                    treeNode.Text = ""
                    CType(treeNode.Tag, XmlNode).Value = .Value.ToString
                    TreeViewBold(treeNode)
                End If
                .Hide()
            End With
        End Sub

        ''' <summary>
        ''' Keeps the geo editor in step with scrolling: with Normal as saved mode the default
        ''' drawing is used; without an open geo editor the saved mode is restored; and when the
        ''' edited node's bounds no longer equal the saved ones, the tree is selected.
        ''' </summary>
        Private Sub TreeViewOwnerDrawEditor(sender As Object, e As DrawTreeNodeEventArgs) Handles _TreeView.DrawNode
            ' Default drawing is requested only when the mode before editing was Normal; other
            ' saved modes draw nothing here.
            If _TreeViewOwnerDraw = TreeViewDrawMode.Normal Then
                e.DrawDefault = True
            End If
            ' Only the geo editor is checked, so the draw mode is restored on the next draw even
            ' while a date or rational editor is open.
            If _TreeViewGeoEdit Is Nothing Then
                _TreeView.DrawMode = _TreeViewOwnerDraw
            ElseIf Not Object.Equals(_TreeViewEditBounds, CType(_TreeViewGeoEdit.Tag, TreeNode).Bounds) Then
                ' Selecting the tree moves the focus away from the editor, whose Leave handler
                ' then closes it.
                _TreeView.Select()
            End If
        End Sub
#End Region

#Region "Interface ICloneable"
        ''' <summary>
        ''' Returns an independent copy: XmlDocument.Clone copies the whole tree, and the INI mirror
        ''' is rebuilt from its saved text. Event handlers, the attached TreeView and the _XMPNode
        ''' cache are not carried over.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim xmpClone As Document

            ' The private constructor adopts both copies without loading or refreshing, so no
            ' events fire while the copy is made.
            xmpClone = New Document(CType(Me._XMP.Clone, XmlDocument), INI.FileBase.FromString(Me._oINI.SaveToMemory))
            ' The active section is looked up by name in the copied INI, not shared with the
            ' original.
            If _ActiveSection IsNot Nothing Then xmpClone._ActiveSection = xmpClone._oINI.Item(_ActiveSection.Name, True)
            xmpClone._AttributeColor = _AttributeColor
            xmpClone.ReadOnly = Me.ReadOnly
            xmpClone.hasXMPHeader = hasXMPHeader
            Return xmpClone
        End Function

        ''' <summary>
        ''' Same copy as Clone, returned as Document so callers don't need to cast.
        ''' </summary>
        Public Function CloneMe() As Document
            Dim xmpClone As Document

            xmpClone = New Document(CType(Me._XMP.Clone, XmlDocument), INI.FileBase.FromString(Me._oINI.SaveToMemory))
            If _ActiveSection IsNot Nothing Then xmpClone._ActiveSection = xmpClone._oINI.Item(_ActiveSection.Name, True)
            xmpClone._AttributeColor = _AttributeColor
            xmpClone.ReadOnly = Me.ReadOnly
            xmpClone.hasXMPHeader = hasXMPHeader
            Return xmpClone
        End Function
#End Region

#Region "Export to XMP structure."
        ''' <summary>
        ''' Builds a readable dump: the line "{XMP}", the XML from BuildXMP with one extra indent
        ''' per line, then "{INI}" and every section after the first with its keys as name, FillChar
        ''' and value, indented one more level per section.
        ''' </summary>
        Public Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal FillChar As Char = " "c) As String
            Dim xmpData As String
            Dim sb As New StringBuilder()

            ' JPEG.Indent builds the leading indentation from the level and the indent string.
            sb.AppendLine(JPEG.Indent(Indent, IndentString) & "{XMP}")
            Indent += 1
            Try
                xmpData = BuildXMP(Optimize.Individual, IndentString)
                ' Lines are split on carriage return only and joined again with it after
                ' indenting.
                Dim xmpArray As String() = xmpData.Split(New String() {vbCr}, StringSplitOptions.None)
                For i As Integer = 0 To xmpArray.GetUpperBound(0)
                    xmpArray(i) = JPEG.Indent(Indent, IndentString) & xmpArray(i)
                Next
                sb.AppendLine(String.Join(vbCr, xmpArray))
            Finally
                Indent -= 1
            End Try
            sb.AppendLine(JPEG.Indent(Indent, IndentString) & "{INI}")
            Try
                Indent += 1
                ' The mirror is rebuilt before being listed, which replaces the object returned by
                ' XMPItems.
                Refresh(RefreshSource.None)
                ' Starts at 1, so the INI's first section is never listed.
                For i As Integer = 1 To _oINI.Count - 1
                    Try
                        With _oINI.Item(i)
                            sb.AppendLine(JPEG.Indent(Indent, IndentString) & .Name)
                            Indent += 1
                            For j As Integer = 0 To .Count - 1
                                Try
                                    With .Item(j)
                                        ' Empty and comment-only keys are left out; an error in
                                        ' one key skips only that key.
                                        If Not (.IsEmpty Or .IsCommentOnly) Then
                                            sb.AppendLine(JPEG.Indent(Indent, IndentString) & .Name & FillChar & .Value)
                                        End If
                                    End With
                                Catch
                                    'Nothing to do here.
                                End Try
                            Next
                        End With
                    Catch ex As Exception
                        Debugger.Break()
                    Finally
                        Indent -= 1
                    End Try
                Next
            Finally
                Indent -= 1
            End Try
            ' Removes the final two characters, the line break added by the last AppendLine;
            ' Math.Max keeps the length from going negative.
            Return sb.ToString(0, Math.Max(0, sb.Length - 2))
        End Function
#End Region

        ''' <summary>
        ''' The live mirror; every Refresh replaces it, so callers should read it again after loads
        ''' and edits.
        ''' </summary>
        Public ReadOnly Property XMPItems() As INI.FileBase
            Get
                Return _oINI
            End Get
        End Property

        ''' <summary>
        ''' Attaching a control builds its menu, sets LabelEdit from ReadOnly and draws the XML into
        ''' it; the WithEvents field moves the tree handlers to the new control.
        ''' </summary>
        Public Property TreeView As TreeView
            Get
                Return _TreeView
            End Get
            Set(value As TreeView)
                _TreeView = value
                ' Assigning Nothing detaches the handlers but leaves the previous control's nodes
                ' as they were.
                If value Is Nothing Then Exit Property
                SetMenu()
                ' Label editing is set only here, so later changes to ReadOnly don't reach the
                ' control.
                _TreeView.LabelEdit = Not [ReadOnly]
                Call DrawXMLTree(_TreeView)
            End Set
        End Property

        ''' <summary>
        ''' Returns the internal document itself; changes made through it reach the node handlers
        ''' like any other change.
        ''' </summary>
        Public Function DataBase() As XmlDocument
            Return _XMP
        End Function

        ''' <summary>
        ''' Raises Changed even while events are suspended.
        ''' </summary>
        Public Sub FireChanged()
            RaiseEvent Changed()
        End Sub

        ''' <summary>
        ''' Deletes a section of the XMP structure. The XMP structure then contains no information about the actual
        ''' section (namespace) or the corresponding definitions.
        ''' </summary>
        ''' <param name="Name">The name of the section should be deleted.</param>
        ''' <returns>Returns True, when deleted section was successful, otherwise False.</returns>
        ''' <remarks>You should consider that after removing sections most of the remaining information records
        ''' may become unusable for other programs.</remarks>
        Public Function RemoveSection(ByVal Name As String) As Boolean
            ' Finds the section's xmlns key, whose Tag is the element declaring the namespace.
            ' That element's attributes with the prefix and the declaration itself are removed;
            ' the element is then removed whole, or, when it declares another namespace, only its
            ' children with the prefix. Any exception returns False.
            Dim delElement As XmlElement

            Try
                ' Unknown sections return False without a message.
                If Not _oINI.SectionExists(Name) Then Return False
                Dim delSection As INI.Section = _oINI.Item(Name, True)
                ' The xmlns key, whose Tag is the element that declares the namespace.
                Dim delKey As INI.Key = TryCast(delSection.Key(Prefix_ini), INI.Key)
                Dim delURI As String = delKey?.Value

                ' Without a declaration key or its element, the localized message is shown and
                ' nothing is removed.
                If delKey Is Nothing OrElse delKey.Tag Is Nothing Then
                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.DeleteSectionFailed), Name), "", _
                        RenraRia.MessageBox.eIcon.Exclamation, _
                        RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return False
                End If
                delElement = CType(delKey.Tag, XmlElement)
                Dim isLastAttribute As Boolean = False
                ' Attributes are visited from last to first so that RemoveAttributeAt doesn't
                ' shift the ones still to be checked.
                If delElement.HasAttributes Then
                    'Mehrere Attribute
                    For Count As Integer = delElement.Attributes.Count - 1 To 0 Step -1
                        ' Example: a Description with xmlns:dc, xmlns:xmp and dc:format,
                        ' RemoveSection("dc"): dc:format and xmlns:dc are removed, xmlns:xmp sets
                        ' isLastAttribute, the element stays and only its dc children are removed.
                        With delElement.Attributes(Count)
                            Select Case True
                                Case .Prefix = Name
                                    delElement.RemoveAttributeAt(Count)
                                Case .Prefix = Prefix_ini
                                    If String.Compare(.LocalName, Name, True) = 0 Then
                                        delElement.RemoveAttributeAt(Count)
                                    Else
                                        ' Another namespace declaration remains on the element, so
                                        ' the element itself has to be kept.
                                        isLastAttribute = True
                                    End If
                            End Select
                        End With
                    Next
                End If
                ' Without another declaration the element is removed with all its children,
                ' attributes of other prefixes included.
                If Not isLastAttribute Then
                    delElement.ParentNode.RemoveChild(delElement)
                Else
                    'Letzetes Attribut! Kinderknoten suchen mit gleichem Prefix!
                    For Count As Integer = delElement.ChildNodes.Count - 1 To 0 Step -1
                        ' Children are visited backwards so removing one doesn't shift the indexes
                        ' still to be checked.
                        With delElement.ChildNodes(Count)
                            If .Prefix = Name Then
                                delElement.RemoveChild(delElement.ChildNodes(Count))
                            End If
                        End With
                    Next
                End If
                ' The mirror is rebuilt once the removal is done, so the section disappears from
                ' XMPItems.
                Call Refresh(RefreshSource.RemoveSection)
                If _SuspendCounter = 0 Then RaiseEvent Changed()
                Return True
            Catch
                ' Any failure, for example a Tag that isn't an element, is reported only as False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Deletes a XMP structre element. This element is based on the specified String value.
        ''' </summary>
        ''' <param name="Name">The qualified name of the element or attribute.</param>
        ''' <returns>Returns True, when deleted XMP element was successful, otherwise False.</returns>
        Public Function RemoveXMPNode(Name As String) As Boolean
            ' Removes a property given by qualified name, for example "dc:title": the part before
            ' ":" selects the INI section, whose xmlns key leads to the owning element, and a name
            ' without ":" is used whole as the section name. Null or empty names return False.
            If String.IsNullOrEmpty(Name) Then Return False

            ' Only the first part of the split is used, to find the section.
            Dim s() As String = Name.Split(":"c)
            Dim xmpSection As INI.Section
            Dim Key As Key
            Dim URI As String
            Dim ownerNode As XmlElement

            ' A missing section, declaration key or owning element returns False without changing
            ' anything.
            xmpSection = _oINI.Item(s(0), True)
            If xmpSection Is Nothing Then Return False
            Key = TryCast(xmpSection.Key(Prefix_ini), Key)
            If Key Is Nothing Then Return False
            URI = Key.Value
            ownerNode = TryCast(Key.Tag, XmlElement)
            If ownerNode Is Nothing Then Return False
            ' A matching attribute on the owning element is removed directly; this branch
            ' refreshes but doesn't raise Changed.
            If ownerNode.HasAttributes Then
                If ownerNode.HasAttribute(Name) Then
                    ownerNode.RemoveAttribute(Name)
                    Call Refresh(RefreshSource.RemoveXMPNode)
                    Return True
                End If
            End If
            ' Otherwise the owner's subtree is searched, and only the first match is removed.
            If RemoveXMPNode(ownerNode, Name) Then
                If _SuspendCounter = 0 Then RaiseEvent Changed()
                Call Refresh(RefreshSource.RemoveXMPNode)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Depth-first removal of the first match: an attribute with exactly this name on an
        ''' element, or a child whose name matches without regard to case. Children are visited from
        ''' last to first, and each is searched before its earlier siblings, so with two dc:subject
        ''' children the later one is removed.
        ''' </summary>
        Private Function RemoveXMPNode(Node As XmlNode, Name As String) As Boolean
            Dim Element As XmlElement = Nothing

            ' Only elements can carry attributes, so other nodes go straight to their children.
            If Node.NodeType = XmlNodeType.Element Then
                Element = CType(Node, XmlElement)

                If Element.HasAttributes Then
                    If Element.HasAttribute(Name) Then
                        Element.RemoveAttribute(Name)
                        Return True
                    End If
                End If
            End If
            ' Visiting from the end keeps the indexes of the children still to be checked valid
            ' after a removal.
            If Node.HasChildNodes Then
                For i As Integer = Node.ChildNodes.Count - 1 To 0 Step -1
                    Dim childNode As XmlNode = Node.ChildNodes(i)
                    ' Child names are compared case-insensitively, unlike attribute names above.
                    If String.Compare(childNode.Name, Name, True) = 0 Then
                        Node.RemoveChild(Node.ChildNodes(i))
                        Return True
                    End If
                    ' Descends into each child before moving to the previous sibling, so a deeper
                    ' match in a later child wins.
                    If RemoveXMPNode(Node.ChildNodes(i), Name) Then Return True
                    childNode = Nothing
                Next
            End If
            Return False
        End Function
    End Class
End Namespace
