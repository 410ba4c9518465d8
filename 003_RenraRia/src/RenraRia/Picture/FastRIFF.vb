' Parses a RIFF container held in a seekable stream or byte array into a flat list of chunk
' descriptors, each recording a FourCC, data offset and length, without copying any chunk data.
' The stream and byte-array constructors run Initialize, which checks the "RIFF" tag, compares the
' declared size with the stream length, matches an optional form-type signature, and then walks
' the top-level chunks to the end of the stream. Failures are not thrown; they are reported
' through LastErrCode and LastException. Chunk bytes are read or overwritten later through
' FastChunk.Data with the same stream, so that stream must stay open and keep its layout. The list
' can be edited, searched and enumerated, and the class also keeps a cursor of its own for its
' IEnumerator members.
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture

    Public Class FastRIFF
        Implements IEnumerable(Of FastRIFF.FastChunk)
        Implements IEnumerator(Of FastRIFF.FastChunk)
        Implements IDisposable

        Public Shared IConvert As New IConvert
        ''' <summary>
        ''' Holds descriptors only. After Initialize they are in file order, but Add, Insert and the
        ''' Remove methods can change that order.
        ''' </summary>
        Protected _Chunks As New List(Of FastChunk)
        ''' <summary>
        ''' Set by the signature-only constructor, or by Initialize only after the bytes matched.
        ''' DataLength counts its length.
        ''' </summary>
        Protected _Signature As String = Nothing
        Protected _LastErrCode As ErrCode = ErrCode.NoError
        Protected _LastException As Exception
        ''' <summary>
        ''' Dispose leaves this stream alone, so whoever passed it in still has to close it.
        ''' </summary>
        Protected _Stream As System.IO.Stream

        ''' <summary>
        ''' Attaches no stream and parses nothing, so chunks arrive only through Add or Insert.
        ''' </summary>
        Public Sub New(ByVal Signature As String)
            _Signature = Signature
        End Sub

        ''' <summary>
        ''' MemoryStream is seekable and writable over the given array, so FastChunk.Data writes
        ''' land in that array. The result of Initialize is dropped here, so callers must read
        ''' LastErrCode.
        ''' </summary>
        Public Sub New(ByVal Data() As Byte, Optional ByVal Signature As String = Nothing)
            _Stream = New System.IO.MemoryStream(Data)
            Initialize(Signature)
        End Sub

        Public Sub New(ByVal Stream As System.IO.Stream, Optional ByVal Signature As String = Nothing)
            _Stream = Stream
            Initialize(Signature)
        End Sub

        ''' <summary>
        ''' Stops at the first failed check and sets LastErrCode. Chunks parsed before an exception
        ''' stay in the list.
        ''' </summary>
        Protected Function Initialize(ByVal Signature As String) As Boolean
            _LastErrCode = ErrCode.NoError
            If _Stream Is Nothing Then
                _LastErrCode = ErrCode.NoData
                Return False
            End If
            If _Stream.CanSeek = False Then
                _LastErrCode = ErrCode.NoSeekable
                Return False
            End If
            Dim streamlen As Integer = _Stream.Length
            Dim tryread, fsize As UInt32
            Dim n As Integer = 0
            _Stream.Position = 0
            Dim rbuff(3) As Byte
            _Stream.Read(rbuff, 0, 4)
            If System.Text.Encoding.Default.GetString(rbuff) <> "RIFF" Then
                _LastErrCode = ErrCode.NoRIFFSignature
                Return False
            End If
            _Stream.Read(rbuff, 0, 4)
            fsize = IConvert.getUInteger(rbuff, 0)
            ' The size field counts everything after the first 8 bytes, so a 1,000-byte stream
            ' must declare 992. Any trailing bytes or truncation fail this check.
            If fsize + 8 <> streamlen Then
                _LastErrCode = ErrCode.FileSizeDifference
                Return False
            End If

            ' With no signature, the four form-type bytes are not skipped, so the loop below reads
            ' them as the first chunk's FourCC.
            If String.IsNullOrEmpty(Signature) = False Then
                Dim buff(Signature.Length - 1) As Byte
                _Stream.Read(buff, 0, Signature.Length)
                If System.Text.Encoding.Default.GetString(buff) <> Signature Then
                    _LastErrCode = ErrCode.FiletypeSignatureDifferent
                    Return False
                End If
                _Signature = Signature
                ' Odd-length text is followed by one pad byte. For example, a 3-character
                ' signature ends at offset 11, and this seek moves to 12.
                If _Signature.Length And 1 Then
                    _Stream.Seek(1, System.IO.SeekOrigin.Current)
                End If
            End If

            ' Each FastChunk constructor leaves the stream at the next chunk header. A chunk whose
            ' length exceeds the remaining bytes throws and ends parsing with ErrCode.Exception.
            Do While _Stream.Position < _Stream.Length
                Dim newf As FastChunk = Nothing
                Try
                    newf = New FastChunk(_Stream)
                Catch ex As Exception
                    _LastErrCode = ErrCode.Exception
                    _LastException = ex
                    Return False
                End Try
                _Chunks.Add(newf)
            Loop
            Return True
        End Function

        ''' <summary>
        ''' Recomputes the size from the current list rather than the file. With signature "WAVE"
        ''' and data lengths 16 and 3, the total is 8+4+(16+8)+(3+1+8)=48.
        ''' </summary>
        Public ReadOnly Property DataLength() As Integer
            Get
                Dim ds As Integer = 8 'The RIFF.RIFF.FourCC & the data length of the RIFF data.
                If String.IsNullOrEmpty(_Signature) = False Then ds += _Signature.Length
                For i As Integer = 0 To _Chunks.Count - 1
                    ds += _Chunks(i).ChunkSize
                Next
                Return ds
            End Get
        End Property

        Public Function Data() As Binary
            ' Rewinds the shared stream before handing it on. A non-seekable stream yields
            ' Nothing.
            If _Stream.CanSeek = False Then Return Nothing
            _Stream.Position = 0
            Return New Binary(_Stream, , "RIFF", BinaryCharSet.Default, -1)
        End Function

        Public ReadOnly Property LastErrCode() As ErrCode
            Get
                Return _LastErrCode
            End Get
        End Property

        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastException
            End Get
        End Property

        Public Sub ClearErr()
            _LastErrCode = ErrCode.NoError
            _LastException = Nothing
        End Sub

        ''' <summary>
        ''' Appends with no check for duplicate FourCCs and returns the new index.
        ''' </summary>
        Public Function Add(ByVal Chunk As FastChunk) As Integer
            Me._Chunks.Add(Chunk)
            Return Me._Chunks.Count - 1
        End Function

        Public Function Insert(ByVal Index As Integer, ByVal Chunk As FastChunk) As Boolean
            ' An Index equal to Count appends at the end.
            If Index < 0 OrElse Index > Me._Chunks.Count Then Return False
            Me._Chunks.Insert(Index, Chunk)
            Return True
        End Function

        Public Overloads Function IndexOf(ByVal Chunk As FastChunk) As Integer
            Return Me._Chunks.IndexOf(Chunk)
        End Function

        Public Overloads Function IndexOf(ByVal Chunk As FastChunk, ByVal StartInd As Integer) As Integer
            Return Me._Chunks.IndexOf(Chunk, StartInd)
        End Function

        Public Overloads Function IndexOf(ByVal Chunk As FastChunk, ByVal StartInd As Integer, ByVal Count As Integer) As Integer
            Return Me._Chunks.IndexOf(Chunk, StartInd, Count)
        End Function

        ''' <summary>
        ''' Returns the index of the first chunk whose FourCC equals the text, or -1 if none does.
        ''' </summary>
        Public Overloads Function IndexOf(ByVal fourcc As String) As Integer
            Return Me._Chunks.FindIndex(Function(ByVal ch As FastChunk) ch.FourCC = fourcc)
        End Function

        Public Overloads Function IndexOf(ByVal fourcc As String, ByVal startInd As Integer) As Integer
            Return Me._Chunks.FindIndex(startInd, Function(ByVal ch As FastChunk) ch.FourCC = fourcc)
        End Function

        Public Overloads Function IndexOf(ByVal fourcc As String, ByVal startInd As Integer, ByVal Count As Integer) As Integer
            Return Me._Chunks.FindIndex(startInd, Count, Function(ByVal ch As FastChunk) ch.FourCC = fourcc)
        End Function

        Public Function RemoveAt(ByVal index As Integer) As Boolean
            If index < 0 OrElse index >= Me._Chunks.Count Then Return False
            Me._Chunks.RemoveAt(index)
            Return True
        End Function

        Public Overloads Function Remove(ByVal Chunk As FastChunk) As Boolean
            Return Me._Chunks.Remove(Chunk)
        End Function

        ''' <summary>
        ''' StartInd comes back as the removed index, or -1. The next chunk shifts into that index,
        ''' so passing the value back continues the search.
        ''' </summary>
        Public Overloads Function Remove(ByVal FourCC As String, Optional ByRef StartInd As Integer = 0) As Boolean
            StartInd = Me.IndexOf(FourCC, StartInd)
            If StartInd = -1 Then Return False
            Me._Chunks.RemoveAt(StartInd)
            Return True
        End Function

        ''' <summary>
        ''' Returns how many chunks were removed, which is 0 when none match.
        ''' </summary>
        Public Function RemoveAll(ByVal fourcc As String) As Integer
            Return Me._Chunks.RemoveAll(Function(ByVal ch As FastChunk) ch.FourCC = fourcc)
        End Function

        Public Function Count() As Integer
            Return Me._Chunks.Count
        End Function

        Public Overloads Function Exists(ByVal match As Predicate(Of FastChunk)) As Boolean
            Return Me._Chunks.Exists(match)
        End Function

        Public Overloads Function Exists(ByVal Chunk As FastChunk) As Boolean
            Return Me.IndexOf(Chunk) > -1
        End Function

        Public Overloads Function Exists(ByVal fourcc As String) As Boolean
            Return Me.IndexOf(fourcc) > -1
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Integer) As FastChunk
            Get
                ' An out-of-range index gives Nothing instead of throwing.
                If Index < 0 OrElse Index >= Me._Chunks.Count Then Return Nothing
                Return _Chunks(Index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal FourCC As String) As FastChunk
            Get
                ' Only the first chunk with this FourCC is reachable here; use IndexOf with a
                ' start index for later ones.
                Dim n As Integer = Me.IndexOf(FourCC)
                If n > -1 Then Return _Chunks(n)
                Return Nothing
            End Get
        End Property


        Public Function ListChunks() As String
            Dim s As New System.Text.StringBuilder
            For i As Integer = 0 To _Chunks.Count - 1
                With _Chunks(i)
                    ' Each line reads like "data)16(".
                    s.AppendLine(.FourCC & ")" & .DataSize & "(")
                End With
            Next
            If s.Length < 2 Then Return s.ToString
            ' Drops the last two characters, which is the CR LF that AppendLine adds under Windows
            ' line endings.
            Return s.ToString(0, s.Length - 2)
        End Function

        ''' <summary>
        ''' The cursor behind Current, MoveNext and Reset. GetEnumerator ignores it, and every
        ''' caller of these members shares it.
        ''' </summary>
        Protected EnumeratorIndex As Integer = -1

        Private Sub CheckIsValid()
            ' Clamps the cursor after chunks are removed, so Current returns the last chunk
            ' instead of throwing. With an empty list it becomes -1.
            If EnumeratorIndex >= Me._Chunks.Count Then Me.EnumeratorIndex = Me._Chunks.Count - 1
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of FastChunk) Implements IEnumerable(Of FastChunk).GetEnumerator
            ' Returns the list's own enumerator, independent of EnumeratorIndex. Changing the list
            ' during For Each makes List throw InvalidOperationException.
            Return Me._Chunks.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me._Chunks.GetEnumerator
        End Function

        Public ReadOnly Property Current() As FastChunk Implements IEnumerator(Of FastChunk).Current
            Get
                Me.CheckIsValid()
                If EnumeratorIndex <> -1 Then Return Me._Chunks(Me.EnumeratorIndex)
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements IEnumerator.Current
            Get
                Me.CheckIsValid()
                If EnumeratorIndex <> -1 Then Return Me._Chunks(Me.EnumeratorIndex)
                Return Nothing
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Refuses to step past the last chunk, so the cursor stays on it and Current still
            ' returns it.
            If Me.EnumeratorIndex + 1 >= Me._Chunks.Count Then Return False
            If Me._Chunks.Count = 0 Then Return False
            Me.EnumeratorIndex += 1
            Return True
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me.EnumeratorIndex = -1
            ' The clamp has no effect at -1, so Current returns Nothing until MoveNext runs.
            Me.CheckIsValid()
        End Sub

