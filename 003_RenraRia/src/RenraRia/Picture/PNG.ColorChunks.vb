Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media
Imports RenraRia.Types
Imports RenraRia.Picture.ColorProfile
Imports Microsoft.Win32.SafeHandles
Imports Microsoft.VisualBasic.ApplicationServices
Imports ZLibNet

Namespace RenraRia.Picture

    Partial Public Class PNG
        Implements MetaPicture

        Partial Public Class ChunkPaletteTransparency
            Inherits ChunkPaletteMaster

            ''' <summary>
            ''' The colour type sets how _Palette is laid out: one alpha byte per palette entry for
            ''' Palette, one 2-byte value per entry for GrayScale, or 6 bytes (three 16-bit samples)
            ''' per entry for RGB.
            ''' </summary>
            Protected _ColorType As ChunkHeader.eColorType = ChunkHeader.eColorType.Palette

            Public Sub New(ByVal Data As Binary, ByVal ColorType As ChunkHeader.eColorType)
                _ColorType = ColorType

                ' The chunk bytes become the table as-is. _Convert is created only for GrayScale
                ' and RGB, the two types read as 16-bit values.
                _Palette = Data.toArray()

                Select Case _ColorType
                    Case ChunkHeader.eColorType.GrayScale
                        _Convert = New MConvert
                    Case ChunkHeader.eColorType.RGB
                        _Convert = New MConvert
                End Select
            End Sub

#Region "PUBLIC methods"
            ''' <summary>
            ''' Returns the byte count, not the entry count. For GrayScale that is twice the
            ''' entries, for RGB six times.
            ''' </summary>
            Public Overrides Function Count() As Integer
                Return _Palette.Length
            End Function

            ''' <summary>
            ''' Size counts entries. For Palette, new slots are set to 255. Example: length 3 and
            ''' Resize(5) sets indexes 3 and 4 to 255. Any exception, such as a negative size, and
            ''' any unlisted colour type end in False.
            ''' </summary>
            Public Overrides Function Resize(ByVal Size As Integer) As Boolean
                Try
                    Dim OldSize As Integer = _Palette.Length

                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                            ReDim Preserve _Palette(Size - 1)
                            For i As Integer = OldSize To _Palette.GetUpperBound(0)
                                _Palette(i) = 255
                            Next
                            Return True

                        Case ChunkHeader.eColorType.GrayScale
                            ' GrayScale needs 2 bytes per entry, so Size 3 gives 6 bytes.
                            ' Shrinking truncates, and growing adds zero bytes.
                            ReDim Preserve _Palette((Size << 1) - 1)
                            Return True

                        Case ChunkHeader.eColorType.RGB
                            ReDim Preserve _Palette((Size * 6) - 1)
                            Return True
                    End Select
                Catch ex As Exception
                End Try

                Return False
            End Function
#End Region

