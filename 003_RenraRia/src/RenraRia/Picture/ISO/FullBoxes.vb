' Parses fixed-layout boxes of an ISO base media (BMFF) file whose payload begins with a one-byte
' version and a three-byte flags field, with one class per box kind. Each constructor passes the
' owning BMFF, its container, a stream or buffer, a type code and the size to FullBox, then reads
' version and flags from the first four bytes of Me.Data. Most getters decode their field from
' Me.Data on every call, at an offset chosen by the version, and fall back to a default for any
' other version. BoxHandler and BoxSampleSize instead decode their fields once, in the
' constructor. Each Debug override appends one indented line per field to the base text and trims
' the final line break.
Imports System.Text

Namespace RenraRia.Picture.ISO

    ''' <summary>
    ''' Track header box. Version 0 stores the two times and the duration as 32-bit values and
    ''' version 1 as 64-bit values, so later fields move: TrackID goes from offset 12 to 20, and
    ''' every field after Duration moves by 12 bytes.
    ''' </summary>
    Public Class BoxTrakHeader
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "pŨɪͥ", size)
            Dim data As Byte() = Me.Data
            ' Me.Data starts with the version byte, and bytes 1 to 3 form the big-endian 24-bit
            ' flags, so bytes 00 00 03 give 3. Every class below decodes these two fields the same
            ' way.
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property CreationTime As DateTime
            Get
                ' Times count seconds from midnight on 1 January 1904. Version 0 reads a 32-bit
                ' count at offset 4 and version 1 reads a 64-bit count. Any other version yields
                ' DateTime.MinValue, and AddSeconds throws if the result falls outside DateTime's
                ' range.
                Select Case _Version
                    Case 0
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 4))
                    Case 1
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 4))
                End Select
                Return DateTime.MinValue
            End Get
        End Property

        Public ReadOnly Property ModificationTime As DateTime
            Get
                Select Case _Version
                    Case 0
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 8))
                    Case 1
                        ' In version 1 the creation time fills bytes 4 to 11, so the modification
                        ' time starts at 12 rather than 8.
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 12))
                End Select
                Return DateTime.MinValue
            End Get
        End Property

        Public ReadOnly Property TrackID As UInteger
            Get
                Select Case _Version
                    Case 0
                        Return _Convert.getUInteger(Me.Data, 12)
                    Case 1
                        Return _Convert.getUInteger(Me.Data, 20)
                End Select
                Return 0UI
            End Get
        End Property

        Public ReadOnly Property Duration As ULong
            Get
                Select Case _Version
                    Case 0
                        ' In version 0 four bytes (16 to 19) follow the track ID, so the duration
                        ' is read at 20. Version 1 reads a 64-bit duration at 28.
                        Return _Convert.getUInteger(Me.Data, 20)
                    Case 1
                        Return _Convert.getULong(Me.Data, 28)
                End Select
                Return 0UL
            End Get
        End Property

        Public ReadOnly Property Layer As Short
            Get
                Select Case _Version
                    Case 0
                        ' Offsets 32 and 44 each skip the eight bytes that follow the duration in
                        ' their version.
                        Return _Convert.getShort(Me.Data, 32)
                    Case 1
                        Return _Convert.getShort(Me.Data, 44)
                End Select
                Return 0
            End Get
        End Property

        Public ReadOnly Property AlternateGroup As Short
            Get
                Select Case _Version
                    Case 0
                        Return _Convert.getShort(Me.Data, 34)
                    Case 1
                        Return _Convert.getShort(Me.Data, 46)
                End Select
                Return 0
            End Get
        End Property

        Public ReadOnly Property Volume As Single
            Get
                Dim data As Byte() = Me.Data
                Dim whole As Single
                Dim fraction As Single
                ' Volume is made of two bytes: a whole byte followed by a fraction byte, read at
                ' 36 and 37 in version 0 or at 48 and 49 in version 1.
                Select Case _Version
                    Case 0
                        whole = data(36)
                        fraction = data(37)
                    Case 1
                        whole = data(48)
                        fraction = data(49)
                    Case Else
                        Return 0.0F
                End Select
                ' The fraction byte is divided by ten raised to the count returned by
                ' BMFF.GetDigitCount, so its decimal digits land after the point. For example, if
                ' GetDigitCount(25) is 2, the bytes 1 and 25 give 1.25.
                Return whole + fraction / CInt(Math.Pow(10.0, BMFF.GetDigitCount(fraction)))
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Dim data As Byte() = Me.Data
                Dim whole As Double
                Dim fraction As Double
                ' Width and height are each read as two 16-bit halves, whole part first, and
                ' combined the same way as Volume. Version 1 offsets are 12 bytes past version 0.
                Select Case _Version
                    Case 0
                        whole = _Convert.getUShort(data, 76)
                        fraction = _Convert.getUShort(data, 78)
                    Case 1
                        whole = _Convert.getUShort(data, 88)
                        fraction = _Convert.getUShort(data, 90)
                    Case Else
                        Return 0.0
                End Select
                Return whole + fraction / CInt(Math.Pow(10.0, BMFF.GetDigitCount(fraction)))
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Dim data As Byte() = Me.Data
                Dim whole As Double
                Dim fraction As Double
                Select Case _Version
                    Case 0
                        whole = _Convert.getUShort(data, 80)
                        fraction = _Convert.getUShort(data, 82)
                    Case 1
                        whole = _Convert.getUShort(data, 92)
                        fraction = _Convert.getUShort(data, 94)
                    Case Else
                        Return 0.0
                End Select
                Return whole + fraction / CInt(Math.Pow(10.0, BMFF.GetDigitCount(fraction)))
            End Get
        End Property

        ''' <summary>
        ''' indentLevel is passed by value, so raising and lowering it here only sets the depth of
        ''' these lines and does not affect the caller.
        ''' </summary>
        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & CreationTime.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & ModificationTime.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & TrackID.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Duration.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Me.Layer.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & AlternateGroup.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Volume.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Width.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Height.ToString())
            indentLevel -= 1
            ' Dropping the last two characters removes the line ending left by the final
            ' AppendLine. AppendLine writes Environment.NewLine, which is two characters on
            ' Windows.
            Return sb.ToString(0, sb.Length - 2)
        End Function
    End Class

    ''' <summary>
    ''' URI box that can be built from a stream or from a byte buffer at an offset. Both
    ''' constructors decode version and flags the same way.
    ''' </summary>
    Public Class BoxURI
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, buffer As Byte(), Offset As Integer, size As UInteger)
            MyBase.New(owner, container, buffer, Offset, "qűɫ̡", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "qűɫ̡", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property theURI As String
            Get
                ' The URI text starts at offset 4, just past version and flags, and is read by
                ' Convert.getASCIIZ.
                Return Convert.getASCIIZ(Me.Data, 4)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & theURI.ToString())
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function
    End Class

    ''' <summary>
    ''' Has the same layout and theURI getter as BoxURI but a different type code. Its Debug prints
    ''' only the base text and leaves out theURI.
    ''' </summary>
    Public Class BoxURIInit
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "qűɫ͈", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public Sub New(owner As BMFF, container As BoxContainer, buffer As Byte(), offset As Integer, size As UInteger)
            MyBase.New(owner, container, buffer, offset, "qűɫ͈", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property theURI As String
            Get
                Return Convert.getASCIIZ(Me.Data, 4)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            ' Nothing is appended after the base text, so the trim only removes the line break of
            ' that single AppendLine.
            Return sb.ToString(0, sb.Length - 2)
        End Function
    End Class

    ''' <summary>
    ''' Media header box. Its two times use the same version 0/1 layout as the track header,
    ''' followed by a time scale and a duration counted in units of that scale.
    ''' </summary>
    Public Class BoxMediaHeader
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "iŧɪͥ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property CreationTime As DateTime
            Get
                Select Case _Version
                    Case 0
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 4))
                    Case 1
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 4))
                End Select
                Return DateTime.MinValue
            End Get
        End Property

        Public ReadOnly Property ModificationTime As DateTime
            Get
                Select Case _Version
                    Case 0
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getUInteger(Me.Data, 8))
                    Case 1
                        Return New DateTime(1904, 1, 1).AddSeconds(_Convert.getULong(Me.Data, 12))
                End Select
                Return DateTime.MinValue
            End Get
        End Property

        Public ReadOnly Property TimeScale As UInteger
            Get
                Select Case _Version
                    Case 0
                        Return _Convert.getUInteger(Me.Data, 12)
                    Case 1
                        Return _Convert.getUInteger(Me.Data, 20)
                End Select
                Return 0UI
            End Get
        End Property

        Public ReadOnly Property Duration As ULong
            Get
                Select Case _Version
                    Case 0
                        ' The duration sits right after the time scale: a 32-bit value at 16 in
                        ' version 0, or a 64-bit value at 24 in version 1.
                        Return _Convert.getUInteger(Me.Data, 16)
                    Case 1
                        Return _Convert.getULong(Me.Data, 24)
                End Select
                Return 0UL
            End Get
        End Property

        Public ReadOnly Property DurationInTS As TimeSpan
            Get
                ' Integer division drops any fraction of a second: a Duration of 90000 with a
                ' TimeScale of 30000 gives 3 seconds, and so does 95000. A TimeScale of 0 throws
                ' DivideByZeroException, which also happens for unknown versions because TimeScale
                ' then returns 0. A quotient above Integer.MaxValue makes CInt throw
                ' OverflowException.
                Dim span As New TimeSpan(0, 0, CInt(Duration \ TimeScale))
                Return span
            End Get
        End Property

        Public ReadOnly Property Language As String
            Get
                Dim packed As UShort
                ' Any version other than 0 or 1 returns Nothing, which Debug then appends as an
                ' empty string.
                Select Case _Version
                    Case 0
                        packed = _Convert.getUShort(Me.Data, 20)
                    Case 1
                        packed = _Convert.getUShort(Me.Data, 32)
                    Case Else
                        Return Nothing
                End Select
                ' The language is three 5-bit fields, each offset by 96 to give a lowercase
                ' letter, and the masks ignore the top bit. For example, packed 5575 splits into
                ' 5, 14 and 7, which gives "eng".
                Return Chr(((packed >> 10) And 31) + 96) & Chr(((packed >> 5) And 31) + 96) & Chr((packed And 31) + 96)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & CreationTime.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & ModificationTime.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & TimeScale.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Duration.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & DurationInTS.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Language)
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function

        ''' <summary>
        ''' Overrides the base answer so this box type always reports itself as not a container.
        ''' </summary>
        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Video media header. It holds a 16-bit graphics mode at offset 4 followed by three 16-bit
    ''' colour values, and its layout does not depend on the version.
    ''' </summary>
    Public Class BoxVideoMediaHeader
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "rŮɪͥ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property GraphicsMode As Short
            Get
                Return _Convert.getShort(Me.Data, 4)
            End Get
        End Property

        Public ReadOnly Property OPColor As Short()
            Get
                ' A count of 3 starting at offset 6 covers bytes 6 to 11.
                Return _Convert.getShortArray(Me.Data, 6, 3)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & GraphicsMode.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & FormatValues(OPColor))
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function

        ''' <summary>
        ''' Joins the values with "!" and then drops the trailing separator, so {1, 2, 3} gives
        ''' "1!2!3". An empty array makes the length argument -1, and ToString then throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Protected Function FormatValues(values As Short()) As String
            Dim sb As New StringBuilder()
            For i As Integer = 0 To values.GetUpperBound(0)
                sb.Append(values(i).ToString() & "!")
            Next
            Return sb.ToString(0, sb.Length - 1)
        End Function

        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sound media header, which holds only a signed 16-bit balance at offset 4.
    ''' </summary>
    Public Class BoxSoundMediaHeader
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "wŮɪͥ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property Balance As Short
            Get
                Return _Convert.getShort(Me.Data, 4)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & Balance.ToString())
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function

        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Hint media header, with two 16-bit PDU sizes at offsets 4 and 6 followed by two 32-bit bit
    ''' rates at 8 and 12.
    ''' </summary>
    Public Class BoxHintMediaHeader
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "wŮɪͥ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
        End Sub

        Public ReadOnly Property maxPDUsize As UShort
            Get
                Return _Convert.getUShort(Me.Data, 4)
            End Get
        End Property

        Public ReadOnly Property avgPDUsize As UShort
            Get
                Return _Convert.getUShort(Me.Data, 6)
            End Get
        End Property

        Public ReadOnly Property maxBitRate As UInteger
            Get
                Return _Convert.getUInteger(Me.Data, 8)
            End Get
        End Property

        Public ReadOnly Property avgBitRate As UInteger
            Get
                Return _Convert.getUInteger(Me.Data, 12)
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            ' Writes a line that holds only the indentation, before the field lines.
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "")
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & maxPDUsize.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & avgPDUsize.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & maxBitRate.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & avgBitRate.ToString())
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function

        Public Overrides ReadOnly Property IsContainer As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler box. Unlike the getter-based classes above, it decodes every field once in the
    ''' constructor, and the properties just return those stored values.
    ''' </summary>
    Public Class BoxHandler
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer
        Protected _HandlerType As String
        Protected _PreDefined As UInteger
        Protected _Name As String
        Protected _HType As HandlerType

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "lŧɮͳ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
            ' The layout is a 32-bit pre-defined value at 4, then four ASCII characters of handler
            ' type at 8. Bytes 12 to 23 are not read, and the name starts at 24.
            _PreDefined = _Convert.getUInteger(data, 4)
            _HandlerType = System.Text.Encoding.ASCII.GetString(data, 8, 4)
            ' TryParse matches the four characters against the member names of HandlerType. If
            ' nothing matches it returns False, which is ignored here, and leaves _HType at the
            ' enum's default value, which callers then see through HType.
            [Enum].TryParse(Of HandlerType)(_HandlerType, _HType)
            _Name = Convert.getUTF8Z(data, 24)
        End Sub

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & _HandlerType)
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "Kťɮͧл" & separator & _Name)
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function

        Public ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property HandlerType As String
            Get
                Return _HandlerType
            End Get
        End Property

        Public ReadOnly Property HType As HandlerType
            Get
                Return _HType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sample size box. A nonzero Size is one size shared by all Count samples. A Size of zero
    ''' means a table of 32-bit per-sample sizes follows, starting at offset 12.
    ''' </summary>
    Public Class BoxSampleSize
        Inherits FullBox

        Protected _Version As Integer
        Protected _Flags As Integer
        Protected _Size As UInteger
        Protected _Count As UInteger
        Protected _EntrySize As UInteger()

        Public Sub New(owner As BMFF, container As BoxContainer, Stream As System.IO.Stream, size As UInteger)
            MyBase.New(owner, container, Stream, "wŷɱͻ", size)
            Dim data As Byte() = Me.Data
            _Version = data(0)
            _Flags = CInt(data(1)) << 16 Or CInt(data(2)) << 8 Or data(3)
            _Size = _Convert.getUInteger(data, 4)
            _Count = _Convert.getUInteger(data, 8)
            If _Size = 0 Then
                ' The table length is clamped to what the payload can hold, so a Count larger than
                ' the data cannot overrun it. With 24 bytes of data and a Count of 5, available is
                ' 3 and three entries are read. With no room or a Count of 0, ReDim to -1 gives an
                ' empty array and the loop is skipped. When Size is nonzero, _EntrySize stays
                ' Nothing.
                Dim available As Long = Math.Max(0L, CLng(data.Length - 12) \ 4L)
                Dim entries As Integer = CInt(Math.Min(CLng(_Count), available))
                ReDim _EntrySize(entries - 1)
                Dim offset As Integer = 12
                For i As Integer = 0 To _EntrySize.GetUpperBound(0)
                    _EntrySize(i) = _Convert.getUInteger(data, offset)
                    offset += 4
                Next
            End If
        End Sub

        Public ReadOnly Property Size As UInteger
            Get
                Return _Size
            End Get
        End Property

        Public ReadOnly Property Count As UInteger
            Get
                Return _Count
            End Get
        End Property

        ''' <summary>
        ''' Returns the table entry when one exists for the index and Size otherwise. So with a
        ''' shared size every index gives that size, while in table mode an out-of-range index gives
        ''' 0.
        ''' </summary>
        Default Public ReadOnly Property EntrySize(index As Integer) As UInteger
            Get
                If _EntrySize IsNot Nothing AndAlso index >= 0 AndAlso index < _EntrySize.Length Then
                    Return _EntrySize(index)
                End If
                Return _Size
            End Get
        End Property

        Public Overrides Function Debug(Optional indentLevel As Integer = 0, Optional indentText As String = vbTab, Optional separator As Char = " "c) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(MyBase.Debug(indentLevel, indentText, separator))
            indentLevel += 1
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "Vŭɹͧл" & separator & _Size.ToString())
            sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "" & separator & _Count.ToString())
            ' Entries are listed only in table mode, one line each, labelled with the entry's
            ' index.
            If _EntrySize IsNot Nothing Then
                For i As Integer = 0 To _EntrySize.GetUpperBound(0)
                    sb.AppendLine(JPEG.Indent(indentLevel, indentText) & "VŭɹͧЩ" & i.ToString() & "+Ļ" & separator & _EntrySize(i).ToString())
                Next
            End If
            indentLevel -= 1
            Return sb.ToString(0, sb.Length - 2)
        End Function
    End Class

End Namespace
