' Parses boxes of an ISO base media file (BMFF) from a stream into a tree. A media-data box either
' copies its payload into memory or, when the root's Sparse flag is set, skips it and keeps only
' its offset and length so it can be read from Root.Stream later. Container boxes build their
' children by calling the root's Read method repeatedly while the stream stays positioned just
' after each child. Containers also offer lookups by type and index. The movie-header box decodes
' its timing fields from the FullBox payload, choosing offsets by the version byte. Each
' constructor consumes bytes from the stream's current position, so boxes must be built in file
' order; lazy data reads then seek the root stream.
Imports System.IO
Imports System.Text
Imports RenraRia.Picture.ISO.Box

Namespace RenraRia.Picture.ISO

#Region "BMFF Boxes"
#Region "Media Data Box"
    ''' <summary>
    ''' Leaf box whose payload is raw bytes; it records where in the file the payload starts
    ''' (_AddressOffset) and how long it is (_DataLen), whether or not the bytes are loaded.
    ''' </summary>
    Public Class BoxMediaData
        Inherits Box
        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
        'Media data box types: mdat, free, skip, wide
        Protected _Data() As Byte
        ''' <summary>
        ''' Absolute stream position of the first payload byte, used by both Data properties to seek
        ''' or to translate file addresses into array indexes.
        ''' </summary>
        Protected _AddressOffset As ULong
        ''' <summary>
        ''' Payload length without the header; in sparse mode it is the only record of how much to
        ''' read later.
        ''' </summary>
        Protected _DataLen As ULong

        Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Length As UInteger)
            _Root = Root
            _Parent = Parent
            _BoxType = "MDAT"
            _Length = Length
            ' Sums the sizes of the boxes the root already holds, which are the boxes before this
            ' one, giving the offset of this box's header; the header size is added per case
            ' below.
            For I As Integer = 0 To Root.Count - 1
                _AddressOffset += Root(I).LargeLength
            Next
            ' Length is the 32-bit size field: above 1 is a normal size, 1 means a 64-bit size
            ' follows, anything else (0) means the box runs to end of stream.
            Select Case Length
                Case Is > 1L
                    ' Removes the 8-byte size+type header so Length becomes the payload size, e.g.
                    ' a size of 100 leaves 92 payload bytes.
                    Length -= 8
                    _AddressOffset += 8
                    _DataLen = Length
                    If Root.Sparse = True Then 'Don't load data into memory
                        ' Skips the payload so the next box is read from the right place.
                        Stream.Position += Length
                    Else
                        ' Small payloads are read in one call straight into an array sized to the
                        ' payload.
                        If Length < 32767 Then
                            'Use byte array
                            ReDim _Data(0 To CInt(Length - 1UL))
                            Stream.Read(_Data, 0, CInt(Length))
                        Else
                            'May be too big to load into byte array. Use MemoryStream instead.
                            Using MS As New MemoryStream
                                Dim Buffer(0 To 65535) As Byte
                                Dim BytesRead As Integer
                                Dim BytesToRead As Integer = Buffer.Length
                                Do
                                    ' Shrinks the last read so the loop never consumes bytes
                                    ' belonging to the next box; e.g. 70000 bytes left reads 65536
                                    ' then 4464.
                                    If Length < BytesToRead Then BytesToRead = CInt(Length)
                                    'Read on to Buffer
                                    BytesRead = Stream.Read(Buffer, 0, BytesToRead)
                                    MS.Write(Buffer, 0, BytesRead)
                                    ' The loop also stops if Read returns 0, so a truncated stream
                                    ' yields a shorter _Data instead of spinning.
                                    Length -= CUInt(BytesRead)
                                Loop While BytesRead <> 0 AndAlso Length <> 0
                                _Data = MS.ToArray
                                MS.Close()
                            End Using
                        End If
                    End If
                ' 64-bit size form: the header is 16 bytes (size, type, 8-byte large size).
                Case 1L
                    'LargeLength
                    _AddressOffset += 16
                    Dim Buffer(0 To 15) As Byte
                    Stream.Read(Buffer, 0, 8)
                    ' The 8 bytes just read are the large size, which counts the whole box
                    ' including its 16-byte header.
                    _LargeLength = _Convert.getULong(Buffer, 0)
                    ' A large size below 16 would make the payload length negative, so the box is
                    ' rejected.
                    If _LargeLength < 16UL Then
                        Throw New InvalidDataException("Box large length is smaller than its header.")
                    End If
                    ' Payload size after the 16-byte header, e.g. a large size of 1000 leaves 984.
                    Dim RemainingBytes As ULong = _LargeLength - 16UL
                    If _BoxType = "uuid" Then
                        'uuid type - 128 bit unique identifier
                        Stream.Read(Buffer, 0, 16)
                        _ExtendedType = Buffer
                        If RemainingBytes < 16UL Then
                            Throw New InvalidDataException("Box large length is smaller than its header.")
                        End If
                        'subtract the extra 16 bytes
                        RemainingBytes -= 16UL
                    End If
                    _DataLen = RemainingBytes
                    ' Bytes actually left in the stream, floored at 0 so a position past the end
                    ' cannot go negative.
                    Dim AvailableBytes As ULong = CULng(Math.Max(0L, Stream.Length - Stream.Position))
                    ' Clamps the read to what the stream holds: with 984 payload bytes declared
                    ' but only 500 left, 500 are skipped or read while _DataLen still reports 984.
                    Dim BytesInStream As ULong = Math.Min(RemainingBytes, AvailableBytes)
                    If Root.Sparse = True Then
                        'Don't load data into memory
                        Stream.Position += CLng(BytesInStream)
                    Else
                        'Use byte array
                        ReDim _Data(0 To CInt(BytesInStream - 1L))
                        Stream.Read(_Data, 0, CInt(BytesInStream))
                    End If
                ' Size 0: the payload is everything from here to the end of the stream.
                Case Else
                    'Size not set. Box extends to end of file.
                    _AddressOffset += 8
                    If Root.Sparse = True Then
                        'Don't load data into memory
                        _DataLen = CUInt(Stream.Length - Stream.Position)
                        Stream.Position = Stream.Length
                    Else
                        Using MS As New MemoryStream
                            Dim Buffer(0 To 65535) As Byte
                            Dim BytesRead As Integer
                            Dim BytesToRead As Integer = Buffer.Length
                            Do
                                'Read on to Buffer
                                BytesRead = Stream.Read(Buffer, 0, BytesToRead)
                                MS.Write(Buffer, 0, BytesRead)
                            Loop While BytesRead <> 0
                            _Data = MS.ToArray
                            ' Records the real box size as payload plus the 8-byte header, since
                            ' the size field gave none.
                            _LargeLength = CULng(_Data.Length) + 8UL
                            MS.Close()
                        End Using
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' The raw data byte array
        ''' </summary>
        Public ReadOnly Property Data As Byte()
            Get
                ' Returns the cached array when the constructor loaded it or an earlier call
                ' already filled it.
                If _Data IsNot Nothing Then Return _Data
                ' Lazy load for sparse mode: seeks Root.Stream to the payload start and reads
                ' _DataLen bytes, caching them in _Data for later calls; outside sparse mode with
                ' no data it returns Nothing.
                If _Root.Sparse = True Then
                    If _DataLen < 32767 Then
                        'Use byte array
                        Root.Stream.Position = CLng(_AddressOffset)
                        ReDim _Data(0 To CInt(_DataLen - 1L))
                        Root.Stream.Read(_Data, 0, _Data.Length)
                    Else
                        'May be too big to load into byte array. Use MemoryStream instead.
                        Using MS As New MemoryStream
                            Dim Buffer(0 To 65535) As Byte
                            Dim BytesRead As Integer
                            Dim BytesToRead As Integer = Buffer.Length
                            Dim RemainingBytes As ULong = _DataLen
                            Root.Stream.Position = CLng(_AddressOffset)
                            Do
                                ' Caps each chunk to the bytes still owed so the read stops at the
                                ' payload end.
                                If RemainingBytes < CULng(BytesToRead) Then BytesToRead = CInt(RemainingBytes)
                                'Read on to Buffer
                                BytesRead = Root.Stream.Read(Buffer, 0, BytesToRead)
                                MS.Write(Buffer, 0, BytesRead)
                                RemainingBytes -= CULng(BytesRead)
                            Loop While BytesRead <> 0 AndAlso RemainingBytes <> 0
                            _Data = MS.ToArray
                            MS.Close()
                        End Using
                    End If
                End If
                Return _Data
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy of Length bytes starting at the absolute file Address, without loading
        ''' the whole payload in sparse mode.
        ''' </summary>
        Public ReadOnly Property Data(ByVal Address As ULong, ByVal Length As Integer) As Byte()
            Get
                'Don't load large images data into memory.
                Dim _tmpData(0 To Length - 1) As Byte
                'Does the file data come straight from the file stream? Or has the data been modified during runtime ?
                If _Data IsNot Nothing Then
                    ' Translates the file address into an index in _Data, e.g. AddressOffset 40
                    ' and Address 48 copy from _Data(8).
                    Array.Copy(_Data, CInt(Address - Me.AddressOffset), _tmpData, 0, Length)
                    Return _tmpData
                ElseIf _Root.Sparse = True Then
                    'No. Use the stream
                    With _Root.Stream
                        ' In sparse mode the stream is read at the absolute address directly.
                        .Position = CLng(Address)
                        .Read(_tmpData, 0, Length)
                    End With
                    Return _tmpData
                End If
                ' Neither loaded data nor sparse mode: nothing to read from.
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property AddressOffset As ULong
            Get
                Return _AddressOffset
            End Get
        End Property
        ''' <summary>
        ''' Writes the box type, full size and extended type, then the payload offset and a short
        ''' dump of the first bytes.
        ''' </summary>
        Public Overrides Function Debug(Optional ByVal Indent As Integer = 0,
                            Optional IndentString As String = vbTab,
                            Optional PaddChar As Char = " "c) As String
            Dim SB As New StringBuilder
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & _BoxType & "(" & LargeLength.ToString & ")(" & BMFF.UUID(_ExtendedType))
            Indent += 1
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "AddressOffset" & PaddChar & _AddressOffset)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "Data:")
            SB.AppendLine(DataDump(5, Indent, IndentString, PaddChar))
            Indent -= 1
            ' Drops the trailing two-character line break added by the last AppendLine.
            Return SB.ToString(0, SB.Length - 2)
        End Function
        ''' <summary>
        ''' Prints rows of up to 16 bytes each, numbered from 001, as decimal values padded to two
        ''' digits; rows are printed while the counter is below BytesPerLine, so 5 gives 4 rows (64
        ''' bytes at most).
        ''' </summary>
        Public Function DataDump(ByVal BytesPerLine As Integer, Optional ByVal Indent As Integer = 0,
                            Optional IndentString As String = vbTab,
                            Optional PaddChar As Char = " "c) As String
            ' Sparse boxes whose data has not been loaded produce no dump.
            If _Data Is Nothing Then Return ""
            Dim ToChar As Integer = 1
            Dim Cursor As Integer = 0
            Dim Out As New StringBuilder

            Do
                Out.Append(JPEG.Indent(Indent, IndentString) & ToChar.ToString("000") & "." & PaddChar)
                For j As Integer = 0 To Math.Min((_Data.Length - Cursor), 16) - 1
                    Out.Append(" " & _Data(Cursor).ToString("00"))
                    Cursor += 1
                Next
                Out.AppendLine()
                ToChar += 1
            Loop While ToChar < BytesPerLine
            ' Adds an ellipsis row when the dump stopped before the end of the payload.
            If Cursor < _Data.Length Then
                Out.AppendLine(JPEG.Indent(Indent, IndentString) & Chr(160) & PaddChar & "...")
            End If
            Return Out.ToString(0, Out.Length - 2)
        End Function
    End Class
#End Region
#Region "Movie Box"
    ''' <summary>
    ''' Box whose payload is a sequence of child boxes, kept in _NestedBoxes in stream order.
    ''' </summary>
    Public Class BoxContainer
        Inherits Box
        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' For derived boxes that read their own payload: Length is ByRef and reduced by the 8-byte
        ''' header, so the caller gets the payload size back.
        ''' </summary>
        Protected Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal BoxType As String, ByRef Length As UInteger) 'Length defaults to 1
            _Parent = Parent
            _Root = Root
            _BoxType = BoxType
            _Length = Length
            Length -= 8
        End Sub
        Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal BoxType As String, ByVal Length As UInteger)
            _Parent = Parent
            _Root = Root
            _BoxType = BoxType
            _Length = Length
            Length -= 8
            ' Reads children until their sizes use up the payload or the root's reader returns
            ' Nothing; each Read call advances the stream past one child.
            While Length > 0UL
                Dim B As Box = _Root.Read(_Root, Me)
                If B Is Nothing Then
                    Exit While
                End If
                ' Length holds the bytes still unread in this container, e.g. a 100-byte container
                ' with a 40-byte child has 52 left after the 8-byte header and that child.
                Length -= B.Length
                _NestedBoxes.Add(B)
            End While
            ' Frees spare list capacity once parsing is done, since the child list only grows
            ' during construction.
            _NestedBoxes.TrimExcess()
        End Sub
        Protected _NestedBoxes As New List(Of Box)
        Public ReadOnly Property NestedBoxes As List(Of Box)
            Get
                Return _NestedBoxes
            End Get
        End Property
        Public ReadOnly Property Item(ByVal BoxType As String) As Box
            Get
                ' First direct child with the given type; nested levels are not searched and
                ' Nothing is returned on no match.
                Return _NestedBoxes.Find(Function(b) b.BoxType = BoxType)
            End Get
        End Property
        Public ReadOnly Property Item(ByVal Index As Integer) As Box
            Get
                Return _NestedBoxes(Index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _NestedBoxes.Count
            End Get
        End Property
        Public Overrides Function Debug(Optional ByVal Indent As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal PaddChar As Char = " "c) As String
            Dim Out As New StringBuilder
            ' Appends the child count to the base line, then each child's dump one indent deeper.
            Out.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar) & "Count" & PaddChar & Count)
            Indent += 1
            For I As Integer = 0 To _NestedBoxes.Count - 1
                Out.AppendLine(_NestedBoxes(I).Debug(Indent, IndentString, PaddChar))
            Next
            Indent -= 1
            Return Out.ToString(0, Out.Length - 2)
        End Function

        ''' <summary>
        ''' Depth-first, pre-order search: a child's subtree is fully searched before the next
        ''' sibling, so with children [A containing X, X] the X inside A is returned.
        ''' </summary>
        Public Function FindNearestBoxDown(ByVal BoxType As String) As Box
            For I As Integer = 0 To _NestedBoxes.Count - 1
                Dim bbox As Box = _NestedBoxes(I)
                If bbox.BoxType = BoxType Then
                    Return bbox
                Else
                    Dim NestedContainer As BoxContainer = TryCast(bbox, BoxContainer)
                    If NestedContainer Is Nothing Then Continue For
                    bbox = DirectCast(bbox, BoxContainer).FindNearestBoxDown(BoxType)
                    If bbox Is Nothing Then Continue For
                    Return bbox
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the FindIndex-th match (counting from 0, since CurrentIndex starts at -1). At
        ''' each level the direct children are counted before any nested ones. CurrentIndex is ByRef
        ''' so the count carries across recursive calls. With FindIndex 1, the second match found in
        ''' that order is returned.
        ''' </summary>
        Public Overrides Function FindBox(ByVal BoxType As String,
                                          ByVal FindIndex As Integer,
                                          ByVal MaxDepth As Integer,
                                          Optional ByRef CurrentIndex As Integer = -1,
                                          Optional ByVal FindDepth As Integer = 0) As Box
            For I As Integer = 0 To _NestedBoxes.Count - 1
                If _NestedBoxes(I).BoxType = BoxType Then
                    CurrentIndex += 1
                    If CurrentIndex = FindIndex Then
                        Return _NestedBoxes(I)
                    End If
                End If
            Next
            ' MaxDepth below 0 means unlimited depth; otherwise nested containers are searched
            ' only while FindDepth is below MaxDepth, so MaxDepth 0 checks direct children only.
            If MaxDepth < 0 OrElse MaxDepth > FindDepth Then
                'We haven't yet found what we are looking for
                'Search sub directories
                For I As Integer = 0 To _NestedBoxes.Count - 1
                    ' Skips boxes that report they are not containers before the DirectCast.
                    If _NestedBoxes(I).IsContainer = False Then Continue For 'Box is not a container
                    Dim cbox As Box = DirectCast(_NestedBoxes(I), BoxContainer).FindBox(BoxType, FindIndex, MaxDepth, CurrentIndex, FindDepth + 1)
                    If cbox IsNot Nothing Then
                        Return cbox
                    End If
                Next
            End If
            Return Nothing
        End Function
    End Class
#End Region
    ''' <summary>
    ''' Track container: reads its children using the general container constructor, tagged with the
    ''' type "TRAK".
    ''' </summary>
    Public Class BoxTrak
        Inherits BoxContainer
        Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Length As UInteger)
            MyBase.New(Root, Parent, Stream, "TRAK", Length)
        End Sub
    End Class
    ''' <summary>
    ''' Movie container: reads its children using the general container constructor, tagged with the
    ''' type "MOOV".
    ''' </summary>
    Public Class BoxMovie
        Inherits BoxContainer
        Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Length As UInteger)
            MyBase.New(Root, Parent, Stream, "MOOV", Length)
        End Sub
    End Class
#End Region
#Region "FULLBOX Classes"
#Region "SYS::Movie Header"
    ''' <summary>
    ''' Movie-header box: the FullBox payload begins with a version byte and three flag bytes,
    ''' followed by timing fields whose offsets depend on the version.
    ''' </summary>
    Public Class BoxMovieHeader
        Inherits FullBox
        Sub New(ByVal Root As BMFF, ByVal Parent As BoxContainer, ByVal Stream As Stream, ByVal Length As UInteger)
            MyBase.New(Root, Parent, Stream, "MVHD", Length)
            ' Reads the payload once; byte 0 is the version that every property below switches on.
            Dim Data() As Byte = Me.Data
            _Version = Data(0)
            _Flags = (Data(1) << 0) Or (Data(2) << 0) Or Data(3)
        End Sub
        Protected _Version As Integer
        Protected _Flags As Integer
        ReadOnly Property CreationTime As DateTime
            Get
                Select Case _Version
                    Case 0
                        ' Seconds since midnight 1 January 1904; version 0 stores times as 32-bit
                        ' values, version 1 as 64-bit values.
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 4))
                    Case 1
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 4))
                End Select
                ' Unknown versions return the default DateTime value.
                Return Nothing
            End Get
        End Property
        ReadOnly Property ModificationTime As DateTime
            Get
                Select Case _Version
                    Case 0
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 8))
                    Case 1
                        ' In version 1 the 8-byte creation time at offset 4 pushes the
                        ' modification time to offset 12.
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 12))
                End Select
                Return Nothing
            End Get
        End Property
        ReadOnly Property TimeScale As UInteger
            Get
                'an integer that specifies the time-scale for this movie; that is, the number of time units that pass per second in its time coordinate system. A time coordinate system that measures time in sixtieths of a second, for example, has a time scale of 60.
                Select Case _Version
                    Case 0 : Return _Convert.getUInteger(Me.Data, 12)
                    ' In version 1 the two 8-byte times push the time scale from offset 12 to
                    ' offset 20.
                    Case 1 : Return _Convert.getUInteger(Me.Data, 20)
                End Select
                Return Nothing
            End Get
        End Property
        ReadOnly Property Duration As ULong
            Get
                'an integer that declares length of this movie (in the time scale). The duration of the longest track, if the duration of a track can be established; otherwise, it is the sum of the durations of all tracks. If the duration cannot be determined then duration is set to all 1s.
                Select Case _Version
                    Case 0 : Return _Convert.getUInteger(Me.Data, 16)
                    ' In version 1 duration is 64-bit at offset 24, right after the time scale.
                    Case 1 : Return _Convert.getULong(Me.Data, 24)
                End Select
                Return Nothing
            End Get
        End Property
        ReadOnly Property DurationInTS As TimeSpan
            Get
                ' Whole seconds from integer division, e.g. Duration 90000 with TimeScale 600
                ' gives 150 seconds; any fraction is dropped.
                Return New TimeSpan(0, 0, CInt(Duration \ TimeScale))
            End Get
        End Property
        ReadOnly Property Rate As Double
            Get
                'an integer/fixed point that specifies whole value after decimal point is playback rate; a “1.0” is normal forward playback. 2 byte value before decimal point, 2 bytes after. 
                Dim Data() As Byte = Me.Data
                Dim b1, b2 As Double
                Select Case _Version
                    Case 0
                        ' Version 0: the integer part of the rate is at offset 20 and the
                        ' fractional part at offset 22.
                        b1 = _Convert.getShort(Data, 20)
                        b2 = _Convert.getShort(Data, 22)
                    Case 1
                        b1 = _Convert.getShort(Data, 32)
                        b2 = _Convert.getShort(Data, 34)
                    Case Else
                        Return 0
                End Select
                ' Combines the two parts by scaling the second down by a power of ten taken from
                ' BMFF.GetDigitCount.
                Return b1 + (b2 / (10 ^ BMFF.GetDigitCount(b2)))
            End Get
        End Property
        ''' <summary>
        ''' Adds the decoded timing fields and rate under the base FullBox dump.
        ''' </summary>
        Public Overrides Function Debug(Optional ByVal Indent As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal PaddChar As Char = " "c) As String
            Dim SB As New StringBuilder
            SB.AppendLine(MyBase.Debug(Indent, IndentString, PaddChar))
            Indent += 1
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "CreationTime" & PaddChar & Me.CreationTime.ToString)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "ModificationTime" & PaddChar & Me.ModificationTime.ToString)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "TimeScale" & PaddChar & Me.TimeScale.ToString)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "Duration" & PaddChar & Me.Duration.ToString)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "DurationInTS" & PaddChar & Me.DurationInTS.ToString)
            SB.AppendLine(JPEG.Indent(Indent, IndentString) & "Rate" & PaddChar & Me.Rate.ToString)
            Indent -= 1
            Return SB.ToString(0, SB.Length - 2)
        End Function
        ''' <summary>
        ''' The movie header holds fields only, so container searches skip it.
        ''' </summary>
        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
#End Region
#End Region
End Namespace
