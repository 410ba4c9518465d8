' Builds a JPEG object either from bytes that are already encoded or by compressing a GDI+ Bitmap
' or a WPF BitmapSource, and keeps its marker segments in mv_aMarkers. The shared JPEGCodec
' setting picks the route. The DotNet codec uses the platform encoders for 4:2:0 and JPEGEncoder
' for 4:4:4 and 4:2:2. The JPEGTurbo codec hands all four supported subsamplings to JPEGDLL. The
' DotNet 4:2:0 and JPEGTurbo routes pass the encoded bytes to Create, while JPEGEncoder receives
' this instance itself. The first SOF marker in the list is cached in mv_oSOF, and the
' subsampling, compression code and component count are read from it.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Media.Imaging
Imports RenraRia.Localization
Imports RenraRia.Picture.Encoding

Namespace RenraRia.Picture
<DebuggerDisplay("JPEG: Markers={mv_aMarkers.Count}")>
Partial Public Class JPEG
    Implements MetaPicture, ILocalizationResource

    ''' <summary>
    ''' Marker segments in list order; every SOF lookup below takes the first entry that
    ''' MarkerNameFilter("SOF") matches, so the order of this list decides which frame header is
    ''' used.
    ''' </summary>
    Protected mv_aMarkers As New List(Of JPEGMarker)
    Protected mv_bDirty As Boolean = False
    ''' <summary>
    ''' In the constructors shown, this is set only on the JPEGEncoder route, and only after an SOF
    ''' marker has been found.
    ''' </summary>
    Protected mv_bInit As Boolean = False ' JPEG Marker list has been initialized
    Protected _Tiff As UNI_Tiff = Nothing                               ' Holds the Exif data
    Protected _MPEntries As New List(Of MPEntry)                        ' Holds the MPF data
    Protected _MPOJPEGs As New List(Of JPEG)                            ' Holds the MPEntry JPEGs if not loaded from the main image file name
    Protected _MPOMarker As JPEGMarker = Nothing
    Protected _StimMarker As JPEGMarker = Nothing
    Protected _JPSMarker As JPEGMarker = Nothing
    Protected _ExifMarker As JPEGMarker = Nothing
    ''' <summary>
    ''' Frame header parsed from the first SOF marker; it stays Nothing until ColorType or the
    ''' JPEGEncoder constructor route fills it, and CodeType and ColorType return None while it is
    ''' Nothing.
    ''' </summary>
    Protected mv_oSOF As SOFx
    ' Info:
#If False Then ' repeat: declared in another file of this class
    Protected mv_tThumbnail As ThumbType
#End If
    Protected mv_ThumbQuality As Byte = 70
    ''' <summary>
    ''' Gets or sets the writing quality.
    ''' </summary>
    ''' <value>The writing quality. This can range in value from 60 to 100 or higher. On .NET encoding values over 100 will produce larger file sizes (though not necessarily higher quality). Larger values produce higher image quality and typically larger file sizes (though not necessarily). A value of <b>90</b> used to be considered High Quality by the .NET encoders. However since .NET 4.6 a value of <b>95</b> is considered High Quality.</value>
    Public Property Quality As Long = 96

    Public [Error] As New ErrorContainer("[unreadable 1]")

    Public Type As JPEGType = JPEGType.JPEG
    Protected _ICCExists As Boolean = False             ' Does an ICC profile exist?
    Protected _SubSampling As SubSampling = SubSampling.Sampling_4_4_4

    Public Shared FullExifCompatible As Boolean = False
    Public Shared CanArithmetic As Boolean = False

    Protected _UseEXIF3UTFTagTypes As Boolean = False

    ''' <summary>
    ''' Gets or sets what JPEG codec library to use for encoding.
    ''' </summary>
    ''' <value>The JPEG codec to use. Default is <see cref="eJPEGCodec.JPEGTurbo"/>.</value>
    Public Shared Property JPEGCodec As eJPEGCodec = eJPEGCodec.JPEGTurbo

    Protected _SOFType As JPEG_Marker

    ''' <summary>
    ''' Determines whether to use an ICC Profile for this image.
    ''' </summary>
    ''' <value>If true, an ICC Profile is used if found, otherwise it is ignored.</value>
    Public Property UseICCProfile As Boolean = True

    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once by setLocalResources when the type is initialized; index 0 is the format string
    ''' for the unsupported-subsampling exception in both image constructors.
    ''' </summary>
    Private Shared _Resources As String() = setLocalResources()
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
#If False Then ' repeat: declared in another file of this class
    Private Shared _CurrentCultureName As String