#Region "PUBLIC properties"
            Public ReadOnly Property ColorType As ChunkHeader.eColorType
                Get
                    Return _ColorType
                End Get
            End Property

            ''' <summary>
            ''' Valid only for Palette type. Reading past the end returns 255, matching PNG's rule
            ''' that palette entries without a tRNS value are fully opaque.
            ''' </summary>
            Default Public Property PaletteTransparency(ByVal Index As Integer) As Byte
                Get
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    Try
                        Return _Palette(Index)
                    Catch ex As IndexOutOfRangeException
                        Return 255
                    End Try
                End Get
                Set(ByVal value As Byte)
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    ' Expand the palette if necessary.
                    If Index >= _Palette.Length Then
                        Resize(Index + 1)
                    End If

                    _Palette(Index) = value
                End Set
            End Property
            ''' <summary>
            ''' The getter reads the 2-byte entry at Index*2 and returns -1 when it is out of range.
            ''' The setter ignores Index and appends the value as a new entry.
            ''' </summary>
            Public Property GrayTransparencyColor(ByVal Index As Integer) As Integer
                Get
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.GrayScale
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    Try
                        Return _Convert.getUShort(_Palette, Index << 1)
                    Catch ex As ArgumentOutOfRangeException
                        Return -1
                    Catch ex As IndexOutOfRangeException
                        Return -1
                    End Try
                End Get
                Set(ByVal value As Integer)
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.GrayScale
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    If value < 0 Then Return

                    ' Only the low 16 bits are kept, so 70000 becomes 4464.
                    Dim val As UShort = value And 65535
                    If ExistsGrayColorTransparency(val) Then Return      ' Do not add the same color twice.
                    Dim x As Integer = _Palette.Length
                    ' ReDim takes an upper bound, so Length + 1 grows the array by exactly two
                    ' bytes for the new entry at offset x.
                    ReDim Preserve _Palette(_Palette.Length + 1)
                    _Convert.setUShort(_Palette, x, val)
                End Set
            End Property
            Public Function ExistsGrayColorTransparency(ByVal GrayScaleColor As UShort) As Boolean
                ' Steps over whole 2-byte entries, comparing each with the wanted value.
                For i As Integer = 0 To _Palette.GetUpperBound(0) Step 2
                    If _Convert.getUShort(_Palette, i) = GrayScaleColor Then Return True
                Next

                Return False
            End Function
            Public Property RGBTransparencyColor(ByVal Index As Integer) As BigColor
                Get
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.RGB
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    ' Entry Index occupies bytes Index*6 through Index*6+5, decoded as RGB16.
                    Dim r As Integer = Index * 6
                    Return New BigColor(_Palette, r, BigColor.eOrder.RGB16, CType(_Convert, MConvert))
                End Get
                Set(ByVal value As BigColor)
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.RGB
                        Case Else
                            Throw New NotSupportedException("")
                    End Select

                    ' Empty colours and colours already present are ignored. Like the gray setter,
                    ' this one ignores Index and appends.
                    If value.IsEmpty = True Then Return
                    If ExistsRGBColorTransparency(value) = True Then Return     ' Do not add the same color twice.

                    Dim ofs As Integer = _Palette.Length
                    ' An upper bound of Length + 5 adds six bytes, and the colour is written at
                    ' the former end.
                    ReDim Preserve _Palette(_Palette.Length + 5)
                    value.WriteBinaryData(_Palette, ofs, _Convert, BigColor.eOrder.RGB16)
                End Set
            End Property
            ''' <summary>
            ''' Encodes the colour into 6 bytes, then scans the table for the first of those bytes.
            ''' Only hits at offsets divisible by 6 are compared with the other five bytes. If
            ''' WriteBinaryData reports nothing written, the result is False.
            ''' </summary>
            Public Function ExistsRGBColorTransparency(ByVal RGBColor As BigColor) As Boolean
                Dim u As Integer, v() As Byte

                v = New Byte(5) {}
                If RGBColor.WriteBinaryData(v, 0, _Convert, BigColor.eOrder.RGB16) = 0 Then Return False

                u = 0
                Do
                    ' IndexOf starts at u. The u += 1 below moves past a hit that is unaligned or
                    ' mismatched, so the loop ends either on a match or when IndexOf returns -1.
                    u = Array.IndexOf(Of Byte)(_Palette, v(0), u)
                    If u = -1 Then Return False

                    If u Mod 6 <= 0 Then
                        Dim Check As Boolean = True

                        ' Math.Min stops the comparison at the end of the table, so a trailing
                        ' partial entry is compared only as far as its bytes go.
                        For x As Integer = u + 1 To Math.Min(u + 5, _Palette.GetUpperBound(0))
                            If _Palette(x) <> v(x - u) Then Check = False : Exit For
                        Next

                        If (Check = True) Then Return True
                    End If

                    u += 1
                Loop
            End Function
            ''' <summary>
            ''' Appends one alpha value and returns its index, which is the new upper bound.
            ''' Example: 3 entries gives index 3.
            ''' </summary>
            Public Overridable Function AddPaletteTransparency(ByVal value As Byte) As Integer
                ' ColorType <> 3 : error

                Select Case _ColorType
                    Case ChunkHeader.eColorType.Palette
                    Case Else
                        Throw New NotSupportedException("")
                End Select

                Dim oldSize As Integer = _Palette.Length
                ReDim Preserve _Palette(_Palette.Length)
                _Palette(oldSize) = value

                Return _Palette.GetUpperBound(0)
            End Function
#End Region

#Region "PUBLIC methods"
            ''' <summary>
            ''' Removes trailing 255 entries, since missing entries already read as 255, and returns
            ''' True only if something was cut. Example: {0, 128, 255, 255} becomes {0, 128}. An
            ''' all-255 or empty table is left unchanged.
            ''' </summary>
            Public Function Trim() As Boolean
                Select Case _ColorType
                    Case ChunkHeader.eColorType.Palette
                    Case Else
                        Return False
                End Select

                Dim y As Integer = _Palette.GetUpperBound(0)

                For i As Integer = _Palette.GetUpperBound(0) To 0 Step -1
                    If _Palette(i) < 255 Then y = i : Exit For
                Next

                If y < _Palette.GetUpperBound(0) Then
                    ReDim Preserve _Palette(y)
                    Return True
                End If

                Return False
            End Function
