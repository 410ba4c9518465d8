Imports RenraRia.Picture.ColorProfile

Namespace RenraRia.Picture
	Partial Public Class BMP
		Implements MetaPicture

#Region "BMP Events"

		''' <summary>
		''' Raised by the Dirty setter when True is assigned while no dirty flag is set yet.
		''' </summary>
		Public Event DataChanged As DataChangedEventHandler

#End Region


#Region "BMP Variables"

#If False Then ' repeat: declared in another file of this class
		Protected _Init As Boolean
#End If
#If False Then ' repeat: declared in another file of this class
		Protected _UseICCProfile As Boolean
#End If

#End Region


#Region "BMP DecodeUncompressed"

		''' <summary>
		''' The pixel format is chosen from the bits per pixel, header type, compression and channel
		''' masks, and indexed formats also get their palette from the file. When no format matches,
		''' GDI+ decodes the whole rawdata stream instead; otherwise the resolution is set and pixel
		''' rows are copied into the locked bitmap one at a time.
		''' </summary>
		Public Function DecodeUncompressed(rawdata As Binary, bmpfileheader As FileHeader, infoheader As BitmapInfoHeaderCore) As Drawing.Bitmap

			Dim newbitmap As Drawing.Bitmap = Nothing
			Dim palette As Integer() = New Integer(-1) {}
			Dim pal_count As Integer = 0
			Dim bpp As Integer = 0

			' bpp is read only for V2 and for types ordered after it; for any other type it stays
			' 0, no case below matches, and the stream fallback decodes the file. The palette
			' count comes only from types after V2.
			Select Case infoheader.Type
				Case BitmapInfoHeaderCore.InfoType.V2
					With CType(infoheader, BitmapInfoHeaderV2)
						bpp = .BitsPerPixel
					End With
				Case Is > BitmapInfoHeaderCore.InfoType.V2
					With CType(infoheader, BitmapInfoHeader)
						bpp = .BitsPerPixel
						pal_count = .PaletteColorCount
					End With
			End Select

			' Palette entries start right after the 14-byte file header and the info header: a
			' DefaultSize of 40 gives offset 54.
			Dim imagedataoffset As Integer = CInt(14UL + infoheader.DefaultSize)

			Select Case bpp
				Case 1
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format1bppIndexed)
					' A palette is read only when the pixel data starts past the headers;
					' otherwise the bitmap keeps the palette GDI+ created for it.
					If bmpfileheader.Offset > imagedataoffset Then

						Dim newpalette As Drawing.Imaging.ColorPalette = newbitmap.Palette

						' A count of 0 means the full palette for the depth (2 here, 16 and 256
						' below); a negative count, or one larger than the bitmap's palette, is
						' clamped, so 300 entries at 8 bpp become 256.
						If pal_count = 0 Then pal_count = 2
						If pal_count < 0 OrElse pal_count > newpalette.Entries.Length Then pal_count = newpalette.Entries.Length

						palette = rawdata.getIntegerArray(imagedataoffset, pal_count)

						' Min keeps the loop inside both arrays whatever length the read returns.
						For i = 0 To Math.Min(palette.Length, newpalette.Entries.Length) - 1
							' Alpha is forced to 255 so entries whose fourth byte is 0 are opaque
							' rather than transparent.
							newpalette.Entries(i) = Drawing.Color.FromArgb(255, Drawing.Color.FromArgb(palette(i)))
						Next
						' Image.Palette returns a copy, so the edited palette takes effect only
						' when assigned back.
						newbitmap.Palette = newpalette
					End If
				Case 4
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format4bppIndexed)
					If bmpfileheader.Offset > imagedataoffset Then

						Dim newpalette As Drawing.Imaging.ColorPalette = newbitmap.Palette

						If pal_count = 0 Then pal_count = 16
						If pal_count < 0 OrElse pal_count > newpalette.Entries.Length Then pal_count = newpalette.Entries.Length

						palette = rawdata.getIntegerArray(imagedataoffset, pal_count)

						For i = 0 To Math.Min(palette.Length, newpalette.Entries.Length) - 1
							newpalette.Entries(i) = Drawing.Color.FromArgb(255, Drawing.Color.FromArgb(palette(i)))
						Next
						newbitmap.Palette = newpalette
					End If
				Case 8
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format8bppIndexed)
					If bmpfileheader.Offset > imagedataoffset Then

						Dim newpalette As Drawing.Imaging.ColorPalette = newbitmap.Palette

						If pal_count = 0 Then pal_count = 256
						If pal_count < 0 OrElse pal_count > newpalette.Entries.Length Then pal_count = newpalette.Entries.Length

						palette = rawdata.getIntegerArray(imagedataoffset, pal_count)

						For i = 0 To Math.Min(palette.Length, newpalette.Entries.Length) - 1
							newpalette.Entries(i) = Drawing.Color.FromArgb(255, Drawing.Color.FromArgb(palette(i)))
						Next
						newbitmap.Palette = newpalette
					End If
				' At 16 bpp, V1 and Adobe2-or-later with RGB compression map to 5-5-5; bit fields
				' map to 5-5-5 for masks 31744/992/31 (0x7C00/0x3E0/0x1F) and to 5-6-5 for
				' 63488/2016/31 (0xF800/0x7E0/0x1F). Any other combination leaves newbitmap
				' Nothing for the stream fallback.
				Case 16
					Select Case infoheader.Type
						Case BitmapInfoHeaderCore.InfoType.V1
							With CType(infoheader, BitmapInfoHeader)
								If .Compression = BitmapCompressionMode.RGB Then
									newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format16bppRgb555)
								End If
							End With
						Case Is >= BitmapInfoHeaderCore.InfoType.Adobe2
							With CType(infoheader, BitmapInfoHeaderAdobe2)
								Select Case .Compression
									Case BitmapCompressionMode.BitFields
										If .RedChannelBitMask = 31744 AndAlso .GreenChannelBitMask = 992 AndAlso .BlueChannelBitMask = 31 Then
											newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format16bppRgb555)
										ElseIf .RedChannelBitMask = 63488 AndAlso .GreenChannelBitMask = 2016 AndAlso .BlueChannelBitMask = 31 Then
											newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format16bppRgb565)
										End If
									Case BitmapCompressionMode.RGB
										newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format16bppRgb555)
								End Select
							End With
					End Select
				Case 24
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format24bppRgb)
				' At 32 bpp, V1 headers and RGB compression give 32bppRgb. With bit fields the
				' colour masks must be 0xFF0000/0xFF00/0xFF; an Adobe3 header then picks ARGB for
				' alpha mask 4278190080 (0xFF000000) and RGB for 0, and a header without an alpha
				' mask gets RGB. Any other mask falls through to the stream fallback.
				Case 32
					Select Case infoheader.Type
						Case BitmapInfoHeaderCore.InfoType.V1
							newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format32bppRgb)
						Case Is >= BitmapInfoHeaderCore.InfoType.Adobe2
							With CType(infoheader, BitmapInfoHeaderAdobe2)
								Select Case .Compression
									Case BitmapCompressionMode.BitFields, BitmapCompressionMode.AlphaBitFields
										If .RedChannelBitMask = 16711680 AndAlso .GreenChannelBitMask = 65280 AndAlso .BlueChannelBitMask = 255 Then
											Dim infoheaderAdobe3 As BitmapInfoHeaderAdobe3 = TryCast(infoheader, BitmapInfoHeaderAdobe3)
											If infoheaderAdobe3 IsNot Nothing Then
												With CType(infoheader, BitmapInfoHeaderAdobe3)
													Select Case .AlphaChannelBitMask
														Case 4278190080
															newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
														Case 0
															newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format32bppRgb)
													End Select
												End With
											Else
												newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format32bppRgb)
											End If
										End If
									Case BitmapCompressionMode.RGB
										newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format32bppRgb)
								End Select
							End With
					End Select
				' 48 and 64 bpp map straight to the matching GDI+ formats without checking
				' compression.
				Case 48
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format48bppRgb)
				Case 64
					newbitmap = New Drawing.Bitmap(infoheader.Width, infoheader.Height, Drawing.Imaging.PixelFormat.Format64bppArgb)
			End Select

			' No GDI+ format matched, so the stream is rewound to its start and GDI+ parses the
			' complete file, headers included, with colour management off (useIcm False).
			If newbitmap Is Nothing Then
				Dim stream As IO.Stream = rawdata.Stream

				Try
					stream.Position = 0

					Try
						newbitmap = New Drawing.Bitmap(stream, False)
					Finally
						stream.Close()
					End Try

					DecodeUncompressed = newbitmap
				Finally
					If stream IsNot Nothing Then stream.Dispose()
				End Try
			Else
				Try
					Select Case infoheader.Type
						Case Is > BitmapInfoHeaderCore.InfoType.V2
							With CType(infoheader, BitmapInfoHeader)
								' Multiplying pixels per metre by 0.0254 gives dots per inch, so
								' 2835 px/m gives about 72 dpi. The resolution is set only when
								' one axis is positive.
								If .XPixelPerMeter > 0 OrElse .YPixelPerMeter > 0 Then
									' Not 100% sure why these figures need to be converted to inches from metres but that's what they are stored as
									newbitmap.SetResolution(.XPixelPerMeter * 0.0254, .YPixelPerMeter * 0.0254)
								End If
							End With
					End Select
				Catch ex As Exception
					' A failed SetResolution is reported through [Error].Raise with code 1 and the
					' header's per-metre values; decoding still goes on.
					[Error].Raise(1, ex.Message, "", "" & _InfoHeader.HorizontalPixelPerMeter & "" & _InfoHeader.VerticalPixelPerMeter)
				End Try

				Dim bmpdata As Drawing.Imaging.BitmapData = Nothing
				Dim rect As New Drawing.Rectangle(0, 0, infoheader.Width, infoheader.Height)
				imagedataoffset = _FileHeader.Offset

				Try
					' The critical region spans the time the bits are locked, so a host treats an
					' abort here as one that may affect the whole application domain.
					System.Threading.Thread.BeginCriticalRegion()

					bmpdata = newbitmap.LockBits(rect, Drawing.Imaging.ImageLockMode.WriteOnly, newbitmap.PixelFormat)

					Dim scan0 As IntPtr = bmpdata.Scan0
					Dim stride As Integer = bmpdata.Stride
					' BMP stores rows bottom-up, so reading starts at the last file row and steps
					' back one stride while scan0 steps forward: with offset 54, stride 12 and
					' height 3, rows are read at 78, 66 and 54. The locked stride is used as the
					' file's row length.
					Dim index As Integer = imagedataoffset + stride * (newbitmap.Height - 1)
					Dim buffer(stride - 1) As Byte

					For y = 0 To newbitmap.Height - 1
						rawdata.WriteToByteArray(buffer, 0, index, stride)
						Runtime.InteropServices.Marshal.Copy(buffer, 0, scan0, stride)
						scan0 += stride
						index -= stride
						' Copying stops at the first row after which rawdata's Error collection is
						' not empty; rows not reached keep the bitmap's initial content.
						If rawdata.Error.Count > 0 Then Exit For
					Next

					DecodeUncompressed = newbitmap
				Finally
					' Unlocking in Finally commits the copied rows and releases the lock even when
					' a read throws.
					newbitmap.UnlockBits(bmpdata)
					System.Threading.Thread.EndCriticalRegion()
				End Try
			End If

		End Function

#End Region


#Region "BMP Properties"

		''' <summary>
		''' The BitmapSource getter reads this flag. For RGB, bit-field, RLE, JPEG and PNG data it
		''' enables applying _ICCData through CMS; for CMYK RLE and other types it lets WPF use the
		''' file's own colour profile.
		''' </summary>
		Public Property UseICCProfile As Boolean
			Get
				Return _UseICCProfile
			End Get
			Set(value As Boolean)
				_UseICCProfile = value
			End Set
		End Property

		Public Property Dirty As Boolean
			Get
				Return (_Dirty > DirtyFlags.None)
			End Get
			Set(value As Boolean)
				' DataChanged is raised only on the first change from clean, and the Manual flag
				' is added before the event so handlers already see Dirty as True.
				If value = True AndAlso _Dirty = DirtyFlags.None Then
					_Dirty = (_Dirty Or DirtyFlags.Manual)

					RaiseEvent DataChanged(Me)
				Else
					_Dirty = (_Dirty Or DirtyFlags.Manual)
				End If
			End Set
		End Property

