Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Types

Namespace RenraRia.Picture
    <System.Diagnostics.DebuggerDisplay("JPEGXR({_DefaultSubSampling.toString}): Version={_XRVersion}, Pages={Pages}")> _
    Partial Public Class JPEGXR
        Inherits TiffContainer
        Implements MetaPicture, UNI_Tiff

        ''' <summary>
        ''' Create a new JPEGXR Object
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Every constructor begins the same way: base setup, ICC profile use switched on, and
            ' an empty error name. Only then is picture data taken in.
            MyBase.New()
            UseICCProfile = True
            [Error].Name = ""
        End Sub
        ''' <summary>
        ''' Create a new JPEGXR Object with a JPEGXR Picture
        ''' </summary>
        ''' <param name="Image">The Picture that should be put into the Object</param>
        ''' <param name="Quality">The Quality, that should be used</param>
        ''' <param name="Sub">The SubSampling, that should be used</param>
        ''' <param name="SmallQuantization">If true, no minimum quantization value (normally error, now default 1) is used</param>
        ''' <param name="Alpha">Decide if Alpha should be used</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Image As Bitmap, Optional ByVal Quality As Single = 95, Optional ByVal [Sub] As SubSampling = SubSampling.Sampling_4_4_4, Optional ByVal SmallQuantization As Boolean = False, Optional ByVal Alpha As Boolean = False)
            MyBase.New()
            UseICCProfile = True
            [Error].Name = ""

            ' The write-only Picture property encodes the bitmap and stores it as page 0. Pages is
            ' 0 at this point, so page 0 means append. If encoding fails, the setter returns
            ' without storing anything.
            Picture(0, Quality, [Sub], SmallQuantization, Alpha) = Image
        End Sub
        ''' <summary>
        ''' Create a new JPEGXR Object with JPEGXR Picture data
        ''' </summary>
        ''' <param name="Picture">The reference to the Picture Memory area</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Picture As Binary)
            MyBase.New()
            UseICCProfile = True
            [Error].Name = ""

            ' The Boolean from Init is not kept here. On a header that is not JPEG XR, Init
            ' returns before a root IFD is built, so the object has no pages.
            Init(Picture)
        End Sub
        ''' <summary>
        ''' Create a new JPEGXR Object with JPEGXR Picture data
        ''' </summary>
        ''' <param name="PictureStream">The Stream to the Picture Memory area</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal PictureStream As IO.Stream)
            MyBase.New()
            UseICCProfile = True
            [Error].Name = ""

            ' The stream is wrapped in a Binary with no byte order given and is then parsed
            ' exactly like the Binary overload.
            Init(New Binary(PictureStream, Nothing, "", BinaryCharSet.Default, -1))
        End Sub

        ''' <summary>
        ''' Get or Set the Resolution of the Picture
        ''' </summary>
        Public Property DPI As DPI Implements MetaPicture.DPI
            Get
                ' The unit is always reported as DPI, because the resolution tags hold plain
                ' values per inch.
                Dim Resolution As New DPI
                Resolution.Unit = DPIUnit.DPI

                ' Each axis is read on its own, so a missing width resolution does not stop the
                ' height resolution from being read.
                Try
                    ' A missing root IFD or a missing tag makes this expression throw. The empty
                    ' Catch absorbs that, and the axis is left unset in the returned object.
                    Resolution.XResolution = New Bruch_UINT(CDbl(_Root.Tag(JPEGXRTAG.WidthResolution).Value))
                Catch
                End Try
                Try
                    Resolution.YResolution = New Bruch_UINT(CDbl(_Root.Tag(JPEGXRTAG.HeightResolution).Value))
                Catch
                End Try

                Return Resolution
            End Get
            Set(value As DPI)
                ' Nothing is ignored, and the stored resolution stays as it is.
                If value Is Nothing Then Return

                ' The tags hold dots per inch, so other units are converted first. ConvertTo is
                ' called on the passed object itself, and its result is not used.
                If value.Unit <> DPIUnit.DPI Then
                    value.ConvertTo(DPIUnit.DPI)
                End If

                Dim Tag As JPEGXRIFDTag

                ' An axis is written only when given. A tag that does not exist yet is created as
                ' FLOAT on the root IFD and then filled. For example, a resolution of 300/1 is
                ' stored as 300.0.
                If value.XResolution IsNot Nothing Then
                    Tag = _Root.Tag(JPEGXRTAG.WidthResolution)
                    If Tag Is Nothing Then
                        Tag = New JPEGXRIFDTag
                        Tag.XRTag = JPEGXRTAG.WidthResolution
                        Tag.ValueType = TIFF_IFDType.FLOAT
                        _Root.TagAdd(Tag)
                    End If
                    ' The value is stored as Single, so a fraction such as 7200/254 is kept only
                    ' to float precision.
                    Tag.Value = CSng(value.XResolution.ToDouble)
                End If

                ' The height is handled exactly like the width above, under its own tag.
                If value.YResolution IsNot Nothing Then
                    Tag = _Root.Tag(JPEGXRTAG.HeightResolution)
                    If Tag Is Nothing Then
                        Tag = New JPEGXRIFDTag
                        Tag.XRTag = JPEGXRTAG.HeightResolution
                        Tag.ValueType = TIFF_IFDType.FLOAT
                        _Root.TagAdd(Tag)
                    End If
                    Tag.Value = CSng(value.YResolution.ToDouble)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Return the Number of Pages in this JPEGXR File
        ''' </summary>
        Public ReadOnly Property Pages As Integer
            Get
                ' Counts the root and every Child link after it. The loop stops after 255 steps,
                ' so at most 256 IFDs are counted, even when the chain is longer or loops back on
                ' itself. Example: a root with two children gives 1 + 2 = 3.
                Dim Count As Integer = 0

                If _Root Is Nothing Then Return 0

                ' Page 0 is the root itself, and it is counted before the loop.
                Dim Child As IFD = _Root
                Count += 1
                Dim I As Integer = 0
                Do
                    If Child.Child Is Nothing Then Return Count

                    Count += 1
                    Child = Child.Child
                    I += 1
                Loop Until I = 255

                Return Count
            End Get
        End Property

#If False Then ' repeat: JPEGXR.vb holds IDNumber (MetaPicture has no IDNumber)
        Public Property IDNumber As UShort Implements MetaPicture.IDNumber
            Get
                Return &HBC
            End Get
            Set(Value As UShort)
                ' Cannot be changed.
            End Set
        End Property
