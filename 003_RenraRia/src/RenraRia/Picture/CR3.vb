' Reads a raw camera file stored in the ISO base media box format and exposes its thumbnail, Exif,
' GPS, maker-note, XMP and size data through MetaPicture. Each constructor hands the source to the
' BMFF base, runs Read and then sets _Init. ReadBox overrides the base hook that turns a box type
' and length into a Box, and selects among the nested box classes below. ExifObject merges up to
' four TIFF boxes from the resulting tree into one Tiff cached in _Tiff, which THMExport, DPI,
' Comment and Orientation then read. MetaData follows a track's sample tables to cut one metadata
' sample out of the media data box and split it into CR3MetaDataBox records.
Option Explicit On
Imports RenraRia.Picture.ISO
Namespace RenraRia.Picture
    Public Class CR3
        Inherits BMFF
        Implements MetaPicture
        ''' <summary>
        ''' Copied onto the cached Tiff whenever ExifObject returns it and whenever
        ''' UseEXIF3UTFTagTypes is set, so the Tiff's setting follows this flag.
        ''' </summary>
        Protected _UseEXIF3UTFTagTypes As Boolean = False
        ''' <summary>
        ''' Set only after Read returns, so an exception inside Read propagates out of the
        ''' constructor before this becomes True.
        ''' </summary>
        Protected _Init As Boolean = False
        ''' <summary>
        ''' Opens the file for reading only; Metadata is passed to Read.
        ''' </summary>
        Sub New(ByVal File As String, ByVal Metadata As Boolean)
            MyBase.New(File, IO.FileMode.Open, IO.FileAccess.Read)
            Read(Metadata)
            _Init = True
        End Sub
        Sub New(ByVal Data() As Byte, ByVal Metadata As Boolean)
            ' Wraps the array in a Binary and passes True as the base's second argument, the flag
            ' the stream constructor calls LeaveStreamOpen.
            MyBase.New(New Binary(Data).Stream, True)
            Read(Metadata)
            _Init = True
        End Sub
        Sub New(ByVal Data As Binary, ByVal Metadata As Boolean)
            MyBase.New(Data.Stream, True)
            Read(Metadata)
            _Init = True
        End Sub
        Sub New(ByVal Stream As IO.Stream, ByVal LeaveStreamOpen As Boolean, ByVal Metadata As Boolean)
            MyBase.New(Stream, LeaveStreamOpen)
            Read(Metadata)
            _Init = True
        End Sub

        ''' <summary>
        ''' Rejects a negative length on any stream, and on seekable streams a length greater than
        ''' the bytes left; non-seekable streams get only the sign check. Example: Stream.Length
        ''' 1000, Position 950, Length 100 gives 100 &gt; 50, so it throws.
        ''' </summary>
        Private Shared Sub EnsureAvailable(ByVal Stream As IO.Stream, ByVal Length As Long)
            If Length < 0 OrElse (Stream.CanSeek AndAlso Length > Stream.Length - Stream.Position) Then
                Throw New IO.InvalidDataException()
            End If
        End Sub

        ''' <summary>
        ''' Takes the JPEG bytes of the thumbnail box three levels down, imports this file's Exif
        ''' into it, makes sure that Exif IFD has an interoperability sub-IFD with index and version
        ''' tags, replaces the XMP with a space-trimmed copy and returns the rebuilt JPEG bytes.
        ''' </summary>
        Public Function THMExport() As Binary
            'Thumbnail Export
            Dim JPEG As New JPEG(New Binary(DirectCast(FindBox("iŬɭͷ", 0, 0).
                FindBox("qŶɫͥ", 0, 0).
                    FindBox("Pŋɏ̓", 0, 0), CR3BoxThumbnail).JPEG))
            JPEG.ExifImport(ExifObject)
            ' The IFD is taken from the JPEG's imported Exif, so the tags below change the
            ' exported JPEG and not this file's _Tiff.
            Dim ExifIFD As IFD = JPEG.ExifObject.
                GetIFDByDef(IFDPos.ExifIFD),
                tg As IFDTag = ExifIFD.Tag(ExifTag.InteroperabilityIFDPointer)
            ' The pointer tag is added only when missing, so an existing interoperability IFD is
            ' reused rather than replaced.
            If tg Is Nothing Then _
                tg = ExifIFD.TagAdd(ExifTag.InteroperabilityIFDPointer, New IFD(ExifIFD.Root, ExifIFD))
            ' From here ExifIFD is the interoperability IFD, so the next two TagAdd calls put
            ' their tags inside it.
            ExifIFD = tg.Value
            ExifIFD.TagAdd(ExifTag.InteroperabilityIndex, "WŊɌ")
            ExifIFD.TagAdd(ExifTag.InteroperabilityVersion, New Byte() {48, 49, 48, 48})
            JPEG.XMPData = New Binary(TrimSpacesInXMP(XMPData()))
            Return JPEG.Data
        End Function
        ''' <summary>
        ''' Copies the bytes and drops some whitespace. A space is dropped after a kept space, a CR
        ''' is dropped after a kept space, and an LF is kept only right after a kept CR. All other
        ''' bytes are kept. Example: a, space, space, CR, LF gives a, space. An empty array gives an
        ''' empty array.
        ''' </summary>
        Public Shared Function TrimSpacesInXMP(ByVal Content() As Byte) As Byte()
            ' The output can never be longer than the input, so bits gets the input's size. n
            ' counts the bytes kept and LastValue holds the last kept byte, starting at 0.
            Dim bits(Content.GetUpperBound(0)) As Byte,
                Value, LastValue As Byte, n As Integer = 0
            For i As Integer = 0 To Content.GetUpperBound(0)
                Value = Content(i)
                Select Case Value
                    ' A run of spaces collapses to its first space.
                    Case &H20
                        Select Case LastValue
                            Case &H20
                            Case Else
                                LastValue = Value
                                bits(n) = Value
                                n += 1
                        End Select
                    ' An LF that does not directly follow a kept CR is dropped, so a lone LF
                    ' disappears while a CR LF pair survives.
                    Case &HA 'سطر جديد
                        Select Case LastValue
                            Case &HD
                                LastValue = Value
                                bits(n) = Value
                                n += 1
                        End Select
                    ' A CR directly after a kept space is dropped, and the LF after it then goes
                    ' too, since LastValue is still the space.
                    Case &HD 'رجوع
                        Select Case LastValue
                            Case &H20
                            Case Else
                                LastValue = Value
                                bits(n) = Value
                                n += 1
                        End Select
                    Case Else
                        ' LastValue changes only when a byte is kept, so every test compares
                        ' against the previous output byte, not the previous input byte.
                        LastValue = Value
                        bits(n) = Value
                        n += 1
                End Select
            Next
            ' Trims to the kept count; n = 0 gives bits(-1), an empty array.
            ReDim Preserve bits(n - 1)
            Return bits
        End Function
        ''' <summary>
        ''' Maps a box type literal to its parsing class. For the extended-type literal it reads a
        ''' 16-byte UUID and picks container and version flags by matching it; an unmatched UUID
        ''' returns Nothing. Returning Nothing makes the child loops in CR3BoxUUID and CR3BoxCCTP
        ''' stop early.
        ''' </summary>
        Protected Overrides Function ReadBox(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Type As String, ByVal Length As UInteger) As Box
            Select Case Type
                Case "qŶɫͥ"
                    Dim Buf(15) As Byte
                    Me._Stream.Read(Buf, 0, 16)
                    ' The three matches give, in order: a container without a version header, a
                    ' raw data box, and a container with a version header.
                    Select Case BMFF.UUID(Buf)
                        Case Is = "ŬɥѿĨɷӽǞ̩юǤʠкƦϣъĿɿѩôʼѰŲʽӼ"
                            Return New CR3BoxUUID(Root, Parent, Stream, Length, Buf, True, False)
                        Case Is = "ŬɥѾĨɷӽǞ̩юǤʠдƨϣйĿɿѩôʼѰŲʽӼ"
                            Return New CR3BoxUUID(Root, Parent, Stream, Length, Buf, False, False)
                        Case Is = "ŬɥѾĨɷӽǞ̩юǤʠмƨϣйĿɿѩôʼѰŲʽӼ"
                            Return New CR3BoxUUID(Root, Parent, Stream, Length, Buf, True, True)
                        Case Else 'Unknown
                            Return Nothing
                    End Select
                ' The TIFF-type literals below each carry the IFD position handed to CR3BoxTIFF;
                ' two of them use Page.
                Case "GōɁ͗"
                    Return New CR3BoxCodec(Root, Parent, Stream, Length)
                Case "Gŀɖ͑"
                    Return New CR3BoxCCTP(Root, Parent, Stream, Type, Length)
                Case "GŎɖ̰"
                    Return New CR3BoxTIFF(Root, Parent, Stream, Type, Length, IFDPos.Page)
                Case "GŎɖ̳"
                    Return New CR3BoxTIFF(Root, Parent, Stream, Type, Length, IFDPos.Page)
                Case "GŎɖ̲"
                    Return New CR3BoxTIFF(Root, Parent, Stream, Type, Length, IFDPos.MakerNotesIFD)
                Case "GŎɖ̵"
                    Return New CR3BoxTIFF(Root, Parent, Stream, Type, Length, IFDPos.GPSIFD)
                ' The empty case leaves the Select, so the thumbnail literal reaches the final
                ' Return and builds a CR3BoxThumbnail.
                Case "Pŋɏ̓" 'thumbnail
                Case Else
                    Select Case Type
                        ' This type also falls through to CR3BoxThumbnail; any other type returns
                        ' Nothing.
                        Case "Tőɔ͖"
                        Case Else : Return Nothing
                    End Select
            End Select
            Return New CR3BoxThumbnail(Root, Parent, Stream, Type, Length)
        End Function
        ''' <summary>
        ''' Holds a box whose whole payload is read as an ASCII string.
        ''' </summary>
        Public Class CR3BoxCodec
            Inherits Box
            Protected _Codec As String
            Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInteger)
                _BoxType = "GōɁ͗"
                _Parent = Parent
                _Root = Root
                _Length = Length
                ' Length is the total box length, so the 8 header bytes are taken off; Length 12
                ' reads 4 payload bytes.
                Length -= 8
                EnsureAvailable(Stream, Length)
                Dim b(Length - 1) As Byte
                Stream.Read(b, 0, b.Length)
                _Codec = Text.Encoding.ASCII.GetString(b)
            End Sub
            ReadOnly Property Codec As String
                Get
                    Return _Codec
                End Get
            End Property
            ''' <summary>
            ''' Prints the base box line and then the codec string one level deeper.
            ''' </summary>
            Overrides Function Debug(Optional ByVal Level As Integer = 0,
                                     Optional ByVal LevelPrefix As String =
                                     vbTab, Optional Indicator As Char = " "c) As String
                Dim sb As New Text.StringBuilder
                sb.AppendLine(MyBase.Debug(Level, LevelPrefix, Indicator))
                Level += 1
                sb.AppendLine(JPEG.Indent(Level, LevelPrefix) & Indicator & _Codec)
                Level -= 1
                ' Drops the newline added by the last AppendLine, taken as two characters; the
                ' other Debug methods here end the same way.
                Return sb.ToString(0, sb.Length - 2)
            End Function
            Public Overrides ReadOnly Property IsContainer As Boolean
                Get
                    Return False
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Parses a thumbnail box's payload into width, height, size and type, whose layout depends
        ''' on the 16-bit value at offset 4. If that value is 1, width, height and type follow at
        ''' offsets 6, 8 and 10, and the size is read at 12 when the type is 1, otherwise at 10. Any
        ''' other value is kept as the width, with height at 6, size at 8 and type at 12.
        ''' </summary>
        Public Class CR3BoxThumbnail
            Inherits FullBox
            Protected _Version, _Flags As UInteger, _
                _Width, _Height As UShort, _Size As UInteger,
                _ThumbType As UShort
            Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Type As String, ByVal Length As UInteger)
                MyBase.New(Root, Parent, Stream, Type, Length)
                Dim b() As Byte = Data
                _Version = b(0)
                _Flags = b(1) << 0 Or b(2) << 0 Or b(3)
                _Width = _Convert.getUShort(b, 4)
                Select Case _Width
                    Case 1
                        _Width = _Convert.getUShort(b, 6)
                        _Height = _Convert.getUShort(b, 8)
                        _ThumbType = _Convert.getUShort(b, 10)
                        Select Case _ThumbType
                            Case 1
                                _Size = _Convert.getUInteger(b, 12)
                            Case Else
                                _Size = _Convert.getUInteger(b, 10)
                        End Select
                    Case Else
                        With Me
                            ._Height = _Convert.getUShort(b, 6)
                            _Size = _Convert.getUInteger(b, 8)
                            _ThumbType = _Convert.getUShort(b, 12)
                        End With
                End Select
            End Sub
            ReadOnly Property Width As UInteger
                Get
                    Return _Width
                End Get
            End Property
            ReadOnly Property Height As UInteger
                Get
                    Return _Height
                End Get
            End Property
            ReadOnly Property Size As UInteger
                Get
                    Return _Size
                End Get
            End Property
            ''' <summary>
            ''' Returns _Size bytes taken from offset 16 of the payload. Example: a 1000-byte
            ''' payload with _Size 984 copies bytes 16 to 999, while _Size 985 throws.
            ''' </summary>
            Function JPEG() As Byte()
                Dim src() As Byte = Me.Data
                If src Is Nothing OrElse src.Length < 16 OrElse _Size > src.Length - 16 Then
                    Throw New IO.InvalidDataException()
                End If
                Dim j(_Size - 1) As Byte
                Array.Copy(src, 16, j, 0, j.Length)
                Return j
            End Function
            ''' <summary>
            ''' Prints the type, the large length, the extended type as a UUID, then width, height
            ''' and size one level deeper.
            ''' </summary>
            Overrides Function Debug(Optional ByVal Level As Integer = 0, Optional ByVal LevelPrefix As String = vbTab, Optional Indicator As Char = " "c) As String
                Dim sb As New Text.StringBuilder
                sb.AppendLine(Global.RenraRia.Picture.JPEG.Indent(Level, LevelPrefix) & _BoxType & _
                    ")" & LargeLength.ToString & "(" & BMFF.UUID(_ExtendedType))
                Level += 1
                sb.AppendLine(Global.RenraRia.Picture.JPEG.Indent(Level, LevelPrefix) & Indicator & CUInt(_Width))
                sb.AppendLine(Global.RenraRia.Picture.JPEG.Indent(Level, LevelPrefix) & Indicator & CUInt(_Height))
                sb.AppendLine(Global.RenraRia.Picture.JPEG.Indent(Level, LevelPrefix) & "Vŭɹͧл" & Indicator & _Size)
                Level -= 1
                Return sb.ToString(0, sb.Length - 2)
            End Function
        End Class
        ''' <summary>
        ''' Represents an extended-type box that either parses its children or keeps its payload as
        ''' raw bytes, depending on the flags ReadBox chose from the UUID.
        ''' </summary>
        Public Class CR3BoxUUID
            Inherits BoxContainer
            Protected _IsContainer As Boolean = True, _Data() As Byte,
                _HasVersion As Boolean
            Protected _Version, _Flags, _Count As Integer
            Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Length As UInteger, _
                    ByVal ExtType() As Byte, ByVal IsContainer As Boolean, ByVal HasVersion As Boolean)
                MyBase.New(Root, Parent, "qŶɫͥ", Length)
                _ExtendedType = ExtType
                ' Takes off the 16 UUID bytes that ReadBox read before creating this box.
                Length -= 16
                _HasVersion = HasVersion
                If IsContainer Then
                    If HasVersion Then
                        ' Version is one byte, flags are three and count is four, each built
                        ' big-endian from single bytes; the 8 bytes are then taken off Length.
                        _Version = Stream.ReadByte
                        _Flags = Stream.ReadByte << 16 Or Stream.ReadByte << 8 Or Stream.ReadByte
                        _Count = Stream.ReadByte << 24 Or Stream.ReadByte << 16 Or Stream.ReadByte << 8 Or Stream.ReadByte
                        Length -= 8
                    End If
                    ' Each child is read through the root and its length subtracted. A Nothing
                    ' child ends the loop even if Length is still above zero, and TrimExcess then
                    ' frees spare list capacity.
                    Do While Length > 0
                        Dim i As Box = _Root.Read(_Root, Me)
                        If i Is Nothing Then Exit Do
                        Length -= i.Length
                        _NestedBoxes.Add(i)
                    Loop
                    _NestedBoxes.TrimExcess()
                Else
                    ' A non-container keeps the rest of the box as _Data, and IsContainer then
                    ' reports False.
                    _IsContainer = False
                    EnsureAvailable(Stream, Length)
                    ReDim _Data(Length - 1)
                    Stream.Read(_Data, 0, _Data.Length)
                End If
            End Sub
            Overrides Function Debug(Optional ByVal Level As Integer = 0, Optional ByVal LevelPrefix As String = vbTab, Optional Indicator As Char = " "c) As String
                Select Case _IsContainer
                    Case False
                        Dim sb As New Text.StringBuilder
                        sb.AppendLine(JPEG.Indent(Level, LevelPrefix) & _BoxType & _
                            ")" & LargeLength.ToString & "(" & BMFF.UUID(_ExtendedType))
                        Level += 1
                        ' Uses the default property with code page 0 and at most 50 bytes, and
                        ' shows NUL characters as a degree sign.
                        sb.AppendLine(JPEG.Indent(Level, LevelPrefix) & "Aťɷͣл" & Indicator & Me(0, 50).Replace(Chr(0), "°"c))
                        Level -= 1
                        Return sb.ToString(0, sb.Length - 2)
                    Case Else : Return MyBase.Debug(Level, LevelPrefix, Indicator)
                End Select
            End Function
            ReadOnly Property Data() As Byte()
                Get
                    Return _Data
                End Get
            End Property
            ''' <summary>
            ''' Decodes at most Count bytes of _Data with the given code page; the default Count
            ''' takes the whole payload.
            ''' </summary>
            Default ReadOnly Property DataAsString(ByVal CodePage As Integer, Optional ByVal Count As Integer = Integer.MaxValue) As String
                Get
                    Return Text.Encoding.GetEncoding(CodePage).GetString(_Data, 0, Math.Min(_Data.Length, Count))
                End Get
            End Property
            Public Overrides ReadOnly Property IsContainer As Boolean
                Get
                    Return _IsContainer
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Reads a 4-byte version and flags word, a 4-byte value into _CR3Version and a 4-byte
        ''' count, then parses children until the box length runs out or a child comes back Nothing.
        ''' </summary>
        Public Class CR3BoxCCTP
            Inherits BoxContainer
            Protected _Flags, _Version As Integer, _CR3Version As UInteger,
                _Count As UInteger
            Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Type As String, ByVal Length As UInteger)
                MyBase.New(Root, Parent, Type, Length)
                ' _Buffer is reused for each 4-byte field, and every field takes 4 off the
                ' remaining Length.
                Dim i As Integer = Stream.Read(_Buffer, 0, 4)
                Length -= 4
                _Version = _Buffer(0)
                _Flags = _Buffer(1) << 0 Or _Buffer(2) << 0 Or _Buffer(3)
                i = Stream.Read(_Buffer, 0, 4)
                Length -= 4
                _CR3Version = _Convert.getUInteger(_Buffer, 0)
                i = Stream.Read(_Buffer, 0, 4)
                Length -= 4
                _Count = _Convert.getUInteger(_Buffer, 0)
                Do While Length > 0
                    Dim b As Box = _Root.Read(_Root, Me)
                    If b Is Nothing Then Exit Do
                    Length -= b.Length
                    _NestedBoxes.Add(b)
                Loop
                _NestedBoxes.TrimExcess()
            End Sub
        End Class
        ''' <summary>
        ''' Reads the whole payload of a TIFF-type box and parses it as a Tiff. The IFD position
        ''' given by ReadBox is kept in _IFDType.
        ''' </summary>
        Public Class CR3BoxTIFF
            Inherits Box
            Protected _IFDType As IFDPos = IFDPos.Page
            Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As IO.Stream, ByVal Type As String, ByVal Length As UInteger, ByVal IFD As IFDPos)
                _Root = Root
                _Parent = Parent
                _BoxType = Type
                _Length = Length
                _IFDType = IFD
                ' Takes off the 8-byte header. An extended-type box also has its 16 UUID bytes
                ' read and taken off before the TIFF data.
                Length -= 8
                Select Case _BoxType
                    Case "qŶɫͥ"
                        Dim b(15) As Byte
                        Stream.Read(b, 0, 16)
                        Length -= 16
                        _ExtendedType = b
                End Select
                EnsureAvailable(Stream, Length)
                Dim TiffData(Length - 1) As Byte
                Stream.Read(TiffData, 0, Length)
                _Tiff = New Tiff(New Binary(TiffData), &H2A, "PŪɤͧ", True, Nothing, Nothing, Nothing)
            End Sub
            ReadOnly Property Tiff() As Tiff
                Get
                    Return _Tiff
                End Get
            End Property
            ''' <summary>
            ''' Adds the parsed TIFF structure one level deeper, but only when the Tiff exists and
            ''' reports Init.
            ''' </summary>
            Overrides Function Debug(Optional ByVal Level As Integer = 0, Optional ByVal LevelPrefix As String = vbTab, Optional Indicator As Char = " "c) As String
                Dim sb As New Text.StringBuilder
                sb.AppendLine(MyBase.Debug(Level, LevelPrefix, Indicator))
                Level += 1
                If _Tiff IsNot Nothing AndAlso _Tiff.Init Then
                    sb.AppendLine(_Tiff.Structure(Level, LevelPrefix, Indicator))
                End If
                Level -= 1
                Return sb.ToString(0, sb.Length - 2)
            End Function
            Overrides ReadOnly Property IsContainer As Boolean
                Get
                    Return False
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Finds the track's handler box. When its type is Meta, it takes the sample size from one
        ''' sample table box and the first chunk offset from another, cuts that many bytes at that
        ''' offset out of the media data box, and splits them into records. Any other handler type
        ''' gives an empty array.
        ''' </summary>
        Public Overloads Function MetaData() As CR3MetaDataBox()
            Dim Pointer As Integer,
                InfHeader As BoxContainer = DirectCast(DirectCast(FindBox("iŬɭͷ", 0, -1).
                    FindBox("pűɣͪ", 3, 0), BoxContainer).
                        FindNearestBoxDown("iŧɫ͠"), BoxContainer),
                HandlerType As HandlerType = DirectCast(InfHeader.FindBox("lŧɮͳ", 0, 0), BoxHandler).HType
            Select Case HandlerType
                Case HandlerType.Meta
                    Dim Box As BoxContainer = InfHeader.FindNearestBoxDown("wŷɠͭ"), Size As UInteger =
                        DirectCast(Box.FindNearestBoxDown("wŷɱͻ"), BoxSampleSize).Size,
                        Offset As ULong = DirectCast(Box.FindNearestBoxDown("gŬȴ̵"), BoxChunkLargeOffset).Offset(0),
                        b() As Byte = DirectCast(FindBox("iŧɣ͵", 0, 0), BoxMediaData).Data(Offset, CInt(Size))
                    Dim lst As New List(Of CR3MetaDataBox)
                    ' The loop body runs at least once and moves Pointer by each record's
                    ' LargeLength. Example: a 40-byte sample with records of 24 and 16 bytes reads
                    ' at 0 and 24, then stops at 40.
                    Do
                        Dim m As New CR3MetaDataBox(b, Pointer)
                        Pointer += CInt(m.LargeLength)
                        lst.Add(m)
                    Loop Until Pointer >= b.Length
                    Return lst.ToArray
                Case Else : Return {}
            End Select
        End Function
        ''' <summary>
        ''' Parses one record from a shared buffer: a 4-byte length read with IConvert, a
        ''' 4-character ASCII type, then length minus 8 payload bytes. _RawOffset ends at the
        ''' payload's start in the buffer. Example: Pointer 24 and length 16 read the type from 28
        ''' to 31 and the payload from 32 to 39, and set _RawOffset to 32.
        ''' </summary>
        Public Class CR3MetaDataBox
            Inherits Box
            Public Enum MetaDataType
                None = 0
                Unknown = 1
                Standard = 2
                Tiff = 3
            End Enum
            Protected _Data() As Byte, _RawOffset As Integer
            Protected Shared _IConvert As New IConvert
            Sub New(ByVal b() As Byte, ByVal Pointer As Integer)
                _RawOffset = Pointer
                _Length = _IConvert.getUInteger(b, Pointer)
                Pointer += 4
                _BoxType = Text.Encoding.ASCII.GetString(b, Pointer, 4)
                Pointer += 4
                _RawOffset += 8
                ' Rejects lengths below the 8-byte header and payloads running past the end of b.
                If _Length < 8 OrElse _Length - 8 > b.Length - Pointer Then
                    Throw New IO.InvalidDataException()
                End If
                ' An upper bound of _Length - 9 gives _Length - 8 elements; a length of exactly 8
                ' gives an empty payload.
                ReDim _Data(_Length - 9)
                Array.Copy(b, Pointer, _Data, 0, _Length - 8)
            End Sub
            Overrides ReadOnly Property IsContainer As Boolean
                Get
                    Return False
                End Get
            End Property
            ''' <summary>
            ''' Built from the first two type characters, each turned into its Asc code by StrToVal.
            ''' </summary>
            ReadOnly Property Name As String
                Get
                    Return StrToVal(_BoxType.Substring(0, 2))
                End Get
            End Property
            ''' <summary>
            ''' A Nothing type gives None. A type of four or more characters is classified by the
            ''' characters from index 2 on, giving Standard, Tiff or Unknown; shorter types give
            ''' None.
            ''' </summary>
            ReadOnly Property MetaType As MetaDataType
                Get
                    Select Case _BoxType
                        Case Is = Nothing
                        Case Else
                            Select Case _BoxType.Length
                                Case Is >= 4
                                    Select Case _BoxType.Substring(2)
                                        Case Is = "cū"
                                            Return MetaDataType.Standard
                                        Case Is = "cŵ"
                                            Return MetaDataType.Tiff
                                        Case Else : Return MetaDataType.Unknown
                                    End Select
                            End Select
                    End Select
                    Return MetaDataType.None
                End Get
            End Property
            ''' <summary>
            ''' Standard records get a data dump; Tiff records get a hex dump of their first 12
            ''' bytes followed by the parsed TIFF structure.
            ''' </summary>
            Public Overrides Function Debug(Optional ByVal Level As Integer = 0, _
                      Optional ByVal LevelPrefix As String = vbTab, _
                      Optional Indicator As Char = " "c) As String
                Dim sb As New Text.StringBuilder
                sb.AppendLine(JPEG.Indent(Level, LevelPrefix) & Name & ")" & MetaType.ToString & _
                    "_ĩ" & LargeLength.ToString & "(" & BMFF.UUID(_ExtendedType))
                Level += 1
                Select Case MetaType
                    Case MetaDataType.Standard
                        sb.AppendLine(BMFF.DataDump(_Data, 5, Level, LevelPrefix, Indicator))
                    Case MetaDataType.Tiff
                        sb.AppendLine(Picture.HexDump(_Data, 0, 12, Level, LevelPrefix, Indicator))
                        Dim Temp As Tiff = Tiff()
                        sb.AppendLine(Temp.Structure(Level, LevelPrefix, Indicator))
                End Select
                Level -= 1
                Return sb.ToString(0, sb.Length - 2)
            End Function
            ''' <summary>
            ''' Joins each character's Asc code, formatted with the given format string, with no
            ''' separator.
            ''' </summary>
            Private Function StrToVal(ByVal Text As String) As String
                Dim sb As New System.Text.StringBuilder
                For i As Integer = 0 To Text.Length - 1
                    sb.Append(Asc(Text.Chars(i)).ToString("Zĳ"))
                Next
                Return sb.ToString
            End Function
            ''' <summary>
            ''' For Tiff-type records, skips the first 12 payload bytes and parses the rest as a
            ''' Tiff; every other type returns Nothing.
            ''' </summary>
            Function Tiff() As Tiff
                Select Case MetaType
                    Case MetaDataType.Tiff
                        Dim b(_Data.Length - 13) As Byte
                        Array.Copy(_Data, 12, b, 0, b.Length)
                        Return New Tiff(New Binary(b, "Kň"), &H2A, "@ŐȲ", True, Nothing, Nothing, Nothing)
                End Select
                Return Nothing
            End Function
        End Class
        ''' <summary>
        ''' Reads the comment of the given type from the merged Exif object, or returns Nothing when
        ''' there is none.
        ''' </summary>
        Public Property Comment(ByVal Type As CommentType) As String
            Get
                Dim Exif As Tiff = ExifObject()
                If Exif IsNot Nothing Then Return Exif.Comment(Type)
                Return Nothing
            End Get
            Set(ByVal value As String)
            End Set
        End Property
        ''' <summary>
        ''' Read from the merged Exif object; setting it always throws NotSupportedException.
        ''' </summary>
        Public Property DPI As DPI Implements MetaPicture.DPI
            Get
                Return ExifObject.DPI
            End Get
            Set(ByVal value As DPI)
                Throw New NotSupportedException("")
            End Set
        End Property
        ''' <summary>
        ''' The Static local persists for each instance and caches only True, so a False answer is
        ''' checked again on the next call. The answer is True once _Tiff is built or a box of the
        ''' checked TIFF type exists.
        ''' </summary>
        Public Function HasExif() As Boolean Implements MetaPicture.HasExif
            Static __HasExif As Boolean = False
            If __HasExif Then Return __HasExif
            If _Tiff IsNot Nothing Then
                __HasExif = True
                Return True
            End If
            If FindBox("GŎɖ̳", 0, -1) IsNot Nothing Then __HasExif = True
            Return __HasExif
        End Function
        ''' <summary>
        ''' Builds _Tiff once, in an order that matters. The first TIFF box becomes the base; the
        ''' second is attached as the Exif IFD through ExifIFDPointer; the third is attached as the
        ''' GPS IFD; the fourth is wrapped as maker notes and added as a tag to the Exif IFD, which
        ''' must already exist. Later calls return the cached object directly.
        ''' </summary>
        Public Function ExifObject() As Tiff
            If _Tiff IsNot Nothing Then
                _Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                Return _Tiff
            End If
            Dim Tiff As CR3BoxTIFF = FindBox("GŎɖ̰", 0, -1)
            If Tiff IsNot Nothing Then
                _Tiff = Tiff.Tiff
            End If
            Tiff = FindBox("GŎɖ̳", 0, -1)
            If Tiff IsNot Nothing Then
                _Tiff.ExifCreate()
                ' ExifCreate runs first so that page 0 has the pointer tag whose value is swapped
                ' for the other box's first page.
                With _Tiff.Page(0).Tag(ExifTag.ExifIFDPointer)
                    .Value = Tiff.Tiff.Page(0)
                    With DirectCast(.Value, IFD)
                        .Name = "Exif"
                    End With
                End With
            End If
            Tiff = FindBox("GŎɖ̵", 0, -1)
            If Tiff IsNot Nothing Then
                _Tiff.GPSCreate()
                With _Tiff.Page(0).Tag(ExifTag.GPSIFDPointer)
                    .Value = Tiff.Tiff.Page(0)
                    With DirectCast(.Value, IFD)
                        .Name = "GPS"
                    End With
                End With
            End If
            Tiff = FindBox("GŎɖ̲", 0, -1)
            If Tiff IsNot Nothing Then
                ' The maker-note box's first page is renamed and then handed to MakerNotes as its
                ' IFD.
                Tiff.Tiff.Page(0).Name = "IFD0"
                With _Tiff.GetIFDByDef(IFDPos.ExifIFD)
                    Dim MN As New MakerNotes(_Tiff, _Tiff.GetIFDByDef(IFDPos.ExifIFD), Nothing, Nothing, Tiff.Tiff.Page(0), "Fťɭͭѯ", MakerNoteManufaktor.Canon)
                    .TagAdd(New IFDTag(ExifTag.MakerNote, MN))
                End With
            End If
            ' The flag is also applied on the building path, so a value set before the first call
            ' still takes effect.
            _Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            Return _Tiff
        End Function
#Disable Warning IDE1006 ' Naming Styles
        ''' <summary>
        ''' Always reports no ICC profile; HasIPTC below likewise always reports False.
        ''' </summary>
        Function HasICC() As Boolean