#End If

    ''' <summary>
    ''' Starts at 4:4:4; in this code it changes only when ColorType or the JPEGEncoder constructor
    ''' route parses the SOF header's YSampling.
    ''' </summary>
    Public ReadOnly Property SubSampling As SubSampling
        Get
            Return _SubSampling
        End Get
    End Property

    Public ReadOnly Property CodeType As CodeType
        Get
            ' Unlike ColorType, this does not search for the SOF marker, so it returns None until
            ' mv_oSOF has been set; read ColorType first if the header may not have been parsed
            ' yet.
            If mv_oSOF Is Nothing Then Return CodeType.None
            ' The SOF compression value is cast straight to CodeType, so the numbering of the two
            ' must match.
            Return CType(mv_oSOF.Compression, CodeType)
        End Get
    End Property

    Public ReadOnly Property ColorType As JPEG_PhotoMetric
        Get
            ' The first read parses and caches the first SOF marker and also updates _SubSampling,
            ' so this getter has side effects that CodeType and SubSampling depend on.
            If mv_oSOF Is Nothing Then
                Dim oMarkerSearch As New MarkerNameFilter("SOF")
                Dim i As Integer = mv_aMarkers.FindIndex(AddressOf oMarkerSearch.SearchTile)
                ' FindIndex returns -1 when no marker matches, which leaves mv_oSOF Nothing, so
                ' the next read searches again.
                If i >= 0 Then
                    mv_oSOF = New SOFx(mv_aMarkers(i).Marker, mv_aMarkers(i).Data)
                    _SubSampling = mv_oSOF.YSampling
                End If
            End If
            If mv_oSOF Is Nothing Then Return JPEG_PhotoMetric.None
            ' The component count is cast to JPEG_PhotoMetric; for example, a header with 3
            ' components maps to the member whose value is 3.
            Return CType(mv_oSOF.Components, JPEG_PhotoMetric)
        End Get
    End Property

    Protected Sub New()
        ' Create an empty JPEG so they can be scaled later.
    End Sub

    ''' <summary>
    ''' Create a JPEG from a bitmap
    ''' </summary>
    ''' <param name="bSrc">The bitmap source is disposed by this method.</param>
    ''' <param name="lQual">The quality to compress to, from 60 to 100</param>
    ''' <param name="subSamp">The JPEG SubsamplingRatios</param>
    Public Sub New(bSrc As Bitmap, Optional lQual As Long = 75, Optional subSamp As SubSampling = SubSampling.Sampling_4_2_0, Optional IsThumbnail As Boolean = False)
        ' Only negative qualities fall back to 75; 0 and values above 100 pass through unchanged
        ' to the encoders.
        If lQual < 0 Then lQual = 75
        ' Sets the backing field of Quality, so the JPEGTurbo branches, which read Quality, get
        ' the same value as lQual.
        _Quality = lQual
        ' Create JPEG
        Select Case JPEGCodec
            Case eJPEGCodec.DotNet
                Select Case subSamp
                    Case SubSampling.Sampling_4_2_0 ' 420
                        Using stream As New MemoryStream
                            Dim iciCodec As ImageCodecInfo = GetEncoderInfo()
                            ' Setup Encoder parameters:
                            Using encParameters As New EncoderParameters(1)
                                Using param1 As New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, lQual)
                                    encParameters.Param(0) = param1
                                    ' The whole encoded stream is copied out with ToArray before
                                    ' Close and wrapped in a Binary for Create.
                                    bSrc.Save(stream, iciCodec, encParameters)
                                    ' Convert to a Vaild JPEG:
                                    Create(New Binary(stream.ToArray, "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                                    stream.Close()
                                End Using
                            End Using
                        End Using
                        ' ConvertToThumbnail is called only after Create has received the encoded
                        ' data.
                        If IsThumbnail Then ConvertToThumbnail()

                    ' Both 4:4:4 and 4:2:2 requests go to JPEGEncoder. Afterwards the subsampling
                    ' is read back from the SOF header, falling back to 4:4:4 when no SOF is
                    ' found, so SubSampling reflects the header rather than the requested subSamp.
                    Case SubSampling.Sampling_4_4_4, SubSampling.Sampling_4_2_2
                        ' CInt narrows the Long quality; this route receives IsThumbnail itself
                        ' instead of calling ConvertToThumbnail afterwards.
                        JPEGEncoder.EncodeImage(bSrc, CInt(lQual), Me, IsThumbnail)
                        ' Get Image Subsamples:
                        _SubSampling = SubSampling.Sampling_4_4_4
                        Dim oMarkerSearch As New MarkerNameFilter("SOF")
                        Dim i As Integer = mv_aMarkers.FindIndex(AddressOf oMarkerSearch.SearchTile)
                        If i >= 0 Then
                            mv_oSOF = New SOFx(mv_aMarkers(i).Marker, mv_aMarkers(i).Data)
                            _SubSampling = mv_oSOF.YSampling
                            ' mv_bInit stays False when the marker list has no SOF entry.
                            mv_bInit = True
                        End If
                        oMarkerSearch = Nothing
                    ' With the DotNet codec this also rejects 4:4:0, which only the JPEGTurbo
                    ' branch accepts.
                    Case Else
                        ' The argument comes from the enum name: for Sampling_4_4_0, Substring(9,
                        ' 5) gives "4_4_0", which becomes "4:4:0". This relies on each member
                        ' being named in the form Sampling_X_Y_Z.
                        Throw New NotSupportedException(String.Format(_Resources(0), subSamp.ToString.Substring(9, 5).Replace("_"c, ":"c)))
                End Select
            ' Each case creates its own JPEGDLL instance and differs only in the TJSamp value
            ' passed to Compress.
            Case eJPEGCodec.JPEGTurbo
                Select Case subSamp
                    Case SubSampling.Sampling_4_2_0 ' 420
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        ' Quality is narrowed with CInt, and the compressed byte array is wrapped
                        ' in a Binary and handed to Create, as on the DotNet 4:2:0 route.
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_420, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_2_2 ' 422
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_422, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_4_4 ' 444
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_444, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_4_0 ' 440
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_440, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    ' Any SubSampling member other than the four above is rejected with the same
                    ' formatted message.
                    Case Else
                        Throw New NotSupportedException(String.Format(_Resources(0), subSamp.ToString.Substring(9, 5).Replace("_"c, ":"c)))
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Same flow as the Bitmap overload, but for a WPF BitmapSource: lQual is an Integer, and the
    ''' DotNet 4:2:0 route uses JpegBitmapEncoder instead of GDI+.
    ''' </summary>
    Public Sub New(bSrc As BitmapSource, Optional lQual As Integer = 75, Optional subSamp As SubSampling = SubSampling.Sampling_4_2_0, Optional IsThumbnail As Boolean = False)
        If lQual < 0 Then lQual = 75
        _Quality = lQual
        Select Case JPEGCodec
            Case eJPEGCodec.DotNet
                Select Case subSamp
                    Case SubSampling.Sampling_4_2_0 ' 420
                        Using stream As New MemoryStream
                            Dim iciCodec As New JpegBitmapEncoder
                            ' JpegBitmapEncoder accepts QualityLevel only from 1 to 100, so a 0,
                            ' or a value above 100, that passes the check above throws here.
                            iciCodec.QualityLevel = lQual
                            ' The source is wrapped as a single frame, and the encoder writes
                            ' exactly that frame to the stream.
                            iciCodec.Frames.Add(BitmapFrame.Create(bSrc))
                            iciCodec.Save(stream)
                            ' Convert to a Vaild JPEG:
                            Create(New Binary(stream.ToArray, "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                            stream.Close()
                        End Using
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_4_4, SubSampling.Sampling_4_2_2
                        ' lQual is already an Integer here, so it is passed without the CInt that
                        ' the Bitmap overload needs.
                        JPEGEncoder.EncodeImage(bSrc, lQual, Me, IsThumbnail)
                        ' Get Image Subsamples:
                        _SubSampling = SubSampling.Sampling_4_4_4
                        Dim oMarkerSearch As New MarkerNameFilter("SOF")
                        Dim i As Integer = mv_aMarkers.FindIndex(AddressOf oMarkerSearch.SearchTile)
                        If i >= 0 Then
                            mv_oSOF = New SOFx(mv_aMarkers(i).Marker, mv_aMarkers(i).Data)
                            _SubSampling = mv_oSOF.YSampling
                            mv_bInit = True
                        End If
                        oMarkerSearch = Nothing
                    Case Else
                        Throw New NotSupportedException(String.Format(_Resources(0), subSamp.ToString.Substring(9, 5).Replace("_"c, ":"c)))
                End Select
            Case eJPEGCodec.JPEGTurbo
                Select Case subSamp
                    Case SubSampling.Sampling_4_2_0 ' 420
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        ' This passes Quality rather than lQual; both hold the same value after
                        ' the assignment at the top.
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_420, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_2_2 ' 422
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_422, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_4_4 ' 444
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_444, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case SubSampling.Sampling_4_4_0 ' 440
                        Dim oCodec As JPEGDLL = JPEGDLL.CreateInstance()
                        Dim sMessage As String = Nothing
                        Create(New Binary(oCodec.Compress(bSrc, CInt(Quality), JPEGDLL.TJSamp.SubSampling_440, sMessage), "[unreadable 2]", "[unreadable 1]", BinaryCharSet.Default, -1))
                        If IsThumbnail Then ConvertToThumbnail()

                    Case Else
                        Throw New NotSupportedException(String.Format(_Resources(0), subSamp.ToString.Substring(9, 5).Replace("_"c, ":"c)))
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Wraps bytes that are already encoded, without re-encoding; the quality and subsampling
    ''' arguments of the image constructors do not apply, and no quality is assigned here.
    ''' </summary>
    Public Sub New(bins As Byte())
        Create(New Binary(bins, Nothing, "", BinaryCharSet.Default, -1))
    End Sub

    ''' <summary>
    ''' Takes a prepared Binary directly, so the caller chooses the name and charset values that the
    ''' Byte() overload fills in itself.
    ''' </summary>
    Public Sub New(bins As Binary)
        Create(bins)
    End Sub

    ''' <summary>
    ''' Indexes the shared resource array by the ResourceIndex value, so each member must map to a
    ''' valid position in _Resources; an index past the end throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function ResourceString(index As ResourceIndex) As String
        Return _Resources(index)
    End Function

End Class
End Namespace