#End If

        ''' <summary>
        ''' Get or Set the Version of this JPEGXR File
        ''' </summary>
        ''' <value>The new Version Number to Set</value>
        ''' <returns>The Version Number</returns>
        ''' <remarks>Should be always 1 for Version 1.0</remarks>
        Public Property Version As Byte
            Get
                ' _XRVersion is written into byte 3 of the header by Data and GetPictureFrame.
                ' Init and SetPictureFrame overwrite it with the byte found in the data they read.
                Return _XRVersion
            End Get
            Set(value As Byte)
                _XRVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Get the Byte Order (always Intel)
        ''' </summary>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Overrides Property ByteOrder As String
            Get
                Return "II"
            End Get
            Set(value As String)
            End Set
        End Property
#End If

        ''' <summary>
        ''' Get or Set the Orientation of the Picture
        ''' </summary>
        Public Property Orientation As TiffOrientation Implements UNI_Tiff.Orientation
            Get
                ' Without a loaded picture the orientation is None. A loaded picture with no
                ' Transformation tag counts as Normal.
                If Not _Init Then Return TiffOrientation.None

                Dim Tag As JPEGXRIFDTag = _Root.Tag(JPEGXRTAG.Transformation)
                If Tag Is Nothing Then Return TiffOrientation.Normal

                Try
                    ' If the tag value cannot be unboxed to the enum, DirectCast throws. The Catch
                    ' then falls through to Normal, just as any value not listed does.
                    Select Case DirectCast(Tag.Value, JPEGXR_Transformation)
                        Case JPEGXR_Transformation.Rotate0
                            Return TiffOrientation.Normal
                        Case JPEGXR_Transformation.Rotate90
                            Return TiffOrientation.Rotate90
                        Case JPEGXR_Transformation.Rotate270
                            Return TiffOrientation.Rotate270
                        Case JPEGXR_Transformation.Rotate180
                            Return TiffOrientation.Rotate180
                        Case JPEGXR_Transformation.MirrorHorizontal
                            Return TiffOrientation.MirrorHorizontal
                        ' The JPEG XR transformations and the TIFF orientations are paired by
                        ' name, one to one. The setter below uses the same pairs in the other
                        ' direction, so a value read and written back is unchanged.
                        Case JPEGXR_Transformation.MirrorHorizontalRotate270
                            Return TiffOrientation.MirrorHorizontalRotate270
                        Case JPEGXR_Transformation.MirrorHorizontalRotate90
                            Return TiffOrientation.MirrorHorizontalRotate90
                        Case JPEGXR_Transformation.MirrorVertical
                            Return TiffOrientation.MirrorVertical
                    End Select
                Catch
                End Try

                Return TiffOrientation.Normal
            End Get
            Set(value As TiffOrientation)
                Dim Transformation As JPEGXR_Transformation

                ' Nothing is written before a picture is loaded, because _Root may not exist yet.
                If Not _Init Then Return

                ' A value that is not listed, such as None, leaves Transformation at the enum's
                ' zero value, and that value is then written.
                Select Case value
                    Case TiffOrientation.Normal
                        Transformation = JPEGXR_Transformation.Rotate0
                    Case TiffOrientation.Rotate90
                        Transformation = JPEGXR_Transformation.Rotate90
                    Case TiffOrientation.Rotate270
                        Transformation = JPEGXR_Transformation.Rotate270
                    Case TiffOrientation.Rotate180
                        Transformation = JPEGXR_Transformation.Rotate180
                    Case TiffOrientation.MirrorHorizontal
                        Transformation = JPEGXR_Transformation.MirrorHorizontal
                    Case TiffOrientation.MirrorHorizontalRotate270
                        Transformation = JPEGXR_Transformation.MirrorHorizontalRotate270
                    Case TiffOrientation.MirrorHorizontalRotate90
                        Transformation = JPEGXR_Transformation.MirrorHorizontalRotate90
                    Case TiffOrientation.MirrorVertical
                        Transformation = JPEGXR_Transformation.MirrorVertical
                End Select

                ' The transformation is written as a LONG on the root IFD only, so it is read back
                ' from page 0 by the getter above.
                _Root.TagAdd(New JPEGXRIFDTag(JPEGXRTAG.Transformation, CUInt(Transformation), Me, _Root, TIFF_IFDType.LONG))
            End Set
        End Property

        ''' <summary>
        ''' Return the Picture
        ''' </summary>
        ''' <param name="Page">The Page of the Picture (Default = 0)</param>
        ''' <value>The Picture to Set on the given Page</value>
        ''' <returns>The Picture</returns>
        ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.vb holds Picture (MetaPicture has no Picture)
        Public Property Picture(Optional ByVal Page As Int32 = 0) As Bitmap Implements MetaPicture.Picture
            Get
                Dim Rechnen As Boolean = True

                ' A negative page number or one larger than Pages returns Nothing before any
                ' decoding is done.
                If Pages = 0 Then Return Nothing
                If Page > Pages Then Return Nothing
                If Page < 0 Then Return Nothing

                Dim BitmapFrame As BitmapFrame = Nothing

                Using Stream As New IO.MemoryStream(GetPictureFrame(Page).toArray)
                    Try
                        Stream.Position = 0
                        Dim BitmapDecoder As WmpBitmapDecoder
                        ' The decoder is left to read the embedded colour profile only when ICC
                        ' use is on and handling is Manuell. In every other case it is told to
                        ' ignore the profile.
                        If Not _UseICCProfile OrElse ICCProfileHandling <> ICCHandling.Manuell Then
                            BitmapDecoder = New WmpBitmapDecoder(Stream, BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.Default)

                            Select Case BitmapDecoder.Frames.Count
                                Case &H0
                                    Return Nothing
                                Case Else
                                    BitmapFrame = BitmapDecoder.Frames(&H0)
                            End Select
                        Else
                            BitmapDecoder = New WmpBitmapDecoder(Stream, BitmapCreateOptions.None, BitmapCacheOption.Default)

                            Select Case BitmapDecoder.Frames.Count
                                Case &H0
                                    Return Nothing
                                Case Else
                                    BitmapFrame = BitmapDecoder.Frames(&H0)
                            End Select
                        End If

                        If BitmapFrame Is Nothing Then Return Nothing

                        Dim Bild As Bitmap = Nothing
                        ' Without alpha, the target bitmap's pixel format follows the decoded
                        ' frame, so CopyPixels can copy the rows without conversion. With alpha it
                        ' is always 32-bit ARGB.
                        Dim HasAlpha As Boolean = Me.Page(Page).HasAlpha
                        If Not HasAlpha Then
                            Select Case BitmapFrame.Format
                                Case System.Windows.Media.PixelFormats.Bgr32
                                    Bild = New Bitmap(BitmapFrame.PixelWidth, BitmapFrame.PixelHeight, PixelFormat.Format32bppRgb)
                                Case System.Windows.Media.PixelFormats.Bgr24
                                    Bild = New Bitmap(BitmapFrame.PixelWidth, BitmapFrame.PixelHeight, PixelFormat.Format24bppRgb)
                                Case System.Windows.Media.PixelFormats.Rgb24
                                    Bild = New Bitmap(BitmapFrame.PixelWidth, BitmapFrame.PixelHeight, PixelFormat.Format24bppRgb)
                                Case System.Windows.Media.PixelFormats.Bgra32
                                    Bild = New Bitmap(BitmapFrame.PixelWidth, BitmapFrame.PixelHeight, PixelFormat.Format32bppArgb)
                                Case Else
                                    Debugger.Break()
                            End Select
                        ElseIf HasAlpha = Rechnen Then
                            Bild = New Bitmap(BitmapFrame.PixelWidth, BitmapFrame.PixelHeight, PixelFormat.Format32bppArgb)
                        Else
                            Debugger.Break()
                        End If

                        ' The bitmap is locked write-only for the raw copy and unlocked in
                        ' Finally, even when CopyPixels throws.
                        Dim BitmapData As BitmapData = Bild.LockBits(New Rectangle(Point.Empty, Bild.Size), ImageLockMode.WriteOnly, Bild.PixelFormat)
                        Try
                            BitmapFrame.CopyPixels(New System.Windows.Int32Rect(0, 0, Bild.Width, Bild.Height), BitmapData.Scan0, BitmapData.Height * BitmapData.Stride, BitmapData.Stride)
                        Finally
                            If BitmapData IsNot Nothing Then
                                Bild.UnlockBits(BitmapData)
                            End If
                        End Try

                        ' With handling System, colours are corrected after decoding, using that
                        ' page's own ICC data through the CMS wrapper.
                        If _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.System AndAlso ICCExists(Page) Then
                            CMS.ApplyICCProfile(Bild, ICCData(Page), CMS.LCMSdwFlags.SOFTPROOFING Or CMS.LCMSdwFlags.HIGHRESPRECALC)
                        End If

                        Return Bild
                    Finally
                        Stream.Close()
                    End Try
                End Using
            End Get
            Set(value As Bitmap)
                ' The plain setter encodes with the default quality, 4:4:4 subsampling and alpha
                ' kept.
                Picture(Page, _DefaultQuality, SubSampling.Sampling_4_4_4, False, True) = value
            End Set
        End Property
