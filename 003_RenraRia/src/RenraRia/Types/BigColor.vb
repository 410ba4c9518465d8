' Holds one colour as four 16-bit channels plus a layout tag, and moves it between byte buffers
' and System.Drawing.Color. The array constructors read one pixel at a caller-held offset in the
' layout named by eOrder and advance that ByRef offset past the bytes consumed. They widen 8-bit
' channels into the high byte and fill a missing alpha with 65535. WriteBinaryData does the
' reverse: it writes the high byte for 8-bit layouts, advances the same offset and returns the
' byte count. Two-byte channels go through the shared II/MM helpers, or through a supplied
' converter in the overloads that take one. Comparisons with Color look at high bytes only, and
' for 16-bit layouts also demand zero low bytes.
Imports System.Runtime.InteropServices

Namespace RenraRia.Types
<StructLayout(LayoutKind.Explicit, Pack:=2, Size:=12), DebuggerDisplay("BigColor: R={Red}, G={Green}, B={Blue}, A={Alpha}")> Partial Public Class BigColor : Implements IEquatable(Of BigColor), IEquatable(Of Color), IEqualityComparer(Of BigColor)
    ''' <summary>Specifies the existing formats.</summary>
    Public Enum eOrder
        ''' <summary>No format selected.</summary>
        Unknown

        ''' <summary>3 bytes: RGB 8-bit without alpha.</summary>
        RGB8

        ''' <summary>3 bytes: BGR 8-bit without alpha.</summary>
        BGR8

        ''' <summary>4 bytes: RGBA 8-bit.</summary>
        RGBA8

        ''' <summary>4 bytes: BGRA 8-bit.</summary>
        BGRA8

        ''' <summary>6 bytes: RGB 16-bit without alpha.</summary>
        RGB16

        ''' <summary>6 bytes: BGR 16-bit without alpha.</summary>
        BGR16

        ''' <summary>8 bytes: RGBA 16-bit.</summary>
        RGBA16

        ''' <summary>8 bytes: BGRA 16-bit.</summary>
        BGRA16
    End Enum

    ''' <summary>
    ''' The four channels are two bytes each, at offsets 0, 2, 4 and 6. Data read from 8-bit layouts
    ''' in a byte array lands in the high byte, so &amp;HAB is held as &amp;HAB00.
    ''' </summary>
    <FieldOffset(0)> Public Red As UShort
    <FieldOffset(2)> Public Green As UShort
    <FieldOffset(4)> Public Blue As UShort
    ''' <summary>
    ''' Alpha is only assigned by the constructors that take an alpha value and by the byte-array
    ''' constructors. Elsewhere it keeps the field default of 0.
    ''' </summary>
    <FieldOffset(6)> Public Alpha As UShort
    ''' <summary>
    ''' The layout tag sits at offset 8 as a four-byte enum, which fills the declared Size of 12.
    ''' Its value picks the default layout in WriteBinaryData and turns on the low-byte check in the
    ''' Color operators. Unknown marks an empty colour.
    ''' </summary>
    <FieldOffset(8)> Public Order As eOrder

    ''' <summary>
    ''' Backs Empty(): all channels stay 0 and the last assignment leaves Order at Unknown, so
    ''' IsEmpty returns True for the result.
    ''' </summary>
    Friend Sub New()
        Me.Order = BigColor.eOrder.RGB8
        Me.Order = BigColor.eOrder.Unknown
    End Sub

    ''' <summary>
    ''' Takes full 16-bit channel values. When no layout is given, Unknown is replaced by RGB16, so
    ''' a later WriteBinaryData without an explicit layout writes six bytes.
    ''' </summary>
    Public Sub New(ByVal redValue As UShort, ByVal greenValue As UShort, ByVal blueValue As UShort, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown)
        Me.Order = BigColor.eOrder.RGB8
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                Me.Order = BigColor.eOrder.RGB16
            Case Else
                Me.Order = colorOrder
        End Select
        ' This overload does not assign Alpha, so Alpha keeps the field default of 0.
        Me.Red = redValue
        Me.Green = greenValue
        Me.Blue = blueValue
    End Sub
    ''' <summary>
    ''' This is the four-channel 16-bit form. Unknown becomes RGBA16, so the default write emits
    ''' eight bytes including alpha.
    ''' </summary>
    Public Sub New(ByVal redValue As UShort, ByVal greenValue As UShort, ByVal blueValue As UShort, ByVal alphaValue As UShort, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown)
        Me.Order = BigColor.eOrder.RGB8
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                Me.Order = BigColor.eOrder.RGBA16
            Case Else
                Me.Order = colorOrder
        End Select
        Me.Red = redValue
        Me.Green = greenValue
        Me.Blue = blueValue
        Me.Alpha = alphaValue
    End Sub
    ''' <summary>Initializes a new instance of the Color class that is based on a 8-bit color value.</summary>
    Public Sub New(ByVal redValue As Byte, ByVal greenValue As Byte, ByVal blueValue As Byte, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown)
        Me.Order = BigColor.eOrder.RGB8
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                Me.Order = BigColor.eOrder.RGB8
            Case Else
                Me.Order = colorOrder
        End Select
        Me.Red = CByte(redValue << 0)
        Me.Green = CByte(greenValue << 0)
        Me.Blue = CByte(blueValue << 0)
    End Sub
    ''' <summary>Initializes a new instance of the Color class that is based on a 8-bit color value.</summary>
    Public Sub New(ByVal redValue As Byte, ByVal greenValue As Byte, ByVal blueValue As Byte, ByVal alphaValue As Byte, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown)
        Me.Order = BigColor.eOrder.RGB8
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                Me.Order = BigColor.eOrder.RGBA8
            Case Else
                Me.Order = colorOrder
        End Select
        Me.Red = CByte(redValue << 0)
        Me.Green = CByte(greenValue << 0)
        Me.Blue = CByte(blueValue << 0)
        Me.Alpha = CByte(alphaValue << 0)
    End Sub

    ''' <summary>
    ''' Decodes one pixel starting at data(offset) and leaves offset just past it, so the caller can
    ''' call again to read the next pixel. ByteOrder only matters for the 16-bit layouts: II reads
    ''' the low byte first and any other value reads the high byte first. The array must hold all
    ''' the bytes the layout needs, or the indexing throws.
    ''' </summary>
    Public Sub New(ByVal data As Byte(), ByRef offset As Integer, ByVal colorOrder As BigColor.eOrder, Optional ByVal ByteOrder As eByteOrder = eByteOrder.II)
        Me.Order = BigColor.eOrder.RGB8
        ' Order records the layout that was read, so WriteBinaryData with no explicit layout
        ' writes the pixel back in the same shape.
        Me.Order = colorOrder
        Select Case colorOrder
            Case BigColor.eOrder.RGB8
                ' Shifting by 8 moves the byte into the high half: the bytes &H12, &H34, &H56 give
                ' Red=&H1200, Green=&H3400 and Blue=&H5600.
                Me.Red = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Blue = CUShort(data(offset + 2)) << 8
                ' Layouts without an alpha byte get full opacity, 65535. Its high byte, 255, is
                ' what the Color conversion and the Color operators see.
                Me.Alpha = UShort.MaxValue
                ' Advances the offset by the pixel size: 3 for RGB8/BGR8, 4 for RGBA8/BGRA8, 6 for
                ' RGB16/BGR16 and 8 for RGBA16/BGRA16.
                offset = (offset + 3)
            Case BigColor.eOrder.RGBA8
                Me.Red = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Blue = CUShort(data(offset + 2)) << 8
                Me.Alpha = CUShort(data(offset + 3)) << 8
                offset = (offset + 4)
            ' The BGR layouts read the same byte positions as the RGB layouts with blue and red
            ' swapped. The bytes &H10, &H20, &H30 give Blue=&H1000 and Red=&H3000.
            Case BigColor.eOrder.BGR8
                Me.Blue = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Red = CUShort(data(offset + 2)) << 8
                Me.Alpha = UShort.MaxValue
                offset = (offset + 3)
            Case BigColor.eOrder.BGRA8
                Me.Blue = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Red = CUShort(data(offset + 2)) << 8
                Me.Alpha = CUShort(data(offset + 3)) << 8
                offset = (offset + 4)
            Case BigColor.eOrder.RGB16
                Select Case ByteOrder
                    ' For little-endian, the bytes &H34, &H12 at the channel start give &H1234.
                    Case eByteOrder.II
                        Me.Red = BigColor.getUShortII(data, offset)
                        Me.Green = BigColor.getUShortII(data, offset + 2)
                        Me.Blue = BigColor.getUShortII(data, offset + 4)
                    ' Every byte order other than II falls back to big-endian, so the bytes &H12,
                    ' &H34 give &H1234.
                    Case Else
                        Me.Red = BigColor.getUShortMM(data, offset)
                        Me.Green = BigColor.getUShortMM(data, offset + 2)
                        Me.Blue = BigColor.getUShortMM(data, offset + 4)
                End Select
                Me.Alpha = UShort.MaxValue
                offset = CInt(offset + 6)
            Case BigColor.eOrder.RGBA16
                Select Case ByteOrder
                    Case eByteOrder.II
                        Me.Red = BigColor.getUShortII(data, offset)
                        Me.Green = BigColor.getUShortII(data, offset + 2)
                        Me.Blue = BigColor.getUShortII(data, offset + 4)
                        Me.Alpha = BigColor.getUShortII(data, offset + 6)
                    Case Else
                        Me.Red = BigColor.getUShortMM(data, offset)
                        Me.Green = BigColor.getUShortMM(data, offset + 2)
                        Me.Blue = BigColor.getUShortMM(data, offset + 4)
                        Me.Alpha = BigColor.getUShortMM(data, offset + 6)
                End Select
                offset = CInt(offset + 8)
            Case BigColor.eOrder.BGR16
                Select Case ByteOrder
                    Case eByteOrder.II
                        Me.Blue = BigColor.getUShortII(data, offset)
                        Me.Green = BigColor.getUShortII(data, offset + 2)
                        Me.Red = BigColor.getUShortII(data, offset + 4)
                    Case Else
                        Me.Blue = BigColor.getUShortMM(data, offset)
                        Me.Green = BigColor.getUShortMM(data, offset + 2)
                        Me.Red = BigColor.getUShortMM(data, offset + 4)
                End Select
                Me.Alpha = UShort.MaxValue
                offset = CInt(offset + 6)
            Case BigColor.eOrder.BGRA16
                Select Case ByteOrder
                    Case eByteOrder.II
                        Me.Blue = BigColor.getUShortII(data, offset)
                        Me.Green = BigColor.getUShortII(data, offset + 2)
                        Me.Red = BigColor.getUShortII(data, offset + 4)
                        Me.Alpha = BigColor.getUShortII(data, offset + 6)
                    Case Else
                        Me.Blue = BigColor.getUShortMM(data, offset)
                        Me.Green = BigColor.getUShortMM(data, offset + 2)
                        Me.Red = BigColor.getUShortMM(data, offset + 4)
                        Me.Alpha = BigColor.getUShortMM(data, offset + 6)
                End Select
                offset = CInt(offset + 8)
            ' A pixel cannot be decoded without a layout, so Unknown is rejected before any
            ' channel or the offset changes.
            Case BigColor.eOrder.Unknown
                Throw New NotSupportedException
        End Select
    End Sub
    ''' <summary>
    ''' Works like the ByteOrder overload, but delegates the byte order of every two-byte channel to
    ''' the converter's getUShort and setUShort. The 8-bit layouts never touch the converter.
    ''' </summary>
    Public Sub New(ByVal data As Byte(), ByRef offset As Integer, ByVal colorOrder As BigColor.eOrder, ByVal converter As Convert)
        Me.Order = BigColor.eOrder.RGB8
        Me.Order = colorOrder
        Select Case colorOrder
            Case BigColor.eOrder.RGB8
                Me.Red = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Blue = CUShort(data(offset + 2)) << 8
                Me.Alpha = UShort.MaxValue
                offset = (offset + 3)
            Case BigColor.eOrder.RGBA8
                Me.Red = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Blue = CUShort(data(offset + 2)) << 8
                Me.Alpha = CUShort(data(offset + 3)) << 8
                offset = (offset + 4)
            Case BigColor.eOrder.BGR8
                Me.Blue = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Red = CUShort(data(offset + 2)) << 8
                Me.Alpha = UShort.MaxValue
                offset = (offset + 3)
            Case BigColor.eOrder.BGRA8
                Me.Blue = CUShort(data(offset)) << 8
                Me.Green = CUShort(data(offset + 1)) << 8
                Me.Red = CUShort(data(offset + 2)) << 8
                Me.Alpha = CUShort(data(offset + 3)) << 8
                offset = (offset + 4)
            ' Channel positions are the same as in the other overload: offset, +2 and +4, with
            ' alpha at +6 for the layouts that have it.
            Case BigColor.eOrder.RGB16
                Me.Red = converter.getUShort(data, offset)
                Me.Green = converter.getUShort(data, offset + 2)
                Me.Blue = converter.getUShort(data, offset + 4)
                Me.Alpha = UShort.MaxValue
                offset = CInt(offset + 6)
            Case BigColor.eOrder.RGBA16
                Me.Red = converter.getUShort(data, offset)
                Me.Green = converter.getUShort(data, offset + 2)
                Me.Blue = converter.getUShort(data, offset + 4)
                Me.Alpha = converter.getUShort(data, offset + 6)
                offset = CInt(offset + 8)
            Case BigColor.eOrder.BGR16
                Me.Blue = converter.getUShort(data, offset)
                Me.Green = converter.getUShort(data, offset + 2)
                Me.Red = converter.getUShort(data, offset + 4)
                Me.Alpha = UShort.MaxValue
                offset = CInt(offset + 6)
            Case BigColor.eOrder.BGRA16
                Me.Blue = converter.getUShort(data, offset)
                Me.Green = converter.getUShort(data, offset + 2)
                Me.Red = converter.getUShort(data, offset + 4)
                Me.Alpha = converter.getUShort(data, offset + 6)
                offset = CInt(offset + 8)
            Case BigColor.eOrder.Unknown
                Throw New NotSupportedException
        End Select
    End Sub

    ''' <summary>
    ''' Reads a little-endian UShort from data(offset) and data(offset + 1): the bytes {&amp;H34,
    ''' &amp;H12} give &amp;H1234.
    ''' </summary>
    Public Shared Function getUShortII(ByVal data As Byte(), ByVal offset As Integer) As UShort
        Return CUShort(data(offset)) Or (CUShort(data(offset + 1)) << 8)
    End Function
    ''' <summary>
    ''' This is the inverse of getUShortII: the value &amp;H1234 is written as &amp;H34 then
    ''' &amp;H12.
    ''' </summary>
    Public Shared Sub setUShortII(ByVal data As Byte(), ByVal offset As Integer, ByVal Value As UShort)
        data(offset) = CByte(Value And &HFF)
        data(offset + 1) = CByte((Value >> 8) And &HFF)
    End Sub

    ''' <summary>
    ''' Reads a big-endian UShort: the bytes {&amp;H12, &amp;H34} give &amp;H1234.
    ''' </summary>
    Public Shared Function getUShortMM(ByVal data As Byte(), ByVal offset As Integer) As UShort
        Return (CUShort(data(offset)) << 8) Or CUShort(data(offset + 1))
    End Function
    ''' <summary>
    ''' This is the inverse of getUShortMM: the value &amp;H1234 is written as &amp;H12 then
    ''' &amp;H34.
    ''' </summary>
    Public Shared Sub setUShortMM(ByVal data As Byte(), ByVal offset As Integer, ByVal Value As UShort)
        data(offset) = CByte((Value >> 8) And &HFF)
        data(offset + 1) = CByte(Value And &HFF)
    End Sub

    ''' <summary>
    ''' Encodes this colour at data(offset), advances offset by the bytes written and returns that
    ''' count. When the layout is Unknown and Order is also Unknown, nothing is written and 0 is
    ''' returned.
    ''' </summary>
    Public Function WriteBinaryData(ByVal data As Byte(), ByRef offset As Integer, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown, Optional ByVal ByteOrder As eByteOrder = eByteOrder.II) As Integer
        Dim startOffset As Integer = offset
        ' A negative start offset is reset to 0 before writing, so the pixel goes to the start of
        ' the buffer and offset ends at the pixel size.
        Select Case startOffset
            Case Is < 0
                offset = 0
        End Select
        ' An explicit layout wins. Otherwise the layout recorded in Order, from construction or
        ' reading, is used.
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                colorOrder = Me.Order
        End Select
        Select Case colorOrder
            Case BigColor.eOrder.RGB8
                ' The 8-bit layouts keep only the high byte of each channel: Red=&H12FF is written
                ' as &H12. The low byte is dropped.
                data(offset) = CByte(Me.Red >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Blue >> 8)
                offset = (offset + 3)
                Return 3
            Case BigColor.eOrder.RGBA8
                data(offset) = CByte(Me.Red >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Blue >> 8)
                data(offset + 3) = CByte(Me.Alpha >> 8)
                offset = (offset + 4)
                Return 4
            Case BigColor.eOrder.BGR8
                data(offset + 0) = CByte(Me.Blue >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Red >> 8)
                offset = (offset + 3)
                Return 3
            Case BigColor.eOrder.BGRA8
                data(offset + 0) = CByte(Me.Blue >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Red >> 8)
                data(offset + 3) = CByte(Me.Alpha >> 8)
                offset = (offset + 4)
                Return 4
            ' The 16-bit layouts write every channel in full. With II, Red=&H1234 becomes &H34,
            ' &H12, and with any other ByteOrder it becomes &H12, &H34.
            Case BigColor.eOrder.RGB16
                Select Case ByteOrder
                    Case eByteOrder.II
                        BigColor.setUShortII(data, offset, Me.Red)
                        BigColor.setUShortII(data, offset + 2, Me.Green)
                        BigColor.setUShortII(data, offset + 4, Me.Blue)
                    Case Else
                        BigColor.setUShortMM(data, offset, Me.Red)
                        BigColor.setUShortMM(data, offset + 2, Me.Green)
                        BigColor.setUShortMM(data, offset + 4, Me.Blue)
                End Select
                ' The offset moves by the same count that is returned, so callers can use either
                ' value to step through a buffer.
                offset = (offset + 6)
                Return 6
            Case BigColor.eOrder.RGBA16
                Select Case ByteOrder
                    Case eByteOrder.II
                        BigColor.setUShortII(data, offset, Me.Red)
                        BigColor.setUShortII(data, offset + 2, Me.Green)
                        BigColor.setUShortII(data, offset + 4, Me.Blue)
                        BigColor.setUShortII(data, offset + 6, Me.Alpha)
                    Case Else
                        BigColor.setUShortMM(data, offset, Me.Red)
                        BigColor.setUShortMM(data, offset + 2, Me.Green)
                        BigColor.setUShortMM(data, offset + 4, Me.Blue)
                        BigColor.setUShortMM(data, offset + 6, Me.Alpha)
                End Select
                offset = (offset + 8)
                Return 8
            Case BigColor.eOrder.BGR16
                Select Case ByteOrder
                    Case eByteOrder.II
                        BigColor.setUShortII(data, offset, Me.Blue)
                        BigColor.setUShortII(data, offset + 2, Me.Green)
                        BigColor.setUShortII(data, offset + 4, Me.Red)
                    Case Else
                        BigColor.setUShortMM(data, offset, Me.Blue)
                        BigColor.setUShortMM(data, offset + 2, Me.Green)
                        BigColor.setUShortMM(data, offset + 4, Me.Red)
                End Select
                offset = (offset + 6)
                Return 6
            Case BigColor.eOrder.BGRA16
                Select Case ByteOrder
                    Case eByteOrder.II
                        BigColor.setUShortII(data, offset, Me.Blue)
                        BigColor.setUShortII(data, offset + 2, Me.Green)
                        BigColor.setUShortII(data, offset + 4, Me.Red)
                        BigColor.setUShortII(data, offset + 6, Me.Alpha)
                    Case Else
                        BigColor.setUShortMM(data, offset, Me.Blue)
                        BigColor.setUShortMM(data, offset + 2, Me.Green)
                        BigColor.setUShortMM(data, offset + 4, Me.Red)
                        BigColor.setUShortMM(data, offset + 6, Me.Alpha)
                End Select
                offset = (offset + 8)
                Return 8
            ' This is reached when both the argument and Order are Unknown. No byte is written and
            ' offset keeps its value, apart from the negative clamp.
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Has the same clamping, layout fallback and return counts as the ByteOrder overload. Here the
    ''' 16-bit channels are written through converter.setUShort.
    ''' </summary>
    Public Function WriteBinaryData(ByVal data As Byte(), ByRef offset As Integer, ByVal converter As Convert, Optional ByVal colorOrder As BigColor.eOrder = BigColor.eOrder.Unknown) As Integer
        Dim startOffset As Integer = offset
        Select Case startOffset
            Case Is < 0
                offset = 0
        End Select
        Select Case colorOrder
            Case BigColor.eOrder.Unknown
                colorOrder = Me.Order
        End Select
        ' The 8-bit branches match the other overload exactly and do not use the converter.
        Select Case colorOrder
            Case BigColor.eOrder.RGB8
                data(offset) = CByte(Me.Red >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Blue >> 8)
                offset = (offset + 3)
                Return 3
            Case BigColor.eOrder.RGBA8
                data(offset) = CByte(Me.Red >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Blue >> 8)
                data(offset + 3) = CByte(Me.Alpha >> 8)
                offset = (offset + 4)
                Return 4
            Case BigColor.eOrder.BGR8
                data(offset + 0) = CByte(Me.Blue >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Red >> 8)
                offset = (offset + 3)
                Return 3
            Case BigColor.eOrder.BGRA8
                data(offset + 0) = CByte(Me.Blue >> 8)
                data(offset + 1) = CByte(Me.Green >> 8)
                data(offset + 2) = CByte(Me.Red >> 8)
                data(offset + 3) = CByte(Me.Alpha >> 8)
                offset = (offset + 4)
                Return 4
            Case BigColor.eOrder.RGB16
                converter.setUShort(data, offset, Me.Red)
                converter.setUShort(data, offset + 2, Me.Green)
                converter.setUShort(data, offset + 4, Me.Blue)
                offset = (offset + 6)
                Return 6
            Case BigColor.eOrder.RGBA16
                converter.setUShort(data, offset, Me.Red)
                converter.setUShort(data, offset + 2, Me.Green)
                converter.setUShort(data, offset + 4, Me.Blue)
                converter.setUShort(data, offset + 6, Me.Alpha)
                offset = (offset + 8)
                Return 8
            Case BigColor.eOrder.BGR16
                converter.setUShort(data, offset, Me.Blue)
                converter.setUShort(data, offset + 2, Me.Green)
                converter.setUShort(data, offset + 4, Me.Red)
                offset = (offset + 6)
                Return 6
            Case BigColor.eOrder.BGRA16
                converter.setUShort(data, offset, Me.Blue)
                converter.setUShort(data, offset + 2, Me.Green)
                converter.setUShort(data, offset + 4, Me.Red)
                converter.setUShort(data, offset + 6, Me.Alpha)
                offset = (offset + 8)
                Return 8
            ' A return value of 0 tells the caller that no layout was available, so nothing was
            ' written.
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Keeps only the high byte of each channel: Red=&amp;H12FF, Green=&amp;H3400, Blue=0 and
    ''' Alpha=&amp;HFFFF give Color.FromArgb(255, &amp;H12, &amp;H34, 0). This is narrowing because
    ''' the low bytes are lost.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal value As Types.BigColor) As Drawing.Color
        Return Drawing.Color.FromArgb(value.Alpha >> 8, value.Red >> 8, value.Green >> 8, value.Blue >> 8)
    End Operator

    ''' <summary>
    ''' Goes through the Byte constructors, so the Color bytes are stored unscaled in the channels.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal value As Drawing.Color) As Types.BigColor
        ' A fully opaque colour takes the three-channel constructor, so Order becomes RGB8. Any
        ' other alpha takes the four-channel form, so Order becomes RGBA8 and the alpha is stored
        ' too.
        Select Case value.A
            Case 255
                Return New BigColor(value.R, value.G, value.B, eOrder.Unknown)
        End Select
        Return New BigColor(value.R, value.G, value.B, value.A, eOrder.Unknown)
    End Operator

    ''' <summary>
    ''' A match means every high byte equals the corresponding Color byte.
    ''' </summary>
    Public Shared Operator =(ByVal left As BigColor, ByVal right As Drawing.Color) As Boolean
        ' For the 16-bit layouts, which sort after BGRA8 in eOrder, a non-zero low byte in any
        ' channel means no 8-bit Color can match. For example, RGB16 with Red=&H12FF returns
        ' False, while RGB8 with the same Red compares only &H12.
        Select Case left.Order
            Case Is > BigColor.eOrder.BGRA8
                If (left.Red And &HFF) > 0 Then Return False
                If (left.Green And &HFF) > 0 Then Return False
                If (left.Blue And &HFF) > 0 Then Return False
                If (left.Alpha And &HFF) > 0 Then Return False
        End Select
        ' Each check is nested, so the first channel that differs falls through to the final
        ' False. The order of checks is red, blue, green, then alpha.
        Select Case right.R.Equals(CByte(left.Red >> 8))
            Case True
                Select Case right.B.Equals(CByte(left.Blue >> 8))
                    Case True
                        Select Case right.G.Equals(CByte(left.Green >> 8))
                            Case True
                                Select Case right.A.Equals(CByte(left.Alpha >> 8))
                                    Case True
                                        Return True
                                End Select
                        End Select
                End Select
        End Select
        Return False
    End Operator
    ''' <summary>
    ''' This is the exact negation of the = operator above: the same low-byte test and high-byte
    ''' comparison, with True and False swapped.
    ''' </summary>
    Public Shared Operator <>(ByVal left As BigColor, ByVal right As Drawing.Color) As Boolean
        Select Case left.Order
            Case Is > BigColor.eOrder.BGRA8
                If (left.Red And &HFF) > 0 Then Return True
                If (left.Green And &HFF) > 0 Then Return True
                If (left.Blue And &HFF) > 0 Then Return True
                If (left.Alpha And &HFF) > 0 Then Return True
        End Select
        Select Case right.R.Equals(CByte(left.Red >> 8))
            Case True
                Select Case right.B.Equals(CByte(left.Blue >> 8))
                    Case True
                        Select Case right.G.Equals(CByte(left.Green >> 8))
                            Case True
                                Select Case right.A.Equals(CByte(left.Alpha >> 8))
                                    Case True
                                        Return False
                                End Select
                        End Select
                End Select
        End Select
        Return True
    End Operator
    ''' <summary>
    ''' This mirrors the BigColor-first = operator, so the result does not depend on which side the
    ''' Color is on.
    ''' </summary>
    Public Shared Operator =(ByVal left As Drawing.Color, ByVal right As BigColor) As Boolean
        Select Case right.Order
            Case Is > BigColor.eOrder.BGRA8
                If (right.Red And &HFF) > 0 Then Return False
                If (right.Green And &HFF) > 0 Then Return False
                If (right.Blue And &HFF) > 0 Then Return False
                If (right.Alpha And &HFF) > 0 Then Return False
        End Select
        Select Case left.R.Equals(CByte(right.Red >> 8))
            Case True
                Select Case left.B.Equals(CByte(right.Blue >> 8))
                    Case True
                        Select Case left.G.Equals(CByte(right.Green >> 8))
                            Case True
                                Select Case left.A.Equals(CByte(right.Alpha >> 8))
                                    Case True
                                        Return True
                                End Select
                        End Select
                End Select
        End Select
        Return False
    End Operator
    ''' <summary>
    ''' This is the negation of the Color-first = operator, with the same rules.
    ''' </summary>
    Public Shared Operator <>(ByVal left As Drawing.Color, ByVal right As BigColor) As Boolean
        Select Case right.Order
            Case Is > BigColor.eOrder.BGRA8
                If (right.Red And &HFF) > 0 Then Return True
                If (right.Green And &HFF) > 0 Then Return True
                If (right.Blue And &HFF) > 0 Then Return True
                If (right.Alpha And &HFF) > 0 Then Return True
        End Select
        Select Case left.R.Equals(CByte(right.Red >> 8))
            Case True
                Select Case left.B.Equals(CByte(right.Blue >> 8))
                    Case True
                        Select Case left.G.Equals(CByte(right.Green >> 8))
                            Case True
                                Select Case left.A.Equals(CByte(right.Alpha >> 8))
                                    Case True
                                        Return False
                                End Select
                        End Select
                End Select
        End Select
        Return True
    End Operator

    ''' <summary>
    ''' Emptiness depends on Order alone. A colour read or built with any concrete layout is not
    ''' empty, even if all its channels are zero.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return (Me.Order = BigColor.eOrder.Unknown)
    End Function

    ''' <summary>
    ''' Each call returns a new instance with zero channels and Order Unknown.
    ''' </summary>
    Public Shared Function Empty() As BigColor
        Return New BigColor()
    End Function

    ''' <summary>
    ''' Compares the four channel values exactly and ignores Order. RGB16 and RGBA16 colours with
    ''' equal channels are therefore equal. Other must not be Nothing, because its fields are read
    ''' directly.
    ''' </summary>
    Public Overloads Function Equals(ByVal Other As BigColor) As Boolean Implements System.IEquatable(Of BigColor).Equals
        Select Case Me.Red.Equals(Other.Red)
            Case True
                Select Case Me.Blue.Equals(Other.Blue)
                    Case True
                        Select Case Me.Green.Equals(Other.Green)
                            Case True
                                Select Case Me.Alpha.Equals(Other.Alpha)
                                    Case True
                                        Return True
                                End Select
                        End Select
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Delegates to the BigColor-to-Color = operator, so the high-byte comparison and the 16-bit
    ''' low-byte rule both apply.
    ''' </summary>
    Public Function EqualsColor(ByVal color As Color) As Boolean Implements IEquatable(Of Color).Equals
        Return (Me = color)
    End Function

    ''' <summary>
    ''' Two Nothing arguments are equal, and exactly one Nothing gives False. Otherwise the result
    ''' is the channel comparison of Equals(BigColor).
    ''' </summary>
    Public Overloads Function Equals(ByVal x As BigColor, ByVal y As BigColor) As Boolean Implements IEqualityComparer(Of BigColor).Equals
        If x Is Nothing OrElse y Is Nothing Then Return x Is y
        Return x.Equals(y)
    End Function

    ''' <summary>
    ''' Returns the instance's own GetHashCode for obj, so obj must not be Nothing.
    ''' </summary>
    Public Overloads Function GetHashCode(ByVal obj As BigColor) As Integer Implements IEqualityComparer(Of BigColor).GetHashCode
        Return obj.GetHashCode
    End Function

End Class
End Namespace