#Enable Warning IDE1006 ' Naming Styles
            Return False
        End Function
        Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Return False
        End Function
        ''' <summary>
        ''' Caches the extended-type box found by HasXMP or XMPData, so later calls skip the search.
        ''' </summary>
        Protected _XMP As CR3BoxUUID
        ''' <summary>
        ''' The loop runs at most once. It takes the first extended-type box and keeps it only when
        ''' its ExtendedType equals the literal. With no such box, the null-conditional gives
        ''' Nothing, which falls to Case Else and returns False.
        ''' </summary>
        Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            Do While _XMP Is Nothing
                _XMP = FindBox("qŶɫͥ", 0, 0)
                Select Case _XMP?.ExtendedType
                    Case Is = "ŬɥѾĨɷӽǞ̩юǤʠмƨϣйĿɿѩôʼѰŲʽӼ"
                    Case Else
                        _XMP = Nothing
                        Return False
                End Select
            Loop : Return True
        End Function
        ''' <summary>
        ''' Uses the same lookup as HasXMP and returns the cached box's Data, or Nothing when no
        ''' matching box is found.
        ''' </summary>
        Function XMPData() As Byte()
            Do While _XMP Is Nothing
                _XMP = FindBox("qŶɫͥ", 0, 0)
                Select Case _XMP?.ExtendedType
                    Case Is = "ŬɥѾĨɷӽǞ̩юǤʠмƨϣйĿɿѩôʼѰŲʽӼ"
                    Case Else
                        _XMP = Nothing
                        Return Nothing
                End Select
            Loop
            Return _XMP.Data
        End Function
        ''' <summary>
        ''' Reads the height from the track header box once and caches it in a per-instance Static,
        ''' with -1 meaning not read yet. The loop body always returns on its first pass.
        ''' </summary>
        Public Overloads Function Height() As Integer Implements MetaPicture.Height
            Static __Height As Integer = -1
            Do While __Height <= -1
                With CType(FindBox("pŨɪͥ", 2, -1), BoxTrakHeader)
                    __Height = CInt(.Height)
                    Return __Height
                End With
            Loop
            Return __Height
        End Function
        Public Property ICCData As Binary
        Function Init() As Boolean Implements MetaPicture.Init
            Return _Init
        End Function
        Public Property IPTCData As Binary Implements MetaPicture.IPTCData
        Property Orientation As TiffOrientation
            Get
                Return ExifObject.Orientation
            End Get
            Set(ByVal value As TiffOrientation)
            End Set
        End Property
        ''' <summary>
        ''' Always 24 whatever the page, matching the single format SupportedPixelFormats lists.
        ''' </summary>
        Overloads Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
            Return 24
        End Function
        Shared Function SupportedPixelFormats() As Imaging.PixelFormat()
            Return {Imaging.PixelFormat.Format24bppRgb}
        End Function
        Public Property UseICCProfile As Boolean
        ''' <summary>
        ''' Same caching as Height, reading Width from the same track header box.
        ''' </summary>
        Overloads Function Width() As Integer Implements MetaPicture.Width
            Static __Width As Integer = -1
            Do While __Width <= -1
                With CType(FindBox("pŨɪͥ", 2, -1), BoxTrakHeader)
                    __Width = CInt(.Width)
                    Return __Width
                End With
            Loop
            Return __Width
        End Function
        ''' <summary>
        ''' Returns the box tree dump from Debug.
        ''' </summary>
        Public Function [Structure](Optional ByVal Level As Integer = 0,
                            Optional ByVal LevelPrefix As String = vbTab,
                            Optional Indicator As Char = " "c) As String Implements MetaPicture.[Structure]
            Return Debug(Level, LevelPrefix, Indicator)
        End Function

        ''' <summary>
        ''' Reports DPI, Comment, Exif, GDIPlus and Structure together as one flag set.
        ''' </summary>
        Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
            Return Global.RenraRia.Picture.SupportedFeatures.DPI Or Global.RenraRia.Picture.SupportedFeatures.Comment Or Global.RenraRia.Picture.SupportedFeatures.Exif Or Global.RenraRia.Picture.SupportedFeatures.GDIPlus Or Global.RenraRia.Picture.SupportedFeatures.Structure
        End Function

        Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
            Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus
        End Function

        ''' <summary>
        ''' Export Data as EXIF3F/UTF (GPS Values with 16Bit UTF)
        ''' </summary>
        Property UseEXIF3UTFTagTypes As Boolean
            Get
                Return _UseEXIF3UTFTagTypes
            End Get
            Set(ByVal value As Boolean)
                ' The loop exits after one pass and acts as an If: the flag reaches _Tiff only
                ' when it is already built, otherwise ExifObject applies it later.
                _UseEXIF3UTFTagTypes = value
                Dim Exif As Tiff = _Tiff
                Do While Exif IsNot Nothing
                    _Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                    Exit Do
                Loop
            End Set
        End Property
    End Class
End Namespace