#Region "BMP BitmapSource Indexer"

		''' <summary>
		''' Encodes value into this BMP with the given compression, replacing header and image data
		''' for JPEG and PNG. For BitFields, sources other than Bgra32/Pbgra32 are first converted
		''' to Bgr565, and for AlphaBitFields to Pbgra32; RGB passes every format straight to
		''' EncodeUncompressed.
		''' </summary>
		Public WriteOnly Property BitmapSource(Optional compression As BitmapCompressionMode = BitmapCompressionMode.RGB) As Windows.Media.Imaging.BitmapSource
			Set(value As Windows.Media.Imaging.BitmapSource)
				Select Case compression
					Case BitmapCompressionMode.RGB
						Select Case value.Format
							Case Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32, Windows.Media.PixelFormats.Bgr32, Windows.Media.PixelFormats.Rgb24
								EncodeUncompressed(value)
							Case Else
								_Init = EncodeUncompressed(value)
						End Select
					Case BitmapCompressionMode.BitFields
						Select Case value.Format
							Case Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32
								_Init = EncodeUncompressed(value)
							Case Else
								Dim newsource As New Windows.Media.Imaging.FormatConvertedBitmap(value, Windows.Media.PixelFormats.Bgr565, Nothing, 0)
								_Init = EncodeUncompressed(newsource)
						End Select
					Case BitmapCompressionMode.AlphaBitFields
						Select Case value.Format
							Case Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32
								_Init = EncodeUncompressed(value)
							Case Else
								Dim newsource As New Windows.Media.Imaging.FormatConvertedBitmap(value, Windows.Media.PixelFormats.Pbgra32, Nothing, 0)
								_Init = EncodeUncompressed(newsource)
						End Select
					Case BitmapCompressionMode.RLE8, BitmapCompressionMode.RLE4
						' RLE8 and RLE4 both go to EncodeCompressed with the unchanged source.
						_Init = EncodeCompressed(value)
					Case BitmapCompressionMode.JPEG
						' The JPEG stream itself becomes the image data, encoded with the
						' instance's JPEGQuality and JPEGSubsampling settings.
						Dim newJPEG As New JPEG(value, JPEGQuality, JPEGSubsampling, True)

						_ImageData = newJPEG.Data

						Dim xresolution As Integer
						Dim yresolution As Integer

						' Header resolution is in pixels per metre. A _DPI in dots per centimetre
						' is multiplied by 100 (28.35 gives 2835); otherwise WPF's DPI is divided
						' by 0.0254, so 96 dpi gives 3779.53, rounded to 3780.
						If _DPI IsNot Nothing Then
							_DPI.ConvertTo(DPIUnit.DPCM)
							xresolution = CInt(_DPI.XResolution.ToDouble * 100)
							yresolution = CInt(_DPI.YResolution.ToDouble * 100)
						Else
							xresolution = CInt(value.DpiX / 0.0254)
							yresolution = CInt(value.DpiY / 0.0254)
						End If

						With Me
							' 24 bits per pixel and a negative height, which marks the rows as
							' stored top-down; ImageSize is the byte length of the embedded JPEG.
							._InfoHeader = New BitmapInfoHeaderV4 With {
								.BitmapPlanes = 1,
								.BitsPerPixel = 24US,
								.ImageWidth = newJPEG.Width,
								.ImageHeight = -newJPEG.Height,
								.Compression = BitmapCompressionMode.JPEG,
								.ImageSize = _ImageData.Count,
								.XPixelPerMeter = xresolution,
								.YPixelPerMeter = yresolution
							}
							._FileHeader = New FileHeader
							' No palette is written, so the data starts right after the 14-byte
							' file header and the info header, and the file size adds the data
							' length to that offset.
							._FileHeader.FileSize = CInt(_InfoHeader.DefaultSize + 14UL + _ImageData.Count)
							._FileHeader.Offset = CInt(_InfoHeader.DefaultSize + 14UL)
						End With
					Case BitmapCompressionMode.PNG
						' The source is saved as an interlaced PNG into memory, then wrapped as
						' Binary so the PNG class can strip its Exif, IPTC and XMP blocks before
						' the data is stored.
						Dim encoder As New Windows.Media.Imaging.PngBitmapEncoder With {
							.Interlace = Windows.Media.Imaging.PngInterlaceOption.On
						}
						encoder.Frames.Add(Windows.Media.Imaging.BitmapFrame.Create(value))

						Dim stream1 As New IO.MemoryStream
						Dim pngdata As Binary

						Try
							encoder.Save(stream1)
							' Rewound so Binary reads the PNG from its first byte.
							stream1.Position = 0

							pngdata = New Binary(stream1, Nothing, "", BinaryCharSet.Default, -1)
						Finally
							If stream1 IsNot Nothing Then stream1.Dispose()
						End Try

						Dim newPNG As New PNG(pngdata)

						newPNG.ExifDelete()
						newPNG.IPTCDelete()
						newPNG.XMPDelete()

						_ImageData = newPNG.Data

						Dim xresolution As Integer
						Dim yresolution As Integer

						If _DPI IsNot Nothing Then
							_DPI.ConvertTo(DPIUnit.DPCM)
							xresolution = CInt(_DPI.XResolution.ToDouble * 100)
							yresolution = CInt(_DPI.YResolution.ToDouble * 100)
						Else
							xresolution = CInt(value.DpiX / 0.0254)
							yresolution = CInt(value.DpiY / 0.0254)
						End If

						With Me
							' Same layout as the JPEG case, except that bits per pixel are taken
							' from the PNG.
							._InfoHeader = New BitmapInfoHeaderV4 With {
								.BitmapPlanes = 1,
								.BitsPerPixel = CUShort(newPNG.BitsPerPixel),
								.ImageWidth = newPNG.Width,
								.ImageHeight = -newPNG.Height,
								.Compression = BitmapCompressionMode.PNG,
								.ImageSize = _ImageData.Count,
								.XPixelPerMeter = xresolution,
								.YPixelPerMeter = yresolution
							}
							._FileHeader = New FileHeader
							._FileHeader.FileSize = CInt(_InfoHeader.DefaultSize + 14UL + _ImageData.Count)
							._FileHeader.Offset = CInt(_InfoHeader.DefaultSize + 14UL)
						End With
				End Select
			End Set
		End Property

		''' <summary>
		''' Returns Nothing when no header or no image data has been loaded or encoded.
		''' </summary>
		Public ReadOnly Property BitmapSource As Windows.Media.Imaging.BitmapSource
			Get
				If _InfoHeader Is Nothing OrElse _ImageData Is Nothing Then
					Return Nothing
				End If

				Dim profileapplied As Boolean

				' Decoding follows the stored compression; an ICC profile is applied through CMS
				' only when _ICCData is present and UseICCProfile is True.
				Select Case _InfoHeader.CompressionType
					Case BitmapCompressionMode.RGB, BitmapCompressionMode.BitFields, BitmapCompressionMode.AlphaBitFields
						Dim newBitmapSource As Windows.Media.Imaging.BitmapSource = DecodeUncompressedSource()

						If _ICCData IsNot Nothing AndAlso _UseICCProfile = True Then
							Select Case newBitmapSource.Format
								Case Windows.Media.PixelFormats.Bgr24, Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32, Windows.Media.PixelFormats.Bgr32
									profileapplied = False
									Return CMS.ApplyICCProfile(newBitmapSource, _ICCData, CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_HIGHRESPRECALC Or CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_SOFTPROOFING, False, profileapplied)
								Case Else
									profileapplied = False
									Return CMS.ApplyICCProfile(newBitmapSource, _ICCData, CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_HIGHRESPRECALC Or CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_SOFTPROOFING, False, profileapplied)
							End Select
						Else
							Return newBitmapSource
						End If
					Case BitmapCompressionMode.RLE8, BitmapCompressionMode.RLE4
						Dim newBitmapSource As Windows.Media.Imaging.BitmapSource = DecodeCompressedSource()

						If _ICCData IsNot Nothing AndAlso _UseICCProfile = True Then
							profileapplied = False
							Return CMS.ApplyICCProfile(newBitmapSource, _ICCData, CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_HIGHRESPRECALC Or CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_SOFTPROOFING, False, profileapplied)
						Else
							Return newBitmapSource
						End If
					Case BitmapCompressionMode.JPEG, BitmapCompressionMode.PNG
						' WPF decodes embedded JPEG or PNG data from the _ImageData stream; OnLoad
						' reads every pixel during EndInit, so the stream can be closed right
						' after. The embedded colour profile is ignored here, which leaves colour
						' handling to the CMS step.
						Dim stream As IO.Stream = _ImageData.Stream

						Dim newBitmapImage As Windows.Media.Imaging.BitmapImage

						Try
							stream.Position = 0

							newBitmapImage = New Windows.Media.Imaging.BitmapImage
							With newBitmapImage
								.BeginInit()
								.StreamSource = stream
								.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
								.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreColorProfile Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
								.EndInit()
							End With

							stream.Close()
						Finally
							If stream IsNot Nothing Then stream.Dispose()
						End Try

						If _ICCData IsNot Nothing AndAlso _UseICCProfile = True Then
							profileapplied = False
							Dim newBitmapSource As Windows.Media.Imaging.BitmapSource = CMS.ApplyICCProfile(newBitmapImage, _ICCData, CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_HIGHRESPRECALC Or CMS.CMSEnum.LCMSdwFlags.cmsFLAGS_SOFTPROOFING, False, profileapplied)
							' Freezing makes the result read-only and usable from other threads.
							newBitmapSource.Freeze()
							Return newBitmapSource
						Else
							newBitmapImage.Freeze()
							Return newBitmapImage
						End If
					' CMYK data is decoded without applying an ICC profile.
					Case BitmapCompressionMode.CMYK
						Dim newBitmapSource As Windows.Media.Imaging.BitmapSource = DecodeUncompressedSource()

						Return newBitmapSource
					Case BitmapCompressionMode.CMYKRLE8, BitmapCompressionMode.CMYKRLE4
						' WPF decodes CMYK RLE and any other compression from the whole file
						' stream. With UseICCProfile True, IgnoreColorProfile is left out so WPF
						' may use the file's own profile.
						Dim stream As IO.Stream = Data.Stream

						Dim newBitmapImage As Windows.Media.Imaging.BitmapImage

						Try
							stream.Position = 0

							newBitmapImage = New Windows.Media.Imaging.BitmapImage
							With newBitmapImage
								.BeginInit()
								.StreamSource = stream
								.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
								If UseICCProfile = True Then
									.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
								Else
									.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreColorProfile Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
								End If
								.EndInit()
							End With

							stream.Close()
						Finally
							If stream IsNot Nothing Then stream.Dispose()
						End Try

						Return newBitmapImage
					Case Else
						Dim stream As IO.Stream = Data.Stream

						Dim newBitmapImage As Windows.Media.Imaging.BitmapImage

						Try
							stream.Position = 0

							newBitmapImage = New Windows.Media.Imaging.BitmapImage
							With newBitmapImage
								.BeginInit()
								.StreamSource = stream
								.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
								If UseICCProfile = True Then
									.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
								Else
									.CreateOptions = Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreColorProfile Or Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
								End If
								.EndInit()
							End With

							stream.Close()
						Finally
							If stream IsNot Nothing Then stream.Dispose()
						End Try

						Return newBitmapImage
				End Select
			End Get
		End Property

#End Region

#End Region

	End Class
End Namespace