#End Region

#Region "PUBLIC OVERRIDDEN methods"
            Public Overrides Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal ind As String = vbTab,
                Optional ByVal c As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder
                sb.AppendLine(MyBase.Structure(Indent, ind, c))
                sb.AppendLine(JPEG.Indent(Indent, ind) & "Color type:   " & c & _ColorType.ToString)

                ' Drops the last two characters: the line break added by the final AppendLine when
                ' NewLine is two characters.
                Return sb.ToString(0, sb.Length - 2)
            End Function
#End Region

        End Class

        Public Class ChunkGamma
            Inherits ChunkValue

            ''' <summary>
            ''' Holds the raw chunk integer; the Gamma property converts it to and from a Double.
            ''' </summary>
            Protected _Gamma As UInteger

            Public Sub New()
            End Sub
            Public Sub New(ByVal g As Binary)
                _Gamma = g.getUInteger(0)
            End Sub

#Region "PUBLIC properties"
            Public Property Gamma() As Double
                Get
                    ' Returns 100000 divided by the stored value, so 45455 gives about 2.2. A
                    ' stored 0 gives Infinity, because / works in Double.
                    Return 100000 / _Gamma
                End Get
                Set(ByVal val As Double)
                    ' Inverts the getter with truncation: 2.2 gives 45454.5 and stores 45454,
                    ' which reads back as about 2.20002.
                    _Gamma = Math.Truncate(100000 / val)
                End Set
            End Property
#End Region

#Region "PUBLIC OVERRIDDEN methods"
            Public Overrides Function Data() As Binary
                ' Data length is constant 4

                Data = New Binary(New Byte(3) {}, ChunkHeader.ChunkOrderStatusIncorrect, "", BinaryCharSet.Default, -1)
                ' The buffer is always 4 bytes, rebuilt from _Gamma on each call, and the
                ' function's own name serves as the return variable.
                Data.setUInteger(0, _Gamma)
            End Function

            Public Overrides Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal ind As String = vbTab,
                Optional ByVal c As Char = " "c) As String

                Return JPEG.Indent(Indent, ind) & "Gamma:    " & c & Gamma.ToString
            End Function
#End Region

        End Class

        Public Class ChunkPrimaryChromaticities
            Inherits ChunkValue

            Private _WhitePoint As PointF
            Private _RedPoint As PointF
            Private _GreenPoint As PointF
            Private _BluePoint As PointF

            Public Sub New()
            End Sub
            ''' <summary>
            ''' The payload is eight 4-byte integers at offsets 0 to 28, stored as x then y for
            ''' white, red, green and blue. Each is divided by 100000, so 31270 becomes 0.3127.
            ''' </summary>
            Public Sub New(ByVal c As Binary)
                _WhitePoint.X = c.getInteger(0) / 100000
                _WhitePoint.Y = c.getInteger(4) / 100000
                _RedPoint.X = c.getInteger(8) / 100000
                _RedPoint.Y = c.getInteger(12) / 100000
                _GreenPoint.X = c.getInteger(16) / 100000
                _GreenPoint.Y = c.getInteger(20) / 100000
                _BluePoint.X = c.getInteger(24) / 100000
                _BluePoint.Y = c.getInteger(28) / 100000
            End Sub

#Region "PUBLIC properties"
            Public Property WhitePoint() As PointF
                Get
                    Return _WhitePoint
                End Get
                Set(ByVal val As PointF)
                    _WhitePoint = val
                End Set
            End Property
            Public Property RedPoint() As PointF
                Get
                    Return _RedPoint
                End Get
                Set(ByVal val As PointF)
                    _RedPoint = val
                End Set
            End Property
            Public Property GreenPoint() As PointF
                Get
                    Return _GreenPoint
                End Get
                Set(ByVal val As PointF)
                    _GreenPoint = val
                End Set
            End Property
            Public Property BluePoint() As PointF
                Get
                    Return _BluePoint
                End Get
                Set(ByVal val As PointF)
                    _BluePoint = val
                End Set
            End Property
#End Region

#Region "PUBLIC OVERRIDDEN methods"
            Public Overrides Function Data() As Binary
                ' Data length is constant 32

                Data = New Binary(New Byte(31) {}, ChunkHeader.ChunkOrderStatusIncorrect, "", BinaryCharSet.Default, -1)
                ' Multiplying by 100000 reverses the constructor's division. The implicit
                ' conversion to Integer rounds instead of truncating, so 0.3127 writes back as
                ' 31270 apart from float error.
                Data.setInteger(0, _WhitePoint.X * 100000)
                Data.setInteger(4, _WhitePoint.Y * 100000)
                Data.setInteger(8, _RedPoint.X * 100000)
                Data.setInteger(12, _RedPoint.Y * 100000)
                Data.setInteger(16, _GreenPoint.X * 100000)
                Data.setInteger(20, _GreenPoint.Y * 100000)
                Data.setInteger(24, _BluePoint.X * 100000)
                Data.setInteger(28, _BluePoint.Y * 100000)
            End Function

            Public Overrides Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal ind As String = vbTab,
                Optional ByVal c As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder
                sb.AppendLine(JPEG.Indent(Indent, ind) & "White point:  " & c & WhitePoint.ToString)
                sb.AppendLine(JPEG.Indent(Indent, ind) & "Red point:  " & c & RedPoint.ToString)
                sb.AppendLine(JPEG.Indent(Indent, ind) & "Green point:  " & c & GreenPoint.ToString)
                sb.AppendLine(JPEG.Indent(Indent, ind) & "Blue point:  " & c & BluePoint.ToString)

                Return sb.ToString(0, sb.Length - 2)
            End Function
#End Region

        End Class

        Public Class ChunkSRGB
            Inherits ChunkValue

            ''' <summary>
            ''' These four values are the only named ones; they match the single byte stored in the
            ''' sRGB chunk.
            ''' </summary>
            Public Enum eRenderingIntent As Byte
                Perceptual = 0
                RelativeColorimetric
                Saturation
                AbsoluteColorimetric
            End Enum

            Protected _RenderingIntent As eRenderingIntent

            Public Sub New()
            End Sub
            Public Sub New(ByVal Data As Binary)
                ' A byte outside 0 to 3 is kept as an unnamed enum value rather than rejected.
                _RenderingIntent = CType(Data.getByte(0), eRenderingIntent)
            End Sub

#Region "PUBLIC properties"
            Public Property RenderingIntent() As eRenderingIntent
                Get
                    Return _RenderingIntent
                End Get
                Set(ByVal val As eRenderingIntent)
                    _RenderingIntent = val
                End Set
            End Property
#End Region

#Region "PUBLIC OVERRIDDEN methods"
            Public Overrides Function Data() As Binary
                ' Data length is constant 1

                Data = New Binary(New Byte(0) {}, ChunkHeader.ChunkOrderStatusIncorrect, "", BinaryCharSet.Default, -1)
                Data.setByte(0, _RenderingIntent)
            End Function


            Public Overrides Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal ind As String = vbTab,
                Optional ByVal c As Char = " "c) As String

                Return JPEG.Indent(Indent, ind) & "Rendering intent:  " & c & _RenderingIntent.ToString
            End Function
#End Region

        End Class

        Public Class ChunkICCProfile
            Inherits ChunkCompressedTextValue

            Private _Profile As Binary
            Public Overridable Property Profile As Binary
                Get
                    Return _Profile
                End Get
                Set(value As Binary)
                    _Profile = value
                End Set
            End Property

            Public Sub New()
            End Sub
            ''' <summary>
            ''' Layout: a null-terminated Latin-1 name, one compression-method byte, then zlib data
            ''' to the end. The code page is set on the caller's Binary itself.
            ''' </summary>
            Public Sub New(ByVal Data As Binary)
                Dim i As Integer

                Data.CodePageNumber = Latin1
                _Name = Data.getASCIIZ(0, 0)
                ' i is the offset of the method byte, just past the name and its terminator.
                ' Example: a 3-character name gives method at 4 and compressed data from 5.
                i = Name.Length + 1

                CompressionMethod = Data.getByte(i)

                Using b As New System.IO.MemoryStream(Data.getByteArray(i + 1, -1))
                    Using a As New System.IO.MemoryStream
                        Using s As New ZLibNet.ZLibStream(b, ZLibNet.CompressionMode.Decompress)
                            Dim q As Integer
                            Dim r(4095) As Byte

                            Dim l As Integer = r.Length

                            ' Reads 4096-byte blocks and stops at the first short read. Here,
                            ' unlike ChunkBinaryMeta, a ZLib error is not caught and leaves the
                            ' constructor.
                            Do
                                q = s.Read(r, 0, l)
                                a.Write(r, 0, q)
                            Loop While (q >= l)

                            a.Flush()
                            _Profile = New Binary(a.ToArray(), ChunkHeader.ChunkOrderStatusIncorrect, "", BinaryCharSet.Default, -1)
                        End Using

                        b.Close()
                        a.Close()
                    End Using
                End Using
            End Sub

#Region "PUBLIC OVERRIDDEN properties"
            Public Overrides Property Value() As String
                Get
                    If _Profile Is Nothing Then Return ""
                    ' Value is the 4-character field at offset 52 of the raw profile, or empty
                    ' when there is no profile.
                    Return _Profile.getASCIIZ(52, 4)
                End Get
                Set(ByVal val As String)
                    ' Assigning Nothing is accepted and does nothing; any other string throws, so
                    ' the setter cannot change the profile.
                    If val IsNot Nothing Then Throw New NotSupportedException("Value is read-only: " & val)
                End Set
            End Property
#End Region

#Region "PUBLIC OVERRIDDEN methods"
            Public Overrides Function Data() As Binary
                ' Sequence  Length    Content
                ' 1         1..79 byte  Profile name
                ' .         1 byte      Compression method (0)
                ' .         X bytes     Compressed profile

                Dim g As Binary = New Binary(_Name & Chr(0) & Chr(Me.CompressionMethod), ChunkHeader.ChunkOrderStatusIncorrect,
                                             "", BinaryCharSet.CodePage, Latin1)

                Try
                    Using m As System.IO.Stream = _Profile.Stream()
                        Using b As New System.IO.MemoryStream
                            ' Compression level 0 is used. The output is still a zlib stream,
                            ' which the constructor's decompressor reads back.
                            Using s As New ZLibNet.ZLibStream(b, ZLibNet.CompressionMode.Compress, ZLibNet.CompressionLevel.Level0)
                                Dim i As Integer
                                Dim a(4095) As Byte

                                Dim l As Integer = a.Length

                                Do
                                    i = m.Read(a, 0, l)
                                    s.Write(a, 0, i)
                                Loop While (i >= l)
                            End Using

                            ' b is read only after the ZLibStream's Using has ended, so the
                            ' compressor has written its final block into b.
                            g.Add(b.ToArray)

                            m.Close()
                            b.Close()
                        End Using
                    End Using
                Catch ex As ZLibNet.ZLibException
                End Try

                ' When a ZLibException is swallowed above, g may hold only the name and method
                ' bytes.
                Return g
            End Function

            Public Overrides Function [Structure](Optional ByVal Indent As Integer = 0, Optional ByVal ind As String = vbTab,
                Optional ByVal c As Char = " "c) As String

                ' The profile is parsed afresh by the ICC class on each call, just to produce the
                ' text.
                With New RenraRia.Picture.ColorProfile.ICC(_Profile)
                    Return .Structure(Indent, ind, c)
                End With
            End Function
#End Region

        End Class

        Partial Public Class ChunkBinaryMeta
            Inherits ChunkValue

            Private __Name As String

            ''' <summary>
            ''' Derived classes and the constructors reach the name through this property; the
            ''' public Name below adds the length limit.
            ''' </summary>
            Protected Property _Name As String
                Get
                    Return __Name
                End Get
                Set(value As String)
                    __Name = value
                End Set
            End Property

            Private _MetaData As Binary
            Public Overridable Property MetaData As Binary
                Get
                    Return _MetaData
                End Get
                Set(value As Binary)
                    _MetaData = value
                End Set
            End Property

            Private _CompressionMethod As Byte
            Public Overridable Property CompressionMethod As Byte
                Get
                    Return _CompressionMethod
                End Get
                Set(value As Byte)
                    _CompressionMethod = value
                End Set
            End Property

            Public Sub New()
                _Name = ""
            End Sub
            ''' <summary>
            ''' Wraps data that is already uncompressed. CompressionMethod keeps its default of 0.
            ''' </summary>
            Public Sub New(ByVal Type As String, ByVal Data As Binary)
                _Name = Type
                _MetaData = Data
            End Sub
            Public Sub New(ByVal Data As Binary)
                Dim i As Integer

                ' Same layout as ChunkICCProfile: name, method byte, then zlib data. The code page
                ' is also set on the caller's Binary.
                Data.CodePageNumber = Latin1
                _Name = Data.getASCIIZ(0, 0)
                i = Name.Length + 1

                CompressionMethod = Data.getByte(i)

                ' A ZLibException is swallowed here, leaving MetaData as Nothing instead of
                ' failing the whole chunk.
                Try
                    Using b As New System.IO.MemoryStream(Data.getByteArray(i + 1, -1))
                        Using a As New System.IO.MemoryStream
                            Using s As New ZLibNet.ZLibStream(b, ZLibNet.CompressionMode.Decompress)
                                Dim q As Integer
                                Dim r(4095) As Byte

                                Dim l As Integer = r.Length

                                Do
                                    q = s.Read(r, 0, l)
                                    a.Write(r, 0, q)
                                Loop While (q >= l)

                                a.Flush()
                                _MetaData = New Binary(a.ToArray(), ChunkHeader.ChunkOrderStatusIncorrect, "", BinaryCharSet.Default, -1)
                            End Using

                            b.Close()
                            a.Close()
                        End Using
                    End Using
                Catch ex As ZLibNet.ZLibException
                End Try
            End Sub

            Public Overridable Property Name As String
                Get
                    Return _Name
                End Get
                Set(value As String)
                    ' Nothing is ignored, and names longer than 79 characters are cut to 79, the
                    ' longest name the PNG layout allows.
                    If value IsNot Nothing Then
                        If value.Length > 79 Then value = value.Substring(0, 79)
                        _Name = value
                    End If
                End Set
            End Property

        End Class

    End Class

End Namespace
