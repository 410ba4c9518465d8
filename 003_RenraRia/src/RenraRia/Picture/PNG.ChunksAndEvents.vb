Imports RenraRia.Types
Namespace RenraRia.Picture

    Partial Public Class PNG

        Partial Public Class ChunkBinaryMeta
            Inherits ChunkValue

            ''' <summary>
            ''' Builds the payload in three parts. First the name, then a zero byte and the
            ''' compression-method character, all encoded with the PNG.Latin1 code page. Then the
            ''' zlib-compressed contents of _MetaData.Stream at compression level 0 are appended.
            ''' </summary>
            Public Overrides Function Data() As Binary
                Dim o As New Binary(_Name & ChrW(0) & Chr(CompressionMethod), , , BinaryCharSet.CodePage, PNG.Latin1)
                Try
                    Using Stream = _MetaData.Stream, CompressStream As New IO.MemoryStream
                        Using ZLibStream As New ZLibNet.ZLibStream(CompressStream, ZLibNet.CompressionMode.Compress, ZLibNet.CompressionLevel.Level0)

                            ' Compressed data.
                            Dim buf(4095) As Byte, count As Integer
                            ' Copies in 4096-byte blocks and stops after the first read that
                            ' returns less than a full block.
                            Do
                                count = Stream.Read(buf, 0, buf.Length)
                                ZLibStream.Write(buf, 0, count)
                            Loop While count >= buf.Length
                        End Using
                        ' ToArray runs after the inner Using has disposed the ZLibStream, so the
                        ' compressor's closing bytes are already in CompressStream.
                        o.Add(CompressStream.ToArray)
                        Stream.Close() : CompressStream.Close()
                    End Using
                Catch ex As ZLibNet.ZLibException

                End Try
                ' If zlib raises ZLibException, the header and anything appended before the
                ' exception are returned.
                Return o
            End Function

            Public Overrides Function [Structure](Optional Indent As Integer = 0, Optional TabStr As String = vbTab, Optional SplitChar As Char = " "c) As String
                ' One line: the name, the compression method, then a hex rendering of the metadata
                ' from JPEG.HexCode with 100 passed as its limit.
                Return JPEG.Indent(Indent, TabStr) & _Name & " " & CStr(_CompressionMethod) & vbTab & SplitChar & JPEG.HexCode(_MetaData, 100)
            End Function

        End Class

        Public Class ChunkColor
            Inherits ChunkValue

            ''' <summary>
            ''' Raw chunk bytes whose meaning depends on _ColorType. For Palette, byte 0 is an
            ''' index; for gray, bytes 0 and 1 form one 16-bit value; for RGB, six bytes hold three
            ''' 16-bit samples.
            ''' </summary>
            Protected _Palette(-1) As Byte
            Protected _ColorType As ChunkHeader.eColorType

            Public Sub New()
                ' With the default Palette type, PaletteIndex works and Color throws.
                _ColorType = ChunkHeader.eColorType.Palette
            End Sub

            Public Sub New(ColorType As ChunkHeader.eColorType)
                _ColorType = ColorType
            End Sub

            Public Sub New(Palette As Binary, ColorType As ChunkHeader.eColorType)
                _ColorType = ColorType
                _Palette = Palette.toArray
            End Sub

            ''' <summary>
            ''' Valid only for the Palette color type; every other type throws NotSupportedException
            ''' in both directions.
            ''' </summary>
            Public Property PaletteIndex As Integer
                Get
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                            With Me
                                ' An empty array reports -1 instead of an index.
                                If _Palette.Length = 0 Then Return -1
                                Return ._Palette(0)
                            End With
                        Case Else
                            Throw New NotSupportedException
                    End Select
                End Get

                Set(Value As Integer)
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                            ' An empty array grows to one byte first, so the write below always
                            ' has a slot.
                            If _Palette.Length = 0 Then ReDim _Palette(0)
                            ' Only the low 8 bits are kept: 300 is stored as 44.
                            _Palette(0) = CByte(Value And &HFF)
                        Case Else
                            Throw New NotSupportedException
                    End Select
                End Set
            End Property

            Public Property Color As Types.BigColor
                Get
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                            Throw New NotSupportedException
                        Case ChunkHeader.eColorType.RGB, ChunkHeader.eColorType.RGBAlpha
                            ' RGB needs at least six bytes; shorter data falls through to
                            ' BigColor.Empty.
                            If _Palette.Length >= 6 Then Return New BigColor(_Palette, 0, BigColor.eOrder.RGB16, RenraRia.Types.eByteOrder.II)
                        Case ChunkHeader.eColorType.GrayScale, ChunkHeader.eColorType.GrayScaleAlpha
                            If _Palette.Length >= 2 Then
                                ' Bytes 0 and 1 form a big-endian gray value that fills all three
                                ' channels: &H01, &H02 give 258.
                                Dim Value As UInt16 = CUShort(CUShort(_Palette(0)) << 8 Or _Palette(1))
                                Return New BigColor(Value, Value, Value, BigColor.eOrder.RGB16)
                            End If
                    End Select
                    ' Reached when the data is too short and for color types not listed above.
                    Return BigColor.Empty
                End Get

                Set(Value As Types.BigColor)
                    Select Case _ColorType
                        Case ChunkHeader.eColorType.Palette
                            Throw New NotSupportedException
                        Case ChunkHeader.eColorType.RGB, ChunkHeader.eColorType.RGBAlpha
                            ' Grows the array to six bytes only if it is shorter; longer arrays
                            ' keep their extra bytes.
                            If _Palette.Length < 6 Then ReDim _Palette(5)
                            Value.WriteBinaryData(_Palette, 0, Types.BigColor.eOrder.RGB16, RenraRia.Types.eByteOrder.MM)
                        Case ChunkHeader.eColorType.GrayScale, ChunkHeader.eColorType.GrayScaleAlpha
                            If _Palette.Length < 2 Then _Palette = New Byte(1) {}
                            Dim Gray As UInt16 = CUShort(CUShort(_Palette(0)) << 8 Or _Palette(1))
                            ' Only Red is stored for gray, high byte first: Red &H1234 becomes
                            ' &H12, &H34. Color types not listed are left untouched.
                            _Palette(0) = CByte(Value.Red >> 8 And &HFF)
                            _Palette(1) = CByte(Value.Red And &HFF)
                    End Select
                End Set
            End Property

            Public Overrides Function Data() As Binary
                ' Returns the bytes as they stand, with no check against _ColorType.
                Return New Binary(_Palette)
            End Function

            Public Overrides Function [Structure](Optional Indent As Integer = 0, Optional TabStr As String = vbTab, Optional SplitChar As Char = " "c) As String
                Return JPEG.Indent(Indent, TabStr) & "Color: " & _ColorType.ToString & vbTab & SplitChar & CStr(_Palette.Length)
            End Function

        End Class

        Public Class ChunkDPI
            Inherits ChunkValue

            Private _DPI As DPI

            Public Property DPI As DPI
                Get
                    Return _DPI
                End Get
                Set(Value As DPI)
                    _DPI = Value
                End Set
            End Property

            Public Sub New()
                ' Defaults to a resolution of 1 with DPIUnit.Unit.
                DPI = New DPI(1, DPIUnit.Unit)
            End Sub

            Public Sub New(DPI As DPI)
                ' Keeps DPI.Clone rather than the caller's instance.
                _DPI = DPI.Clone
            End Sub

            Public Sub New(Resolution As Integer, Unit As DPIUnit)
                _DPI = New DPI(Resolution, Unit)
            End Sub

            ''' <summary>
            ''' Parses X from offset 0 and Y from offset 4 as UInteger, and the unit from byte 8.
            ''' Unit byte 1 becomes DPCM and both resolutions are divided by 100, so a stored 11811
            ''' reads as 118.11. Unit byte 0 becomes Unit. Any other byte leaves the unit as New DPI
            ''' set it.
            ''' </summary>
            Public Sub New(Value As Binary)
                Me.DPI = New DPI
                DPI.XResolution = New Bruch_UINT(Value.getUInteger(0))
                DPI.YResolution = New Bruch_UINT(Value.getUInteger(4))
                Select Case Value.getByte(8)
                    Case 0 : DPI.Unit = DPIUnit.Unit
                    Case 1
                        DPI.Unit = DPIUnit.DPCM
                        With DPI : .XResolution /= 100 : .YResolution /= 100 : End With
                End Select
            End Sub

            Public Overrides Function Data() As Binary
                Dim o As New Binary(New Byte(8) {})
                Try
                    Select Case _DPI.Unit
                        Case DPIUnit.DPCM
                            If _DPI.XResolution.IsInteger Then o.setUInteger(0, CUInt(_DPI.XResolution.toInteger * 100)) Else o.setUInteger(0, CUInt(_DPI.XResolution.ToDouble * 100))
                            If _DPI.YResolution.IsInteger Then o.setUInteger(4, CUInt(_DPI.YResolution.toInteger * 100)) Else o.setUInteger(4, CUInt(_DPI.YResolution.ToDouble * 100))
                            o.setByte(8, 1)
                        Case DPIUnit.DPI
                            If _DPI.XResolution.IsInteger Then o.setUInteger(0, CUInt(_DPI.XResolution.toInteger * 39.37007874015748)) Else o.setUInteger(0, CUInt(_DPI.XResolution.ToDouble * 39.37007874015748))
                            If _DPI.YResolution.IsInteger Then o.setUInteger(4, CUInt(_DPI.YResolution.toInteger * 39.37007874015748)) Else o.setUInteger(4, CUInt(_DPI.YResolution.ToDouble * 39.37007874015748))
                            o.setByte(8, 1)
                        Case Else
                            If _DPI.XResolution.IsInteger Then o.setUInteger(0, CUInt(_DPI.XResolution.toInteger)) Else o.setUInteger(0, CUInt(_DPI.XResolution.ToDouble))
                            If _DPI.YResolution.IsInteger Then o.setUInteger(4, CUInt(_DPI.YResolution.toInteger)) Else o.setUInteger(4, CUInt(_DPI.YResolution.ToDouble))
                            o.setByte(8, 0)
                    End Select
                Catch
                End Try
                ' Any exception in the Try, such as a Nothing _DPI or a CUInt overflow, is
                ' swallowed. The buffer is returned with whatever was written and zeros elsewhere.
                Return o
            End Function

            Public Overrides Function [Structure](Optional Indent As Integer = 0, Optional TabStr As String = vbTab, Optional SplitChar As Char = " "c) As String
                ' A Nothing DPI yields an empty string instead of a dump.
                Select Case _DPI Is Nothing
                    Case True
                        Return ""
                    Case Else
                        Dim s As New System.Text.StringBuilder
                        s.AppendLine(JPEG.Indent(Indent, TabStr) & "DPI" & SplitChar & CStr(_DPI.XResolution.ToDouble))
                        s.AppendLine(JPEG.Indent(Indent, TabStr) & "DPI" & SplitChar & CStr(_DPI.YResolution.ToDouble))
                        s.AppendLine(JPEG.Indent(Indent, TabStr) & "DPI" & SplitChar & _DPI.Unit.ToString)
                        ' Three lines, X, Y and unit, with the final line break trimmed.
                        Return s.ToString(0, s.Length - 2)
                End Select
            End Function

        End Class

        Public Class ChunkTime
            Inherits ChunkValue

            Private _Time As Date

            Public Property Time As Date
                Get
                    Return _Time
                End Get
                Set(Value As Date)
                    _Time = Value
                End Set
            End Property

            Public Sub New(Time As Date)
                Me._Time = Time
            End Sub

            ''' <summary>
            ''' Seven bytes with "MM" ordering: the year as a 16-bit value at offset 0, then month,
            ''' day, hour, minute and second as single bytes at offsets 2 to 6. The Date's Kind is
            ''' not consulted, so the time is written as stored.
            ''' </summary>
            Public Overrides Function Data() As Binary
                Dim o As New Binary(New Byte(6) {}, "MM")
                o.setUShort(0, CUShort(_Time.Year))
                o.setByte(2, CByte(_Time.Month))
                o.setByte(3, CByte(_Time.Day))
                o.setByte(4, CByte(_Time.Hour))
                o.setByte(5, CByte(_Time.Minute))
                o.setByte(6, CByte(_Time.Second))
                Return o
            End Function

            Public Overrides Function [Structure](Optional Indent As Integer = 0, Optional TabStr As String = vbTab, Optional SplitChar As Char = " "c) As String
                Return JPEG.Indent(Indent, TabStr) & "Date" & SplitChar & _Time.ToString
            End Function

        End Class

        Public Class ChunkOffset
            Inherits ChunkValue

            Private _Offset As Point
            Private _Unit As eUnit

            Public Property Offset As Point
                Get
                    Return _Offset
                End Get
                Set(Value As Point)
                    _Offset = Value
                End Set
            End Property

            Public Property Unit As eUnit
                Get
                    Return _Unit
                End Get
                Set(Value As eUnit)
                    _Unit = Value
                End Set
            End Property

            ''' <summary>
            ''' Unit defaults to Pixel when omitted.
            ''' </summary>
            Public Sub New(X As Integer, Y As Integer, Optional Unit As eUnit = eUnit.Pixel)
                _Unit = Unit
                _Offset.X = X : _Offset.Y = Y
            End Sub

            Public Sub New(Offset As Point, Optional Unit As eUnit = eUnit.Pixel)
                _Offset = Offset
                _Unit = Unit
            End Sub

            ''' <summary>
            ''' Reads the same layout Data writes: X at 0 and Y at 4 as signed integers, unit at
            ''' byte 8. The unit byte is cast to eUnit without a range check, so values other than 0
            ''' and 1 are kept as they are.
            ''' </summary>
            Public Sub New(Value As Binary)
                _Offset.X = Value.getInteger(0)
                _Offset.Y = Value.getInteger(4)
                _Unit = CType(Value.getByte(8), eUnit)
            End Sub

            Public Overrides Function Data() As Binary
                Dim o As New Binary(New Byte(8) {})
                o.setInteger(0, _Offset.X)
                o.setInteger(4, _Offset.Y)
                o.setByte(8, CByte(_Unit))
                Return o
            End Function

            Public Overrides Function [Structure](Optional Indent As Integer = 0, Optional TabStr As String = vbTab, Optional SplitChar As Char = " "c) As String
                Dim s As New System.Text.StringBuilder
                s.AppendLine(JPEG.Indent(Indent, TabStr) & "Offset" & SplitChar & _Offset.ToString)
                s.AppendLine(JPEG.Indent(Indent, TabStr) & "Offset Unit" & SplitChar & _Unit.ToString)
                ' Two lines, offset then unit, with the final line break trimmed.
                Return s.ToString(0, s.Length - 2)
            End Function

            Public Enum eUnit As Byte
                Pixel = 0
                MicroMeter = 1
            End Enum

        End Class

        ''' <summary>
        ''' Provides datas for the PNG Events
        ''' </summary>
        Public Class PNGEventArgs
            Inherits EventArgs

            ''' <summary>
            ''' Defaults for the one-argument constructor: a Manual update with no chunk and no
            ''' value.
            ''' </summary>
            Protected _Update As eUpdate = RenraRia.Picture.PNG.eUpdate.Manual
            Protected _Chunk As PNG.Chunk = Nothing
            Protected _ChunkValue As PNG.ChunkValue = Nothing

            ''' <summary>
            ''' Creates a new PNG EventArgs
            ''' </summary>
            ''' <param name="Update">This parameter describes reason for invoke</param>
            Public Sub New(Update As eUpdate)
                Me._Update = Update
            End Sub

            ''' <summary>
            ''' Creates a new PNG EventArgs
            ''' </summary>
            ''' <param name="Update">This parameter describes reason for invoke</param>
            ''' <param name="Chunk">This parameter optionally specifies a changed Chunk.</param>
            Public Sub New(Update As eUpdate, Chunk As PNG.Chunk, Optional ChunkValue As PNG.ChunkValue = Nothing)
                Me._Update = Update
                Me._Chunk = Chunk
                ' ChunkValue stays Nothing when the caller omits it.
                Me._ChunkValue = ChunkValue
            End Sub

            Public ReadOnly Property Update As eUpdate
                Get
                    Return _Update
                End Get
            End Property

        End Class

        Protected Enum eMetaTool As Integer
            None
            IxteRio
            ExifTool
        End Enum

        Public Delegate Sub DataChangedEventHandler(p As PNG, e As PNGEventArgs)
        Public Delegate Sub IsChangedEventHandler(p As PNG, e As EventArgs)

        Public Enum e3DView As Integer
            None = -1
            Cross = 0
            Parallel = 1
        End Enum

        Public Enum eUpdate As Integer
            Manual = 0
            AddChunk = 1
            ''' <summary>
            ''' Chunk.Value's setter reports edits with ChangeChunk.
            ''' </summary>
            ChangeChunk = 2
            DeleteChunk = 3
            SortChunks = 4
            ExifChanged = 5
        End Enum

    End Class

    ''' <summary>
    ''' Abstract base with a protected constructor, so only subclasses create instances. Each
    ''' subclass supplies its byte order string and its root SmartTIFF.
    ''' </summary>
    Public MustInherit Class SmartTIFFElement

        Protected _Convert As Convert
        Public MustOverride Function ByteOrder() As String
        Public MustOverride Function Root() As SmartTIFF

        Protected Sub New()
        End Sub

    End Class

End Namespace