#Region " IDisposable Support "

        Private disposedValue As Boolean
        ''' <summary>
        ''' Nothing is released here, and the stream is left to its owner.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Describes one chunk by position only; its bytes remain in the stream.
        ''' </summary>
        <DebuggerDisplay("RIFF.FastChunk({FourCC}): ChunkSize={ChunkSize}, DataSize={DataSize}")>
        Public Class FastChunk
            Public FourCC As String
            Public Offset As Long
            Public Length As Integer
            Protected Shared IConvert As New IConvert

            ''' <summary>
            ''' Reads the 8-byte header, records where the data starts, then seeks past the data and
            ''' its pad byte. For example, Length 5 at Offset 20 seeks 6 bytes and lands at 26.
            ''' </summary>
            Public Sub New(ByVal Stream As System.IO.Stream)
                Dim rbuff(3) As Byte
                Stream.Read(rbuff, 0, 4)
                FourCC = System.Text.Encoding.Default.GetString(rbuff)
                Stream.Read(rbuff, 0, 4)
                ' The length is read as signed, so values above Int32.MaxValue come back negative
                ' and are rejected below.
                Length = IConvert.getInteger(rbuff, 0)
                Offset = Stream.Position
                ' The bounds check ignores the pad byte, so a final odd chunk without one seeks to
                ' just past the end, which still ends the parse loop.
                If Length < 0 OrElse Length > Stream.Length - Offset Then
                    Throw New System.IO.InvalidDataException("Chunk length exceeds the stream bounds.")
                End If
                Stream.Seek(Length + (Length And 1), System.IO.SeekOrigin.Current)
            End Sub

            ''' <summary>
            ''' Both accessors move the stream position. The setter silently ignores a non-writable
            ''' stream or a different-length array, because a chunk's size cannot change in place.
            ''' </summary>
            Default Public Property Data(ByVal Stream As System.IO.Stream) As Byte()
                Get
                    Dim buff(Length - 1) As Byte
                    Stream.Seek(Offset, System.IO.SeekOrigin.Begin)
                    Stream.Read(buff, 0, Length)
                    Return buff
                End Get
                Set(ByVal value As Byte())
                    If Stream.CanWrite Then
                        If value.Length = Length Then
                            Stream.Seek(Offset, System.IO.SeekOrigin.Begin)
                            Stream.Write(value, 0, Length)
                        End If
                    End If
                End Set
            End Property

            Public ReadOnly Property DataSize() As Integer
                Get
                    Try
                        Return Length
                    Catch ex As Exception
                        Return 0
                    End Try
                End Get
            End Property

            Public ReadOnly Property ChunkSize() As Integer
                Get
                    ' The padded data size plus the 8-byte header, so Length 5 gives 5+1+8=14.
                    Return Length + (Length And 1) + 8
                End Get
            End Property

            Public Overrides Function ToString() As String
                Return FourCC
            End Function
        End Class

        ''' <summary>
        ''' The value LastErrCode holds after Initialize. NoError means parsing reached the end of
        ''' the stream.
        ''' </summary>
        Public Enum ErrCode As Integer
            NoError = 0
            NoData = 1
            NoRIFFSignature = 2
            FileSizeDifference = 3
            FiletypeSignatureDifferent = 4
            Exception = 5
            NoSeekable = 6
        End Enum

    End Class

End Namespace
