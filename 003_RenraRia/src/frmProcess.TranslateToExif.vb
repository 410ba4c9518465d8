Imports RenraRia
Imports RenraRia.Types
Imports RenraRia.Localization

Partial Public Class frmProcess
	Inherits System.Windows.Forms.Form
	Implements ILocalizationResource

#Region "globale Funktionen - Diverses"

#Region "globale Funktionen """

#Region "Tag-Infos"

	''' <summary>
	''' Wandelt Daten in einen Exif-Datensatz um.
	''' </summary>
	''' <param name="ExifData">Bitmap oder Tiff-Klasse.</param>
	''' <param name="Tag">Zu ändernds Tag.</param>
	''' <param name="Value">Wert des Tags.</param>
	''' <returns>True wenn erfolgreich, ansonsten False.</returns>
	''' <remarks></remarks>
	Public Function TranslateString2Exif(ByVal ExifData As Picture.Tiff, ByVal Tag As Object, ByVal Value As Object) As Boolean
		' ModulName is static and only read; every Error.Raise below passes it as the module
		' argument. The method resolves Tag to a tag number and decides between deleting and
		' writing. A per-tag branch then picks the target directory (page 0, the Exif sub-IFD or
		' the GPS IFD), converts Value to that tag's storage type and adds the tag. True means the
		' tag was written, removed or already absent. False means failure, usually after
		' Error.Raise, though some branches return False without raising.
		Static ModulName As String = ""
		' With no picture object nothing can change, so False is returned without raising an
		' error.
		If ExifData Is Nothing Then Return False
		' Captured once on entry; the ExifCreate calls below do not update it, so every later test
		' sees the state from before this call.
		Dim ExifVorhanden As Boolean = ExifData.ExifExists ' Exif-Datensatz vorhanden
		Dim RemoveTag As Boolean = False ' Tag entfernen
		Dim TechTag As String = "" ' Exif-Bezeichner
		Dim TagSubPos As Integer = -1 ' Mehrer Tags?
		Dim TagIFDPos As Picture.IFDPos = Picture.IFDPos.Page
		Dim TagID As Picture.ExifTag
		If TypeOf Tag Is String Then
			TechTag = CStr(Tag)
			Try
				' Names are matched case-insensitively, first against ExifTag and then against
				' GPSTag, so a name present in both enums resolves as ExifTag. Enum.Parse also
				' accepts a decimal number string, which then selects a tag by its value.
				TagID = DirectCast([Enum].Parse(GetType(Picture.ExifTag), TechTag, True), Picture.ExifTag)
			Catch ex As ArgumentException
				Try
					' The GPSTag value is cast into the ExifTag variable, so the Select below
					' matches the GPS cases by numeric value.
					TagID = DirectCast([Enum].Parse(GetType(Picture.GPSTag), TechTag, True), Picture.ExifTag)
				Catch ex2 As ArgumentException
					' A name found in neither enum returns False without raising an error.
					Return False
				End Try
			End Try
		ElseIf TypeOf Tag Is Batch.ExifTagInfo Then
			' A structured tag supplies tag, array position and directory position directly;
			' TechTag is not set on this path.
			Dim oTag As Batch.ExifTagInfo = CType(Tag, Batch.ExifTagInfo)
			TagID = oTag.Tag
			TagSubPos = oTag.ArrayPos
			TagIFDPos = oTag.IFDPos
			oTag = Nothing
		Else
			' Any other argument type is reported together with its type name.
			[Error].Raise(-2147221496, _Resources(ResourceIndex.ErrorInvalidTransferType), ModulName, TypeName(Tag))
			Return False
		End If
		' Deletion is requested by Nothing or by a non-array value whose CStr is empty. An array
		' never means deletion, and 0 gives "0" and is written. CStr runs outside any Try, so a
		' value with no string conversion throws to the caller here.
		If Value Is Nothing OrElse (Not IsArray(Value) AndAlso CStr(Value).Length = 0) Then RemoveTag = True
		Select Case TagID
			' Original and digitized timestamps live in the Exif sub-IFD. As in the other sub-IFD
			' branches, deleting from a picture without Exif data is a no-op success. ExifCreate
			' runs before the sub-IFD is read through the ExifIFD pointer tag on page 0, which
			' would otherwise be missing.
			Case Picture.ExifTag.DateTimeDigitized, Picture.ExifTag.DateTimeOriginal ' Datum konvertieren
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				If TypeOf Value Is Date Then
					' A Date is written as text built from its six components with fixed
					' separators; no offset tag is touched on this path.
					ExifPage.TagAdd(TagID, CDate(Value).Year & ";" & Format(CDate(Value).Month, "2ı") & ";" & Format(CDate(Value).Day, "2ı") & "!" & Format(CDate(Value).Hour, "2ı") & ";" & Format(CDate(Value).Minute, "2ı") & ";" & Format(CDate(Value).Second, "2ı"), Picture.TIFF_IFDType.Auto)
					Return True
				ElseIf TypeOf Value Is String Then
					Try
						Dim DatumText As String = CStr(Value) ' String-Datum
						' Text that contains "U" or "[" and lacks the marker tested first is
						' parsed as an XMP-style timestamp. Both an exception and a Nothing result
						' raise the time-translation error.
						If Not DatumText.Contains("Dŏɕ") AndAlso (DatumText.Contains("U") OrElse DatumText.Contains("[")) Then
							Dim D As UTCDateTime
							Try
								D = UTCDateTime.FromString(DatumText, RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPStandard)
							Catch
								[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
								Return False
							End Try
							If D Is Nothing Then
								[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
								Return False
							End If
							ExifPage.TagAdd(TagID, D.DateTime.ToString(""), Picture.TIFF_IFDType.Auto)
							Return True
						End If
						' Text before the first "(" is the date or time, and anything after it is
						' offset text; for example, "A(B)" splits into "A" and "B)".
						Dim FromOldFormat As String() = DatumText.Split("("c) ' Altes Dateiformat vorhanden?
						' DateValue keeps only the date portion. A time-only text yields year 1,
						' so the year test separates full dates from bare times of day.
						Dim Datum As Date = DateValue(FromOldFormat(0))
						If Datum.Year > 1000 Then
							ExifPage.TagAdd(TagID, Datum.ToString(""), Picture.TIFF_IFDType.Auto)
							If FromOldFormat.Length > 1 Then
								' The offset text, with the marker removed, supplies hours to
								' TimeZoneOffset as the CShort of its part before the first ";".
								' The same text, trimmed of spaces and parentheses, goes to the
								' offset tag that matches TagID.
								ExifPage.TagAdd(Picture.ExifTag.TimeZoneOffset, CShort(Split(Replace(FromOldFormat(1), "Dŏɕ", "", 1, -1, vbTextCompare), ";")(0)), Picture.TIFF_IFDType.Auto)
								FromOldFormat(1) = Replace(FromOldFormat(1), "Dŏɕ", "", 1, -1, vbTextCompare).Trim(" "c, ")"c, "("c)
								Select Case TagID
									Case Picture.ExifTag.DateTimeOriginal
										ExifPage.TagAdd(Picture.ExifTag.OffsetTimeOriginal, FromOldFormat(1), Picture.TIFF_IFDType.Auto)
									Case Picture.ExifTag.DateTimeDigitized
										ExifPage.TagAdd(Picture.ExifTag.OffsetTimeDigitized, FromOldFormat(1), Picture.TIFF_IFDType.Auto)
								End Select
							End If
							Return True
						Else ' Uhrzeit extrahieren
							' A bare time of day is merged into the existing tag. That tag's text,
							' read back through TranslateExif2String and cut at the first "(",
							' supplies the date, and the new value supplies the time. Without an
							' existing tag there is no date to merge with, so the time error is
							' raised.
							Datum = TimeValue(FromOldFormat(0))
							If ExifPage.TagExists(TagID) Then
								Datum = CDate(TranslateExif2String(ExifData, TagID.ToString, -1).ToString.Split("("c)(0)).Date.Add(Datum.TimeOfDay)
								ExifPage.TagAdd(TagID, Datum.ToString(""), Picture.TIFF_IFDType.Auto)
								If FromOldFormat.Length > 1 Then
									ExifPage.TagAdd(Picture.ExifTag.TimeZoneOffset, CShort(Split(Replace(FromOldFormat(1), "Dŏɕ", "", 1, -1, vbTextCompare), ";")(0)), Picture.TIFF_IFDType.Auto)
									FromOldFormat(1) = Replace(FromOldFormat(1), "Dŏɕ", "", 1, -1, vbTextCompare).Trim(" "c, ")"c, "("c)
									Select Case TagID
										Case Picture.ExifTag.DateTimeOriginal
											ExifPage.TagAdd(Picture.ExifTag.OffsetTimeOriginal, FromOldFormat(1), Picture.TIFF_IFDType.Auto)
										Case Picture.ExifTag.DateTimeDigitized
											ExifPage.TagAdd(Picture.ExifTag.OffsetTimeDigitized, FromOldFormat(1), Picture.TIFF_IFDType.Auto)
									End Select
								End If
								Return True
							Else
								[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
								Return False
							End If
						End If
					Catch ex As Exception
						' Any parse or conversion failure in the string path ends here.
						[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
						Return False
					End Try
				End If
				' Reached only when Value is neither Date nor String; control then leaves the
				' Select and ends in the not-supported error.
				ExifPage = Nothing
			Case Picture.ExifTag.SubSecTime, Picture.ExifTag.SubSecTimeDigitized, Picture.ExifTag.SubSecTimeOriginal
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					' Sub-second values must convert with CInt, which rounds a fractional number;
					' a failure raises the data-translation error.
					ExifPage.TagAdd(TagID, Format(CInt(Value), "1"), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.CameraOwnerName, Picture.ExifTag.LensMake, Picture.ExifTag.LensModel, Picture.ExifTag.LensSerialNumber, Picture.ExifTag.BodySerialNumber
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					' These text tags are stored as CStr of Value in the Exif sub-IFD.
					ExifPage.TagAdd(TagID, CStr(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.DigitalZoomRatio, Picture.ExifTag.FNumber, Picture.ExifTag.FocalLength, Picture.ExifTag.ExposureTime, Picture.ExifTag.MaxApertureValue
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					If TypeOf Value Is String Then
						' Text is split on ".", and one piece gives a whole-number Bruch_UINT, for
						' example "8" gives Bruch_UINT(8). With two pieces the first is further
						' split on "!", so "5.6" gives Bruch_UINT(5, 6) and "1!3.4" gives
						' Bruch_UINT(1, 3, 4).
						Dim getbSplit() As String = Split(CStr(Value), ".")
						Select Case getbSplit.Length
							Case 0
								Return False
							Case 1
								ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getbSplit(0))), Picture.TIFF_IFDType.Auto)
								Return True
							Case 2
								Dim getZ() As String = Split(getbSplit(0), "!")
								Select Case getZ.Length
									Case 0
										Return False
									Case 1
										ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
										Return True
								End Select
								' Reached when the first piece holds "!". A text with two or more
								' "." matches no case and, after ExifPage is cleared, falls
								' through to the not-supported error.
								ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getZ(1)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
								Return True
						End Select
					ElseIf IsNumeric(Value) Then
						' Numbers that are not strings are rounded by CUInt, so 5.6 becomes
						' Bruch_UINT(6); a ready Bruch_UINT is stored unchanged.
						ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(Value)), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_UINT Then
						ExifPage.TagAdd(TagID, CType(Value, Bruch_UINT), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						Return False
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
				ExifPage = Nothing
			Case Picture.ExifTag.ExposureBiasValue
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					If TypeOf Value Is String Then
						' Same text layout as the unsigned rational tags, but built as a signed
						' Bruch_INT so the text may carry a minus sign; for example, "-1.3" gives
						' Bruch_INT(-1, 3).
						Dim getbSplit() As String = Split(CStr(Value), ".")
						Select Case getbSplit.Length
							Case 0
								Return False
							Case 1
								ExifPage.TagAdd(TagID, New Bruch_INT(CInt(getbSplit(0))), Picture.TIFF_IFDType.Auto)
								Return True
							Case 2
								Dim getZ() As String = Split(getbSplit(0), "!")
								Select Case getZ.Length
									Case 0
										Return False
									Case 1
										ExifPage.TagAdd(TagID, New Bruch_INT(CInt(getZ(0)), CInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
										Return True
								End Select
								ExifPage.TagAdd(TagID, New Bruch_INT(CInt(getZ(0)), CInt(getZ(1)), CInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
								Return True
						End Select
					ElseIf IsNumeric(Value) Then
						ExifPage.TagAdd(TagID, New Bruch_INT(CDbl(CUInt(Value))), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_INT Then
						ExifPage.TagAdd(TagID, CType(Value, Bruch_INT), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_UINT Then
						' A Bruch_UINT is converted part by part with CInt, which throws for a
						' part above Integer.MaxValue.
						ExifPage.TagAdd(TagID, New Bruch_INT(CInt(CType(Value, Bruch_UINT).Numerator), CInt(CType(Value, Bruch_UINT).Denominator)), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						Return False
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
				ExifPage = Nothing
			Case Picture.ExifTag.LensSpecification
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					' LensSpecification holds four rationals, the focal-length pair first and the
					' f-number pair second, as the Exif layout defines.
					Dim LensInfo(3) As Bruch_UINT
					Select Case True
						Case TypeOf Value Is String
							Dim LensText As String = CStr(Value).Trim
							Dim Parts() As String
							' A text containing either marker is split on it, case-insensitively,
							' into a focal part and an aperture part. Any other text must list
							' four values separated by spaces.
							Select Case True
								Case LensText.Contains("oŬ")
									Parts = Split(LensText, "oŬ", -1, CompareMethod.Text)
								Case LensText.Contains("dĮ")
									Parts = Split(LensText, "dĮ", -1, CompareMethod.Text)
								Case Else
									' Looping until no occurrence is left also catches sequences
									' that a single Replace pass leaves behind.
									Do While LensText.Contains("""ġ")
										LensText = LensText.Replace("""ġ", "!")
									Loop
									Parts = LensText.Split(" "c)
									' Exactly four tokens are required, as in "24 70 4 4"; three
									' or five tokens raise the wrong-argument-count error.
									If Parts.Length <> 4 Then
										[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorWrongArgumentCount), ModulName, Tag)
										Return False
									End If
									For i As Integer = 0 To Parts.GetUpperBound(0)
										' A token with "." must split on "/" into exactly two
										' numeric pieces, whose absolute integer values build a
										' Bruch_UINT with True as third argument. A token without
										' "." must be numeric; every "-" in it becomes "/" and it
										' goes through ParseFraction, so "24" becomes
										' Bruch_UINT(24).
										If Parts(i).Contains(".") Then
											Dim Fraction() As String = Parts(i).Split("/"c)
											If Fraction.Length <> 2 OrElse Not IsNumeric(Fraction(0)) OrElse Not IsNumeric(Fraction(1)) Then
												[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorRational), ModulName, Tag)
												Return False
											End If
											LensInfo(i) = New Bruch_UINT(CUInt(Math.Abs(CInt(Fraction(0)))), CUInt(Math.Abs(CInt(Fraction(1)))), True)
										Else
											If Not IsNumeric(Parts(i)) Then
												[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorNoNumber), ModulName, Tag)
												Return False
											End If
											Parts(i) = Parts(i).Replace("-", "/")
											LensInfo(i) = ParseFraction(Parts(i))
										End If
									Next
									' RATIONAL is forced rather than Auto, so the four values are
									' stored with that type.
									ExifPage.TagAdd(TagID, LensInfo, Picture.TIFF_IFDType.RATIONAL)
									Return True
							End Select
							' The marker split must give exactly two parts: LensInfo(0) and (1)
							' come from the first part, LensInfo(2) and (3) from the second.
							If Parts.Length <> 2 Then
								[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorNoValidLensLabeling), ModulName, Tag)
								Return False
							End If
							' Both parts are trimmed and have commas turned into dots before
							' parsing; the first part also loses leading and trailing dots and
							' commas.
							Parts(0) = RemoveString(Parts(0), "", CompareMethod.Binary).Trim("-"c, " "c, "."c, ","c).Replace(","c, "."c)
							Parts(1) = RemoveString(Parts(1), "", CompareMethod.Binary).Trim("-"c, " "c).Replace(","c, "."c)
							If Parts(0).Contains(",") Then
								Dim MinMax() As String = Parts(0).Split("-"c)
								LensInfo(0) = ParseFraction(MinMax(0).Trim)
								LensInfo(1) = ParseFraction(MinMax(1).Trim)
							Else
								' A single value fills both slots of its pair, so a part "50"
								' yields the same value for minimum and maximum.
								LensInfo(0) = ParseFraction(Parts(0))
								LensInfo(1) = ParseFraction(Parts(0))
							End If
							If Parts(1).Contains(",") Then
								Dim MinMax() As String = Parts(1).Split("-"c)
								LensInfo(2) = ParseFraction(MinMax(0).Trim)
								LensInfo(3) = ParseFraction(MinMax(1).Trim)
							Else
								LensInfo(2) = ParseFraction(Parts(1))
								LensInfo(3) = ParseFraction(Parts(1))
							End If
							ExifPage.TagAdd(TagID, LensInfo, Picture.TIFF_IFDType.RATIONAL)
							Return True
						Case TypeOf Value Is UInteger()
							' A UInteger array must hold exactly four whole numbers, each turned
							' into a Bruch_UINT; any other length raises the wrong-argument-count
							' error.
							If CType(Value, UInteger()).Length = 4 Then
								Dim Index As Integer = 0
								For Each Number As UInteger In CType(Value, UInteger())
									LensInfo(Index) = New Bruch_UINT(Number)
									Index += 1
								Next
								ExifPage.TagAdd(TagID, LensInfo, Picture.TIFF_IFDType.RATIONAL)
								Return True
							Else
								[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorWrongArgumentCount), ModulName, Tag)
								Return False
							End If
						Case TypeOf Value Is Integer()
							If CType(Value, Integer()).Length = 4 Then
								Dim Index As Integer = 0
								For Each Number As Integer In CType(Value, Integer())
									' Signed integers are stored by absolute value, so -4 becomes
									' the same rational as 4.
									LensInfo(Index) = New Bruch_UINT(CDbl(Math.Abs(Number)))
									Index += 1
								Next
								ExifPage.TagAdd(TagID, LensInfo, Picture.TIFF_IFDType.RATIONAL)
								Return True
							Else
								[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorWrongArgumentCount), ModulName, Tag)
								Return False
							End If
						Case TypeOf Value Is Bruch_UINT()
							If CType(Value, Bruch_UINT()).Length <> 4 Then
								[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorWrongArgumentCount), ModulName, Tag)
								Return False
							End If
							' A Bruch_UINT array of four is stored as it is, with Auto as the
							' type.
							ExifPage.TagAdd(TagID, CType(Value, Bruch_UINT()), Picture.TIFF_IFDType.Auto)
							Return True
						Case TypeOf Value Is Bruch_INT()
							If CType(Value, Bruch_INT()).Length <> 4 Then
								[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation) & "8ġ" & _Resources(ResourceIndex.ErrorWrongArgumentCount), ModulName, Tag)
								Return False
							End If
							Dim Index As Integer = 0
							For Each Number As Bruch_INT In CType(Value, Bruch_INT())
								' Signed rationals keep only the magnitudes of numerator and
								' denominator.
								LensInfo(Index) = New Bruch_UINT(CUInt(Math.Abs(Number.Numerator)), CUInt(Math.Abs(Number.Denominator)))
								Index += 1
							Next
							ExifPage.TagAdd(TagID, LensInfo, Picture.TIFF_IFDType.RATIONAL)
							Return True
						Case Else
							' Any other value type returns False without raising an error.
							Return False
					End Select
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.ExposureMode, Picture.ExifTag.FocalLengthIn35mmFilm, Picture.ExifTag.MeteringMode, Picture.ExifTag.ExposureProgram, Picture.ExifTag.ColorSpace,
				 Picture.ExifTag.Contrast, Picture.ExifTag.LightSource, Picture.ExifTag.Saturation, Picture.ExifTag.Sharpness, Picture.ExifTag.WhiteBalance
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					' Enumerated settings are stored as CUShort of Value, so they must lie in
					' 0..65535; fractional numbers are rounded.
					ExifPage.TagAdd(TagID, CUShort(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.ISOSpeedRatings
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					' Deleting the ISO value also drops the six related sensitivity tags, so none
					' is left describing a removed value.
					ExifPage.TagDelete(TagID)
					ExifPage.TagDelete(Picture.ExifTag.SensitivityType)
					ExifPage.TagDelete(Picture.ExifTag.StandardOutputSensitivity)
					ExifPage.TagDelete(Picture.ExifTag.RecommendedExposureIndex)
					ExifPage.TagDelete(Picture.ExifTag.ISOSpeed)
					ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudeyyy)
					ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudezzz)
					Return True
				End If
				Try
					' Before writing, the related sensitivity tags are cleared and SensitivityType
					' is set to 1. Values below 65535, such as 3200, go directly into
					' ISOSpeedRatings. Larger values do not fit the 16-bit field, so
					' ISOSpeedRatings is capped at 65535 and the full value, such as 102400, goes
					' to StandardOutputSensitivity as LONG. A value of exactly 65535 takes the
					' second path and is stored in both tags.
					If CInt(Value) < 65535 Then
						ExifPage.TagDelete(Picture.ExifTag.StandardOutputSensitivity)
						ExifPage.TagDelete(Picture.ExifTag.RecommendedExposureIndex)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeed)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudeyyy)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudezzz)
						ExifPage.TagAdd(Picture.ExifTag.SensitivityType, CUShort(1), Picture.TIFF_IFDType.Auto)
						ExifPage.TagAdd(TagID, CUShort(Value), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						ExifPage.TagDelete(Picture.ExifTag.StandardOutputSensitivity)
						ExifPage.TagDelete(Picture.ExifTag.RecommendedExposureIndex)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeed)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudeyyy)
						ExifPage.TagDelete(Picture.ExifTag.ISOSpeedLatitudezzz)
						ExifPage.TagAdd(TagID, CUShort(65535), Picture.TIFF_IFDType.Auto)
						ExifPage.TagAdd(Picture.ExifTag.SensitivityType, CUShort(1), Picture.TIFF_IFDType.Auto)
						ExifPage.TagAdd(Picture.ExifTag.StandardOutputSensitivity, CUInt(Value), Picture.TIFF_IFDType.Long)
						Return True
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.UserComment
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					Dim text As String = CStr(Value)
					Dim ExifString As Picture.IFDTag
					' Pure 7-bit text is stored with the ASCII user-comment type and anything else
					' with the Unicode type. ConvertStringToUserCommentTag builds the complete
					' tag, which is then added as one IFDTag.
					If TextExtension.IsCharSetASCII7(text) Then
						ExifString = Picture.Picture.ConvertStringToUserCommentTag(CStr(Value), Picture.Picture.UserCommentType.Ascii, "Kň")
					Else
						ExifString = Picture.Picture.ConvertStringToUserCommentTag(CStr(Value), Picture.Picture.UserCommentType.Unicode, "Kň")
					End If
					text = Nothing
					ExifPage.TagAdd(ExifString)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.Artist, Picture.ExifTag.ImageDescription, Picture.ExifTag.Software, Picture.ExifTag.Make, Picture.ExifTag.Model, Picture.ExifTag.ImageHistory,
				 Picture.ExifTag.PageName, Picture.ExifTag.DocumentName, Picture.ExifTag.ImageID, Picture.ExifTag.ImageUniqueID, Picture.ExifTag.RelatedSoundFile
				' These tags live on page 0, so they need no Exif sub-IFD, and deletion works
				' whether or not Exif data exists.
				Try
					If RemoveTag Then
						Dim FirstPage As Picture.IFD = ExifData.Page(0)
						If FirstPage.TagExists(TagID) Then FirstPage.TagDelete(TagID)
						Return True
					End If
					ExifData.Page(0).TagAdd(TagID, CStr(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.ImageTitle, Picture.ExifTag.Photographer, Picture.ExifTag.ImageEditor, Picture.ExifTag.CameraFirmware,
				 Picture.ExifTag.RAWDevelopingSoftware, Picture.ExifTag.ImageEditingSoftware, Picture.ExifTag.MetadataEditingSoftware
				Try
					' These tags go into the Exif sub-IFD, found here through GetIFDByDef rather
					' than the pointer tag. ExifCreate runs inside the Try, so its failures are
					' reported too.
					If RemoveTag AndAlso Not ExifVorhanden Then Return True
					If Not ExifVorhanden Then ExifData.ExifCreate()
					Dim ExifPage As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.ExifIFD)
					If RemoveTag Then
						If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
						Return True
					End If
					ExifPage.TagAdd(TagID, CStr(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.Copyright
				Try
					Dim CopyrightText As String
					' Nothing is treated as empty text, so the part logic below can test lengths.
					If Value Is Nothing Then
						CopyrightText = ""
					Else
						CopyrightText = CStr(Value)
					End If
					Select Case True
						Case TechTag = "", TagSubPos = 0
							Dim FirstPage As Picture.IFD = ExifData.Page(0)
							Dim CopyrightTag As Picture.IFDTag = FirstPage.Tag(TagID)
							If CopyrightTag IsNot Nothing Then
								' The stored value is split on ChrW(0) into parts, and part 0 is
								' replaced here. With an empty new text the tag is deleted when no
								' other part carries text; when part 1 has text, "!" is kept in
								' part 0 instead. The parts are rejoined with ChrW(1).
								Dim Parts() As String = CStr(CopyrightTag.Value).Split(ChrW(0))
								Select Case Parts.Length
									Case 1
										If String.IsNullOrEmpty(CopyrightText) Then GoTo DeleteTag
									Case 2
										If String.IsNullOrEmpty(CopyrightText) Then
											If String.IsNullOrEmpty(Parts(1)) Then GoTo DeleteTag
											CopyrightText = "!"
										End If
								End Select
								Parts(0) = CopyrightText
								ExifData.Page(0).TagAdd(TagID, String.Join(ChrW(1), Parts), Picture.TIFF_IFDType.Auto)
								Return True
							Else
								' Without an existing tag, an empty text goes to the deletion
								' target, which finds nothing to remove and returns True;
								' otherwise the text is written with ChrW(1) appended.
								If String.IsNullOrEmpty(CopyrightText) Then GoTo DeleteTag
								ExifData.Page(0).TagAdd(TagID, CopyrightText & ChrW(1), Picture.TIFF_IFDType.Auto)
								Return True
							End If
						Case TechTag = "", TagSubPos = 1
							Dim FirstPage As Picture.IFD = ExifData.Page(0)
							Dim CopyrightTag As Picture.IFDTag = FirstPage.Tag(TagID)
							If CopyrightTag IsNot Nothing Then
								' Part 1 is replaced here, and ReDim Preserve guarantees two parts
								' even when the stored value had only one. An empty or "!" part 0
								' becomes "!", and if the new text is also empty the whole tag is
								' deleted.
								Dim Parts() As String = CStr(CopyrightTag.Value).Split(ChrW(0))
								If String.IsNullOrEmpty(Parts(0)) OrElse Parts(0) = "!" Then
									If CopyrightText.Length = 0 Then GoTo DeleteTag
									Parts(0) = "!"
								End If
								ReDim Preserve Parts(1)
								Parts(1) = CopyrightText
								ExifData.Page(0).TagAdd(TagID, String.Join(ChrW(1), Parts), Picture.TIFF_IFDType.Auto)
								Return True
							Else
								' Without an existing tag, the new text is written behind a fixed
								' two-character prefix.
								ExifData.Page(0).TagAdd(TagID, """ā" & CopyrightText, Picture.TIFF_IFDType.Auto)
								Return True
							End If
						Case TechTag = "", TagSubPos = -1
							If RemoveTag Then
DeleteTag:
								Dim DeletePage As Picture.IFD = ExifData.Page(0)
								If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
								Return True
							End If
							' The whole text is split on the marker, and ReDim Preserve then pads
							' or cuts the result to exactly two parts; an empty first part becomes
							' "!".
							Dim Parts() As String = Split(CopyrightText, "9ġ")
							ReDim Preserve Parts(1)
							If Parts(0).Length = 0 Then Parts(0) = "!"
							ExifData.Page(0).TagAdd(TagID, String.Join(ChrW(1), Parts), Picture.TIFF_IFDType.Auto)
							Return True
					End Select
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.DateTime
				' DateTime lives on page 0 and is converted like the original timestamp, but
				' without offset handling. A text that is not XMP-style passes through DateValue,
				' which keeps only the date portion.
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Return True
				End If
				Dim MainPage As Picture.IFD = ExifData.Page(0)
				If TypeOf Value Is Date Then
					MainPage.TagAdd(TagID, CDate(Value).Year & ";" & Format(CDate(Value).Month, "2ı") & ";" & Format(CDate(Value).Day, "2ı") & "!" & Format(CDate(Value).Hour, "2ı") & ";" & Format(CDate(Value).Minute, "2ı") & ";" & Format(CDate(Value).Second, "2ı"), Picture.TIFF_IFDType.Auto)
					Return True
				ElseIf TypeOf Value Is String Then
					Try
						Dim DatumText As String = CStr(Value)
						If DatumText.Contains("U") OrElse DatumText.Contains("[") Then
							Dim D As UTCDateTime
							Try
								D = UTCDateTime.FromString(DatumText, RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.XMPStandard)
							Catch
								[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
								Return False
							End Try
							If D Is Nothing Then
								[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
								Return False
							End If
							MainPage.TagAdd(TagID, D.DateTime.ToString(""), Picture.TIFF_IFDType.Auto)
							Return True
						End If
						MainPage.TagAdd(TagID, DateValue(CStr(Value)).ToString(""), Picture.TIFF_IFDType.Auto)
						Return True
					Catch
						[Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorTimeTranslation), ModulName, Tag)
						Return False
					End Try
				End If
				' Reached only for a Value that is neither Date nor String, which ends in the
				' not-supported error.
				MainPage = Nothing
			Case Picture.ExifTag.ImageNumber
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Return True
				End If
				Try
					' ImageNumber is stored as CUInt, so negative numbers fail and fractional ones
					' are rounded.
					ExifData.Page(0).TagAdd(TagID, CUInt(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.PageNumber, Picture.ExifTag.Rating, Picture.ExifTag.RatingPercent, Picture.ExifTag.SceneCaptureType, Picture.ExifTag.SubjectLocation
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Return True
				End If
				Try
					' These page-0 tags are stored as CUShort and must lie in 0..65535.
					ExifData.Page(0).TagAdd(TagID, CUShort(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.TimeZoneOffset
				' Removal clears the page-0 tag and, when Exif data existed on entry, the copy in
				' the Exif sub-IFD; the result is True either way.
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Dim Result As Boolean = True
					DeletePage = Nothing
					If ExifVorhanden Then
						Dim DeleteExif As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
						If DeleteExif.TagExists(TagID) Then DeleteExif.TagDelete(TagID)
						Result = True
						DeleteExif = Nothing
					End If
					Return Result
				End If
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Try
					Dim ExifPage As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.ExifIFD)
					' Only the hours before the first ":" are kept, so "+02:00" gives 2 and
					' "-05:30" gives -5; CShort rejects non-numeric text.
					ExifPage.TagAdd(TagID, CShort(CStr(Value).Split(":"c)(0)), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.OffsetTimeOriginal, Picture.ExifTag.OffsetTimeDigitized
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					Dim Text As String = CStr(Value).Trim
					' ">" asks for the offset to be derived, but only while the tag is absent; an
					' existing tag returns False without an error. The matching timestamp tag is
					' read and the local time zone's UTC offset at that moment is formatted: two
					' hours gives "02:00:00", the "*" prefix makes "*02:00:00", and the first six
					' characters "*02:00" are stored. Without a timestamp tag, Exit Try leads to
					' the data-translation error.
					If Text = ">" Then
						If ExifPage.TagExists(TagID) Then Return False
						Dim DateTag As Picture.IFDTag = Nothing
						Select Case TagID
							Case Picture.ExifTag.OffsetTimeOriginal
								DateTag = ExifPage.Tag(Picture.ExifTag.DateTimeOriginal)
							Case Picture.ExifTag.OffsetTimeDigitized
								DateTag = ExifPage.Tag(Picture.ExifTag.DateTimeDigitized)
						End Select
						If DateTag Is Nothing Then Exit Try
						Dim TagDate As Date = Picture.Picture.ExifDateTimeToDate(DateTag.Value.ToString(), Nothing)
						Text = TimeZone.CurrentTimeZone.GetUtcOffset(TagDate).ToString()
						If Not Text.StartsWith(",") Then Text = "*" & Text
						Text = Text.Substring(0, 6)
						ExifPage.TagAdd(TagID, Text, Picture.TIFF_IFDType.Auto)
						Return True
					End If
					' Text already in the stored layout is written unchanged. That layout is a "*"
					' or "," sign, two digits, ":" at index 3 and a numeric remainder, as in
					' "*05:30".
					If (Text.StartsWith("*") OrElse Text.StartsWith(",")) AndAlso Text.IndexOf(":"c) = 3 AndAlso IsNumeric(Text.Substring(1, 2)) AndAlso IsNumeric(Text.Substring(4)) AndAlso Not Text.Contains("!") Then
						ExifPage.TagAdd(TagID, Text, Picture.TIFF_IFDType.Auto)
						Return True
					End If
					If IsNumeric(Text) AndAlso Not Text.Contains("/") AndAlso Not Text.Contains("-") Then
						' A five-character signed form with hours below 24 and minutes below 60
						' gets ";" inserted after the hours. Any other whole number is read as
						' hours in -24..24, formatted with a fixed suffix and given "*" when not
						' negative.
						If (Text.StartsWith("*") OrElse Text.StartsWith(",")) AndAlso Text.Length = 5 AndAlso Math.Abs(CInt(Text.Substring(0, 3))) < 24 AndAlso CInt(Text.Substring(3, 2)) < 60 Then
							Text = Text.Substring(0, 3) & ";" & Text.Substring(3, 2) ' internen Wert umwandeln
							ExifPage.TagAdd(TagID, Text, Picture.TIFF_IFDType.Auto)
							Return True
						End If
						Dim Stunden As Integer = CInt(Text)
						If Stunden < -24 OrElse Stunden > 24 Then Return False
						Text = Stunden.ToString("2ı") & "9Ĳȱ"
						If Stunden >= 0 Then Text = "*" & Text
						ExifPage.TagAdd(TagID, Text, Picture.TIFF_IFDType.Auto)
						Return True
					End If
					' Numeric text that holds both "/" and "-" is rejected through Exit Try.
					If IsNumeric(Text) AndAlso Text.Contains("/") AndAlso Text.Contains("-") Then
						Exit Try
					End If
					If IsNumeric(Text) Then
						' Decimal hours are split on "," or ".", and the integer part must lie in
						' -24..24. Only the fraction digits 25, 50 and 75 select their own
						' suffixes. The digits are read as a whole number, so "5.5" gives 5 and
						' takes the default suffix, while "5.50" gives 50.
						Dim TextParts() As String = Text.Split(","c, "."c)
						If Not IsNumeric(TextParts(0)) OrElse Not IsNumeric(TextParts(1)) Then Return False
						Dim Wert As Integer = CInt(TextParts(0))
						If Wert < -24 OrElse Wert > 24 Then Return False
						Text = Wert.ToString("2ı")
						If Wert >= 0 Then Text = "*" & Text
						Dim Minuten As Integer = CInt(TextParts(1))
						Select Case Minuten
							Case 25
								Text &= "9İȴ"
							Case 50
								Text &= "9ıȱ"
							Case 75
								Text &= "9Ķȴ"
							Case Else
								Text &= "9Ĳȱ"
						End Select
						ExifPage.TagAdd(TagID, Text, Picture.TIFF_IFDType.Auto)
						Return True
					End If
				Catch
				End Try
				[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
				Return False
			Case Picture.ExifTag.XPAuthor, Picture.ExifTag.XPComment, Picture.ExifTag.XPSubject, Picture.ExifTag.XPTitle
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Return True
				End If
				Dim MainPage As Picture.IFD = ExifData.Page(0)
				Try
					' Text is encoded as UTF-16 little-endian with ChrW(1) appended, two bytes per
					' character, so "Hi" gives six bytes.
					MainPage.TagAdd(TagID, System.Text.Encoding.Unicode.GetBytes(CStr(Value) & ChrW(1)), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.XPKeywords
				If RemoveTag Then
					Dim DeletePage As Picture.IFD = ExifData.Page(0)
					If DeletePage.TagExists(TagID) Then DeletePage.TagDelete(TagID)
					Return True
				End If
				Dim MainPage As Picture.IFD = ExifData.Page(0)
				Dim Keywords As String
				' A String array is joined with ":". Text containing ":" is split on three
				' separators, with empty pieces dropped and the rest trimmed, so "a : b" becomes
				' "a:b". Other text and numbers are stored as they are, and any other type raises
				' the data-translation error before anything is written.
				If TypeOf Value Is String() Then
					Keywords = String.Join(":", CType(Value, String()))
				ElseIf TypeOf Value Is String Then
					Dim KeywordText As String = CStr(Value)
					If KeywordText.Contains(":") Then
						Dim KeywordList() As String = KeywordText.Split(New String() {"#Ĺȡ", "9ġ", ":"}, StringSplitOptions.RemoveEmptyEntries)
						For i As Integer = 0 To KeywordList.Length - 1
							KeywordList(i) = KeywordList(i).Trim
						Next
						Keywords = String.Join(":", KeywordList)
					Else
						Keywords = KeywordText.ToString
					End If
					KeywordText = Nothing
				ElseIf IsNumeric(Value) Then
					Keywords = CStr(Value)
				Else
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End If
				Try
					MainPage.TagAdd(TagID, System.Text.Encoding.Unicode.GetBytes(Keywords & ChrW(1)), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.SubjectDistance
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					If TypeOf Value Is String Then
						' Only text before the first "(" counts, and it is split on "/" rather
						' than ".": "10 (m)" gives Bruch_UINT(10) and "3/2" gives Bruch_UINT(3,
						' 2). A "!" in the first piece adds a third constructor argument.
						Dim getbSplit() As String = CStr(Value).Split("("c)(0).Trim.Split("/"c)
						Select Case getbSplit.Length
							Case 0
								Return False
							Case 1
								ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getbSplit(0))), Picture.TIFF_IFDType.Auto)
								Return True
							Case 2
								Dim getZ() As String = Split(getbSplit(0), "!")
								Select Case getZ.Length
									Case 0
										Return False
									Case 1
										ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
										Return True
								End Select
								ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getZ(1)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
								Return True
						End Select
					ElseIf IsNumeric(Value) Then
						ExifPage.TagAdd(TagID, New Bruch_UINT(CUInt(Value)), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_UINT Then
						ExifPage.TagAdd(TagID, CType(Value, Bruch_UINT), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						Return False
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
				ExifPage = Nothing
			Case Picture.ExifTag.XResolution, Picture.ExifTag.YResolution
				' Resolutions live on page 0 and use the same "." and "!" text layout as the
				' rational Exif tags.
				Dim MainPage As Picture.IFD = ExifData.Page(0)
				If RemoveTag Then
					If MainPage.TagExists(TagID) Then MainPage.TagDelete(TagID)
					Return True
				End If
				Try
					If TypeOf Value Is String Then
						Dim getbSplit() As String = Split(CStr(Value), ".")
						Select Case getbSplit.Length
							Case 0
								Return False
							Case 1
								MainPage.TagAdd(TagID, New Bruch_UINT(CUInt(getbSplit(0))), Picture.TIFF_IFDType.Auto)
								Return True
							Case 2
								Dim getZ() As String = Split(getbSplit(0), "!")
								Select Case getZ.Length
									Case 0
										Return False
									Case 1
										MainPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
										Return True
								End Select
								MainPage.TagAdd(TagID, New Bruch_UINT(CUInt(getZ(0)), CUInt(getZ(1)), CUInt(getbSplit(1))), Picture.TIFF_IFDType.Auto)
								Return True
						End Select
					ElseIf IsNumeric(Value) Then
						MainPage.TagAdd(TagID, New Bruch_UINT(CUInt(Value)), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_UINT Then
						MainPage.TagAdd(TagID, CType(Value, Bruch_UINT), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						Return False
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
				MainPage = Nothing
			Case Picture.ExifTag.ResolutionUnit, Picture.ExifTag.Orientation
				Dim MainPage As Picture.IFD = ExifData.Page(0)
				If RemoveTag Then
					If MainPage.TagExists(TagID) Then MainPage.TagDelete(TagID)
					Return True
				End If
				Try
					' Stored as CUShort, so values must lie in 0..65535.
					MainPage.TagAdd(TagID, CUShort(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.FileSource
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					' FileSource is a single byte, so values outside 0..255 fail in CByte.
					ExifPage.TagAdd(TagID, CByte(Value), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.ExifTag.Flash
				If RemoveTag AndAlso Not ExifVorhanden Then Return True
				If Not ExifVorhanden Then ExifData.ExifCreate()
				Dim ExifPage As Picture.IFD = CType(ExifData.Page(0).Tag(Picture.ExifTag.ExifIFD).Value, Picture.IFD)
				If RemoveTag Then
					If ExifPage.TagExists(TagID) Then ExifPage.TagDelete(TagID)
					Return True
				End If
				Try
					Dim Wert As Integer = 0
					Select Case True
						' Flash needs exactly five strings, which fill bit fields of the stored
						' value: element 0 sets bit 0, element 1 is shifted to bit 1, element 2 to
						' bit 3, element 3 sets bit 5 and element 4 sets bit 6. CInt of a True
						' CBool is -1, so Math.Abs turns it into 1. For example, {"True", "3",
						' "1", "False", "True"} gives 1 Or 6 Or 8 Or 64 = 79. Only element 0 may
						' be empty.
						Case TypeOf Value Is String() AndAlso CType(Value, String()).Length = 5
							Dim getbSplit() As String = CType(Value, String())
							Dim bb As String = CStr(getbSplit.GetValue(0))
							If Not String.IsNullOrEmpty(bb) Then
								Wert = Math.Abs(CInt(CBool(bb)))
							End If
							bb = CStr(getbSplit.GetValue(1))
							Wert = Wert Or (CInt(bb) << 1)
							bb = CStr(getbSplit.GetValue(2))
							Wert = Wert Or (CInt(bb) << 3)
							bb = CStr(getbSplit.GetValue(3))
							Wert = Wert Or (Math.Abs(CInt(CBool(bb))) << 5)
							bb = CStr(getbSplit.GetValue(4))
							Wert = Wert Or (Math.Abs(CInt(CBool(bb))) << 6)
							getbSplit = Nothing
						Case Else
							[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
							Return False
					End Select
					ExifPage.TagAdd(TagID, CUShort(Wert), Picture.TIFF_IFDType.Auto)
					Return True
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
			Case Picture.GPSTag.GPSLatitude
				' Deleting from a picture without a GPS IFD is a no-op success. Removal clears the
				' coordinate together with its Ref tag, and a missing GPS IFD is created before
				' writing.
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.GPSLatitude) Then GPSIFD.TagDelete(Picture.GPSTag.GPSLatitude)
					If GPSIFD.TagExists(Picture.GPSTag.GPSLatitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.GPSLatitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				Try
					Dim temp As String = CStr(Value)
					' A plain number gets a hemisphere letter chosen by its sign and loses the
					' minus sign. Commas become dots because Conversion.Val reads only "." as
					' decimal point, so "-33,5" becomes the negative-side letter followed by
					' "33.5".
					If IsNumeric(temp) Then
						Dim val As Double = Conversion.Val(temp.Replace(","c, "."c))
						If Math.Sign(val) >= 0 Then
							temp = "O" & val.ToString.Replace(","c, "."c)
						Else
							temp = "R" & Math.Abs(val).ToString.Replace(","c, "."c)
						End If
					End If
					' GeoCoordinate.FromValue parses the text, and its rational form and
					' hemisphere go into the value tag and the Ref tag. Failures return False
					' without raising an error.
					Dim GPS As Latitude = CType(GeoCoordinate.FromValue(temp), Latitude)
					GPSIFD.TagAdd(Picture.GPSTag.GPSLatitude, GPS.toRational, Picture.TIFF_IFDType.RATIONAL)
					GPSIFD.TagAdd(Picture.GPSTag.GPSLatitudeRef, GPS.Sphere, Picture.TIFF_IFDType.ASCII)
					Return True
				Catch
					Return False
				End Try
			Case Picture.GPSTag.GPSLongitude
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.GPSLongitude) Then GPSIFD.TagDelete(Picture.GPSTag.GPSLongitude)
					If GPSIFD.TagExists(Picture.GPSTag.GPSLongitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.GPSLongitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				Try
					Dim temp As String = CStr(Value)
					' Same conversion as for latitude, using the longitude letters for each sign.
					If IsNumeric(temp) Then
						Dim val As Double = Conversion.Val(temp.Replace(","c, "."c))
						If Math.Sign(val) >= 0 Then
							temp = "D" & val.ToString.Replace(","c, "."c)
						Else
							temp = "V" & Math.Abs(val).ToString.Replace(","c, "."c)
						End If
					End If
					Dim GPS As Longitude = CType(GeoCoordinate.FromValue(temp), Longitude)
					GPSIFD.TagAdd(Picture.GPSTag.GPSLongitude, GPS.toRational, Picture.TIFF_IFDType.RATIONAL)
					GPSIFD.TagAdd(Picture.GPSTag.GPSLongitudeRef, GPS.Sphere, Picture.TIFF_IFDType.ASCII)
					Return True
				Catch
					Return False
				End Try
			Case Picture.GPSTag.GPSDestLatitude
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.GPSDestLatitude) Then GPSIFD.TagDelete(Picture.GPSTag.GPSDestLatitude)
					If GPSIFD.TagExists(Picture.GPSTag.GPSDestLatitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.GPSDestLatitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				Try
					' Destination coordinates pass the text straight to GeoCoordinate.FromValue,
					' so plain numbers get no hemisphere letter here.
					Dim DestLatitude As Latitude = CType(GeoCoordinate.FromValue(CStr(Value)), Latitude)
					GPSIFD.TagAdd(Picture.GPSTag.GPSDestLatitude, DestLatitude.toRational, Picture.TIFF_IFDType.RATIONAL)
					GPSIFD.TagAdd(Picture.GPSTag.GPSDestLatitudeRef, DestLatitude.Sphere, Picture.TIFF_IFDType.ASCII)
					Return True
				Catch
					Return False
				End Try
			Case Picture.GPSTag.GPSDestLongitude
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.GPSDestLongitude) Then GPSIFD.TagDelete(Picture.GPSTag.GPSDestLongitude)
					If GPSIFD.TagExists(Picture.GPSTag.GPSDestLongitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.GPSDestLongitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				Try
					Dim DestLongitude As Longitude = CType(GeoCoordinate.FromValue(CStr(Value)), Longitude)
					GPSIFD.TagAdd(Picture.GPSTag.GPSDestLongitude, DestLongitude.toRational, Picture.TIFF_IFDType.RATIONAL)
					GPSIFD.TagAdd(Picture.GPSTag.GPSDestLongitudeRef, DestLongitude.Sphere, Picture.TIFF_IFDType.ASCII)
					Return True
				Catch
					Return False
				End Try
			Case Picture.GPSTag.Altitude
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.Altitude) Then GPSIFD.TagDelete(Picture.GPSTag.Altitude)
					If GPSIFD.TagExists(Picture.GPSTag.AltitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.AltitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				Dim Negativ As Boolean = False
				Try
					If TypeOf Value Is String Then
						' Text is split on "/". A "," in the value piece is removed and marks the
						' altitude as negative, which sets AltitudeRef to 1 instead of 0. For
						' example, "1500/10" gives Bruch_UINT(1500, 10) with AltitudeRef 0.
						Dim Brief() As String = CStr(Value).Split("/"c)
						Select Case Brief.Length
							Case 0
								Return False
							Case 1
								If Brief(0).Contains(",") Then
									Brief(0) = Brief(0).Replace(",", "")
									Negativ = True
								End If
								GPSIFD.TagAdd(TagID, New Bruch_UINT(CUInt(Brief(0))), Picture.TIFF_IFDType.Auto)
								If Not Negativ Then
									GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 0, Picture.TIFF_IFDType.Byte)
								Else
									GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 1, Picture.TIFF_IFDType.Byte)
								End If
								Return True
							Case 2
								Dim Brief1() As String = Split(Brief(0), "!")
								Select Case Brief1.Length
									Case 0
										Return False
									Case 1
										If Brief1(0).Contains(",") Then
											Brief1(0) = Brief1(0).Replace(",", "")
											Negativ = True
										End If
										GPSIFD.TagAdd(TagID, New Bruch_UINT(CUInt(Brief1(0)), CUInt(Brief(1))), Picture.TIFF_IFDType.Auto)
										If Not Negativ Then
											GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 0, Picture.TIFF_IFDType.Byte)
										Else
											GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 1, Picture.TIFF_IFDType.Byte)
										End If
										Return True
								End Select
								If Brief1(0).Contains(",") Then
									Brief1(0) = Brief1(0).Replace(",", "")
									Negativ = True
								End If
								GPSIFD.TagAdd(TagID, New Bruch_UINT(CUInt(Brief1(0)), CUInt(Brief1(1)), CUInt(Brief(1))), Picture.TIFF_IFDType.Auto)
								If Not Negativ Then
									GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 0, Picture.TIFF_IFDType.Byte)
								Else
									GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 1, Picture.TIFF_IFDType.Byte)
								End If
								Return True
						End Select
					ElseIf IsNumeric(Value) Then
						' Plain numbers set AltitudeRef by sign and store the absolute value; a
						' ready Bruch_UINT is written without touching AltitudeRef.
						If CLng(Value) < 0 Then
							GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 1, Picture.TIFF_IFDType.Byte)
						Else
							GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, 0, Picture.TIFF_IFDType.Byte)
						End If
						GPSIFD.TagAdd(TagID, New Bruch_UINT(CUInt(Math.Abs(CInt(Value)))), Picture.TIFF_IFDType.Auto)
						Return True
					ElseIf TypeOf Value Is Bruch_UINT Then
						GPSIFD.TagAdd(TagID, CType(Value, Bruch_UINT), Picture.TIFF_IFDType.Auto)
						Return True
					Else
						Return False
					End If
				Catch
					[Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorDataTranslation), ModulName, Tag)
					Return False
				End Try
				Return True
			Case Picture.GPSTag.AltitudeRef
				Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
				If RemoveTag Then
					If GPSIFD.TagExists(Picture.GPSTag.AltitudeRef) Then GPSIFD.TagDelete(Picture.GPSTag.AltitudeRef)
					Return True
				End If
				If GPSIFD Is Nothing Then
					ExifData.GPSCreate()
					GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
				End If
				' Only 0 and 1 are stored, as a byte. Other numbers return False, and non-numeric
				' values return True without writing anything.
				If IsNumeric(Value) Then
					Dim TagValue As Integer = CInt(Value)
					Select Case TagValue
						Case 0, 1
							GPSIFD.TagAdd(Picture.GPSTag.AltitudeRef, CByte(TagValue), Picture.TIFF_IFDType.Auto)
						Case Else
							Return False
					End Select
				End If
				Return True
			Case Picture.GPSTag.GPSVersionID
				' Only an ExifTagInfo can set TagIFDPos, so a tag given by name leaves this branch
				' unhandled and reaches the not-supported error.
				If TagIFDPos = Picture.IFDPos.GPSIFD Then
					Dim GPSIFD As Picture.IFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
					If RemoveTag AndAlso GPSIFD Is Nothing Then Return True
					If RemoveTag Then
						If GPSIFD.TagExists(Picture.GPSTag.GPSVersionID) Then GPSIFD.TagDelete(Picture.GPSTag.GPSVersionID)
						Return True
					End If
					If GPSIFD Is Nothing Then
						ExifData.GPSCreate()
						GPSIFD = ExifData.GetIFDByDef(Picture.IFDPos.GPSIFD)
					End If
					Dim TagStrSplit() As String = CStr(Value).Split(" "c, "."c)
					Dim UInt8Array(TagStrSplit.GetUpperBound(0)) As Byte
					For i As Integer = 0 To UInt8Array.GetUpperBound(0)
						UInt8Array(i) = CByte(TagStrSplit(i))
					Next
					GPSIFD.TagAdd(Picture.GPSTag.GPSVersionID, UInt8Array, Picture.TIFF_IFDType.Auto)
					Return True
				End If
		End Select
		' Reached for tags without a branch and for branches that leave the Select without
		' returning.
		[Error].Raise(-2147221500, _Resources(ResourceIndex.ErrorFieldNotSupported), ModulName, Tag)
		Return False
	End Function

#End Region

#End Region

#End Region

End Class
