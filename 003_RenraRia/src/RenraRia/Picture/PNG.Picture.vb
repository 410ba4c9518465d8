Imports System.Drawing.Imaging
Imports System.IO

Namespace RenraRia.Picture
    Partial Public Class PNG
        Implements MetaPicture

#Region "Subclasses"

        ''' <summary>
        ''' Holds a set of chunk names and tells whether a chunk's Name equals one of them, using
        ''' ordinal (case-sensitive) comparison.
        ''' </summary>
        Private Class ChunkNames                               'Fake Array for Comparing
            Private _Name() As String
            ''' <summary>
            ''' A value of -1 means no names are held, so the loop in Compare runs zero times and
            ''' every chunk is rejected.
            ''' </summary>
            Private _UBound As Integer = -1
            Public Sub New(Name As String)
                _Name = New String(0) {Name}
                _UBound = 0
            End Sub
            Public Sub New(ParamArray Name() As String)
                _Name = Name
                ' With an empty ParamArray, GetUpperBound(0) is -1, which gives the same "match
                ' nothing" behaviour as the default.
                _UBound = Name.GetUpperBound(0)
            End Sub
            ''' <summary>
            ''' A missing chunk or a chunk without a name yields False instead of an exception, so
            ''' callers can filter lists that may hold incomplete entries.
            ''' </summary>
            Public Function Compare(ByVal Item As Chunk) As Boolean
                If Item Is Nothing Then Return False
                Dim i As String = Item.Name
                If i Is Nothing Then Return False
                For j As Integer = 0 To _UBound
                    If i.Equals(_Name(j), StringComparison.Ordinal) Then Return True
                Next
                Return False
            End Function
        End Class

        <DebuggerDisplay("PNG.Chunk({_ChunkType}): Length={Length}")>
        Partial Public Class Chunk
            ''' <summary>
            ''' Set by both constructors from OrderOfChunkType, so every chunk gets a position rank
            ''' derived from its type name.
            ''' </summary>
            Protected _Order As Integer = 0
            Private _Parent As PNG
            Private _Dirty As Boolean
            Private _ChunkType As String = Nothing
            Private _ChunkData As Binary = Nothing
            ''' <summary>
            ''' Holds the stored checksum in the parsing constructor, and the computed one in the
            ''' constructor that builds a chunk from scratch.
            ''' </summary>
            Private _CRC As UInteger
            ''' <summary>
            ''' Shared 256-entry lookup table, built once by CreateCRCTable and used by CalculateCRC
            ''' for every chunk.
            ''' </summary>
            Private Shared _CRC_Table As UInteger() = CreateCRCTable()

            Public Property Parent As PNG
                Get
                    Return _Parent
                End Get
                Set(value As PNG)
                    _Parent = value
                End Set
            End Property

            Public Property Dirty As Boolean
                Get
                    Return _Dirty
                End Get
                Set(value As Boolean)
                    _Dirty = value
                End Set
            End Property

            ''' <summary>Create a new PNG.Chunk</summary>
            ''' <param name="ChunkType">The Type of the Chunk, that is four ASCII characters</param>
            ''' <param name="Data">The Data of the Chunk</param>
            Public Sub New(ChunkType As String, Data As Binary, Optional Parent As PNG = Nothing)
                _Parent = Parent
                _ChunkType = ChunkType
                _ChunkData = Data
                ' The checksum is computed here because a chunk built in code has no stored CRC to
                ' read.
                _CRC = CalculateCRC()
                _Order = OrderOfChunkType(_ChunkType)
            End Sub

            ''' <summary>Parses a Binary object for a PNG.Chunk</summary>
            Public Sub New(DataObj As Binary, ByRef offset As Integer, Parent As PNG)
                _Parent = Parent
                ' The layout read here is 4-byte length, 4-byte type, data, then 4-byte CRC, and
                ' offset is advanced past all of it. For example, offset 8 with a 13-byte body
                ' leaves offset at 8+4+4+13+4 = 33, so the caller can loop straight to the next
                ' chunk.
                Dim Length As UInteger = DataObj.getUInteger(offset)
                offset += 4
                _ChunkType = DataObj.getString(offset, 4)
                offset += 4
                ' The comparison is done in Long so that a length near the UInteger maximum cannot
                ' overflow. The body plus its 4 CRC bytes must fit in what remains: with Count 100
                ' and offset 50, the largest accepted length is 46.
                If CLng(Length) > CLng(DataObj.Count) - CLng(offset) - 4L Then
                    Throw New InvalidDataException("PNG chunk length exceeds the available data.")
                End If
                _ChunkData = DataObj.getSubBinary(offset, CInt(Length), StringCipher.Decode("OŌ"), _ChunkType)
                ' CInt cannot overflow here, because the check above bounds Length by the data
                ' count.
                offset += CInt(Length)
                ' The CRC is taken as stored; this constructor does not compare it with the data.
                _CRC = DataObj.getUInteger(offset)
                offset += 4
                _Order = OrderOfChunkType(_ChunkType)
            End Sub

            '''<summary>Returns the size of the Chunk in bytes</summary>
            Public Function CalculateSize() As Integer
                ' The 12 extra bytes are the length, type and CRC fields of 4 bytes each, so a
                ' 13-byte body gives 25.
                Return _ChunkData.Count + 12
            End Function

        End Class

#End Region

#Region "Properties"

#Region "Base"

        Public Property Picture As Bitmap
            Get
                ' Any decoding failure yields Nothing rather than an exception.
                Try
                    ' When an iCCP chunk is cached, _UseICCProfile is passed as the
                    ' useEmbeddedColorManagement argument of Image.FromStream.
                    If _ICC Is Nothing Then
                        Return Image.FromStream(BaseStreamData())
                    Else
                        'Read the Image with Gamma Correction
                        Return Image.FromStream(BaseStreamData(), _UseICCProfile)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As Bitmap)

                'Important Note: Saving PNGs with GDI may loose some Informations 
                'e.g. Saving a animated PNG with GDI will only save the Default Image, all Animation Data will be removed

                Dim ep As New EncoderParameters(1)
                Dim epa As EncoderParameter
                ' Each pixel format is mapped to the encoder's ColorDepth. 32bppRgb is sent as 24
                ' because its fourth byte is unused, and 16bppArgb1555 is sent as 32 so its alpha
                ' bit survives. Any other format leaves the image untouched and sets _Init to
                ' False.
                Select Case value.PixelFormat
                    Case Imaging.PixelFormat.Format1bppIndexed
                        epa = New EncoderParameter(Encoder.ColorDepth, 1&)
                    Case Imaging.PixelFormat.Format4bppIndexed
                        epa = New EncoderParameter(Encoder.ColorDepth, 4&)
                    Case Imaging.PixelFormat.Format8bppIndexed
                        epa = New EncoderParameter(Encoder.ColorDepth, 8&)                              'May be good for Quantize
                    Case Imaging.PixelFormat.Format24bppRgb,
                         Imaging.PixelFormat.Format32bppRgb
                        epa = New EncoderParameter(Encoder.ColorDepth, 24&)
                    Case Imaging.PixelFormat.Format32bppArgb,
                         Imaging.PixelFormat.Format32bppPArgb,
                         Imaging.PixelFormat.Format16bppArgb1555
                        epa = New EncoderParameter(Encoder.ColorDepth, 32&)
                    Case Imaging.PixelFormat.Format16bppRgb555,
                         Imaging.PixelFormat.Format16bppRgb565
                        epa = New EncoderParameter(Encoder.ColorDepth, 24&)
                    Case Else
                        _Init = False
                        Exit Property
                End Select
                ep.Param(0) = epa
                Dim pngEncoder As ImageCodecInfo = Nothing
                ' The PNG encoder is found by matching its format GUID among the installed GDI+
                ' encoders.
                For Each ice As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()                     'Get the Encoder
                    If ice.FormatID = Imaging.ImageFormat.Png.Guid Then
                        pngEncoder = ice
                        Exit For
                    End If
                Next
                Dim ms As New MemoryStream
                Dim bin As Binary                                                                       'Temp PNG
                Try
                    value.Save(ms, pngEncoder, ep)                                                      'Save Bitmap to PNG/MemoryStream
                    ms.Position = 0
                    ' The freshly encoded bytes are loaded back as a Binary so they can be parsed
                    ' into chunks like any other PNG.
                    bin = Binary.CreateInstance(ms, StringCipher.Decode("OŌ"), StringCipher.Decode("SŌɆ"), BinaryCharSet.Default, -1)   'Load PNG
                    ms.Close()
                Finally
                    If Not ms Is Nothing Then ms.Dispose()
                End Try
                Dim p As New PNG(bin)
                ' Iterating over a ToArray snapshot is what allows _Chunks.Remove inside the loop
                ' without breaking the enumeration. Only chunks whose names appear in the list
                ' below are removed; all others stay in place.
                For Each o As Chunk In _Chunks.ToArray
                    Select Case o.Name
                        Case "IHDR", StringCipher.Decode("Tŏɖ̈́"), StringCipher.Decode("MŇɃ͕"), StringCipher.Decode("gŋɐ͌"), StringCipher.Decode("cłɏ̀"), "iCCP", StringCipher.Decode("wŁɋ͕"), StringCipher.Decode("wőɅ̓"), StringCipher.Decode("fňɅͅ"), StringCipher.Decode("lŊɑ͕"), StringCipher.Decode("pőɌ͒"), StringCipher.Decode("wœɎ͕"), StringCipher.Decode("pŊɏ̈́"), "sTER", StringCipher.Decode("MņɌͅ")
                            _Chunks.Remove(o)
                    End Select
                Next
                ' Every chunk of the re-encoded image is added, including ones that match no case
                ' below. The cached references are then re-pointed so they track the newly added
                ' chunks instead of removed ones.
                For Each newChunk As Chunk In CType(p.GetChunks(GetType(List(Of Chunk))), List(Of Chunk))   'Loop through the new Chunks
                    AddChunk(newChunk)
                    Select Case newChunk.ChunkType
                        Case "IHDR"
                            _HDR = newChunk.Value                                                       '(Re)set Header Data
                        Case "pHYs"
                            _DPI = newChunk.Value
                        Case StringCipher.Decode("pśɏ͑")
                            _XMP = newChunk
                        Case "iCCP"
                            _ICC = newChunk
                        Case StringCipher.Decode("fŮɖ͠")
                            ' getASCIIZ(0, 0) reads the null-terminated keyword at the start of
                            ' the chunk data, and that keyword decides which cached field the
                            ' chunk fills.
                            Select Case newChunk.ChunkData.getASCIIZ(0, 0)
                                Case StringCipher.Decode("")
                                    _IPTCChunk = newChunk
                                Case StringCipher.Decode("AŻɫͧ")
                                    _ExifChunk = newChunk
                                    ' Recording the mode tells _Exif_IsChanged which chunk must be
                                    ' marked when the Exif data changes.
                                    _ExifCompatibility = ExifCompatibilityMode.IxteRio
                            End Select
                        Case "zTXt", "tEXt"
                            Select Case newChunk.ChunkData.getASCIIZ(0, 0)
                                Case "Raw profile type exif"                                            'Exif by ExifTool
                                    _ExifChunkCompatible = newChunk
                                    ' The ExifTool text-chunk form overrides any earlier mode, so
                                    ' the last Exif chunk seen decides where changes are written.
                                    _ExifCompatibility = ExifCompatibilityMode.ExifTool
                                Case "Raw profile type iptc"                                            'IPTC by ExifTool
                                    _IPTCChunkCompatible = newChunk
                                Case "Comment"
                                    _Comment = newChunk
                            End Select
                        Case "iTXt"
                            Select Case newChunk.ChunkData.getASCIIZ(0, 0)
                                Case "XML:com.adobe.xmp"
                                    _XMP = newChunk
                                Case "Comment"
                                    _Comment = newChunk
                            End Select
                        Case "sTER"
                            _3D = newChunk
                    End Select
                Next
                p = Nothing : _Init = True
            End Set
        End Property

#End Region

#Region "Handles"

        ''' <summary>
        ''' Only the chunk belonging to the active compatibility mode is marked through InternDirty.
        ''' With mode None, a change event marks nothing.
        ''' </summary>
        Private Sub _Exif_IsChanged() Handles _Exif.IsChanged
            Select Case _ExifCompatibility
                Case ExifCompatibilityMode.IxteRio
                    InternDirty(eUpdate.ExifChanged, _ExifChunk, Nothing)
                Case ExifCompatibilityMode.ExifTool
                    InternDirty(eUpdate.ExifChanged, _ExifChunkCompatible, Nothing)
            End Select
        End Sub

#End Region

        ''' <summary>
        ''' Types is a flag set, so one call can read or write several comment sources together.
        ''' </summary>
        Public Overloads Property Comment(Types As CommentType) As String
            Get
                Dim _Exif As Tiff = Nothing
                Dim s As String = ""
                ' Each source found is appended behind a leading vbCrLf, and UserComment is read
                ' only when the Exif IFD actually holds that tag.
                If (Types And CommentType.UserComment) <> 0 Then
                    _Exif = ExifObject
                    If _Exif IsNot Nothing AndAlso _Exif.ExifExists() AndAlso _Exif.GetIFDByDef(IFDPos.ExifIFD).TagExists(ExifTag.UserComment) Then s &= vbCrLf & _Exif.Comment(CommentType.UserComment)
                End If
                If (Types And CommentType.ImageFormat) <> 0 AndAlso _Comment IsNot Nothing Then s &= vbCrLf & DirectCast(_Comment.Value, ChunkTextValue).Data.getASCIIZ(0, 0)
                If (Types And CommentType.XPComment) <> 0 Then
                    _Exif = ExifObject
                    If _Exif IsNot Nothing AndAlso _Exif.GetIFDByDef(IFDPos.Page0).TagExists(ExifTag.XPComment) Then s &= vbCrLf & _Exif.Comment(CommentType.XPComment)
                End If
                Try
                    ' Substring(2) drops the first vbCrLf. When no source contributed, s is empty,
                    ' Substring throws, and Nothing is returned. For example, an image comment
                    ' "abc" alone gives vbCrLf & "abc", which becomes "abc".
                    Return s.Substring(2)
                Catch exArgument As ArgumentOutOfRangeException
                    Return Nothing
                End Try
            End Get
            Set(value As String)
                If (Types And CommentType.UserComment) <> 0 Then
                    Dim _Exif As Tiff = Me.ExifObject
                    ' A Nothing value with no Exif object does nothing. A real value with no Exif
                    ' object first creates and imports an empty Tiff so the tag has somewhere to
                    ' go.
                    If value IsNot Nothing OrElse _Exif IsNot Nothing Then
                        If value Is Nothing Then
                            If _Exif.ExifExists() Then _Exif.GetIFDByDef(IFDPos.ExifIFD).TagDelete(ExifTag.UserComment)
                        Else
                            If _Exif Is Nothing Then
                                _Exif = New Tiff()
                                ExifImport(_Exif)
                            End If
                            _Exif.Comment(CommentType.UserComment) = value
                        End If
                    End If
                End If
                If (Types And CommentType.ImageFormat) <> 0 Then
                    If value Is Nothing Then
                        If _Comment IsNot Nothing Then DeleteChunk(_Comment) : _Comment = Nothing
                    Else
                        ' The old comment chunk is deleted before a new one is added, so at most
                        ' one comment chunk is managed at a time.
                        If _Comment IsNot Nothing Then DeleteChunk(_Comment)
                        ' Values up to 200 characters go into tEXt, and longer ones into
                        ' compressed zTXt; for example, 201 characters produce a zTXt chunk.
                        Select Case value.Length
                            Case Is <= 200
                                _Comment = New Chunk("tEXt", New ChunkTextValue("", value).Data)                                   'I hope that tEXt can hold UTF-8 for Standard Comments, but no info about the format, as it is generic standard specific?
                            Case Else
                                _Comment = New Chunk("zTXt", New ChunkCompressedTextValue("", value).Data)                        'Do Compression as it could get large
                        End Select
                        AddChunk(_Comment)
                    End If
                End If
                If (Types And CommentType.XPComment) <> 0 Then
                    Dim _Exif As Tiff = Me.ExifObject
                    ' XPComment lives in the Page0 IFD, while UserComment lives in the Exif IFD
                    ' handled above.
                    If value Is Nothing AndAlso _Exif Is Nothing Then Return
                    If value Is Nothing Then
                        _Exif.GetIFDByDef(IFDPos.Page0).TagDelete(ExifTag.XPComment)
                    Else
                        If _Exif Is Nothing Then
                            _Exif = New Tiff()
                            ExifImport(_Exif)
                        End If
                        _Exif.Comment(CommentType.XPComment) = value
                    End If
                End If
            End Set
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        ''' Each chunk's own structure line is written, and Exif, IPTC and XMP chunks are followed
        ''' by their parsed content one indent level deeper. A parse failure prints the exception
        ''' message at that level instead of aborting the listing.
        ''' </summary>
        Public Function [Structure](Optional Offset As Integer = 0, Optional Indent As String = vbTab, Optional Filler As Char = " "c) As String Implements MetaPicture.Structure
            Dim sb As New Text.StringBuilder
            For i As Integer = 0 To _Chunks.Count - 1
                Dim ch As Chunk = _Chunks(i)
                sb.AppendLine(ch.[Structure](Offset, Indent, Filler))
                ' With Select Case True, the first case whose comparison holds is taken, so one
                ' chunk is expanded at most once.
                Select Case True
                    Case ch Is _ExifChunk, ch Is _ExifChunkCompatible
                        Offset += 1
                        Try
                            sb.AppendLine(ExifObject.[Structure](Offset, Indent, Filler))
                        Catch exArgument As Exception
                            sb.AppendLine(JPEG.Indent(Offset, Indent) & CStr(Filler) & exArgument.Message)       'CStr() is needed for VB6
                        End Try
                        ' Offset is restored after each nested block, so later chunks return to
                        ' the outer indent level.
                        Offset -= 1
                    Case ch Is _IPTCChunk, ch Is _IPTCChunkCompatible
                        Offset += 1
                        Try
                            sb.AppendLine(New IPTC(IPTCData, IPTC.DefaultEscapeSequences).[Structure](Offset, Indent, Filler))
                        Catch exArgument As Exception
                            sb.AppendLine(JPEG.Indent(Offset, Indent) & CStr(Filler) & exArgument.Message)       'CStr() is needed for VB6
                        End Try
                        Offset -= 1
                    Case ch Is _XMP
                        Offset += 1
                        Try
                            sb.AppendLine(New XMP.Document(XMPDataEx).[Structure](Offset, Indent, Filler))
                        Catch exArgument As Exception
                            sb.AppendLine(JPEG.Indent(Offset, Indent) & CStr(Filler) & exArgument.Message)       'CStr() is needed for VB6
                        End Try
                        Offset -= 1
                End Select
            Next
            ' The length is cut by 2 to drop the CR LF that the last AppendLine added.
            Return sb.ToString(0, sb.Length - 2)
        End Function

        ''' <summary>
        ''' The Page argument is ignored, and the one value BitsPerPixel gives is returned for any
        ''' page.
        ''' </summary>
        Private Function MetaPicture_BitsPerPixel(Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
            Return BitsPerPixel
        End Function

        ''' <summary>Get alle Supported PixelFormats</summary>
        Public Shared Function SupportedPixelFormats() As Imaging.PixelFormat()
            Return New Imaging.PixelFormat() {Imaging.PixelFormat.Format1bppIndexed, Imaging.PixelFormat.Format4bppIndexed, Imaging.PixelFormat.Format8bppIndexed, Imaging.PixelFormat.Format24bppRgb, Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb}
        End Function

        Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
            Return RenraRia.Picture.SupportedFeatures.GDIPlus Or RenraRia.Picture.SupportedFeatures.DPI Or RenraRia.Picture.SupportedFeatures.ICC Or RenraRia.Picture.SupportedFeatures.Exif Or RenraRia.Picture.SupportedFeatures.IPTCIIM Or RenraRia.Picture.SupportedFeatures.XMP Or RenraRia.Picture.SupportedFeatures.Comment Or RenraRia.Picture.SupportedFeatures.Structure
        End Function

        Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
            Return RenraRia.Picture.SupportedFeatures.GDIPlus
        End Function

        ''' <summary>
        ''' Besides storing the flag, the setter passes it to the Exif object if one is already
        ''' loaded.
        ''' </summary>
        Public Property UseEXIF3UTFTagTypes As Boolean
            Get
                Return _UseEXIF3UTFTagTypes
            End Get
            Set(value As Boolean)
                _UseEXIF3UTFTagTypes = value
                If _Exif IsNot Nothing Then _Exif.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            End Set
        End Property

#End Region

    End Class
End Namespace
