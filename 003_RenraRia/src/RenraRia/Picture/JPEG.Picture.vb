Imports System.IO
Imports RenraRia.Exception
Imports RenraRia.Localization
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.Encoding
Imports RenraRia.Types

Namespace RenraRia.Picture
	Partial Public Class JPEG
		Implements MetaPicture, ILocalizationResource

#Region "Declarations"

#End Region

#Region "Picture getter/setter"
		''' <summary>Returns or sets the picture</summary>
		''' <exception cref="AccessViolationException">JPEGTurbo library not accessible</exception>
		''' <exception cref="NotSupportedException">Subsampling not supported (<see cref="SubSampling" />)</exception>
		Public Property Picture As Bitmap
			Get
				Dim blnMemory As Boolean = False, mi As MemoryStream = Nothing
				Try
					Select Case _SOFType
						Case Is < 200
							If Not HasICC() Then 'Somehow .NET cannot read or handle certain profile or even fix them. So we extract the stream and read it without ICC!
								If _Tiff IsNot Nothing Then 'When the picture has a ICC_Profile inside the Exif/CMYK APP14 tag then TiffLibrary reads this ICCProfile but System.Drawing.Image also tries to read it... ObjectDisposedException (not image stream alive)
									Dim mIFD As UNI_IFD, mTag As UNI_Tag
									mIFD = _Tiff.GetIFDByDef(IFDPos.IOPIFD)
									If mIFD IsNot Nothing Then
										mTag = mIFD.Tag(ExifTag.Interoperability_IndexR98)
										If mTag IsNot Nothing AndAlso CStr(mTag.Value) = "R98" Then
											Dim blnDirty As Boolean = mv_bDirty
											ICCData = New Binary(ICCProfile.AdobeRGB.Clone(), "AdobeRGB", "", BinaryCharSet.Default, -1)
											mv_bDirty = blnDirty
											GoTo HandleICC ' => Use Image.FromStream and use the ICC Profile
										End If
									End If
								End If
								'So, we have a ICC profile loaded or the picture can be read without the aid of a ICC profile
								mi = DataMemoryStream(True)
								blnMemory = True
								Return Image.FromStream(mi, False)
							End If
HandleICC:
							mi = DataMemoryStream(True)
							blnMemory = True
							Return Image.FromStream(mi, _UseICCProfile)
						Case Else
							If Not CanArithmetic Then
								Return Nothing
							End If
					End Select

					Select Case JPEGCodec
						Case eJPEGCodec.DotNet 'NET functionality to decode picture
							Return Nothing

						Case Else 'JPEG-Turbo functionality to decode picture
							Dim jTurbo As JPEGDLL
							Try
								jTurbo = JPEGDLL.CreateInstance
								Return jTurbo.DeCompress(Data.toArray, 0, 0, JPEGDLL.TJSamp.SubSampling_444, "")
							Catch
								Return Nothing
							Finally
								jTurbo = Nothing
							End Try
					End Select

				Catch eEx As System.Exception
					If blnMemory AndAlso mi IsNot Nothing Then
						mi.Close()
						mi.Dispose()
					End If
					[Error].Raise(-2147221495, _Resources(15), "", "") 'Internal Error
					Return Nothing
				Finally
					mi = Nothing
				End Try
			End Get
			Set(Value As Bitmap)
				Dim mJ As JPEG, aMarkers As JPEGMarker(), iIndex As Integer, iUBound As Integer
				Dim oApp0Old As App0, oApp0New As App0, oIFD As IFD
				Select Case JPEGCodec
					Case eJPEGCodec.DotNet 'NET functionality to encode picture
						Select Case _SubSampling
							Case SubSampling.Sampling_4_4_4
								JPEGEncoder.EncodeImage(Value, CInt(_Quality), Me, False)
								mv_bDirty = True
							Case 19 To 32
								Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
							Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_2, SubSampling.Sampling_4_2_0
								mJ = New JPEG(Value, _Quality, CType(34, SubSampling), False) 'Save it as another data type
								aMarkers = mv_aMarkers.ToArray
								mv_aMarkers.Clear()
								mv_aMarkers.AddRange(mJ.Markers(JPEG_Marker.DATA)) 'Only the data is interessting
								For iIndex = 0 To aMarkers.GetUpperBound(0)
									Select Case aMarkers(iIndex).Marker
										Case JPEG_Marker.APP0
											If aMarkers(iIndex).Data.getASCIIZ(0, 0) = "JFIF" Then
												oApp0Old = New App0(aMarkers(iIndex).Data)
												oApp0New = App0Read()
												If oApp0New Is Nothing Then oApp0New = New App0(Nothing)
												If oApp0Old.XResolution > 1 Then oApp0New.XResolution = oApp0Old.XResolution
												If oApp0Old.YResolution > 1 Then oApp0New.YResolution = oApp0Old.YResolution
												oApp0New.Units = oApp0Old.Units
												App0Write(oApp0New)
												oApp0Old = Nothing
												oApp0New = Nothing
											End If
										Case JPEG_Marker.APP1, JPEG_Marker.APP2, JPEG_Marker.APP3
											MarkerAdd(aMarkers(iIndex))
										Case JPEG_Marker.APP13
											MarkerAdd(aMarkers(iIndex))
										Case JPEG_Marker.COM
											MarkerAdd(aMarkers(iIndex))
									End Select
									aMarkers(iIndex) = Nothing
								Next
								mv_oSOF = New SOFx(JPEG_Marker.SOF0, Me(JPEG_Marker.SOF0, 0).Data)
								aMarkers = Nothing
								mv_bDirty = True
							Case Else
								Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
						End Select

					Case eJPEGCodec.JPEGTurbo 'JPEG-Turbo functionality to encode picture
						Select Case _SubSampling
							Case 19 To 32
								Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
							Case SubSampling.Sampling_4_4_4, SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_2, SubSampling.Sampling_4_2_0
								mJ = New JPEG(Value, _Quality, CType(34, SubSampling), False)
								aMarkers = mv_aMarkers.ToArray
								mv_aMarkers.Clear()
								mv_aMarkers.AddRange(mJ.Markers(JPEG_Marker.DATA)) 'Only the data is interessting
								For iIndex = 0 To aMarkers.GetUpperBound(0)
									Select Case aMarkers(iIndex).Marker
										Case JPEG_Marker.APP0
											If aMarkers(iIndex).Data.getASCIIZ(0, 0) = "JFIF" Then
												oApp0Old = New App0(aMarkers(iIndex).Data)
												oApp0New = App0Read()
												If oApp0New Is Nothing Then oApp0New = New App0(Nothing)
												If oApp0Old.XResolution > 1 Then oApp0New.XResolution = oApp0Old.XResolution
												If oApp0Old.YResolution > 1 Then oApp0New.YResolution = oApp0Old.YResolution
												oApp0New.Units = oApp0Old.Units
												App0Write(oApp0New)
												oApp0Old = Nothing
												oApp0New = Nothing
											End If
										Case JPEG_Marker.APP1, JPEG_Marker.APP2, JPEG_Marker.APP3
											MarkerAdd(aMarkers(iIndex))
										Case JPEG_Marker.APP13
											MarkerAdd(aMarkers(iIndex))
										Case JPEG_Marker.COM
											MarkerAdd(aMarkers(iIndex))
									End Select
									aMarkers(iIndex) = Nothing
								Next
								mv_oSOF = New SOFx(JPEG_Marker.SOF0, Me(JPEG_Marker.SOF0, 0).Data)
								aMarkers = Nothing
								mv_bDirty = True
							Case Else
								Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
						End Select
				End Select

				If _Tiff IsNot Nothing Then
					If _Tiff.ExifExists Then
						If TypeOf _Tiff Is SmartTIFF Then
							ReadExifMarker(_ExifMarker) 'Delete Exif, do not save it
						End If
						oIFD = CType(_Tiff.GetIFDByDef(IFDPos.ExifIFD), IFD)
						oIFD.TagAdd(ExifTag.ColorSpace, 1, TIFF_IFDType.Unknown)
						oIFD = CType(_Tiff.GetIFDByDef(IFDPos.IOPIFD), IFD)
						If oIFD IsNot Nothing Then
							oIFD.TagAdd(ExifTag.Interoperability_IndexR98, "INTEROP_INDEX", TIFF_IFDType.Unknown)
						End If

						If _ICCExists Then
							Dim aICCMarkers() As JPEGMarker

							aICCMarkers = Markers(JPEG_Marker.APP2) 'Kill all ICC_Profile(s)
							_ICCExists = False
							For iUBound = 0 To aICCMarkers.GetUpperBound(0)
								If aICCMarkers(iUBound).Data.getASCIIZ(0, 0).ToUpper = "ICC_PROFILE" Then 'APP2 marker has correct identifier?
									MarkerDelete(aICCMarkers(iUBound)) 'Delete it
									mv_bDirty = True
								End If
							Next
						End If
					End If
				End If
			End Set
		End Property

		''' <summary>Sets the picture with the given subsampling of the chrominance (Cb, Cr)</summary>
		''' <exception cref="AccessViolationException">JPEGTurbo library not accessible</exception>
		''' <exception cref="NotSupportedException">Subsampling not supported (<see cref="SubSampling" />)</exception>
		Public WriteOnly Property Picture(Sampling As SubSampling) As Bitmap
			Set(Value As Bitmap)
				Dim oIFD As IFD, aICCMarkers() As JPEGMarker, iUBound As Integer
				Select Case JPEGCodec
					Case eJPEGCodec.DotNet 'NET functionality to encode picture
						Select Case Sampling
							Case 19 To 32
								Throw New NotSupportedException(String.Format(_Resources(0), Sampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
							Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_2, SubSampling.Sampling_4_2_0
								_SubSampling = Sampling
								Me.Picture = Value
								Return
							Case SubSampling.Sampling_4_4_4
								_SubSampling = SubSampling.Sampling_4_4_4
								JPEGEncoder.EncodeImage(Value, CInt(_Quality), Me, False)
								MarkerSort()
								mv_oSOF = New SOFx(JPEG_Marker.SOF0, Me(JPEG_Marker.SOF0, 0).Data)
								mv_bDirty = True
							Case Else
								Throw New NotSupportedException(String.Format(_Resources(0), Sampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
						End Select

					Case eJPEGCodec.JPEGTurbo 'JPEG-Turbo functionality to encode picture
						Select Case Sampling
							Case 19 To 32
								Throw New NotSupportedException(String.Format(_Resources(0), Sampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
							Case SubSampling.Sampling_4_4_4, SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_2, SubSampling.Sampling_4_2_0
								_SubSampling = Sampling
								Me.Picture = Value
								Return
							Case Else
								Throw New NotSupportedException(String.Format(_Resources(0), Sampling.ToString.Substring(9, 5).Replace("_"c, ":"c)))
						End Select
				End Select

				If _Tiff IsNot Nothing Then
					If _Tiff.ExifExists Then
						If TypeOf _Tiff Is SmartTIFF Then
							ReadExifMarker(_ExifMarker) 'Delete Exif, do not save it
						End If
						oIFD = CType(_Tiff.GetIFDByDef(IFDPos.ExifIFD), IFD)
						oIFD.TagAdd(ExifTag.ColorSpace, 1, TIFF_IFDType.Unknown)
						oIFD = CType(_Tiff.GetIFDByDef(IFDPos.IOPIFD), IFD)
						If oIFD IsNot Nothing Then
							oIFD.TagAdd(ExifTag.Interoperability_IndexR98, "INTEROP_INDEX", TIFF_IFDType.Unknown)
						End If

						If _ICCExists Then
							aICCMarkers = Markers(JPEG_Marker.APP2) 'Kill all ICC_Profile(s)
							_ICCExists = False
							For iUBound = 0 To aICCMarkers.GetUpperBound(0)
								If aICCMarkers(iUBound).Data.getASCIIZ(0, 0).ToUpper = "ICC_PROFILE" Then 'APP2 marker has correct identifier?
									MarkerDelete(aICCMarkers(iUBound)) 'Delete it
									mv_bDirty = True
								End If
							Next
						End If
					End If
				End If
			End Set
		End Property

		''' <summary>Returns a Thumbnail form the picture (maximum size: 160x160). If no picture is available, then the function returns Nothing</summary>
		''' <exception cref="OutOfMemoryException">Memory low (<see cref="Image.GetThumbnailImage" />)</exception>
		''' <exception cref="AccessViolationException">JPEGTurbo library not accessible</exception>
		Public Function GetThumbFromPicture() As Bitmap
			Const iMax As Integer = 160
			Dim iNewH As Integer, iNewW As Integer, oBmp As Bitmap, dRatio As Double
			Dim m_ThumbCallback As New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
			Dim p As New IntPtr()

			Dim bmpPicture As Bitmap = Picture
			If bmpPicture Is Nothing Then Return Nothing

			dRatio = CDbl(bmpPicture.Width) / bmpPicture.Height

			If dRatio > 1 Then
				iNewW = iMax
				iNewH = iMax / dRatio
				oBmp = bmpPicture.GetThumbnailImage(iNewW, iNewH, m_ThumbCallback, p)
			Else
				iNewH = iMax
				iNewW = iMax * dRatio
				oBmp = bmpPicture.GetThumbnailImage(iNewW, iNewH, m_ThumbCallback, p)
			End If
			bmpPicture.Dispose()

			Return oBmp
		End Function
#End Region

#Region "Orientation"
		''' <summary>Gibt die Aufrecht stellung eines Bildes zurück</summary>
		Public Property Orientation As TiffOrientation
			Get
				'Get from Exif/TIFF
				If HasExif() Then
					Return _Tiff.Orientation
				Else
					Return TiffOrientation.Normal
				End If
			End Get
			Set(Value As TiffOrientation)
				If Not HasExif() Then
					If Value = TiffOrientation.Normal Then Return
					ExifCreate()
				End If

				If TypeOf _Tiff Is SmartTIFF Then
					If Not _Tiff.Page(0).TagExists(ExifTag.Orientation) Then
						If Value <> TiffOrientation.Normal Then
							ReadExifMarker(_ExifMarker) 'Do no save this, otherwise the TIFF library will process it again!
						End If
					End If
				End If
				_Tiff.Orientation = Value
			End Set
		End Property
#End Region

#Region "Width&Height"
		''' <summary>Return the height which is given by SOF0 marker. If the object has uninitialised or the image format is not known, the function return 0 (Zero)</summary>
		''' <returns>Height of the image</returns>
		Public Function Height() As Integer Implements MetaPicture.Height
			Return If(mv_bInit, mv_oSOF.Height, Nothing)
		End Function

		''' <summary>Return the width which is given by SOF0 marker. If the object has uninitialised or the image format is not known, the function return 0 (Zero)</summary>
		''' <returns>Width of the image</returns>
		Public Function Width() As Integer Implements MetaPicture.Width
			Return If(mv_bInit, mv_oSOF.Width, Nothing)
		End Function
#End Region

#Region "DPI"
		Public Property DPI As DPI Implements MetaPicture.DPI
			Get
				Dim oDPI As New DPI, oApp0 As App0

				oApp0 = App0Read()
				If oApp0 IsNot Nothing Then
					Select Case oApp0.Units
						Case 0
							oDPI.Unit = DPIUnit.Unit
						Case 1
							oDPI.Unit = DPIUnit.DPI
						Case 2
							oDPI.Unit = DPIUnit.DPCM
						Case Else 'Problem
							oDPI.Unit = DPIUnit.Unknown
					End Select
					oDPI.XResolution = New Bruch_INT(CInt(oApp0.XResolution))
					oDPI.YResolution = New Bruch_INT(CInt(oApp0.YResolution))
					Return oDPI
				End If

				'We have a problem to access App0 marker, therefore take dpi from EXIF/TIFF
				If _Tiff IsNot Nothing Then Return CType(_Tiff, MetaPicture).DPI
				Return Nothing
			End Get
			Set(Value As DPI)
				If Value Is Nothing Then Exit Property Else If Value.XResolution Is Nothing Then Exit Property Else If Value.YResolution Is Nothing Then Exit Property

				Dim oApp0 As App0 = App0Read()
				If oApp0 Is Nothing Then oApp0 = New App0(Nothing)
				Select Case Value.Unit
					Case DPIUnit.DPI
						oApp0.Units = 1
					Case DPIUnit.DPCM
						oApp0.Units = 2
					Case Else
						oApp0.Units = 0
				End Select
				oApp0.XResolution = CUShort(Value.XResolution.ToDouble)
				oApp0.YResolution = CUShort(Value.YResolution.ToDouble)
				App0Write(oApp0)

				If _Tiff IsNot Nothing Then
					Try
						CType(_Tiff, MetaPicture).DPI = Value
					Catch Ex As NotSupportedException
						If TypeOf _Tiff Is SmartTIFF Then ReadExifMarker(_ExifMarker) 'DPI is in Exif and needs to be saved
						CType(_Tiff, Tiff).DPI = Value
					End Try
				End If
			End Set
		End Property
#End Region
	End Class
End Namespace
