' Wraps a readable stream so it can be read and seeked even when the source cannot seek. A
' seekable source is used directly, and calls pass through to it. Otherwise, bytes are pulled from
' the source on demand and appended to an in-memory buffer, and reads and seeks are served from
' that buffer. _ReadPosition marks how much of the source has been copied and _Position marks the
' caller's place; the FillBuffer overloads advance the copy far enough for the next Read, Position
' change or toArray. Once the source is fully read it is released (closed if owned) and set to
' Nothing, which later fill calls treat as having nothing more to read.
Imports System.IO

Namespace RenraRia.Streams
    Public Class BufferReadStream : Inherits Stream

        ''' <summary>
        ''' Minimum number of bytes requested per source read when filling toward a target; the
        ''' full-drain fill also passes it as its read count.
        ''' </summary>
        Public Property BufferSize As Integer = 256
        Protected _SourceStream As Stream
        ''' <summary>
        ''' _DisposeOnClose decides whether this wrapper closes the source; _Original is True when
        ''' the source can seek and is used directly as the buffer.
        ''' </summary>
        Protected _DisposeOnClose As Boolean = True, _Original As Boolean = False
        Protected _BufferStream As Stream
        ''' <summary>
        ''' A _Length of -1 means the length is unknown; a supplied length lets filling stop and the
        ''' source be released once that many bytes are copied. _ReadPosition counts bytes copied
        ''' into the buffer, which is also the offset where the next copy is appended.
        ''' </summary>
        Protected _Length As Long = -1, _ReadPosition As Long = 0
        Protected _CanTimeOut As Boolean = False, _TimeOutValue As Integer
        ''' <summary>
        ''' _SyncObject guards buffer position changes during fills and reads; _Position is the
        ''' caller's logical position, put back on the buffer after each fill.
        ''' </summary>
        Protected _SyncObject As New Object, _Position As Long = 0
        Protected _Disposed As Boolean = False

        Public Sub New(SourceStream As Stream, Optional Dispose As Boolean = True, Optional Length As Long = -1)
            If Length > -1 Then _Length = Length

            _DisposeOnClose = Dispose
            If SourceStream Is Nothing Then Throw New ArgumentNullException("", "")

            _SourceStream = SourceStream
            If Not _SourceStream.CanRead Then
                Throw New IOException("")
            Else
                _CanTimeOut = _SourceStream.CanTimeout
            End If

            ' A seekable source needs no copy, so it serves as its own buffer; otherwise a
            ' MemoryStream accumulates what has been read.
            If _SourceStream.CanSeek Then
                _Original = True
                _BufferStream = _SourceStream
            Else
                _BufferStream = New MemoryStream
                If _CanTimeOut Then
                    _TimeOutValue = _SourceStream.ReadTimeout
                End If
            End If
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                If _Original Then
                    Return _SourceStream.CanRead
                Else
                    Return True
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                If _Original Then
                    Return _SourceStream.CanSeek
                Else
                    Return True
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                If _Original Then
                    Return _SourceStream.CanWrite
                Else
                    Return False
                End If
            End Get
        End Property

        Public Overrides Sub Flush()
            If _Original Then _SourceStream.Flush()
        End Sub

        Public Overrides ReadOnly Property Length As Long
            Get
                ' A supplied length wins. In buffered mode the length is known only after the
                ' source has been drained and released, when the buffer holds everything; before
                ' that it is -1.
                If _Length > -1 Then Return _Length
                If _Original Then
                    Return _SourceStream.Length
                Else
                    If _SourceStream Is Nothing Then Return _BufferStream.Length
                    Return -1
                End If
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                SyncLock _SyncObject
                    Return _Position
                End SyncLock
            End Get
            Set(value As Long)
                If _Original Then
                    _SourceStream.Position = value
                Else
                    SyncLock _SyncObject
                    End SyncLock
                    Dim StreamLength As Long = Length
                    ' Filling is skipped when the target is already inside the buffer or at or
                    ' after a known end. Example: with 100 bytes buffered and a known length of
                    ' 500, value 80 or 600 needs no fill, while value 300 fills up to byte 300.
                    If Not ((value <= _BufferStream.Length) OrElse ((StreamLength <> -1) AndAlso (value >= StreamLength))) Then
                        FillBuffer(value)
                    End If
                End If

                If value > -1 Then
                    _BufferStream.Position = value
                    _Position = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Takes an absolute target offset and turns it into the number of bytes still to copy; a
        ''' target past a known length drains the whole source instead. Example: with _ReadPosition
        ''' at 100, target 356 copies at least 256 more bytes.
        ''' </summary>
        Protected Sub FillBuffer(Count As Long)
            If _SourceStream Is Nothing Then Return
            Dim StreamLength As Long = Length
            If (StreamLength > -1) AndAlso (Count > StreamLength) Then
                FillBuffer()
                Return
            End If
            If Count < _ReadPosition Then Return
            Dim ReadPos As Long = Count - _ReadPosition
            ' A count beyond Integer range is fed to the Integer overload in Integer.MaxValue
            ' chunks.
            If ReadPos > Integer.MaxValue Then
                Do
                    FillBuffer(CInt(Math.Min(Integer.MaxValue, ReadPos)))
                    ReadPos -= Integer.MaxValue
                Loop While ReadPos > 0
            Else
                FillBuffer(CInt(ReadPos))
            End If
        End Sub

        ''' <summary>
        ''' Treats Count as a byte count and may copy more, since each source read asks for a full
        ''' buffer of at least BufferSize bytes.
        ''' </summary>
        Protected Sub FillBuffer(Count As Integer)
            Dim TotalRead As Integer
            If _SourceStream Is Nothing Then Return
            Dim Buffer(Math.Max(Count, _BufferSize) - 1) As Byte
            SyncLock _SyncObject
                Try
                    ' Appends start at the end of already copied data; the Finally block puts the
                    ' buffer back at the caller's position even if a source read throws.
                    _BufferStream.Position = _ReadPosition
                    While True
                        Dim Read As Integer = _SourceStream.Read(Buffer, 0, Buffer.Length)
                        _ReadPosition += Read
                        _BufferStream.Write(Buffer, 0, Read)
                        TotalRead += Read
                        ' A zero-byte read means the source ended before Count bytes arrived.
                        If Read = 0 Then Exit While
                        If TotalRead >= Count Then Exit While
                    End While
                Finally
                    _BufferStream.Position = _Position
                End Try
            End SyncLock
            Dim StreamLength As Long = Length
            ' Reaching a known length releases the source; Nothing then stops every later fill at
            ' its first check.
            If (StreamLength <> -1) AndAlso (_ReadPosition >= StreamLength) Then
                If _DisposeOnClose Then
                    _SourceStream.Close()
                    _SourceStream.Dispose()
                End If
                _SourceStream = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Drains the source to its end, then releases it unconditionally, which makes Length
        ''' report the buffer length.
        ''' </summary>
        Protected Sub FillBuffer()
            If _SourceStream Is Nothing Then Return
            Dim Buffer(4095) As Byte
            SyncLock _SyncObject
                Try
                    Dim Read As Integer
                    _BufferStream.Position = _ReadPosition
                    While True
                        Read = _SourceStream.Read(Buffer, 0, _BufferSize)
                        _ReadPosition += Read
                        _BufferStream.Write(Buffer, 0, Read)
                        If Read = 0 Then Exit While
                    End While
                Finally
                    _BufferStream.Position = _Position
                End Try
            End SyncLock
            If _DisposeOnClose Then
                _SourceStream.Close()
                _SourceStream.Dispose()
            End If
            _SourceStream = Nothing
        End Sub

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            If _Original Then
                Return _SourceStream.Read(buffer, offset, count)
            Else
                Dim Tmp As Integer
                ' Passing _Position + count, a Long, selects the Long overload, so the target is
                ' an absolute offset; the buffer read may still return fewer bytes near the end.
                FillBuffer(_Position + count)
                SyncLock _SyncObject
                    Tmp = _BufferStream.Read(buffer, offset, count)
                    _Position = _BufferStream.Position
                    Return Tmp
                End SyncLock
            End If
        End Function

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            If _Original Then
                ' In direct mode the source's answer becomes the cached position that the Position
                ' getter returns.
                _Position = _SourceStream.Seek(offset, origin)
            Else
                Select Case origin
                    Case SeekOrigin.Begin
                        Position = offset
                    Case SeekOrigin.Current
                        Position = Position + offset
                    Case SeekOrigin.End
                        Dim tmpLength As Long = Length
                        If tmpLength = -1 Then
                            Throw New NotSupportedException("")
                        Else
                            ' For End, the offset is subtracted from the length: a length of 100
                            ' and an offset of 10 give position 90. An unknown length (-1) cannot
                            ' be resolved, hence the exception.
                            Position = tmpLength - offset
                        End If
                End Select
            End If
            Return _Position
        End Function

        Public Overrides Sub SetLength(value As Long)
        End Sub

        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        End Sub

        Public Overridable Function toArray() As Byte()
            If _Original Then
                ' Direct mode copies the whole source from offset 0 and then restores its
                ' position, so the array does not depend on where the caller was; CInt limits this
                ' to lengths within Integer range.
                Dim OldPosition As Long = _SourceStream.Position
                Dim Output(CInt(_SourceStream.Length) - 1) As Byte
                _SourceStream.Position = 0
                Dim Read As Integer = 0, DataPosition As Integer = 0
                Do
                    Read = _SourceStream.Read(Output, DataPosition, Math.Min(_BufferSize, Output.Length - DataPosition))
                    DataPosition += Read
                    If Read = 0 Then Exit Do
                    If (DataPosition = Output.Length) Then Exit Do
                Loop
                _SourceStream.Position = OldPosition
                Return Output
            Else
                ' Buffered mode drains the source first so the MemoryStream holds every byte.
                FillBuffer()
                Return DirectCast(_BufferStream, MemoryStream).ToArray
            End If
        End Function

        Public ReadOnly Property Disposed As Boolean
            Get
                Return _Disposed
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                If _DisposeOnClose Then
                    If _SourceStream IsNot Nothing Then
                        _SourceStream.Close()
                        _SourceStream.Dispose()
                    End If
                End If
                ' In direct mode the buffer is the source itself, so it is closed only through the
                ' _DisposeOnClose branch above.
                If Not _Original Then
                    _BufferStream.Close() : _BufferStream.Dispose()
                End If
                _Disposed = True
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
