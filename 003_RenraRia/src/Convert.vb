' Reads and writes fixed-size numbers, text and arrays at byte offsets inside byte arrays that the
' caller passes in, with the byte order chosen by subclass. Convert declares the order-dependent
' getters and setters as abstract members and implements the order-independent ones itself: single
' signed bytes, byte arrays, and text in a given code page, the default encoding, UTF-8 or
' zero-terminated form. CreateInstance turns a byte-order name or two-letter tag into a concrete
' converter. IConvert supplies the little-endian versions, building integers from shifted bytes
' and copying floating-point values and arrays with Buffer.BlockCopy. Convert and IConvert hold no
' fields, and the setters change Data in place.
Imports System.Text

''' <summary>
''' Structure Conversion Class
''' </summary>
Public MustInherit Class [Convert]

    ''' <summary>
    ''' Returns the byte order
    ''' </summary>
    Public MustOverride ReadOnly Property ByteOrder As String

    ''' <summary>
    ''' Gets an <c>UInt16</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function getUShort(ByVal Data() As Byte, ByVal Offset As Integer) As UShort

    ''' <summary>
    ''' Gets a <c>Int16</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/>
    ''' </summary>
    Public MustOverride Function getShort(ByVal Data() As Byte, ByVal Offset As Integer) As Short

    ''' <summary>
    ''' Gets an <c>UInt32</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/>
    ''' </summary>
    Public MustOverride Function getUInteger(ByVal Data() As Byte, ByVal Offset As Integer) As UInteger

    ''' <summary>
    ''' Gets a <c>Int32</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/>
    ''' </summary>
    Public MustOverride Function getInteger(ByVal Data() As Byte, ByVal Offset As Integer) As Integer

    ''' <summary>
    ''' Gets a <c>Single</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/>
    ''' </summary>
    Public MustOverride Function getSingle(ByVal Data() As Byte, ByVal Offset As Integer) As Single

    ''' <summary>
    ''' Gets a <c>Double</c> value from the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/>
    ''' </summary>
    Public MustOverride Function getDouble(ByVal Data() As Byte, ByVal Offset As Integer) As Double

    ''' <summary>
    ''' Sets an <c>UInt16</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setUShort(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As UShort) As Boolean

    ''' <summary>
    ''' Sets a <c>Int16</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setShort(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Short) As Boolean

    ''' <summary>
    ''' Sets an <c>UInt32</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setUInteger(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As UInteger) As Boolean

    ''' <summary>
    ''' Sets a <c>Int32</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setInteger(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Integer) As Boolean

    ''' <summary>
    ''' Sets a <c>Single</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setSingle(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Single) As Boolean

    ''' <summary>
    ''' Sets a <c>Double</c> value in the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setDouble(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Double) As Boolean

    ''' <summary>
    ''' Sets the UniCode representation for the specified <paramref name="Value"/> into <paramref name="Data()"/> at the specified <paramref name="Offset"/>.
    ''' </summary>
    ''' <param name="Data()">The byte array that will receive the unicode data.</param>
    ''' <param name="Offset">The offset where the data will be written.</param>
    ''' <param name="Value">The text that we want to convert to unicode.</param>
    Public MustOverride Function setUniCodeString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String) As Boolean

    ''' <summary>
    ''' Gets the UniCode representation for the specified <paramref name="Value"/> 
    ''' </summary>
    Public MustOverride Function getUniCodeString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As String

    Public MustOverride Function getUShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As UInt16()

    Public MustOverride Function getShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Int16()

    Public MustOverride Function getUIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As UInteger()

    Public MustOverride Function getIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Integer()

    Public MustOverride Function getSingleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Single()

    Public MustOverride Function getDoubleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Double()

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setUShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As UInt16, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Int16, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setUIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As UInteger, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Integer, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setSingleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Single, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Sets the specified <paramref name="Data()"/> at the specified <paramref name="Offset"/> 
    ''' </summary>
    Public MustOverride Function setDoubleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Double, Optional ByVal Size As Integer = -1) As Boolean

    ''' <summary>
    ''' Nothing throws ArgumentNullException, "Intel Byte Order" or "II" yields an IConvert,
    ''' "Motorola Byte Order" or "MM" yields an MConvert, and any other text throws
    ''' ArgumentException. IConvert.ByteOrder returns the long Intel name, so its value can be
    ''' passed back here to get the same kind of converter.
    ''' </summary>
    Public Shared Function CreateInstance(ByVal ByteOrder As String) As Convert
        Select Case ByteOrder
            Case Nothing : Throw New ArgumentNullException("", "")
            Case "Intel Byte Order", "II" : Return New IConvert
            Case "Motorola Byte Order", "MM" : Return New MConvert
            Case Else : Throw New ArgumentException("" & ByteOrder & " ", "")
        End Select
    End Function

    ''' <summary>
    ''' Reads the byte as a signed value: 0 to 127 come back unchanged, and for 128 to 255 the
    ''' bitwise complement is negated and reduced by one, which is the two's-complement reading.
    ''' Example 200: Not 200 is 55, and -55 - 1 gives -56, the same as 200 - 256.
    ''' </summary>
    Public Function getSByte(ByVal Data() As Byte, ByVal Offset As Integer) As SByte
        Dim Value As Byte = Data(Offset)
        Select Case Value
            Case 0 To 127 : Return Value
            Case 128 To 255 : Value = Not Value : Return -Value - 1
        End Select
    End Function

    ''' <summary>
    ''' The loop body runs at most once and acts only as a bounds check. If Offset is past the last
    ''' index the loop is skipped and False is returned; otherwise one byte is written and True is
    ''' returned.
    ''' </summary>
    Public Function setSByte(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As SByte) As Boolean
        For I As Integer = Offset To Data.Length - 1
            ' Subtracting -1 shifts the -1, 0 and 1 from Math.Sign to the case labels 0, 1 and 2,
            ' for negative, zero and positive values.
            Select Case Math.Sign(Value) - (-1)
                ' A negative value is stored as the complement of the magnitude of Value + 1,
                ' which equals its two's-complement byte. Example -56: -55 has magnitude 55, and
                ' 55 Xor 255 is 200.
                Case 0 : Data(Offset) = CByte(Math.Abs(Value + 1)) Xor &HFF
                Case 1 : Data(Offset) = 0
                Case 2 : Data(Offset) = Value
            End Select
            Return True
        Next : Return False
    End Function

    ''' <summary>
    ''' Encodes Value with the given code page straight into Data at Offset and writes no length or
    ''' terminator. Value must not be Nothing, since its Length is read. Encoding.GetBytes throws
    ''' when Data has too little room, so True is the only value returned. getByteLength gives the
    ''' number of bytes this writes.
    ''' </summary>
    Public Shared Function setString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String, ByVal CodePage As Integer) As Boolean
        Encoding.GetEncoding(CodePage).GetBytes(Value, 0, Value.Length, Data, Offset)
        Return True
    End Function

    ''' <summary>
    ''' Same as the code-page overload but uses Encoding.Default, so the bytes written depend on the
    ''' runtime's default encoding.
    ''' </summary>
    Public Shared Function setString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String) As Boolean
        Encoding.Default.GetBytes(Value, 0, Value.Length, Data, Offset)
        Return True
    End Function

    ''' <summary>
    ''' In UTF-8 a character outside ASCII takes two to four bytes, so Data may need more room than
    ''' Value.Length.
    ''' </summary>
    Public Shared Function setStringUTF8(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String) As Boolean
        Encoding.UTF8.GetBytes(Value, 0, Value.Length, Data, Offset) : Return True
    End Function

    ''' <summary>
    ''' Appends vbNullChar and encodes Value.Length + 1 characters, so a zero byte follows the text.
    ''' Data must have room for the text plus that terminator, which getASCIIZ uses to find the end.
    ''' </summary>
    Public Shared Function setASCIIZ(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String) As Boolean
        Encoding.Default.GetBytes(Value & vbNullChar, 0, Value.Length + 1, Data, Offset) : Return True
    End Function

    ''' <summary>
    ''' Returns how many characters ByteCount bytes decode to in the code page, not a byte count. In
    ''' a single-byte code page the two are equal, while in UTF-8 a two-byte character counts once.
    ''' </summary>
    Public Shared Function getStringLength(ByVal Data() As Byte, ByVal Offset As Integer, ByVal ByteCount As Integer, ByVal CodePage As Integer) As Integer
        Return Encoding.GetEncoding(CodePage).GetCharCount(Data, Offset, ByteCount)
    End Function

    ''' <summary>
    ''' Gives the bytes Value needs in that code page, for sizing Data before calling setString with
    ''' the same code page.
    ''' </summary>
    Public Shared Function getByteLength(ByVal Value As String, ByVal CodePage As Integer) As Integer
        Return Encoding.GetEncoding(CodePage).GetByteCount(Value)
    End Function

    Public Shared Function getString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal ByteCount As Integer, ByVal CodePage As Integer) As String
        Return Encoding.GetEncoding(CodePage).GetString(Data, Offset, ByteCount)
    End Function

    Public Shared Function getString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal ByteCount As Integer) As String
        Return Encoding.Default.GetString(Data, Offset, ByteCount)
    End Function

    Public Shared Function getStringUTF8(ByVal Data() As Byte, ByVal Offset As Integer, ByVal ByteCount As Integer) As String
        Return Encoding.UTF8.GetString(Data, Offset, ByteCount)
    End Function

    ''' <summary>
    ''' Array.IndexOf looks for the byte 0 starting at Offset. The text runs up to that zero, which
    ''' is excluded, or to the end of Data when no zero is found. Example Data {65, 66, 0, 67} with
    ''' Offset 0: EndOffset is 2 and two bytes are decoded. A zero at Offset itself leaves zero
    ''' bytes to decode.
    ''' </summary>
    Public Shared Function getASCIIZ(ByVal Data() As Byte, ByVal Offset As Integer) As String
        Dim EndOffset = Array.IndexOf(Of Byte)(Data, 0, Offset)
        Select Case EndOffset
            Case -1 : EndOffset = Data.Length
            Case Else
        End Select : Return Encoding.Default.GetString(Data, Offset, EndOffset - Offset)
    End Function

    ''' <summary>
    ''' Same scan as getASCIIZ but decodes UTF-8. A zero byte never occurs inside a multi-byte UTF-8
    ''' sequence, so the first zero found is the terminator.
    ''' </summary>
    Public Shared Function getUTF8Z(ByVal Data() As Byte, ByVal Offset As Integer) As String
        Dim EndOffset = Array.IndexOf(Of Byte)(Data, 0, Offset)
        Select Case EndOffset
            Case -1 : EndOffset = Data.Length
            Case Else
        End Select : Return Encoding.UTF8.GetString(Data, Offset, EndOffset - Offset)
    End Function

    ''' <summary>
    ''' Copies Size bytes into a new array, so later changes to Data do not reach the result. Size 0
    ''' gives an empty array, and Array.Copy throws when Offset + Size runs past Data.
    ''' </summary>
    Public Function getByteArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Byte()
        Dim Buffer(Size - 1) As Byte : Array.Copy(Data, Offset, Buffer, 0, Size) : Return Buffer
    End Function

    ''' <summary>
    ''' BlockCopy moves raw bytes into the SByte array, so each byte is reinterpreted rather than
    ''' converted: 200 becomes -56.
    ''' </summary>
    Public Function getSByteArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As SByte()
        Dim Buffer(Size - 1) As SByte
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size)
        Return Buffer
    End Function

    ''' <summary>
    ''' A Size of -1, the default, means all of Value; any other Size is passed to Array.Copy
    ''' unchanged.
    ''' </summary>
    Public Function setByteArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Byte, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Array.Copy(Value, 0, Data, Offset, Size) : Return True
    End Function

    ''' <summary>
    ''' Same default. An SByte is one byte, so Size is both the element count and the byte count
    ''' BlockCopy takes.
    ''' </summary>
    Public Function setSByteArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As SByte, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size) : Return True
    End Function

End Class


''' <summary>
''' Little-endian implementation: the least significant byte of each value sits at Offset.
''' </summary>
Public Class IConvert : Inherits [Convert]
    Public Overrides ReadOnly Property ByteOrder As String
        Get
            ' This is one of the names Convert.CreateInstance accepts.
            Return "Intel Byte Order"
        End Get
    End Property

    ''' <summary>
    ''' Creates the little-endian converter directly, without the name lookup in
    ''' Convert.CreateInstance.
    ''' </summary>
    Public Shared Function CreateInstance() As IConvert
        Return New IConvert
    End Function

    Public Overrides Function getUShort(ByVal Data() As Byte, ByVal Offset As Integer) As UShort
        ' The low byte is at Offset and the high byte at Offset + 1. Shifts bind tighter than Or
        ' in Visual Basic. Example bytes 34h, 12h give 1234h.
        Return Data(Offset) Or CUShort(Data(Offset + 1)) << 8 'little endian
    End Function

    Public Overrides Function getShort(ByVal Data() As Byte, ByVal Offset As Integer) As Short
        ' CShort(high) << 8 moves bit 7 of the high byte into the sign bit, so the result comes
        ' out signed without further steps. Example FEh, FFh: FF00h is -256, and Or FEh gives -2.
        Return Data(Offset) Or CShort(Data(Offset + 1)) << 8 'little endian
    End Function

    Public Overrides Function getUInteger(ByVal Data() As Byte, ByVal Offset As Integer) As UInteger
        ' Takes four bytes, least significant first, each widened to UInteger before shifting so
        ' no bits are lost. Example 78h 56h 34h 12h gives 12345678h.
        Return Data(Offset) Or CUInt(Data(Offset + 1)) << 8 Or CUInt(Data(Offset + 2)) << 16 Or CUInt(Data(Offset + 3)) << 24
    End Function

    Public Overrides Function getInteger(ByVal Data() As Byte, ByVal Offset As Integer) As Integer
        ' Shifting the top byte by 24 sets the sign bit when it is 80h or more, so FFh FFh FFh FFh
        ' reads as -1.
        Return Data(Offset) Or CInt(Data(Offset + 1)) << 8 Or CInt(Data(Offset + 2)) << 16 Or CInt(Data(Offset + 3)) << 24
    End Function

    ''' <summary>
    ''' Declared only on IConvert and not in Convert, so the caller needs an IConvert reference to
    ''' use it. It takes eight bytes, and the byte at Offset + 7 is the most significant.
    ''' </summary>
    Public Function getULong(ByVal Data() As Byte, ByVal Offset As Integer) As ULong
        Return CULng(Data(Offset + 7)) << 56 Or CULng(Data(Offset + 6)) << 48 Or CULng(Data(Offset + 5)) << 40 Or CULng(Data(Offset + 4)) << 32 Or CULng(Data(Offset + 3)) << 24 Or CULng(Data(Offset + 2)) << 16 Or CULng(Data(Offset + 1)) << 8 Or Data(Offset)
    End Function

    ''' <summary>
    ''' Signed counterpart of getULong; the byte at Offset + 7 supplies the sign bit.
    ''' </summary>
    Public Function getLong(ByVal Data() As Byte, ByVal Offset As Integer) As Long
        Return CLng(Data(Offset + 7)) << 56 Or CLng(Data(Offset + 6)) << 48 Or CLng(Data(Offset + 5)) << 40 Or CLng(Data(Offset + 4)) << 32 Or CLng(Data(Offset + 3)) << 24 Or CLng(Data(Offset + 2)) << 16 Or CLng(Data(Offset + 1)) << 8 Or Data(Offset)
    End Function

    Public Overrides Function getSingle(ByVal Data() As Byte, ByVal Offset As Integer) As Single
        ' BitConverter reads in the machine's byte order, so this matches little-endian data only
        ' where BitConverter.IsLittleEndian is true, as on x86 and x64. It needs four bytes from
        ' Offset.
        Return BitConverter.ToSingle(Data, Offset)
    End Function

    Public Overrides Function getDouble(ByVal Data() As Byte, ByVal Offset As Integer) As Double
        ' Same machine-order rule as getSingle, with eight bytes from Offset.
        Return BitConverter.ToDouble(Data, Offset)
    End Function

    Public Overrides Function setUShort(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As UShort) As Boolean
        ' The loop runs at most once and serves only as a range test: False comes back only when
        ' Offset is greater than Data.Length. Otherwise the low byte goes to Offset, the high byte
        ' to Offset + 1, and True is returned.
        For I As Integer = Offset To Data.Length
            Data(Offset) = Value And &HFF
            Data(Offset + 1) = (Value >> 8) And &HFF : Return True
        Next : Return False
    End Function

    Public Overrides Function setShort(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Short) As Boolean
        For I As Integer = Offset To Data.Length
            Select Case Math.Sign(Value) - (-1)
                ' For a negative value, the magnitude of Value + 1 is written with each byte
                ' complemented, which equals the two's-complement pattern. Adding 1 first also
                ' keeps Math.Abs from overflowing on -32768. Example -2: Value + 1 is -1, with
                ' magnitude 1, and bytes 01h 00h complement to FEh FFh, which getShort reads back
                ' as -2.
                Case 0 : Dim Buffer As Short : Buffer = Value + 1 : Value = Math.Abs(Buffer) : Data(Offset) = (Value And &HFF) Xor &HFF : Data(Offset + 1) = (Value >> 8) Xor &HFF
                ' Zero writes two zero bytes.
                Case 1 : Data(Offset) = &H0 : Data(Offset + 1) = &H0
                Case 2 : Data(Offset) = Value And &HFF : Data(Offset + 1) = (Value >> 8) And &HFF
            End Select
            Return True
        Next : Return False
    End Function

    Public Overrides Function setUInteger(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As UInteger) As Boolean
        ' Starting the loop at Offset + 3 makes it run only when all four bytes fit. With an
        ' 8-byte Data, Offset 4 gives one pass and True, while Offset 5 gives no pass and False.
        For I As Integer = Offset + 3 To Data.Length - 1
            Data(Offset) = Value And &HFF
            Data(Offset + 1) = (Value >> 8) And &HFF
            Data(Offset + 2) = (Value >> 16) And &HFF
            Data(Offset + 3) = (Value >> 24) And &HFF : Return True
        Next : Return False
    End Function

    Public Overrides Function setInteger(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Integer) As Boolean
        ' Same four-byte range test as setUInteger; the body runs once at most.
        For I As Integer = Offset + 3 To Data.Length - 1
            Select Case Math.Sign(Value) - (-1)
                ' The negative path works as in setShort: the bytes of the magnitude of Value + 1
                ' are complemented. Integer.MinValue becomes -2147483647 before Math.Abs, which
                ' would overflow on MinValue itself. Example -1: the magnitude is 0, so all four
                ' bytes become FFh.
                Case 0 : Dim Buffer As Integer : Buffer = Value + 1 : Value = Math.Abs(Buffer) : Data(Offset) = (Value And &HFF) Xor &HFF : Data(Offset + 1) = ((Value >> 8) And &HFF) Xor &HFF : Data(Offset + 2) = ((Value >> 16) And &HFF) Xor &HFF : Data(Offset + 3) = ((Value >> 24) And &HFF) Xor &HFF
                Case 1 : For J As Integer = 0 To 3 : Data(Offset + J) = &H0 : Next
                Case 2 : Data(Offset) = (Value And &HFF) : Data(Offset + 1) = ((Value >> 8) And &HFF) : Data(Offset + 2) = ((Value >> 16) And &HFF) : Data(Offset + 3) = ((Value >> 24) And &HFF)
            End Select
            Return True
        Next : Return False
    End Function

    Public Overrides Function setSingle(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Single) As Boolean
        ' Same range test as setUInteger. The value is wrapped in a one-element array because
        ' Buffer.BlockCopy copies only between arrays, and its four bytes come out in machine
        ' order.
        For I As Integer = Offset + 3 To Data.Length - 1
            Dim Quantity As Integer = 1, Buffer() As Single = New Single(Quantity - 1) {}
            Buffer(0) = Value : System.Buffer.BlockCopy(Buffer, 0, Data, Offset, 4) : Return True
        Next : Return False
    End Function

    Public Overrides Function setDouble(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As Double) As Boolean
        ' Eight-byte variant: the loop begins at Offset + 7, so it runs only when all eight bytes
        ' fit.
        For I As Integer = Offset + 7 To Data.Length - 1
            Dim Quantity As Integer = 1, Buffer() As Double = New Double(Quantity - 1) {}
            Buffer(0) = Value : System.Buffer.BlockCopy(Buffer, 0, Data, Offset, 8) : Return True
        Next : Return False
    End Function

    Public Overrides Function getUniCodeString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As String
        ' Encoding.Unicode is UTF-16 little-endian. Size is a byte count, so 10 bytes decode to
        ' five UTF-16 code units.
        Return Encoding.Unicode.GetString(Data, Offset, Size)
    End Function

    Public Overrides Function setUniCodeString(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value As String) As Boolean
        ' Writes two bytes per UTF-16 code unit, with no byte-order mark and no terminator. Data
        ' needs twice Value.Length bytes from Offset, or GetBytes throws.
        Encoding.Unicode.GetBytes(Value, 0, Value.Length, Data, Offset) : Return True
    End Function

    ''' <summary>
    ''' Size counts elements, and Size &lt;&lt; 2 turns it into bytes, so 3 integers copy 12 bytes.
    ''' The copy keeps machine byte order, as do the other array getters here.
    ''' </summary>
    Public Overrides Function getIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Integer()
        Dim Buffer(Size - 1) As Integer
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 2)
        Return Buffer
    End Function

    Public Overrides Function getUIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As UInteger()
        Dim Buffer(Size - 1) As UInteger
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 2)
        Return Buffer
    End Function

    Public Overrides Function getShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Short()
        Dim Buffer(Size - 1) As Short
        ' Size << 1 doubles the element count for two-byte elements.
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 1)
        Return Buffer
    End Function

    Public Overrides Function getUShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As UShort()
        Dim Buffer(Size - 1) As UShort
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 1)
        Return Buffer
    End Function

    Public Overrides Function getSingleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Single()
        Dim Buffer(Size - 1) As Single
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 2)
        Return Buffer
    End Function

    Public Overrides Function getDoubleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Size As Integer) As Double()
        Dim Buffer(Size - 1) As Double
        ' Size << 3 gives eight bytes per Double, so 2 elements copy 16 bytes.
        System.Buffer.BlockCopy(Data, Offset, Buffer, 0, Size << 3)
        Return Buffer
    End Function

    ''' <summary>
    ''' A Size of -1 means all of Value, and Size &lt;&lt; 2 converts the element count to bytes.
    ''' BlockCopy throws when Data lacks room after Offset, so True is the only result.
    ''' </summary>
    Public Overrides Function setIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Integer, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 2) : Return True
    End Function

    Public Overrides Function setUIntegerArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As UInteger, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 2) : Return True
    End Function

    ''' <summary>
    ''' Two-byte elements, so the byte count is Size &lt;&lt; 1.
    ''' </summary>
    Public Overrides Function setShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Short, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 1) : Return True
    End Function

    Public Overrides Function setUShortArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As UShort, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 1) : Return True
    End Function

    Public Overrides Function setSingleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Single, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 2) : Return True
    End Function

    ''' <summary>
    ''' Eight-byte elements, so the byte count is Size &lt;&lt; 3: 4 Doubles fill 32 bytes of Data.
    ''' </summary>
    Public Overrides Function setDoubleArray(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Value() As Double, Optional ByVal Size As Integer = -1) As Boolean
        Select Case Size
            Case -1 : Size = Value.Length
        End Select : Buffer.BlockCopy(Value, 0, Data, Offset, Size << 3) : Return True
    End Function

End Class
