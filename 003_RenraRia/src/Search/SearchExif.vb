' Holds one search condition on an Exif or GPS metadata tag and turns the user's text into a typed
' matcher for it. Setting Variable parses the tag name, falling back from ExifTag to GPSTag, and
' records the tag's TIFF value type and its IFD location. Setting Value then uses that location,
' value type and tag to build a SearchDefinition such as a date part, date-time, string, numeric
' or geographic matcher. Test applies that definition as FindIt directs, and Save and Load turn
' the condition into a separator-joined text record and back. Variable must be set before Value,
' and Compare before Value for string tags; parse errors show a message, set Failed and clear the
' definition.
Imports RenraRia.MessageBox
Imports System.Text
Imports RenraRia.Picture

Namespace Search
	''' <summary>
	''' As a structure, every assignment or boxing to SearchListItem makes a separate copy, so
	''' setting Variable or Value on a copy leaves the original condition unchanged.
	''' </summary>
	Public Structure SearchExif
		Implements SearchListItem

		''' <summary>
		''' Holds either an ExifTag or a GPSTag value cast to ExifTag, so GPS tag numbers share this
		''' field and are told apart only through IfDType.
		''' </summary>
		Private mv_Exif As ExifTag
		''' <summary>
		''' Set by the Variable setter from the tag, and read by Value, Variable's getter and
		''' ToString to choose GPS handling; tags that match no case in the setter leave it
		''' unchanged.
		''' </summary>
		Public IfDType As SearchTiffLocation
		Private mv_sExif As String
		Private mv_SearchDefinition As SearchDefinition
		''' <summary>
		''' Chosen from the tag in the Variable setter and used by Value to pick the parser; for GPS
		''' tags it is replaced by the GPS value type.
		''' </summary>
		Private mv_ValueType As TIFF_IFDType
		Private mv_bError As Boolean
		Private mv_Compare As CompareMethod
		''' <summary>
		''' Link and FindIt are defaulted by both setters when they are still zero, so a fresh
		''' structure gets usable values whichever setter runs first.
		''' </summary>
		Public mv_Link As SearchBoolean
		Public mv_FindIt As SearchFind
		Public ReadOnly Property SearchDefinition As SearchDefinition Implements SearchListItem.SearchDefinition
			Get
				Return mv_SearchDefinition
			End Get
		End Property
		''' <summary>
		''' True both before Value has built a definition and after a failed parse, since both leave
		''' the definition Nothing.
		''' </summary>
		Public Function IsEmpty() As Boolean Implements SearchListItem.IsEmpty
			Return mv_SearchDefinition Is Nothing
		End Function
		Public Property Variable As String Implements SearchListItem.Variable
			Get
				' IfDType 5 is the case the Value setter labels GPS; mv_Exif then holds a GPSTag
				' value, and casting back gives the GPS name instead of an ExifTag name with the
				' same number.
				Select Case IfDType
					Case 5
						Return CType(mv_Exif, GPSTag).ToString
					Case Else
						Return mv_Exif.ToString
				End Select
			End Get
			Set(value As String)
				Try
					' Enum.Parse also accepts a numeric string, and a name found in neither enum
					' makes the fallback parse throw out of this setter.
					Me.mv_Exif = CType([Enum].Parse(GetType(ExifTag), value), ExifTag)
				Catch ex As ArgumentException
					Me.mv_Exif = CType([Enum].Parse(GetType(GPSTag), value), ExifTag)
				End Try
				mv_sExif = value
				' Read before the location switch so every tag gets a value type; the GPS case
				' below overwrites it.
				Me.mv_ValueType = IFDTag.TiffValueType(mv_Exif)
				If mv_Link = 0 Then
					mv_Link = SearchBoolean.OR
				End If
				If mv_FindIt = 0 Then
					mv_FindIt = SearchFind.True
				End If
				' Cases are tested in order, so a tag listed in an earlier group never reaches the
				' numeric GPS case.
				Select Case mv_Exif
					Case ExifTag.Artist, ExifTag.Copyright, ExifTag.DateTime, ExifTag.ImageDescription,
						ExifTag.Make, ExifTag.Model
						' Page IFD 
						IfDType = SearchTiffLocation.Page
					Case ExifTag.UserComment
						IfDType = SearchTiffLocation.Exif_UserComment
					Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPKeywords,
						 ExifTag.XPSubject, ExifTag.XPTitle
						' Page IFD Unicode
						IfDType = SearchTiffLocation.Page_Unicode
					Case ExifTag.DateTimeDigitized,
						 ExifTag.DateTimeOriginal,
						 ExifTag.DigitalZoomRatio,
						 ExifTag.ExposureMode,
						 ExifTag.ExposureTime,
						 ExifTag.FNumber,
						 ExifTag.FocalLength,
						 ExifTag.FocalLengthIn35mmFilm,
						 ExifTag.ISOSpeedRatings,
						 ExifTag.ApertureValue,
						 ExifTag.SubSecTime,
						 ExifTag.SubSecTimeDigitized,
						 ExifTag.SubSecTimeOriginal,
						 ExifTag.TimeZoneOffset,
						 ExifTag.SubjectLocation,
						 ExifTag.RelatedSoundFile,
						 ExifTag.SceneCaptureType,
						 ExifTag.LensMake,
						 ExifTag.LensModel,
						 ExifTag.LensSerialNumber,
						 ExifTag.LensSpecification,
						 ExifTag.CameraOwnerName,
						 ExifTag.BodySerialNumber,
						 ExifTag.ImageTitle,
						 ExifTag.Photographer,
						 ExifTag.ImageEditor,
						 ExifTag.CameraFirmware,
						 ExifTag.RAWDevelopingSoftware,
						 ExifTag.ImageEditingSoftware,
						 ExifTag.MetadataEditingSoftware
						' Exif SubIfD
						IfDType = SearchTiffLocation.Exif
					Case ExifTag.DocumentName,
						 ExifTag.ImageHistory,
						 ExifTag.ImageID,
						 ExifTag.ImageNumber,
						 ExifTag.ImageUniqueID,
						 ExifTag.PageName,
						 ExifTag.PageNumber,
						 ExifTag.Rating,
						 ExifTag.RatingPercent,
						 ExifTag.Software
						IfDType = SearchTiffLocation.Page
					' These numbers are compared with the integer value of mv_Exif, which holds
					' the GPSTag value produced by the fallback parse.
					Case 6, 4, 2, 5, 3, 1, 20, 22, 21, 19
						' GPS IFD
						IfDType = SearchTiffLocation.GPS
						mv_ValueType = IFDTag.GPSValueType(CType(mv_Exif, GPSTag))
				End Select

			End Set
		End Property

		Public Property Value As String
			Get
				' With no definition yet, reading Value throws, and the catch returns a decoded
				' fallback string instead.
				Try
					Return mv_SearchDefinition.Value
				Catch ex As Exception
					Return StringDecoder.Decode("")
				End Try
			End Get
			Set(value As String)
				If mv_Link = 0 Then
					mv_Link = SearchBoolean.OR
				End If
				If mv_FindIt = 0 Then
					mv_FindIt = SearchFind.True
				End If
				' For FindIt 3 no text is parsed: a SearchEmpty definition is stored and the error
				' flag is left as it was.
				If mv_FindIt = 3 Then
					mv_SearchDefinition = New SearchEmpty
					Exit Property
				End If
				' Cleared only after the early exit, so each parse starts clean and any branch
				' below can set it again.
				mv_bError = False

				Try
					Select Case IfDType
						Case 5 'GPS
							Dim searchGeo As Geographic
							Select Case mv_Exif
								' GPS tags 4 and 22 become longitude matchers, 2 and 20 latitude
								' matchers, and 6 a rational altitude matcher.
								Case 4, 22
									searchGeo = New Geographic(value)
									searchGeo.Type = Geographic.eType.Longitude
									mv_SearchDefinition = searchGeo
								Case 2, 20
									searchGeo = New Geographic(value)
									searchGeo.Type = Geographic.eType.Latitude
									mv_SearchDefinition = searchGeo
								Case 6
									' Altitude
									mv_SearchDefinition = New NumericRational(value)
							End Select
						Case Else

							Select Case mv_ValueType
								Case TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UNDEFINED, 129
									Select Case mv_Exif
										Case ExifTag.DateTime, ExifTag.DateTimeDigitized, ExifTag.DateTimeOriginal
											' is ExifDateTime
											Try
												Dim i As Integer
												' InStr is 1-based and returns 0 when the decoded
												' separator is absent; that 0 rules out the three
												' counted formats below.
												i = InStr(value, StringDecoder.Decode(";"))
												Dim Items() As String
												If value.Length = 0 Then Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.ValueMissing))
												' The comparison form is split on "="; with no "="
												' present, Items(1) is out of range and the local
												' catch reports it as a date-time error.
												If value.Contains(StringDecoder.Decode("<")) Then
													Items = value.Split(CChar("="))
													If IsNumeric(Items(1)) Then
														' A one-character name picks a date part by exact
														' case and some letters are rejected with a casing
														' error, while longer names are lower-cased before
														' matching.
														Select Case Items(0).Trim.Length
															Case 1
																Select Case Items(0).Trim
																	Case StringDecoder.Decode("K"), StringDecoder.Decode("X")
																		' Year
																		mv_SearchDefinition = New ExifYear(CInt(Items(1)))
																	Case StringDecoder.Decode("L")
																		' Month
																		mv_SearchDefinition = New ExifMonth(CInt(Items(1)))
																	Case StringDecoder.Decode("U"), StringDecoder.Decode("E")
																		' Day
																		mv_SearchDefinition = New ExifDay(CInt(Items(1)))
																	Case StringDecoder.Decode("i")
																		' Hour
																		mv_SearchDefinition = New ExifHour(CInt(Items(1)))
																	Case StringDecoder.Decode("l")
																		' Minute
																		mv_SearchDefinition = New ExifMinute(CInt(Items(1)))
																	Case StringDecoder.Decode("r")
																		' Second
																		mv_SearchDefinition = New ExifSecond(CInt(Items(1)))
																	Case StringDecoder.Decode("I"), StringDecoder.Decode("R"), StringDecoder.Decode("k"), StringDecoder.Decode("x"),
																		 StringDecoder.Decode("u"), StringDecoder.Decode("e")
																		Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.VariableCasing))
																	Case Else
																		Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.VariableNotExist))
																End Select
															Case Else
																Select Case Items(0).Trim.ToLower
																	Case StringDecoder.Decode("nŢɪͳ"), StringDecoder.Decode("}Ŧɣͳ")
																		' year
																		mv_SearchDefinition = New ExifYear(CInt(Items(1)))
																	Case StringDecoder.Decode("hūɭͣѵ"), StringDecoder.Decode("")
																		' month
																		mv_SearchDefinition = New ExifMonth(CInt(Items(1)))
																	Case StringDecoder.Decode("wţɦ"), StringDecoder.Decode("gţɸ")
																		' day
																		mv_SearchDefinition = New ExifDay(CInt(Items(1)))
																	Case StringDecoder.Decode(""), StringDecoder.Decode("lŬɷͳ")
																		' hour
																		mv_SearchDefinition = New ExifHour(CInt(Items(1)))
																	Case StringDecoder.Decode("")
																		' minute
																		mv_SearchDefinition = New ExifMinute(CInt(Items(1)))
																	Case StringDecoder.Decode(""), StringDecoder.Decode("")
																		' second
																		mv_SearchDefinition = New ExifSecond(CInt(Items(1)))
																	Case Else
																		Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.VariableNotExist))
																End Select
														End Select
													Else
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.ValueIsNotNumber))
													End If
												ElseIf i > 0 AndAlso (value.Length = 19) Then
													Dim x As Integer = i + 1
													Dim j As Integer = 1
													x = InStr(x, value, StringDecoder.Decode(";"))
													Do While x <> 0
														x += 1
														j += 1
														x = InStr(x, value, StringDecoder.Decode(";"))
													Loop
													If j <> 4 Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													' After the decoded "!" and separators are removed,
													' the rest must pass IsNumeric or a syntax error is
													' raised.
													If Not IsNumeric(Replace(Replace(value, StringDecoder.Decode("!"), StringDecoder.Decode(""), 1, -1), StringDecoder.Decode(";"), StringDecoder.Decode(""), 1, -1)) Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													mv_SearchDefinition = New ExifDateTime(value)
												ElseIf i > 0 AndAlso (value.Length = 10) Then
													Dim y As Integer = i + 1
													Dim k As Integer = 1
													y = InStr(y, value, StringDecoder.Decode(";"))
													Do While y <> 0
														y += 1
														k += 1
														y = InStr(y, value, StringDecoder.Decode(";"))
													Loop
													If k <> 2 Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													If Not IsNumeric(Replace(Replace(value, StringDecoder.Decode("!"), StringDecoder.Decode(""), 1, -1), StringDecoder.Decode(";"), StringDecoder.Decode(""), 1, -1)) Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													mv_SearchDefinition = New ExifDate(value)
												ElseIf i > 0 AndAlso (value.Length = 5 OrElse value.Length = 8) Then
													Dim z As Integer = i + 1
													Dim l As Integer = 1
													z = InStr(z, value, StringDecoder.Decode(";"))
													Do While z <> 0
														z += 1
														l += 1
														z = InStr(z, value, StringDecoder.Decode(";"))
													Loop
													If l <> 1 AndAlso l <> 2 Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													If Not IsNumeric(Replace(Replace(value, StringDecoder.Decode("!"), StringDecoder.Decode(""), 1, -1), StringDecoder.Decode(";"), StringDecoder.Decode(""), 1, -1)) Then
														Throw New ApplicationException(SearchMaster.ResourceString(SearchMaster.ResourceIndex.SyntaxError) & StringDecoder.Decode(""))
													End If
													mv_SearchDefinition = New ExifTime(value)
												Else
													' Any other text goes through VB's culture-dependent
													' TimeValue and DateValue; the date at midnight plus
													' the parsed hour, minute and second gives the
													' instant, so fractions of a second are dropped.
													Dim dt As DateTime = TimeValue(value)
													Dim dtDate As DateTime = DateValue(value)
													Dim dtYear As DateTime = dtDate.AddHours(dt.Hour)
													Dim dtMonth As DateTime = dtYear.AddMinutes(dt.Minute)
													mv_SearchDefinition = New ExifDateTime(dtMonth.AddSeconds(dt.Second))
												End If
											Catch ex As Exception
												Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchExifTime), Environment.NewLine, value, ex.Message), StringDecoder.Decode(""), eIcon.Exclamation, eButton.Ok, eButton.None, StringDecoder.Decode(""))
												mv_bError = True
												mv_SearchDefinition = Nothing
											End Try
										Case ExifTag.Copyright
											' is either artist, title or publisher
											Select Case mv_sExif.ToLower
												Case StringDecoder.Decode("")
													If value.Contains(StringDecoder.Decode("+")) Then
														mv_SearchDefinition = New TileString(Replace(value, StringDecoder.Decode("}"), StringDecoder.Decode(ChrW(1)), 1, -1), mv_Compare)
													Else
														mv_SearchDefinition = New FullString(Replace(value, StringDecoder.Decode("}"), StringDecoder.Decode(ChrW(1)), 1, -1), mv_Compare)
													End If
												Case StringDecoder.Decode("")
													mv_SearchDefinition = New ExifCopyRight(value, ExifCopyRight.Person.Artist, mv_Compare)
												Case StringDecoder.Decode("")
													mv_SearchDefinition = New ExifCopyRight(value, ExifCopyRight.Person.Publisher, mv_Compare)
											End Select
										Case Else
											' A value containing the decoded "+" builds a
											' TileString, anything else a FullString, both using
											' the current Compare setting.
											If value.Contains(StringDecoder.Decode("+")) Then
												mv_SearchDefinition = New TileString(value, mv_Compare)
											Else
												mv_SearchDefinition = New FullString(value, mv_Compare)
											End If
									End Select
								Case TIFF_IFDType.TIFF_LONG
									' These VB conversions throw on text that is not numeric or
									' out of range; CUShort("70000") throws an OverflowException,
									' which the outer catch reports.
									mv_SearchDefinition = New NumericUInteger(CUInt(value))
								Case TIFF_IFDType.TIFF_SLONG
									mv_SearchDefinition = New NumericInteger(CInt(value))
								Case TIFF_IFDType.TIFF_RATIONAL, TIFF_IFDType.TIFF_SRATIONAL
									mv_SearchDefinition = New NumericRational(value)
								Case TIFF_IFDType.TIFF_SHORT
									Select Case mv_Exif
										' ISO speed is a SHORT tag but gets its own ExifISO
										' matcher, built from an Integer.
										Case ExifTag.ISOSpeedRatings
											mv_SearchDefinition = New ExifISO(CInt(value))
										Case Else
											mv_SearchDefinition = New NumericUShort(CUShort(value))
									End Select
								Case TIFF_IFDType.TIFF_SSHORT
									mv_SearchDefinition = New NumericShort(CShort(value))
								' An unsupported value type is marked failed without showing a
								' message.
								Case Else
									mv_bError = True
									mv_SearchDefinition = Nothing
							End Select
					End Select
				Catch ex As Exception
					Message.Show(String.Format(SearchMaster.ResourceString(SearchMaster.ResourceIndex.MsgErrorSearchExifValue), Environment.NewLine, value, ex.Message), StringDecoder.Decode(""), eIcon.Exclamation, eButton.Ok, eButton.None, StringDecoder.Decode(""))
					mv_bError = True
					mv_SearchDefinition = Nothing
				End Try
			End Set
		End Property

		Public Function TiffTag() As ExifTag
			Return mv_Exif
		End Function

		Public Function ExifRead() As Boolean Implements SearchListItem.ExifRead
			' True once a tag with a positive number has been set; a fresh structure holds 0 and
			' returns False.
			Return mv_Exif > 0
		End Function
		Public Function ExifWrite() As Boolean Implements SearchListItem.ExifWrite
			Return False
		End Function
		Public Function IPTCRead() As Boolean Implements SearchListItem.IPTCRead
			Return False
		End Function
		Public Function IPTCVariable() As String Implements SearchListItem.IPTCVariable
			Return StringDecoder.Decode("")
		End Function
		Public Function IPTCWrite() As Boolean Implements SearchListItem.IPTCWrite
			Return False
		End Function
		Public Function XMPRead() As Boolean Implements SearchListItem.XMPRead
			Return False
		End Function
		Public Function XMPWrite() As Boolean Implements SearchListItem.XMPWrite
			Return False
		End Function
		Public Function Write() As Boolean Implements SearchListItem.Write
			Return False
		End Function
		''' <summary>
		''' Liest einen Eintrag, wie ihn Save schreibt: Variable}Finden}Verknüpfung}Vergleich}Wert. Save legt einen Wert
		''' mit Zeichen außerhalb von ASCII als Base64 (UTF-8) ab; ein Wert, der sich so zu solchen Zeichen entschlüsseln
		''' lässt, wird entschlüsselt.
		''' </summary>
		Public Function Load(ByVal Item As String) As Batch.BatchListItem Implements Batch.BatchListItem.Load
			' Empty input, or fewer than five parts, returns Nothing with the structure unchanged;
			' unknown enum names in parts 1 to 3 throw from Enum.Parse.
			If String.IsNullOrEmpty(Item) Then Return Nothing
			' A limit of five parts keeps any separator inside the value as part of the value.
			Dim Parts() As String = Item.Split(New Char() {"}"c}, 5)
			If Parts.Length < 5 Then Return Nothing
			' Variable is set first, and Compare before Value, because the Value setter reads the
			' tag, location and comparison method.
			Variable = Parts(0)
			mv_FindIt = CType([Enum].Parse(GetType(SearchFind), Parts(1)), SearchFind)
			mv_Link = CType([Enum].Parse(GetType(SearchBoolean), Parts(2)), SearchBoolean)
			mv_Compare = CType([Enum].Parse(GetType(CompareMethod), Parts(3)), CompareMethod)
			Dim sValue As String = Parts(4)
			Try
				' Text that is not valid Base64 raises FormatException and is kept as written.
				Dim sDecoded As String = Encoding.UTF8.GetString(System.Convert.FromBase64String(sValue))
				If Not sDecoded.IsCharSetASCII7 Then sValue = sDecoded
			Catch ex As FormatException
			End Try
			Value = sValue
			' Returning the structure boxes a copy of its current state as a BatchListItem.
			Return Me
		End Function

		Public Function Save() As String Implements SearchListItem.Save
			' Requires a definition: after a failed Value set it is Nothing and reading its Value
			' throws.
			If mv_SearchDefinition.Value.IsCharSetASCII7 Then
				Dim s As String = StringDecoder.Decode("")
				Return String.Concat({s,
						  Variable,
						  StringDecoder.Decode("}"),
						  Me.mv_FindIt.ToString,
						  StringDecoder.Decode("}"),
						  Me.mv_Link.ToString,
						  StringDecoder.Decode("}"),
						  Me.mv_Compare.ToString,
						  StringDecoder.Decode("}"),
						  mv_SearchDefinition.Value})
			Else
				' Non-ASCII values are stored as single-line Base64 of their UTF-8 bytes, which
				' Load turns back into text.
				Return String.Concat({StringDecoder.Decode(""),
						  Variable,
						  StringDecoder.Decode("}"),
						  Me.mv_FindIt.ToString,
						  StringDecoder.Decode("}"),
						  Me.mv_Link.ToString,
						  StringDecoder.Decode("}"),
						  Me.mv_Compare.ToString,
						  StringDecoder.Decode("}"),
						  System.Convert.ToBase64String(Encoding.UTF8.GetBytes(mv_SearchDefinition.Value), Base64FormattingOptions.None)})
			End If
		End Function

		Public ReadOnly Property Failed As Boolean Implements SearchListItem.Failed
			Get
				Return mv_bError
			End Get
		End Property

		Public Overrides Function ToString() As String
			' Every branch builds the same text, except that GPS casts the tag back to GPSTag to
			' get its GPS name; the definition must exist.
			Select Case IfDType
				Case SearchTiffLocation.Exif, SearchTiffLocation.Exif_UserComment
					Return String.Concat({mv_Link.ToString, StringDecoder.Decode("!"), mv_FindIt.ToString, StringDecoder.Decode(""), mv_Exif.ToString, StringDecoder.Decode("8ġ"),
							mv_SearchDefinition.toString})
				Case SearchTiffLocation.Page, SearchTiffLocation.Page_Unicode
					Return String.Concat({mv_Link.ToString, StringDecoder.Decode("!"), mv_FindIt.ToString, StringDecoder.Decode(""), mv_Exif.ToString, StringDecoder.Decode("8ġ"),
							mv_SearchDefinition.toString})
				Case SearchTiffLocation.IOP
					Return String.Concat({mv_Link.ToString, StringDecoder.Decode("!"), mv_FindIt.ToString, StringDecoder.Decode(""), mv_Exif.ToString, StringDecoder.Decode("8ġ"),
							mv_SearchDefinition.toString})
				Case SearchTiffLocation.GPS
					Return String.Concat({mv_Link.ToString, StringDecoder.Decode("!"), mv_FindIt.ToString, StringDecoder.Decode(""), CType(mv_Exif, GPSTag).ToString, StringDecoder.Decode("8ġ"),
							mv_SearchDefinition.toString})
			End Select
			Return String.Concat({mv_Link.ToString, StringDecoder.Decode("!"), mv_FindIt.ToString, StringDecoder.Decode(""), mv_Exif.ToString, StringDecoder.Decode("8ġ"),
							mv_SearchDefinition.toString})
		End Function

		Public Property Compare As CompareMethod Implements SearchListItem.Compare
			Get
				Return mv_Compare
			End Get
			Set(value As CompareMethod)
				mv_Compare = value
			End Set
		End Property

		Public ReadOnly Property MetaType As Batch.MetaType Implements SearchListItem.MetaType
			Get
				Return Batch.MetaType.EXIF
			End Get
		End Property

		Public Property FindIt As SearchFind Implements SearchListItem.FindIt
			Get
				Return mv_FindIt
			End Get
			Set(value As SearchFind)
				mv_FindIt = value
			End Set
		End Property

		Public Property Link As SearchBoolean Implements SearchListItem.Link
			Get
				Return mv_Link
			End Get
			Set(value As SearchBoolean)
				mv_Link = value
			End Set
		End Property

		Public Function Test(p_s As Object) As Boolean Implements SearchListItem.Test
			' FindIt True passes the definition's result through and False inverts it; Empty
			' ignores the definition and matches only Nothing or a zero-length string; any other
			' value never matches.
			Select Case mv_FindIt
				Case SearchFind.True
					Return mv_SearchDefinition.Test(p_s)
				Case SearchFind.False
					Return Not mv_SearchDefinition.Test(p_s)
				Case SearchFind.Empty
					Return (p_s Is Nothing OrElse TypeOf p_s Is String AndAlso CStr(p_s).Length = 0)
			End Select
			Return False
		End Function

		''' <summary>
		''' The colours and Index are plain auto-properties; nothing in this structure reads or sets
		''' them.
		''' </summary>
		Public Property BackColor As Drawing.Color Implements SearchListItem.BackColor

		Public Property ForeColor As Drawing.Color Implements SearchListItem.ForeColor

		Public Property SelectedBackColor As Drawing.Color Implements SearchListItem.SelectedBackColor

		Public Property SelectedForeColor As Drawing.Color Implements SearchListItem.SelectedForeColor

		Public Property Index As Integer Implements SearchListItem.Index
	End Structure

End Namespace
