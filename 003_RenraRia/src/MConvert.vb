' Reads and writes numbers and strings in big-endian byte order inside byte arrays the caller
' supplies, each value placed at a starting index. The scalar integer getters build values with
' shifts. The floating-point and array routines copy raw machine-order bytes with Buffer.BlockCopy
' and flip them with Array.Reverse, so their results match big-endian data on a little-endian
' machine. If a value would run past the end of the array, the scalar setters write nothing and
' return False. The array and string setters leave that case to the library copy calls, which
' throw. The class keeps no instance state.
Imports System.Text

Public Class MConvert
    Inherits Convert

    ''' <summary>
    ''' Tells callers that every multi-byte value here is stored most significant byte first.
    ''' </summary>
    Public Overrides ReadOnly Property ByteOrder As String 'avoid errors caused by Big-Endian
        Get
            Return "BE"
        End Get
    End Property

    Public Shared Function CreateInstance() As MConvert
        Return New MConvert
    End Function

    ''' <summary>
    ''' The byte at index is the high byte, so bytes 12 34 give 0x1234 (4660). The second byte
    ''' widens to UShort as 0..255 before the Or.
    ''' </summary>
    Public Overrides Function getUShort(y() As Byte, index As Integer) As UInt16
        Return (CUShort(y(index)) << 8) Or y(index + 1) 'remember that << shift is bizzar in VB net
    End Function

    ''' <summary>
    ''' The high byte is shifted into the sign bit unchecked, so bytes FF FE give 0xFFFE, which
    ''' reads as -2. The low byte widens without sign extension, so it cannot disturb the high byte.
    ''' </summary>
    Public Overrides Function getShort(y() As Byte, index As Integer) As Int16
        Return (CShort(y(index)) << 8) Or y(index + 1)
    End Function

    ''' <summary>
    ''' Four bytes, most significant first: 00 00 01 02 gives 258.
    ''' </summary>
    Public Overrides Function getUInteger(y() As Byte, index As Integer) As UInt32
        Return (CUInt(y(index)) << 24) Or (CUInt(y(index + 1)) << 16) Or (CUInt(y(index + 2)) << 8) Or (y(index + 3))
    End Function

    ''' <summary>
    ''' Same layout as getUInteger. A first byte of 80 or above lands in the sign bit, so FF FF FF
    ''' FF gives -1.
    ''' </summary>
    Public Overrides Function getInteger(y() As Byte, index As Integer) As Int32
        Return (CInt(y(index)) << 24) Or (CInt(y(index + 1)) << 16) Or (CInt(y(index + 2)) << 8) Or y(index + 3)
    End Function

    ''' <summary>
    ''' VB masks a shift count to the operand's width. Each byte is therefore widened to 64 bits
    ''' before shifting, so that shifts of up to 56 keep their bits.
    ''' </summary>
    Public Function getULong(y() As Byte, index As Integer) As UInt64
        Return (CULng(y(index)) << 56) Or (CULng(y(index + 1)) << 48) Or (CULng(y(index + 2)) << 40) Or (CULng(y(index + 3)) << 32) _
            Or (CULng(y(index + 4)) << 24) Or (CULng(y(index + 5)) << 16) Or (CULng(y(index + 6)) << 8) Or (y(index + 7))
    End Function

    ''' <summary>
    ''' Same layout as getULong, except that the top bit of the first byte becomes the sign.
    ''' </summary>
    Public Function getLong(y() As Byte, index As Integer) As Int64
        Return (CLng(y(index)) << 56) Or (CLng(y(index + 1)) << 48) Or (CLng(y(index + 2)) << 40) Or (CLng(y(index + 3)) << 32) _
            Or (CLng(y(index + 4)) << 24) Or (CLng(y(index + 5)) << 16) Or (CLng(y(index + 6)) << 8) Or (y(index + 7))
    End Function

    Public Overrides Function getSingle(y() As Byte, index As Integer) As Single
        ' The four bytes are copied out so that reversing them leaves y untouched. Reversed, they
        ' are in the order BitConverter reads on a little-endian machine.
        Dim o(3) As Byte
        Buffer.BlockCopy(y, index, o, 0, 4)
        Array.Reverse(o)
        Try
            Return BitConverter.ToSingle(o, 0)
        Finally
            o = Nothing
        End Try
    End Function

    Public Overrides Function getDouble(y() As Byte, index As Integer) As Double
        ' Eight-byte version of getSingle: copy, reverse, then let BitConverter decode the IEEE
        ' double.
        Dim o(7) As Byte
        Buffer.BlockCopy(y, index, o, 0, 8)
        Array.Reverse(o)
        Try
            Return BitConverter.ToDouble(o, 0)
        Finally
            o = Nothing
        End Try
    End Function

    Public Overrides Function setUShort(y() As Byte, index As Integer, Value As UInt16) As Boolean
        ' The loop is only a bounds guard. Its body runs once, when index+1 is inside y, and
        ' returns True. With y.Length 4 and index 3 it runs zero times, nothing is written, and
        ' the function returns False, the Boolean default.
        For i As Integer = index + 1 To y.Length - 1
            y(index) = (Value >> 8) And 255
            y(index + 1) = Value And 255
            Return True
        Next i
    End Function

    Public Overrides Function setShort(y() As Byte, index As Integer, Value As Int16) As Boolean
        ' UBound(y) - 1 equals y.Length - 2, so this guard is the same two-byte fit test as in
        ' setUShort.
        For i As Integer = index To UBound(y) - 1
            Select Case Math.Sign(Value)
                ' A negative value is written as the ones' complement of |v|-1, which equals its
                ' two's complement. For -2: v+1 is -1, Abs gives 1, and bytes 00 01 XOR FF give FF
                ' FE. Adding 1 first keeps Math.Abs away from -32768, which becomes 32767 and is
                ' written as 80 00.
                Case -1 'negative number
                    Value = Math.Abs(Value + 1)
                    y(index) = ((Value >> 8) Xor 255)
                    y(index + 1) = ((Value And 255) Xor 255)
                    Exit Select
                Case 0 '0 is zero
                    y(index) = 0
                    y(index + 1) = 0
                    Exit Select
                Case 1 'positive number
                    y(index) = (Value >> 8) And 255
                    y(index + 1) = Value And 255
                    Exit Select
                Case Else
            End Select
            Return True
        Next i
    End Function

    Public Overrides Function setUInteger(y() As Byte, index As Integer, Value As UInt32) As Boolean
        ' Four-byte fit guard: the body runs only when index+3 is inside y.
        For i As Integer = index + 3 To y.Length - 1
            y(index) = (Value >> 24) And CLng(255)
            y(index + 1) = (Value >> 16) And CLng(255)
            y(index + 2) = (Value >> 8) And CLng(255)
            y(index + 3) = Value And CLng(255)
            Return True
        Next i
    End Function

    Public Overrides Function setInteger(y() As Byte, index As Integer, Value As Int32) As Boolean
        ' Same guard and sign handling as setShort, over four bytes. Int32.MinValue becomes
        ' 2147483647 before complementing and is written as 80 00 00 00.
        For i As Integer = index + 3 To y.Length - 1
            Select Case Math.Sign(Value)
                Case -1 'negative number
                    Value = Math.Abs(Value + 1)
                    y(index) = ((Value >> 24) And 255) Xor 255
                    y(index + 1) = ((Value >> 16) And 255) Xor 255
                    y(index + 2) = ((Value >> 8) And 255) Xor 255
                    y(index + 3) = ((Value And 255) Xor 255)
                    Exit Select
                Case 0 '0 is zero
                    For j As Integer = 0 To 3
                        y(index + j) = 0
                    Next j
                    Exit Select
                Case 1 'positive number
                    y(index) = (Value >> 24) And 255
                    y(index + 1) = (Value >> 16) And 255
                    y(index + 2) = (Value >> 8) And 255
                    y(index + 3) = Value And 255
                    Exit Select
                Case Else
            End Select
            Return True
        Next i
    End Function

    Public Overrides Function setSingle(y() As Byte, index As Integer, Value As Single) As Boolean
        ' Same fit guard as setUInteger. BlockCopy writes the Single's machine-order bytes
        ' straight into y. Reversing just those four bytes in place makes them big-endian on a
        ' little-endian machine.
        For i As Integer = index + 3 To y.Length - 1
            Dim o() As Single = New Single(0) {}
            o(0) = Value
            Buffer.BlockCopy(o, 0, y, index, 4)
            Array.Reverse(y, index, 4)
            Return True
        Next i
    End Function

    Public Overrides Function setDouble(y() As Byte, index As Integer, Value As Double) As Boolean
        ' Eight-byte counterpart of setSingle, with the same guard.
        For i As Integer = index + 7 To y.Length - 1
            Dim o() As Double = New Double(0) {}
            o(0) = Value
            Buffer.BlockCopy(o, 0, y, index, 8)
            Array.Reverse(y, index, 8)
            Return True
        Next i
    End Function

    ''' <summary>
    ''' Length counts bytes, not characters. Each UTF-16 code unit takes two bytes, so 6 bytes yield
    ''' three characters.
    ''' </summary>
    Public Overrides Function getUniCodeString(y() As Byte, index As Integer, Length As Integer) As String
        Return System.Text.Encoding.BigEndianUnicode.GetString(y, index, Length)
    End Function
    ''' <summary>
    ''' Writes two bytes per character starting at index, with no fit test of its own. The encoder
    ''' throws if y is too short, and Value.Length throws on Nothing; otherwise the result is True.
    ''' </summary>
    Public Overrides Function setUniCodeString(y() As Byte, index As Integer, Value As String) As Boolean
        System.Text.Encoding.BigEndianUnicode.GetBytes(Value, 0, Value.Length, y, index)
        Return True
    End Function

    ''' <summary>
    ''' Reversing the whole byte block swaps the bytes inside each element and also reverses the
    ''' element order. After the raw copy into o, reversing o restores the order. With Count 2 and
    ''' bytes 00 00 00 01 00 00 00 02, tmp becomes 02 00 00 00 01 00 00 00, o reads {2, 1} on a
    ''' little-endian machine, and the result is {1, 2}. Count 0 gives an empty array.
    ''' </summary>
    Public Overrides Function getIntegerArray(y() As Byte, index As Integer, Count As Integer) As Integer()
        Dim tmp((Count << 2) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As Integer
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    ''' <summary>
    ''' Same reverse, copy, reverse decoding as getIntegerArray, four bytes per element.
    ''' </summary>
    Public Overrides Function getUIntegerArray(y() As Byte, index As Integer, Count As Integer) As UInteger()
        Dim tmp((Count << 2) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As UInteger
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    ''' <summary>
    ''' Two bytes per element (Count &lt;&lt; 1), decoded with the same three steps.
    ''' </summary>
    Public Overrides Function getShortArray(y() As Byte, index As Integer, Count As Integer) As Short()
        Dim tmp((Count << 1) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As Short
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    Public Overrides Function getUShortArray(y() As Byte, index As Integer, Count As Integer) As UShort()
        Dim tmp((Count << 1) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As UShort
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    ''' <summary>
    ''' Floats use the same steps, so each element's four IEEE bytes are flipped as a unit.
    ''' </summary>
    Public Overrides Function getSingleArray(y() As Byte, index As Integer, Count As Integer) As Single()
        Dim tmp((Count << 2) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As Single
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    ''' <summary>
    ''' Eight bytes per element (Count &lt;&lt; 3).
    ''' </summary>
    Public Overrides Function getDoubleArray(y() As Byte, index As Integer, Count As Integer) As Double()
        Dim tmp((Count << 3) - 1) As Byte
        Buffer.BlockCopy(y, index, tmp, 0, tmp.Length)
        Array.Reverse(tmp)
        Dim o(Count - 1) As Double
        Buffer.BlockCopy(tmp, 0, o, 0, tmp.Length)
        Array.Reverse(o)
        Erase tmp
        Return o
    End Function

    ''' <summary>
    ''' A Count of -1 means the whole of Value; a Count larger than Value's length makes BlockCopy
    ''' throw. Only a copy is reversed, so the caller's array stays unchanged. Value {1, 2} becomes
    ''' tmp {2, 1}, lands in y as 02 00 00 00 01 00 00 00, and the final in-place reversal gives 00
    ''' 00 00 01 00 00 00 02.
    ''' </summary>
    Public Overrides Function setIntegerArray(y() As Byte, index As Integer, Value() As Integer, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As Integer
        ' From here on, Count is a byte count, used by both copies and by the reversal in y.
        Count = Count << 2
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

    ''' <summary>
    ''' Same steps as setIntegerArray for unsigned four-byte elements.
    ''' </summary>
    Public Overrides Function setUIntegerArray(y() As Byte, index As Integer, Value() As UInteger, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As UInteger
        Count = Count << 2
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

    Public Overrides Function setShortArray(y() As Byte, index As Integer, Value() As Short, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As Short
        ' Two-byte elements, so the byte count is Count << 1.
        Count = Count << 1
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

    Public Overrides Function setUShortArray(y() As Byte, index As Integer, Value() As UShort, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As UShort
        Count = Count << 1
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

    Public Overrides Function setSingleArray(y() As Byte, index As Integer, Value() As Single, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As Single
        ' Singles are four bytes each. The reversal in y flips each IEEE pattern as a unit.
        Count = Count << 2
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

    Public Overrides Function setDoubleArray(y() As Byte, index As Integer, Value() As Double, Optional Count As Integer = -1) As Boolean
        If Count = -1 Then : Count = Value.Length : End If
        Dim tmp(Count - 1) As Double
        ' Doubles are eight bytes each, so the byte count is Count << 3.
        Count = Count << 3
        Buffer.BlockCopy(Value, 0, tmp, 0, Count)
        Array.Reverse(tmp)
        Buffer.BlockCopy(tmp, 0, y, index, Count)
        Array.Reverse(y, index, Count)
        Erase tmp
        Return True
    End Function

End Class
