' Holds the value types for PNG chunks: raw binary, plain, compressed and international text, the
' image header, and palettes. Each type can be built from a chunk's bytes held in a Binary and
' turns itself back into a Binary through Data(). Structure() renders the value as indented
' key/value lines for display. The text parsers first switch the Binary to the Latin1 code page,
' then walk it with a running offset, reading NUL-terminated fields with getASCIIZ and moving past
' each field's length plus one terminator byte. The compressed variants inflate and deflate their
' text through ZLibNet's ZLibStream in 4096-byte blocks.
Imports System.Drawing.Imaging
Imports ZLibNet
Imports RenraRia.Picture.JPEG

Namespace RenraRia.Picture

    Partial Public Class PNG
        Implements MetaPicture

        ''' <summary>
        ''' Chunck of type <see cref="Binary"/>.
        ''' </summary>
        Public Class ChunkBinary
            Inherits ChunkValue

            ''' <summary>
            ''' Raw bytes of the chunk, returned unchanged by Data().
            ''' </summary>
            Private _BinData As Binary

            Public Overridable Property BinData As Binary
                Get
                    Return _BinData
                End Get
                Set(value As Binary)
                    _BinData = value
                End Set
            End Property

            Public Overrides Function Data() As Binary

                Return _BinData

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                ' Writes a single line prefixed "Bin", with the bytes rendered by HexCode using 20
                ' as its second argument.
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Bin" & KeyValueSeparator & HexCode(_BinData, 20))
                ' AppendLine ends the text with a line break; taking everything except the last
                ' two characters returns the line without that break.
                Return sb.ToString(0, sb.Length - 2)

            End Function

        End Class

        ''' <summary>
        ''' Chunk containing texts.
        ''' </summary>
        Public Class ChunkTextValue
            Inherits ChunkValue

            ''' <summary>
            ''' Keyword of the text chunk, shared with the compressed and international subclasses,
            ''' which fill it directly in their constructors.
            ''' </summary>
            Protected _Name As String
            Protected _Value As String

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Expects the keyword as a NUL-terminated Latin1 string at offset 0, followed by the
            ''' text.
            ''' </summary>
            Public Sub New(ByVal b As Binary)

                b.CodePageNumber = Latin1
                _Name = b.getASCIIZ(0, 0)
                ' The text starts one byte past the keyword so the NUL terminator is skipped; for
                ' a 5-character keyword the text begins at offset 6. The -1 is passed as the
                ' length argument.
                _Value = b.getString(_Name.Length + 1, -1)

            End Sub

            Public Sub New(ByVal Name As String, ByVal Text As String)

                _Name = Name
                _Value = Text

            End Sub

            Public Overridable Property Name As String
                Get
                    Return _Name
                End Get
                Set(value As String)

                    ' A Nothing value is ignored, so the previous keyword is kept.
                    If value Is Nothing Then
                        Return
                    End If
                    ' Keywords are capped at 79 characters, the PNG keyword limit; a 90-character
                    ' name keeps only its first 79 characters.
                    If value.Length > 79 Then
                        value = value.Substring(0, 79)
                    End If
                    _Name = value

                End Set
            End Property

            Public Overridable Property Value As String
                Get

                    Try
                        ' Vertical-tab characters (ChrW(11)) are removed from the stored text
                        ' before it is returned.
                        Return _Value.Replace(ChrW(11), "")
                    Catch e As System.NullReferenceException
                        Return Nothing
                    End Try

                End Get
                Set(value As String)

                    _Value = value.Replace("", ChrW(11)).Replace(Chr(13), Chr(10))

                End Set
            End Property

            Public Overrides Function Data() As Binary

                ' Sub-chunk "tEXt" - Textual data that are ill suited to store in the Header or Exif chunks'
                Dim b As New Binary(Nothing, "tEXt", "", BinaryCharSet.Default, Latin1)
                ' Keyword and text are joined with a Chr(1) between them and added to a Binary of
                ' chunk type "tEXt" that uses the Latin1 code page.
                b.Add(_Name & Chr(1) & _Value)
                Return b

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                ' Reads through the Value property, so vertical tabs are already stripped here.
                Dim s As String = Value
                If String.IsNullOrEmpty(s) Then
                    s = ""
                ElseIf s.Length > 100 Then
                    s = s.Substring(0, 97) & "..."
                End If
                ' The keyword is followed by ";" and the separator; the text goes through
                ' MakeBinaryReadable with the same indent settings.
                sb.AppendLine(Indent(IndentNumber, IndentString) & _Name & ";" & KeyValueSeparator & MakeBinaryReadable(s, IndentNumber, IndentString, KeyValueSeparator, False))

                Return sb.ToString(0, sb.Length - 2)

            End Function

        End Class

        ''' <summary>
        ''' Compressed text using the ZLibNet implementation of the Deflate/Inflate compression algorithm.
        ''' </summary>
        Public Class ChunkNetCompressedTextValue
            Inherits ChunkTextValue

            ''' <summary>
            ''' Compression method byte read from the chunk and written back by Data().
            ''' </summary>
            Private _CompressionMethod As Byte

            Public Sub New()
            End Sub

            Public Sub New(ByVal Name As String, ByVal Text As String)

                _Name = Name
                _Value = Text

            End Sub

            ''' <summary>
            ''' Chunk layout: NUL-terminated keyword, one compression-method byte, then the zlib
            ''' stream up to the end of the chunk.
            ''' </summary>
            Public Sub New(ByVal b As Binary)

                b.CodePageNumber = Latin1
                _Name = b.getASCIIZ(0, 0)

                ' Get compression method. The method byte values 0 through 6 are reserved for future standardization, value 7 through 255 are reserved for private use.
                ' Method byte = 0 is DEFLATE compression with default (extended) PNG compression parameters.
                Dim i As Integer = Name.Length + 1
                ' The method byte sits right after the keyword's terminator; for the keyword
                ' "Comment" (7 characters) it is at offset 8 and the compressed data starts at
                ' offset 9.
                _CompressionMethod = b.getByte(i)
                Try
                    Using ms As New IO.MemoryStream(b.getByteArray(i + 1, -1))
                        Using ms2 As New IO.MemoryStream()
                            Using z As New ZLibStream(ms, CompressionMode.Decompress)

                                ' Decompress data
                                Dim Buffer(&H1000 - 1) As Byte
                                Dim ByteCount As Integer = Buffer.Length
                                ' Inflates in 4096-byte blocks and stops at the first read that
                                ' returns fewer bytes than the buffer holds.
                                Do
                                    Dim i2 As Integer = z.Read(Buffer, 0, ByteCount)
                                    ms2.Write(Buffer, 0, i2)
                                    If i2 < ByteCount Then
                                        Exit Do
                                    End If
                                Loop
                                ms2.Flush()
                                ' The inflated bytes are decoded as Latin1 and assigned through
                                ' the Value property setter.
                                Value = System.Text.Encoding.GetEncoding(Latin1).GetString(ms2.ToArray)
                                ' Any text after the first NUL character is dropped from the
                                ' stored value.
                                Dim iTerminator As Integer = _Value.IndexOf(Chr(0))
                                If iTerminator >= 0 Then
                                    _Value = _Value.Substring(0, iTerminator)
                                End If

                            End Using
                            ms.Close()
                            ms2.Close()
                        End Using
                    End Using
                Catch e As ZLibException
                End Try

            End Sub

            Public Overridable Property CompressionMethod As Byte
                Get
                    Return _CompressionMethod
                End Get
                Set(value As Byte)
                    _CompressionMethod = value
                End Set
            End Property

            Public Overrides Function Data() As Binary

                ' Sub-chunk "zTXt" - Compressed textual data that are ill suited to store in the Header or Exif chunks'
                Dim b As New Binary(_Name & Chr(1) & Chr(_CompressionMethod), "tEXt", "", BinaryCharSet.CodePage, Latin1)
                Try
                    ' The text is encoded as UTF-8 before it is deflated.
                    Using ms As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(_Value))
                        Using ms2 As New IO.MemoryStream()
                            ' ZLibStream writes its output into ms2 at CompressionLevel.Level0.
                            Using z As New ZLibStream(ms2, CompressionMode.Compress, CompressionLevel.Level0)

                                Dim Buffer(&H1000 - 1) As Byte
                                Dim ByteCount As Integer = Buffer.Length
                                ' Copies the UTF-8 bytes into the compressor in 4096-byte blocks
                                ' until a read comes back short.
                                Do
                                    Dim i As Integer = ms.Read(Buffer, 0, ByteCount)
                                    z.Write(Buffer, 0, i)
                                    If i < ByteCount Then
                                        Exit Do
                                    End If
                                Loop

                            End Using
                            ' ms2 is read only after the ZLibStream's Using block has closed it,
                            ' so everything the stream wrote is in the array that is appended
                            ' after the header bytes.
                            b.Add(ms2.ToArray)
                            ms.Close()
                            ms2.Close()
                        End Using
                    End Using
                Catch e As ZLibException
                End Try
                Return b

            End Function

        End Class

        ''' <summary>
        ''' Compressed text using the ZLibNet implementation of the Deflate/Inflate compression algorithm.
        ''' </summary>
        Public Class ChunkCompressedTextValue
            Inherits ChunkTextValue

            ''' <summary>
            ''' Compression method byte read from the chunk and written back by Data().
            ''' </summary>
            Private _CompressionMethod As Byte

            Public Sub New()
            End Sub

            Public Sub New(ByVal Name As String, ByVal Text As String)

                _Name = Name
                _Value = Text

            End Sub

            ''' <summary>
            ''' Same layout and parsing as the other compressed-text class, except that the inflated
            ''' text is not cut at a NUL character.
            ''' </summary>
            Public Sub New(ByVal b As Binary)

                b.CodePageNumber = Latin1
                _Name = b.getASCIIZ(0, 0)

                ' Get compression method. The method byte values 0 through 6 are reserved for future standardization, value 7 through 255 are reserved for private use.
                ' Method byte = 0 is DEFLATE compression with default (extended) PNG compression parameters.
                Dim i As Integer = Name.Length + 1
                ' Offset of the method byte is the keyword length plus one, after the keyword's
                ' terminator.
                _CompressionMethod = b.getByte(i)
                Try
                    Using ms As New IO.MemoryStream(b.getByteArray(i + 1, -1))
                        Using ms2 As New IO.MemoryStream()
                            Using z As New ZLibStream(ms, CompressionMode.Decompress)

                                ' Decompress data
                                Dim Buffer(&H1000 - 1) As Byte
                                Dim ByteCount As Integer = Buffer.Length
                                ' Inflates in 4096-byte blocks and stops at the first short read.
                                Do
                                    Dim i2 As Integer = z.Read(Buffer, 0, ByteCount)
                                    ms2.Write(Buffer, 0, i2)
                                    If i2 < ByteCount Then
                                        Exit Do
                                    End If
                                Loop
                                ms2.Flush()
                                ' The inflated bytes are decoded as Latin1 and assigned through
                                ' the Value property setter.
                                Value = System.Text.Encoding.GetEncoding(Latin1).GetString(ms2.ToArray)

                            End Using
                            ms.Close()
                            ms2.Close()
                        End Using
                    End Using
                Catch e As ZLibException
                End Try

            End Sub

            Public Overridable Property CompressionMethod As Byte
                Get
                    Return _CompressionMethod
                End Get
                Set(value As Byte)
                    _CompressionMethod = value
                End Set
            End Property

            Public Overrides Function Data() As Binary

                ' Sub-chunk "zTXt" - Compressed textual data that are ill suited to store in Header or Exif chunks'
                Dim b As New Binary(_Name & Chr(1) & Chr(_CompressionMethod), "tEXt", "", BinaryCharSet.CodePage, Latin1)
                Try
                    ' The text is encoded as UTF-8 and then deflated at Level0 into ms2.
                    Using ms As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(_Value))
                        Using ms2 As New IO.MemoryStream()
                            Using z As New ZLibStream(ms2, CompressionMode.Compress, CompressionLevel.Level0)

                                Dim Buffer(&H1000 - 1) As Byte
                                Dim ByteCount As Integer = Buffer.Length
                                Do
                                    Dim i As Integer = ms.Read(Buffer, 0, ByteCount)
                                    z.Write(Buffer, 0, i)
                                    If i < ByteCount Then
                                        Exit Do
                                    End If
                                Loop

                            End Using
                            ' Appended after the compressor has been closed by the end of its
                            ' Using block.
                            b.Add(ms2.ToArray)
                            ms.Close()
                            ms2.Close()
                        End Using
                    End Using
                Catch e As ZLibException
                End Try
                ' Without the compressed bytes if a ZLibException occurred.
                Return b

            End Function

        End Class

        ''' <summary>
        ''' International text chunk that adds a language tag, a translated keyword and a
        ''' compression flag to the compressed-text fields.
        ''' </summary>
        Public Class ChunkTextInternationalValue
            Inherits ChunkCompressedTextValue

            Private _Language As String
            Private _LocalName As String
            ''' <summary>
            ''' Decides both how the constructor reads the value and how Data() writes it.
            ''' </summary>
            Private _IsCompressed As Boolean

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Layout: keyword NUL, compression flag byte, method byte, language NUL, translated
            ''' keyword NUL (UTF-8), then the text. For keyword "Title" and language "en", the flag
            ''' is at 6, the method at 7, the language at 8 and the translated keyword at 11.
            ''' </summary>
            Public Sub New(ByVal b As Binary)

                b.CodePageNumber = Latin1
                _Name = b.getASCIIZ(0, 0)

                ' Is compressed'
                Dim i As Integer = Name.Length + 1
                ' Any non-zero flag byte counts as compressed.
                IsCompressed = b.getByte(i) > 0

                ' Compression method'
                i += 1
                CompressionMethod = b.getByte(i)

                ' Language'
                i += 1
                _Language = b.getASCIIZ(i, 0)

                ' Translated name'
                i += _Language.Length + 1
                ' Only the translated keyword and the text after it are read as UTF-8; the keyword
                ' and language before them are read as Latin1.
                b.CharSet = BinaryCharSet.UTF8
                _LocalName = b.getASCIIZ(i, 0)

                ' Value'
                i += _LocalName.Length + 1
                Select Case IsCompressed
                    Case False
                        ' Uncompressed text is read up to the next NUL with the UTF-8 charset.
                        _Value = b.getASCIIZ(i, 0)
                    Case True
                        ' Compressed text runs from the current offset to the end of the chunk.
                        ' This constructor has no Try, so a ZLibException from inflating reaches
                        ' the caller.
                        Using ms As New IO.MemoryStream(b.getByteArray(i, -1))
                            Using ms2 As New IO.MemoryStream()
                                Using z As New ZLibStream(ms, CompressionMode.Decompress)

                                    ' Decompress data
                                    Dim Buffer(&H1000 - 1) As Byte
                                    Dim ByteCount As Integer = Buffer.Length
                                    Do
                                        Dim i2 As Integer = z.Read(Buffer, 0, ByteCount)
                                        ms2.Write(Buffer, 0, i2)
                                        If i2 < ByteCount Then
                                            Exit Do
                                        End If
                                    Loop
                                    ms2.Flush()
                                    ' Inflated bytes are decoded as UTF-8 and stored directly in
                                    ' _Value, bypassing the Value setter.
                                    _Value = System.Text.Encoding.UTF8.GetString(ms2.ToArray)

                                End Using
                                ms.Close()
                                ms2.Close()
                            End Using
                        End Using
                End Select

            End Sub

            ''' <summary>
            ''' The language this string has been translated into. It is written in the form of an IANA language tag as specified in RFC 5646.
            ''' </summary>
            ''' <returns></returns>
            Public Overridable Property Language As String
                Get
                    Return _Language
                End Get
                Set(value As String)
                    _Language = value
                End Set
            End Property

            ''' <summary>
            ''' This is the keyword as the field will be displayed to the user, in the language used in the RecordLanguage field.
            ''' </summary>
            ''' <returns></returns>
            Public Overridable Property LocalName As String
                Get
                    Return _LocalName
                End Get
                Set(value As String)
                    _LocalName = value
                End Set
            End Property

            Public Overridable Property IsCompressed As Boolean
                Get
                    Return _IsCompressed
                End Get
                Set(value As Boolean)
                    _IsCompressed = value
                End Set
            End Property

            Public Overrides Function Data() As Binary

                ' Sub-chunk "iTXt" - International textual data'
                Dim b As New Binary(Nothing, "tEXt", "", BinaryCharSet.CodePage, Latin1)
                ' -_IsCompressed And 1 turns the Boolean into a flag byte: True is -1 in Visual
                ' Basic, so -True is 1 and 1 And 1 gives 1, while False gives 0. The Chr(1) after
                ' the language comes before the switch to UTF-8.
                b.Add(_Name & Chr(1) & Chr(-_IsCompressed And 1) & _
                      Chr(CompressionMethod) & _Language & Chr(1))
                ' From here on, strings are added as UTF-8, starting with the translated keyword.
                b.CharSet = BinaryCharSet.UTF8
                b.Add(_LocalName & Chr(1))

                Select Case IsCompressed
                    Case True
                        Try
                            ' If the text contains "Â", its bytes come from the system default
                            ' encoding; otherwise it is encoded as UTF-8. IIf evaluates both
                            ' encodings before choosing one.
                            Using ms As New IO.MemoryStream(CType(IIf(_Value.Contains("Â"), System.Text.Encoding.Default.GetBytes(_Value), CObj(System.Text.Encoding.UTF8.GetBytes(_Value))), Byte()))
                                Using ms2 As New IO.MemoryStream()
                                    Using z As New ZLibStream(ms2, CompressionMode.Compress, CompressionLevel.Level0)

                                        Dim Buffer(&H1000 - 1) As Byte
                                        Dim ByteCount As Integer = Buffer.Length
                                        ' Copies the bytes into the compressor in 4096-byte blocks
                                        ' until a read comes back short.
                                        Do
                                            Dim i As Integer = ms.Read(Buffer, 0, ByteCount)
                                            z.Write(Buffer, 0, i)
                                            If i < ByteCount Then
                                                Exit Do
                                            End If
                                        Loop

                                    End Using
                                    ' Appended after the compressor has been closed, following the
                                    ' header and translated-keyword bytes.
                                    b.Add(ms2.ToArray)
                                    ms.Close()
                                    ms2.Close()
                                End Using
                            End Using
                        Catch e As ZLibException
                        End Try
                    Case False
                        ' Uncompressed text is added as it is, under the UTF-8 charset set above.
                        b.Add(_Value)
                End Select

                Return b

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Language" & KeyValueSeparator & Language)
                sb.AppendLine(Indent(IndentNumber, IndentString) & "LocalName" & KeyValueSeparator & LocalName)
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Compression" & KeyValueSeparator & If(IsCompressed, "True", "False"))
                ' The base output is the ChunkTextValue rendering (keyword and shortened text),
                ' added after the three international fields.
                sb.AppendLine(MyBase.Structure(IndentNumber, IndentString, KeyValueSeparator))

                ' Drops the line break that follows the last line.
                Return sb.ToString(0, sb.Length - 2)

            End Function

        End Class

        ''' <summary>
        ''' Chunk header (IHDR) information.
        ''' </summary>
        Public Class ChunkHeader
            Inherits ChunkValue

            ''' <summary>
            ''' Pixel dimensions read from the first eight bytes of the IHDR data.
            ''' </summary>
            Protected _Size As Size
            Protected _BitDepth As Byte
            Protected _ColorType As eColorType
            Protected _CompressionMethod As Byte
            Protected _FilterMethod As Byte
            Protected _Interlaced As Boolean

            ''' <summary>
            ''' Reads the fixed 13-byte IHDR layout: width at 0, height at 4, then single bytes for
            ''' bit depth (8), colour type (9), compression (10), filter (11) and interlace (12).
            ''' </summary>
            Public Sub New(ByVal hd As Binary)

                ' With no data, every field keeps its default of zero, False or GrayScale.
                If hd Is Nothing Then Return
                _Size.Width = hd.getInteger(0)
                _Size.Height = hd.getInteger(4)
                _BitDepth = hd.getByte(8)
                _ColorType = CType(hd.getByte(9), eColorType)
                _CompressionMethod = hd.getByte(10)
                _FilterMethod = hd.getByte(11)
                ' Any non-zero interlace byte counts as interlaced.
                _Interlaced = hd.getByte(12) > 0

            End Sub

            ''' <summary>
            ''' Width in pixels
            ''' </summary>
            ''' <returns></returns>
            Public Overridable ReadOnly Property Width As Integer
                Get
                    Return _Size.Width
                End Get
            End Property

            ''' <summary>
            ''' Height in pixels.
            ''' </summary>
            ''' <returns></returns>
            Public Overridable ReadOnly Property Height As Integer
                Get
                    Return _Size.Height
                End Get
            End Property

            ''' <summary>
            ''' Size in pixels
            ''' </summary>
            ''' <returns></returns>
            Public Overridable ReadOnly Property Size As Size
                Get
                    Return _Size
                End Get
            End Property

            ''' <summary>
            ''' Number of bits per channel.
            ''' </summary>
            ''' <returns></returns>
            Public Overridable ReadOnly Property BitDepth As Integer
                Get
                    Return _BitDepth
                End Get
            End Property

            Public Overridable ReadOnly Property ColorType As eColorType
                Get
                    Return _ColorType
                End Get
            End Property

            Public Overridable ReadOnly Property CompressionMethod As Integer
                Get
                    Return _CompressionMethod
                End Get
            End Property

            Public Overridable ReadOnly Property FilterMethod As Integer
                Get
                    Return _FilterMethod
                End Get
            End Property

            Public Overridable ReadOnly Property Interlaced As Boolean
                Get
                    Return _Interlaced
                End Get
            End Property

            ''' <summary>
            ''' Colour type codes defined by the PNG standard; 1 and 5 are not valid values.
            ''' </summary>
            Public Enum eColorType As Byte
                GrayScale = 0
                RGB = 2
                Palette = 3
                GrayScaleAlpha = 4
                RGBAlpha = 6
            End Enum

            Public Overrides Function ToString() As String

                ' The format arguments are listed in the order width, height, colour type, bit
                ' depth, interlace flag.
                Return String.Format("{0} x {1} ; {2} bits/channel ; {3} ; interlaced {4}", New Object() {_Size.Width, _Size.Height, _ColorType.ToString, _BitDepth.ToString, _Interlaced})

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                ' Width and height go on one line, joined by "y".
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Width" & KeyValueSeparator & _Size.Width & "y" & _Size.Height)
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Bit Depth" & KeyValueSeparator & _BitDepth)
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Color Type" & KeyValueSeparator & _ColorType.ToString)
                sb.AppendLine(Indent(IndentNumber, IndentString) & "Interlaced" & KeyValueSeparator & If(_Interlaced, "True", "False"))

                Return sb.ToString(0, sb.Length - 2)

            End Function

            Public Overrides Function Data() As Binary

                ' Chunk type = "IHDR"
                Dim b As New Binary(New Byte(12) {}, "IHDR", "", BinaryCharSet.Default, -1)

                ' Width'
                b.setInteger(0, _Size.Width)

                ' Height'
                b.setInteger(4, _Size.Height)

                ' Bit depth'
                b.setByte(8, _BitDepth)

                ' Colour type'
                b.setByte(9, _ColorType)

                ' Compression method'
                b.setByte(10, _CompressionMethod)

                ' Filter method'
                b.setByte(11, _FilterMethod)

                ' Interlace method'
                b.setByte(12, CByte(-_Interlaced And 1))

                Return b

            End Function

        End Class

        ''' <summary>
        ''' Shared base for palette-style chunks: it keeps the raw palette bytes and leaves how
        ''' entries are counted and resized to subclasses.
        ''' </summary>
        Public MustInherit Class ChunkPaletteMaster
            Inherits ChunkValue

            ''' <summary>
            ''' Raw palette bytes; each subclass decides how many bytes make one entry.
            ''' </summary>
            Protected _Palette() As Byte

            Protected Sub New()
                ' Starts as an empty array rather than Nothing, so IsEmpty, Data and Count can use
                ' Length without a null check.
                _Palette = {}
            End Sub

            Public MustOverride Function Count() As Integer

            Public MustOverride Function Resize(Size As Integer) As Boolean

            Public Overridable Function IsEmpty() As Boolean

                Return _Palette.Length = 0

            End Function

            Public Overrides Function Data() As Binary

                ' The bytes are wrapped without copying into a Binary of chunk type "PLTE".
                Return New Binary(_Palette, "PLTE", "", BinaryCharSet.Default, -1)

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                ' One line with no line break, giving the entry count from the subclass.
                sb.Append(Indent(IndentNumber, IndentString) & "Palette (Total Index)" & KeyValueSeparator & Count)
                Return sb.ToString

            End Function

        End Class

        ''' <summary>
        ''' Chunk palette (PLTE) information.
        ''' </summary>
        Public Class ChunkPalette
            Inherits ChunkPaletteMaster

            Public Sub New()
            End Sub

            Public Sub New(ByVal plte As Binary)

                ' Takes the chunk bytes as RGB triples in order.
                _Palette = plte.toArray

            End Sub

            Public Overrides Function Count() As Integer

                ' Three bytes per entry, using integer division: 10 bytes give 3 entries and the
                ' last byte is not counted.
                Return _Palette.Length \ 3

            End Function

            Default Public Property GetColor(ByVal Index As Integer) As Color
                Get
                    Try
                        ' Entry n starts at byte n*3; entry 2 covers bytes 6, 7 and 8 as red,
                        ' green and blue.
                        Index *= 3
                        Return Color.FromArgb(CInt(_Palette(Index)), CInt(_Palette(Index + 1)), _Palette(Index + 2))
                    Catch ex As IndexOutOfRangeException
                        ' An index past the end, or a negative one, gives Color.Empty instead of
                        ' an exception.
                        Return Color.Empty
                    End Try
                End Get
                Set(value As Color)
                    ' The setter has no range check, so an index outside the palette throws
                    ' IndexOutOfRangeException.
                    Index *= 3
                    _Palette(Index) = value.R
                    _Palette(Index + 1) = value.G
                    _Palette(Index + 2) = value.B
                End Set
            End Property

            Public Overridable Function AddColor(ByVal c As Color) As Integer

                Dim i As Integer = _Palette.Length
                ' The upper bound grows by two, so the array gains three bytes: 6 bytes become 9.
                ReDim Preserve _Palette(_Palette.Length + 2)
                _Palette(i) = c.R
                _Palette(i + 1) = c.G
                _Palette(i + 2) = c.B

                ' Returns the new entry's index: with 6 bytes already present, i is 6 and the
                ' result is 2.
                Return i \ 3

            End Function

            Public Overrides Function Resize(Size As Integer) As Boolean

                Try
                    ' Sets the upper bound to Size*3-1, so Size 0 gives an empty array and Size 4
                    ' gives 12 bytes; growing pads with zero bytes and shrinking drops the
                    ' trailing entries.
                    ReDim Preserve _Palette(Size * 3 - 1)
                    Return True
                Catch
                    Return False
                End Try

            End Function

            Public Overrides Function [Structure](Optional ByVal IndentNumber As Integer = 0, Optional ByVal IndentString As String = vbTab, Optional ByVal KeyValueSeparator As Char = " "c) As String

                Dim sb As New System.Text.StringBuilder()
                sb.AppendLine(MyBase.Structure(IndentNumber, IndentString, KeyValueSeparator))
                sb.Append(Indent(IndentNumber, IndentString) & "Palette" & KeyValueSeparator)

                ' Prints each entry as "(r-g-b), ", stepping through the array three bytes at a
                ' time.
                For i As Integer = 0 To _Palette.GetUpperBound(0) Step 3
                    sb.Append("(" & _Palette(i).ToString & "-" & _Palette(i + 1).ToString & "-" & _Palette(i + 2).ToString & "), ")
                Next i
                ' Removes the last ", " only when at least one entry was printed.
                If _Palette.Length > 0 Then
                    sb.Length -= 2
                End If
                sb.AppendLine()
                ' The AppendLine before this adds a line break that is removed here, so the text
                ' ends without one.
                Return sb.ToString(0, sb.Length - 2)

            End Function

        End Class

        ''' <summary>
        ''' Chunk Transparency Palette (tRNS)
        ''' </summary>
        Partial Public Class ChunkPaletteTransparency
            Inherits ChunkPaletteMaster

            Protected _Convert As MConvert

            Public Sub New()
                ' A transparency palette always starts with the colour type set to Palette.
                _ColorType = ChunkHeader.eColorType.Palette
            End Sub

        End Class

    End Class

End Namespace
