' Models the segments of a JPEG file and decodes two kinds of segment payload. JPEGMarker pairs a
' marker kind with its payload Binary. From the marker kind it derives the length-field value, the
' total byte size, a display name and a sort rank. SOFx reads frame-header fields from a
' start-of-frame payload, given either as a Binary or as a byte array plus an offset. App0 parses
' a JFIF or JFXX APP0 payload into public fields, and its Data and Length functions rebuild a
' payload from those fields, so the two functions must agree on every layout.
Namespace RenraRia.Picture
    ''' <summary>
    ''' Class providing access to the segments found within a JPEG file.
    ''' </summary>
    <DebuggerDisplay("JPEGMarker({Name}): Size={Length}")>
    Public Class JPEGMarker
        <DebuggerDisplay("Marker: {Marker.ToString}")>
        Public Marker As JPEG_Marker

        ''' <summary>
        ''' Payload bytes only, without the two marker bytes or the two-byte length field; Length
        ''' and Size add those back according to the marker kind.
        ''' </summary>
        Protected mv_oData As Binary

        Friend TemporaryOffset As Integer

        ''' <summary>
        ''' Produces an empty DATA segment, for which Length and Size both equal the payload count,
        ''' here 0.
        ''' </summary>
        Public Sub New()
            mv_oData = New Binary
            Marker = JPEG_Marker.DATA
        End Sub

        ''' <summary>
        ''' Stores the arguments as given with no check, so a Nothing Data makes Length and Size
        ''' fail for every marker except SOI and EOI, which never read the payload.
        ''' </summary>
        Public Sub New(ByVal mkr As JPEG_Marker, ByVal Data As Binary)
            mv_oData = Data
            Marker = mkr
        End Sub

        ''' <summary>Gets the data contained by the segment marker.</summary>
        Public Overridable Property Data As Binary
            Get
                Return mv_oData
            End Get
            Set(ByVal value As Binary)
                mv_oData = value
            End Set
        End Property

        ''' <summary>Gets the byte length of the segment (length field+data).</summary>
        Public Overridable ReadOnly Property Length As Integer
            Get
                ' A JPEG length field counts its own two bytes plus the payload, so a 14-byte
                ' payload gives 16. DATA bytes have no length field and count as themselves, and
                ' SOI and EOI carry no length field at all, so they give 0.
                Select Case Marker
                    Case JPEG_Marker.DATA
                        Return mv_oData.Count
                    Case JPEG_Marker.SOI, JPEG_Marker.EOI
                        Return 0
                    Case Else
                        Return mv_oData.Count + 2
                End Select
            End Get
        End Property

        ''' <summary>Gets the byte size of the segment (marker+length field+data).</summary>
        Public Overridable ReadOnly Property Size As Integer
            Get
                ' Size adds the two marker bytes on top of Length, so a 14-byte payload gives 18.
                ' SOI and EOI consist of the bare two-byte marker.
                Select Case Marker
                    Case JPEG_Marker.DATA
                        Return mv_oData.Count
                    Case JPEG_Marker.SOI, JPEG_Marker.EOI
                        Return 2
                    Case Else
                        Return mv_oData.Count + 4
                End Select
            End Get
        End Property

        ''' <summary>Gets the marker name.</summary>
        Public ReadOnly Property Name As String
            Get
                ' DATA is spelled out here, and every other marker uses its enum name.
                Select Case Marker
                    Case JPEG_Marker.DATA
                        Return "DATA"
                    Case Else
                        Return Marker.ToString
                End Select
            End Get
        End Property

        ''' <summary>Gets the marker order.</summary>
        Public ReadOnly Property Ordnung As Integer
            Get
                ' Sorting ascending by this rank puts SOI (0) first, then APP0 to APP15 (1 to 16),
                ' COM (17), DQT (18) and unknown markers (19). The SOF and DHT group follows (20
                ' to 34), then SOS (36), DATA (37) and EOI (38) last. SOF0 and DRI both rank 20,
                ' so their relative order depends on the sort used, and DHT (24) falls between
                ' SOF3 and SOF5.
                Select Case Marker
                    Case JPEG_Marker.DATA
                        Return 37
                    Case JPEG_Marker.SOF0
                        Return 20
                    Case JPEG_Marker.SOF1
                        Return 21
                    Case JPEG_Marker.SOF2
                        Return 22
                    Case JPEG_Marker.SOF3
                        Return 23
                    Case JPEG_Marker.DHT
                        Return 24
                    Case JPEG_Marker.SOF5
                        Return 25
                    Case JPEG_Marker.SOF6
                        Return 26
                    Case JPEG_Marker.SOF7
                        Return 27
                    Case JPEG_Marker.SOF8
                        Return 28
                    Case JPEG_Marker.SOF9
                        Return 29
                    Case JPEG_Marker.SOF10
                        Return 30
                    Case JPEG_Marker.SOF11
                        Return 31
                    Case JPEG_Marker.SOF13
                        Return 32
                    Case JPEG_Marker.SOF14
                        Return 33
                    Case JPEG_Marker.SOF15
                        Return 34
                    Case JPEG_Marker.SOS
                        Return 36
                    Case JPEG_Marker.DQT
                        Return 18
                    Case JPEG_Marker.SOI
                        Return 0
                    Case JPEG_Marker.DRI
                        Return 20
                    Case JPEG_Marker.EOI
                        Return 38
                    Case JPEG_Marker.APP0
                        Return 1
                    Case JPEG_Marker.APP1
                        Return 2
                    Case JPEG_Marker.APP2
                        Return 3
                    Case JPEG_Marker.APP3
                        Return 4
                    Case JPEG_Marker.APP4
                        Return 5
                    Case JPEG_Marker.APP5
                        Return 6
                    Case JPEG_Marker.APP6
                        Return 7
                    Case JPEG_Marker.APP7
                        Return 8
                    Case JPEG_Marker.APP8
                        Return 9
                    Case JPEG_Marker.APP9
                        Return 10
                    Case JPEG_Marker.APP10
                        Return 11
                    Case JPEG_Marker.APP11
                        Return 12
                    Case JPEG_Marker.APP12
                        Return 13
                    Case JPEG_Marker.APP13
                        Return 14
                    Case JPEG_Marker.APP14
                        Return 15
                    Case JPEG_Marker.APP15
                        Return 16
                    Case JPEG_Marker.COM
                        Return 17
                    Case Else           ' /* Unknown marker */
                        Return 19
                End Select
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Provides details of the JPEG_SOFx markers.
    ''' </summary>
    Public Class SOFx
        ''' <summary>
        ''' Holds the SOFn marker that introduced the frame. CompressionName maps it to a process
        ''' name.
        ''' </summary>
        Public Compression As JPEG_Marker
        ''' <summary>Bits per sample</summary>
        Public DataPrecision As Byte
        Public Width As UInt16
        Public Height As UInt16
        ''' <summary>Components (1=Grayscale, 3=RGB, 4=CMYK)</summary>
        Public Components As Byte
        ''' <summary>Sub-sampling ratio for Y (/CMYK)</summary>
        Public YSampling As SubSampling
        ''' <summary>Sub-sampling ratio for Cb (/CMYK)</summary>
        Public CbSampling As SubSampling
        ''' <summary>Sub-sampling ratio for Cr (/CMYK)</summary>
        Public CrSampling As SubSampling

        ''' <summary>
        ''' Frame payload layout: byte 0 is precision, bytes 1 and 2 are height, bytes 3 and 4 are
        ''' width, and byte 5 is the component count. After that come three bytes per component (id,
        ''' sampling, table), so the sampling bytes sit at 7, 10 and 13. For example, a 3-component
        ''' frame reads all three, while a grayscale frame reads only byte 7. This constructor does
        ''' not set bdata.ByteOrder. An empty payload leaves every field, including Compression, at
        ''' its default.
        ''' </summary>
        Public Sub New(ByVal Compression As JPEG_Marker, ByVal bdata As Binary)
            If bdata.Count > 0 Then
                Me.Compression = Compression
                DataPrecision = bdata.getByte(0)
                ' Height precedes width in the frame header, so height is read from offset 1 and
                ' width from offset 3.
                Height = bdata.getUShort(1)
                Width = bdata.getUShort(3)
                Components = bdata.getByte(5)
                YSampling = CType(bdata.getByte(7), SubSampling)
                If Components > 1 Then
                    CbSampling = CType(bdata.getByte(10), SubSampling)
                End If
                If Components > 2 Then
                    CrSampling = CType(bdata.getByte(13), SubSampling)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same layout as the Binary constructor, read from the array starting at index. Any
        ''' exception, such as an index past the end of a truncated array, is swallowed. Fields read
        ''' before the failure keep their values, and the rest stay at their defaults.
        ''' </summary>
        Public Sub New(ByVal Compression As JPEG_Marker, ByVal data As Byte(), ByVal index As Integer)
            Try
                Dim cv As New MConvert

                Me.Compression = Compression
                DataPrecision = data(index)
                Height = cv.getUShort(data, index + 1)
                Width = cv.getUShort(data, index + 3)
                Components = data(index + 5)
                YSampling = CType(data(index + 7), SubSampling)
                If Components > 1 Then
                    CbSampling = CType(data(index + 10), SubSampling)
                End If
                If Components > 2 Then
                    CrSampling = CType(data(index + 13), SubSampling)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Only the first component's sampling byte is consulted, and Cb and Cr are ignored. A byte
        ''' matching none of the listed cases is printed as hex between H and V. Because
        ''' ToString("X") adds no leading zero, a value below 16 yields a single digit.
        ''' </summary>
        Public Function Sampling() As String
            Select Case YSampling
                Case SubSampling.Sampling_4_4_4
                    Return "4:4:4"
                Case SubSampling.Sampling_4_4_0
                    Return "4:4:0"
                Case SubSampling.Sampling_4_4_1
                    Return "4:4:1"
                Case SubSampling.Sampling_4_2_2
                    Return "4:2:2"
                Case SubSampling.Sampling_4_2_0
                    Return "4:2:0"
                Case SubSampling.Sampling_4_2_1
                    Return "4:2:1"
                Case SubSampling.Sampling_4_1_1
                    Return "4:1:1"
                Case SubSampling.Sampling_4_1_0
                    Return "4:1:0"
                Case Else
                    Return "H" + CByte(YSampling).ToString("X") + "V"
            End Select
        End Function

        ''' <summary>
        ''' The SOF markers each map to a process name, while DHT, DAC and any other marker fall
        ''' back to the shared Unknown resource string.
        ''' </summary>
        Public Function CompressionName() As String
            Select Case Compression
                Case JPEG_Marker.SOF0 : Return "Baseline DCT"
                Case JPEG_Marker.SOF1 : Return "Extended sequential DCT"
                Case JPEG_Marker.SOF2 : Return "Progressive DCT"
                Case JPEG_Marker.SOF3 : Return "Lossless"
                Case JPEG_Marker.SOF5 : Return "Differential sequential DCT"
                Case JPEG_Marker.SOF6 : Return "Differential progressive DCT"
                Case JPEG_Marker.SOF7 : Return "Differential lossless"
                Case JPEG_Marker.SOF8 : Return "Reserved"
                Case JPEG_Marker.SOF9 : Return "Extended sequential DCT"
                Case JPEG_Marker.SOF10 : Return "Progressive DCT"
                Case JPEG_Marker.SOF11 : Return "Reserved"
                Case JPEG_Marker.SOF13 : Return "Differential sequential DCT"
                Case JPEG_Marker.SOF14 : Return "Differential progressive DCT"
                Case JPEG_Marker.SOF15 : Return "Differential lossless"
                Case JPEG_Marker.DHT, JPEG_Marker.DAC : Return JPEG.ResourceString(JPEG.ResourceIndex.Unknown)
                Case Else                   ' /* Unknown marker */
                    Return JPEG.ResourceString(JPEG.ResourceIndex.Unknown)
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Provides details of the APP0 markers.
    ''' </summary>
    Public Class App0

        ''' <summary>
        ''' Values of byte 5 in a JFXX payload. StandardRGB (0) is also the default of
        ''' ExtensionCode, and in Data and Length it selects the plain JFIF layout.
        ''' </summary>
        Public Enum eExtensionCode As Byte
            StandardRGB = &H0
            JPEG = &H10
            Palette = &H11
            RGB = &H13
        End Enum

        ''' <summary>
        ''' These defaults describe a JFIF 1.02 header with 1-by-1 density and no thumbnail. They
        ''' are what Data writes when the object is built without a payload.
        ''' </summary>
        Public ID As String = "JFIF"
        ''' <summary>
        ''' Major version. For this specification, set to unsigned binary 1.
        ''' </summary>
        Public VersionMajor As Byte = 1
        ''' <summary>
        ''' Minor version. For JFIF 1.02 this is set to unsigned binary 2.
        ''' </summary>
        Public VersionMinor As Byte = 2
        ''' <summary>
        ''' If 0 = No units, X and Y specify the pixel aspect ratio.
        ''' If 1 = X and Y are dots per inch.
        ''' </summary>
        Public Units As Byte = 1
        ''' <summary>
        ''' The horizontal pixel density.
        ''' </summary>
        Public XResolution As UInt16 = 1
        ''' <summary>
        ''' The vertical pixel density.
        ''' </summary>
        Public YResolution As UInt16 = 1
        ''' <summary>
        ''' The thumbnail dimensions are held as UInt16, but the payload stores each as a single
        ''' byte, and Data writes them back through CByte.
        ''' </summary>
        Public ThumbWidth As UInt16 = 0
        Public ThumbHeight As UInt16 = 0
        ''' <summary>
        ''' Remains Nothing when a payload shorter than 14 bytes is given, since the constructor
        ''' then assigns no branch.
        ''' </summary>
        Public ThumbData As Binary
        Public ExtensionCode As Byte = 0

        ''' <summary>
        ''' The Do While with an unconditional Exit Do runs its body at most once, and only when the
        ''' payload has at least 14 bytes. Setting ByteOrder changes the caller's Binary, so later
        ''' reads by the caller are big-endian too. The identifier is read as a zero-terminated
        ''' ASCII string at offset 0.
        ''' </summary>
        Public Sub New(Optional ByVal bData As Binary = Nothing)
            If bData IsNot Nothing Then
                bData.ByteOrder = ByteOrder.BigEndian
                Do While bData.Count >= 14
                    ID = bData.getASCIIZ(0, 0)
                    Select Case ID
                        Case "JFIF"
                            ' JFIF layout: five identifier bytes including the terminator, version
                            ' at 5 and 6, units at 7, and big-endian densities at 8 to 11.
                            ' Thumbnail width and height follow at 12 and 13, with RGB thumbnail
                            ' pixels from offset 14.
                            VersionMajor = CByte(bData.getByte(5))
                            VersionMinor = CByte(bData.getByte(6))
                            Units = bData.getByte(7)
                            XResolution = bData.getUShort(8)
                            YResolution = bData.getUShort(10)
                            ThumbWidth = CByte(bData.getByte(12))
                            ThumbHeight = CByte(bData.getByte(13))
                            ' Thumbnail data can be greater than 255 bytes.
                            If bData.Count > 14 Then
                                ThumbData = bData.getSubBinary(14, -1, , Nothing)
                            Else
                                ThumbData = New Binary
                            End If
                        ' JFXX layout: five identifier bytes including the terminator, then the
                        ' extension code at offset 5, followed by thumbnail data whose shape
                        ' depends on the code.
                        Case "JFXX"
                            ExtensionCode = bData.getByte(5)
                            Select Case ExtensionCode
                                ' The embedded thumbnail is a complete JPEG starting at offset 6.
                                ' It is parsed with the JPEG class only to learn its dimensions,
                                ' because this layout stores none.
                                Case eExtensionCode.JPEG         ' JPEG thumb.
                                    ThumbData = bData.getSubBinary(6, -1, , Nothing)
                                    Dim jp As New JPEG(ThumbData)
                                    ThumbWidth = jp.Width
                                    ThumbHeight = jp.Height
                                    jp = Nothing
                                Case eExtensionCode.Palette         ' Palette thumb.
                                    ThumbWidth = bData.getByte(6)
                                    ThumbHeight = bData.getByte(7)
                                    ThumbData = bData.getSubBinary(8, -1, , Nothing)
                                    ' A palette thumbnail holds 768 palette bytes (256 RGB
                                    ' triples) plus one index byte per pixel, so 16x16 gives 768 +
                                    ' 256 = 1024. Both dimensions came from single bytes, so the
                                    ' product is at most 255 × 255 = 65025 and fits in UInt16.
                                    Dim i As Integer = 768 + CInt(CUShort(ThumbWidth * ThumbHeight))
                                    If ThumbData.Count <> i Then ThumbData.Resize(CUInt(i - 1))
                                Case eExtensionCode.RGB
                                    ThumbWidth = bData.getByte(6)
                                    ThumbHeight = bData.getByte(7)
                                    ThumbData = bData.getSubBinary(8, -1, , Nothing)
                                    ' An RGB thumbnail holds three bytes per pixel, so 16x16 gives
                                    ' 768.
                                    Dim i As Integer = CInt(CUShort(ThumbWidth * ThumbHeight)) * 3
                                    If ThumbData.Count <> i Then ThumbData.Resize(CUInt(i - 1))
                                Case Else
                            End Select
                        Case Else
                    End Select
                    Exit Do
                Loop
            Else
                ' With no payload the defaults stand, and the thumbnail is an empty Binary rather
                ' than Nothing.
                ThumbData = New Binary
            End If
        End Sub

        ''' <summary>
        ''' Allocates exactly Length bytes and then writes fields at the same offsets the
        ''' constructor reads, with a zero byte at offset 4 ending the identifier. For an
        ''' ExtensionCode outside the enum, Length is 0 and nothing is written, so an empty Binary
        ''' is returned.
        ''' </summary>
        Public Function Data() As Binary
            Data = New Binary
            Data.Resize(CUInt(Length))
            Select Case ExtensionCode
                Case eExtensionCode.StandardRGB
                    Data.setString(0, "JFIF", -1)
                    Data.setByte(4, CByte(0))
                    Data.setByte(5, VersionMajor)
                    Data.setByte(6, VersionMinor)
                    Data.setByte(7, Units)
                    Data.setUShort(8, XResolution)
                    Data.setUShort(10, YResolution)
                    Data.setByte(12, CByte(ThumbWidth))
                    Data.setByte(13, CByte(ThumbHeight))
                    ' Pixels are copied only when both dimensions are nonzero. Length then
                    ' reserves width × height × 3 bytes after the 14-byte header, and a 0x0
                    ' thumbnail yields a bare 14-byte payload.
                    If ThumbWidth > 0 AndAlso ThumbHeight > 0 Then
                        Data.setByteArray(14, ThumbData.getByteArray(-1, -1), -1)
                    End If
                ' The JPEG thumbnail is copied whole after the 6-byte header, matching Length's 6
                ' + ThumbData.Count.
                Case eExtensionCode.JPEG
                    Data.setString(0, "JFXX", -1)
                    Data.setByte(4, CByte(0))
                    Data.setByte(5, ExtensionCode)
                    Data.setByteArray(6, ThumbData.getByteArray(-1, -1), -1)
                Case eExtensionCode.Palette
                    Data.setString(0, "JFXX", -1)
                    Data.setByte(4, CByte(0))
                    Data.setByte(5, ExtensionCode)
                    ' The palette and RGB layouts share an 8-byte header, with the dimensions at 6
                    ' and 7 and the data from offset 8.
                    Data.setByte(6, CByte(ThumbWidth))
                    Data.setByte(7, CByte(ThumbHeight))
                    Data.setByteArray(8, ThumbData.getByteArray(-1, -1), -1)
                Case eExtensionCode.RGB
                    Data.setString(0, "JFXX", -1)
                    Data.setByte(4, CByte(0))
                    Data.setByte(5, ExtensionCode)
                    Data.setByte(6, CByte(ThumbWidth))
                    Data.setByte(7, CByte(ThumbHeight))
                    Data.setByteArray(8, ThumbData.getByteArray(-1, -1), -1)
                Case Else
            End Select
        End Function

        ''' <summary>
        ''' Gives the byte count that Data allocates, built from header sizes 14 (JFIF), 6 (JFXX
        ''' JPEG) and 8 (JFXX palette or RGB). For 10x10 thumbnails, StandardRGB gives 14 + 300 =
        ''' 314, Palette gives 8 + 768 + 100 = 876, and RGB gives 8 + 300 = 308.
        ''' </summary>
        Public Function Length() As Integer
            Select Case ExtensionCode
                Case eExtensionCode.StandardRGB
                    Return 14 + CInt(CUShort(ThumbWidth * ThumbHeight)) * 3
                Case eExtensionCode.JPEG
                    Return 6 + ThumbData.Count
                Case eExtensionCode.Palette
                    Return 8 + 768 + CInt(CUShort(ThumbWidth * ThumbHeight))
                Case eExtensionCode.RGB
                    Return 8 + 3 * ThumbWidth * ThumbHeight
                Case Else
                    Return 0
            End Select
        End Function

    End Class

End Namespace
