Namespace RenraRia

    ''' <summary>
    ''' Byte storage of <see cref="BigBinary"/>: a block of bytes with a byte order (II = Intel, MM = Motorola),
    ''' read and written through <see cref="ConvertEx"/>.
    ''' </summary>
    Public Class ByteArray
        Implements IDisposable

        ''' <summary>
        ''' Where the bytes are kept. All kinds are held in memory here.
        ''' </summary>
        Public Enum SourceType
            Automatic
            Memory
            MemoryMappedFile
        End Enum

        Public Enum eByteOrder
            II
            MM
        End Enum

        Protected _Data() As Byte
        Protected _Length As Integer
        Protected _ByteOrder As eByteOrder
        Protected _SourceType As SourceType

        Public Sub New(ByVal Length As Integer, ByVal ByteOrder As eByteOrder, ByVal SourceType As SourceType)
            If Length < 0 Then Length = 0
            ReDim _Data(Length - 1)
            _Length = Length
            _ByteOrder = ByteOrder
            _SourceType = SourceType
        End Sub

        Public ReadOnly Property Length As Integer
            Get
                Return _Length
            End Get
        End Property

        ''' <summary>
        ''' A reader/writer of the bytes in the current byte order.
        ''' </summary>
        Public ReadOnly Property Convert As ConvertEx
            Get
                Return New ConvertEx(Me, _ByteOrder)
            End Get
        End Property

        ''' <summary>
        ''' Sets the byte order ("II" or "MM") used by the next <see cref="Convert"/>.
        ''' </summary>
        Public Sub SetByteOrder(ByVal ByteOrder As String)
            Select Case ByteOrder
                Case "MM" : _ByteOrder = eByteOrder.MM
                Case Else : _ByteOrder = eByteOrder.II
            End Select
        End Sub

        Public Sub CopyFrom(ByVal Offset As Integer, ByVal Buffer() As Byte, Optional ByVal BufferOffset As Integer = 0, Optional ByVal Count As Integer = -1)
            If Buffer Is Nothing Then Exit Sub
            If Count < 0 Then Count = Buffer.Length - BufferOffset
            Count = Math.Min(Count, _Length - Offset)
            If Count > 0 Then Array.Copy(Buffer, BufferOffset, _Data, Offset, Count)
        End Sub

        Default Public Property Item(ByVal Index As Integer) As Byte
            Get
                Return _Data(Index)
            End Get
            Set(ByVal Value As Byte)
                _Data(Index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies all bytes into Buffer.
        ''' </summary>
        Public Sub CopyTo(ByVal Buffer() As Byte)
            CopyTo(0, Buffer, 0, Math.Min(_Length, Buffer.Length))
        End Sub

        Public Sub CopyTo(ByVal Offset As Integer, ByVal Buffer() As Byte, ByVal BufferOffset As Integer, ByVal Count As Integer)
            Count = Math.Min(Count, _Length - Offset)
            If Count > 0 Then Array.Copy(_Data, Offset, Buffer, BufferOffset, Count)
        End Sub

        Public Function IndexOf(ByVal Value As Byte, ByVal Start As Integer, Optional ByVal Count As Integer = -1) As Integer
            If Count < 0 OrElse Start + Count > _Length Then Count = _Length - Start
            If Count <= 0 Then Return -1
            Return Array.IndexOf(_Data, Value, Start, Count)
        End Function

        ''' <summary>
        ''' Searches backwards from Start.
        ''' </summary>
        Public Function LastIndexOf(ByVal Value As Byte, ByVal Start As Integer) As Integer
            If Start >= _Length Then Start = _Length - 1
            If Start < 0 Then Return -1
            Return Array.LastIndexOf(_Data, Value, Start)
        End Function

        ''' <summary>
        ''' Changes the length.
        ''' </summary>
        ''' <param name="Clear">True: all bytes are set to zero.</param>
        ''' <param name="Preserve">True: the bytes up to the new length are kept.</param>
        Public Sub Resize(ByVal Length As Integer, ByVal Clear As Boolean, ByVal Preserve As Boolean)
            If Length < 0 Then Length = 0
            If Preserve AndAlso Not Clear Then
                ReDim Preserve _Data(Length - 1)
            Else
                ReDim _Data(Length - 1)
            End If
            _Length = Length
        End Sub

        ''' <summary>
        ''' A new stream over the bytes (the caller closes it).
        ''' </summary>
        Public Function Stream() As IO.Stream
            Return New IO.MemoryStream(_Data, 0, _Length, True)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Data = New Byte() {}
            _Length = 0
        End Sub

        ''' <summary>
        ''' Reads and writes values at a cursor of a <see cref="ByteArray"/> in one byte order.
        ''' </summary>
        Public Class ConvertEx
            Private _Owner As ByteArray
            Private _ByteOrder As eByteOrder
            Private _Conv As Global.Convert

            Friend Sub New(ByVal Owner As ByteArray, ByVal ByteOrder As eByteOrder)
                _Owner = Owner
                _ByteOrder = ByteOrder
                If ByteOrder = eByteOrder.MM Then _Conv = New MConvert Else _Conv = New IConvert
            End Sub

            Public ReadOnly Property ByteOrder As eByteOrder
                Get
                    Return _ByteOrder
                End Get
            End Property

            Private ReadOnly Property Data As Byte()
                Get
                    If _Owner Is Nothing Then Throw New ObjectDisposedException(GetType(ConvertEx).Name)
                    Return _Owner._Data
                End Get
            End Property

            ''' <summary>
            ''' Releases the view; the bytes stay with the <see cref="ByteArray"/>.
            ''' </summary>
            Public Sub Close()
                _Owner = Nothing
            End Sub

            Public Function ReadByteArray(ByVal Cursor As Integer, ByVal Count As Integer) As Byte()
                Return _Conv.getByteArray(Data, Cursor, Count)
            End Function
            Public Function ReadSByteArray(ByVal Cursor As Integer, ByVal Count As Integer) As SByte()
                Return _Conv.getSByteArray(Data, Cursor, Count)
            End Function
            Public Function ReadUShort(ByVal Cursor As Integer) As UShort
                Return _Conv.getUShort(Data, Cursor)
            End Function
            Public Function ReadShort(ByVal Cursor As Integer) As Short
                Return _Conv.getShort(Data, Cursor)
            End Function
            Public Function ReadUInteger(ByVal Cursor As Integer) As UInteger
                Return _Conv.getUInteger(Data, Cursor)
            End Function
            Public Function ReadInteger(ByVal Cursor As Integer) As Integer
                Return _Conv.getInteger(Data, Cursor)
            End Function
            Public Function ReadSingle(ByVal Cursor As Integer) As Single
                Return _Conv.getSingle(Data, Cursor)
            End Function
            Public Function ReadDouble(ByVal Cursor As Integer) As Double
                Return _Conv.getDouble(Data, Cursor)
            End Function
            Public Function ReadUShortArray(ByVal Cursor As Integer, ByVal Count As Integer) As UShort()
                Return _Conv.getUShortArray(Data, Cursor, Count)
            End Function
            Public Function ReadShortArray(ByVal Cursor As Integer, ByVal Count As Integer) As Short()
                Return _Conv.getShortArray(Data, Cursor, Count)
            End Function
            Public Function ReadUIntegerArray(ByVal Cursor As Integer, ByVal Count As Integer) As UInteger()
                Return _Conv.getUIntegerArray(Data, Cursor, Count)
            End Function
            Public Function ReadIntegerArray(ByVal Cursor As Integer, ByVal Count As Integer) As Integer()
                Return _Conv.getIntegerArray(Data, Cursor, Count)
            End Function
            Public Function ReadSingleArray(ByVal Cursor As Integer, ByVal Count As Integer) As Single()
                Return _Conv.getSingleArray(Data, Cursor, Count)
            End Function
            Public Function ReadDoubleArray(ByVal Cursor As Integer, ByVal Count As Integer) As Double()
                Return _Conv.getDoubleArray(Data, Cursor, Count)
            End Function

            Public Sub WriteByteArray(ByVal Cursor As Integer, ByVal Values() As Byte, ByVal Start As Integer, ByVal Count As Integer)
                Array.Copy(Values, Start, Data, Cursor, Count)
            End Sub
            Public Sub WriteSByte(ByVal Cursor As Integer, ByVal Value As SByte)
                _Conv.setSByte(Data, Cursor, Value)
            End Sub
            Public Sub WriteSByteArray(ByVal Cursor As Integer, ByVal Values() As SByte, ByVal Start As Integer, ByVal Count As Integer)
                Buffer.BlockCopy(Values, Start, Data, Cursor, Count)
            End Sub
            Public Sub WriteUShort(ByVal Cursor As Integer, ByVal Value As UShort)
                _Conv.setUShort(Data, Cursor, Value)
            End Sub
            Public Sub WriteShort(ByVal Cursor As Integer, ByVal Value As Short)
                _Conv.setShort(Data, Cursor, Value)
            End Sub
            Public Sub WriteUInteger(ByVal Cursor As Integer, ByVal Value As UInteger)
                _Conv.setUInteger(Data, Cursor, Value)
            End Sub
            Public Sub WriteInteger(ByVal Cursor As Integer, ByVal Value As Integer)
                _Conv.setInteger(Data, Cursor, Value)
            End Sub
            Public Sub WriteSingle(ByVal Cursor As Integer, ByVal Value As Single)
                _Conv.setSingle(Data, Cursor, Value)
            End Sub
            Public Sub WriteDouble(ByVal Cursor As Integer, ByVal Value As Double)
                _Conv.setDouble(Data, Cursor, Value)
            End Sub
            Public Sub WriteUShortArray(ByVal Cursor As Integer, ByVal Values() As UShort, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteUShort(Cursor + i * 2, Values(Start + i)) : Next
            End Sub
            Public Sub WriteShortArray(ByVal Cursor As Integer, ByVal Values() As Short, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteShort(Cursor + i * 2, Values(Start + i)) : Next
            End Sub
            Public Sub WriteUIntegerArray(ByVal Cursor As Integer, ByVal Values() As UInteger, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteUInteger(Cursor + i * 4, Values(Start + i)) : Next
            End Sub
            Public Sub WriteIntegerArray(ByVal Cursor As Integer, ByVal Values() As Integer, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteInteger(Cursor + i * 4, Values(Start + i)) : Next
            End Sub
            Public Sub WriteSingleArray(ByVal Cursor As Integer, ByVal Values() As Single, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteSingle(Cursor + i * 4, Values(Start + i)) : Next
            End Sub
            Public Sub WriteDoubleArray(ByVal Cursor As Integer, ByVal Values() As Double, ByVal Start As Integer, ByVal Count As Integer)
                For i As Integer = 0 To Count - 1 : WriteDouble(Cursor + i * 8, Values(Start + i)) : Next
            End Sub
        End Class

    End Class

End Namespace
