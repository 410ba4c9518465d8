' Wraps a GUID as its 16-byte array and reads the version number from it. Shared helpers mirror
' the bit order of integer values and render supported numeric values as bit strings. The
' constructors fill the byte array, which Version reads. The ReverseBits overloads and PresentBits
' work only on their arguments and touch no instance state.
Imports System.Text

Public Class UUID

    Protected _Version As Integer

    Protected _UTCDateTime As Date

    ''' <summary>
    ''' Holds the Guid.ToByteArray layout, in which the first three groups are stored little-endian;
    ''' Version relies on that layout.
    ''' </summary>
    Protected _aGUID() As Byte

    Public Sub New()
        _aGUID = Guid.NewGuid.ToByteArray
    End Sub

    ''' <summary>
    ''' Null or empty input gives a random GUID, as the parameterless constructor does; any other
    ''' string must be in a format the Guid constructor accepts, or it throws FormatException.
    ''' </summary>
    Public Sub New(ByVal asGUID As String)
        If String.IsNullOrEmpty(asGUID) Then
            _aGUID = Guid.NewGuid.ToByteArray
        Else
            Dim uGUID As New Guid(asGUID)
            _aGUID = uGUID.ToByteArray
        End If
    End Sub

    Public ReadOnly Property Version As Integer
        Get
            ' Byte 7 is the high byte of the little-endian third group, whose top nibble is the
            ' RFC 4122 version. For example, Guid.NewGuid gives a third group of the form 4xxx, so
            ' byte 7 is &H4x and the result is 4.
            Return _aGUID(7) >> 4
        End Get
    End Property

    ''' <summary>
    ''' Mirrors the eight bits, so bit 0 becomes bit 7 and so on; each masked bit is shifted by the
    ''' distance to its mirror position. Example: &amp;H0D (00001101) becomes &amp;HB0 (10110000).
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As Byte) As Byte
        Return ((value And &H1) << 7) Or ((value And &H2) << 5) _
        Or ((value And &H4) << 3) Or ((value And &H8) << 1) _
        Or ((value And &H10) >> 1) Or ((value And &H20) >> 3) _
        Or ((value And &H40) >> 5) Or ((value And &H80) >> 7)
    End Function

    ''' <summary>
    ''' Reverses all 16 bits by mirroring each byte in place and then reversing the byte order.
    ''' GetBytes and ToUInt16 use the same byte order, so the result does not depend on endianness.
    ''' Example on a little-endian host: &amp;H0001 gives bytes 01,00, mirrored 80,00, reversed
    ''' 00,80, read back as &amp;H8000.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As UInt16) As UInt16
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToUInt16(aWord, 0), UInt16)
    End Function

    ''' <summary>
    ''' Same scheme as the UInt16 overload, with the sign bit taking part, so 1 becomes &amp;H8000,
    ''' which reads as -32768.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As Int16) As Int16
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToInt16(aWord, 0), Int16)
    End Function

    ''' <summary>
    ''' Same scheme over four bytes; 1 becomes &amp;H80000000 (Integer.MinValue), and -1 stays -1
    ''' because all bits are set.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As Integer) As Integer
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToInt32(aWord, 0), Integer)
    End Function

    ''' <summary>
    ''' Same per-byte mirror and byte-order reversal over four unsigned bytes.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As UInt32) As UInt32
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToUInt32(aWord, 0), UInt32)
    End Function

    ''' <summary>
    ''' Same scheme over eight bytes, with the sign bit included.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As Int64) As Int64
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToInt64(aWord, 0), Int64)
    End Function

    ''' <summary>
    ''' Same scheme over eight bytes; &amp;HFF becomes &amp;HFF00000000000000.
    ''' </summary>
    Protected Shared Function ReverseBits(ByVal value As UInt64) As UInt64
        Dim aWord() As Byte = BitConverter.GetBytes(value)
        Dim bWord As Byte
        For iWord As Integer = 0 To aWord.Length - 1
            bWord = aWord(iWord)
            bWord = ((bWord And &H1) << 7) Or ((bWord And &H2) << 5) _
            Or ((bWord And &H4) << 3) Or ((bWord And &H8) << 1) _
            Or ((bWord And &H10) >> 1) Or ((bWord And &H20) >> 3) _
            Or ((bWord And &H40) >> 5) Or ((bWord And &H80) >> 7)
            aWord(iWord) = bWord
        Next iWord

        Array.Reverse(aWord)
        Return CType(BitConverter.ToUInt64(aWord, 0), UInt64)
    End Function

    ''' <summary>
    ''' Renders the value as binary digits, highest-order byte first on a little-endian host. Each
    ''' byte becomes its high and low nibble joined by "!", and bytes are separated by ",". Example:
    ''' Short 258 (&amp;H0102) gives "0000!0001,0000!0010". Nothing returns an empty string.
    ''' </summary>
    Public Shared Function PresentBits(ByVal value As Object) As String

        If value IsNot Nothing Then
            Dim aWord() As Byte
            Dim vType As Type = value.GetType

            ' Types are matched exactly, so Decimal, SByte, Boolean, Char or a boxed enum fall to
            ' Case Else and throw NotSupportedException.
            Select Case vType
                Case GetType(Byte)
                    ReDim aWord(0)
                    ' A single byte needs no reordering; the Object is converted to Byte on
                    ' assignment.
                    aWord(0) = value
                Case GetType(Byte())
                    ' aWord is the caller's array itself, so the reversal below also reverses the
                    ' array that was passed in; its last element is printed first.
                    aWord = CType(value, Byte())
                    Array.Reverse(aWord)
                Case GetType(Short)
                    aWord = BitConverter.GetBytes(CType(value, Short))
                    Array.Reverse(aWord)
                Case GetType(UShort)
                    aWord = BitConverter.GetBytes(CType(value, UShort))
                    Array.Reverse(aWord)
                Case GetType(Integer)
                    aWord = BitConverter.GetBytes(CType(value, Integer))
                    Array.Reverse(aWord)
                Case GetType(UInteger)
                    aWord = BitConverter.GetBytes(CType(value, UInteger))
                    Array.Reverse(aWord)
                Case GetType(Long)
                    aWord = BitConverter.GetBytes(CType(value, Long))
                    Array.Reverse(aWord)
                Case GetType(ULong)
                    aWord = BitConverter.GetBytes(CType(value, ULong))
                    Array.Reverse(aWord)
                ' Floating-point values print their IEEE 754 bit pattern, sign bit first on a
                ' little-endian host.
                Case GetType(Double)
                    aWord = BitConverter.GetBytes(CType(value, Double))
                    Array.Reverse(aWord)
                Case GetType(Single)
                    aWord = BitConverter.GetBytes(CType(value, Single))
                    Array.Reverse(aWord)
                Case Else
                    Throw New NotSupportedException("{UUID.PresentBits} Unsupportet Type: " & value.GetType.ToString)
            End Select

            Dim sW As New StringBuilder
            Dim bW As Byte

            ' Each bit is masked and shifted down to 0 or 1 before it is appended, so the builder
            ' receives digit characters.
            For Each bW In aWord
                sW.Append(CType((bW And &H80) >> 7, Integer))
                sW.Append(CType((bW And &H40) >> 6, Integer))
                sW.Append(CType((bW And &H20) >> 5, Integer))
                sW.Append(CType((bW And &H10) >> 4, Integer))
                sW.Append("!")
                sW.Append(CType((bW And &H8) >> 3, Integer))
                sW.Append(CType((bW And &H4) >> 2, Integer))
                sW.Append(CType((bW And &H2) >> 1, Integer))
                sW.Append(CType(bW And &H1, Integer))
                sW.Append(",")
            Next

            ' Dropping the last character removes the trailing comma; an empty byte array leaves
            ' the builder empty, and ToString(0, -1) then throws ArgumentOutOfRangeException.
            Return sW.ToString(0, sW.Length - 1)
        End If

        Return ""

    End Function

End Class