#End If
        ''' <summary>
        ''' Set the Picture to Object
        ''' </summary>
        ''' <param name="Page">The Page of the Picture</param>
        ''' <param name="Quality">The Quality, that should be used</param>
        ''' <param name="Sub">The SubSampling, that should be used</param>
        ''' <param name="SmallQuantization">If true, no minimum quantization value (normally error, now default 1) is used</param>
        ''' <param name="Alpha">Decide if Alpha should be used</param>
        ''' <remarks></remarks>
        Public WriteOnly Property Picture(ByVal Page As Integer, ByVal Quality As Single, Optional ByVal [Sub] As SubSampling = SubSampling.Sampling_4_4_4, Optional ByVal SmallQuantization As Boolean = False, Optional ByVal [Alpha] As Boolean = True) As Bitmap
            Set(ByVal Picture As Bitmap)
                ' Nothing is ignored: no frame is replaced and the dirty flag is not set.
                If Picture Is Nothing Then Return

                Dim Data As Binary
                ' Res selects the alpha path. It stays True only for pixel formats other than 24-
                ' and 32-bit RGB, and only when Alpha is True. For example, a 32bpp ARGB bitmap
                ' with Alpha False goes the opaque path.
                Dim Res As Boolean = True

                Select Case Picture.PixelFormat
                    Case PixelFormat.Format24bppRgb, PixelFormat.Format32bppRgb
                        Res = False
                    Case Else
                        If Alpha = False Then Res = False
                End Select

                ' On the opaque path the bitmap passes through a GDI HBITMAP into a WPF
                ' BitmapSource and is then encoded as JPEG XR.
                If Res = False Then
                    Dim uMemHandle As IntPtr
                    Dim uBitmap As BitmapSource

                    Try
                        ' GetHbitmap creates a GDI object that must be released. DeleteObject does
                        ' that in the Finally below, whether or not the conversion worked.
                        uMemHandle = Picture.GetHbitmap()

                        Try
                            uBitmap = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(uMemHandle, IntPtr.Zero, New System.Windows.Int32Rect(0, 0, Picture.Width, Picture.Height), BitmapSizeOptions.FromEmptyOptions())
                            If Res = False Then
                                ' Res is always False on this path, so every frame is converted to
                                ' 24-bit BGR before encoding, and any alpha is dropped.
                                uBitmap = New FormatConvertedBitmap(uBitmap, System.Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                            End If
                        Catch W As System.ComponentModel.Win32Exception
                            ' A Win32 failure leaves uBitmap as Nothing. BitmapFrame.Create then
                            ' throws, and the outer Catch returns without storing a frame.
                            uBitmap = Nothing
                        Finally
                            DeleteObject(uMemHandle)
                        End Try

                        Dim EncoderJPEGXR As New WmpBitmapEncoder
                        EncoderJPEGXR.Frames.Add(BitmapFrame.Create(uBitmap))

                        ' Codec options must be switched on for the encoder to use the subsampling
                        ' and quality values set below.
                        EncoderJPEGXR.UseCodecOptions = True
                        ' Subsampling maps to the encoder's levels as follows: 4:2:0 and 4:4:0
                        ' both give 1, 4:2:2 gives 2, and 4:4:4 gives 3. Any other value keeps the
                        ' encoder's default.
                        Select Case [Sub]
                            Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                                EncoderJPEGXR.SubsamplingLevel = 1
                            Case SubSampling.Sampling_4_2_2
                                EncoderJPEGXR.SubsamplingLevel = 2
                            Case SubSampling.Sampling_4_4_4
                                EncoderJPEGXR.SubsamplingLevel = 3
                        End Select
                        If SmallQuantization Then
                            ' SmallQuantization bypasses the quality formula and uses level 1, the
                            ' encoder's finest setting.
                            EncoderJPEGXR.QualityLevel = 1
                        Else
                            ' Quality on a 0 to 100 scale becomes QualityLevel, where lower is
                            ' finer: 256 - Quality * 2.55, masked to a byte. For example, 100
                            ' gives 1, 95 gives 13.75, which CInt rounds to 14, and 80 gives 52.
                            EncoderJPEGXR.QualityLevel = CByte(CInt(256 - (Quality * 2.55)) And &HFF)
                        End If

                        If Res = True Then EncoderJPEGXR.AlphaQualityLevel = EncoderJPEGXR.QualityLevel

                        ' The encoded bytes are taken out with ToArray into a new Binary before
                        ' the stream is disposed.
                        Using MemOut As New IO.MemoryStream
                            EncoderJPEGXR.Save(MemOut)
                            Data = New Binary(MemOut.ToArray, Nothing, "", BinaryCharSet.Default, -1)
                            MemOut.Close()
                        End Using
                    Catch
                        ' Any failure in conversion or encoding leaves the stored picture
                        ' unchanged and reports nothing to the caller.
                        Return
                    End Try
                Else
                    ' On the alpha path the bitmap is saved as TIFF in memory and decoded again
                    ' with PreservePixelFormat. That way the encoder receives the bitmap's own
                    ' pixel format, alpha channel included.
                    Using MemIn As New IO.MemoryStream
                        Using MemOut As New IO.MemoryStream
                            ' This Try has no Catch, so an exception from saving or encoding
                            ' reaches the caller after both streams are closed.
                            Try
                                Picture.Save(MemIn, ImageFormat.Tiff)
                                MemIn.Flush()
                                MemIn.Position = 0

                                Dim BitmapDecode As New TiffBitmapDecoder(MemIn, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)

                                Dim EncoderJPEGXR As New WmpBitmapEncoder
                                EncoderJPEGXR.Frames.Add(BitmapDecode.Frames(0))

                                EncoderJPEGXR.UseCodecOptions = True
                                Select Case [Sub]
                                    Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                                        EncoderJPEGXR.SubsamplingLevel = 1
                                    Case SubSampling.Sampling_4_2_2
                                        EncoderJPEGXR.SubsamplingLevel = 2
                                    Case SubSampling.Sampling_4_4_4
                                        EncoderJPEGXR.SubsamplingLevel = 3
                                End Select
                                If SmallQuantization Then
                                    EncoderJPEGXR.QualityLevel = 1
                                Else
                                    EncoderJPEGXR.QualityLevel = CByte(CInt(256 - (Quality * 2.55)) And &HFF)
                                End If
                                ' Res is True on this path, so the alpha plane gets the same
                                ' QualityLevel as the colour planes.
                                If Res = True Then EncoderJPEGXR.AlphaQualityLevel = EncoderJPEGXR.QualityLevel

                                EncoderJPEGXR.Save(MemOut)

                                Data = New Binary(MemOut.ToArray, Nothing, "", BinaryCharSet.Default, -1)
                            Finally
                                MemIn.Close()
                                MemOut.Close()
                            End Try
                        End Using
                    End Using
                End If

                ' SetPictureFrame checks the encoded header and then replaces or appends the
                ' page's IFD. Only a successful store on an uninitialized object marks it
                ' initialized. The dirty flag is set whether or not the store worked.
                Dim Bol As Boolean = SetPictureFrame(Page, Data)
                If Not _Init Then _Init = Bol
                Dirty = True
            End Set
        End Property

        ''' <summary>
        ''' Get the MakerNotes
        ''' </summary>
        ''' <returns>The MakerNotes, if no MakerNotes, Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property MakerNotes As MakerNotes
            Get
                ' The maker notes are found through the Exif IFD's MakerNote tag. The result is
                ' Nothing when either is missing or when the value is not a MakerNotes object.
                Dim Frames As IFD = GetIFDByDef(IFDPos.ExifIFD)
                If Frames IsNot Nothing Then
                    Dim Tag As IFDTag = Frames.Tag(ExifTag.MakerNote)
                    If Tag IsNot Nothing Then
                        Return TryCast(Tag.Value, MakerNotes)
                    End If
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' ExifObject hands this to the Exif Tiff object, so that object reports this container's
        ''' dirty flag as its own.
        ''' </summary>
        Private Function ReportDirty() As Boolean
            Return _Dirty
        End Function
        ''' <summary>
        ''' ExifObject hands this to the Exif Tiff object, so changes made through that object set
        ''' this container's dirty flag.
        ''' </summary>
        Private Sub ChangeDirty(Value As Boolean)
            Dirty = Value
        End Sub

        ''' <summary>
        ''' Get the real saving Binary data
        ''' </summary>
        ''' <returns>Binary data object </returns>
        ''' <remarks></remarks>
        Public Function Data() As Binary
            ' Serializes the whole file: an 8-byte header followed by the root IFD chain, written
            ' from offset 8. It returns Nothing before a picture is loaded.
            If Not _Init Then Return Nothing

            Dim Length As Integer
            Dim TMP As Binary
            Dim Frame As JPEGXRIFD = _Root

            ' The buffer is sized up front from the IFD's own length calculation plus the 8 header
            ' bytes. For example, a DataLength of 1000 gives a buffer of 1008 bytes.
            Length = CInt(8 + Frame.DataLength)

            TMP = New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
            TMP.Resize(Length)

            ' The header is "II" for little-endian, 0xBC as the JPEG XR identifier, the version
            ' byte, and then the offset of the first IFD (8) as a 32-bit value.
            TMP.setString(0, "II", 2)
            TMP.setByte(2, &HBC)
            TMP.setByte(3, _XRVersion)
            TMP.setUInteger(4, 8UI)

            ' TiffStruct wraps the buffer with Intel byte order so that Frame.Write can lay out
            ' the IFDs and their data from offset 8 on.
            Dim xStruct As New TiffStruct(TMP, "II", "")

            ' The offset passed to Write must match the offset stored at byte 4, or a reader would
            ' look for the first IFD in the wrong place.
            Frame.Write(xStruct, 8UI)
            xStruct = Nothing
            Frame = Nothing

            Return TMP
        End Function

        ''' <summary>
        ''' Report, if there are an Thumbnail Image
        ''' </summary>
        ''' <returns>True if there are a Thumbnail</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ThumbnailExists As Boolean
            Get
                ' A page counts as a thumbnail when its IsThumbnail reports so. The first match
                ' ends the search.
                For I As Integer = 0 To Pages - 1 Step 1
                    Dim P As JPEGXRIFD = Page(I)
                    If P.IsThumbnail() Then
                        Return True
                    Else
                        P = Nothing
                    End If
                Next I

                Return False
            End Get
        End Property
        ''' <summary>
        ''' Return the Thumbnail as Bitmap
        ''' </summary>
        ''' <returns>The Thumbnail as Bitmap or Nothing, if no Thumbnail exists</returns>
        ''' <remarks></remarks>
        Public Function Thumbnail() As Bitmap
            ' Returns the decoded picture of the first page marked as a thumbnail, or Nothing when
            ' no page is marked.
            For I As Integer = 0 To Pages - 1 Step 1
                Dim P As JPEGXRIFD = Page(I)
                If P.IsThumbnail() Then
                    Return Me.Picture(I)
                Else
                    P = Nothing
                End If
            Next I

            Return Nothing
        End Function
        ''' <summary>
        ''' Adds a Thumbnail (160x160) to the JPEGXR image
        ''' </summary>
        ''' <param name="Typ">Size of the Thumbnail</param>
        ''' <param name="UseJPEGInsteadOfTIFFData">How the Thumbnail should be created</param>
        ''' <returns>True of Succesful</returns>
        ''' <remarks></remarks>
        Public Function ThumbnailCreate(ByVal Typ As ThumbType, ByVal UseJPEGInsteadOfTIFFData As JPEG.ThumbCreate) As Boolean
            ' Only ThumbAuto refuses to act when a thumbnail already exists. Every other mode
            ' replaces the existing thumbnail or adds one.
            If UseJPEGInsteadOfTIFFData = JPEG.ThumbCreate.ThumbAuto Then
                If ThumbnailExists Then Return False
            End If

            ' A loaded picture is needed, because the thumbnail is made from page 0.
            If Not _Init Then Return False

            ' Page 0 is decoded and reduced with FastResize to the 160-pixel bound. If the result
            ' is Nothing, nothing is changed.
            Dim Bild As Bitmap = Global.RenraRia.Picture.Picture.FastResize(Picture(0), 160)
            If Bild Is Nothing Then Return False

            ' An existing thumbnail page is overwritten in place, encoded at quality 80
            ' (QualityLevel 52) with 4:2:2 subsampling and alpha kept.
            For I As Integer = 0 To Pages - 1 Step 1
                Dim P As JPEGXRIFD = Page(I)
                If P.IsThumbnail() Then
                    Picture(I, 80, SubSampling.Sampling_4_2_2, False, True) = Bild

                    ' ImageType 1 marks a thumbnail. TestThumbnailIFD checks bit 0 (value 1), and
                    ' TestImageIFD checks bit 1 (value 2).
                    P.Tag(JPEGXRTAG.ImageType).Value = 1

                    Return True
                Else
                    P = Nothing
                End If
            Next I

            ' When there is no thumbnail yet, it is appended as a new last page with index Pages.
            ' SetPictureFrame links that page as the Child of the current last page.
            Dim NewPage As Integer = Pages
            Picture(NewPage, 80, SubSampling.Sampling_4_2_2, False, True) = Bild
            ' Every page not yet recognized as a thumbnail then gets an ImageType: 1 for the new
            ' page and 2 for the others. For example, with a single picture, page 0 becomes 2 and
            ' page 1 becomes 1.
            For I As Integer = 0 To Pages - 1 Step 1
                Dim P As JPEGXRIFD = Page(I)
                Dim Res As Boolean = True
                If Res <> P.IsThumbnail() Then
                    If Res = (I = NewPage) Then
                        P.TagAdd(JPEGXRTAG.ImageType, 1, TIFF_IFDType.LONG)
                    Else
                        P.TagAdd(JPEGXRTAG.ImageType, 2, TIFF_IFDType.LONG)
                    End If
                    P = Nothing
                End If
            Next I

            Return True
        End Function

        ''' <summary>
        ''' Return if the Object was initialized
        ''' </summary>
        ''' <returns>True if the JPEGXR Data is valid </returns>
        ''' <remarks>This function is used to check if a valid image was loaded.</remarks>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Function Init() As Boolean
            Return _Init
        End Function
#End If
        ''' <summary>
        ''' Initialize this Object
        ''' </summary>
        ''' <param name="Picture">The reference to the Picture Memory area</param>
        ''' <returns>True if succesful</returns>
        ''' <remarks></remarks>
        Protected Overloads Function Init(ByVal Picture As Binary) As Boolean
            ' A JPEG XR header needs "II" at offset 0 and 0xBC at offset 2. Failing either check
            ' returns False before anything in the object changes.
            If Picture Is Nothing Then Return False

            If Not Picture.getString(0, 2) = "II" Then
                Return False
            End If

            If Not Picture.getByte(&H2) = &HBC Then
                Return False
            End If

            ' The version byte is taken before the structure is parsed, so it is updated even when
            ' parsing fails afterwards.
            _XRVersion = Picture.getByte(&H3)

            Dim X As New TiffStruct(Picture, Picture.getUShort(&H2), "")

            ' If parsing fails, its errors are copied into this object's error list and no root is
            ' built.
            If Not X.Init Then
                [Error].Add(X.Error)
                Return False
            Else
                ' The byte order and the offset of the first IFD are taken from the parsed
                ' structure.
                _ByteOrder = X.ByteOrder
                _TiffStart = X.IFDStart
            End If

            ' An IFD offset of 0 builds no root. The object is still marked initialized, and Pages
            ' then reports 0.
            If _TiffStart > 0 Then
                _Root = New JPEGXRIFD(Me, Me, X, _TiffStart, "", -1)
                ' The root IFD is page 0. Its Child links lead to the pages after it.
                _Root.PageNr = 0
            End If

            _Init = True
            Return _Init
        End Function
        ''' <summary>
        ''' Set the Picture Frame
        ''' </summary>
        ''' <param name="Page">The Page of the Picture</param>
        ''' <param name="Picture">The Picture Data</param>
        ''' <returns>True, if successful, Else False.</returns>
        ''' <remarks></remarks>
        Protected Function SetPictureFrame(ByVal Page As Integer, ByVal Picture As Binary) As Boolean
            Dim Result As Boolean

            ' Page may equal Pages, which means append after the last page. A higher index is
            ' refused. After that, the same header checks as in Init apply.
            If Page > Pages Then
                Return False
            End If

            If Picture Is Nothing Then
                Return False
            End If

            If Not Picture.getString(0, 2) = "II" Then
                Return False
            End If

            If Not Picture.getByte(&H2) = &HBC Then
                Return False
            End If

            ' The version of the new frame replaces the container's version.
            _XRVersion = Picture.getByte(&H3)

            Dim X As New TiffStruct(Picture, Picture.getUShort(&H2), "")

            If Not X.Init Then
                [Error].Add(X.Error)
                Return False
            End If

            ' Nothing is stored when the new data has no IFD, and Result then stays False.
            Dim IFDStart As UInteger = X.IFDStart

            If IFDStart > 0 Then
                ' Me.Page returns Nothing both for the append index and when there is no root yet,
                ' so both cases go to the first branch.
                Dim IFDs As JPEGXRIFD = Me.Page(Page)

                If IFDs Is Nothing Then
                    ' With no root yet, the parsed frame becomes the root. When it carries
                    ' ImageType, that tag is set to 2, which marks a full image.
                    If _Root Is Nothing Then
                        _Root = New JPEGXRIFD(Me, Me, X, _TiffStart, "", -1)
                        If _Root.TagExists(JPEGXRTAG.ImageType) Then
                            _Root.Tag(JPEGXRTAG.ImageType).Value = 2
                        End If
                    Else
                        ' Appending links the new IFD as the Child of the previous page and names
                        ' it after its page number.
                        Me.Page(Page - 1).Child = New JPEGXRIFD(Me, Me, X, IFDStart, "Picture" & Page.ToString, -1)
                        Dim P As JPEGXRIFD = Me.Page(Page)
                        If _Root.TagExists(JPEGXRTAG.ImageType) Then
                            _Root.Tag(JPEGXRTAG.ImageType).Value = 2
                        End If
                        P = Nothing
                    End If
                Else
                    ' Replacing keeps the page's existing IFD object with its other tags, such as
                    ' metadata. Only the tags that describe the coded image are swapped in from
                    ' the newly parsed IFD.
                    Dim NewIFD As New JPEGXRIFD(Me, Me, X, IFDStart, "Picture" & Page.ToString, -1)

                    ' The old IFD's tags for pixel format, alpha and image data locations,
                    ' transformation and size are collected for removal.
                    Dim OldKeys As New List(Of Integer)

                    For I As Integer = 0 To IFDs.Count - 1 Step 1
                        Dim T As JPEGXRIFDTag = CType(IFDs(I), JPEGXRIFDTag)
                        Select Case T.XRTag
                            Case JPEGXRTAG.PixelFormat
                                OldKeys.Add(I)
                            Case JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard, JPEGXRTAG.AlphaOffset
                                OldKeys.Add(I)
                            Case JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard, JPEGXRTAG.ImageOffset
                                OldKeys.Add(I)
                            Case JPEGXRTAG.Transformation, JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight
                                OldKeys.Add(I)
                        End Select
                        T = Nothing
                    Next I

                    ' Deleting from the highest index down keeps the collected indices valid. For
                    ' example, keys 2 and 5 are removed as 5, then 2, so removing 5 cannot shift
                    ' 2.
                    For I As Integer = OldKeys.Count - 1 To 0 Step -1
                        CType(IFDs, IFD).TagDelete(OldKeys(I))
                    Next I

                    For I As Integer = 0 To NewIFD.Count - 1 Step 1
                        Dim T As JPEGXRIFDTag = CType(NewIFD(I), JPEGXRIFDTag)

                        Select Case T.XRTag
                            Case JPEGXRTAG.PixelFormat
                                IFDs.TagAdd(CType(T.Clone, JPEGXRIFDTag))
                            Case JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard, JPEGXRTAG.AlphaOffset
                                IFDs.TagAdd(CType(T.Clone, JPEGXRIFDTag))
                            Case JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard, JPEGXRTAG.ImageOffset
                                IFDs.TagAdd(CType(T.Clone, JPEGXRIFDTag))
                            Case JPEGXRTAG.Transformation, JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight
                                IFDs.TagAdd(CType(T.Clone, JPEGXRIFDTag))
                            ' Resolution and ICC profile are copied only when the page lacks them,
                            ' so values already set on the page win over the new frame's.
                            Case JPEGXRTAG.HeightResolution, JPEGXRTAG.WidthResolution, JPEGXRTAG.ICCProfile
                                If Not IFDs.TagExists(T.XRTag) Then
                                    IFDs.TagAdd(CType(T.Clone, JPEGXRIFDTag))
                                End If
                        End Select
                        T = Nothing
                    Next I

                    ' The coded image data itself is taken from NewIFD by DataFrom, after the tags
                    ' have been exchanged.
                    IFDs.DataFrom(NewIFD)
                End If

                Result = True
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Return the Picture Frame
        ''' </summary>
        ''' <param name="Page">The Page of the Picture</param>
        ''' <returns>The JPEGXR Data, or empty, when error</returns>
        ''' <remarks></remarks>
        Protected Function GetPictureFrame(ByVal Page As Integer) As Binary
            ' Builds a standalone one-page JPEG XR stream for decoding: the same 8-byte header as
            ' Data, then only this page's IFD, without metadata. It returns Nothing for a page
            ' that does not exist.
            Dim IFD As JPEGXRIFD = Me.Page(Page)
            If IFD Is Nothing Then Return Nothing

            Dim Length As Integer
            ' The same Boolean goes to the length calculation and to the writer below. It decides
            ' whether the ICC profile is included, so the buffer size matches what is written.
            Length = CInt(8 + IFD.DataLengthSinglePageWithOutMetaData(_UseICCProfile AndAlso ICCProfileHandling = ICCHandling.Manuell))
            Dim TMP As Binary
            Dim XStruct As TiffStruct

            TMP = New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
            TMP.Resize(Length)

            TMP.setString(0, "II", 2)
            TMP.setByte(2, &HBC)
            TMP.setByte(3, _XRVersion)
            TMP.setUInteger(4, 8UI)

            XStruct = New TiffStruct(TMP, "II", "")

            ' The page is written at offset 8, right after the header, matching the offset stored
            ' at byte 4.
            IFD.WriteSinglePageWithOutMetaData(XStruct, 8UI, _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.Manuell)
            XStruct = Nothing
            IFD = Nothing

            Return TMP
        End Function

        ''' <summary>
        ''' Return the specified JPEGXRIFD
        ''' </summary>
        ''' <param name="Page">The Index in the JPEGXR File</param>
        ''' <returns>The IFD (null when error) usable as UniTiff</returns>
        ''' <remarks></remarks>
        Public Function Page(ByVal Index As Integer) As JPEGXRIFD
            ' Walks the Child links from the root, Index times. Index 0 returns the root, and an
            ' index past the last page returns Nothing. A negative index walks to the end of the
            ' chain and also returns Nothing.
            Dim Child As IFD = _Root
            Dim I As Integer = 0
            Do Until I = Index
                If Child.Child Is Nothing Then Return Nothing

                Child = Child.Child
                I += 1
            Loop

            Return CType(Child, JPEGXRIFD)
        End Function
        ''' <summary>
        ''' This is the UNI_Tiff view of Page, with the same numbering.
        ''' </summary>
        Private Function UNITiff_Page(ByVal Page As Integer) As UNI_IFD Implements UNI_Tiff.Page
            Return Me.Page(Page)
        End Function
        ''' <summary>
        ''' Creates a new Exif Object
        ''' </summary>
        ''' <returns>True, if Successful</returns>
        ''' <remarks></remarks>
        Public Overrides Function ExifCreate() As Boolean
            ' First, add a Root IFD
            If _Root Is Nothing Then
                ' A container without pages gets an empty root IFD, so metadata can be added
                ' before any picture.
                _Root = New JPEGXRIFD(Me, Me, "")
                _Root.PageNr = 0
            End If

            ' The Exif IFD hangs off the root's ExifMetaData tag. It is created only when missing,
            ' so repeated calls keep the existing Exif tags.
            If Not _Root.TagExists(JPEGXRTAG.ExifMetaData) Then
                _Root.TagAdd(JPEGXRTAG.ExifMetaData, New IFD(""), TIFF_IFDType.NONE)
            End If

            Dim Exif As IFD = CType(_Root.Tag(JPEGXRTAG.ExifMetaData).Value, IFD)
            If Not Exif.TagExists(ExifTag.ExifVersion) Then
                ' ExifVersion here, and InteroperabilityIndex and InteroperabilityVersion below,
                ' are added only when absent, so values already present are never overwritten.
                Exif.TagAdd(ExifTag.ExifVersion, New Byte() {&H30, &H32, &H33, &H30}, TIFF_IFDType.NONE)
            End If

            Dim Tag As IFDTag
            If Exif.TagExists(ExifTag.InteroperabilityOffset) Then
                Tag = Exif.Tag(ExifTag.InteroperabilityOffset)
            Else
                ' TagAdd returns the new tag, so in both branches Tag refers to the tag holding
                ' the interoperability IFD.
                Tag = Exif.TagAdd(ExifTag.InteroperabilityOffset, New IFD(""), TIFF_IFDType.NONE)
            End If

            Dim Interop As IFD = CType(Tag.Value, IFD)
            If Not Interop.TagExists(ExifTag.InteroperabilityIndex) Then
                Interop.TagAdd(ExifTag.InteroperabilityIndex, "", TIFF_IFDType.NONE)
            End If

            If Not Interop.TagExists(ExifTag.InteroperabilityVersion) Then
                Interop.TagAdd(ExifTag.InteroperabilityVersion, New Byte() {&H30, &H31, &H30, &H30}, TIFF_IFDType.NONE)
            End If

            Interop = Nothing
            ' The object is marked dirty even when every tag already existed.
            Dirty = True
            Exif = Nothing
            Tag = Nothing

            Return True
        End Function
        ''' <summary>
        ''' Import Exif information
        ''' </summary>
        ''' <param name="TIFF">Exif Object</param>
        ''' <returns>Report about succes</returns>
        ''' <remarks></remarks>
        Public Function ExifImport(ByVal Tiff As Tiff) As Boolean
            ' Copies the root tags of the given Tiff's first page onto this root, but only tags
            ' whose number is a JPEGXRTAG value. Any exception makes the import return False, and
            ' tags copied before it stay in place.
            If Tiff Is Nothing Then Return False

            Try
                Dim Frame As IFD = Tiff.Page(0)
                Dim Values As UShort() = [Enum].GetValues(GetType(JPEGXRTAG))

                For I As Integer = 0 To Frame.Count - 1 Step 1
                    Dim Tag As IFDTag = Frame(I)

                    If Array.Exists(Values, Function(u) u = Tag.Tag) Then
                        Select Case CType(Tag.Tag, JPEGXRTAG)
                            ' Tags in the range 0xBC00 to 0xBCFF are skipped. That range is the
                            ' JPEG XR image tags, such as pixel format, size and data offsets, so
                            ' an import cannot change this file's image layout.
                            Case &HBC00 To &HBCFF
                            Case JPEGXRTAG.GPSMetaData
                                ' The GPS and Exif sub-IFDs are passed through Clone with this
                                ' container and the root as their new parents, and are stored as
                                ' LONG tags.
                                _Root.TagAdd(JPEGXRTAG.GPSMetaData, CType(Tag.Value, IFD).Clone(Me, _Root), TIFF_IFDType.LONG)
                            Case JPEGXRTAG.ExifMetaData
                                _Root.TagAdd(JPEGXRTAG.ExifMetaData, CType(Tag.Value, IFD).Clone(Me, _Root), TIFF_IFDType.LONG)
                            Case Else
                                ' Every other matching tag is added with the source's value and
                                ' value type as they are.
                                _Root.TagAdd(CType(Tag.Tag, JPEGXRTAG), Tag.Value, Tag.ValueType)
                        End Select
                    End If

                    Tag = Nothing
                Next I

                Frame = Nothing
            Catch
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Return the IFD for the given Position
        ''' </summary>
        ''' <param name="Pos">The Position (Page number or special IFD)</param>
        ''' <returns>The IFD, or Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetIFDByDef(ByVal Pos As IFDPos) As IFD
            ' A non-negative Pos is a page number counted along the Child chain. Negative values
            ' select the Exif, interoperability, GPS or maker-note IFD, reached through tags on
            ' the root.
            If _Root Is Nothing Then Return Nothing

            Dim Index As UInteger
            Dim Anker As IFD
            Dim IFDTag1 As IFDTag
            Dim IFDTag2 As IFDTag
            Dim Exif As IFD
            Dim IFDTag3 As IFDTag
            Dim ExifData As IFD
            Dim IFDTag4 As IFDTag
            Dim Maker As MakerNotes

            If Pos > -1 Then
                Index = 0
                Anker = _Root
                While Anker IsNot Nothing
                    ' Index 0 is the root. For example, Pos 2 returns the root's grandchild, or
                    ' Nothing when the chain is shorter.
                    If Index = Pos Then Return Anker

                    Anker = Anker.Child
                    Index += 1UI
                End While

                Return Nothing
            End If

            Select Case Pos
                Case IFDPos.ExifIFD
                    ' The root is treated as a plain IFD, so the lookup uses the Exif tag
                    ' numbering. The pointer tag's value is the sub-IFD itself, and a value of
                    ' another type gives Nothing.
                    IFDTag1 = CType(_Root, IFD).Tag(ExifTag.ExifIFDPointer)
                    If IFDTag1 IsNot Nothing Then
                        Return TryCast(IFDTag1.Value, IFD)
                    End If
                ' The interoperability IFD is two steps away: from the root to the Exif IFD, then
                ' through that IFD's InteroperabilityOffset tag.
                Case IFDPos.IOPIFD
                    IFDTag2 = CType(_Root, IFD).Tag(ExifTag.ExifIFDPointer)
                    If IFDTag2 IsNot Nothing Then
                        Exif = TryCast(IFDTag2.Value, IFD)
                        If Exif IsNot Nothing Then
                            IFDTag2 = Exif.Tag(ExifTag.InteroperabilityOffset)
                            If IFDTag2 IsNot Nothing Then
                                Return TryCast(IFDTag2.Value, IFD)
                            End If
                        End If
                    End If
                ' The GPS IFD is read directly from the root's GPS pointer tag, in the same way as
                ' the Exif IFD.
                Case IFDPos.GPSIFD
                    IFDTag3 = CType(_Root, IFD).Tag(ExifTag.GPSIFDPointer)
                    If IFDTag3 IsNot Nothing Then
                        Return TryCast(IFDTag3.Value, IFD)
                    End If
                Case IFDPos.MakerNotesIFD
                    ' Maker notes are reached through the Exif IFD, and the IFD returned is the
                    ' one the MakerNotes object exposes.
                    ExifData = GetIFDByDef(IFDPos.ExifIFD)
                    If ExifData IsNot Nothing Then
                        IFDTag4 = ExifData.Tag(ExifTag.MakerNote)
                        If IFDTag4 IsNot Nothing Then
                            Maker = TryCast(IFDTag4.Value, MakerNotes)
                            Return Maker.IFD()
                        End If
                    End If
            End Select

            Return Nothing
        End Function
        ''' <summary>
        ''' This is the same lookup as GetIFDByDef, returned through the UNI_Tiff interface. The two
        ''' bodies must be changed together.
        ''' </summary>
        Private Function UNITiff_GetIFDByDef(ByVal Pos As IFDPos) As UNI_IFD Implements UNI_Tiff.GetIFDByDef
            If _Root Is Nothing Then Return Nothing

            Dim Index As UInteger
            Dim Anker As IFD
            Dim IFDTag1 As IFDTag
            Dim IFDTag2 As IFDTag
            Dim Exif As IFD
            Dim IFDTag3 As IFDTag
            Dim ExifData As IFD
            Dim IFDTag4 As IFDTag
            Dim Maker As MakerNotes

            ' Page numbers are resolved along the Child chain, exactly as in GetIFDByDef.
            If Pos > -1 Then
                Index = 0
                Anker = _Root
                While Anker IsNot Nothing
                    If Index = Pos Then Return Anker

                    Anker = Anker.Child
                    Index += 1UI
                End While

                Return Nothing
            End If

            Select Case Pos
                Case IFDPos.ExifIFD
                    IFDTag1 = CType(_Root, IFD).Tag(ExifTag.ExifIFDPointer)
                    If IFDTag1 IsNot Nothing Then
                        Return TryCast(IFDTag1.Value, IFD)
                    End If
                Case IFDPos.IOPIFD
                    IFDTag2 = CType(_Root, IFD).Tag(ExifTag.ExifIFDPointer)
                    If IFDTag2 IsNot Nothing Then
                        Exif = TryCast(IFDTag2.Value, IFD)
                        If Exif IsNot Nothing Then
                            IFDTag2 = Exif.Tag(ExifTag.InteroperabilityOffset)
                            If IFDTag2 IsNot Nothing Then
                                Return TryCast(IFDTag2.Value, IFD)
                            End If
                        End If
                    End If
                Case IFDPos.GPSIFD
                    IFDTag3 = CType(_Root, IFD).Tag(ExifTag.GPSIFDPointer)
                    If IFDTag3 IsNot Nothing Then
                        Return TryCast(IFDTag3.Value, IFD)
                    End If
                Case IFDPos.MakerNotesIFD
                    ' The maker-note case calls the public GetIFDByDef for the Exif IFD, so an
                    ' override of that method also affects this path.
                    ExifData = GetIFDByDef(IFDPos.ExifIFD)
                    If ExifData IsNot Nothing Then
                        IFDTag4 = ExifData.Tag(ExifTag.MakerNote)
                        If IFDTag4 IsNot Nothing Then
                            Maker = TryCast(IFDTag4.Value, MakerNotes)
                            Return Maker.IFD()
                        End If
                    End If
            End Select

            Return Nothing
        End Function
        ''' <summary>
        ''' Test if the given IFD is a Image IFD
        ''' </summary>
        ''' <param name="IFD">The IFD to Test</param>
        ''' <returns>True, if the IFD is Image, else False</returns>
        ''' <remarks></remarks>
        Protected Overridable Function TestImageIFD(ByRef IFD As IFD) As Boolean
            ' Only the given IFD's ImageType is read, and bit 1 (value 2) marks a full image, so
            ' ImageType 2 or 3 qualifies. An IFD that is not a JPEGXRIFD, or has no ImageType, is
            ' not an image.
            Dim JIFD As JPEGXRIFD

            Do Until IFD Is Nothing
                JIFD = TryCast(IFD, JPEGXRIFD)
                If JIFD Is Nothing Then Return False

                Dim _Tag As JPEGXRIFDTag = JIFD.Tag(JPEGXRTAG.ImageType)
                If _Tag Is Nothing Then Return False

                ' For example, ImageType 1 gives 1 And 2 = 0, so the result is False, while 3
                ' gives 2, so the result is True.
                Dim _Value As UInteger = _Tag.Value

                Return ((_Value And &H2) <> 0)
            Loop

            Return False
        End Function
        ''' <summary>
        ''' Test if the given IFD is a Thumbnail IFD
        ''' </summary>
        ''' <param name="IFD">The IFD to Test</param>
        ''' <returns>True, if the IFD is Thumbnail, else False</returns>
        ''' <remarks></remarks>
        Protected Overridable Function TestThumbnailIFD(ByRef IFD As IFD) As Boolean
            ' This is the same test as TestImageIFD, on bit 0 (value 1).
            Dim JIFD As JPEGXRIFD

            Do Until IFD Is Nothing
                JIFD = TryCast(IFD, JPEGXRIFD)
                If JIFD Is Nothing Then Return False

                Dim _Tag As JPEGXRIFDTag = JIFD.Tag(JPEGXRTAG.ImageType)
                If _Tag Is Nothing Then Return False

                Dim _Value As UInteger = _Tag.Value

                ' For example, ImageType 1 or 3 makes the IFD a thumbnail, while 2 does not.
                Return ((_Value And &H1) <> 0)
            Loop

            Return False
        End Function
        ''' <summary>
        ''' Seach for the next Image IFD
        ''' </summary>
        ''' <param name="IFD">The IFD to Start</param>
        ''' <returns>The Image IFD</returns>
        ''' <remarks></remarks>
        Protected Overridable Function GetImageIFD(Optional ByVal IFD As IFD = Nothing) As IFD
            ' Starts at the given IFD, or at the root when none is given, and follows Child links
            ' until an IFD passes TestImageIFD. It returns Nothing when the chain ends first.
            If IFD Is Nothing Then IFD = _Root
            If IFD Is Nothing Then Return Nothing

            While Not IFD Is Nothing
                If TestImageIFD(IFD) Then
                    Return IFD
                ElseIf Not IFD.Child Is Nothing Then
                    ' Each recursion moves one page along, so the call depth equals the position
                    ' of the match in the chain.
                    Return GetImageIFD(IFD.Child)
                Else
                    Return Nothing
                End If
            End While

            Return Nothing
        End Function
        ''' <summary>
        ''' Seach for the next Thumbnail IFD
        ''' </summary>
        ''' <param name="IFD">The IFD to Start</param>
        ''' <returns>The Thumbnail IFD</returns>
        ''' <remarks></remarks>
        Protected Overridable Function GetThumbnailIFD(Optional ByVal IFD As IFD = Nothing) As IFD
            ' This works like GetImageIFD but stops at the first IFD that passes TestThumbnailIFD.
            If IFD Is Nothing Then IFD = _Root
            If IFD Is Nothing Then Return Nothing

            While Not IFD Is Nothing
                If TestThumbnailIFD(IFD) Then
                    Return IFD
                ElseIf Not IFD.Child Is Nothing Then
                    Return GetThumbnailIFD(IFD.Child)
                Else
                    Return Nothing
                End If
            End While

            Return Nothing
        End Function

        ''' <summary>
        ''' Export the embedded Thumbnail information, and Resize them correct
        ''' </summary>
        ''' <returns>The JPG data</returns>
        ''' <remarks></remarks>
        Public Function THMExport() As Binary
            ' Builds a small JPEG for a THM file. The thumbnail page is rendered within 160 x 160,
            ' and this container's Exif, IPTC and XMP are carried over into it.
            If Not _Init Then Return Nothing

            Dim Picture As JPEGXRIFD = CType(GetThumbnailIFD(_Root), JPEGXRIFD)
            Dim Thumb As Bitmap

            If Picture Is Nothing Then
                ' Without a thumbnail page, page 0 (the root) is shrunk instead.
                Picture = _Root
            End If

            Thumb = Picture.Picture(New Size(160, 160), False)

            ' The JPEG is encoded at quality 75 with 4:2:2 subsampling.
            Dim JPG As New JPEG(Thumb, 75, SubSampling.Sampling_4_2_2, True)
            If JPG.ExifImport(ExifObject()) Then
                Dim Exif As Tiff

                Exif = JPG.ExifObject

                ' ExifCreate is called before the interoperability lookup below, which expects
                ' that IFD and its index tag to be present when the index is set to THM.
                Exif.ExifCreate()

                With Exif.GetIFDByDef(IFDPos.IOPIFD)
                    .Tag(ExifTag.InteroperabilityIndex).Value = "THM"
                End With
                Exif.Page(0).PageDelete()

                Exif = Nothing
            End If

            ' IPTC and XMP are taken from this container's properties and set on the JPEG whether
            ' or not the Exif import worked.
            JPG.IPTCData = IPTCData
            JPG.XMPData = XMPData

            Return JPG.Data
        End Function

        ''' <summary>
        ''' Testing if Exif Data is in this Object
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
        Public Function ExifExists() As Boolean
            ' A missing root makes TagExists throw. The Catch turns that into False.
            Try
                Return _Root.TagExists(JPEGXRTAG.ExifMetaData)
            Catch
            End Try

            Return False
        End Function
        ''' <summary>
        ''' These interface entry points forward with MyClass, so they call this class's own
        ''' ExifExists and not an override.
        ''' </summary>
        Private Function HasExif() As Boolean Implements MetaPicture.HasExif
            Return MyClass.ExifExists
        End Function
        Private Function UNITiff_ExifExists() As Boolean Implements UNI_Tiff.ExifExists
            Return MyClass.ExifExists
        End Function
        ''' <summary>
        ''' Testing if ICC Data is in this Object
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
        Public Overrides Function ICCExists() As Boolean
            ' This checks the root only. The page overload below checks any page, and returns
            ' False for a page that does not exist.
            Try
                Return _Root.TagExists(JPEGXRTAG.ICCProfile)
            Catch
            End Try

            Return False
        End Function
        ''' <summary>
        ''' Testing if ICC Data is in the given Page
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
        Public Overloads Function ICCExists(ByVal Page As Integer) As Boolean
            ' Me.Page returns Nothing for a missing page, so the call throws, and the Catch turns
            ' that into False.
            Try
                Return Me.Page(Page).TagExists(JPEGXRTAG.ICCProfile)
            Catch
            End Try

            Return False
        End Function
        ''' <summary>
        ''' Testing if IPTC Data is in this Object
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
        Public Function IPTCExists() As Boolean
            ' IPTC is stored on the root under the Exif IPTC tag number. There is no Catch here,
            ' so a missing root throws.
            Return CType(_Root, IFD).TagExists(ExifTag.IPTC)
        End Function
        Private Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Return MyClass.IPTCExists
        End Function
        Private Function UNITiff_IPTCExists() As Boolean Implements UNI_Tiff.IPTCExists
            Return MyClass.IPTCExists
        End Function
        ''' <summary>
        ''' Testing if XMP Data is in this Object
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
        Public Function XMPExists() As Boolean
            ' This follows the same pattern as ExifExists, using the XMPMetaData tag.
            Try
                Return _Root.TagExists(JPEGXRTAG.XMPMetaData)
            Catch
            End Try

            Return False
        End Function
        Private Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            Return MyClass.XMPExists
        End Function
        Private Function UNITiff_XMPExists() As Boolean Implements UNI_Tiff.XMPExists
            Return MyClass.XMPExists
        End Function
        ''' <summary>
        ''' Testing if GPS Data is in this Object
        ''' </summary>
        ''' <returns>True if Yes, False if not</returns>
        ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Function GPSExists() As Boolean
            Try
                Return _Root.TagExists(JPEGXRTAG.GPSMetaData)
            Catch
            End Try

            Return False
        End Function
