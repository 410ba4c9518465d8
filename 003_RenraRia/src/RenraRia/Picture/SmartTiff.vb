' Parses a TIFF-structured byte buffer into a chain of SmartIFD directories and exposes its
' metadata (Exif, GPS, IPTC, XMP, ICC, comments, orientation, resolution and image size) through
' the MetaPicture and UNI_Tiff interfaces. A constructor stores the buffer and calls ReadHeader,
' which picks a byte-order converter, checks the identifier and builds the root IFD. Only when all
' of that succeeds is _Init set, and many getters return a neutral value while it is false. Reads
' go through _Root and its Child chain, or through sub-IFDs held as tag values, and the _Name
' given at construction selects which IFD Width and Height consult. Setters only overwrite tags
' that already exist and then set Dirty, which raises IsChanged.
Imports RenraRia.Types

Namespace RenraRia.Picture
	Partial Public Class SmartTIFF
		Inherits SmartTIFFElement
		Implements MetaPicture, UNI_Tiff
		''' <summary>
		''' Raised by the Dirty setter each time Dirty is set to True, including repeated sets while
		''' it is already True.
		''' </summary>
		Public Event IsChanged()
		''' <summary>
		''' Declared WithEvents so that when the wrapped Binary swaps its underlying array,
		''' _Array_ArrayHandleChanged keeps _Array pointing at the new buffer.
		''' </summary>
		Protected WithEvents _Binary As Binary
		''' <summary>
		''' Buffer that all header and IFD reads index into, offset by _ReadOffset.
		''' </summary>
		Protected _Array() As Byte
		''' <summary>
		''' Set only at the very end of ReadHeader, after the converter, the identifier check and
		''' the root IFD have all succeeded.
		''' </summary>
		Protected _Init As Boolean = False
		''' <summary>
		''' Position of the header inside _Array; the header fields are read relative to it, and it
		''' is also handed to SmartIFD as the base offset.
		''' </summary>
		Protected _ReadOffset As Integer
		''' <summary>
		''' Expected 16-bit value at _ReadOffset + 2; a negative value disables the check. Width and
		''' Height also compare it with 85 in the JUMBF case.
		''' </summary>
		Protected _ID As Integer
		''' <summary>
		''' Selects the branch in Width and Height, and "Tiff" versus any other name decides between
		''' the standard types and Raw in TiffType.
		''' </summary>
		Protected _Name As String
		Protected _Dirty As Boolean
		Protected _UseEXIF3UTFTagTypes As Boolean = False

		''' <summary>
		''' A Nothing or empty array returns before ReadHeader runs, so _Init stays False and the
		''' object answers only with defaults.
		''' </summary>
		Public Sub New(Array() As Byte, Optional ReadOffset As Integer = 0, Optional ID As Integer = 42, Optional Name As String = "Tiff")
			UseICCProfile = True
			_ReadOffset = ReadOffset
			_ID = ID
			_Name = Name
			If Array Is Nothing OrElse Array.Length = 0 Then Exit Sub
			_Array = Array
			ReadHeader()
		End Sub

		''' <summary>
		''' _Binary is assigned before the empty check, so the change handler is attached even when
		''' parsing is skipped. The constructor then parses a byte array taken from the Binary.
		''' </summary>
		Public Sub New(Array As Binary, Optional ReadOffset As Integer = 0, Optional ID As Integer = 42, Optional Name As String = "Tiff")
			UseICCProfile = True
			_Binary = Array
			_ReadOffset = ReadOffset
			_ID = ID
			_Name = Name
			If _Binary Is Nothing OrElse _Binary.Count = 0 Then Exit Sub
			_Array = Array.getByteArray(-1, -1)
			ReadHeader()
		End Sub

		''' <summary>
		''' Keeps later reads working on the Binary's current storage after it reallocates; the IFD
		''' tree built earlier is not rebuilt here.
		''' </summary>
		Private Sub _Array_ArrayHandleChanged(Sender As Binary, NewArray() As Byte) Handles _Binary.ArrayHandleChanged
			_Array = NewArray
		End Sub

		Protected Sub ReadHeader()
			Try
				' The first two bytes at the read offset are passed as a string to choose the
				' converter; an unrecognised value throws ArgumentException and leaves the object
				' uninitialised.
				_Convert = Convert.CreateInstance(Convert.getString(_Array, _ReadOffset, 2))
			Catch ArgumentExc As ArgumentException
				Exit Sub
			End Try
			' Example: with the default _ID of 42, a buffer whose short at offset + 2 decodes to
			' any other value is rejected; passing -1 accepts any value.
			If _ID > -1 Then
				If Not (_Convert.getShort(_Array, _ReadOffset + 2) = _ID) Then Exit Sub
			End If
			Try
				' The 32-bit value at offset + 4 is the position of the first IFD. Any failure
				' while building the IFD chain is swallowed and leaves _Init False.
				_Root = New SmartIFD(Me, _Convert.getInteger(_Array, _ReadOffset + 4), _ReadOffset)
			Catch ex As Exception
				Exit Sub
			End Try 'keine gültige Konstellatin für TIFF
			_Init = True
		End Sub

		Public Property UseICCProfile() As Boolean

		''' <summary>
		''' Setting False only clears the flag; only True notifies listeners.
		''' </summary>
		Public Property Dirty As Boolean
			Get
				Return _Dirty
			End Get
			Set
				_Dirty = value
				If value Then RaiseEvent IsChanged()
			End Set
		End Property

		Public Function Init() As Boolean Implements MetaPicture.Init
			Return _Init
		End Function

		''' <summary>
		''' The TIFF object is its own root element, so code holding any SmartTIFFElement can reach
		''' the owning TIFF.
		''' </summary>
		Public Overrides Function Root() As SmartTIFF
			Return Me
		End Function

		Public Overrides Function ByteOrder() As String
			Return _Convert.ByteOrder
		End Function

		''' <summary>
		''' The setter ignores Nothing or empty input; otherwise it only replaces the converter used
		''' by later reads and writes, and _Array is not touched here.
		''' </summary>
		Private Property ByteOrderProperty As String Implements UNI_Tiff.ByteOrder
			Get
				Return _Convert.ByteOrder
			End Get
			Set(value As String)
				If String.IsNullOrEmpty(value) Then Exit Property
				_Convert = Convert.CreateInstance(value)
			End Set
		End Property

		''' <summary>
		''' Unlike the other Has functions, this one checks _Init first, so it returns False instead
		''' of touching _Root on an unparsed buffer.
		''' </summary>
		Public Function HasExif() As Boolean
			If _Init Then
				If _Root.TagExists(ExifTag.ExifIFD) Then Return True
			End If
			Return False
		End Function
		Private Function HasExifTag() As Boolean Implements MetaPicture.HasExif, UNI_Tiff.ExifExists
			Return HasExif()
		End Function

		Public Function GPSExists() As Boolean Implements UNI_Tiff.GPSExists
			Return _Root.TagExists(ExifTag.GPSIFD)
		End Function

		Public Function HasIPTC() As Boolean
			Return _Root.TagExists(ExifTag.IPTC)
		End Function
		Private Function HasIPTCObject() As Boolean Implements MetaPicture.HasIPTC, UNI_Tiff.IPTCExists
			Return HasIPTC()
		End Function

		Public Function HasXMP() As Boolean
			Return _Root.TagExists(ExifTag.XMP)
		End Function

		Private Function HasXMP1() As Boolean Implements MetaPicture.HasXMP, UNI_Tiff.XMPExists
			Return HasXMP()
		End Function

		Public Function HasICC() As Boolean
			Return _Root.TagExists(ExifTag.ICC)
		End Function

		''' <summary>
		''' The result is cached in _Type, and recomputation happens only while it is Unknown.
		''' Example: a "Tiff" root holding an Exif pointer becomes Exif_Tiff even if it also carries
		''' TIFFEPStandardID, because the Exif check runs first.
		''' </summary>
		Public Function TiffType() As Tiff.Type
			If Not (_Type = Tiff.Type.Unknown) Then Return _Type
			If _Name = "Tiff" Then
				If _Root.TagExists(ExifTag.ExifIFD) Then
					_Type = Tiff.Type.Exif_Tiff
					Return _Type
				End If
				If _Root.TagExists(ExifTag.TIFFEPStandardID) Then
					_Type = Tiff.Type.EP_Tiff
					Return _Type
				End If
				_Type = Tiff.Type.Baseline
			Else
				_Type = Tiff.Type.Raw
			End If
			Return _Type
		End Function

		''' <summary>
		''' Each _Name case tries a source specific to that kind of IFD. Cases that neither return
		''' nor throw to a Return 0 fall through to the TiffType-based lookup at the end.
		''' </summary>
		Public Function Width() As Integer Implements MetaPicture.Width
			If Not _Init Then Return 0
			Select Case _Name
				Case "ExifIFD"
					' Tries three sources in order: RelatedImageWidth in the Interoperability IFD
					' under Exif, then element 2 of tag 18 in a MakerNote parsed as an IFD, then
					' ImageWidth on the root.
					Try
						Return CInt(CType(CType(_Root.TagValue(ExifTag.ExifIFD), SmartIFD).TagValue(ExifTag.InteroperabilityIFD), SmartIFD).TagValue(ExifTag.RelatedImageWidth))
					Catch ex As Exception
						Try
							Return CType(CType(CType(_Root.TagValue(ExifTag.ExifIFD), SmartIFD).TagValue(ExifTag.MakerNote, TIFF_IFDType.IFD), SmartIFD).TagValue(18), UShort())(2)
						Catch ex1 As Exception
							Try
								Return CInt(_Root.TagValue(ExifTag.ImageWidth))
							Catch exc As Exception
								Return 0
							End Try
						End Try
					End Try
				Case "PreviewImageIFD", "JFIF_thumbnail"
					Try
						' A single preview IFD comes back as one SmartIFD and several come back as
						' an array, so the cast has to follow the tag's length.
						If _Root.TagLength(ExifTag.PreviewImageIFDArray) = 1 Then
							Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD).TagValue(ExifTag.ImageWidth))
						Else
							Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0).TagValue(ExifTag.ImageWidth))
						End If
					Catch
						Return 0
					End Try
				Case "MakerNote_Fuji" 'Fuji-Makernote
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1).TagValue(ExifTag.ImageWidth))
					Catch
						Return 0
					End Try
				Case "SubIFD_1", "MakerNote_Unknown"
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0).TagValue(ExifTag.ImageWidth))
					Catch
						Return 0
					End Try
				Case "EP_Tiff", "MakerNote_Canon"
					' An IFD with no ImageWidth tag ends the Select through Exit Select and is
					' then measured by the TiffType fallback.
					If Not _Root.TagExists(ExifTag.PreviewImageIFDArray) Then Return 0
					Dim nCount As Integer = _Root.TagLength(ExifTag.PreviewImageIFDArray)
					Dim SubIfd As SmartIFD
					If nCount = 1 Then
						SubIfd = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD)
					ElseIf nCount > 1 Then
						SubIfd = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0)
					Else
						Return 0
					End If
					Try
						If SubIfd.Count = 0 Then Exit Select
						Return CInt(SubIfd.TagValue(ExifTag.ImageWidth))
					Catch
						Return 0
					End Try
				Case "JUMBF"
					' With any other _ID this case does nothing and the fallback below supplies
					' the width. Example: right border 6024 and left border 24 give 6000, and any
					' exception returns 0.
					If _ID = 85 Then
						Try
							Return CUShort(CUShort(_Root.TagValue(ExifTag.SensorRightBorder)) - CUShort(_Root.TagValue(ExifTag.SensorLeftBorder)))
						Catch ex As Exception
							Return 0
						End Try
					End If
				Case "SubIFD_2", "MakerNote_Nikon"
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1).TagValue(ExifTag.ImageWidth))
					Catch
						Return 0
					End Try
				Case "MakerNote_Sony"
					Try
						' The width comes from three byte pairs of the SonyPreview value: the
						' second and third pair values are subtracted from the first. On failure
						' the empty Catch lets the fallback run.
						Dim bData() As Byte = _Root.TagValue(ExifTag.SonyPreview)
						Return (bData(80) << 8 Or bData(81)) - (bData(88) << 8 Or bData(89)) - (bData(92) << 8 Or bData(93))
					Catch ex As Exception
					End Try
				Case "JUMBF_thumbnail"
					Try
						Dim Ifd As SmartIFD = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1)
						Return CInt(Ifd.TagValue(ExifTag.ImageWidth))
					Catch
					End Try
			End Select
			Try
				' EP_Tiff images are measured on the first IFD that GetImageIFD accepts rather
				' than on the root, and Unknown or other types yield 0.
				Select Case TiffType()
					Case Tiff.Type.Baseline, Tiff.Type.Exif_Tiff, Tiff.Type.Raw
						Return CInt(_Root.TagValue(ExifTag.ImageWidth))
					Case Tiff.Type.EP_Tiff
						Return CInt(Me.GetImageIFD(Nothing).TagValue(ExifTag.ImageWidth))
					Case Else
						Return 0
				End Select
			Catch
				Return 0
			End Try
		End Function

		''' <summary>
		''' Mirrors Width branch for branch, reading the length tags and the vertical sensor
		''' borders. In the Sony case it uses byte pairs starting at 84, 96 and 100.
		''' </summary>
		Public Function Height() As Integer Implements MetaPicture.Height
			If Not _Init Then Return 0
			Select Case _Name
				Case "ExifIFD"
					Try
						Return CInt(CType(CType(_Root.TagValue(ExifTag.ExifIFD), SmartIFD).TagValue(ExifTag.InteroperabilityIFD), SmartIFD).TagValue(ExifTag.RelatedImageLength))
					Catch ex As Exception
						Try
							' Element 3 of the same MakerNote tag that Width reads element 2 from.
							Return CType(CType(CType(_Root.TagValue(ExifTag.ExifIFD), SmartIFD).TagValue(ExifTag.MakerNote, TIFF_IFDType.IFD), SmartIFD).TagValue(18), UShort())(3)
						Catch ex1 As Exception
							Try
								Return CInt(_Root.TagValue(ExifTag.ImageLength))
							Catch exc As Exception
								Return 0
							End Try
						End Try
					End Try
				Case "PreviewImageIFD", "JFIF_thumbnail"
					Try
						If _Root.TagLength(ExifTag.PreviewImageIFDArray) = 1 Then
							Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD).TagValue(ExifTag.ImageLength))
						Else
							Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0).TagValue(ExifTag.ImageLength))
						End If
					Catch
						Return 0
					End Try
				Case "MakerNote_Fuji" 'Fuji-Makernote
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1).TagValue(ExifTag.ImageLength))
					Catch
						Return 0
					End Try
				Case "SubIFD_1", "MakerNote_Unknown"
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0).TagValue(ExifTag.ImageLength))
					Catch
						Return 0
					End Try
				Case "EP_Tiff", "MakerNote_Canon"
					If Not _Root.TagExists(ExifTag.PreviewImageIFDArray) Then Return 0
					Dim nCount As Integer = _Root.TagLength(ExifTag.PreviewImageIFDArray)
					Dim SubIfd As SmartIFD
					If nCount = 1 Then
						SubIfd = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD)
					ElseIf nCount > 1 Then
						SubIfd = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(0)
					Else
						Return 0
					End If
					Try
						If SubIfd.Count = 0 Then Exit Select
						Return CInt(SubIfd.TagValue(ExifTag.ImageLength))
					Catch
						Return 0
					End Try
				Case "JUMBF"
					If _ID = 85 Then
						Try
							Return CUShort(CUShort(_Root.TagValue(ExifTag.SensorBottomBorder)) - CUShort(_Root.TagValue(ExifTag.SensorTopBorder)))
						Catch ex As Exception
							Return 0
						End Try
					End If
				Case "SubIFD_2", "MakerNote_Nikon"
					Try
						Return CInt(CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1).TagValue(ExifTag.ImageLength))
					Catch
						Return 0
					End Try
				Case "MakerNote_Sony"
					Try
						Dim bData() As Byte = _Root.TagValue(ExifTag.SonyPreview)
						Return (bData(84) << 8 Or bData(85)) - (bData(96) << 8 Or bData(97)) - (bData(100) << 8 Or bData(101))
					Catch ex As Exception
					End Try
				Case "JUMBF_thumbnail"
					Try
						Dim Ifd As SmartIFD = CType(_Root.TagValue(ExifTag.PreviewImageIFDArray, TIFF_IFDType.IFD), SmartIFD())(1)
						Return CInt(Ifd.TagValue(ExifTag.ImageLength))
					Catch
					End Try
			End Select
			Try
				Select Case TiffType()
					Case Tiff.Type.Baseline, Tiff.Type.Exif_Tiff, Tiff.Type.Raw
						Return CInt(_Root.TagValue(ExifTag.ImageLength))
					Case Tiff.Type.EP_Tiff
						Return CInt(Me.GetImageIFD(Nothing).TagValue(ExifTag.ImageLength))
					Case Else
						Return 0
				End Select
			Catch
				Return 0
			End Try
		End Function

		''' <summary>
		''' The getter reports Normal when the buffer is unparsed or has no Orientation tag. The
		''' setter writes only into an existing tag; without one, Normal is silently accepted and
		''' any other value throws.
		''' </summary>
		Public Property Orientation() As TiffOrientation Implements UNI_Tiff.Orientation
			Get
				If _Init Then
					If _Root.TagExists(ExifTag.Orientation) Then Return CType(CUShort(_Root.TagValue(ExifTag.Orientation)), TiffOrientation)
				End If
				Return TiffOrientation.Normal
			End Get
			Set(value As TiffOrientation)
				If Not _Init Then Exit Property
				If _Root.TagExists(ExifTag.Orientation) Then
					_Root(ExifTag.Orientation, 0) = value
					Dirty = True
				ElseIf value <> TiffOrientation.Normal Then
					Throw New NotSupportedException()
				End If
			End Set
		End Property

		''' <summary>
		''' The type flags may be combined, and the selected texts are concatenated in the order
		''' UserComment, ImageDescription, XPComment.
		''' </summary>
		Public Property Comment(type As CommentType) As String
			Get
				Dim ret As String = ""
				If (type And CommentType.UserComment) <> 0 Then
					If HasExif() Then
						Dim Exif As SmartIFD = GetIFDByDef(IFDPos.ExifIFD)
						Dim val As Object = Exif.TagValue(ExifTag.UserComment)
						If Not val Is Nothing Then ret &= Picture.ConvertUserCommentValueToString(val, ByteOrder())
						Exif = Nothing
					End If
				End If
				If (type And CommentType.ImageFormat) <> 0 Then
					If _Root.TagExists(ExifTag.ImageDescription) Then
						ret &= TextExtension.ASCIIZ(CStr(_Root.TagValue(ExifTag.ImageDescription)))
					End If
				End If
				If (type And CommentType.XPComment) <> 0 Then
					' Page(0) is the root IFD, so XPComment is read from the same directory the
					' setter writes it to.
					Dim bData As Byte() = Page(0).TagValue(ExifTag.XPComment)
					If Not bData Is Nothing Then
						ret &= TextExtension.ASCIIZ(System.Text.Encoding.Unicode.GetString(bData))
					End If
				End If
				Try
					Return ret.Substring(2)
				Catch ex As ArgumentOutOfRangeException
					Return Nothing
				End Try
			End Get
			Set(value As String)
				' Clearing zero-fills the existing tag at its current length rather than removing
				' it, so the layout of the IFD stays the same.
				If (type And CommentType.UserComment) <> 0 Then
					If value Is Nothing Then
						If HasExif() Then
							Dim Exif As SmartIFD = GetIFDByDef(IFDPos.ExifIFD)
							If Exif.TagExists(ExifTag.UserComment) Then
								Dim bData(Exif.TagLength(ExifTag.UserComment) - 1) As Byte
								Exif(ExifTag.UserComment, 0) = bData
								Dirty = True
							End If
							Exif = Nothing
						End If
					Else
						If HasExif() Then
							Try
								Dim Exif As SmartIFD = GetIFDByDef(IFDPos.ExifIFD)
								If Exif.TagExists(ExifTag.UserComment) Then
									' The new value must fit into the existing tag's length.
									' Example: a 20-byte tag leaves 12 bytes after the 8-byte
									' prefix, room for 6 UTF-16 characters; longer text makes
									' GetBytes throw, which surfaces as NotSupportedException.
									Dim bData(Exif.TagLength(ExifTag.UserComment) - 1) As Byte
									System.Text.Encoding.ASCII.GetBytes("ASCII" & vbNullChar & vbNullChar & vbNullChar, 0, 7, bData, 0)
									' The text is encoded little-endian for "II" files and
									' big-endian for "MM" files; for any other order only the
									' prefix is written.
									Select Case _Convert.ByteOrder
										Case "II"
											System.Text.Encoding.Unicode.GetBytes(value, 0, value.Length, bData, 8)
										Case "MM"
											System.Text.Encoding.BigEndianUnicode.GetBytes(value, 0, value.Length, bData, 8)
									End Select
									Exif(ExifTag.UserComment, 0) = bData
									Dirty = True
								Else
									Throw New NotSupportedException()
								End If
								Exif = Nothing
							Catch
								Throw New NotSupportedException()
							End Try
						Else
							Throw New NotSupportedException
						End If
					End If
				End If
				If (type And CommentType.ImageFormat) <> 0 Then
					If value Is Nothing Then
						If _Root.TagExists(ExifTag.ImageDescription) Then
							' Writes one null fewer than the tag length so that the string plus
							' its terminator still fills the original slot.
							_Root(ExifTag.ImageDescription, 0) = New String(vbNullChar, _Root.TagLength(ExifTag.ImageDescription) - 1)
							Dirty = True
						End If
					Else
						' Strict less-than leaves room for the terminator. Example: a tag of
						' length 10 accepts at most 9 characters.
						If value.Length >= _Root.TagLength(ExifTag.ImageDescription) Then
							Throw New NotSupportedException()
						Else
							If _Root.TagExists(ExifTag.ImageDescription) Then
								_Root(ExifTag.ImageDescription, 0) = value
								Dirty = True
							Else
								Throw New NotSupportedException
							End If
						End If
					End If
				End If
				If (type And CommentType.XPComment) <> 0 Then
					If value Is Nothing Then
						If _Root.TagExists(ExifTag.XPComment) Then
							Dim bData(_Root.TagLength(ExifTag.XPComment) - 1) As Byte
							_Root(ExifTag.XPComment, 0) = bData
							Dirty = True
						End If
					Else
						If _Root.TagExists(ExifTag.XPComment) Then
							' A null character is appended before encoding, so "Hi" becomes 6
							' bytes and needs a tag of at least that length.
							Dim bData As Byte() = System.Text.Encoding.Unicode.GetBytes(value & vbNullChar)
							If bData.Length <= _Root.TagLength(ExifTag.XPComment) Then
								_Root(ExifTag.XPComment, 0) = bData
								Dirty = True
							Else
								Throw New NotSupportedException()
							End If
						Else
							Throw New NotSupportedException
						End If
					End If
				End If
			End Set
		End Property

		'X/YResolution,ResolutionUnit
		Public Property DPI() As DPI Implements MetaPicture.DPI
			Get
				' Rational values are used directly, while SHORT and SSHORT are wrapped as
				' whole-number fractions. A negative SSHORT fails CUInt and is retried with its
				' absolute value.
				Dim ret As New DPI
				Dim Tag As UNI_Tag
				Dim Unit As Integer
				With _Root
					Tag = .Tag(ExifTag.XResolution)
					If Not Tag Is Nothing Then
						Select Case Tag.ValueType
							Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
								ret.XResolution = CType(Tag.Value, Bruch)
							Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
								Try
									ret.XResolution = New Bruch_UINT(CUInt(Tag.Value))
								Catch
									ret.XResolution = New Bruch_UINT(CUInt(Math.Abs(CInt(Tag.Value))))
								End Try
						End Select
					End If
					Tag = .Tag(ExifTag.YResolution)
					If Not Tag Is Nothing Then
						Select Case Tag.ValueType
							Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
								ret.YResolution = CType(Tag.Value, Bruch)
							Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
								Try
									ret.YResolution = New Bruch_UINT(CUInt(Tag.Value))
								Catch
									ret.YResolution = New Bruch_UINT(CUInt(Math.Abs(CInt(Tag.Value))))
								End Try
						End Select
						' If only one resolution tag exists, it is copied to the other axis; if
						' neither exists, the getter returns Nothing.
						If ret.XResolution Is Nothing Then
							ret.XResolution = CType(ret.YResolution.Clone(), Bruch)
						End If
					Else
						If ret.XResolution Is Nothing Then Return Nothing
						ret.YResolution = CType(ret.XResolution.Clone(), Bruch)
					End If
					Tag = .Tag(ExifTag.ResolutionUnit)
					If Not Tag Is Nothing Then
						Try
							Select Case Tag.ValueType
								Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
									Unit = CInt(CType(Tag.Value, Bruch).ToDouble)
								Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT, TIFF_IFDType.LONG, TIFF_IFDType.SLONG
									Unit = CInt(Tag.Value)
								Case Else
									Unit = 1
							End Select
							' Example: a stored unit of 2 maps to DPI and 3 to DPCM. 0 and 1 mean
							' a plain unit, and any other value, an unreadable tag or a missing
							' tag give Unknown.
							Select Case Unit
								Case 0, 1
									ret.Unit = DPIUnit.Unit
								Case 2
									ret.Unit = DPIUnit.DPI
								Case 3
									ret.Unit = DPIUnit.DPCM
								Case Else
									ret.Unit = DPIUnit.Unknown
							End Select
						Catch
							ret.Unit = DPIUnit.Unknown
						End Try
					Else
						ret.Unit = DPIUnit.Unknown
					End If
				End With
				Return ret
			End Get
			Set(value As DPI)
				If value Is Nothing Then Exit Property
				' A DPI value with a missing axis is ignored silently; all three tags must already
				' exist in the root, otherwise NotSupportedException is thrown.
				If Not (value.XResolution Is Nothing) AndAlso Not (value.YResolution Is Nothing) Then
					Dim Ifd As SmartIFD = _Root
					If Ifd.TagExists(ExifTag.XResolution) AndAlso Ifd.TagExists(ExifTag.YResolution) AndAlso Ifd.TagExists(ExifTag.ResolutionUnit) Then
						Ifd(ExifTag.XResolution, 0) = value.XResolution
						Ifd(ExifTag.YResolution, 0) = value.YResolution
						If value.Unit = DPIUnit.DPI Then
							Ifd(ExifTag.ResolutionUnit, 0) = 2
						ElseIf value.Unit = DPIUnit.DPCM Then
							Ifd(ExifTag.ResolutionUnit, 0) = 3
						ElseIf value.Unit = DPIUnit.Unit Then
							Ifd(ExifTag.ResolutionUnit, 0) = 1
						Else
							Ifd(ExifTag.ResolutionUnit, 0) = 2
						End If
						Dirty = True
					Else
						Throw New NotSupportedException
					End If
				End If
			End Set
		End Property

		Public Function IPTCObject() As Binary Implements UNI_Tiff.IPTCObject
			If _Init Then
				If _Root.TagExists(ExifTag.IPTC) Then Return _Root.TagValue(ExifTag.IPTC)
			End If
			Return Nothing
		End Function

		Public Property IPTCData As Binary Implements MetaPicture.IPTCData
			Get
				If _Init Then
					If _Root.TagExists(ExifTag.IPTC) Then Return _Root.TagValue(ExifTag.IPTC)
				End If
				Return Nothing
			End Get
			Set(value As Binary)
				Throw New NotSupportedException
			End Set
		End Property

		Public Property ICCData() As Binary
			Get
				If _Init Then
					If _Root.TagExists(ExifTag.ICC) Then
						Dim Tag As UNI_Tag = _Root.Tag(ExifTag.ICC)
						' A one-element tag comes back as a single value instead of an array, so
						' it is rewrapped as a one-byte buffer. Every result is tagged "MM"
						' whatever the file's own byte order.
						Select Case Tag.Length
							Case 0
								Return Nothing
							Case 1
								Dim bData(0) As Byte
								bData(0) = CByte(Tag.Value)
								Return New Binary(bData, "MM", "", BinaryCharSet.Default, -1)
							Case Else
								Return New Binary(CType(Tag.Value, Byte()), "MM", "", BinaryCharSet.Default, -1)
						End Select
					End If
				End If
				Return Nothing
			End Get
			Set(value As Binary)
				Throw New NotSupportedException
			End Set
		End Property

		Public Function ExifObject() As UNI_Tiff Implements UNI_Tiff.ExifObject
			If _Root Is Nothing Then Return Nothing
			Return Me
		End Function

		''' <summary>
		''' Page 0 is _Root and each further index follows one Child link. A negative index or one
		''' past the end of the chain gives Nothing.
		''' </summary>
		Public Function Page(pageIndex As Integer) As SmartIFD
			If _Root Is Nothing Then Return Nothing
			Dim n As Integer = 0
			Dim Child As SmartIFD = _Root
			While Not Child Is Nothing
				If n = pageIndex Then
					Return Child
				End If
				Child = Child.Child
				n += 1
			End While
			Return Nothing
		End Function
		Private Function Page1(pageIndex As Integer) As UNI_IFD Implements UNI_Tiff.Page
			Return Page(pageIndex)
		End Function

		Public Function GetIFDByDef(Def As IFDPos) As SmartIFD
			If _Root Is Nothing Then Return Nothing
			' Non-negative values walk the Child chain like Page. -2 gives the Exif sub-IFD, -3
			' the Interoperability IFD inside it and -4 the GPS sub-IFD, while -1, -5 and other
			' negatives give Nothing.
			Select Case CInt(Def)
				Case Is > -1
					Dim n As UInteger = 0
					Dim Ifd1 As SmartIFD = _Root
					While Not Ifd1 Is Nothing
						If n = CInt(Def) Then
							Return Ifd1
						End If
						Ifd1 = Ifd1.Child
						n += 1UI
					End While
				Case -1
					Return Nothing
				Case -2
					If _Root.TagExists(ExifTag.ExifIFD) Then
						Return TryCast(_Root.TagValue(ExifTag.ExifIFD), SmartIFD)
					Else
						Return Nothing
					End If
				Case -3
					If _Root.TagExists(ExifTag.ExifIFD) Then
						' TryCast returns Nothing when the tag value is not a parsed IFD, which
						' stops the walk into the Interoperability IFD.
						Dim Exif As SmartIFD = TryCast(_Root.TagValue(ExifTag.ExifIFD), SmartIFD)
						If Exif Is Nothing Then Return Nothing
						If Exif.TagExists(ExifTag.InteroperabilityIFD) Then
							Return TryCast(Exif.TagValue(ExifTag.InteroperabilityIFD), SmartIFD)
						Else
							Return Nothing
						End If
					Else
						Return Nothing
					End If
				Case -4
					If _Root.TagExists(ExifTag.GPSIFD) Then
						Return TryCast(_Root.TagValue(ExifTag.GPSIFD), SmartIFD)
					Else
						Return Nothing
					End If
				Case -5
					Return Nothing
			End Select
			Return Nothing
		End Function
		Private Function GetIFDByDef1(Def As IFDPos) As UNI_IFD Implements UNI_Tiff.GetIFDByDef
			Return GetIFDByDef(Def)
		End Function

		Public Function ExifIFD() As UNI_IFD Implements UNI_Tiff.ExifIFD
			If _Root Is Nothing Then Return Nothing
			If _Root.TagExists(ExifTag.ExifIFD) Then
				Dim Owner As SmartTIFF = Me
				Return TryCast(Owner._Root.TagValue(ExifTag.ExifIFD), SmartIFD)
			End If
			Return Nothing
		End Function

		Public Function GPSIFD() As UNI_IFD Implements UNI_Tiff.GPSIFD
			If _Root Is Nothing Then Return Nothing
			If _Root.TagExists(ExifTag.GPSIFD) Then
				Dim Owner As SmartTIFF = Me
				Return TryCast(Owner._Root.TagValue(ExifTag.GPSIFD), SmartIFD)
			End If
			Return Nothing
		End Function

		''' <summary>
		''' True only for a non-null IFD whose NewSubFileType tag exists and equals 0; the loop
		''' never goes past its first pass.
		''' </summary>
		Private Function TestImageIFD(ByRef Ifd As SmartIFD) As Boolean
			While Not Ifd Is Nothing
				If Ifd.TagExists(ExifTag.NewSubFileType) Then
					Return CInt(Ifd.TagValue(ExifTag.NewSubFileType)) = 0
				Else
					Return False
				End If
			End While
			Return False
		End Function

		''' <summary>
		''' The search is depth-first. It tests the given IFD, then the IFDs held in tag &amp;H14A
		''' (one or many), then moves to the next IFD in the chain, and it returns Nothing when no
		''' IFD qualifies.
		''' </summary>
		Private Function GetImageIFD(Optional ByVal Ifd As SmartIFD = Nothing) As SmartIFD
			Dim tmp As SmartIFD
			If Ifd Is Nothing Then Ifd = _Root
			If Ifd Is Nothing Then Return Nothing
			tmp = Ifd
			Dim bData As SmartIFD
			If TestImageIFD(Ifd) Then Return Ifd
			If Ifd.TagExists(&H14A) Then
				Dim nCount As Integer = Ifd.TagLength(&H14A)
				If nCount = 1 Then
					bData = CType(Ifd.TagValue(&H14A, TIFF_IFDType.IFD), SmartIFD)
					If TestImageIFD(bData) Then Return bData
				ElseIf nCount > 1 Then
					Dim ifds() As SmartIFD = CType(Ifd.TagValue(&H14A, TIFF_IFDType.IFD), SmartIFD())
					For i As Integer = 0 To ifds.GetUpperBound(0)
						If TestImageIFD(ifds(i)) Then Return ifds(i)
					Next
				End If
			End If
			If Not tmp.Child Is Nothing Then Return GetImageIFD(tmp.Child)
			Return Nothing
		End Function

		Public Function [Structure](Optional Flags As Integer = 0, Optional Indent As String = vbTab, Optional Empty As Char = " "c) As String Implements MetaPicture.Structure
			Throw New NotSupportedException
		End Function

		''' <summary>
		''' The loop follows Child links until it reaches the requested page; a chain that is too
		''' short yields 0.
		''' </summary>
		Public Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
			If Page < 0 Then Return 0
			Dim Ifd As SmartIFD = _Root
			For n As Integer = 0 To Page
				If n < Page Then
					Ifd = Ifd.Child
					If Ifd Is Nothing Then Return 0
				Else
					If Ifd.TagExists(ExifTag.BitsPerSample) Then
						Dim tag As UNI_Tag = Ifd.Tag(ExifTag.BitsPerSample)
						If tag.Length = 1 Then
							Return CInt(tag.Value)
						ElseIf tag.Length > 1 Then
							Dim tags As Array = tag.Value
							Dim nRet As Integer = 0
							For n1 As Integer = 0 To tags.Length - 1
								nRet += CType(tags.GetValue(n1), Integer)
							Next
							Return nRet
						End If
					ElseIf Ifd.TagExists(ExifTag.JPEGInterchangeFormatLength) Then
						Return 24
					End If
				End If
			Next
			Return 0
		End Function

		Public Shared Function SupportedPixelFormats() As Imaging.PixelFormat()
			' Fifteen formats are listed. The last entry is cast from a raw number that has no
			' named PixelFormat member.
			Dim ret(14) As Imaging.PixelFormat
			ret(0) = Imaging.PixelFormat.Format1bppIndexed
			ret(1) = Imaging.PixelFormat.Format4bppIndexed
			ret(2) = Imaging.PixelFormat.Format8bppIndexed
			ret(3) = Imaging.PixelFormat.Format16bppGrayScale
			ret(4) = Imaging.PixelFormat.Format16bppRgb555
			ret(5) = Imaging.PixelFormat.Format16bppRgb565
			ret(6) = Imaging.PixelFormat.Format16bppArgb1555
			ret(7) = Imaging.PixelFormat.Format24bppRgb
			ret(8) = Imaging.PixelFormat.Format32bppRgb
			ret(9) = Imaging.PixelFormat.Format32bppArgb
			ret(10) = Imaging.PixelFormat.Format32bppPArgb
			ret(11) = Imaging.PixelFormat.Format48bppRgb
			ret(12) = Imaging.PixelFormat.Format64bppArgb
			ret(13) = Imaging.PixelFormat.Format64bppPArgb
			ret(14) = CType(8207, Imaging.PixelFormat)
			Return ret
		End Function

		Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
			Return Global.RenraRia.Picture.SupportedFeatures.DPI Or Global.RenraRia.Picture.SupportedFeatures.ICC Or Global.RenraRia.Picture.SupportedFeatures.Exif Or
				Global.RenraRia.Picture.SupportedFeatures.IPTCIIM Or Global.RenraRia.Picture.SupportedFeatures.XMP Or Global.RenraRia.Picture.SupportedFeatures.Comment
		End Function

		''' <summary>
		''' Returns None, so no image feature is marked as preferred for this format.
		''' </summary>
		Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
			Return Global.RenraRia.Picture.SupportedFeatures.None
		End Function

		Public Property UseEXIF3UTFTagTypes() As Boolean Implements UNI_Tiff.UseEXIF3UTFTagTypes
			Get
				Return _UseEXIF3UTFTagTypes
			End Get
			Set(value As Boolean)
				_UseEXIF3UTFTagTypes = value
			End Set
		End Property

	End Class
End Namespace
