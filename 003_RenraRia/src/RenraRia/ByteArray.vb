Namespace RenraRia

''' <summary>
''' Bytefolge für große Datenmengen (Speicher von BigBinary): Länge, Kopieren, Suchen, Größe ändern
''' und ein Konverter (ConvertEx), der Zahlen in der Byteanordnung II (Intel) oder MM (Motorola) liest und schreibt.
''' </summary>
Public Class ByteArray
    Implements IDisposable

    ''' <summary>
    ''' II stores the least significant byte of a value first and MM the most significant first.
    ''' ReadRaw and WriteRaw reverse a value's bytes whenever the chosen order differs from the
    ''' machine's own.
    ''' </summary>
    Public Enum eByteOrder
        II = 0
        MM = 1
    End Enum

    ''' <summary>Wo die Bytes liegen: Automatic und Memory halten sie im Speicher, MemoryMappedFile in einer ungenannten Speicherabbilddatei</summary>
    Public Enum SourceType
        ''' <summary>
        ''' Allocate only tests for MemoryMappedFile, so Automatic and Memory both get a plain
        ''' managed array.
        ''' </summary>
        Automatic = 0
        Memory = 1
        MemoryMappedFile = 2
    End Enum

    ''' <summary>
    ''' One backing store is in use at a time: _Data in array mode, or _Map with its _View in mapped
    ''' mode. Every accessor tests _View to choose the path.
    ''' </summary>
    Private _Data() As Byte
    ''' <summary>
    ''' This is the logical size, and all range checks use it. _Data has exactly this many elements,
    ''' while the map is created with at least one byte.
    ''' </summary>
    Private _Length As Integer
    ''' <summary>
    ''' Each ConvertEx takes its own copy of this order when Convert is read.
    ''' </summary>
    Private _ByteOrder As eByteOrder
    Private _SourceType As SourceType
    Private _Map As IO.MemoryMappedFiles.MemoryMappedFile
    Private _View As IO.MemoryMappedFiles.MemoryMappedViewAccessor

    ''' <summary>
    ''' The byte order and store kind are set before Allocate runs, because Allocate reads
    ''' _SourceType to choose the store.
    ''' </summary>
    Public Sub New(ByVal Length As Integer, ByVal ByteOrder As eByteOrder, ByVal SourceType As SourceType)
        Me._ByteOrder = ByteOrder
        Me._SourceType = SourceType
        Allocate(Length)
    End Sub

    ''' <summary>
    ''' For mapped storage the capacity is raised to 1 when Length is 0, because
    ''' MemoryMappedFile.CreateNew rejects a capacity of zero. _Length still records 0, so no index
    ''' is valid. The map is created without a name.
    ''' </summary>
    Private Sub Allocate(ByVal Length As Integer)
        Me._Length = Length
        If Me._SourceType = SourceType.MemoryMappedFile Then
            Me._Map = IO.MemoryMappedFiles.MemoryMappedFile.CreateNew(Nothing, System.Math.Max(1L, CLng(Length)))
            Me._View = Me._Map.CreateViewAccessor()
        Else
            ' VB takes the upper bound here, so Length 0 yields an empty array.
            Me._Data = New Byte(Length - 1) {}
        End If
    End Sub

    Public ReadOnly Property Length() As Integer
        Get
            Return Me._Length
        End Get
    End Property

    ''' <summary>
    ''' Both accessors check against _Length and not the storage size. For example, Length 0 with a
    ''' mapped capacity of 1 still makes Item(0) throw.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As Byte
        Get
            If Index < 0 OrElse Index >= Me._Length Then Throw New IndexOutOfRangeException()
            If Me._View IsNot Nothing Then Return Me._View.ReadByte(Index)
            Return Me._Data(Index)
        End Get
        Set(ByVal value As Byte)
            If Index < 0 OrElse Index >= Me._Length Then Throw New IndexOutOfRangeException()
            If Me._View IsNot Nothing Then
                Me._View.Write(Index, value)
            Else
                Me._Data(Index) = value
            End If
        End Set
    End Property

    ''' <summary>Ein Konverter in der aktuellen Byteanordnung</summary>
    Public ReadOnly Property Convert() As ConvertEx
        Get
            ' A new converter is built on every read and keeps the byte order of that moment. A
            ' later SetByteOrder only affects converters made afterwards.
            Return New ConvertEx(Me, Me._ByteOrder)
        End Get
    End Property

    ''' <summary>
    ''' Only "MM", in any letter case, selects Motorola order; every other text selects II.
    ''' </summary>
    Public Sub SetByteOrder(ByVal ByteOrder As String)
        Select Case ByteOrder.ToUpper
            Case "MM" : Me._ByteOrder = eByteOrder.MM
            Case Else : Me._ByteOrder = eByteOrder.II
        End Select
    End Sub

    ''' <summary>Neue Länge; Preserve behält die bisherigen Bytes, sonst ist die Folge leer (Nullen)</summary>
    Public Sub Resize(ByVal newLength As Integer, ByVal Clear As Boolean, ByVal Preserve As Boolean)
        ' Without Preserve the old store is dropped and a fresh one of newLength is allocated. In
        ' array mode the new array starts as zeros.
        If Preserve = False Then
            ReleaseMap()
            Allocate(newLength)
            Return
        End If
        ' In array mode, Array.Resize keeps the first min(old, new) bytes and zero-fills any
        ' growth. For example, resizing 4 to 6 keeps 4 bytes and appends two zeros.
        If Me._View Is Nothing Then
            Array.Resize(Me._Data, newLength)
            Me._Length = newLength
            Return
        End If
        ' A mapped view cannot grow in place, so the bytes are copied out, the map is rebuilt, and
        ' the overlap is copied back. Resizing 10 to 4 restores bytes 0..3; resizing 4 to 10
        ' restores bytes 0..3 and leaves 4..9 as the new map provides them.
        Dim oldData(Me._Length - 1) As Byte
        CopyTo(0, oldData, 0, Me._Length)
        ReleaseMap()
        Allocate(newLength)
        CopyFrom(0, oldData, 0, System.Math.Min(oldData.Length, newLength))
    End Sub

    ''' <summary>
    ''' Writes the whole buffer, starting at Cursor.
    ''' </summary>
    Public Sub CopyFrom(ByVal Cursor As Integer, ByVal Buffer() As Byte)
        CopyFrom(Cursor, Buffer, 0, Buffer.Length)
    End Sub

    ''' <summary>
    ''' Only the target range in this sequence is checked here; Offset and Count against Buffer are
    ''' checked by Array.Copy or WriteArray. A Count of 0 or less returns before the check, so a
    ''' zero-length copy succeeds whatever Cursor is.
    ''' </summary>
    Public Sub CopyFrom(ByVal Cursor As Integer, ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
        If Count <= 0 Then Return
        If Cursor < 0 OrElse Cursor + Count > Me._Length Then Throw New ArgumentOutOfRangeException("Cursor")
        If Me._View IsNot Nothing Then
            Me._View.WriteArray(Of Byte)(Cursor, Buffer, Offset, Count)
        Else
            Array.Copy(Buffer, Offset, Me._Data, Cursor, Count)
        End If
    End Sub

    ''' <summary>
    ''' Copies from the start as many bytes as both sides hold. For example, a 3-byte buffer on a
    ''' 10-byte sequence receives bytes 0..2.
    ''' </summary>
    Public Sub CopyTo(ByVal Buffer() As Byte)
        CopyTo(0, Buffer, 0, System.Math.Min(Buffer.Length, Me._Length))
    End Sub

    ''' <summary>
    ''' Mirrors CopyFrom with the same checks, but reads from this sequence into Buffer.
    ''' </summary>
    Public Sub CopyTo(ByVal Cursor As Integer, ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
        If Count <= 0 Then Return
        If Cursor < 0 OrElse Cursor + Count > Me._Length Then Throw New ArgumentOutOfRangeException("Cursor")
        If Me._View IsNot Nothing Then
            Me._View.ReadArray(Of Byte)(Cursor, Buffer, Offset, Count)
        Else
            Array.Copy(Me._Data, Cursor, Buffer, Offset, Count)
        End If
    End Sub

    ''' <summary>
    ''' Searches from StartIndex to the logical end.
    ''' </summary>
    Public Function IndexOf(ByVal Value As Byte, ByVal StartIndex As Integer) As Integer
        Return IndexOf(Value, StartIndex, Me._Length - StartIndex)
    End Function

    ''' <summary>
    ''' Returns the absolute index of the first match, or -1. The array path leaves the range check
    ''' to Array.IndexOf, while the mapped path reads one byte at a time.
    ''' </summary>
    Public Function IndexOf(ByVal Value As Byte, ByVal StartIndex As Integer, ByVal Count As Integer) As Integer
        If Me._View Is Nothing Then Return Array.IndexOf(Me._Data, Value, StartIndex, Count)
        For i As Integer = StartIndex To StartIndex + Count - 1
            If Me._View.ReadByte(i) = Value Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Searches backwards from StartIndex down to 0. An empty sequence returns -1 before either
    ''' search starts.
    ''' </summary>
    Public Function LastIndexOf(ByVal Value As Byte, ByVal StartIndex As Integer) As Integer
        If Me._Length = 0 Then Return -1
        If Me._View Is Nothing Then Return Array.LastIndexOf(Me._Data, Value, StartIndex)
        For i As Integer = StartIndex To 0 Step -1
            If Me._View.ReadByte(i) = Value Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Ein Stream über die Bytes (der Aufrufer schließt ihn)</summary>
    Public Function Stream() As IO.Stream
        ' The view stream covers only the first _Length bytes. In array mode the MemoryStream
        ' wraps _Data without copying and is writable, so writes through it change this sequence.
        If Me._Map IsNot Nothing Then Return Me._Map.CreateViewStream(0, Me._Length)
        Return New IO.MemoryStream(Me._Data, 0, Me._Length, True)
    End Function

    ''' <summary>
    ''' The view is disposed before its map. Clearing both fields switches every accessor back to
    ''' the array path.
    ''' </summary>
    Private Sub ReleaseMap()
        If Me._View IsNot Nothing Then Me._View.Dispose()
        If Me._Map IsNot Nothing Then Me._Map.Dispose()
        Me._View = Nothing
        Me._Map = Nothing
    End Sub

    ''' <summary>
    ''' After Dispose the length is 0, so every indexed access throws.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseMap()
        Me._Data = Nothing
        Me._Length = 0
    End Sub

    ''' <summary>Liest und schreibt Zahlen in der Bytefolge in einer festen Byteanordnung</summary>
    Public Class ConvertEx
        ''' <summary>
        ''' All reads and writes go through the owner's CopyTo and CopyFrom, so their range checks
        ''' apply to every value.
        ''' </summary>
        Private _Owner As ByteArray
        Private _ByteOrder As eByteOrder

        Public Sub New(ByVal Owner As ByteArray, ByVal ByteOrder As eByteOrder)
            Me._Owner = Owner
            Me._ByteOrder = ByteOrder
        End Sub

        Public ReadOnly Property ByteOrder() As eByteOrder
            Get
                Return Me._ByteOrder
            End Get
        End Property

        ''' <summary>
        ''' Drops the owner reference, so the converter cannot read or write afterwards.
        ''' </summary>
        Public Sub Close()
            Me._Owner = Nothing
        End Sub

        'Bytes eines Werts in Speicherreihenfolge der Maschine
        Private Function ReadRaw(ByVal Cursor As Integer, ByVal Size As Integer) As Byte()
            Dim buf(Size - 1) As Byte
            Me._Owner.CopyTo(Cursor, buf, 0, Size)
            ' The bytes are reversed when the wanted order differs from the machine's. For
            ' example, bytes 12 34 read as UShort in MM on a little-endian machine become 34 12
            ' and give &H1234, while II gives &H3412.
            If (Me._ByteOrder = eByteOrder.MM) = BitConverter.IsLittleEndian Then Array.Reverse(buf)
            Return buf
        End Function

        Private Sub WriteRaw(ByVal Cursor As Integer, ByVal buf() As Byte)
            ' BitConverter.GetBytes returns machine order, so the same test decides whether to
            ' reverse. The array reversed in place is the one GetBytes has just created.
            If (Me._ByteOrder = eByteOrder.MM) = BitConverter.IsLittleEndian Then Array.Reverse(buf)
            Me._Owner.CopyFrom(Cursor, buf)
        End Sub

        Public Function ReadUShort(ByVal Cursor As Integer) As UShort
            Return BitConverter.ToUInt16(ReadRaw(Cursor, 2), 0)
        End Function
        Public Function ReadShort(ByVal Cursor As Integer) As Short
            Return BitConverter.ToInt16(ReadRaw(Cursor, 2), 0)
        End Function
        Public Function ReadUInteger(ByVal Cursor As Integer) As UInteger
            Return BitConverter.ToUInt32(ReadRaw(Cursor, 4), 0)
        End Function
        Public Function ReadInteger(ByVal Cursor As Integer) As Integer
            Return BitConverter.ToInt32(ReadRaw(Cursor, 4), 0)
        End Function
        Public Function ReadSingle(ByVal Cursor As Integer) As Single
            Return BitConverter.ToSingle(ReadRaw(Cursor, 4), 0)
        End Function
        Public Function ReadDouble(ByVal Cursor As Integer) As Double
            Return BitConverter.ToDouble(ReadRaw(Cursor, 8), 0)
        End Function

        Public Sub WriteSByte(ByVal Cursor As Integer, ByVal Value As SByte)
            ' A single byte needs no ordering. Masking with &HFF maps the signed value onto
            ' 0..255, so -1 is stored as 255.
            Me._Owner(Cursor) = CByte(Value And &HFF)
        End Sub
        Public Sub WriteUShort(ByVal Cursor As Integer, ByVal Value As UShort)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub
        Public Sub WriteShort(ByVal Cursor As Integer, ByVal Value As Short)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub
        Public Sub WriteUInteger(ByVal Cursor As Integer, ByVal Value As UInteger)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub
        Public Sub WriteInteger(ByVal Cursor As Integer, ByVal Value As Integer)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub
        Public Sub WriteSingle(ByVal Cursor As Integer, ByVal Value As Single)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub
        Public Sub WriteDouble(ByVal Cursor As Integer, ByVal Value As Double)
            WriteRaw(Cursor, BitConverter.GetBytes(Value))
        End Sub

        ''' <summary>
        ''' Copies the bytes as they stand, without any byte-order handling.
        ''' </summary>
        Public Function ReadByteArray(ByVal Cursor As Integer, ByVal Length As Integer) As Byte()
            Dim buf(Length - 1) As Byte
            Me._Owner.CopyTo(Cursor, buf, 0, Length)
            Return buf
        End Function
        Public Sub WriteByteArray(ByVal Cursor As Integer, ByVal Buffer() As Byte, ByVal Start As Integer, ByVal Length As Integer)
            Me._Owner.CopyFrom(Cursor, Buffer, Start, Length)
        End Sub

        'Felder: Length zählt die Elemente
        Public Function ReadSByteArray(ByVal Cursor As Integer, ByVal Length As Integer) As SByte()
            Dim ret(Length - 1) As SByte
            ' BlockCopy reinterprets each byte's bits, so a stored 255 reads back as -1.
            Buffer.BlockCopy(ReadByteArray(Cursor, Length), 0, ret, 0, Length)
            Return ret
        End Function
        ''' <summary>
        ''' Length counts elements, and element i sits at Cursor + i × element size. For example,
        ''' ReadUShortArray(8, 3) reads at 8, 10 and 12, and ReadIntegerArray(8, 3) reads at 8, 12
        ''' and 16.
        ''' </summary>
        Public Function ReadUShortArray(ByVal Cursor As Integer, ByVal Length As Integer) As UShort()
            Dim ret(Length - 1) As UShort
            For i As Integer = 0 To Length - 1 : ret(i) = ReadUShort(Cursor + i * 2) : Next
            Return ret
        End Function
        Public Function ReadShortArray(ByVal Cursor As Integer, ByVal Length As Integer) As Short()
            Dim ret(Length - 1) As Short
            For i As Integer = 0 To Length - 1 : ret(i) = ReadShort(Cursor + i * 2) : Next
            Return ret
        End Function
        Public Function ReadUIntegerArray(ByVal Cursor As Integer, ByVal Length As Integer) As UInteger()
            Dim ret(Length - 1) As UInteger
            For i As Integer = 0 To Length - 1 : ret(i) = ReadUInteger(Cursor + i * 4) : Next
            Return ret
        End Function
        Public Function ReadIntegerArray(ByVal Cursor As Integer, ByVal Length As Integer) As Integer()
            Dim ret(Length - 1) As Integer
            For i As Integer = 0 To Length - 1 : ret(i) = ReadInteger(Cursor + i * 4) : Next
            Return ret
        End Function
        Public Function ReadSingleArray(ByVal Cursor As Integer, ByVal Length As Integer) As Single()
            Dim ret(Length - 1) As Single
            For i As Integer = 0 To Length - 1 : ret(i) = ReadSingle(Cursor + i * 4) : Next
            Return ret
        End Function
        Public Function ReadDoubleArray(ByVal Cursor As Integer, ByVal Length As Integer) As Double()
            Dim ret(Length - 1) As Double
            For i As Integer = 0 To Length - 1 : ret(i) = ReadDouble(Cursor + i * 8) : Next
            Return ret
        End Function

        Public Sub WriteSByteArray(ByVal Cursor As Integer, ByVal Values() As SByte, ByVal Start As Integer, ByVal Length As Integer)
            Dim buf(Length - 1) As Byte
            ' For SByte the byte offset that BlockCopy expects equals the element index, because
            ' each element is one byte.
            Buffer.BlockCopy(Values, Start, buf, 0, Length)
            WriteByteArray(Cursor, buf, 0, Length)
        End Sub
        Public Sub WriteUShortArray(ByVal Cursor As Integer, ByVal Values() As UShort, ByVal Start As Integer, ByVal Length As Integer)
            ' Each element goes through WriteUShort and gets its own byte-order handling. Start
            ' indexes Values, while Cursor addresses the sequence.
            For i As Integer = 0 To Length - 1 : WriteUShort(Cursor + i * 2, Values(Start + i)) : Next
        End Sub
        Public Sub WriteShortArray(ByVal Cursor As Integer, ByVal Values() As Short, ByVal Start As Integer, ByVal Length As Integer)
            For i As Integer = 0 To Length - 1 : WriteShort(Cursor + i * 2, Values(Start + i)) : Next
        End Sub
        Public Sub WriteUIntegerArray(ByVal Cursor As Integer, ByVal Values() As UInteger, ByVal Start As Integer, ByVal Length As Integer)
            For i As Integer = 0 To Length - 1 : WriteUInteger(Cursor + i * 4, Values(Start + i)) : Next
        End Sub
        Public Sub WriteIntegerArray(ByVal Cursor As Integer, ByVal Values() As Integer, ByVal Start As Integer, ByVal Length As Integer)
            For i As Integer = 0 To Length - 1 : WriteInteger(Cursor + i * 4, Values(Start + i)) : Next
        End Sub
        Public Sub WriteSingleArray(ByVal Cursor As Integer, ByVal Values() As Single, ByVal Start As Integer, ByVal Length As Integer)
            For i As Integer = 0 To Length - 1 : WriteSingle(Cursor + i * 4, Values(Start + i)) : Next
        End Sub
        Public Sub WriteDoubleArray(ByVal Cursor As Integer, ByVal Values() As Double, ByVal Start As Integer, ByVal Length As Integer)
            For i As Integer = 0 To Length - 1 : WriteDouble(Cursor + i * 8, Values(Start + i)) : Next
        End Sub
    End Class

End Class

End Namespace