#End If

        ''' <summary>
        ''' Return the Exif Object of this Picture
        ''' </summary>
        ''' <returns>The Exif Object</returns>
        ''' <remarks></remarks>
        Public Function ExifObject() As Tiff
            ' The Exif view is created once and cached, so every caller works on the same Tiff
            ' object.
            If _Exif Is Nothing Then
                _Exif = New Tiff(Me)

                ' The two delegates make the Tiff share this container's dirty flag, so edits made
                ' through it mark the JPEG XR file as changed.
                _Exif.SetChangeDirtyFunction(New Action(Of Boolean)(AddressOf ChangeDirty))
                _Exif.SetIsDirtyFunction(New Func(Of Boolean)(AddressOf ReportDirty))
            End If

            Return _Exif
        End Function
        Private Function UNITiff_ExifObject() As UNI_Tiff Implements UNI_Tiff.ExifObject
            Return ExifObject()
        End Function

        ''' <summary>
        ''' The Exif IFD comes straight from the root's ExifMetaData tag. A missing root or tag
        ''' raises a NullReferenceException, which is returned as Nothing.
        ''' </summary>
        Private Function ExifIFD() As UNI_IFD Implements UNI_Tiff.ExifIFD
            Try
                Return CType(_Root.Tag(JPEGXRTAG.ExifMetaData).Value, IFD)
            Catch N As NullReferenceException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The GPS IFD is read from the root's GPSMetaData tag and handled in the same way.
        ''' </summary>
        Private Function GPSIFD() As UNI_IFD Implements UNI_Tiff.GPSIFD
            Try
                Return CType(_Root.Tag(JPEGXRTAG.GPSMetaData).Value, IFD)
            Catch N As NullReferenceException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' IPTC is read from the root's Exif IPTC tag as a Binary. A missing root or tag gives
        ''' Nothing.
        ''' </summary>
        Private Function IPTCObject() As Binary Implements UNI_Tiff.IPTCObject
            Try
                Return CType(CType(_Root, IFD).Tag(ExifTag.IPTC).Value, Binary)
            Catch N As NullReferenceException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Get or Set the XMP Data
        ''' </summary>
        ''' <value>The XMP Data to set</value>
        ''' <returns>The XMP data in Stream format</returns>
        ''' <remarks></remarks>
        Public Property XMPData As Binary
            Get
                ' The packet is stored as a raw byte array under XMPMetaData, and the getter wraps
                ' it in a new Binary.
                If XMPExists() Then
                    Return New Binary(CType(_Root.Tag(JPEGXRTAG.XMPMetaData).Value, Byte()), Nothing, "", BinaryCharSet.Default, -1)
                End If

                Return Nothing
            End Get
            Set(value As Binary)
                ' Before a picture is loaded, the setter does nothing.
                If Not _Init Then Return

                If value Is Nothing Then
                    ' Nothing deletes the packet, and the dirty flag is set only when a tag was
                    ' actually removed.
                    If _Root.TagDelete(JPEGXRTAG.XMPMetaData) Then
                        Dirty = True
                    End If
                Else
                    ' Any other value is stored as a byte array on the root and marks the object
                    ' dirty.
                    _Root.TagAdd(JPEGXRTAG.XMPMetaData, value.toArray, TIFF_IFDType.NONE)
                    Dirty = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get or Set the ICC Profile object
        ''' </summary>
        ''' <value>The ICC Profile to set</value>
        ''' <returns>The ICC data in Stream format</returns>
        ''' <remarks></remarks>
        Public Overrides Property ICCData As Binary
            Get
                ' Returns the root's profile as a Binary. Any failure, such as no root, no tag, or
                ' a value that is not a byte array, yields Nothing.
                Try
                    Return New Binary(CType(_Root.Tag(JPEGXRTAG.ICCProfile).Value, Byte()), Nothing, "", BinaryCharSet.Default, -1)
                Catch
                End Try

                Return Nothing
            End Get
            Set(value As Binary)
                ' Before a picture is loaded nothing is written. Nothing removes the profile, and
                ' any other value is stored on the root as a BYTE tag.
                If Not _Init Then Return

                If value Is Nothing Then
                    _Root.TagDelete(JPEGXRTAG.ICCProfile)
                Else
                    _Root.TagAdd(New JPEGXRIFDTag(JPEGXRTAG.ICCProfile, value.toArray, Me, _Root, TIFF_IFDType.BYTE))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Get or Set the ICC Profile object of the given Page
        ''' </summary>
        ''' <value>The ICC Profile to set</value>
        ''' <returns>The ICC data in Stream format</returns>
        ''' <remarks></remarks>
        Public Overloads Property ICCData(ByVal Page As Integer) As Binary
            Get
                ' This works like the root property for one page. A page that does not exist
                ' yields Nothing.
                Try
                    Return New Binary(CType(Me.Page(Page).Tag(JPEGXRTAG.ICCProfile).Value, Byte()), Nothing, "", BinaryCharSet.Default, -1)
                Catch
                End Try

                Return Nothing
            End Get
            Set(value As Binary)
                If Not _Init Then Return

                ' Errors, such as a page that does not exist, are swallowed, and the call then has
                ' no effect.
                Try
                    If value Is Nothing Then
                        Me.Page(Page).TagDelete(JPEGXRTAG.ICCProfile)
                    Else
                        Me.Page(Page).TagAdd(New JPEGXRIFDTag(JPEGXRTAG.ICCProfile, value.toArray, Me, _Root, TIFF_IFDType.BYTE))
                    End If
                Catch

                End Try
            End Set
        End Property
        ''' <summary>
        ''' Get or Set the IPTC Data object
        ''' </summary>
        ''' <value>The IPTC Data to set</value>
        ''' <returns>The IPTC data in Stream format</returns>
        ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Property IPTCData() As Binary
            Get
                Do Until Not _Init
                    If Not CType(_Root, IFD).TagExists(ExifTag.IPTC) Then Exit Do

                    Return CType(CType(_Root, IFD).Tag(ExifTag.IPTC).Value, Binary)
                Loop

                Return Nothing
            End Get
            Set(ByVal NewData As Binary)
                ' An empty or missing value removes the IPTC tag and the digest resource from the
                ' Photoshop settings. The settings tag itself is removed when nothing is left in
                ' it.
                If NewData Is Nothing OrElse NewData.Count = 0 Then
                    If CType(_Root, IFD).TagExists(ExifTag.IPTC) Then
                        CType(_Root, IFD).TagDelete(ExifTag.IPTC)

                        If CType(_Root, IFD).TagExists(ExifTag.PhotoshopSettings) Then
                            Dim Tag As IFDTag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)

                            Dim App13 As New App13(New Binary(CType(Tag.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing, "", BinaryCharSet.Default, -1), 0)
                            If App13.TagExists("Photoshop 3.0;8BIM\x04\x04") Then
                                App13.TagDelete("Photoshop 3.0;8BIM\x04\x04")
                                App13.Dirty = True

                                Dim Data As Binary = App13.Data
                                If App13.Data Is Nothing OrElse App13.Data.Count = 0 Then
                                    CType(_Root, IFD).TagDelete(ExifTag.PhotoshopSettings)
                                Else
                                    Tag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)
                                    Tag.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
                                    Tag.Value = Data.toArray
                                    Tag = Nothing
                                End If
                            End If
                        End If

                        Dirty = True
                    End If

                    Return
                End If

                ' Setting IPTC also stores its MD5 digest as a Photoshop resource, so the data and
                ' its digest stay in step.
                If CType(_Root, IFD).TagExists(ExifTag.IPTC) Then
                    CType(_Root, IFD).Tag(ExifTag.IPTC).Value = NewData
                Else
                    _Root.TagAdd(ExifTag.IPTC, NewData, TIFF_IFDType.NONE)
                End If

                Dim Tag1 As IFDTag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)

                Dim MyApp13 As App13
                If Tag1 Is Nothing Then
                    MyApp13 = New App13
                    MyApp13.IsJPEG = False
                    Tag1 = New IFDTag(ExifTag.PhotoshopSettings, Nothing, Nothing, Nothing, TIFF_IFDType.NONE)
                Else
                    MyApp13 = New App13(New Binary(CType(Tag1.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing, "", BinaryCharSet.Default, -1), 0)
                End If
                ' The digest resource is updated in place when it is present, and added when it is
                ' not.
                If MyApp13.TagExists("Photoshop 3.0;8BIM\x04\x04") Then
                    MyApp13("Photoshop 3.0;8BIM\x04\x04").Data = New Binary(NewData.MD5, Nothing, "", BinaryCharSet.Default, -1)
                    MyApp13.Dirty = True
                Else
                    MyApp13.TagAdd("Photoshop 3.0;8BIM\x04\x04").Data = New Binary(NewData.MD5, Nothing, "", BinaryCharSet.Default, -1)
                End If

                If Tag1 Is Nothing Then
                    _Root.TagAdd(ExifTag.PhotoshopSettings, MyApp13.Data.toArray, TIFF_IFDType.NONE)
                Else
                    Tag1.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
                    Tag1.Value = MyApp13.Data.toArray
                    Dirty = True
                End If
            End Set
        End Property
#End If
        ''' <summary>
        ''' Returns an MD5 Checksum for the Picture Information
        ''' </summary>
        ''' <returns>The Checksum</returns>
        ''' <remarks></remarks>
        Public Property IPTCCheckSum As Byte()
            Get
                ' Reads the digest resource from the Photoshop settings tag on the root. The
                ' result is an empty array when the tag or the resource is missing.
                Dim Tag As IFDTag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)

                If Tag Is Nothing Then Return New Byte() {}

                ' The tag value is read as a byte array and parsed as an App13 block starting at
                ' offset 0.
                Dim MyApp13 As New App13(New Binary(CType(Tag.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing, "", BinaryCharSet.Default, -1), 0)
                Try
                    If MyApp13 IsNot Nothing AndAlso MyApp13.TagExists("Photoshop 3.0;8BIM\x04\x04") Then
                        Return MyApp13("Photoshop 3.0;8BIM\x04\x04").Data.toArray
                    End If
                Finally
                    MyApp13 = Nothing
                End Try

                Return New Byte() {}
            End Get
            Set(value As Byte())
                ' An empty value or Nothing removes the resource. When there is no settings tag,
                ' such a value creates nothing.
                Dim Frames As IFDTag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)
                Dim MyApp13 As App13 = Nothing

                Try
                    If Frames Is Nothing Then
                        If value Is Nothing OrElse value.Length = 0 Then
                            ' Exit Try still runs the Finally, and the setter then returns without
                            ' writing.
                            Exit Try
                        End If

                        MyApp13 = New App13
                        MyApp13.IsJPEG = False
                    Else
                        MyApp13 = New App13(New Binary(CType(Frames.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing, "", BinaryCharSet.Default, -1), 0)
                    End If

                    ' An existing resource is replaced or deleted. A new one is added only for a
                    ' non-empty value.
                    If MyApp13.TagExists("Photoshop 3.0;8BIM\x04\x04") Then
                        If value Is Nothing OrElse value.Length = 0 Then
                            MyApp13.TagDelete("Photoshop 3.0;8BIM\x04\x04")
                        Else
                            MyApp13("Photoshop 3.0;8BIM\x04\x04").Data = New Binary(value, Nothing, "", BinaryCharSet.Default, -1)
                            MyApp13.Dirty = True
                        End If
                    Else
                        If value Is Nothing OrElse value.Length = 0 Then
                            Exit Try
                        End If

                        MyApp13.TagAdd("Photoshop 3.0;8BIM\x04\x04").Data = New Binary(value, Nothing, "", BinaryCharSet.Default, -1)
                        MyApp13.Dirty = True
                    End If

                    ' The rebuilt App13 block is written back as the settings tag, including when
                    ' the resource was just deleted.
                    _Root.TagAdd(ExifTag.PhotoshopSettings, MyApp13.Data.toArray(), TIFF_IFDType.NONE)
                Finally
                    MyApp13 = Nothing
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Every constructor sets this to True. GetPictureFrame reads it, together with
        ''' ICCProfileHandling, to decide whether the ICC profile goes into the stream that is
        ''' decoded.
        ''' </summary>
        Private _UseICCProfile As Boolean
        ''' <summary>
        ''' If ICC information exists, use the ICC profile to correct the Color Profile from the image.
        ''' </summary>
        ''' <value>set if the program should use the ICCProfile</value>
        ''' <returns>Return True if the ICC Profile will be used, else False</returns>
        ''' <remarks></remarks>
        Public Overrides Property UseICCProfile As Boolean
            Get
                Return _UseICCProfile
            End Get
            Set(Value As Boolean)
                _UseICCProfile = Value
            End Set
        End Property

        ''' <summary>
        ''' Return the Width of the JPEGXR immage
        ''' </summary>
        ''' <returns>The Width</returns>
        ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Overrides Function Width() As Int32
            Try
                Return _Root.Tag(JPEGXRTAG.ImageWidth).Value
            Catch
            End Try

            Return Nothing
        End Function
#End If
        ''' <summary>
        ''' Return the Height of the JPEGXR immage
        ''' </summary>
        ''' <returns>The Height</returns>
        ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.vb holds this member with its Implements clause
        Public Overrides Function Height() As Int32
            Try
                Return _Root.Tag(JPEGXRTAG.ImageHeight).Value
            Catch
            End Try

            Return Nothing
        End Function
#End If

        ''' <summary>
        ''' This is the start of the page chain: page 0, with later pages reached through Child. It
        ''' stays Nothing until a picture or Exif data is added.
        ''' </summary>
        Private _Root As JPEGXRIFD
        ''' <summary>
        ''' This is the default quality on the 0 to 100 scale, which the Picture setter turns into a
        ''' QualityLevel. For example, 95 becomes 14.
        ''' </summary>
        Private _DefaultQuality As Single = 95.0F

    End Class
End Namespace
