Imports System.IO
Imports RenraRia.Picture.UTILITY
Imports RenraRia.Picture.TiffUtilities

Namespace RenraRia.Picture

	'Image File Directory
	Partial Public Class IFD
		Implements UNI_IFD, Localization.ILocalizationResource

#Region "Variables"
#End Region

#Region "Properties"
		''' <summary>
		''' Read-only view of _ChildIFDStart; callers cannot change the value through this property.
		''' </summary>
		Public ReadOnly Property ChildAddress As UInt32
			Get
				Return _ChildIFDStart
			End Get
		End Property
#End Region
#Region "Methods"
		''' <summary>
		''' Reports an error through the root's error collector after prefixing the creator with
		''' this object's runtime type name and "#". From an IFD instance, a creator "Read" becomes
		''' "IFD#Read", and a subclass puts its own name first. Returns True when there is no root
		''' and nothing was reported, and False after the error has been raised.
		''' </summary>
		Private Function ErrorRaiseTiff(ByVal e As ErrorSingle) As Boolean
			If Root Is Nothing Then Return True
			e.Creator = Me.GetType.Name & "#" & e.Creator
			Root.Error.Raise(e)
			Return False
		End Function
#End Region

#Region "Resources"

		''' <summary>
		''' Index must be a ResourceIndex value inside _Resources, which InitializeResources,
		''' SetCultureData or SetCurrentCultureName fills.
		''' </summary>
		Public Shared Function ResourceString(ByVal Index As ResourceIndex) As String
			Return _Resources(Index)
		End Function
		''' <summary>
		''' Built-in strings, chosen by the first two characters of LanguageID. The ten entries are
		''' positional and must stay in the same order as the ResourceIndex names, because other
		''' methods pair them by index with System.Enum.GetNames. CultureName receives the matched
		''' code through ByRef, or "" for the neutral set.
		''' </summary>
		Public Shared Function GetLocalResources(ByVal LanguageID As String, ByRef CultureName As String) As String()
			Dim Resources() As String
			' Left returns the whole string when it is shorter than two characters, so "" or a
			' one-letter ID falls through to the neutral set.
			Select Case Left(LanguageID, 2)
				Case BelarusianLanguageCode
					Resources = New String(9) {
					"Package found in file:",
					"Checksum in file: {0}",
					"Carrying language: " & BelarusianLanguageCode,
					"Version: {0}",
					"Localization group: ",
					"Resource group: " & LanguageGroupClassName,
					"Thesaurus:", "Module: {0}",
					"Carrying region: ""{0}""", "Initial file signature {0:X8}"}
					CultureName = BelarusianLanguageCode
				Case Else
					Resources = New String(9) {
					"Package found in file:",
					"Checksum in file: {0}",
					"Carrying language: Neutral",
					"Version: {0}",
					"Localization group: ",
					"Resource group: " & LanguageGroupClassName,
					"Thesaurus:", "Module: {0}",
					"Carrying region: ""{0}""", "Initial file signature {0:X8}"}
					CultureName = ""
			End Select
			Return Resources
		End Function
		''' <summary>
		''' Resolves the table for the application's culture. It first tries a section from the
		''' shared language resource, using the built-in strings for that culture as defaults for
		''' names the section lacks. Otherwise it uses the built-ins alone.
		''' </summary>
		Private Shared Function InitializeResources() As String()
			_LocalizationBase = Localization.LocalizationBase.LanguageResource
			Dim localizationSection As INI.Section
			Dim CurrentLanguageID As String = My.Application.Culture.Name
			If _LocalizationBase IsNot Nothing Then
				localizationSection = _LocalizationBase.LoadResourceDataSection(CurrentLanguageID, _ResourceClassName)
				If localizationSection IsNot Nothing Then
					' The culture name is recorded here only when an external section was found.
					_CurrentCultureName = CurrentLanguageID
					' Passing Nothing for the ByRef argument discards the culture name the
					' built-in lookup reports; the name was already set from CurrentLanguageID.
					Return Localization.LanguageResourceBase.LoadLocalizationFromSection(localizationSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentLanguageID, Nothing))
				End If
			End If
			' _CurrentCultureName is passed ByRef, so this fallback also stores the code of the
			' built-in set that was picked, "" for neutral.
			Return GetLocalResources(CurrentLanguageID, _CurrentCultureName)
		End Function
		Public Shared Function ResourceNames() As String()
			Return System.Enum.GetNames(GetType(ResourceIndex))
		End Function
		Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
			Return _ResourceClassName
		End Function
		Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
			' Two codes are advertised, but GetLocalResources has its own strings only for the
			' Belarusian code; any other code, the Russian one included, gets the neutral set.
			Return New String(1) {BelarusianLanguageCode, RussianLanguageCode}
		End Function
		Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
			' A culture already set by SetCultureData, SetCurrentCultureName or
			' InitializeResources takes precedence over the application culture.
			If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
			If My.Application.Culture.Name.StartsWith(BelarusianLanguageCode) Then
				Return BelarusianLanguageCode
			Else
				Return ""
			End If
		End Function
		''' <summary>
		''' CultureName is not consulted; Names and Values describe the active table, or the
		''' built-ins for the current culture when no table has been loaded yet.
		''' </summary>
		Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
			Names = System.Enum.GetNames(GetType(ResourceIndex))
			If _Resources Is Nothing Then
				Values = GetLocalResources(GetCurrentCultureName, Nothing)
			Else
				' Clone gives the caller a separate array, so editing Values does not alter the
				' live table.
				Values = _Resources.Clone
			End If
			Return True
		End Function
		''' <summary>
		''' Builds a fresh table from the built-ins of CultureName and overwrites only entries whose
		''' name parses as a ResourceIndex. Unknown names are skipped, and absent ones keep their
		''' built-in text. Example: with Names {"Bogus", the fourth ResourceIndex name} and Values
		''' {"a","b"}, only entry 3 becomes "b". Values needs at least as many items as Names.
		''' </summary>
		Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
			Dim FieldNames() As String = System.Enum.GetNames(GetType(ResourceIndex)), Index As ResourceIndex, ValueTemp() As String = GetLocalResources(CultureName, Nothing)
			For I = 0 To Names.GetUpperBound(0)
				If System.Enum.TryParse(Names(I), Index) Then ValueTemp(Index) = Values(I)
			Next
			' The new culture and table are stored together after the loop, so an exception inside
			' it leaves the previous table active.
			_CurrentCultureName = CultureName
			_Resources = ValueTemp
			Return True
		End Function
		''' <summary>
		''' Prefers an external section for Name, with the neutral built-ins as defaults for names
		''' the section lacks. If the section or its parsed table is missing, it falls back to the
		''' built-ins for Name.
		''' </summary>
		Private Sub SetCurrentCultureName(ByVal Name As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
			If _LocalizationBase IsNot Nothing Then
				Dim localizationSection As INI.Section = _LocalizationBase.LoadResourceDataSection(Name, GetResourceClassName)
				If localizationSection IsNot Nothing Then
					_Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(localizationSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
					If _Resources IsNot Nothing Then
						_CurrentCultureName = Name
						Exit Sub
					End If
				End If
			End If
			' The ByRef _CurrentCultureName receives the code of the built-in set chosen, or ""
			' when Name has no strings of its own.
			_Resources = GetLocalResources(Name, _CurrentCultureName)
		End Sub

#End Region

#Region "Tag Data Read"
		' Summary:
		'     Thumbnail flag
		Public Overridable Function IsThumbnail() As Boolean
			' Tests bit 0 of SubfileType, or, when only the older tag exists, whether
			' OldSubfileType is 2; a conversion failure yields False. Example: SubfileType 5 has
			' bits 1 and 4 set, so IsThumbnail and IsMask are True and IsPicture is False.
			Try
				If Me.TagExists(ExifTag.SubfileType) Then
					Return (CInt(Me.Tag(ExifTag.SubfileType).Value) And 1) = 1
				ElseIf Me.TagExists(ExifTag.OldSubfileType) Then
					Return CInt(Tag(ExifTag.OldSubfileType).Value) = 2
				End If
			Catch
			End Try
			Return False
		End Function

		' Summary:
		'     Is a picture
		Public Function IsPicture() As Boolean
			' A SubfileType of 0, or any value with bit 2 set, counts as a picture, so 3 is both
			' picture and thumbnail. Without SubfileType, OldSubfileType must be 1, and no tag at
			' all gives False.
			Try
				If TagExists(ExifTag.SubfileType) Then
					Dim c As Integer = CInt(Tag(ExifTag.SubfileType).Value)
					Select Case c
						Case 0
							Return True
						Case Else
							Return (c And 2) = 2
					End Select
				ElseIf Me.TagExists(ExifTag.OldSubfileType) Then
					Return CInt(Tag(ExifTag.OldSubfileType).Value) = 1
				End If
			Catch
			End Try
			Return False
		End Function

		' Summary:
		'     Mask flag
		Public Function IsMask() As Boolean
			' Only SubfileType is consulted; bit 4 marks a mask, and the older tag is ignored.
			Try
				If Me.TagExists(ExifTag.SubfileType) Then
					Return (CInt(Me.Tag(ExifTag.SubfileType).Value) And 4) = 4
				End If
			Catch
			End Try
			Return False
		End Function
		Public Function IFDStart() As UInt32
			Return mv_IFDStart
		End Function
		Public Function Count() As Integer
			' Counts stored tags; mv_Tags must be assigned.
			Return mv_Tags.Length
		End Function
		Public Property Name As String
			Get
				Return mv_Name
			End Get
			Set(value As String)
				mv_Name = value
			End Set
		End Property
#End Region

#Region "Tag Functions"
		''' <summary>
		''' Removes the first tag with this number by sliding later entries down one slot and
		''' shrinking the array. Example: three entries with a match at 1 give I = 2, one entry
		''' copied from 2 to 1, and a resize to 2. An absent tag returns False without touching
		''' Root; otherwise Root is marked dirty, so Root must be set.
		''' </summary>
		Public Function TagDelete(ByVal TagNr As ExifTag) As Boolean
			Dim IndexII As Integer = Array.FindIndex(mv_Tags, Function(Tag As IFDTag) As Boolean
																  Return Tag.Tag = TagNr
															  End Function)
			If IndexII <= -1 Then Return False
			Dim I As Integer = mv_Tags.GetUpperBound(0)
			mv_Tags(IndexII) = Nothing
			' When the match is the last entry no copy is needed, because Resize alone drops it.
			If IndexII < I Then Array.Copy(mv_Tags, IndexII + 1, mv_Tags, IndexII, I - IndexII)
			Array.Resize(mv_Tags, I)
			Root.Dirty = True
			Return True
		End Function
		''' <summary>
		''' Unlike the other Integer overloads, which take a tag number, this one takes a position
		''' in the array; out-of-range positions return False.
		''' </summary>
		Public Function TagDelete(ByVal TagNr As Integer) As Boolean
			If TagNr < 0 OrElse TagNr >= mv_Tags.Length Then Return False
			Dim I As Integer = mv_Tags.GetUpperBound(0)
			mv_Tags(TagNr) = Nothing
			If TagNr < I Then Array.Copy(mv_Tags, TagNr + 1, mv_Tags, TagNr, I - TagNr)
			Array.Resize(mv_Tags, I)
			Root.Dirty = True
			Return True
		End Function
		Public Sub TagDeleteDirties()
			Dim II As Integer = 0
			Dim WasDirty As Boolean = False
			Dim III As Integer
			Dim I As Integer = Me.mv_Tags.GetUpperBound(0)
			Do While II <= I
				If mv_Tags(II).DirtyTag Then
					mv_Tags(II) = Nothing
					For III = II To I - 1
						mv_Tags(III) = mv_Tags(III + 1)
					Next
					I -= 1
					Root.Dirty = True
					WasDirty = True
				Else
					II += 1
				End If
			Loop
			' The array is reallocated only when something was removed.
			If WasDirty Then
				ReDim Preserve mv_Tags(I)
			End If
		End Sub
		''' <summary>
		''' A null tag array raises ArgumentNullException and reports False. On
		''' NullReferenceException the search is tried once more, and False results if that also
		''' throws.
		''' </summary>
		Public Overridable Function TagExists(ByVal TagNr As ExifTag) As Boolean Implements UNI_IFD.TagExists
			Dim IndexII As Integer

			Try
				IndexII = Array.FindIndex(Me.mv_Tags,
															Function(Tag As IFDTag) As Boolean
																Return Tag.Tag = TagNr
															End Function)
				Return IndexII > -1
			Catch ex As NullReferenceException
				Try
					IndexII = Array.FindIndex(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
																  Return Tag.Tag = TagNr
															  End Function)
					Return IndexII > -1
				Catch
					Return False
				End Try
			Catch ex As ArgumentNullException
				Return False
			End Try
		End Function
		''' <summary>
		''' The integer is treated as a tag number and converted to ExifTag for comparison.
		''' </summary>
		Public Overridable Function TagExists(ByVal TagNr As Integer) As Boolean Implements UNI_IFD.TagExists
			Dim IndexII As Integer

			Try
				IndexII = Array.FindIndex(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
															Return Tag.Tag = CType(TagNr, ExifTag)
														End Function)
				Return IndexII > -1
			Catch ex As ArgumentNullException
				Return False
			End Try
		End Function
		''' <summary>
		''' Array.Find returns Nothing when no tag matches, and the catch covers a null array, so
		''' callers must check for Nothing.
		''' </summary>
		Public Overridable Function Tag(ByVal TagNr As ExifTag) As IFDTag
			Dim TagII As IFDTag

			Try
				TagII = Array.Find(Me.mv_Tags, Function(T As IFDTag) As Boolean
												   Return T.Tag = TagNr
											   End Function)
				Return TagII
			Catch ex As ArgumentNullException
				Return Nothing
			End Try
		End Function
		Public Overridable Function Tag(ByVal TagNr As Integer) As IFDTag
			Dim TagII As IFDTag

			Try
				TagII = Array.Find(Me.mv_Tags, Function(T As IFDTag) As Boolean
												   Return T.Tag = CType(TagNr, ExifTag)
											   End Function)
				Return TagII
			Catch ex As ArgumentNullException
				Return Nothing
			End Try
		End Function
		''' <summary>
		''' Positional access: an out-of-range index, or any other exception, yields Nothing instead
		''' of throwing.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal TagIndex As Integer) As IFDTag
			Get
				Try
					Return mv_Tags(TagIndex)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
		End Property
		''' <summary>
		''' Unknown is returned when the tag array is null.
		''' </summary>
		Public Overridable Function TagType(ByVal TagNr As ExifTag) As TIFF_IFDType Implements UNI_IFD.TagType
			Try
				Return (Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												   Return Tag.Tag = TagNr
											   End Function)).ValueType
			Catch ex As ArgumentNullException
				Return TIFF_IFDType.Unknown
			End Try
		End Function
		Public Overridable Function TagType(ByVal TagNr As Integer) As TIFF_IFDType Implements UNI_IFD.TagType
			Try
				Return (Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												   Return Tag.Tag = TagNr
											   End Function)).ValueType
			Catch ex As ArgumentNullException
				Return TIFF_IFDType.Unknown
			End Try
		End Function
		''' <summary>
		''' A missing tag and a null array both give Nothing, so a stored Nothing value looks the
		''' same as an absent tag.
		''' </summary>
		Protected Function TagValue(ByVal TagNr As ExifTag) As Object Implements UNI_IFD.TagValue
			Try
				Return (Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												   Return Tag.Tag = TagNr
											   End Function)).Value
			Catch ex As ArgumentNullException
				Return Nothing
			Catch ex As System.NullReferenceException
				Return Nothing
			End Try
		End Function
		Protected Function TagValue(ByVal TagNr As Integer) As Object Implements UNI_IFD.TagValue
			Try
				Return Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												  Return Tag.Tag = TagNr
											  End Function).Value
			Catch ex As ArgumentNullException
				Return Nothing
			Catch ex As System.NullReferenceException
				Return Nothing
			End Try
		End Function
		''' <summary>
		''' Returns the Length of the first matching tag, or 0 when the tag array is null.
		''' </summary>
		Protected Function TagLength(ByVal TagNr As ExifTag) As Integer Implements UNI_IFD.TagLength
			Try
				Return Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												  Return Tag.Tag = TagNr
											  End Function).Length
			Catch ex As ArgumentNullException
				Return 0
			End Try
		End Function
		Protected Function TagLength(ByVal TagNr As Integer) As Integer Implements UNI_IFD.TagLength
			Try
				Return Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
												  Return Tag.Tag = TagNr
											  End Function).Length
			Catch ex As ArgumentNullException
				Return 0
			End Try
		End Function
		' UNI_IFD Implementation
		Private Function UTag(ByVal TagNr As ExifTag) As UNI_Tag Implements UNI_IFD.Tag
			' Copies the first matching IFDTag's number, type and value into a UNI_Tag for the
			' UNI_IFD interface; returns Nothing when the tag is absent.
			Dim IFD As IFDTag = Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
														   Return Tag.Tag = TagNr
													   End Function)
			If IFD Is Nothing Then Return Nothing

			Dim UniTag As New UNI_Tag With {.Tag = TagNr, .ValueType = IFD.ValueType, .Value = IFD.Value}
			Return UniTag
		End Function
		Private Function UTag(ByVal TagNr As Integer) As UNI_Tag Implements UNI_IFD.Tag
			Dim IFD As IFDTag = Array.Find(Me.mv_Tags, Function(Tag As IFDTag) As Boolean
														   Return Tag.Tag = TagNr
													   End Function)
			If IFD Is Nothing Then Return Nothing

			Dim UniTag As New UNI_Tag With {.Tag = TagNr, .ValueType = IFD.ValueType, .Value = IFD.Value}
			Return UniTag
		End Function
		''' <summary>
		''' Gives Nothing when Root cannot be read.
		''' </summary>
		Public Function ByteOrder() As String
			Try
				Return Root.ByteOrder
			Catch
				Return Nothing
			End Try
		End Function
		''' <summary>
		''' Keeps mv_Tags sorted ascending by tag number. A tag with the same number is replaced;
		''' otherwise the new tag goes before the first larger number, or at the end. Example: with
		''' {256, 258, 273}, adding 257 passes index 0, finds 258 larger at index 1, grows the array
		''' to 4, moves 258 and 273 up one, and puts 257 at 1. Each path that stores the tag marks
		''' Root dirty.
		''' </summary>
		Public Overridable Overloads Function TagAdd(ByVal TagNr As ExifTag, Optional ByVal Value As Object = Nothing, Optional ByVal ValueType As TIFF_IFDType = TIFF_IFDType.Unknown) As IFDTag
			Dim Tag As New IFDTag(TagNr, Value, Root, Me, ValueType)
			Dim I As Integer = Me.mv_Tags.GetUpperBound(0)
			Dim TagIndex As Integer
			' A zero-length array has upper bound -1, so the loop below would not run and the
			' first tag needs its own branch.
			If I = -1 Then
				ReDim Me.mv_Tags(0)
				mv_Tags(0) = Tag
				Root.Dirty = True
				Return Tag
			End If
			For II As Integer = 0 To I
				If mv_Tags(II).Tag = TagNr Then
					mv_Tags(II) = Nothing
					mv_Tags(II) = Tag
					Root.Dirty = True
					Return mv_Tags(II)
				ElseIf mv_Tags(II).Tag > TagNr Then
					'Insert new tag
					I += 1
					ReDim Preserve mv_Tags(I)
					' Shifts from the top down so each entry is moved before its slot is
					' overwritten.
					For TagIndex = I - 1 To II Step -1
						mv_Tags(TagIndex + 1) = mv_Tags(TagIndex)
					Next
					mv_Tags(II) = Tag
					Root.Dirty = True
					Return Tag
				ElseIf II = I Then
					' Add new tag
					I += 1
					ReDim Preserve mv_Tags(I)
					mv_Tags(I) = Tag
					Root.Dirty = True
					Return Tag
				End If
			Next
			Return Nothing
		End Function

#End Region

	End Class

End Namespace
