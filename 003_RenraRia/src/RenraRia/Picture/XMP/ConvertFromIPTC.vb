' Copies IPTC application-record tags from an IPTC block into an XMP XmlDocument, mapping each
' handled tag onto a Dublin Core, Photoshop or IPTC Core property, and can remove those properties
' again. The constructor stores the IPTC source and the target document. Lazily built node
' properties find or create the schema description nodes that the write helpers inherited from
' ConvertFrom append to. Import walks the whole tag list, filtered by a tag set from ConvertData,
' while ImportApplicationTag converts every instance of one tag number, and Delete removes the XMP
' properties for a tag set. Date Created is combined with a Time Created tag when the block has
' one.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Xml
Imports RenraRia.Types

Namespace RenraRia.Picture.XMP
	''' <summary>
	''' Translates from an IPTC source into the XMP document held in the inherited _XML field;
	''' CanDoAction reports False until an IPTC source is supplied.
	''' </summary>
	Public Class ConvertFromIPTC
		Inherits ConvertFrom

		''' <summary>
		''' IPTC source read by both import methods; it stays Nothing when the protected
		''' parameterless constructor is used.
		''' </summary>
		Dim _IPTC As IPTC

#Region "Constants"
		''' <summary>
		''' Namespace URIs, prefixes and definition names for the schemas written here; being
		''' Shadows, they hide base members of the same names, so every reference from this class
		''' resolves to these values rather than the base ones.
		''' </summary>
		Protected Shared Shadows ReadOnly _URI_IPTC As String = ""
		Protected Shared Shadows ReadOnly _URI_IPTCExt As String = ""
		Protected Shared Shadows ReadOnly _URI_PS As String = ""
		Protected Shared Shadows ReadOnly _Prefix_IPTC As String = ""
		Protected Shared Shadows ReadOnly _Prefix_IPTCExt As String = ""
		Protected Shared Shadows ReadOnly _Prefix_PS As String = ""
		Protected Shared Shadows ReadOnly _Def_IPTC As String = ""
		Protected Shared Shadows ReadOnly _Def_IPTCExt As String = ""
		Protected Shared Shadows ReadOnly _Def_PS As String = ""
#End Region

#Region "XMP Nodes"
		Private _IPTCNode As XmlNode = Nothing
		''' <summary>
		''' On first read, registers the IPTC Core definition if the document lacks it, then caches
		''' the node FindNode returns so later reads skip the lookup. A Nothing result is not
		''' cached, so the next read tries again.
		''' </summary>
		Protected ReadOnly Property IPTCNode As XmlNode
			Get
				If _IPTCNode Is Nothing Then
					If HasDefinition(_Def_IPTC) = False Then
						CreateDefinition(_Def_IPTC, _URI_IPTC)
					End If
					_IPTCNode = FindNode("", _Def_IPTC)
				End If
				Return _IPTCNode
			End Get
		End Property

		Private _IPTCExtNode As XmlNode = Nothing
		''' <summary>
		''' Same find-or-create-and-cache pattern as IPTCNode, applied to the IPTC extension
		''' definition.
		''' </summary>
		Protected ReadOnly Property IPTCExtNode As XmlNode
			Get
				If _IPTCExtNode Is Nothing Then
					If HasDefinition(_Def_IPTCExt) = False Then
						CreateDefinition(_Def_IPTCExt, _URI_IPTCExt)
					End If
					_IPTCExtNode = FindNode("", _Def_IPTCExt)
				End If
				Return _IPTCExtNode
			End Get
		End Property

		Private _IPTCContactInfoNode As XmlNode = Nothing
		''' <summary>
		''' Reuses the first element in the document with this tag name in the IPTC namespace when
		''' one exists. Otherwise it appends a new element under IPTCNode and, when ExportLayout is
		''' 0, gives it an RDF child through WriteElement.
		''' </summary>
		Protected ReadOnly Property IPTCContactInfoNode As XmlNode
			Get
				If _IPTCContactInfoNode Is Nothing Then
					Dim nodes As XmlNodeList = _XML.GetElementsByTagName("", _URI_IPTC)
					Dim i, l As Integer
					l = nodes.Count
					i = 0
					Do While i < l
						_IPTCContactInfoNode = nodes.Item(0)
						Return _IPTCContactInfoNode
					Loop
					' Reading IPTCNode here may itself create the IPTC Core definition before the
					' new child is appended to it.
					_IPTCContactInfoNode = IPTCNode.AppendChild(_XML.CreateElement(_Prefix_IPTC, "", _URI_IPTC))
					Select Case ConvertData.ExportLayout
						Case 0
							WriteElement(_IPTCContactInfoNode, _Prefix_Rdf, "", _URI_Rdf, "")

						Case Else
					End Select
				End If
				Return _IPTCContactInfoNode
			End Get
		End Property

		Private _PSNode As XmlNode = Nothing
		''' <summary>
		''' Same pattern for the Photoshop definition; most plain text properties written by the
		''' import methods land under this node.
		''' </summary>
		Protected ReadOnly Property PSNode As XmlNode
			Get
				If _PSNode Is Nothing Then
					If HasDefinition(_Def_PS) = False Then
						CreateDefinition(_Def_PS, _URI_PS)
					End If
					_PSNode = FindNode("", _Def_PS)
				End If
				Return _PSNode
			End Get
		End Property
#End Region

		''' <summary>
		''' Leaves _IPTC and _XML unset, so CanDoAction is False and both import methods exit at
		''' once.
		''' </summary>
		Protected Sub New()
		End Sub

		''' <summary>
		''' Only keeps the two references; no XMP node is created until a node property or an import
		''' method is used.
		''' </summary>
		Sub New(IPTCData As IPTC, XMPData As XmlDocument)
			_IPTC = IPTCData
			_XML = XMPData
		End Sub

#Region "Export"
		''' <summary>
		''' Only the IPTC source is checked here; the import methods check _XML separately.
		''' </summary>
		Public Overrides ReadOnly Property CanDoAction As Boolean
			Get
				If _IPTC Is Nothing Then Return False
				Return True
			End Get
		End Property

		''' <summary>
		''' Registers the IPTC Core and extension definitions only; the Photoshop definition is
		''' created on demand by PSNode.
		''' </summary>
		Public Overrides Sub CreateDefinition()
			CreateDefinition(_Def_IPTC, _URI_IPTC)
			CreateDefinition(_Def_IPTCExt, _URI_IPTCExt)
		End Sub

		''' <summary>
		''' True when at least one of the two IPTC definitions exists; the Photoshop definition
		''' plays no part.
		''' </summary>
		Public Overrides Function HasDefinition() As Boolean
			If HasDefinition(_Def_IPTC) = False AndAlso HasDefinition(_Def_IPTCExt) = False Then Return False
			Return True
		End Function

		''' <summary>
		''' Takes the tag list from ConvertData.IPTC, or from ConvertData.IPTCAll when DeleteAll is
		''' set, and removes the XMP property each listed tag maps to in Import. Tags without an XMP
		''' mapping fall into empty cases and leave the document unchanged.
		''' </summary>
		Public Overrides Sub Delete(Optional DeleteAll As Boolean = False)
			Dim Arr() As IPTCApplicationTag
			If DeleteAll = False Then
				Dim ConvertableApp As Convert(Of IPTCApplicationTag) = ConvertData.IPTC
				Arr = ConvertableApp.ConvertableItems
			Else
				Dim AllApp As Convert(Of IPTCApplicationTag) = ConvertData.IPTCAll
				Arr = AllApp.ConvertableItems
			End If
			Dim i, l As Integer
			' GetUpperBound gives the last index, so the loop covers every element; an empty array
			' gives -1 and the body never runs.
			l = Arr.GetUpperBound(0)
			For i = 0 To l
				' Comparing the tag as an Integer lets the empty cases below mix bare record
				' numbers with named enum members.
				Select Case CInt(Arr(i))
					Case IPTCApplicationTag.Keywords
						RemoveXMPNode(_Prefix_DC, "")
					Case IPTCApplicationTag.CaptionAbstract
						RemoveXMPNode(_Prefix_DC, "description")
					Case IPTCApplicationTag.CopyrightNotice
						RemoveXMPNode(_Prefix_DC, "rights")
					Case IPTCApplicationTag.ObjectName
						RemoveXMPNode(_Prefix_DC, "title")

					Case IPTCApplicationTag.ByLine
						RemoveXMPNode(_Prefix_DC, "creator")
					Case IPTCApplicationTag.ByLineTitle
						RemoveXMPNode(_Prefix_PS, "AuthorsPosition")
					Case IPTCApplicationTag.WriterEditor
						RemoveXMPNode(_Prefix_PS, "CaptionWriter")
					Case IPTCApplicationTag.Category
						RemoveXMPNode(_Prefix_PS, "Category")
					Case IPTCApplicationTag.City
						RemoveXMPNode(_Prefix_PS, "City")
					Case IPTCApplicationTag.CountryPrimaryLocationName
						RemoveXMPNode(_Prefix_PS, "Country")
					Case IPTCApplicationTag.CountryPrimaryLocationCode
						RemoveXMPNode(_Prefix_IPTC, "CountryCode")
					Case IPTCApplicationTag.SubLocation
						RemoveXMPNode(_Prefix_IPTC, "Location")
					Case IPTCApplicationTag.Credit
						RemoveXMPNode(_Prefix_PS, "Credit")
					Case IPTCApplicationTag.DateCreated
						RemoveXMPNode(_Prefix_PS, "DateCreated")
					Case IPTCApplicationTag.Headline
						RemoveXMPNode(_Prefix_PS, "Headline")
					Case IPTCApplicationTag.SpecialInstructions
						RemoveXMPNode(_Prefix_PS, "Instructions")
					Case IPTCApplicationTag.Source
						RemoveXMPNode(_Prefix_PS, "Source")
					Case IPTCApplicationTag.ProvinceState
						RemoveXMPNode(_Prefix_PS, "State")
					Case IPTCApplicationTag.SupplementalCategories
						RemoveXMPNode(_Prefix_PS, "SupplementalCategories")
					Case IPTCApplicationTag.OriginalTransmissionReference
						RemoveXMPNode(_Prefix_PS, "TransmissionReference")
					Case IPTCApplicationTag.Urgency
						RemoveXMPNode(_Prefix_PS, "Urgency")
					Case IPTCApplicationTag.ObjectAttributeReference
						RemoveXMPNode(_Prefix_IPTC, "IntellectualGenre")
					Case IPTCApplicationTag.SubjectReference
						RemoveXMPNode(_Prefix_IPTC, "SubjectCode")

					' These tags have no XMP counterpart in this class, so nothing is removed for
					' them.
					Case 6
					Case IPTCApplicationTag.EditState
					Case IPTCApplicationTag.EditorialUpdate
					Case 9
					Case 11
					Case 13
					Case 14
					Case 16
					Case 17
					Case 18
					Case 19
					Case 21
					Case IPTCApplicationTag.FixtureIdentifier
					Case 23
					Case 24
					Case IPTCApplicationTag.ContentLocationCode
					Case IPTCApplicationTag.ContentLocationName
					Case 28
					Case 29
					Case IPTCApplicationTag.ReleaseDate
					Case 31
					Case 32
					Case 33
					Case 34
					Case IPTCApplicationTag.ReleaseTime
					Case 36
					Case IPTCApplicationTag.ExpirationDate
					Case IPTCApplicationTag.ExpirationTime
					Case 39
					Case 41
					Case IPTCApplicationTag.ActionAdvised
					Case 43
					Case 44
					Case IPTCApplicationTag.ReferenceService
					Case 46
					Case IPTCApplicationTag.ReferenceDate
					Case 48
					Case 49
					Case IPTCApplicationTag.ReferenceNumber
					Case 51
					Case 52
					Case 53
					Case 54
					Case 56
					Case 57
					Case 58
					Case 59
					Case IPTCApplicationTag.TimeCreated
					Case 61
					Case IPTCApplicationTag.DigitalCreationDate
					Case IPTCApplicationTag.DigitalCreationTime
					Case 64
					Case IPTCApplicationTag.OriginatingProgram
					Case 66
					Case 67
					Case 68
					Case 69
					Case IPTCApplicationTag.ProgramVersion
					Case 71
					Case 72
					Case 73
					Case 74
					Case IPTCApplicationTag.ObjectCycle
					Case 76
					Case 77
					Case 78
					Case 79
					Case 81
					Case 82
					Case 83
					Case 84
					Case 86
					Case 87
					Case 88
					Case 89
					Case 91
					Case 93
					Case 94
					Case 96
					Case 97
					Case 98
					Case 99
					Case 102
					Case 104
					Case 106
					Case 107
					Case 108
					Case 109
					Case 111
					Case 112
					Case 113
					Case 114
					Case 117
					Case IPTCApplicationTag.Contact
					Case 119
					Case 121
				End Select
			Next
		End Sub

		''' <summary>
		''' Walks the tag list in order, skipping records other than Application and tags absent
		''' from the selected conversion set, and writes each remaining tag to its XMP property.
		''' With Move True, most single-valued properties are removed before writing, so the last
		''' instance of a repeated tag wins. Keywords and Supplemental Categories are appended to
		''' their bags without any removal.
		''' </summary>
		Public Overrides Sub Import(Optional [Overwrite] As Boolean = False, Optional DeleteAll As Boolean = False, Optional Move As Boolean = True)
			If _IPTC Is Nothing Then Exit Sub
			If _XML Is Nothing Then Exit Sub
			Dim IPTCN As XmlNode = IPTCNode
			Dim Tags() As IPTCTag = _IPTC.Tags
			' These flags make By-Line, By-Line Title and Writer-Editor use only their first
			' occurrence in the tag list; later ones are skipped with Continue For.
			Dim TitleWritten As Boolean = False
			Dim BylineWritten As Boolean = False
			Dim CaptionWriterWritten As Boolean = False
			Dim Arr As Convert(Of IPTCApplicationTag)
			' DeleteAll widens the filter to the full tag set, matching the set Delete uses for
			' the same flag.
			If DeleteAll = True Then
				Arr = ConvertData.IPTCAll
			Else
				Arr = ConvertData.IPTC
			End If
			For idx As Integer = 0 To Tags.GetUpperBound(0)
				Dim it As IPTCTag = Tags(idx)
				If it.Section = IPTCRecord.Application Then
					If Arr.Contains(CType(it.Tag, IPTCApplicationTag)) Then
						' An exception while converting one tag, such as a value that fails a
						' cast, is discarded and the loop goes on with the next tag.
						Try
							Select Case it.Tag
								Case 25  'Keywords
									' getASCIIZ turns the tag's Binary value into a String; each
									' Keywords tag adds one more entry to the subject bag.
									WriteBag(DCNode, _Prefix_DC, "subject", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 120  'Caption/Abstract
									If Move = True Then
										RemoveXMPNode(_Prefix_DC, "description")
									End If
									WriteAlt(DCNode, _Prefix_DC, "description", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 116  'Copyright Notice
									If Move = True Then
										RemoveXMPNode(_Prefix_DC, "rights")
									End If
									WriteAlt(DCNode, _Prefix_DC, "rights", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 5  'Object Name
									If Move = True Then
										RemoveXMPNode(_Prefix_DC, "title")
									End If
									WriteAlt(DCNode, _Prefix_DC, "title", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 80  'By-Line (Author)
									' Only the first By-Line tag reaches the creator sequence,
									' even though WriteSeq could hold several.
									If BylineWritten = True Then Continue For
									BylineWritten = True
									If Move = True Then
										RemoveXMPNode(_Prefix_DC, "creator")
									End If
									WriteSeq(DCNode, _Prefix_DC, "creator", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 85  'By-Line Title (Author Position)
									If TitleWritten = True Then Continue For
									TitleWritten = True
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "AuthorsPosition")
									End If
									WriteProperty(PSNode, _Prefix_PS, "AuthorsPosition", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 122  'Writer-Editor (Caption Writer)
									If CaptionWriterWritten = True Then Continue For
									CaptionWriterWritten = True
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "CaptionWriter")
									End If
									WriteProperty(PSNode, _Prefix_PS, "CaptionWriter", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 15  'Category
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Category")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Category", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 90  'City
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "City")
									End If
									WriteProperty(PSNode, _Prefix_PS, "City", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 101  'Country/Primary Location Name
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Country")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Country", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 100  'Country/Primary Location Code
									If Move = True Then
										RemoveXMPNode(_Prefix_IPTC, "CountryCode")
									End If
									WriteProperty(IPTCNode, _Prefix_IPTC, "CountryCode", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 92  'Sub-Location
									If Move = True Then
										RemoveXMPNode(_Prefix_IPTC, "Location")
									End If
									WriteProperty(IPTCNode, _Prefix_IPTC, "Location", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 110  'Credit
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Credit")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Credit", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 55  'Date Created
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "DateCreated")
									End If
									' First searches forward from this tag and takes the nearest
									' Time Created. Only if none follows does it scan earlier
									' tags, and that loop never exits early, so the last match
									' before this tag is kept. For example, tags Time@0, Date@1,
									' Time@3 give index 3, while Time@0, Time@1, Date@2 give index
									' 1.
									Dim TIdx As Integer = -1
									For j As Integer = idx + 1 To Tags.GetUpperBound(0)
										Dim subtag As IPTCTag = Tags(j)
										If subtag.Section = IPTCRecord.Application Then
											Select Case subtag.Tag
												Case 60  'Time Created
													TIdx = j
													Exit For
											End Select
										End If
									Next
									If TIdx = -1 Then
										For j As Integer = 0 To idx - 1
											Dim subtag As IPTCTag = Tags(j)
											If subtag.Section = IPTCRecord.Application Then
												Select Case subtag.Tag
													Case 60  'Time Created
														TIdx = j
												End Select
											End If
										Next
									End If
									' With no time tag, writes year-month-day from the Date value
									' alone. With one, it adds the date to the UTCDateTime from
									' the time tag and writes its XMPTime form.
									If TIdx = -1 Then
										Dim D As Date = CType(it.Value, Date)
										WriteProperty(PSNode, _Prefix_PS, "DateCreated", _URI_PS, D.Year.ToString("") & "-" & D.Month.ToString("") & "-" & D.Day.ToString(""))
									Else
										Dim DT As UTCDateTime = CType(Tags(TIdx).Value, UTCDateTime)
										DT.Add(CType(it.Value, Date))
										WriteProperty(PSNode, _Prefix_PS, "DateCreated", _URI_PS, DT.XMPTime)
									End If

								Case 105  'Headline
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Headline")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Headline", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 40  'Special Instructions
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Instructions")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Instructions", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 115  'Source
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Source")
									End If
									WriteProperty(PSNode, _Prefix_PS, "Source", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 95  'Province/State
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "State")
									End If
									WriteProperty(PSNode, _Prefix_PS, "State", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 20  'Supplemental Categories
									WriteBag(PSNode, _Prefix_PS, "SupplementalCategories", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 103  'Original Transmission Reference
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "TransmissionReference")
									End If
									WriteProperty(PSNode, _Prefix_PS, "TransmissionReference", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 10  'Urgency
									If Move = True Then
										RemoveXMPNode(_Prefix_PS, "Urgency")
									End If
									' Urgency is converted with CStr instead of being read as
									' Binary text like the other tags.
									WriteProperty(PSNode, _Prefix_PS, "Urgency", _URI_PS, CStr(it.Value))

								Case 4  'Object Attribute Reference
									If Move = True Then
										RemoveXMPNode(_Prefix_IPTC, "IntellectualGenre")
									End If
									WriteProperty(IPTCNode, _Prefix_IPTC, "IntellectualGenre", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

								Case 12  'SubjectReference
									' Keeps only values containing "02:", takes field 1 after
									' splitting on colons, and adds it to the SubjectCode bag if
									' it is numeric. For example "AB02:1234:x" splits into "AB02",
									' "1234", "x" and writes "1234", while "AB02:x" is dropped as
									' non-numeric.
									Dim TempStr As String = DirectCast(it.Value, Binary).getASCIIZ(0, 0)
									If TempStr.Contains("02:") = True Then
										TempStr = TempStr.Split(":"c)(1)
										If IsNumeric(TempStr) = True Then
											WriteBag(IPTCNode, _Prefix_IPTC, "SubjectCode", _URI_IPTC, TempStr)
										End If
									End If

							End Select
						Catch ex As Exception
						End Try
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Converts every instance of one Application-record tag fetched with _IPTC.Tag, without
		''' consulting the ConvertData sets. Each target property is cleared before writing, so
		''' single-valued tags end with their last instance. By-Line Title and Writer-Editor instead
		''' keep their first instance. Bag-valued tags clear their bag once and then append every
		''' instance.
		''' </summary>
		Public Sub ImportApplicationTag(Tag As IPTCApplicationTag)
			If _IPTC Is Nothing Then Exit Sub
			If _XML Is Nothing Then Exit Sub
			Dim IPTCN As XmlNode = IPTCNode
			Dim Tags() As IPTCTag = _IPTC.Tag(IPTCRecord.Application, CByte(Tag))
			Dim TitleWritten As Boolean = False
			Dim CaptionWriterWritten As Boolean = False
			' Set once the target property has been cleared, so later instances of the same tag
			' append instead of clearing again. Only one tag number is handled per call, so
			' sharing this flag across several cases is harmless.
			Dim HeadlineWritten As Boolean = False
			For Each it As IPTCTag In Tags
				Try
					Select Case it.Tag
						Case 25  'Keywords
							If HeadlineWritten = False Then
								RemoveXMPNode(_Prefix_DC, "subject")
								HeadlineWritten = True
							End If
							WriteBag(DCNode, _Prefix_DC, "subject", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 120  'Caption/Abstract
							RemoveXMPNode(_Prefix_DC, "description")
							WriteAlt(DCNode, _Prefix_DC, "description", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 116  'Copyright Notice
							RemoveXMPNode(_Prefix_DC, "rights")
							WriteAlt(DCNode, _Prefix_DC, "rights", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 5  'Object Name
							RemoveXMPNode(_Prefix_DC, "title")
							WriteAlt(DCNode, _Prefix_DC, "title", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 80  'By-Line (Author)
							RemoveXMPNode(_Prefix_DC, "creator")
							WriteSeq(DCNode, _Prefix_DC, "creator", _URI_DC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 85  'By-Line Title (Author Position)
							If TitleWritten = True Then Continue For
							TitleWritten = True
							RemoveXMPNode(_Prefix_PS, "AuthorsPosition")
							WriteProperty(PSNode, _Prefix_PS, "AuthorsPosition", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 122  'Writer-Editor (Caption Writer)
							If CaptionWriterWritten = True Then Continue For
							CaptionWriterWritten = True
							RemoveXMPNode(_Prefix_PS, "CaptionWriter")
							WriteProperty(PSNode, _Prefix_PS, "CaptionWriter", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 15  'Category
							RemoveXMPNode(_Prefix_PS, "Category")
							WriteProperty(PSNode, _Prefix_PS, "Category", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 90  'City
							RemoveXMPNode(_Prefix_PS, "City")
							WriteProperty(PSNode, _Prefix_PS, "City", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 101  'Country/Primary Location Name
							RemoveXMPNode(_Prefix_PS, "Country")
							WriteProperty(PSNode, _Prefix_PS, "Country", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 100  'Country/Primary Location Code
							RemoveXMPNode(_Prefix_IPTC, "CountryCode")
							WriteProperty(IPTCNode, _Prefix_IPTC, "CountryCode", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 92  'Sub-Location
							RemoveXMPNode(_Prefix_IPTC, "Location")
							WriteProperty(IPTCNode, _Prefix_IPTC, "Location", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 110  'Credit
							RemoveXMPNode(_Prefix_PS, "Credit")
							WriteProperty(PSNode, _Prefix_PS, "Credit", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 55  'Date Created
							RemoveXMPNode(_Prefix_PS, "DateCreated")
							Dim TIdx As Integer = -1
							' Uses the first Time Created tag in the block, wherever it sits,
							' rather than searching around this tag as Import does. A Nothing or
							' empty result falls back to the date-only form.
							Dim tarr() As IPTCTag = _IPTC.Tag(IPTCRecord.Application, 60)
							If tarr Is Nothing OrElse tarr.Length = 0 Then
								Dim D As Date = CType(it.Value, Date)
								WriteProperty(PSNode, _Prefix_PS, "DateCreated", _URI_PS, D.Year.ToString("") & "-" & D.Month.ToString("") & "-" & D.Day.ToString(""))
							Else
								' The time value is cast to UTCDateTime and then extended by the
								' date, the same combination Import performs.
								Dim DT As UTCDateTime = CType(tarr(0).Value, UTCDateTime)
								DT.Add(CType(it.Value, Date))
								WriteProperty(PSNode, _Prefix_PS, "DateCreated", _URI_PS, DT.XMPTime)
							End If

						Case 105  'Headline
							RemoveXMPNode(_Prefix_PS, "Headline")
							WriteProperty(PSNode, _Prefix_PS, "Headline", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 40  'Special Instructions
							RemoveXMPNode(_Prefix_PS, "Instructions")
							WriteProperty(PSNode, _Prefix_PS, "Instructions", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 115  'Source
							RemoveXMPNode(_Prefix_PS, "Source")
							WriteProperty(PSNode, _Prefix_PS, "Source", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 95  'Province/State
							RemoveXMPNode(_Prefix_PS, "State")
							WriteProperty(PSNode, _Prefix_PS, "State", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 20  'Supplemental Categories
							If HeadlineWritten = False Then
								RemoveXMPNode(_Prefix_PS, "SupplementalCategories")
								HeadlineWritten = True
							End If
							WriteBag(PSNode, _Prefix_PS, "SupplementalCategories", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 103  'Original Transmission Reference
							RemoveXMPNode(_Prefix_PS, "TransmissionReference")
							WriteProperty(PSNode, _Prefix_PS, "TransmissionReference", _URI_PS, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 10  'Urgency
							RemoveXMPNode(_Prefix_PS, "Urgency")
							' As in Import, Urgency is written through CStr rather than getASCIIZ.
							WriteProperty(PSNode, _Prefix_PS, "Urgency", _URI_PS, CStr(it.Value))

						Case 4  'Object Attribute Reference
							If HeadlineWritten = False Then
								RemoveXMPNode(_Prefix_IPTC, "IntellectualGenre")
								HeadlineWritten = True
							End If
							WriteProperty(IPTCNode, _Prefix_IPTC, "IntellectualGenre", _URI_IPTC, DirectCast(it.Value, Binary).getASCIIZ(0, 0))

						Case 12  'SubjectReference
							If HeadlineWritten = False Then
								RemoveXMPNode(_Prefix_IPTC, "SubjectCode")
								HeadlineWritten = True
							End If
							' Same "02:" filter and field-1 extraction as in Import, after the
							' SubjectCode bag has been cleared on the first instance.
							Dim TempStr As String = DirectCast(it.Value, Binary).getASCIIZ(0, 0)
							If TempStr.Contains("02:") = True Then
								TempStr = TempStr.Split(":"c)(1)
								If IsNumeric(TempStr) = True Then
									WriteBag(IPTCNode, _Prefix_IPTC, "SubjectCode", _URI_IPTC, TempStr)
								End If
							End If

					End Select
				Catch ex As Exception
				End Try
			Next
		End Sub
#End Region

	End Class

End Namespace
