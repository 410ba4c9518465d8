Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows
Imports WPFMedia = System.Windows.Media
Imports WPFMediaImaging = System.Windows.Media.Imaging
Imports WPFMediaAnimation = System.Windows.Media.Animation

Imports RenraRia.Localization

Namespace RenraRia.Picture
    ''' <summary>
    ''' JPEG Header:
    ''' The first marker of JPEG data will be called SOI (Start Of Image) which contains JPEG Header information.
    ''' After the SOI marker, the following markers appear in the order listed, optional = o , required = r
    ''' marker segment (appears in the order listed) 
    ''' Designation  Marker Name                          Identifier         TEM
    ''' r          Start of Image (SOI)                 hexadecimal FFD8
    ''' o          Start of Frame (SOF)                 hexadecimal FFC0
    ''' o          Huffman Table (DHT)                  hexadecimal FFC4
    ''' r          Quantization Table (DQT)             hexadecimal FFDB
    ''' 
    ''' This information is mostly for the decoder because encoders can send only necessary information, while the decoders need to
    ''' set up some values, and make sure the file is complete. 
    ''' In baseline JPEG, there will be exactly one SOF marker, which is the Start of Frame, that contains image width and height, bits per 
    '''pixel, number of components (color models), and sampling amount for vertical and horizontal information about each component.
    '''The DHT is the Huffman Table marker, which is divided into categories, AC/DC components, using luminance or chrominance quantization.
    '''The DQT or Quantization Table stores the information about luminance (brightness) and 
    ''' chrominance (color) data to be able to reconstruct color model to make the image bigger
    '''In progressive JPEG, there will be two extra markers, Arithmetic Table and Progressive Scan Header (SOS)
    '''The Progressive Scan Header or SOS is in both Baseline and progressive JPEG mode because it 
    ''' tells how many components are encoded in each scan. It lists the number of components to be 
    ''' interleaved, and defines the component id, DC/AC entropy table (from DHT), and also defines the first and last coefficients included in each scan
    ''' 
    ''' Baseline JPEG Data (JPEG file):
    ''' The following is fine if the encoder displays the image from top to bottom.Something that viewers need to know about the JPEG image is 
    ''' the order of how to display the content. Baseline JPEG encoder will save the data as each image is scanned from top to bottom, 
    ''' while progressive JPEG encoder saves a few scans in varying detail depending on the optimization. There will be only 1 scan if it is 
    ''' a baseline JPEG, while there can be built one scan, or many scans for progressive JPEG. The Start of Scan or ID is also a marker that 
    ''' does not have its length field to contain information about the size of the data so, they must contain stuffed 0x00 bytes (FF00 instead of FF). 
    ''' When we see FF bytes, that means these are markers, while FF00 means the last FF is data instead of a marker. 
    ''' The existence of 0x00 byte would help define the end of data from the start of the next marker.
    ''' In progressive JPEG, the decoder needs more than one scan to bring out the top level detail sooner, while the previous scan provides less detailed version of the image. 
    ''' The best strategy is to save the luminance information immediately so the decoder can display the image in gray scale then save the color information. Decoder 
    ''' can also combine with other components for image display or printing.
    ''' Progressive JPEGs provide two different scan order methods.
    '''     -Spectral selection,
    '''         Spectral Selection is for creating different scans for different frequencies (speed). In order to use spectral selection to save a progressive 
    '''         JPEG, the JPEG file needs to be converted from RGB color space to YCbCr chrominance color space because this will help display the image effectively. YCbCr or Luminance color space 
    '''         will allow the encoders to display the high frequency (brightness(luma) information) first so the viewers can see a readable version of the image immediately.
    '''     -Successive Approximation.
    '''There are different variations of the Successive Approximation method encoders can make scans grouped by frequency ranges, bit position resolutions, or color components. 
    '''Successive Approximation starts with sending the information that is visible but not blocky, then the decoder allows us to see the rest of the image once all the pieces are sent. 
    ''' </summary>
    Partial Public Class JPEG
        Implements MetaPicture, ILocalizationResource

        Public Function BitsPerPixel(Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
            Return 24
        End Function

        Public Shared Function SupportedPixelFormats() As PixelFormat()
            Dim Formats(0) As PixelFormat
            Formats(0) = PixelFormat.Format24bppRgb
            Return Formats
        End Function

        Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
            Return RenraRia.Picture.SupportedFeatures.GDIPlus Or RenraRia.Picture.SupportedFeatures.BitmapSource Or RenraRia.Picture.SupportedFeatures.DPI Or RenraRia.Picture.SupportedFeatures.ICC Or RenraRia.Picture.SupportedFeatures.Exif Or RenraRia.Picture.SupportedFeatures.IPTCIIM Or RenraRia.Picture.SupportedFeatures.XMP Or RenraRia.Picture.SupportedFeatures.Comment Or RenraRia.Picture.SupportedFeatures.Structure
        End Function

        Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
            Return RenraRia.Picture.SupportedFeatures.GDIPlus
        End Function

        Public Property UseEXIF3UTFTagTypes As Boolean
            Get
                Return _UseEXIF3UTFTagTypes
            End Get
            Set(value As Boolean)
                _UseEXIF3UTFTagTypes = value
                If _Tiff IsNot Nothing Then
                    _Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                End If
            End Set
        End Property

        Public Class JPSMarker
            Public Enum JPSType As Byte
                SingleImage = 0
                StereoImage = 1
            End Enum

            Public Enum LayoutView As Byte
                NotUsable = 0
                Interleaved = 1
                SideBySide = 2
                OverUnder = 3
                Anaglyph = 4
            End Enum

            Public Enum DisplayView As Byte
                BothEyes = 0
                LeftEye = 1
                RightEye = 2
                NotUseable = 255
            End Enum

            Public Enum ImageArrangement As Byte
                ParallelView = 1
                Crossview = 0
                TopIsRightEye = 0
                TopIsLeftEye = 1
                NotUsable = 255
            End Enum

            Private Shared _App As String = String.Concat(My.Application.Info.ProductName, "!", My.Application.Info.Version.ToString())

            Private _Data As Binary
            Private _Comments As New List(Of String)

            Public Sub New()
                _Data = New Binary("JPS" & New String(ControlChars.NullChar, 4), "MM", "JPS", BinaryCharSet.Default, -1)
                _Comments.Add(_App)
            End Sub

            Public Sub New(Data As Binary)
                _Data = Data

                If _Data Is Nothing Then
                    _Data = New Binary("JPS" & New String(ControlChars.NullChar, 4), "MM", "JPS", BinaryCharSet.Default, -1)
                    _Comments.Add(_App)
                End If

                If _Data.Count < 14 Then
                    _Data.Resize(14)
                End If

                _Data.ByteOrder = "MM"
                Dim I As Integer = 8
                Dim L As UShort = 6   'default length of first entry for Descriptor
                Dim U As UShort = _Data.getUShort(I)
                Select Case U
                    Case 4   'This is the length of the first entry in the JPS marker - the Descriptor element
                        _Data.setUShort(I, L)
                        I += L
                        Do While _Data.Count >= I + 2
                            L = _Data.getUShort(I)
                            L += 2
                            If _Data.Count < I + L Then
                                Exit Do
                            End If
                            _Data.setUShort(I, L)
                            I += L
                        Loop
                End Select

                'after setting the JPS Marker data, read any embedded Comment blocks
                I = 14
                Do While _Data.Count > I + 2
                    L = _Data.getUShort(I)
                    If L < 2 Then
                        Exit Do
                    End If
                    If _Data.Count >= I + L Then
                        _Comments.Add(_Data.getString(I + 2, L - 2))
                    End If
                    I += L
                Loop

            End Sub

            'JPSPack = [JPS][Length]["_JPS(4 bytes)"]
            'So for JPSHDR_JPS Marker: [JPS] + Length(4 or this package length) + ["_JPS"] = 2D 00 5F 4A 50 53
            Public Property Descriptor As UInteger
                Get    '_JPS string is found at position = 8
                    Return _Data.getUInteger(8)                 '... and the 4 byte _JPS value follows at position = 8 bytes: 5F 4A 50 53
                End Get
                Set(value As UInteger)
                    _Data.setUShort(6, 6)                       'Set the JPSPack length here = 6 because "_JPS" is 4 bytes long
                    _Data.setUInteger(8, value)                 '... and the 4 byte _JPS value follows at index = 8 bytes: 5F 4A 50 53
                End Set
            End Property

            Public Property Type As JPSType
                Get
                    Return _Data.getByte(13)
                End Get
                Set(value As JPSType)
                    _Data.setByte(13, value)
                End Set
            End Property

            Public Property Display As DisplayView
                Get
                    Select Case _Data.getByte(13)
                        Case JPSType.SingleImage
                            Return _Data.getByte(12)
                    End Select

                    Return DisplayView.NotUseable

                End Get
                Set(value As DisplayView)
                    If value = DisplayView.NotUseable Then
                        Exit Property
                    End If

                    Select Case _Data.getByte(13)
                        Case JPSType.SingleImage
                            _Data.setByte(12, value)
                    End Select
                End Set
            End Property

            Public Property HalfWidth As Boolean
                Get
                    Return (_Data.getByte(11) And 2) <> 0
                End Get
                Set(value As Boolean)
                    If value Then
                        _Data.setByte(11, _Data.getByte(11) Or 2)
                    Else
                        _Data.setByte(11, _Data.getByte(11) And (Not 2))
                    End If
                End Set
            End Property

            Public Property HalfHeight As Boolean
                Get
                    Return (_Data.getByte(11) And 1) <> 0
                End Get
                Set(value As Boolean)
                    If value Then
                        _Data.setByte(11, _Data.getByte(11) Or 1)
                    Else
                        _Data.setByte(11, _Data.getByte(11) And (Not 1))
                    End If
                End Set
            End Property

            Public Property Layout As LayoutView
                Get
                    Select Case _Data.getByte(13)
                        Case JPSType.StereoImage
                            Return _Data.getByte(12)
                    End Select

                    Return LayoutView.NotUsable

                End Get
                Set(value As LayoutView)
                    If value = LayoutView.NotUsable Then
                        Exit Property
                    End If

                    Select Case _Data.getByte(13)
                        Case JPSType.StereoImage
                            _Data.setByte(12, value)
                    End Select
                End Set
            End Property

            Public Property Separation As Byte      'Separation value ignored for Interleaved Layout
                Get
                    Return _Data.getByte(10)
                End Get
                Set(value As Byte)
                    Select Case Layout
                        Case LayoutView.SideBySide, LayoutView.OverUnder
                            _Data.setByte(10, value)
                        Case Else
                            _Data.setByte(10, 0)
                    End Select
                End Set
            End Property

            Public Property AnaglyphRedEyeSide As DisplayView
                Get
                    Select Case Layout
                        Case LayoutView.Anaglyph
                            Select Case _Data.getByte(11) >> 2 And &H1
                                Case DisplayView.LeftEye : Return DisplayView.LeftEye
                                Case DisplayView.BothEyes : Return DisplayView.RightEye
                            End Select
                    End Select

                    Return DisplayView.NotUseable
                End Get
                Set(value As DisplayView)
                    Select Case value
                        Case DisplayView.LeftEye   'Left view will be displayed in red
                            _Data.setByte(11, _Data.getByte(11) Or (1 << 2))
                        Case DisplayView.RightEye   'Right view will be displayed in red
                            _Data.setByte(11, _Data.getByte(11) And Not (1 << 2))
                    End Select
                End Set
            End Property

            Public ReadOnly Property ArrangementString As String
                Get
                    Dim I As ImageArrangement = _Data.getByte(11) >> 2 And &H1

                    Select Case Layout
                        Case LayoutView.SideBySide
                            Select Case I
                                Case ImageArrangement.ParallelView : Return Attributes(GetType(SideBySideArrangementParallel)).Description
                                Case ImageArrangement.Crossview : Return Attributes(GetType(SideBySideArrangementCrossview)).Description
                            End Select
                        Case LayoutView.OverUnder
                            Select Case I
                                Case ImageArrangement.ParallelView : Return Attributes(GetType(OverUnderArrangementParallel)).Description
                                Case ImageArrangement.Crossview : Return Attributes(GetType(OverUnderArrangementCrossview)).Description
                            End Select
                    End Select

                    Return Attributes(GetType(InterleavedArrangement)).Description
                End Get
            End Property

            Public Property Arrangement As ImageArrangement
                Get
                    Select Case Layout
                        Case LayoutView.SideBySide, LayoutView.OverUnder
                            Return _Data.getByte(11) >> 2 And &H1
                    End Select

                    Return ImageArrangement.NotUsable

                End Get
                Set(value As ImageArrangement)
                    Select Case Layout
                        Case LayoutView.SideBySide, LayoutView.OverUnder
                            Select Case value
                                Case ImageArrangement.ParallelView  ' Original = 1, Same as ImageArrangement.TopIsLeftEye
                                    _Data.setByte(11, _Data.getByte(11) Or (1 << 2))
                                Case ImageArrangement.Crossview  '0 bit - Same as ImageArrangement.TopIsRightEye
                                    _Data.setByte(11, _Data.getByte(11) And (Not 1 << 2))
                                Case ImageArrangement.NotUsable
                                Case Else
                            End Select
                    End Select
                End Set
            End Property

            Public Property Comment(Optional Index As Integer = 0) As String
                Get
                    If Index >= _Comments.Count Then
                        Return Nothing
                    End If

                    Return _Comments(Index)
                End Get
                Set(value As String)
                    If Index = -1 Then
                        Exit Property
                    End If

                    If Index < 0 Or Index >= _Comments.Count Then
                        If Index <> _Comments.Count Then
                            Throw New IndexOutOfRangeException(IxteRio.StrJPEGNewCommentIndexInfo)
                        End If

                        If value IsNot Nothing Then
                            _Comments.Add(value)
                        End If
                    Else
                        If value Is Nothing Then
                            _Comments.RemoveAt(Index)
                            Exit Property
                        End If

                        _Comments(Index) = value
                    End If
                End Set
            End Property

            Public ReadOnly Property CommentCount As Integer
                Get
                    Return _Comments.Count
                End Get
            End Property

            Public Function Data() As Binary
                Dim I As Integer = 14

                For J As Integer = 0 To _Comments.Count - 1
                    I += _Comments(J).Length + 2
                Next

                _Data.Resize(I)
                I = 14

                Dim S As String
                Dim L As Integer
                For J As Integer = 0 To _Comments.Count - 1
                    S = _Comments(J)
                    L = S.Length + 2
                    _Data.setUShort(I, L)
                    _Data.setString(I + 2, S.ToString, -1)
                    I += L
                    S = Nothing
                Next

                Return _Data

            End Function

        End Class

        Public Class StimFunctions
            Public Enum ImageArrangement As Byte
                ParallelView = 0
                Crossview = 1
            End Enum

            Public Enum ViewPointImage As Byte
                LeftViewPointImage = 0
                RightViewPointImage = 1
            End Enum

            Public Shared Function TagTransLate(Tag As StimTag) As ExifTag
                Return CType(Tag, ExifTag)
            End Function

            Public Shared Function TagType(Tag As StimTag) As TIFF_IFDType
                Select Case Tag
                    Case StimTag.StimVersion
                        Return TIFF_IFDType.BYTE
                    Case StimTag.ApplicationData
                        Return TIFF_IFDType.UNDEFINED
                    Case StimTag.ImageArrangement
                        Return TIFF_IFDType.BYTE
                    Case StimTag.ImageRotation
                        Return TIFF_IFDType.BYTE
                    Case StimTag.ScalingFactor
                        Return TIFF_IFDType.RATIONAL
                    Case StimTag.CropSizeX
                        Return TIFF_IFDType.LONG
                    Case StimTag.CropSizeY
                        Return TIFF_IFDType.LONG
                    Case StimTag.CropOffsetX
                        Return TIFF_IFDType.UNDEFINED
                    Case StimTag.CropOffsetY
                        Return TIFF_IFDType.UNDEFINED
                    Case StimTag.ViewType
                        Return TIFF_IFDType.BYTE
                    Case StimTag.RepresentativeImage
                        Return TIFF_IFDType.BYTE
                    Case StimTag.ConvergenceBaseImage
                        Return TIFF_IFDType.BYTE
                    Case StimTag.AssumedDisplaySize
                        Return TIFF_IFDType.LONG
                    Case StimTag.AssumedViewDistance
                        Return TIFF_IFDType.LONG
                    Case StimTag.RepresentativeDisparityNear
                        Return TIFF_IFDType.SLONG
                    Case StimTag.RepresentativeDisparityFar
                        Return TIFF_IFDType.SLONG
                    Case StimTag.InitialDisplayEffect
                        Return TIFF_IFDType.BYTE
                    Case StimTag.ConvergenceDistance
                        Return TIFF_IFDType.LONG
                    Case StimTag.CameraArrangementInterval
                        Return TIFF_IFDType.LONG
                    Case StimTag.ShootingCount
                        Return TIFF_IFDType.BYTE
                End Select

                Return TIFF_IFDType.Unknown

            End Function
            Public Shared Function CreateTag(Tag As StimTag) As IFDTag
                Return New IFDTag(CType(Tag, ExifTag), Nothing, Nothing, Nothing, TagType(Tag))
            End Function

            Public Shared Function CreateTag(Tag As StimTag, Value As Object) As IFDTag
                Return New IFDTag(CType(Tag, ExifTag), Value, Nothing, Nothing, TagType(Tag))
            End Function
        End Class

        Protected Class MarkerNameFilter
            Public Name As String = "ffffe2"

            Public Sub New()
            End Sub

            Public Sub New(Name As String)
                Me.Name = Name
            End Sub

            Public Function SearchExact(Marker As JPEGMarker) As Boolean
                Return String.Compare(Marker.Name, Name) = 0
            End Function

            Public Function SearchTile(Marker As JPEGMarker) As Boolean
                Return Marker.Name.Contains(Name)
            End Function
        End Class

        Private Class MarkerFilter
            Public Marker As JPEG_Marker

            Public ToMarker As JPEG_Marker

            Public Sub New()

            End Sub

            Public Sub New(Marker As JPEG_Marker)
                Me.Marker = Marker
            End Sub

            Public Sub New(Marker As JPEG_Marker, ToMarker As JPEG_Marker)
                Me.Marker = Marker
                Me.ToMarker = ToMarker
            End Sub

            Public Function Search(Marker As JPEGMarker) As Boolean
                Return Marker.Marker.Equals(Me.Marker)
            End Function

            Public Function SearchBetween(Marker As JPEGMarker) As Boolean
                Select Case CByte(Marker.Marker)
                    Case Is < CByte(Me.Marker) : Return False
                    Case Is > CByte(ToMarker) : Return False
                End Select

                Return True
            End Function
        End Class

        Public Enum MPOStructureType
            [Nothing] = 0
            Main = 1
            [Property] = 2
        End Enum

        Public Enum MPOThumbnailType
            Any = 0
            VGA = 1
            FullHD = 2
        End Enum

        Public Enum ResourceIndex
            NoSubSampling = 0
            NoJPEG = 1
            FirstDataByte = 2
            NoMarker = 3
            NoMarkerEOF = 4
            NoValidMarker = 5
            StructureErrorSearchMarker = 6
            SOSNotFound = 7
            NoEOI = 8
            EmptyStream = 9
            MarkerNotExist = 10
            MarkerSizeTooBig = 11
            ICCDataBlockMissing = 12
            DataIncomplete = 13
            ICCDataSizeNotCorrect = 14
            JPEGStreamBroken = 15
            Unknown = 16
            InCorrect8BIMTagName = 17
            NoThumbnail = 18
            UnknownTag = 19
            StructureApp12Group = 20
            StructureApp12Groups = 21
            StructureApp12Slice = 22
            StructureApp12Slices = 23
            StructureApp13 = 24
            StructureApp13Items = 25
            StructureApp13Item = 26
            StructureApp13ItemLen = 27
            StructureApp13Type = 28
            StructureApp13Array = 29
            StructureApp13Boolean = 30
            StructureApp13BooleanTrue = 31
            StructureApp13BooleanFalse = 32
            StructureApp13AntiAliase = 33
            StructureApp13CSpaceDI = 34
            StructureApp13CSpaceDI_0 = 35
            StructureApp13CSpaceDI_1 = 36
            StructureApp13CSpaceDI_2 = 37
            StructureApp13CSpaceDI_3 = 38
            StructureApp13ClippingPath = 39
            StructureApp13DisplayInfoOld = 40
            StructureApp13FullProgressive = 41
            StructureApp13IDForDocSet = 42
            StructureApp13IPTC = 43
            StructureApp13ISGroupCT = 44
            StructureApp13ISGroupID = 45
            StructureApp13ISImgSize = 46
            StructureApp13ISNumGroups = 47
            StructureApp13ISSliceGroup = 48
            StructureApp13ISSliceSize = 49
            StructureApp13ISVersion = 50
            StructureApp13PathInfo = 51
            StructureApp13PathName = 52
            StructureApp13PathNumber = 53
            StructureApp13PathSelector = 54
            StructureApp13Rectangle = 55
            StructureApp13Rectangle_0 = 56
            StructureApp13Rectangle_2 = 57
            StructureApp13Stamp = 58
            StructureApp13ThumResource = 59
            StructureApp13VersionNr = 60
        End Enum

        Public Enum RotateDegrees
            Rotate_0 = 0
            Rotate_90 = 90
            Rotate_180 = 180
            Rotate_270 = 270
            ' Names under which other parts of the program call the same values
            None = Rotate_0
            _0 = Rotate_0
            Degrees90 = Rotate_90
            _90 = Rotate_90
            Degrees180 = Rotate_180
            Degrees270 = Rotate_270
            _270 = Rotate_270
        End Enum

        Public Enum ThumbCreate
            Allways = 0
            IfNotExist = 1
            ' Names under which other parts of the program call the same values
            PostEdit = IfNotExist
            ThumbAuto = IfNotExist
        End Enum

        Public Enum eJPEGCodec
            DotNet = 0
            JPEGTurbo = 1
            ' Names under which other parts of the program call the same values
            Internal = DotNet
        End Enum

    End Class
End Namespace
