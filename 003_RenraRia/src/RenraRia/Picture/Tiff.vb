' Wraps TIFF-structured data as a chain of IFD objects, one per page, and finds the Exif, GPS,
' interoperability and maker-note directories inside it. Each constructor either creates an empty
' root IFD, or checks a header with TiffStruct and builds the root IFD from the offset it reports.
' It then sets mv_Init to record success. Pages and Page walk the root's Child links, while
' GetIFDByDef either indexes that chain or follows pointer tags whose values hold sub-IFDs. A
' Bitmap is first encoded through GDI+ or JPEG, and the result goes down the same parsing path.
Imports System.Drawing.Imaging
Imports RenraRia.IO
Imports RenraRia.Picture.IFD
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture

	<DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")> Partial Public Class Tiff : Inherits TiffContainer : Implements MetaPicture, UNI_Tiff

		''' <summary>
		''' Builds an empty document with one root IFD as page 0 and the byte order left at its
		''' initial value; nothing is parsed, so Init is True at once.
		''' </summary>
		Public Sub New()
			mv_IFD = New IFD(Me, Me, "")
			mv_IFD.PageNr = 0
			mv_Init = True
		End Sub

		''' <summary>
		''' Create new tiff object
		''' </summary>
		''' <param name="pByteOrder">Default Little Endian (II)</param>
		Public Sub New(ByVal pByteOrder As String)
			Dim TByteOrder As String

			' The match ignores case, so "mm" also selects big-endian; any other string, "II"
			' included, leaves mv_ByteOrder at its initial value, and a Nothing argument throws on
			' ToUpper.
			TByteOrder = pByteOrder.ToUpper

			Select Case TByteOrder
				Case "MM"
					mv_ByteOrder = "MM"

				Case Else

			End Select

			mv_IFD = New IFD(Me, Me, "")
			mv_IFD.PageNr = 0

			mv_Init = True
		End Sub

		''' <summary>
		''' Create new tiff object
		''' </summary>
		''' <param name="pByteOrder"></param>
		''' <param name="pIDNumber"></param>
		''' <param name="pIDName"></param>
		Public Sub New(ByVal pByteOrder As String, ByVal pIDNumber As UInt16, ByVal pIDName As String)
			Dim TByteOrder As String

			' As in the one-argument constructor, only "MM" in any case changes the byte order;
			' the ID number and name are stored before the root IFD is made.
			TByteOrder = pByteOrder.ToUpper
			mv_IDNumber = pIDNumber
			mv_IDName = pIDName

			Select Case TByteOrder
				Case "MM"
					mv_ByteOrder = "MM"

				Case Else

			End Select

			mv_IFD = New IFD(Me, Me, "")
			mv_IFD.PageNr = 0

			mv_Init = True
		End Sub

		''' <summary>
		''' Create new tiff object
		''' </summary>
		''' <param name="pBytes">Input Data</param>
		''' <param name="pIDNumber">Type of start bytes to be checked (Default=&H2A=&B101010)</param>
		''' <param name="pIDName">Name to be used in Error notation</param>
		''' <param name="pAbsoluteAddress">Must an absolute address must be calculated</param>
		''' <param name="pErrorHandler">Error-Handler to be used for error-treatment</param>
		''' <param name="pExcludeTags"></param>
		''' <remarks></remarks>
		Public Sub New(ByVal pBytes() As Byte,
						Optional ByVal pIDNumber As UInt16 = ID_TIFF,
						Optional ByVal pIDName As String = "Tiff",
						Optional ByVal pAbsoluteAddress As Boolean = True,
						Optional ByVal pErrorHandler As ErrorContainer.ErrHandler = Nothing,
						Optional ByVal pExcludeTags() As ExifTag = Nothing,
						Optional ByVal pExcludeSubIFDs() As UInt32 = Nothing)
			Dim TTiff As TiffStruct

			If pErrorHandler IsNot Nothing Then
				Me.Error.InstallErrhandler(pErrorHandler)
			End If

			mv_bAbsoluteAddress = pAbsoluteAddress
			mv_IDName = pIDName
			mv_IDNumber = pIDNumber

			' TiffStruct checks the header against pIDNumber; on failure its errors are copied and
			' the constructor returns with mv_Init still False, so callers must test Init.
			TTiff = New TiffStruct(New Binary(pBytes), pIDNumber, pIDName)

			If TTiff.Init = False Then
				Me.Error.Add(TTiff.Error)
				Exit Sub
			End If

			mv_ByteOrder = TTiff.ByteOrder
			mv_TiffStart = TTiff.IFDStart

			' A start offset of zero leaves mv_IFD as Nothing but still marks the object
			' initialised, so Pages then returns 0 and GetIFDByDef returns Nothing.
			If mv_TiffStart > 0 Then
				If pExcludeTags Is Nothing Then
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, pAbsoluteAddress)
				Else
					' The empty argument skips one optional parameter of the IFD constructor so
					' that the two exclusion lists land in their own positions.
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, pAbsoluteAddress, ,
								pExcludeTags, pExcludeSubIFDs)
				End If
				mv_IFD.PageNr = 0
			End If

			mv_Init = True

			' For data named "Exif", the name is cleared only when the root IFD lacks
			' SamplesPerPixel, has a SubIFDs tag of length exactly 2 and also holds an Unknown
			' tag; every other combination keeps "Exif".
			If mv_IDName = "Exif" Then
				If mv_IFD.TagExists(ExifTag.SamplesPerPixel) Then Exit Sub

				If mv_IFD.TagExists(ExifTag.SubIFDs) Then
					Dim TLength As ULong
					Dim TExifStart As Long = 2

					TLength = mv_IFD.Tag(ExifTag.SubIFDs).Length
					If TLength <> TExifStart Then Exit Sub

					If Not mv_IFD.TagExists(ExifTag.Unknown) Then Exit Sub

					mv_IDName = ""

					Exit Sub
				End If

				Exit Sub
			End If

		End Sub

		''' <summary>
		''' Follows the same steps as the byte-array constructor, but reads a Binary the caller
		''' already holds.
		''' </summary>
		Public Sub New(ByVal pBinary As Binary,
						Optional ByVal pIDNumber As UInt16 = ID_TIFF,
						Optional ByVal pIDName As String = "Tiff",
						Optional ByVal pAbsoluteAddress As Boolean = True,
						Optional ByVal pErrorHandler As ErrorContainer.ErrHandler = Nothing,
						Optional ByVal pExcludeTags() As ExifTag = Nothing,
						Optional ByVal pExcludeSubIFDs() As UInt32 = Nothing)

			If pErrorHandler IsNot Nothing Then Me.Error.InstallErrhandler(pErrorHandler)

			mv_bAbsoluteAddress = pAbsoluteAddress
			mv_IDName = pIDName
			mv_IDNumber = pIDNumber

			Dim TTiff As New TiffStruct(pBinary, pIDNumber, pIDName)

			If TTiff.Init = False Then
				Me.Error.Add(TTiff.Error)
				Exit Sub
			End If

			mv_ByteOrder = TTiff.ByteOrder
			mv_TiffStart = TTiff.IFDStart

			If mv_TiffStart > 0 Then
				If pExcludeTags Is Nothing Then
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, pAbsoluteAddress)

				Else
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, pAbsoluteAddress, , pExcludeTags, pExcludeSubIFDs)

				End If

				mv_IFD.PageNr = 0

			End If

			mv_Init = True

			If mv_IDName = "Exif" Then
				If mv_IFD.TagExists(ExifTag.SamplesPerPixel) Then Exit Sub

				If mv_IFD.TagExists(ExifTag.SubIFDs) Then
					Dim TLength As ULong
					Dim TExifStart As Long = 2

					TLength = mv_IFD.Tag(ExifTag.SubIFDs).Length
					If TLength <> TExifStart Then Exit Sub

					If Not mv_IFD.TagExists(ExifTag.Unknown) Then Exit Sub

					mv_IDName = ""

					Exit Sub
				End If

				Exit Sub
			End If

		End Sub

		''' <summary>
		''' Make tiff object from existing tiffstruct, where tiffdata already has been checked (no error handling here)
		''' </summary>
		''' <param name="pTiff"></param>
		''' <param name="pIDNumber"></param>
		''' <param name="pIDName"></param>
		''' <param name="pAbsoluteAddress"></param>
		''' <param name="pErrorHandler"></param>
		''' <remarks></remarks>
		Friend Sub New(ByVal pTiff As TiffStruct, ByVal pIDNumber As UInt32,
						Optional ByVal pIDName As String = "Tiff",
						Optional ByVal pAbsoluteAddress As Boolean = True,
						Optional ByVal pErrorHandler As ErrorContainer.ErrHandler = Nothing)
			Dim TByteOrder As String

			If pErrorHandler IsNot Nothing Then
				Me.Error.InstallErrhandler(pErrorHandler)
			End If

			mv_bAbsoluteAddress = pAbsoluteAddress
			mv_IDName = pIDName
			mv_IDNumber = IDNumber

			' Marks this object as maker-notes data, whose header sits inside the parent's
			' TiffStruct at offset pIDNumber rather than at offset zero.
			IsMakerNotes = True

			' The two bytes at pIDNumber give this block's own byte order, which may differ from
			' the parent's; e.g. "MM" at offset 100 means the offset is read big-endian from 104
			' and the IFD starts at 100 plus that value.
			mv_ByteOrder = pTiff.ReadSTRING(pIDNumber, 2)

			Select Case mv_ByteOrder
				Case "II", "MM"
					TByteOrder = pTiff.ByteOrder
					pTiff.ByteOrder = mv_ByteOrder
					' The Finally restores the parent's byte order even if building the IFD
					' throws, so the shared TiffStruct goes on decoding the rest of the file in
					' its own order.
					Try
						mv_TiffStart = pTiff.ReadLONG(pIDNumber + 4)
						mv_IFD = New IFD(Me, Me, pTiff, pIDNumber + mv_TiffStart, pAbsoluteAddress, "", Nothing, Nothing, Nothing, 0, -1)
						mv_IFD.PageNr = 0

					Finally
						pTiff.ByteOrder = TByteOrder
					End Try

					mv_Init = True
				' Any other byte-order marker leaves mv_IFD unset and mv_Init False.
				Case Else

			End Select

			If mv_IDName = "Exif" Then
				If mv_IFD.TagExists(ExifTag.SamplesPerPixel) Then Exit Sub

				If mv_IFD.TagExists(ExifTag.SubIFDs) Then
					Dim TLength As ULong
					Dim TExifStart As Long = 2

					TLength = mv_IFD.Tag(ExifTag.SubIFDs).Length
					If TLength <> TExifStart Then Exit Sub

					If Not mv_IFD.TagExists(ExifTag.Unknown) Then Exit Sub

					mv_IDName = ""

					Exit Sub
				End If

				Exit Sub
			End If

		End Sub

		''' <summary>
		''' Make a new Tiff metapicture from existing bitmap picture
		''' </summary>
		''' <param name="pBitmap">Existing bitmap picture</param>
		''' <param name="pCompression">Type of compression of tiff bitmap</param>
		''' <remarks></remarks>
		Public Sub New(ByVal pBitmap As Bitmap, Optional ByVal pCompression As Compression = Compression.UnCompressed, Optional ByVal pQuality As Integer = 97)
			Dim TData As New Binary
			Dim TDataByte As Boolean
			Dim TTiff As TiffStruct

			' The first encoding is always uncompressed TIFF; each handled case below replaces it,
			' and for any Compression value the Select does not handle it is the data that gets
			' parsed.
			Using TStream As New MemoryStream
				Using TPar As New EncoderParameters(1)
					TPar.Param(0) = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionNone)))
					pBitmap.Save(TStream, GetEncoderInfo(), TPar)

					TData = New Binary(TStream.ToArray, , "Tiff")
				End Using
				TStream.Close()
			End Using

			'<<<<<<<<<<<<<<<determine compression>>>>>>>>>>>>>>>>>
			' 1 = No Compression
			' 5 = LZW Compression
			' 3 = ITU-T Group-3 Fax        (NOT CCITT IMAGE)
			' 7 = JPEG Compression
			TDataByte = False

			Using TCompressed As New MemoryStream
				Using TPar As New EncoderParameters(1)
					Select Case pCompression
						Case Compression.UnCompressed
							TPar.Param(0) = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionNone)))
							pBitmap.Save(TCompressed, GetEncoderInfo(), TPar)

							TData = New Binary(TCompressed.ToArray, , "Tiff")

						Case Compression.LZW
							TPar.Param(0) = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionLZW)))
							pBitmap.Save(TCompressed, GetEncoderInfo(), TPar)

							TData = New Binary(TCompressed.ToArray, , "Tiff")

						Case Compression.JPEG_444
							' JPEG output is not TIFF, so TDataByte sends it to the branch that
							' builds a fresh TiffStruct and stores the JPEG bytes as the root
							' IFD's thumbnail.
							Dim TJpeg As New JPEG(pBitmap, pQuality, SubSampling.SubSampling_444, False)

							TData = TJpeg.Data
							TDataByte = True

						Case Compression.JPEG_420
							Dim TJpeg As New JPEG(pBitmap, pQuality, SubSampling.SubSampling_420, False)

							TData = TJpeg.Data
							TDataByte = True

						Case Compression.RLE
							'''''''''''''<<<<<<<<<<<<<<<<<Conversion failed will be an partly dataloss>>>>>>>>>>>>>>>>>>>>>
							TPar.Param(0) = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionRle)))
							pBitmap.Save(TCompressed, GetEncoderInfo(), TPar)

							TData = New Binary(TCompressed.ToArray, , "Tiff")

					End Select
				End Using
				TCompressed.Close()
			End Using

			If TDataByte Then
				''''''''''''''''''''''''DJPEG''''''''''''''''''''''''''

				mv_bAbsoluteAddress = True

				' The parameterless TiffStruct supplies the ID name and number as well as the byte
				' order and start offset, because there is no parsed header to take them from.
				TTiff = New TiffStruct

				mv_IDName = TTiff.IDName
				mv_IDNumber = TTiff.IDNumber

				If TTiff.Init = False Then
					Me.Error.Add(TTiff.Error)
					Exit Sub
				End If

				mv_ByteOrder = TTiff.ByteOrder
				mv_TiffStart = TTiff.IFDStart

				If TTiff.IFDStart > 0 Then
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, mv_bAbsoluteAddress, "")
					mv_IFD.PageNr = 0
					mv_IFD.ThumbNail = TData

					' NewSubfileType 0 sets none of the subfile flags, so the root IFD is marked
					' as the main full-resolution image.
					mv_IFD.TagAdd(ExifTag.NewSubfileType, 0, TIFF_IFDType.Auto)
				End If

			Else
				''''''''''''''''''''''''NO DJPEG''''''''''''''''''''''''''

				mv_bAbsoluteAddress = True

				mv_IDName = Me.IDName
				mv_IDNumber = Me.IDNumber

				' The encoded bytes are parsed back with the standard TIFF ID, so the IFD chain
				' and byte order come from GDI+'s own output.
				TTiff = New TiffStruct(TData, ID_TIFF, "Tiff")

				If TTiff.Init = False Then
					Me.Error.Add(TTiff.Error)
					Exit Sub
				End If

				mv_ByteOrder = TTiff.ByteOrder
				mv_TiffStart = TTiff.IFDStart

				If TTiff.IFDStart > 0 Then
					mv_IFD = New IFD(Me, Me, TTiff, mv_TiffStart, mv_bAbsoluteAddress, "")
					mv_IFD.PageNr = 0
				End If

			End If

			mv_Init = True

		End Sub

		''' <summary>
		''' Indicates if tiff picture has been initiated valid
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Init() As Boolean Implements MetaPicture.Init
			Return mv_Init
		End Function

		''' <summary>
		''' Amount of Pages in Tiff document
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Function Pages() As Int32
			' Counts by following Child links from the root; e.g. a root with two chained children
			' gives 3, and a missing root gives 0.
			Dim TIFD As IFD

			TIFD = mv_IFD

			Pages = 0

			Do
				If TIFD Is Nothing Then
					'END OF LIST
					Exit Function
				End If

				Pages += 1

				TIFD = TIFD.Child
			Loop
		End Function

		''' <summary>
		''' Get a specified page back
		''' </summary>
		''' <param name="pNumber">Pagenr (0 is the first page)</param>
		''' <returns>IFD if found else nothing</returns>
		''' <remarks></remarks>
		Function Page(ByVal pNumber As UInteger) As IFD
			' Walks the same Child chain, so pNumber is zero-based and any value at or past Pages
			' returns Nothing; each call is linear in the page index.
			Dim TIFD As IFD
			Dim TNumber As UInteger

			TNumber = 0
			TIFD = mv_IFD

			Do While TIFD IsNot Nothing
				If TNumber = pNumber Then
					Return TIFD
				End If

				TIFD = TIFD.Child
				TNumber += 1
			Loop

			Return Nothing
		End Function

		''' <summary>
		''' Resolves a directory by enum value: a positive value is a page index, handled as in
		''' Page, while named positions follow pointer tags from the root IFD.
		''' </summary>
		Public Overrides Function GetIFDByDef(ByVal pIFDPos As IFDPos) As IFD
			Dim TIFDEntry As IFDTag
			Dim TIFD As IFD
			Dim TSubIFD As IFD

			TIFD = mv_IFD

			If TIFD Is Nothing Then
				Return Nothing
			End If

			' The first matching Case wins, so a named position is reached only when its enum
			' value is not above IFDPos.None.
			Select Case pIFDPos
				Case Is > IFDPos.None
					Dim TNumber As UInteger = 0

					Do While TIFD IsNot Nothing
						If TNumber = pIFDPos Then
							Return TIFD
						End If

						TIFD = TIFD.Child
						TNumber += 1
					Loop

					Return Nothing

				Case IFDPos.None
					Return Nothing

				Case IFDPos.ExifIFD
					' The pointer tag's value is expected to be an already parsed IFD; TryCast
					' turns any other value into Nothing.
					TIFDEntry = TIFD.Tag(ExifTag.ExxifIFDPointer)

					If TIFDEntry Is Nothing Then
						Return Nothing
					Else
						Return TryCast(TIFDEntry.Value, IFD)
					End If

				' The interoperability IFD hangs off the Exif IFD, not the root, so both pointer
				' tags must be present and hold IFD values; any missing link gives Nothing.
				Case IFDPos.ExifInterOperabilityIFD
					TIFDEntry = TIFD.Tag(ExifTag.ExxifIFDPointer)

					If TIFDEntry Is Nothing Then
						Return Nothing
					End If

					TSubIFD = TryCast(TIFDEntry.Value, IFD)

					If TSubIFD Is Nothing Then
						Return Nothing
					End If

					TIFDEntry = TSubIFD.Tag(ExifTag.ExifInteroperabilityPointer)

					If TIFDEntry Is Nothing Then
						Return Nothing
					Else
						Return TryCast(TIFDEntry.Value, IFD)
					End If

				Case IFDPos.ExifGPSIFD
					TIFDEntry = TIFD.Tag(ExifTag.ExifGPSIFDPointer)

					If TIFDEntry Is Nothing Then
						Return Nothing
					Else
						Return TryCast(TIFDEntry.Value, IFD)
					End If

				' The Exif IFD's MakerNote tag is tried first; only when that yields nothing and
				' the document name is "GPHOTO2" is the root IFD's DNGPrivateData tag used
				' instead.
				Case IFDPos.MakerNotesIFD
					TSubIFD = GetIFDByDef(IFDPos.ExifIFD)

					If TSubIFD IsNot Nothing Then
						TIFDEntry = TSubIFD.Tag(ExifTag.MakerNote)

						If TIFDEntry IsNot Nothing Then
							'Returns a IFD or PARSED structure that matches to another ExifTag
							Return TryCast(TIFDEntry.Value, MakerNotes).IFD
						End If
					End If

					If mv_IDName = "GPHOTO2" Then
						TIFDEntry = TIFD.Tag(ExifTag.DNGPrivateData)

						If TIFDEntry Is Nothing Then
							Return Nothing
						End If

						Return TryCast(TIFDEntry.Value, MakerNotes).IFD
					End If

					Return Nothing

				Case Else
					Return Nothing
			End Select
		End Function

	End Class

End Namespace
