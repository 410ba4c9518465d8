' Reads, writes and edits JPEG XR files, which carry a TIFF-like header with the identifier byte
' 188 followed by a chain of IFDs, one per page. Raw bytes enter through Data, which checks the
' header and builds the root IFD. Pictures enter through the BitmapSource and Picture setters,
' which encode a frame with WmpBitmapEncoder and merge the result into a page through Data(Number,
' Neu). Reading runs the other way: SinglePageData writes one page without its metadata into a
' fresh single-page file, which WmpBitmapDecoder then decodes. The shared ICCProfileHandling
' switch and the instance's UseICCProfile flag decide whether colour profiles are honoured by the
' decoder, applied afterwards through ColorProfile.CMS, or ignored. IPTC data lives as a tag on
' the root IFD, with an MD5 of the block kept in a Photoshop resource beside it.
Imports RenraRia.Picture.JPEG.SOFnum
Imports RenraRia.Picture.Exif.TagName
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.Exif
Imports RenraRia.Picture.Picture
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace RenraRia.Picture
  ''' <seealso href="JPEG.pdf">JPEG.pdf</seealso>
  ''' <seealso href="TIFF3.pdf">TIFF3.pdf</seealso>
  ''' <seealso href="Exif221.pdf">Exif221.pdf</seealso>
  ''' <seealso href="Exif232a.pdf">Exif232a.pdf</seealso>
  ''' <seealso href="Exif232.pdf">Exif232.pdf</seealso>
  <DebuggerDisplay("JPEGXR({_DefaultSubSampling.toString}): Version={_XRVersion}, Pages={Pages}")>
  Partial Public Class JPEGXR
    Inherits TiffContainer
    Implements MetaPicture
    Implements UNI_Tiff

    ''' <summary>
    ''' Shared by every instance. With the default Manuell neither the WIC nor the WPS branch of the
    ''' readers fires. The decoder is told to ignore embedded profiles, no CMS step runs, and
    ''' SinglePageData leaves the profile out of the page it rebuilds.
    ''' </summary>
    Public Shared ICCProfileHandling As ICCHandling = ICCHandling.Manuell

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private _DefaultQuality As Single = 95
#End If
    ''' <summary>
    ''' Shown in the debugger display.
    ''' </summary>
    Private _DefaultSubSampling As SubSampling = SubSampling.Sampling_4_4_4
    ''' <summary>
    ''' Written as byte 3 of every header this class builds. Each file passed to either Data
    ''' overload replaces it with its own version byte, so the last file parsed wins.
    ''' </summary>
    Private _XRVersion As Byte = 1
    ''' <summary>
    ''' Set from the parsed TiffStruct. The public ByteOrder property does not read it and always
    ''' reports "II".
    ''' </summary>
    Private _ByteOrder As String = "II"
    ''' <summary>
    ''' Offset of the first IFD: 8 until a file is parsed, then the value read from it. Data(Number,
    ''' Neu) reads it when it has to create the root page.
    ''' </summary>
    Private _TiffStart As UInteger = 8
    Private _UseEXIF3UTFTagTypes As Boolean = False
    Private _Exif As Tiff = Nothing

#Region "Property"

#If False Then ' repeat: JPEGXR.Container.vb holds this constructor
    Sub New()
      UseICCProfile = True
      [Error].Name = ""
    End Sub
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this constructor
    Sub New(Picture As Bitmap, Optional Quality As Single = 95, Optional _SubSampling As SubSampling = SubSampling.Sampling_4_4_4, Optional Dithering As Boolean = False, Optional AutoDetectGray As Boolean = False)
      UseICCProfile = True
      [Error].Name = ""
      Me.Picture(0, Quality, _SubSampling, Dithering, AutoDetectGray) = Picture
      If [Error].Count > 0 Then
        [Error].Raise(1)
      End If
    End Sub
#End If

    ''' <summary>
    ''' Encodes the frame into page 0 through the five-argument BitmapSource setter. Unlike that
    ''' setter, AutoDetectGray defaults to False here, so every pixel format takes the colour path
    ''' unless the caller asks otherwise. Errors collected while encoding are raised with code 1
    ''' after the setter returns.
    ''' </summary>
    Sub New(Picture As BitmapSource, Optional Quality As Single = 95, Optional _SubSampling As SubSampling = SubSampling.Sampling_4_4_4, Optional Dithering As Boolean = False, Optional AutoDetectGray As Boolean = False)
      UseICCProfile = True
      [Error].Name = ""
      BitmapSource(0, Quality, _SubSampling, Dithering, AutoDetectGray) = Picture
      ' A non-zero count means the encoder's catch block reported a failure, in which case the
      ' page was not stored.
      If [Error].Count > 0 Then
        [Error].Raise(1)
      End If
    End Sub

    ''' <summary>
    ''' Wraps the bytes and parses them through Data(Binary). Unlike the picture constructor, it
    ''' raises nothing when the header is rejected, so callers check Init afterwards.
    ''' </summary>
    Sub New(Data() As Byte)
      UseICCProfile = True
      [Error].Name = ""
      Me.Data(New Binary(Data))
    End Sub

#If False Then ' repeat: JPEGXR.Container.vb holds this constructor
    Sub New(Data As Binary)
      UseICCProfile = True
      [Error].Name = ""
      Me.Data(Data)
    End Sub
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this constructor
    Sub New(Data As IO.Stream)
      UseICCProfile = True
      [Error].Name = ""
      Me.Data(New Binary(Data))
    End Sub
#End If

    ''' <summary>
    ''' Pixel per Inch.
    ''' </summary>
    ''' <remarks></remarks>
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Property DPI As DPI Implements MetaPicture.DPI
      Get
        Dim ret As New DPI
        ret.Unit = DPIUnit.DPI
        'Schreibt nur wenn Wert eindeutig da ist. Schreibt und liest die selbe Einheit
        Try
          ret.XResolution = New RenraRia.Types.Bruch_UINT(CDbl(_Root.Tag(JPEGXRTAG.WidthResolution).Value))
        Catch
        End Try
        Try
          ret.YResolution = New RenraRia.Types.Bruch_UINT(CDbl(_Root.Tag(JPEGXRTAG.HeightResolution).Value))
        Catch
        End Try
        Return ret
      End Get
      Set(value As DPI)
        Dim t As JPEGXRIFDTag
        If value Is Nothing Then Exit Property
        If value.Unit <> DPIUnit.DPI Then
          value.ConvertTo(DPIUnit.DPI)
        End If
        If Not value.XResolution Is Nothing Then
          t = _Root.Tag(JPEGXRTAG.WidthResolution)
          If t Is Nothing Then
            t = New JPEGXRIFDTag With {.XRTag = JPEGXRTAG.WidthResolution, .ValueType = Exif.TIFF_IFDType.FLOAT}
            _Root.TagAdd(t)
          End If
          t.Value = CSng(value.XResolution.ToDouble)
        End If
        If Not value.YResolution Is Nothing Then
          t = _Root.Tag(JPEGXRTAG.HeightResolution)
          If t Is Nothing Then
            t = New JPEGXRIFDTag With {.XRTag = JPEGXRTAG.HeightResolution, .ValueType = Exif.TIFF_IFDType.FLOAT}
            _Root.TagAdd(t)
          End If
          t.Value = CSng(value.YResolution.ToDouble)
        End If
      End Set
    End Property
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public ReadOnly Property Pages As Integer
      Get
        Dim r As Integer = 0
        Dim MSPage As JPEGXRIFD
        MSPage = _Root
        If MSPage Is Nothing Then Return 0
        Dim SubPage As IFD = _Root
        r += 1
        For i = 0 To 254
          If SubPage.Child Is Nothing Then Exit For
          r += 1
          SubPage = SubPage.Child
        Next
        Return r
      End Get
    End Property
#End If

    ''' <summary>
    ''' Always reports 188, the identifier byte that Data requires at offset 2 and that
    ''' SinglePageData writes; the setter discards its value.
    ''' </summary>
    Public Property IDNumber As UInt16
      Get
        Return 188
      End Get
      Set(value As UInt16)
      End Set
    End Property

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Property Version As Byte
      Get
        Return _XRVersion
      End Get
      Set(value As Byte)
        _XRVersion = value
      End Set
    End Property
#End If

    ''' <summary>
    ''' Fixed to "II", the little-endian TIFF marker and the only order both Data overloads accept.
    ''' Assignments are ignored.
    ''' </summary>
    Public Overrides Property ByteOrder As String Implements UNI_Tiff.ByteOrder
      Get
        Return "II"
      End Get
      Set(value As String)
      End Set
    End Property

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Property Orientation As TiffOrientation Implements UNI_Tiff.Orientation
      Get
        If _Init = False Then Return TiffOrientation.None
        Dim Transformation As JPEGXRIFDTag = _Root.Tag(JPEGXRTAG.Transformation)
        If Transformation Is Nothing Then Return TiffOrientation.Normal
        Try
          Select Case DirectCast(Transformation.Value, JPEGXR_Transformation)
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
        Dim Exif As JPEGXR_Transformation
        If _Init Then
          Select Case value
            Case TiffOrientation.MirrorVertical
              Exif = JPEGXR_Transformation.MirrorVertical
            Case TiffOrientation.Normal
              Exif = JPEGXR_Transformation.Rotate0
            Case TiffOrientation.Rotate90
              Exif = JPEGXR_Transformation.Rotate90
            Case TiffOrientation.Rotate270
              Exif = JPEGXR_Transformation.Rotate270
            Case TiffOrientation.Rotate180
              Exif = JPEGXR_Transformation.Rotate180
            Case TiffOrientation.MirrorHorizontal
              Exif = JPEGXR_Transformation.MirrorHorizontal
            Case TiffOrientation.MirrorHorizontalRotate270
              Exif = JPEGXR_Transformation.MirrorHorizontalRotate270
            Case TiffOrientation.MirrorHorizontalRotate90
              Exif = JPEGXR_Transformation.MirrorHorizontalRotate90
            Case Else
          End Select
        Else
          Exit Property
        End If

        _Root.TagAdd(New JPEGXRIFDTag(JPEGXRTAG.Transformation, CUInt(Exif), Me, _Root, CType(TIFF_IFDType.LONG, TIFF_IFDType)))
      End Set
    End Property
#End If

#Region "Thumbnail"
    ''' <summary>
    ''' Returns the page as a decoded WPF frame. It returns Nothing when there are no pages or Page
    ''' is negative or above the page count.
    ''' </summary>
    Public Property BitmapSource(Optional Page As Integer = 0) As BitmapSource
      Get
        Dim MSPages = Pages
        If MSPages = 0 Then Return Nothing
        If Page > MSPages Then Return Nothing
        If Page < 0 Then Return Nothing
        Dim wbSource As BitmapFrame = Nothing
        ' SinglePageData rebuilds the page as a standalone single-page JPEG XR file, the form
        ' WmpBitmapDecoder takes as input.
        Using s = CType(SinglePageData(Page), BigBinary)
          Using strm = s.Stream
            Try
              strm.Position = 0
              ' Only UseICCProfile combined with WIC mode lets the decoder apply the embedded
              ' profile. Every other combination decodes with IgnoreColorProfile, so in WPS mode
              ' the profile is applied once, by the CMS step below.
              Select Case _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WIC
                Case False
                  ' OnLoad makes the decoder read all pixels at once, so the frame stays usable
                  ' after the Finally closes the stream and the page buffer is disposed.
                  Dim wmp = New WmpBitmapDecoder(strm, BitmapCreateOptions.PreservePixelFormat Or BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.OnLoad)
                  ' A stream without frames yields Nothing rather than an index error.
                  If wmp.Frames.Count = 0 Then Return Nothing
                  wbSource = wmp.Frames(0)
                Case True
                  Dim wmp = New WmpBitmapDecoder(strm, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
                  If wmp.Frames.Count = 0 Then Return Nothing
                  wbSource = wmp.Frames(0)
              End Select
            Finally
              strm.Close()
            End Try
            ' In WPS mode the decoded frame is converted with the page's own ICC profile. If
            ' ApplyICCProfile returns Nothing, the unconverted frame is returned instead.
            If _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WPS AndAlso ICCExists(Page) Then
              Dim buffer = ColorProfile.CMS.ApplyICCProfile(wbSource, ICCData(Page))
              If Not buffer Is Nothing Then Return buffer
            End If
            Return wbSource
          End Using
        End Using
      End Get
      Set(value As BitmapSource)
        ' Delegates with the instance's default quality and the full setter's other defaults:
        ' 4:4:4 subsampling, no dithering and AutoDetectGray True.
        Me.BitmapSource(Page, _DefaultQuality) = value
      End Set
    End Property
    ''' <summary>
    ''' Encodes Src with WmpBitmapEncoder and hands the file to Data(Page, dat). That call replaces
    ''' an existing page's image tags, or appends when Page equals the page count. A Src of Nothing
    ''' changes nothing.
    ''' </summary>
    Public WriteOnly Property BitmapSource(ByVal Page As Integer, ByVal Quality As Single, Optional Sampling As SubSampling = SubSampling.Sampling_4_4_4, Optional Dithering As Boolean = False, Optional AutoDetectGray As Boolean = True) As BitmapSource
      Set(Src As BitmapSource)
        If Src Is Nothing Then Exit Property
        Dim tmp As Boolean
        Dim IsGray As Boolean = True
        Dim dat As Binary
        Dim enc As WmpBitmapEncoder
        Dim ms As System.IO.MemoryStream

        ' Formats in this list always take the colour path. Any other format, for example Bgra32
        ' or Gray8, takes the second path when AutoDetectGray is True and the colour path when it
        ' is False.
        Select Case Src.Format
          Case PixelFormats.Bgr24, PixelFormats.Bgr32, PixelFormats.Bgr555, PixelFormats.Bgr565, _
          PixelFormats.BlackWhite, PixelFormats.Cmyk32, PixelFormats.Indexed1, PixelFormats.Indexed4, _
          PixelFormats.Indexed8, PixelFormats.Rgb48
            IsGray = False
          Case Else
            'Alpha vorhanden. Man kann Jpeg-XR nur Graustufen+Alpha kombinieren, nicht Farbrgb+Alpha
            If AutoDetectGray = False Then IsGray = False
        End Select

        ' Colour path: encodes into an in-memory byte array. Any exception is reported as error
        ' 1000 together with the page and encoder settings, and the property exits with the page
        ' unchanged.
        If Not IsGray Then
          Try
            enc = New WmpBitmapEncoder
            enc.Frames.Add(BitmapFrame.Create(Src))
            ' Codec options must be on for the SubsamplingLevel, QualityLevel and alpha settings
            ' below to be used by the encoder.
            enc.UseCodecOptions = True 'Nur falls ImageQuality 1.0.60.8 oder höher installiert
            ' Maps the ratio to the encoder's SubsamplingLevel: 4:4:4 to 3, 4:2:2 to 2, and both
            ' 4:2:0 and 4:4:0 to 1. Any other value leaves the encoder's own setting.
            Select Case Sampling
              Case SubSampling.Sampling_4_2_2
                enc.SubsamplingLevel = 2
              Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                enc.SubsamplingLevel = 1
              Case SubSampling.Sampling_4_4_4
                enc.SubsamplingLevel = 3
              Case Else
            End Select
            ' Dithering forces QualityLevel 1, the same level the formula gives for Quality 100.
            If Dithering Then
              enc.QualityLevel = 1
            Else
              ' Inverts the 0–100 scale. Quality 95 gives 256 − 242.25 = 13.75, rounded to 14;
              ' Quality 80 gives 52; Quality 100 gives 1.
              enc.QualityLevel = CByte(CInt(256 - Quality * 2.55) And 255)
            End If
            If IsGray Then enc.AlphaQualityLevel = enc.QualityLevel
            If Not IsGray Then enc.AlphaDataDiscardLevel = 4

            ' ToArray copies the encoded bytes out of the stream, so the stream can be closed
            ' right after.
            ms = New IO.MemoryStream
            Using ms
              enc.Save(ms)
              dat = New Binary(ms.ToArray)
              ms.Close()
            End Using

          Catch ex As Exception
            [Error].Raise(1000, ex.Message, , "page:" & Page.ToString & vbCr & "Quality:" & Quality.ToString & vbCr & "Subsampling:" & Sampling.ToString & vbCr & "Dithering:" & Dithering.ToString & vbCr & "AutoDetectGray:" & AutoDetectGray.ToString)
            Exit Property
          End Try
        Else
          ' Second path, reached only by formats outside the list above when AutoDetectGray is
          ' True. It encodes into msOut and wraps that stream in a BigBinary with the
          ' MemoryMappedFile source type. There is no Catch, so encoder exceptions reach the
          ' caller, while the Finally still closes both streams.
          Using msOut As New System.IO.MemoryStream, ms2 As New System.IO.MemoryStream
            Try
              enc = New WmpBitmapEncoder
              enc.Frames.Add(BitmapFrame.Create(Src))
              enc.UseCodecOptions = True 'Nur falls ImageQuality 1.0.60.8 oder höher installiert
              Select Case Sampling
                Case SubSampling.Sampling_4_2_2
                  enc.SubsamplingLevel = 2
                Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                  enc.SubsamplingLevel = 1
                Case SubSampling.Sampling_4_4_4
                  enc.SubsamplingLevel = 3
                Case Else
              End Select
              If Dithering Then
                enc.QualityLevel = 1
              Else
                enc.QualityLevel = CByte(CInt(256 - Quality * 2.55) And 255)
              End If
              If IsGray Then enc.AlphaQualityLevel = enc.QualityLevel
              If Not IsGray Then enc.AlphaDataDiscardLevel = 4
              enc.Save(msOut)
              ' Rewinds so BigBinary reads the encoded file from its first byte.
              msOut.Position = 0

              dat = New BigBinary(msOut, , , , , ByteArray.SourceType.MemoryMappedFile)
            Finally
              ms2.Close()
              msOut.Close()
            End Try
          End Using
        End If
        ' The first successful merge marks the object as initialised. Dirty is set even when the
        ' merge returned False.
        tmp = Data(Page, dat)
        If _Init = False Then _Init = tmp
        Dirty = True
      End Set
    End Property


    ''' <summary>
    ''' Uses the same page checks and page rebuild as the BitmapSource getter, but returns a GDI+
    ''' Bitmap filled by copying the decoded pixels into it.
    ''' </summary>
    Public Property Picture(Optional Page As Integer = 0) As Bitmap
      Get
        Dim MSPages = Pages
        If MSPages = 0 Then Return Nothing
        If Page > MSPages Then Return Nothing
        If Page < 0 Then Return Nothing
        Dim a As BitmapFrame = Nothing
        Using s = CType(SinglePageData(Page), BigBinary)
          Using strm = s.Stream
            Try
              strm.Position = 0
              ' The profile choice matches the BitmapSource getter: only UseICCProfile together
              ' with WIC mode lets the decoder honour the embedded profile.
              Select Case _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WIC
                Case False
                  ' Default caching is enough here because the pixels are copied out inside this
                  ' Try, before the Finally closes the stream.
                  Dim wmp = New WmpBitmapDecoder(strm, BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.Default)
                  If wmp.Frames.Count = 0 Then Return Nothing
                  a = wmp.Frames(0)
                Case True
                  Dim wmp = New WmpBitmapDecoder(strm, BitmapCreateOptions.None, BitmapCacheOption.Default)
                  If wmp.Frames.Count = 0 Then Return Nothing
                  a = wmp.Frames(0)
              End Select
              If a Is Nothing Then Return Nothing
              Dim result As Bitmap = Nothing
              ' Pages with alpha always get a 32bpp ARGB bitmap. Otherwise the GDI+ format is
              ' picked from the decoded format, for example Bgr24 gives 24bpp RGB and Bgr32 gives
              ' 32bpp RGB.
              Select Case Me.Page(Page).HasAlpha
                Case False
                  Select Case a.Format
                    Case PixelFormats.Bgr32
                      result = New Bitmap(a.PixelWidth, a.PixelHeight, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
                    Case PixelFormats.Bgr24
                      result = New Bitmap(a.PixelWidth, a.PixelHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case PixelFormats.Rgb24
                      result = New Bitmap(a.PixelWidth, a.PixelHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case PixelFormats.Bgra32
                      result = New Bitmap(a.PixelWidth, a.PixelHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case Else
                      Debugger.Break()
                  End Select
                Case True
                  result = New Bitmap(a.PixelWidth, a.PixelHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
              End Select
              ' LockBits exposes the bitmap's buffer, and CopyPixels writes Height × Stride bytes
              ' into it. For example, a 30 × 100 bitmap at 24bpp has a stride of 90 bytes padded
              ' to 92, so 9200 bytes are copied.
              Dim bmpData As System.Drawing.Imaging.BitmapData = result.LockBits(New System.Drawing.Rectangle(System.Drawing.Point.Empty, result.Size), System.Drawing.Imaging.ImageLockMode.WriteOnly, result.PixelFormat)
              Try
                a.CopyPixels(New System.Windows.Int32Rect(0, 0, result.Width, result.Height), bmpData.Scan0, bmpData.Height * bmpData.Stride, bmpData.Stride)
              Catch ex As OutOfMemoryException
                [Error].Raise(200)
                Return Nothing
              Finally
                If bmpData IsNot Nothing Then
                  result.UnlockBits(bmpData)
                End If
              End Try

              ' In WPS mode the bitmap and the page's profile go to ApplyICCProfile with the
              ' SOFTPROOFING and HIGHRESPRECALC flags. The call's return value is discarded and
              ' the same bitmap object is returned.
              If _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WPS AndAlso ICCExists(Page) Then
                ColorProfile.CMS.ApplyICCProfile(result, ICCData(Page), ColorProfile.CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or ColorProfile.CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
              End If
              Return result
            Finally
              strm.Close()
            End Try
          End Using
        End Using
      End Get
      Set(value As Bitmap)
        ' Delegates to the five-argument Picture setter with the instance's default quality.
        Me.Picture(Page, _DefaultQuality) = value
      End Set
    End Property
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public WriteOnly Property Picture(ByVal Page As Integer, ByVal Quality As Single, Optional Sampling As SubSampling = SubSampling.Sampling_4_4_4, Optional Dithering As Boolean = False, Optional AutoDetectGray As Boolean = True) As Bitmap
      Set(Src As Bitmap)
        If Src Is Nothing Then Exit Property
        Dim r As Boolean
        Dim IsGray As Boolean = True
        Dim dat As Binary
        Dim enc As WmpBitmapEncoder
        Dim src2 As BitmapSource
        Dim buf As IntPtr
        Dim ms As System.IO.MemoryStream

        Select Case Src.PixelFormat
          Case System.Drawing.Imaging.PixelFormat.Format24bppRgb, System.Drawing.Imaging.PixelFormat.Format32bppRgb
            IsGray = False
          Case Else
            'Alpha vorhanden. Man kann Jpeg-XR nur Graustufen+Alpha kombinieren, nicht Farbrgb+Alpha
            If AutoDetectGray = False Then IsGray = False
        End Select

        If Not IsGray Then
          Try
            Try
              GC.Collect()
              buf = Src.GetHbitmap()
            Catch ex As OutOfMemoryException
              [Error].Raise(200, , , "page:" & Page.ToString & vbCr & "Quality:" & Quality.ToString & vbCr & "Subsampling:" & Sampling.ToString & vbCr & "Dithering:" & Dithering.ToString & vbCr & "AutoDetectGray:" & AutoDetectGray.ToString)
              Exit Property
            Catch ex As Exception
              [Error].Raise(1000, ex.Message, , "page:" & Page.ToString & vbCr & "Quality:" & Quality.ToString & vbCr & "Subsampling:" & Sampling.ToString & vbCr & "Dithering:" & Dithering.ToString & vbCr & "AutoDetectGray:" & AutoDetectGray.ToString)
              Exit Property
            End Try
            Try
              src2 = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(buf, IntPtr.Zero, New System.Windows.Int32Rect(0, 0, Src.Width, Src.Height), BitmapSizeOptions.FromEmptyOptions())
              src2 = New FormatConvertedBitmap(src2, PixelFormats.Bgr24, Nothing, 0)
            Catch ex As System.ComponentModel.Win32Exception
              src2 = Nothing
              [Error].Raise(2000, ex.Message, , "page:" & Page.ToString & vbCr & "Quality:" & Quality.ToString & vbCr & "Subsampling:" & Sampling.ToString & vbCr & "Dithering:" & Dithering.ToString & vbCr & "AutoDetectGray:" & AutoDetectGray.ToString)
              Exit Property
            Finally
              DeleteObject(buf)
            End Try

            enc = New WmpBitmapEncoder
            enc.Frames.Add(BitmapFrame.Create(src2))
            enc.UseCodecOptions = True 'Nur falls ImageQuality 1.0.60.8 oder höher installiert
            Select Case Sampling
              Case SubSampling.Sampling_4_2_2
                enc.SubsamplingLevel = 2
              Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                enc.SubsamplingLevel = 1
              Case SubSampling.Sampling_4_4_4
                enc.SubsamplingLevel = 3
              Case Else
            End Select
            If Dithering Then
              enc.QualityLevel = 1
            Else
              enc.QualityLevel = CByte(CInt(256 - Quality * 2.55) And 255)
            End If
            If IsGray Then enc.AlphaQualityLevel = enc.QualityLevel

            ms = New IO.MemoryStream
            Using ms
              enc.Save(ms)
              dat = New Binary(ms.ToArray)
              ms.Close()
            End Using

          Catch ex As Exception
            [Error].Raise(1000, ex.Message, , "page:" & Page.ToString & vbCr & "Quality:" & Quality.ToString & vbCr & "Subsampling:" & Sampling.ToString & vbCr & "Dithering:" & Dithering.ToString & vbCr & "AutoDetectGray:" & AutoDetectGray.ToString)
            Exit Property
          End Try
        Else
          Using msOut As New System.IO.MemoryStream, ms2 As New System.IO.MemoryStream
            Try
              Using mon As New System.Drawing.Imaging.EncoderParameters(1)
                mon.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, Fix(System.Drawing.Imaging.EncoderValue.CompressionNone))
                Src.Save(ms2, Tiff.GetEncoderInfo(), mon)
              End Using
              ms2.Flush()
              ms2.Position = 0

              Dim dec = New TiffBitmapDecoder(ms2, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
              enc = New WmpBitmapEncoder
              enc.Frames.Add(dec.Frames(0))
              enc.UseCodecOptions = True 'Nur falls ImageQuality 1.0.60.8 oder höher installiert
              Select Case Sampling
                Case SubSampling.Sampling_4_2_2
                  enc.SubsamplingLevel = 2
                Case SubSampling.Sampling_4_4_0, SubSampling.Sampling_4_2_0
                  enc.SubsamplingLevel = 1
                Case SubSampling.Sampling_4_4_4
                  enc.SubsamplingLevel = 3
                Case Else
              End Select
              If Dithering Then
                enc.QualityLevel = 1
              Else
                enc.QualityLevel = CByte(CInt(256 - Quality * 2.55) And 255)
              End If
              If IsGray Then enc.AlphaQualityLevel = enc.QualityLevel

              enc.Save(msOut)
              msOut.Position = 0

              dat = New BigBinary(msOut, , , , , ByteArray.SourceType.MemoryMappedFile)
            Finally
              ms2.Close()
              msOut.Close()
            End Try
          End Using
        End If
        r = Data(Page, dat)
        If _Init = False Then _Init = r
        Dirty = True
      End Set
    End Property
#End If

#End Region

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides ReadOnly Property MakerNotes As MakerNotes
      Get
        Dim exIFD = GetIFDByDef(IFDPos.ExifIFD)
        If exIFD Is Nothing Then Return Nothing
        Dim tag = exIFD.Tag(ExifTag.MakerNote)
        If tag Is Nothing Then Return Nothing
        Return TryCast(tag.Value, MakerNotes)
      End Get
    End Property
#End If

#End Region

#Region "Function"

    ''' <summary>
    ''' Reads the backing field directly, while SetDirty goes through the Dirty property.
    ''' </summary>
    Private Function IsDirty() As Boolean
      Return _Dirty
    End Function
    Private Sub SetDirty(value As Boolean)
      Me.Dirty = value
    End Sub

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function Data() As Binary
      If Not _Init Then Return Nothing

      Dim rs As Integer = CInt(8UL + _Root.DataLength)
      Dim r As New Binary
      r.Resize(rs)
      r.setString(0, "II", 2)
      Const ImageIdentifyer As Byte = 188
      r.setByte(2, ImageIdentifyer)
      r.setByte(3, _XRVersion)

      r.setUInteger(4, 8UI)

      Dim ts As New TiffStruct(r, "II")

      _Root.Write(ts, 8)

      ts = Nothing
      Return r
    End Function
#End If

#Region "THM/Thumbnail"

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public ReadOnly Property ThumbnailExists As Boolean
      Get
        For i As Integer = 0 To Me.Pages - 1
          Dim page As JPEGXRIFD = Me.Page(i)
          If page.IsThumbnail Then
            Return True
          Else
            page = Nothing
          End If
        Next
        Return False
      End Get
    End Property
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function Thumbnail() As Bitmap
      For i As Integer = 0 To Me.Pages - 1
        Dim page As JPEGXRIFD = Me.Page(i)
        If page.IsThumbnail Then
          Return Picture(i)
        Else
          page = Nothing
        End If
      Next
      Return Nothing
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function ThumbnailCreate(Size As ThumbType, Method As JPEG.ThumbCreate) As Boolean
      Select Case Method
        Case JPEG.ThumbCreate.WithNull
          If ThumbnailExists Then Return False
        Case Else
      End Select
      If Not _Init Then Return False

      Dim bild = FastResize(Picture(0), 160)
      If Not bild Is Nothing Then
        For i = 0 To Me.Pages - 1
          Dim page As JPEGXRIFD = Me.Page(i)
          If page.IsThumbnail Then
            Me.Picture(i, 80, SubSampling.Sampling_4_2_2) = bild
            page.Tag(JPEGXRTAG.ImageType).Value = 1
            Return True
          Else
            page = Nothing
          End If
        Next
        Dim PageNr As Integer = Me.Pages
        Picture(PageNr, 80, SubSampling.Sampling_4_2_2) = bild
        For i = 0 To Me.Pages - 1
          Dim page1 As JPEGXRIFD = Me.Page(i)
          Select Case True
            Case page1.IsThumbnail()
            Case Else
              Select Case True
                Case i = PageNr
                  page1.TagAdd(JPEGXRTAG.ImageType, 1, CType(TIFF_IFDType.LONG, TIFF_IFDType))
                Case Else
                  page1.TagAdd(JPEGXRTAG.ImageType, 2, CType(TIFF_IFDType.LONG, TIFF_IFDType))
              End Select
              page1 = Nothing
          End Select
        Next
        Return True
      End If
      Return False
    End Function
#End If

#End Region

    ''' <summary>
    ''' Reports the flag that Data sets after a header parses, or that the setters set after the
    ''' first page is stored.
    ''' </summary>
    Public Overloads Function Init() As Boolean Implements MetaPicture.Init
      Return _Init
    End Function

    ''' <summary>
    ''' Parses a complete file. Offset 0 must hold "II" and offset 2 the identifier 188; otherwise
    ''' it returns False with no state changed. Byte 3 is taken as the version. When the first IFD
    ''' offset is above zero, the root page is built from it and numbered 0. _Init becomes True even
    ''' when that offset is zero, which leaves _Root unset.
    ''' </summary>
    Protected Function Data(ByVal Neu As Binary) As Boolean
      If Neu Is Nothing Then Return False
      '0
      If Neu.getString(0, 2) <> "II" Then Return False
      '2
      Select Case CInt(Neu.getByte(2))
        Case 188
        Case Else
          Return False
      End Select

      'XR-Version
      _XRVersion = Neu.getByte(3)

      Dim tis As TiffStruct = New TiffStruct(Neu, Neu.getUShort(2))
      ' Errors from the TiffStruct are copied into this object's error list and parsing stops. The
      ' version byte has already been replaced at this point.
      If tis.Init = False Then
        [Error].Add(tis.Error)
        Return False
      End If
      _ByteOrder = tis.ByteOrder
      _TiffStart = tis.IFDStart

      If _TiffStart > 0 Then
        _Root = New JPEGXRIFD(Me, Me, tis, _TiffStart, "")
        _Root.PageNr = 0
      End If

      _Init = True
      Return _Init
    End Function

    ''' <summary>
    ''' Merges one encoded single-page file into page Number. Number may equal the current page
    ''' count, which appends; larger numbers are refused. Returns True only when the header checks
    ''' pass and the file's first IFD offset is non-zero.
    ''' </summary>
    Protected Function Data(ByVal Number As Integer, ByVal Neu As Binary) As Boolean
      Dim ret As Boolean
      Dim PageCount As Integer = Me.Pages
      If Number > PageCount Then Return False
      If Neu Is Nothing Then Return False

      '0
      If Neu.getString(0, 2) <> "II" Then Return False
      '2
      Select Case CInt(Neu.getByte(2))
        Case 188
        Case Else
          Return False
      End Select

      'XR-Version
      _XRVersion = Neu.getByte(3)

      Dim tis As TiffStruct = New TiffStruct(Neu, Neu.getUShort(2))
      If tis.Init = False Then
        [Error].Add(tis.Error)
        Return False
      End If
      Dim IFDStart As UInteger = tis.IFDStart
      If IFDStart > 0 Then
        ' Page(Number) is Nothing when that page does not exist yet, which is the append case.
        Dim Target As JPEGXRIFD = Me.Page(Number)
        If Target Is Nothing Then
          ' With no pages at all, the file becomes the root, read at _TiffStart rather than at the
          ' incoming IFDStart.
          If _Root Is Nothing Then
            _Root = New JPEGXRIFD(Me, Me, tis, _TiffStart, "")
            If _Root.TagExists(JPEGXRTAG.ImageType) Then
              _Root.Tag(JPEGXRTAG.ImageType).Value = 2
            End If
          Else
            ' Otherwise the new IFD becomes the child of the last page and is named "Seite" plus
            ' its number, for example "Seite2" for Number 2. The root's ImageType, when present,
            ' is then set to 2.
            Me.Page(Number - 1).Child = New JPEGXRIFD(Me, Me, tis, IFDStart, "Seite" & Number.ToString)
            Dim NewPage As JPEGXRIFD = Me.Page(Number)

            If _Root.TagExists(JPEGXRTAG.ImageType) Then
              _Root.Tag(JPEGXRTAG.ImageType).Value = 2
            End If

            NewPage = Nothing
          End If
        Else
          ' Replacing an existing page parses the new IFD and swaps only the tags that describe
          ' the image data. Tags outside that set, such as the Exif or XMP metadata links on the
          ' target, stay as they were.
          Dim Page As JPEGXRIFD = New JPEGXRIFD(Me, Me, tis, IFDStart, "Seite" & Number.ToString)
          Dim TagsFalsh As List(Of Integer) = New List(Of Integer)
          ' Collects the indexes of the pixel format, alpha and image offset, byte count and
          ' discard tags, and the transformation, width and height tags.
          For i1 As Integer = 0 To Target.Count - 1
            Dim tag As JPEGXRIFDTag = DirectCast(Target(i1), JPEGXRIFDTag)
            Select Case tag.XRTag
              Case JPEGXRTAG.PixelFormat
                TagsFalsh.Add(i1)
              Case JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard, JPEGXRTAG.AlphaOffset
                TagsFalsh.Add(i1)
              Case JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard, JPEGXRTAG.ImageOffset
                TagsFalsh.Add(i1)
              Case JPEGXRTAG.Transformation, JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight
                TagsFalsh.Add(i1)
            End Select
            tag = Nothing
          Next

          ' Deletes from the highest index down so each removal leaves the remaining stored
          ' indexes valid. With indexes 1 and 3, deleting 1 first would shift the tag at 3 to 2.
          For i1 As Integer = TagsFalsh.Count - 1 To 0 Step -1
            DirectCast(Target, IFD).TagDelete(TagsFalsh(i1))
          Next

          ' Copies clones of the same tags from the new IFD. Resolution and ICC tags are copied
          ' only when the target lacks them, so values already on the page are kept.
          For i1 As Integer = 0 To Page.Count - 1
            Dim tag As JPEGXRIFDTag = DirectCast(Page(i1), JPEGXRIFDTag)
            Select Case tag.XRTag
              Case JPEGXRTAG.PixelFormat
                Target.TagAdd(CType(tag.Clone, JPEGXRIFDTag))
              Case JPEGXRTAG.AlphaByteCount, JPEGXRTAG.AlphaDataDiscard, JPEGXRTAG.AlphaOffset
                Target.TagAdd(CType(tag.Clone, JPEGXRIFDTag))
              Case JPEGXRTAG.ImageByteCount, JPEGXRTAG.ImageDataDiscard, JPEGXRTAG.ImageOffset
                Target.TagAdd(CType(tag.Clone, JPEGXRIFDTag))
              Case JPEGXRTAG.Transformation, JPEGXRTAG.ImageWidth, JPEGXRTAG.ImageHeight
                Target.TagAdd(CType(tag.Clone, JPEGXRIFDTag))
              Case JPEGXRTAG.HeightResolution, JPEGXRTAG.WidthResolution, JPEGXRTAG.ICCProfile
                If Target.TagExists(tag.XRTag) = False Then
                  Target.TagAdd(CType(tag.Clone, JPEGXRIFDTag))
                End If
            End Select
            tag = Nothing
          Next
          Target.DataFrom(Page)
        End If
        ret = True
      End If

      Return ret
    End Function

    ''' <summary>
    ''' Builds a standalone file for one page: an 8-byte header ("II", 188, the version byte, and
    ''' first-IFD offset 8) followed by what WriteSinglePageWithOutMetaData writes. A page whose
    ''' written length is 5000 bytes yields a 5008-byte buffer. The ICC profile is included only
    ''' when UseICCProfile is on and the mode is WIC, so the decoder sees a profile exactly when it
    ''' may use it. Returns Nothing when the page does not exist.
    ''' </summary>
    Protected Function SinglePageData(ByVal Page As Integer) As Binary
      Dim tmp As JPEGXRIFD = Me.Page(Page)
      If tmp Is Nothing Then Return Nothing
      Dim f = 8
      Dim s2 = CInt(f + tmp.DataLengthSinglePageWithOutMetaData(_UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WIC))
      Dim ret As Binary = New BigBinary(s2)
      ret.setString(0, "II", 2)
      Const ImageIdentifyer As Byte = 188
      ret.setByte(2, ImageIdentifyer)
      ret.setByte(3, _XRVersion)

      ' Offset 8 points just past the header, where the page is written.
      ret.setUInteger(4, 8UI)

      Dim ts As New TiffStruct(ret, "II")

      tmp.WriteSinglePageWithOutMetaData(ts, 8, _UseICCProfile AndAlso ICCProfileHandling = ICCHandling.WIC)
      ts = Nothing
      tmp = Nothing
      Return ret
    End Function

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function Page(ByVal i As Integer) As JPEGXRIFD
      Dim ret As IFD = _Root
      Dim j As Integer = 0
      Do While j <> i
        If ret.Child Is Nothing Then Return Nothing
        ret = ret.Child
        j += 1
      Loop
      Return DirectCast(ret, JPEGXRIFD)
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function Page1(ByVal i As Integer) As UNI_IFD Implements UNI_Tiff.Page
      Return Page(i)
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides Function ExifCreate() As Boolean
      If _Root Is Nothing Then
        _Root = New JPEGXRIFD(Me, Me, "")
        _Root.PageNr = 0
      End If

      If _Root.TagExists(JPEGXRTAG.ExifMetaData) = False Then
        _Root.TagAdd(JPEGXRTAG.ExifMetaData, New IFD(""))
      End If
      Dim ExifDir As IFD = DirectCast(_Root.Tag(JPEGXRTAG.ExifMetaData).Value, IFD)
      If Not ExifDir.TagExists(ExifTag.ExifVersion) Then
        ExifDir.TagAdd(ExifTag.ExifVersion, New Byte() {&H30, &H32, &H33, &H30})
      End If

      Dim W As IFDTag

      If ExifDir.TagExists(ExifTag.InteroperabilityIFDPointer) = False Then
        W = ExifDir.TagAdd(ExifTag.InteroperabilityIFDPointer, New IFD("Exif.SubIFDPointer"))
      Else
        W = ExifDir.Tag(ExifTag.InteroperabilityIFDPointer)
      End If
      Dim Interop As IFD = DirectCast(W.Value, IFD)
      If Not Interop.TagExists(ExifTag.InteroperabilityIndex) Then
        Interop.TagAdd(ExifTag.InteroperabilityIndex, "R98")
      End If
      If Not Interop.TagExists(ExifTag.InteroperabilityVersion) Then
        Interop.TagAdd(ExifTag.InteroperabilityVersion, New Byte() {&H30, &H31, &H30, &H30})
      End If
      Interop = Nothing
      Me.Dirty = True
      ExifDir = Nothing
      W = Nothing
      Return True
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function ExifImport(ByVal Tiff As Tiff) As Boolean
      If Tiff IsNot Nothing Then
        Try
          Dim IFDSource As IFD = Tiff.Page(0)
          Dim TagEnums As UInt16() = [Enum].GetValues(GetType(JPEGXRTAG))

          For I As Integer = 0 To IFDSource.Count - 1 '0 ist ok
            Dim it = IFDSource.Item(I)
            If Array.Exists(TagEnums, New Predicate(Of UInt16)(Function(c) c = it.Tag)) Then
              Select Case CType(it.Tag, JPEGXRTAG)
                Case 48128 To 48383
                Case JPEGXRTAG.GPSMetaData
                  _Root.TagAdd(JPEGXRTAG.GPSMetaData, CType(it.Value, IFD).Clone(Me, _Root), CType(TIFF_IFDType.LONG, TIFF_IFDType))
                Case JPEGXRTAG.ExifMetaData
                  _Root.TagAdd(JPEGXRTAG.ExifMetaData, CType(it.Value, IFD).Clone(Me, _Root), CType(TIFF_IFDType.LONG, TIFF_IFDType))
                Case Else
                  'Aus dem importierten Bild
                  _Root.TagAdd(CType(it.Tag, JPEGXRTAG), it.Value, it.ValueType)
              End Select
            End If
            it = Nothing
          Next
          IFDSource = Nothing
        Catch
          Return False
        End Try

        Return True

      End If
      Return False
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides Function GetIFDByDef(IFDPosition As IFDPos) As IFD
      Dim w As IFD = _Root
      Dim iPage As UInt32
      Do Until w Is Nothing
        Select Case CInt(IFDPosition)
          Case 0 To &H7FFFFFFF
            iPage = 0
            w = _Root
            Do Until w Is Nothing
              If iPage = IFDPosition Then Return w
              w = w.Child
              iPage += 1UI
            Loop
          Case -1
            Return Nothing
          Case -2
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.ExifSubIFDPointer)
            If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
          Case -3
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.ExifSubIFDPointer)
            If tag IsNot Nothing Then
              Dim ExifDir As IFD = TryCast(tag.Value, IFD)
              If ExifDir IsNot Nothing Then
                tag = ExifDir.Tag(ExifTag.InteroperabilityIFDPointer)
                If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
              End If
            End If
          Case -4
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.GPSSubIFDPointer)
            If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
          Case -5
            Dim ExifDir As IFD = Me.GetIFDByDef(IFDPos.ExifIFD)
            If ExifDir IsNot Nothing Then
              Dim tag1 = ExifDir.Tag(ExifTag.MakerNote)
              If tag1 IsNot Nothing Then
                Dim notes = TryCast(tag1.Value, MakerNotes)
                Return notes.IFD
              End If
            End If
          Case Else


        End Select
        Return Nothing
      Loop
      Return Nothing
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Protected Overridable Function TestImageIFD(ByRef Page As IFD) As Boolean
      If Page Is Nothing Then Return False

      If TypeOf Page Is JPEGXRIFD Then
        Dim iTag As JPEGXRIFDTag = DirectCast(Page, JPEGXRIFD).Tag(JPEGXRTAG.ImageType)
        If iTag IsNot Nothing Then
          Return (CUInt(iTag.Value) And 2UI) > 0
        Else
          Return False
        End If
      End If

      Return False
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Protected Overridable Function TestThumbnailIFD(ByRef Page As IFD) As Boolean
      If Page Is Nothing Then Return False

      If TypeOf Page Is JPEGXRIFD Then
        Dim iTag As JPEGXRIFDTag = DirectCast(Page, JPEGXRIFD).Tag(JPEGXRTAG.ImageType)
        If iTag IsNot Nothing Then
          Return (CUInt(iTag.Value) And 1UI) > 0
        Else
          Return False
        End If
      End If

      Return False
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Protected Overridable Function GetImageIFD(Optional Page As IFD = Nothing) As IFD
      If Page Is Nothing Then Page = _Root
      If Page Is Nothing Then Return Nothing
      If TestImageIFD(Page) Then Return Page
      If Page.Child Is Nothing Then Return Nothing
      Return GetImageIFD(Page.Child)
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Protected Overridable Function GetThumbnailIFD(Optional Page As IFD = Nothing) As IFD
      If Page Is Nothing Then Page = _Root
      If Page Is Nothing Then Return Nothing
      If TestThumbnailIFD(Page) Then Return Page
      If Page.Child Is Nothing Then Return Nothing
      Return GetThumbnailIFD(Page.Child)
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function THMExport() As Binary
      If _Init Then
        Dim Thumbnail As JPEGXRIFD = CType(GetThumbnailIFD(_Root), JPEGXRIFD)
        If Thumbnail Is Nothing Then Thumbnail = _Root
        Dim bild As Bitmap = Thumbnail.Picture(New Size(160, 160), False)
        Dim thm As New JPEG(bild, , , True)
        If thm.ExifImport(ExifObject()) Then
          Dim t As Tiff = thm.ExifObject()
          t.ExifCreate()
          Dim ExifIFD = t.GetIFDByDef(IFDPos.IOPIFD)
          ExifIFD.Tag(ExifTag.InteroperabilityIndex).Value = "THM"
          ExifIFD = Nothing
          t.Page(0).PageDelete()
          t = Nothing
        End If
        thm.IPTCData = Me.IPTCData
        thm.XMPData = Me.XMPData
        Return thm.Data
      End If
      Return Nothing
    End Function
#End If

#Region "ExifTag"

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function ExifExists() As Boolean Implements MetaPicture.HasExif, UNI_Tiff.ExifExists
      Try
        Return _Root.TagExists(JPEGXRTAG.ExifMetaData)
      Catch
      End Try
      Return False
    End Function
#End If

#End Region


#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides Function ICCExists() As Boolean
      Try
        Return _Root.TagExists(JPEGXRTAG.ICCProfile)
      Catch
      End Try
      Return False
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overloads Function ICCExists(Page As Integer) As Boolean
      Try
        Return Me.Page(Page).TagExists(JPEGXRTAG.ICCProfile)
      Catch
      End Try
      Return False
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function IPTCExists() As Boolean Implements MetaPicture.HasIPTC, UNI_Tiff.IPTCExists
      Return CType(_Root, IFD).TagExists(ExifTag.IPTC_NAA)
    End Function
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Function XMPExists() As Boolean Implements MetaPicture.HasXMP, UNI_Tiff.XMPExists
      Try
        Return _Root.TagExists(JPEGXRTAG.XMPMetaData)
      Catch
      End Try
      Return False
    End Function
#End If

    ''' <summary>
    ''' Any failure, including a missing root, is caught and reported as False.
    ''' </summary>
    Public Function GPSExists() As Boolean Implements UNI_Tiff.GPSExists
      Try
        Return _Root.TagExists(JPEGXRTAG.GPSMetaData)
      Catch
      End Try
      Return False
    End Function

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function ExifObjectUni() As UNI_Tiff Implements UNI_Tiff.ExifObject
      Return ExifObject()
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function ExifIFD() As UNI_IFD Implements UNI_Tiff.ExifIFD
      Try
        Return DirectCast(_Root.Tag(JPEGXRTAG.ExifMetaData).Value, IFD)
      Catch ex As NullReferenceException
        Return Nothing
      End Try
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function GPSIFD() As UNI_IFD Implements UNI_Tiff.GPSIFD
      Try
        Return DirectCast(_Root.Tag(JPEGXRTAG.GPSMetaData).Value, IFD)
      Catch ex As NullReferenceException
        Return Nothing
      End Try
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function IPTCObject() As Binary Implements UNI_Tiff.IPTCObject
      Try
        Return DirectCast(CType(_Root, IFD).Tag(ExifTag.IPTC_NAA).Value, Binary)
      Catch ex As NullReferenceException
        Return Nothing
      End Try
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Private Function GetIFDByDefX(IFDPosition As IFDPos) As UNI_IFD Implements UNI_Tiff.GetIFDByDef
      Dim w As IFD = _Root
      Dim iPage As UInt32
      Do Until w Is Nothing
        Select Case CInt(IFDPosition)
          Case 0 To &H7FFFFFFF
            iPage = 0UI
            w = _Root
            Do Until w Is Nothing
              If iPage = IFDPosition Then Return w
              w = w.Child
              iPage += 1UI
            Loop
          Case -1
            Return Nothing
          Case -2
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.ExifSubIFDPointer)
            If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
          Case -3
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.ExifSubIFDPointer)
            If tag IsNot Nothing Then
              Dim ExifDir As IFD = TryCast(tag.Value, IFD)
              If ExifDir IsNot Nothing Then
                tag = ExifDir.Tag(ExifTag.InteroperabilityIFDPointer)
                If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
              End If
            End If
          Case -4
            Dim tag As IFDTag = DirectCast(_Root, IFD).Tag(ExifTag.GPSSubIFDPointer)
            If tag IsNot Nothing Then Return TryCast(tag.Value, IFD)
          Case -5
            Dim ExifDir As IFD = Me.GetIFDByDef(IFDPos.ExifIFD)
            If ExifDir IsNot Nothing Then
              Dim tag1 = ExifDir.Tag(ExifTag.MakerNote)
              If tag1 IsNot Nothing Then
                Dim notes = TryCast(tag1.Value, MakerNotes)
                Return notes.IFD
              End If
            End If
          Case Else


        End Select
        Exit Do
      Loop
      Return Nothing
    End Function
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Property XMPData() As Binary
      Get
        If Me.XMPExists Then
          Dim Data() As Byte = DirectCast(_Root.Tag(JPEGXRTAG.XMPMetaData).Value, Byte())
          Return New Binary(Data)
        End If
        Return Nothing
      End Get
      Set(value As Binary)
        If Not _Init Then Exit Property
        Select Case value Is Nothing
          Case False
            _Root.TagAdd(JPEGXRTAG.XMPMetaData, value.toArray)
            Dirty = True
          Case True
            If _Root.TagDelete(JPEGXRTAG.XMPMetaData) Then Dirty = True
        End Select
      End Set
    End Property
#End If

    'ICC Profile Handling
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides Property ICCData() As Binary
      Get
        Try
          Return New Binary(CType(_Root.Tag(JPEGXRTAG.ICCProfile).Value, Byte()))
        Catch
        End Try
        Return Nothing
      End Get
      Set(value As Binary)
        If Not _Init Then Exit Property
        Select Case value Is Nothing
          Case True
            _Root.TagDelete(JPEGXRTAG.ICCProfile)
          Case False
            _Root.TagAdd(New JPEGXRIFDTag(JPEGXRTAG.ICCProfile, value.toArray, Me, _Root, CType(TIFF_IFDType.BYTE, TIFF_IFDType)))
        End Select
      End Set
    End Property
#End If
#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overloads Property ICCData(ByVal Page As Integer) As Binary
      Get
        Try
          Return New Binary(CType(Me.Page(Page).Tag(JPEGXRTAG.ICCProfile).Value, Byte()))
        Catch
        End Try
        Return Nothing
      End Get
      Set(value As Binary)
        If _Init = False Then Exit Property
        Try
          Select Case value Is Nothing
            Case True
              Me.Page(Page).TagDelete(JPEGXRTAG.ICCProfile)
            Case False
              Me.Page(Page).TagAdd(New JPEGXRIFDTag(JPEGXRTAG.ICCProfile, value.toArray, Me, _Root, CType(TIFF_IFDType.BYTE, TIFF_IFDType)))
          End Select
        Catch
        End Try
      End Set
    End Property
#End If
    'Dirty durch set IPTCData
    Public Property IPTCData() As Binary Implements MetaPicture.IPTCData
      Get
        ' Returns Nothing before a file is parsed or when the root has no IPTC_NAA tag.
        If _Init Then
          If CType(_Root, IFD).TagExists(ExifTag.IPTC_NAA) Then
            Dim T = DirectCast(_Root, IFD).Tag(ExifTag.IPTC_NAA)
            Return DirectCast(T.Value, Binary)
          End If
        End If

        Return Nothing
      End Get
      Set(value As Binary)
        ' Nothing or an empty block removes the IPTC tag and the checksum resource in the
        ' Photoshop settings. The Photoshop tag is then rewritten with the remaining resources, or
        ' deleted when none remain. When no IPTC tag existed, nothing changes and Dirty keeps its
        ' value.
        If value Is Nothing OrElse value.Count = 0 Then
          If CType(_Root, IFD).TagExists(ExifTag.IPTC_NAA) Then
            CType(_Root, IFD).TagDelete(ExifTag.IPTC_NAA)
            If CType(_Root, IFD).TagExists(ExifTag.PhotoshopSettings) Then
              ' Parses the Photoshop tag's value, read as a BYTE array, into App13 resources.
              Dim App13 As New App13(New Binary(CType(CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings).ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte())), Nothing)
              If App13.TagExists(App13.NameResoursesName) Then
                App13.TagDelete(App13.NameResoursesName)
                App13.Dirty = True
                Dim Data0 = App13.Data
                Dim Data1 = App13.Data
                If Data1 IsNot Nothing AndAlso App13.Data.Count <> 0 Then
                  Dim Photoshop = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)
                  Photoshop.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
                  Photoshop.Value = Data0.toArray
                  Photoshop = Nothing
                Else
                  CType(_Root, IFD).TagDelete(ExifTag.PhotoshopSettings)
                End If
              End If
            End If
            Dirty = True
          End If
          Exit Property
        End If

        ' Stores the block itself: an existing tag is updated, otherwise a new one is added.
        If CType(_Root, IFD).TagExists(ExifTag.IPTC_NAA) Then
          CType(_Root, IFD).Tag(ExifTag.IPTC_NAA).Value = value
        Else
          _Root.TagAdd(ExifTag.IPTC_NAA, value) '0x83BB UNDEFINED 1 16 6.14.2  Adobe-Metadata-Blocktag(IIM)
        End If

        ' Keeps a checksum next to the data. The MD5 of the new block is written into the
        ' NameResoursesName resource of the Photoshop settings. When no Photoshop tag exists, a
        ' new App13 with IsJPEG False is created for it.
        Dim PhotoshopTag As IFDTag = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)
        Dim App13Block As App13
        If PhotoshopTag Is Nothing Then
          App13Block = New App13
          App13Block.IsJPEG = False
        Else
          App13Block = New App13(New Binary(CType(PhotoshopTag.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte())), Nothing)
        End If
        If App13Block.TagExists(App13.NameResoursesName) Then
          App13Block(App13.NameResoursesName).Data = New Binary(value.MD5)
          App13Block.Dirty = True
        Else
          App13Block.TagAdd(App13.NameResoursesName).Data = New Binary(value.MD5)
        End If
        ' A missing Photoshop tag is added from the rebuilt resources. An existing one first has
        ' its value type reset to the type IFDTag gives for PhotoshopSettings, then gets the new
        ' bytes.
        If PhotoshopTag Is Nothing Then
          _Root.TagAdd(ExifTag.PhotoshopSettings, App13Block.Data.toArray) '0x8649 UNDEFINED 1 16 6.11.2  Photoshop-Setting
        Else
          PhotoshopTag.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
          PhotoshopTag.Value = App13Block.Data.toArray
          Dirty = True
        End If
      End Set
    End Property

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Property IPTCCheckSum() As Byte()
      Get
        Dim Photoshop = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)
        If Photoshop Is Nothing Then Return New Byte() {}
        Dim App13 As App13 = New App13(New Binary(CType(Photoshop.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte())), Nothing)
        Try
          If Not App13 Is Nothing AndAlso App13.TagExists(App13.NameResoursesName) Then Return App13(App13.NameResoursesName).Data.toArray

        Finally
          App13 = Nothing
        End Try
        Return New Byte() {}
      End Get
      Set(value As Byte())
        Dim App13 As App13
        Dim Photoshop = CType(_Root, IFD).Tag(ExifTag.PhotoshopSettings)

        App13 = Nothing
        Try

          If Photoshop Is Nothing Then
            If value Is Nothing OrElse value.Length = 0 Then Exit Property
            App13 = New App13
            App13.IsJPEG = False
          Else
            App13 = New App13(New Binary(CType(Photoshop.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte())), Nothing)
          End If
          If App13.TagExists(App13.NameResoursesName) Then
            If value Is Nothing OrElse value.Length = 0 Then
              App13.TagDelete(App13.NameResoursesName)
            Else
              App13(App13.NameResoursesName).Data = New Binary(value)
              App13.Dirty = True
            End If
          Else
            If value Is Nothing OrElse value.Length = 0 Then Exit Property
            App13.TagAdd(App13.NameResoursesName).Data = New Binary(value)
            App13.Dirty = True
          End If
          _Root.TagAdd(ExifTag.PhotoshopSettings, App13.Data.toArray)
        Finally

          App13 = Nothing
        End Try
      End Set
    End Property
#End If

#If False Then ' repeat: JPEGXR.Container.vb holds this member
    Public Overrides Property UseICCProfile() As Boolean
      Get
        Return _UseICCProfile
      End Get
      Set(value As Boolean)
        _UseICCProfile = value
      End Set
    End Property
#End If


    ''' <summary>
    ''' Reads ImageWidth from the root page only, whatever the other pages hold. It returns 0 when
    ''' there is no root or no tag, since every failure is swallowed.
    ''' </summary>
    Public Overrides Function Width() As Integer Implements MetaPicture.Width
      Try
        Return _Root.Tag(JPEGXRTAG.ImageWidth).Value
      Catch
      End Try
      Return 0
    End Function

    ''' <summary>
    ''' Reads ImageHeight from the root page only, returning 0 on any failure, like Width.
    ''' </summary>
    Public Overrides Function Height() As Integer Implements MetaPicture.Height
      Try
        Return _Root.Tag(JPEGXRTAG.ImageHeight).Value
      Catch
      End Try
      Return 0
    End Function

    ''' <summary>
    ''' Reports 32 for pages with alpha and 24 for all others. A page outside the range, for example
    ''' page 2 of a two-page file, yields 0.
    ''' </summary>
    Public Function BitsPerPixel(Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
      If Page < 0 Then Return 0
      If Page >= Pages Then Return 0
      If Me.Page(Page).HasAlpha Then Return 32
      Return 24
    End Function

    ''' <summary>
    ''' The two GDI+ layouts listed are 24bpp RGB and 32bpp ARGB.
    ''' </summary>
    Public Shared Function SupportedPixelFormats() As System.Drawing.Imaging.PixelFormat()
      Return {System.Drawing.Imaging.PixelFormat.Format24bppRgb, System.Drawing.Imaging.PixelFormat.Format32bppArgb} 'Bgra8
    End Function

    Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
      Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus Or Global.RenraRia.Picture.SupportedFeatures.BitmapSource Or Global.RenraRia.Picture.SupportedFeatures.DPI Or Global.RenraRia.Picture.SupportedFeatures.ICC Or _
        Global.RenraRia.Picture.SupportedFeatures.Exif Or Global.RenraRia.Picture.SupportedFeatures.IPTCIIM Or Global.RenraRia.Picture.SupportedFeatures.XMP Or Global.RenraRia.Picture.SupportedFeatures.Comment _
        Or Global.RenraRia.Picture.SupportedFeatures.Structure
    End Function

    ''' <summary>
    ''' Die bevorzugte ImageSupport. Diese wird beim setzen mit reinem FormatIndipendendFeatures gesetzt.
    ''' </summary>
    ''' <returns></returns>
    Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
      Return Global.RenraRia.Picture.SupportedFeatures.BitmapSource
    End Function

#End Region

#Region "UseEXIF3UTFTagTypes Variable"
    Public Overrides Property UseEXIF3UTFTagTypes As Boolean Implements UNI_Tiff.UseEXIF3UTFTagTypes
      Get
        Return _UseEXIF3UTFTagTypes
      End Get
      Set(value As Boolean)
        _UseEXIF3UTFTagTypes = value
      End Set
    End Property
#End Region
  End Class
End Namespace
