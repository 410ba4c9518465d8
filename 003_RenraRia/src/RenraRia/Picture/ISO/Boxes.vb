Imports System.IO
Imports System.Text

Namespace RenraRia.Picture.ISO
    ''' <summary>
    ''' Reads the whole payload through the FullBox stream constructor and then splits it. Touching
    ''' Data here loads the bytes at once, even when the root is sparse. Byte 0 is the version and
    ''' bytes 1 to 3 are the flags. The remaining bytes are read as consecutive 8-byte records, each
    ''' a rate followed by an initial delay.
    ''' </summary>
    Public Class BoxProgressiveDownloadInfo
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer
        Protected _Rate() As UInteger
        Protected _InitialDelay() As UInteger

        Public Sub New(Root As BMFF, Parent As BoxContainer, Stream As Stream, Length As UInteger)
            MyBase.New(Root, Parent, Stream, qi.gdo("tŧɫͯ"), Length)

            Dim pdi = Data

            _Version = CInt(pdi(0))
            ' The three flag bytes are combined big-endian into one 24-bit value. For example,
            ' bytes 00 01 02 give 0x000102, which is 258.
            _Flags = (System.Convert.ToInt32(pdi(1)) << 16) Or (System.Convert.ToInt32(pdi(2)) << 8) Or pdi(3)
            Dim lRate As New List(Of UInteger), lInitialDelay As New List(Of UInteger)
            For I As Integer = 4 To pdi.GetUpperBound(0) Step 8
                lRate.Add(_Convert.getUInteger(pdi, I))
                lInitialDelay.Add(_Convert.getUInteger(pdi, I + 4))
            Next
            _Rate = lRate.ToArray
            _InitialDelay = lInitialDelay.ToArray
        End Sub

        ''' <summary>
        ''' Number of rate and delay records. Rate and InitialDelay accept indexes from 0 to Count-1
        ''' and share that range.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _Rate.Length
            End Get
        End Property

        ''' <summary>
        ''' Because this is the default property, box(i) returns the rate of record i.
        ''' </summary>
        Default Public ReadOnly Property Rate(Index As Integer) As UInteger
            Get
                Return _Rate(Index)
            End Get
        End Property

        Public ReadOnly Property InitialDelay(Index As Integer) As UInteger
            Get
                Return _InitialDelay(Index)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Parses a box whose payload is a run of 4-byte track IDs. It reads straight from the stream
    ''' into the inherited _Buffer instead of going through FullBox, so there is no sparse deferral.
    ''' </summary>
    Public Class BoxTrakReference
        Inherits Box

        Protected _TrackIDs() As UInteger

        Public Sub New(Root As BMFF, Parent As BoxContainer, Stream As Stream, Length As UInteger)
            _Root = Root
            _Parent = Parent
            _BoxType = qi.gdo("pűɧͧ")
            _Length = Length
            ' The declared length includes the 8-byte header, which has already been consumed. For
            ' example, a Length of 20 leaves 12 bytes, which yields three IDs.
            Length -= 8
            ' l starts at 1 so the loop runs at least once. After that it stops when the payload
            ' is used up or when Read returns 0 at the end of the stream.
            Dim l As Integer = 1
            Dim refs As New List(Of UInteger)

            While Length > 0 AndAlso l > 0
                l = Stream.Read(_Buffer, 0, 4)
                If l > 0 Then
                    refs.Add(_Convert.getUInteger(_Buffer, 0))
                End If
                ' Subtracts the number of bytes actually read, so a short read near the end of the
                ' stream still counts down.
                Length -= CUInt(l)
            End While
            _TrackIDs = refs.ToArray
        End Sub

        ''' <summary>
        ''' Callers receive the stored array itself, not a copy.
        ''' </summary>
        Public Function TrackIDs() As UInteger()
            Return _TrackIDs
        End Function

        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Holds the payload bytes of a box, parsed either from a byte array or from a stream. Length
    ''' selects the sizing rule. A value above 1 is the total size including the 8-byte header. A
    ''' value of 1 means a 64-bit size follows. Any other value means the box runs to the end. In
    ''' sparse mode the stream constructor records only the position and length, and Data reads the
    ''' bytes on first access and caches them.
    ''' </summary>
    Public Class FullBox
        Inherits Box

        ''' <summary>
        ''' Cached payload. It stays Nothing in sparse mode until Data is first read.
        ''' </summary>
        Private _Data() As Byte
        ''' <summary>
        ''' Payload length, recorded only on the sparse paths.
        ''' </summary>
        Private _DataLen As ULong
        ''' <summary>
        ''' Stream offset where the payload starts, used by the deferred read in Data.
        ''' </summary>
        Private _FileDataPos As Long

        ''' <summary>
        ''' Offset must point just past the 8-byte header inside Data.
        ''' </summary>
        Protected Sub New(Root As BMFF, Parent As BoxContainer, Data As Byte(), Offset As Integer, Name As String, Length As UInteger)
            _Root = Root
            _Parent = Parent
            _BoxType = Name
            _Length = Length

            Select Case Length
                Case Is > 1
                    Length -= 8
                    ' For this box type, a 16-byte extended type sits before the payload. It is
                    ' stored separately and excluded from the payload length.
                    If _BoxType = qi.gdo("qŶɫͥ") Then
                        Dim b(15) As Byte
                        Array.Copy(Data, Offset, b, 0, 16)
                        Offset += 16
                        Length -= 16
                        _ExtendedType = b
                    End If
                    ' Rejects a declared size larger than the bytes remaining after Offset, before
                    ' the copy is attempted.
                    If CLng(Length) > CLng(Data.Length) - Offset Then
                        Throw New ArgumentException()
                    End If
                    ReDim _Data(Length - 1)
                    Array.Copy(Data, Offset, _Data, 0, _Data.Length)
                Case 1
                    Dim b(15) As Byte
                    ' The 64-bit size counts the 8-byte header plus these 8 size bytes, hence the
                    ' 16 subtracted below. For example, a large length of 40 leaves a 24-byte
                    ' payload.
                    _LargeLength = _Convert.getULong(Data, Offset)
                    Offset += 8
                    Dim dl As ULong = _LargeLength
                    dl -= 16UL
                    If _BoxType = qi.gdo("qŶɫͥ") Then
                        Array.Copy(Data, Offset, b, 0, 16)
                        Offset += 16
                        _ExtendedType = b
                        dl -= 16UL
                    End If
                    If dl > CULng(Math.Max(0, Data.Length - Offset)) Then
                        Throw New ArgumentException()
                    End If
                    ReDim _Data(dl - 1)
                    Array.Copy(Data, Offset, _Data, 0, _Data.Length)
                Case Else
                    ' The size extends to the end of the array, so the payload is everything after
                    ' Offset.
                    Length = CUInt(Data.Length - Offset)
                    If _BoxType = qi.gdo("qŶɫͥ") Then
                        Dim b(15) As Byte
                        Array.Copy(Data, Offset, b, 0, 16)
                        Offset += 16
                        Length -= 16
                        _ExtendedType = b
                    End If
                    ReDim _Data(Length - 1)
                    Array.Copy(Data, Offset, _Data, 0, _Data.Length)
            End Select
        End Sub

        ''' <summary>
        ''' Expects the stream to be positioned just after the 8-byte header.
        ''' </summary>
        Public Sub New(Root As BMFF, Parent As BoxContainer, Stream As Stream, Name As String, Length As UInteger)
            _Root = Root
            _Parent = Parent
            _BoxType = Name
            _Length = Length
            Select Case Length
                Case Is > 1
                    Length -= 8
                    If _BoxType = qi.gdo("qŶɫͥ") Then
                        Dim b(15) As Byte
                        Stream.Read(b, 0, 16)
                        Length -= 16
                        _ExtendedType = b
                    End If
                    ' Sparse mode skips over the payload and leaves the stream at the next box.
                    If Root.Sparse Then
                        _DataLen = Length
                        _FileDataPos = Stream.Position
                        Stream.Position += Length
                    Else
                        ' Small payloads are taken with a single Read. Larger ones are copied in
                        ' 64 KiB chunks, for example 100000 bytes as 65536 plus 34464. The chunked
                        ' loop exits early when Read returns 0, so a truncated stream gives a
                        ' shorter _Data.
                        If Length < 32767 Then
                            ReDim _Data(Length - 1)
                            Stream.Read(_Data, 0, CInt(Length))
                        Else
                            Using m As New MemoryStream
                                Dim b(65535) As Byte, l As Integer = b.Length

                                Do
                                    If Length < l Then
                                        l = CInt(Length)
                                    End If
                                    Dim r As Integer = Stream.Read(b, 0, l)
                                    m.Write(b, 0, r)
                                    Length -= CUInt(r)
                                    If r = 0 Then Exit Do
                                Loop While Length > 0
                                _Data = m.ToArray
                                m.Close()
                            End Using
                        End If
                    End If
                Case 1
                    Dim b(15) As Byte
                    ' Reuses the 16-byte buffer. Only its first 8 bytes hold the large size.
                    Stream.Read(b, 0, 8)
                    _LargeLength = _Convert.getULong(b, 0)
                    Dim dl As ULong = _LargeLength
                    dl -= 16UL
                    If _BoxType = qi.gdo("qŶɫͥ") Then
                        Stream.Read(b, 0, 16)
                        _ExtendedType = b
                        dl -= 16UL
                    End If
                    If Root.Sparse Then
                        _DataLen = dl
                        _FileDataPos = Stream.Position
                        Stream.Position += CLng(_DataLen)
                    Else
                        ' Limits the read to the bytes actually left in the stream, so a declared
                        ' size past the end yields only what remains.
                        Dim avail As Long = Math.Max(0L, Stream.Length - Stream.Position)
                        Dim n As Long = If(dl < CULng(avail), CLng(dl), avail)
                        ReDim _Data(CInt(n) - 1)
                        Stream.Read(_Data, 0, _Data.Length)
                    End If
                ' The box runs to the end of the stream. When not sparse, _LargeLength is set to
                ' the bytes read plus the 8-byte header.
                Case Else
                    If Root.Sparse Then
                        _FileDataPos = Stream.Position
                        _DataLen = CULng(Stream.Length - Stream.Position)
                        Stream.Position = Stream.Length
                    Else
                        Using m As New MemoryStream
                            Dim b(65535) As Byte, l As Integer = b.Length, r As Integer

                            Do
                                r = Stream.Read(b, 0, l)
                                m.Write(b, 0, r)
                            Loop While r <> 0
                            _Data = m.ToArray
                            _LargeLength = CULng(_Data.Length) + 8UL
                            m.Close()
                        End Using
                    End If
            End Select
        End Sub

        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached payload, loading it first on sparse roots. Loading moves the shared
        ''' root stream's Position into or past this payload.
        ''' </summary>
        Public Overridable ReadOnly Property Data As Byte()
            Get
                If _Data IsNot Nothing Then Return _Data
                If Root.Sparse Then
                    ' At this size, the bytes are read from the payload start to the end of the
                    ' stream in 64 KiB chunks rather than being limited to _DataLen.
                    If _DataLen >= Int32.MaxValue Then
                        Using m As New MemoryStream
                            Dim b(65535) As Byte, l As Integer = b.Length, r As Integer

                            With _Root.Stream
                                .Position = _FileDataPos
                                Do
                                    r = .Read(b, 0, l)
                                    m.Write(b, 0, r)
                                Loop While r <> 0
                            End With
                            _Data = m.ToArray
                            m.Close()
                        End Using
                    Else
                        ' Reads the smaller of the recorded length and the bytes left after
                        ' _FileDataPos, then keeps the result so later calls skip the stream.
                        Dim avail As Long = Math.Max(0L, _Root.Stream.Length - _FileDataPos)
                        Dim n As Long = Math.Min(CLng(_DataLen), avail)
                        ReDim _Data(CInt(n) - 1)
                        With _Root.Stream
                            .Position = _FileDataPos
                            _Root.Stream.Read(_Data, 0, _Data.Length)
                        End With
                    End If
                End If
                Return _Data
            End Get
        End Property

        'Return string dump of Data
        Public Function DataDump(bpl As Integer, Optional Indent As Integer = 0, Optional IndentChar As String = vbTab, Optional Delimiter As Char = " "c) As String
            ' Each output row holds the indent, a 1-based row counter, a separator and the
            ' delimiter, followed by up to bpl formatted bytes. For example, 20 bytes with bpl 8
            ' give rows of 8, 8 and 4 bytes. bpl must be at least 1, because c only advances
            ' inside the inner loop.
            Dim i, c As Integer
            Dim sb As StringBuilder

            ' Reading Data here also triggers the sparse load, which is why the loop below can use
            ' _Data directly.
            If Data Is Nothing Then Return qi.gdo("")

            i = 1
            c = 0
            sb = New StringBuilder

            Do
                sb.Append(JPEG.Indent(Indent, IndentChar) & i.ToString(qi.gdo("Fĵ")) & qi.gdo(";") & Delimiter)
                For j As Integer = 0 To Math.Min(_Data.Length - c, bpl) - 1
                    sb.Append(qi.gdo("!") & _Data(c).ToString(qi.gdo("FĲ")))
                    c += 1
                Next
                sb.AppendLine()
                i += 1
            Loop While c < _Data.Length
            ' Trims the last two characters so the result does not end with the line break
            ' appended after the final row.
            Return sb.ToString(0, sb.Length - 2)
        End Function

    End Class

End Namespace
