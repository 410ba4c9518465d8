' Decodes an ICC colour profile held in a Binary buffer into a header and a list of typed tags,
' and can print both as an indented text tree. The constructor switches the buffer to big-endian,
' builds the Header from the first 128 bytes, then ReadTags walks the tag table that follows. For
' each entry it calls InterPretICCTagData, which dispatches on the tag's four-character type
' signature and appends description/value pairs (or a curve bitmap) to that tag. Shared helpers
' turn the profile's fixed-point, XYZ, Lab and date encodings into Double and Date values.
' Structure reads the parsed header and tags afterwards, so it needs a constructor that received
' data.
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace RenraRia.Picture.ColorProfile

    ''' <summary>
    ''' Holds one parsed profile: the header, the tags in table order, and a flag saying whether
    ''' parsing ran to the end.
    ''' </summary>
    Public Class ICC

        ' Source
        ' http://www.color.org/specification/ICC.1-2001-04.pdf

        Protected _Init As Boolean = False
        ''' <summary>
        ''' Stays Nothing when the constructor is given Nothing, and Structure dereferences it
        ''' without a check.
        ''' </summary>
        Protected _Header As Header
        ''' <summary>
        ''' ReadTags appends to this list and never clears it, so calling ReadTags again on the same
        ''' instance adds a second copy of every tag.
        ''' </summary>
        Protected _Tags As New List(Of TagStructure)

        ''' <summary>
        ''' With Nothing the constructor returns early, leaving Init False, Header Nothing and Tags
        ''' empty.
        ''' </summary>
        Public Sub New(Data As Binary)
            ' Header
            Dim BO As String

            If Data Is Nothing Then
                Exit Sub
            End If

            ' The caller's byte order is saved so it can be put back once parsing is done.
            BO = Data.ByteOrder

            ' An ICC profile is big-endian throughout.
            If BO <> "MM" Then
                Data.ByteOrder = "MM"
            End If

            ' The header is always the first 128 bytes of the profile, and it is built after the
            ' byte-order switch so its multi-byte fields are read big-endian.
            _Header = New Header(Data.getSubBinary(0, 128, "", ""))

            ' The tag table starts straight after the header, so it must be read with the same
            ' big-endian setting.
            ReadTags(Data)

            ' Restores the caller's byte order so the shared buffer is left as it was received.
            If BO <> "MM" Then
                Data.ByteOrder = BO
            End If

            ' Init becomes True only after both the header and the tag table have been processed.
            _Init = True

        End Sub

        ''' <summary>
        ''' The tag table is a 4-byte count at offset 128 followed by 12-byte entries from offset
        ''' 132: signature, data offset and data length. At least 132 bytes are required, or nothing
        ''' is read. For example, a count of 3 puts the entries at 132, 144 and 156.
        ''' </summary>
        Public Sub ReadTags(Data As Binary)

            If Data Is Nothing Then
                Exit Sub
            End If

            If Data.Count < 132 Then
                Exit Sub
            End If

            ' A count of zero or less means the loop body never runs.
            Dim Count As Integer = Data.getInteger(128)
            Dim Tag As TagStructure
            Dim i As Integer, o As Integer = 132

            For i = 0 To Count - 1

                Tag = New TagStructure
                ' The tag is added before its payload is decoded, so a tag whose data fails still
                ' appears with its name, offset and length. Any values added before the failure
                ' are kept.
                _Tags.Add(Tag)

                With Tag
                    .Name = New ICCTag(Data.getASCIIZ(o, 4))
                    .DataOffset = Data.getInteger(o + 4)
                    .DataLength = Data.getInteger(o + 8)
                    o += 12
                End With

                ' Each tag's payload is decoded in its own try block, so one malformed tag does
                ' not stop the tags after it.
                Try
                    InterPretICCTagData(Tag, Data)

                Catch ex As Exception

                End Try

                ' Find end of Tag
                If o > Data.Count Then
                    ' Stops once the next entry offset passes the end of the buffer. The check
                    ' runs after an entry has been read, so the last entry read may lie partly
                    ' past the end.
                    Exit For
                End If

            Next

        End Sub

        ''' <summary>
        ''' Every tag payload starts with a 4-byte type signature and 4 bytes that are skipped, so
        ''' each case reads its fields from DataOffset + 8 onward. Offsets stay absolute positions
        ''' in the whole buffer. An exception thrown in any case reaches the catch in ReadTags.
        ''' </summary>
        Public Sub InterPretICCTagData(Tag As TagStructure, Data As Binary)
            Dim c As Integer
            ' The end of the payload is computed in Long so a large offset plus length cannot
            ' overflow Integer, then clipped to the buffer size. For example, offset 200, length
            ' 100 and a 250-byte buffer give 250. The array-style cases loop up to this bound.
            Dim DataEnd As Integer = CInt(Math.Min(CLng(Tag.DataOffset) + Tag.DataLength, CLng(Data.Count)))

            ' The type is read first because every branch below is chosen by its name.
            Tag.Type = New ICCTagType(Data.getASCIIZ(Tag.DataOffset, 4))

            Select Case Tag.Type.Name
                ' A channel count is read as an unsigned short at +8 and the next unsigned short
                ' at +10 is used to index a five-entry array. Any value outside 0 to 4 throws, and
                ' only the count entry is kept for this tag.
                Case ICCTagType.chrm
                    ' Number of channels, colorant type and the x,y coordinates of each channel
                    c = Data.getUShort(Tag.DataOffset + 8)
                    Tag.Value.Add(New ICCData With {.Description = "Value Count", .Value = c})

                    Dim ColorantTypes() As String = {"", "", "", "", "Intel order i386"}
                    Tag.Value.Add(New ICCData With {.Description = "Byte Order", .Value = ColorantTypes(Data.getUShort(Tag.DataOffset + 10))})

                    ' Each channel contributes two u16Fixed16 values, 8 bytes in all, so with 3
                    ' channels the pairs start at +12, +20 and +28.
                    Dim o As Integer = Tag.DataOffset + 12
                    For i = 0 To c - 1
                        Tag.Value.Add(New ICCData With {.Description = $"X Position ({i + 1})", .Value = $"{Getu16Fixed16Number(Data, o)},{Getu16Fixed16Number(Data, o + 4)}"})
                        o += 8
                    Next

                Case ICCTagType.clro
                    ' Colorant order
                    c = Data.getUShort(Tag.DataOffset + 8)
                    Tag.Value.Add(New ICCData With {.Description = "Value Count", .Value = c})

                    Dim o As Integer = Tag.DataOffset + 12
                    For i = 0 To c - 1
                        Tag.Value.Add(New ICCData With {.Description = $"Value {i + 1}", .Value = Data.getByte(o)})
                        o += 1
                    Next

                Case ICCTagType.clrt
                    ' Colorant table: name and PCS values of each colorant
                    c = Data.getUShort(Tag.DataOffset + 8)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = c})

                    ' Each entry is 38 bytes: a 32-byte name, then three unsigned shorts. For
                    ' example, entry 2 starts at +12 + 38 = +50.
                    Dim o As Integer = Tag.DataOffset + 12
                    For i = 0 To c - 1
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Data.getASCIIZ(o, 32)})
                        o += 32
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = $"{Data.getUShort(o)},{Data.getUShort(o + 2)},{Data.getUShort(o + 4)}"})
                        o += 6
                    Next

                Case ICCTagType.curv
                    ' Curve: identity, gamma or a table of points drawn as a small graph
                    Dim Count As Integer = Data.getInteger(Tag.DataOffset + 8)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Count.ToString})

                    Dim o As Integer = Tag.DataOffset + 12

                    Select Case Count
                        Case 0
                            Tag.Value.Add(New ICCData With {.Description = "", .Value = ""})
                            Exit Sub
                        Case 1
                            Tag.Value.Add(New ICCData With {.Description = "", .Value = Getu8Fixed8Number(Data, o).ToString()})
                            Exit Sub
                    End Select

                    ' The table is read only if the buffer can hold Count two-byte points from the
                    ' table start. Otherwise the tag keeps only the count and no array is
                    ' allocated.
                    If Count > MaxEntries(Data, o, 2) Then
                        Exit Sub
                    End If

                    Dim Points(Count - 1) As Single
                    For i = 0 To Count - 1
                        Points(i) = Data.getUShort(o)
                        o += 2
                    Next

                    ' Scales the points so the last one maps to 100, the height of the graph. For
                    ' example, a last point of 65535 gives a scale of about 0.001526, and a point
                    ' of 32768 becomes about 50.
                    Dim Scale As Single = 100.0F / Points(Count - 1)
                    For i = 0 To Count - 1
                        Points(i) *= Scale
                    Next

                    ' The curve is drawn on a 100 × 100 bitmap, one unit per scaled percent.
                    Dim Graph As New Bitmap(100, 100, PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(Graph)
                        g.Clear(Color.White)

                        Using GridPen As New Pen(Color.FromArgb(225, 225, 225))
                            ' Light grey grid lines are drawn every 10 pixels.
                            For n = 0 To 99 Step 10
                                g.DrawLine(GridPen, 0, n, Count, n)
                                g.DrawLine(GridPen, n, 0, n, Count)
                            Next
                        End Using

                        ' The red diagonal from bottom-left to top-right is the straight-line
                        ' reference the curve is compared against.
                        g.DrawLine(Pens.Red, 0, 100, 100, 0)

                        ' The horizontal step spreads the points over the width. For example, 256
                        ' points give a step of about 0.39 pixels.
                        Dim StepX As Single = CSng(100 / Count)
                        Dim X As Single = 0
                        g.PixelOffsetMode = PixelOffsetMode.HighQuality
                        g.CompositingQuality = CompositingQuality.HighQuality

                        For i = 0 To Count - 2
                            ' The y values are subtracted from 100 because bitmap rows grow
                            ' downward, so higher curve values appear higher on the graph.
                            g.DrawLine(Pens.Green, X, 100 - Points(i), X + StepX, 100 - Points(i + 1))
                            X += StepX
                        Next

                        g.DrawRectangle(Pens.Black, New Rectangle(1, 1, 99, 99))
                    End Using

                    ' This entry carries only the image and leaves its text value unset.
                    Tag.Value.Add(New ICCData With {.Description = "", .Image = Graph})

                Case ICCTagType.data
                    ' 0 = ASCII text, 1 = binary data shown as hex dump
                    Dim ColorTable As Integer = Data.getInteger(Tag.DataOffset + 8)

                    Select Case ColorTable
                        Case 0
                            Tag.Value.Add(New ICCData With {.Description = "Value", .Value = Data.getASCIIZ(Tag.DataOffset + 12, Tag.DataLength - 12)})
                            Exit Sub

                        Case 1
                            Dim Lines As New StringBuilder
                            Dim ASCIIHex, Byten As New StringBuilder, CountByte As Integer = 0

                            ' Each output line collects 16 bytes. Each byte is written with a "!"
                            ' after it into one column, and as a character into a second column.
                            For i = Tag.DataOffset + 12 To DataEnd - 13
                                c = Data.getByte(i)
                                Byten.Append(c.ToString("0x") & "!")

                                ' Bytes below 32 or above 192 add nothing to the character column,
                                ' so that column can be shorter than 16 characters.
                                Select Case c
                                    Case Is < 32, Is > 192
                                        ASCIIHex.Append("")
                                    Case Else
                                        ASCIIHex.Append(Chr(c))
                                End Select

                                CountByte += 1

                                If CountByte = 16 Then
                                    CountByte = 0
                                    Lines.AppendLine(Byten.ToString & " | " & ASCIIHex.ToString)
                                    Byten.Length = 0
                                    ASCIIHex.Length = 0
                                End If

                            Next

                            ' Writes out the last, partly filled line. Without this, a dump whose
                            ' length is not a multiple of 16 would lose its tail.
                            If CountByte > 0 Then
                                Lines.AppendLine(Byten.ToString & " | " & ASCIIHex.ToString)
                                Byten.Length = 0
                                ASCIIHex.Length = 0
                            End If

                            Tag.Value.Add(New ICCData With {.Description = "", .Value = Lines.ToString})
                    End Select

                Case ICCTagType.dtim
                    ' Six unsigned shorts at +8 are read as year, month, day, hour, minute and
                    ' second. If the date is invalid, the helper returns the default Date, so the
                    ' text shows that value.
                    Tag.Value.Add(New ICCData With {.Description = "Ticks", .Value = GetDateTimeFromICCDate(Data, Tag.DataOffset + 8).ToString})

                Case ICCTagType.mft2
                    ' The bytes at +8, +9 and +10 are added first. Then come nine s15Fixed16
                    ' values from +12 to +44, written three per entry, and then two unsigned
                    ' shorts at +48 and +50.
                    Dim o As Integer = Tag.DataOffset

                    Dim dH, mH As Integer
                    dH = Data.getByte(o + 8)
                    mH = Data.getByte(o + 9)
                    Tag.Value.Add(New ICCData With {.Description = "Day", .Value = dH.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Mon", .Value = mH.ToString})

                    c = Data.getByte(o + 10)
                    Tag.Value.Add(New ICCData With {.Description = "Year", .Value = c.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 12)},{Gets15Fixed16Number(Data, o + 16)},{Gets15Fixed16Number(Data, o + 20)}"})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 24)},{Gets15Fixed16Number(Data, o + 28)},{Gets15Fixed16Number(Data, o + 32)}"})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 36)},{Gets15Fixed16Number(Data, o + 40)},{Gets15Fixed16Number(Data, o + 44)}"})

                    Dim wC As Integer = Data.getUShort(o + 48)
                    Dim bC As Integer = Data.getUShort(o + 50)

                    Tag.Value.Add(New ICCData With {.Description = "Background Color", .Value = wC.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Black Color", .Value = bC.ToString})

                    ' These three entries are always added with empty values.
                    Tag.Value.Add(New ICCData With {.Description = "ASCII 7-bit comment ", .Value = ""})
                    Tag.Value.Add(New ICCData With {.Description = "Method of measurement", .Value = ""})
                    Tag.Value.Add(New ICCData With {.Description = "Measured color data ", .Value = ""})

                Case ICCTagType.mft1
                    ' Uses the same layout as the case above without the two unsigned shorts at
                    ' +48 and +50. It ends with the same three empty entries.
                    Dim o As Integer = Tag.DataOffset

                    Dim dH, mH As Integer
                    dH = Data.getByte(o + 8)
                    mH = Data.getByte(o + 9)
                    Tag.Value.Add(New ICCData With {.Description = "Day", .Value = dH.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Mon", .Value = mH.ToString})

                    c = Data.getByte(o + 10)
                    Tag.Value.Add(New ICCData With {.Description = "Year", .Value = c.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 12)},{Gets15Fixed16Number(Data, o + 16)},{Gets15Fixed16Number(Data, o + 20)}"})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 24)},{Gets15Fixed16Number(Data, o + 28)},{Gets15Fixed16Number(Data, o + 32)}"})
                    Tag.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(Data, o + 36)},{Gets15Fixed16Number(Data, o + 40)},{Gets15Fixed16Number(Data, o + 44)}"})

                    Tag.Value.Add(New ICCData With {.Description = "ASCII 7-bit comment ", .Value = ""})
                    Tag.Value.Add(New ICCData With {.Description = "Method of measurement", .Value = ""})
                    Tag.Value.Add(New ICCData With {.Description = "Measured color data ", .Value = ""})

                Case ICCTagType.mAB
                    ' Adds the bytes at +8 and +9, then five 32-bit unsigned values from +12 to
                    ' +28 as plain numbers. No label is attached to any of them.
                    Dim o As Integer = Tag.DataOffset

                    Dim dH, mH As Integer
                    dH = Data.getByte(o + 8)
                    mH = Data.getByte(o + 9)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 12).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 16).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 20).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 24).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 28).ToString})

                Case ICCTagType.mBA
                    ' Uses the same fields as the case above: two bytes, then five 32-bit unsigned
                    ' values from +12.
                    Dim o As Integer = Tag.DataOffset

                    Dim dH, mH As Integer
                    dH = Data.getByte(o + 8)
                    mH = Data.getByte(o + 9)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 12).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 16).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 20).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 24).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getUInteger(o + 28).ToString})

                Case ICCTagType.meas
                    ' Reads the bytes at +8 and +9, and then reads the same +8 position as a
                    ' 32-bit index into a three-entry array. An index outside 0 to 2 throws and
                    ' ends this tag's values there.
                    Dim o As Integer = Tag.DataOffset

                    Dim dH, mH As Integer
                    dH = Data.getByte(o + 8)
                    mH = Data.getByte(o + 9)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    Dim Observer() As String = {"", "", ""}
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Observer(Data.getInteger(o + 8))})

                    ' Three s15Fixed16 values at +12 are shown as one comma-separated triple.
                    Dim Values() As Double = GetXYZNumber(Data, o + 12)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = $"{Values(0)},{Values(1)},{Values(2)}"})

                    Dim Geometry() As String = {"", "", ""}
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Geometry(Data.getInteger(o + 24))})

                    Tag.Value.Add(New ICCData With {.Description = "", .Value = $"{Getu16Fixed16Number(Data, o + 28)}"})

                    ' The 32-bit value at +32 indexes this nine-entry array, so only values 0 to 8
                    ' are accepted.
                    Dim MStandard() As String = {"", "Unknown", "ISO Status T Densitometry", "ISO Status E Densitometry", "ISO Status I Densitometry", "DIN (German) Densitometry", "Low-Density Status A", "Low-Density Status M", ""}
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = MStandard(Data.getInteger(o + 32))})

                Case ICCTagType.mluc
                    Dim Unicode, Records As Integer
                    Dim i, o As Integer

                    ' The value at +8 drives the loop, and the value at +12 is only displayed. The
                    ' records are 12 bytes each, starting at +16.
                    Unicode = Data.getInteger(Tag.DataOffset + 8)
                    Records = Data.getInteger(Tag.DataOffset + 12)
                    Tag.Value.Add(New ICCData With {.Description = "Unicode", .Value = Unicode.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "Records", .Value = Records.ToString})

                    o = Tag.DataOffset + 16
                    ' The loop is capped by how many whole 12-byte records fit in the buffer, so a
                    ' huge count cannot run past the end.
                    For i = 0 To Math.Min(Unicode, MaxEntries(Data, o, 12)) - 1
                        ' The tag's start is passed along with the record offset. Each record
                        ' yields a "language,country" description and a text value.
                        Dim Record = New MultiLocalizedUnicodeEntry(Data, o, Tag.DataOffset)
                        Tag.Value.Add(New ICCData With {.Description = Record.Language & "," & Record.Country, .Value = Record.Value})
                        o += 12
                    Next

                Case ICCTagType.mpet
                    ' Multi process elements
                    Dim o As Integer = Tag.DataOffset
                    ' Two unsigned shorts at +8 and +10 and a 32-bit element count at +12 are
                    ' shown. Then an 8-byte position entry for each element follows from +16.
                    Dim InputChannels As Integer = Data.getUShort(o + 8)
                    Dim OutputChannels As Integer = Data.getUShort(o + 10)
                    Dim Elements As Integer = Data.getInteger(o + 12)

                    Tag.Value.Add(New ICCData With {.Description = "", .Value = InputChannels.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = OutputChannels.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Elements.ToString})

                    ' The element count is capped to the number of 8-byte entries that fit in the
                    ' buffer, before the array is sized from it.
                    Elements = Math.Min(Elements, MaxEntries(Data, o + 16, 8))
                    Dim Positions(Elements) As PositionNumber
                    o += 16

                    For i = 0 To Elements - 1
                        ' Both 4-byte fields of an entry are stored in the same member, so the
                        ' later one is what the signature is read from below.
                        Positions(i).Position = Data.getInteger(o)
                        o += 4
                        Positions(i).Position = Data.getInteger(o)
                        o += 4

                        Dim Signature As String = Data.getASCIIZ(Positions(i).Position, 4)
                        ' Each element is shown as its four-character signature, its readable name
                        ' from GetMultiProcessElementName, and the separators written here.
                        Tag.Value.Add(New ICCData With {.Description = "", .Value = Signature & ")" & GetMultiProcessElementName(Signature) & "("})
                    Next

                    o = Tag.DataOffset

                Case ICCTagType.ncl2
                    ' Named colors with PCS and device coordinates
                    Dim o As Integer = Tag.DataOffset
                    ' The count at +12, the number of device coordinates at +16, and two 32-byte
                    ' strings at +20 and +52 are read before the records that start at +84.
                    Dim Count As Integer = Data.getInteger(o + 12)
                    Dim Flags As UInteger = Data.getUInteger(o + 8)

                    ' The low 16 bits and the high 16 bits of the flags are shown separately. The
                    ' high half is masked but not shifted, so &H00010002 shows as 2 and 65536.
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = (Flags And &HFFFFUI).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = (Flags And &HFFFF0000UI).ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Count.ToString})

                    Dim Coordinates As Integer = Data.getInteger(o + 16)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Coordinates.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getASCIIZ(o + 20, 32)})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Data.getASCIIZ(o + 52, 32)})

                    o = Tag.DataOffset + 84
                    ' The coordinate count is capped first because it sets the size of each
                    ' record: 32 name bytes, three 2-byte PCS values and 2 bytes per coordinate.
                    ' For example, 4 coordinates give 46-byte records.
                    Coordinates = Math.Min(Coordinates, MaxEntries(Data, o, 2))
                    Dim Device(Coordinates - 1) As String
                    ' Both arrays are reused for every record. Each record overwrites every slot
                    ' before they are joined.
                    Dim PCS(2) As Double
                    Count = Math.Min(Count, MaxEntries(Data, o, 38 + 2 * Coordinates))

                    For i = 0 To Count - 1
                        Dim ColorName As String = Data.getASCIIZ(o, 32)
                        o += 32

                        For n = 0 To 2
                            PCS(n) = GetPCSLAB(Data, o)
                            o += 2
                        Next

                        For n = 0 To Coordinates - 1
                            Device(n) = Data.getUShort(o).ToString
                            o += 2
                        Next

                        ' The device values are joined with no separator and appended straight
                        ' after the PCS triple.
                        Tag.Value.Add(New ICCData With {.Description = ColorName, .Value = $"{PCS(0)},{PCS(1)},{PCS(2)}" & String.Join("", Device)})
                    Next

                Case ICCTagType.para
                    ' Parametric curve
                    Dim o As Integer = Tag.DataOffset
                    ' The function type at +8 sets how many s15Fixed16 parameters follow from +12:
                    ' 1, 3, 4, 5 or 7 for types 0 to 4. An unknown type gets an empty array, whose
                    ' upper bound of -1 makes the loop add nothing.
                    Dim FunctionType As Integer = Data.getUShort(o + 8)
                    Dim ParameterNames() As String = {"", "", "", "", "", "", ""}
                    Dim Parameters() As Double
                    Dim FunctionText As String

                    Select Case FunctionType
                        Case 0
                            Parameters = New Double(0) {}
                            FunctionText = ""
                        Case 1
                            Parameters = New Double(2) {}
                            FunctionText = ""
                        Case 2
                            Parameters = New Double(3) {}
                            FunctionText = ""
                        Case 3
                            Parameters = New Double(4) {}
                            FunctionText = ""
                        Case 4
                            Parameters = New Double(6) {}
                            FunctionText = ""
                        Case Else
                            Parameters = New Double() {}
                            FunctionText = ""
                    End Select

                    o += 12
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = FunctionText})

                    For i = 0 To Parameters.GetUpperBound(0)
                        Tag.Value.Add(New ICCData With {.Description = $"{ParameterNames(i)}", .Value = Gets15Fixed16Number(Data, o).ToString()})
                        o += 4
                    Next

                Case ICCTagType.pseq
                    ' Profile sequence description
                    Dim o As Integer = Tag.DataOffset
                    ' The entry count is at +8, and the entries follow from +12. Their sizes vary,
                    ' so the cap of 20 bytes per entry only bounds how many could fit.
                    c = Data.getInteger(o + 8)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = c.ToString})
                    o += 12

                    For i = 0 To Math.Min(c, MaxEntries(Data, o, 20)) - 1
                        Dim Maker As New Manufacturer(Data.getASCIIZ(o, 4))
                        o += 4
                        Dim Model As String = Data.getASCIIZ(o, 4)
                        o += 4
                        Dim Attributes As New DeviceAttributes(Data.getUInteger(o))
                        o += 4
                        ' The 32-bit value is widened to ULong before the shift, so shifting left
                        ' by 4 bits cannot overflow.
                        Dim Technology As ULong = CULng(Data.getUInteger(o)) << 4
                        o += 4
                        Dim ClassOfProfile As New ProfileClass(Data.getASCIIZ(o, 4))

                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Maker.Description})
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Model})
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Attributes.Description})
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Technology.ToString})
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = ClassOfProfile.Description})

                        Dim Description As New MultiLocalizedUnicodeType
                        ' ReadEntries returns the offset just past the description it read. This
                        ' is how the next field, and then the next entry, find their start.
                        o = Description.ReadEntries(Data, o)
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Description.DefaultDescription()})

                        Description = New MultiLocalizedUnicodeType
                        o = Description.ReadEntries(Data, o)
                        Tag.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Description.DefaultDescription()})
                    Next

                Case ICCTagType.psid
                    Dim o As Integer = Tag.DataOffset
                    ' Only the 32-bit count at +8 is added.
                    c = Data.getInteger(o + 8)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = c.ToString})
                    o += 12

                Case ICCTagType.rcs2
                    Dim o As Integer = Tag.DataOffset
                    ' Two unsigned shorts at +8 and +10 are added as numbers.
                    Dim First As Integer = Data.getUShort(o + 8)
                    Dim Second As Integer = Data.getUShort(o + 10)
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = First.ToString})
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = Second.ToString})

                Case ICCTagType.sf32
                    ' Reads one s15Fixed16 value per 4 bytes from +8 up to the clipped end. For
                    ' example, a 20-byte payload gives (20 − 8) / 4 = 3 values. A value that would
                    ' run past the buffer reads as 0.
                    c = Tag.DataOffset + 8
                    Dim n As Integer = 0
                    For i = c To DataEnd - 1 Step 4
                        Tag.Value.Add(New ICCData With {.Description = "X Position" & n.ToString, .Value = $"{Gets15Fixed16Number(Data, i)}"})
                        n += 1
                    Next

                Case ICCTagType.sig
                    ' Technology Tag
                    Tag.Value.Add(New ICCData With {.Description = "Technology Signature", .Value = TechSignature(Data.getASCIIZ(Tag.DataOffset + 8, 4))})

                Case ICCTagType.ASCIIZText
                    Dim ASCIILines() As String = {vbNullChar, vbLf, vbCr}
                    ' Trailing CR and LF are trimmed, and the text is then split on NUL, LF and CR
                    ' without dropping empty pieces. So "a" CR LF "b" gives "a", an empty piece
                    ' and "b".
                    Dim Codes As String() = Data.getASCIIZ(Tag.DataOffset + 8, Tag.DataLength - 8).TrimEnd({ControlChars.Cr, ControlChars.Lf}).Split(ASCIILines, StringSplitOptions.None)

                    ' Only the first piece carries the label, and the pieces after it have empty
                    ' descriptions.
                    Tag.Value.Add(New ICCData With {.Description = "ASCIZ-Text", .Value = Codes(0)})

                    For i = 1 To Codes.GetUpperBound(0)
                        Tag.Value.Add(New ICCData With {.Description = "", .Value = Codes(i)})
                    Next

                Case ICCTagType.uf32
                    ' Reads one u16Fixed16 value per 4 bytes from +8 up to the clipped end.
                    Dim EntryOffset As Integer = Tag.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 4
                        Tag.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = $"{Getu16Fixed16Number(Data, i)}"})
                        n += 1
                    Next

                Case ICCTagType.ui16
                    ' Reads one unsigned short per 2 bytes from +8 up to the clipped end.
                    Dim EntryOffset As Integer = Tag.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 2
                        Tag.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = Data.getUShort(i).ToString})
                        n += 1
                    Next

                Case ICCTagType.ui32
                    ' Reads one 32-bit unsigned value per 4 bytes from +8 up to the clipped end.
                    Dim EntryOffset As Integer = Tag.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 4
                        Tag.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = Data.getUInteger(i).ToString})
                        n += 1
                    Next

                ' This type is recognised, but it adds no values.
                Case ICCTagType.ui64

                Case ICCTagType.ui08
                    Dim o As Integer = Tag.DataOffset + 8
                    Dim Dics As New StringBuilder
                    Dim n As Integer = 0

                    ' Each byte is written as at least two decimal digits after a "!", and eight
                    ' bytes make one entry.
                    For i = o To DataEnd - 1
                        Dics.Append("!" & Data.getByte(i).ToString("00"))
                        n += 1
                        If n = 8 Then
                            n = 0
                            ' Starting the copy at index 1 drops the leading "!", so bytes 5, 200
                            ' and 7 become "05!200!07".
                            Tag.Value.Add(New ICCData With {.Description = "", .Value = Dics.ToString(1, Dics.Length - 1)})
                            Dics.Length = 0
                        End If
                    Next

                    ' Adds the last group when the byte count is not a multiple of eight.
                    If n > 0 Then
                        Tag.Value.Add(New ICCData With {.Description = "", .Value = Dics.ToString(1, Dics.Length - 1)})
                    End If

                Case ICCTagType.view
                    ' Illuminant, surround and illuminant type
                    Dim o As Integer = Tag.DataOffset + 8

                    ' Two XYZ triples at +8 and +20 are read, but only the middle (Y) component of
                    ' each is shown.
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = $"{GetXYZNumber(Data, o)(1)},,,Metamerism details îņࡦ"})
                    o += 12
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = $"{GetXYZNumber(Data, o)(1)},,,Metamerism details îņࡦ"})
                    o += 12

                    Dim MStandard() As String = {"", "Unknown", "ISO Status T Densitometry", "ISO Status E Densitometry", "ISO Status I Densitometry", "DIN (German) Densitometry", "Low-Density Status A", "Low-Density Status M", ""}
                    ' The 32-bit value at +32 indexes the nine-entry array, so only 0 to 8 are
                    ' accepted.
                    Tag.Value.Add(New ICCData With {.Description = "", .Value = MStandard(Data.getInteger(o))})

                Case ICCTagType.XYZ
                    Dim o As Integer = Tag.DataOffset + 8
                    Dim n As Integer = 0

                    ' Each step of 12 bytes is one XYZ triple of three s15Fixed16 values, read up
                    ' to the clipped end.
                    For i = o To DataEnd - 1 Step 12
                        Dim Values() As Double = GetXYZNumber(Data, i)
                        Tag.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = $"{Values(0)},{Values(1)},{Values(2)}"})
                        n += 1
                    Next

                Case ICCTagType.dict
                    ' Dictionary records with name, value and optional display name and display value
                    Dim o As Integer = Tag.DataOffset
                    ' The count at +8 and the record length at +12 describe records that start at
                    ' +16. Each record holds pairs of a 4-byte offset and a 4-byte length, and the
                    ' offsets are measured from the tag start.
                    Dim Count As Integer = Data.getInteger(o + 8)
                    Dim RecordLength As Integer = Data.getInteger(o + 12)
                    o += 16
                    Dim Start As Integer = Tag.DataOffset

                    ' The cap uses 16 bytes, the smallest record size, so it bounds the count
                    ' without knowing the real record length.
                    For i = 0 To Math.Min(Count, MaxEntries(Data, o, 16)) - 1
                        Try
                            Dim KeyName As String = Data.getASCIIZ(Start + Data.getInteger(o), Data.getInteger(o + 4))
                            Dim KeyValue As String = Data.getASCIIZ(Start + Data.getInteger(o + 8), Data.getInteger(o + 12))
                            Dim DisplayName, DisplayValue As String

                            ' A 16-byte record shows name and value, a 24-byte record adds the
                            ' display name, and a 32-byte record adds the display value. Any other
                            ' length adds nothing but still advances by that length.
                            Select Case RecordLength
                                Case 16
                                    DisplayName = ""
                                    DisplayValue = ""
                                    Tag.Value.Add(New ICCData With {.Description = KeyName, .Value = KeyValue})
                                Case 24
                                    DisplayName = Data.getASCIIZ(Start + Data.getInteger(o + 16), Data.getInteger(o + 20))
                                    DisplayValue = ""
                                    Tag.Value.Add(New ICCData With {.Description = DisplayName & ")" & KeyName & "(", .Value = KeyValue})
                                Case 32
                                    DisplayName = Data.getASCIIZ(Start + Data.getInteger(o + 16), Data.getInteger(o + 20))
                                    DisplayValue = Data.getASCIIZ(Start + Data.getInteger(o + 24), Data.getInteger(o + 28))
                                    Tag.Value.Add(New ICCData With {.Description = DisplayName & ")" & KeyName & "(", .Value = DisplayValue & ")" & KeyValue & "("})
                            End Select

                        Catch

                        End Try

                        ' The offset advances by the declared record length. A length of 0 would
                        ' read the same record again on every pass.
                        o += RecordLength
                    Next

                Case ICCTagType.desc
                    Dim o As Integer = Tag.DataOffset
                    o += 8

                    ' Reads length-prefixed strings from +8: a 4-byte length, that many bytes,
                    ' then 7 more bytes that are skipped. It stops at a length of zero or less, or
                    ' when fewer than 5 bytes remain before the clipped end.
                    Do While o <= DataEnd - 5
                        Dim s = Data.getInteger(o)
                        Select Case s
                            Case Is <= 0
                                Exit Sub
                            Case Else
                                o += 4
                                ' NUL characters in the string are replaced with the degree sign,
                                ' so embedded terminators remain visible in the text.
                                Tag.Value.Add(New ICCData With {.Value = Data.getASCIIZ(o, s).Replace(ControlChars.NullChar, ChrW(176))})
                                o += s + 7
                        End Select
                    Loop

            End Select

        End Sub


        ''' <summary>
        ''' Returns how many whole records of Size bytes fit between Offset and the end of the
        ''' buffer, never less than 0. The sum is computed in Long. For example, a 1000-byte buffer
        ''' with offset 900 and size 12 gives 8, and an offset past the end gives 0.
        ''' </summary>
        Private Shared Function MaxEntries(Data As Binary, Offset As Integer, Size As Integer) As Integer
            Return CInt(Math.Max(0L, (CLng(Data.Count) - Offset) \ Size))
        End Function

        ''' <summary>
        ''' Maps a multi-process element signature to a short readable name. Any other signature is
        ''' returned unchanged.
        ''' </summary>
        Public Function GetMultiProcessElementName(ElementName As String) As String

            Select Case ElementName

                Case MultiProcessElements.bACS
                    Return "B curves"
                Case MultiProcessElements.bCSs
                    Return "B curve set"
                Case MultiProcessElements.matf
                    Return "Matrix"
                Case MultiProcessElements.CLUT
                    Return "CLUT"
                Case MultiProcessElements.eCSs
                    Return "e curve set"
                Case MultiProcessElements.IEnt
                    Return "Input entries"
                Case MultiProcessElements.eACS
                    Return "Input entries"
                Case MultiProcessElements.OEnt
                    Return "Output entries"
                Case Else
                    Return ElementName
            End Select

        End Function


        ReadOnly Property Init As Boolean
            Get
                ' True only when the constructor parsed both header and tags.
                Return _Init
            End Get
        End Property

        ReadOnly Property Header As Header
            Get
                Return _Header
            End Get
        End Property

        ReadOnly Property Tags As List(Of TagStructure)
            Get
                ' Returns the internal list itself, so changes made by a caller affect this
                ' instance and Structure.
                Return _Tags
            End Get
        End Property

        ''' <summary>
        ''' Reads six unsigned shorts at the start of the buffer as year, month, day, hour, minute
        ''' and second. Fewer than 12 bytes gives the default Date. This overload does not catch the
        ''' ArgumentOutOfRangeException that the Date constructor throws for invalid components.
        ''' </summary>
        Public Shared Function GetDateTimeFromICCDate(Data As Binary) As Date
            If Data Is Nothing OrElse Data.Count < 12 Then
                Return Nothing
            End If

            Dim D As New Date(Data.getUShort(0), Data.getUShort(2), Data.getUShort(4), Data.getUShort(6), Data.getUShort(8), Data.getUShort(10))

            Return D

        End Function

        ''' <summary>
        ''' Does the same as the other overload but at Offset. It returns the default Date both for
        ''' a short buffer and for components the Date constructor rejects.
        ''' </summary>
        Public Shared Function GetDateTimeFromICCDate(Data As Binary, Offset As Integer) As Date
            If Data Is Nothing OrElse Data.Count < Offset + 12 Then
                Return Nothing
            End If

            Try
                Dim D As New Date(Data.getUShort(Offset), Data.getUShort(Offset + 2), Data.getUShort(Offset + 4), Data.getUShort(Offset + 6), Data.getUShort(Offset + 8), Data.getUShort(Offset + 10))
                Return D

            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Converts s15Fixed16: the signed high 16 bits are the integer part and the low 16 bits
        ''' divided by 65536 are the fraction. For example, FF FF 80 00 gives −1 + 0.5 = −0.5. A
        ''' short buffer returns 0, which looks the same as a real zero.
        ''' </summary>
        Public Shared Function Gets15Fixed16Number(Data As Binary) As Double

            If Data Is Nothing OrElse Data.Count < 4 Then
                Return 0
            End If

            Return Data.getShort(0) + Data.getUShort(2) / 65536

        End Function

        ''' <summary>
        ''' Does the same signed conversion at Offset. It returns 0 when fewer than 4 bytes remain.
        ''' </summary>
        Public Shared Function Gets15Fixed16Number(Data As Binary, Offset As Integer) As Double

            If Data Is Nothing OrElse Data.Count < Offset + 4 Then
                Return 0
            End If

            Return Data.getShort(Offset) + Data.getUShort(Offset + 2) / 65536

        End Function

        ''' <summary>
        ''' Converts u16Fixed16: both halves are unsigned, so 00 01 80 00 gives 1 + 0.5 = 1.5.
        ''' </summary>
        Public Shared Function Getu16Fixed16Number(Data As Binary) As Double

            If Data Is Nothing OrElse Data.Count < 4 Then
                Return 0
            End If

            Return Data.getUShort(0) + Data.getUShort(2) / 65536

        End Function

        ''' <summary>
        ''' Does the same unsigned conversion at Offset. It returns 0 when fewer than 4 bytes
        ''' remain.
        ''' </summary>
        Public Shared Function Getu16Fixed16Number(Data As Binary, Offset As Integer) As Double

            If Data Is Nothing OrElse Data.Count < Offset + 4 Then
                Return 0
            End If

            Return Data.getUShort(Offset) + Data.getUShort(Offset + 2) / 65536

        End Function

        ''' <summary>
        ''' Converts u1Fixed15: the top bit is the integer part and the low 15 bits divided by 32768
        ''' are the fraction. For example, &amp;HC000 gives 1 + 0.5 = 1.5.
        ''' </summary>
        Public Shared Function Getu1Fixed15Number(Data As Binary) As Double

            If Data Is Nothing OrElse Data.Count < 2 Then
                Return 0
            End If

            Dim i As Integer = Data.getUShort(0)

            Return ((i And 32768) >> 15) + (i And 32767) / 32768

        End Function

        ''' <summary>
        ''' Does the same conversion at Offset. It returns 0 when fewer than 2 bytes remain.
        ''' </summary>
        Public Shared Function Getu1Fixed15Number(Data As Binary, Offset As Integer) As Double

            If Data Is Nothing OrElse Data.Count < Offset + 2 Then
                Return 0
            End If

            Dim i As Integer = Data.getUShort(Offset)

            Return ((i And 32768) >> 15) + (i And 32767) / 32768

        End Function

        ''' <summary>
        ''' Converts u8Fixed8: the first byte is the integer part and the second byte divided by 256
        ''' is the fraction. For example, 01 80 gives 1.5.
        ''' </summary>
        Public Shared Function Getu8Fixed8Number(Data As Binary) As Double

            If Data Is Nothing OrElse Data.Count < 2 Then
                Return 0
            End If

            Return Data.getByte(0) + Data.getByte(1) / 256

        End Function

        ''' <summary>
        ''' Does the same conversion at Offset, which is how the single-entry curve gamma is read.
        ''' </summary>
        Public Shared Function Getu8Fixed8Number(Data As Binary, Offset As Integer) As Double

            If Data Is Nothing OrElse Data.Count < Offset + 2 Then
                Return 0
            End If

            Return Data.getByte(Offset) + Data.getByte(Offset + 1) / 256

        End Function

        ''' <summary>
        ''' Returns three s15Fixed16 values from the start of the buffer. With fewer than 12 bytes
        ''' it returns an empty array, so a caller that indexes the result throws.
        ''' </summary>
        Public Shared Function GetXYZNumber(Data As Binary) As Double()

            If Data Is Nothing OrElse Data.Count < 12 Then
                Return {}
            End If

            Dim d(2) As Double

            d(0) = Gets15Fixed16Number(Data, 0)
            d(1) = Gets15Fixed16Number(Data, 4)
            d(2) = Gets15Fixed16Number(Data, 8)

            Return d

        End Function

        ''' <summary>
        ''' Does the same at Offset. An empty result makes the index reads in the XYZ, measurement
        ''' and viewing cases throw, and the catch in ReadTags absorbs that.
        ''' </summary>
        Public Shared Function GetXYZNumber(Data As Binary, Offset As Integer) As Double()

            If Data Is Nothing OrElse Data.Count < Offset + 12 Then
                Return {}
            End If

            Dim d(2) As Double

            d(0) = Gets15Fixed16Number(Data, Offset)
            d(1) = Gets15Fixed16Number(Data, Offset + 4)
            d(2) = Gets15Fixed16Number(Data, Offset + 8)

            Return d

        End Function

        ''' <summary>
        ''' Takes the first byte minus 128 as the integer part and the second byte divided by 256 as
        ''' the fraction. For example, 80 40 gives 0.25.
        ''' </summary>
        Public Shared Function GetPCSLABab(Data As Binary, Offset As Integer) As Double
            Return Data.getByte(Offset) - 128 + (Data.getByte(Offset + 1) / 256)
        End Function


        ''' <summary>
        ''' Computes the same value as GetPCSLABab and then scales it by 65535/65280. For example,
        ''' 80 00 still gives 0.
        ''' </summary>
        Public Shared Function GetPCSLAB(Data As Binary, Offset As Integer) As Double
            Return (Data.getByte(Offset) - 128 + (Data.getByte(Offset + 1) / 256)) / 65280 * 65535
        End Function

        ''' <summary>
        ''' Maps a four-character technology signature to readable text. Several signatures end in a
        ''' space, which must match exactly, and unknown signatures are returned unchanged.
        ''' </summary>
        Public Shared Function TechSignature(Signature As String) As String

            Select Case Signature
                Case "fscn"
                    Return "Film scanner"
                Case "dcam"
                    Return "Digital camera"
                Case "rscn"
                    Return "Reflective scanner"
                Case "ijet"
                    Return "Ink jet printer"
                Case "twax"
                    Return "Thermal wax printer"
                Case "epho"
                    Return "Electro-photographic printer"
                Case "esta"
                    Return "Electrostatic printer"
                Case "dsub"
                    Return "Dye sublimation printer"
                Case "rpho"
                    Return "Photographic paper printer"
                Case "fprn"
                    Return "Film writer"
                Case "vidm"
                    Return "Video monitor"
                Case "vidc"
                    Return "Video camera"
                Case "pjtv"
                    Return "Projection television"
                Case "CRT "
                    Return "Cathode ray tube display"
                Case "PMD "
                    Return "Passive matrix display"
                Case "AMD "
                    Return "Active matrix display"
                Case "KPCD"
                    Return "Photo CD"
                Case "imgs"
                    Return "Photographic image setter"
                Case "grav"
                    Return "Gravure"
                Case "offs"
                    Return "Offset lithography"
                Case "silk"
                    Return "Silkscreen"
                Case "flex"
                    Return "Flexography"
                Case "mpfs"
                    Return "Motion picture film scanner"
                Case "mpfr"
                    Return "Motion picture film recorder"
                Case "dmpc"
                    Return "Digital motion picture camera"
                Case "dcpj"
                    Return "Digital cinema projector"
                Case Else
                    Return Signature
            End Select

        End Function

        ''' <summary>
        ''' Turns Nothing into an empty string so the header fields can be concatenated safely.
        ''' </summary>
        Public Function EliminateNull(Text As String) As String
            If Text Is Nothing Then
                Return ""
            Else
                Return Text
            End If
        End Function

        ''' <summary>
        ''' Builds one line per header field as indentation, "│", Mark and the value. Coded fields
        ''' put a "##" between their description and raw value. Next come the tag count and each tag
        ''' with its offset, length, type and values, each level indented one step deeper. The
        ''' method throws if the header is Nothing.
        ''' </summary>
        Public Function [Structure](Optional Level As Integer = 0, Optional Indentation As String = vbTab, Optional Mark As Char = " "c) As String
            Dim Text As New StringBuilder
            Dim i As Integer, n As Integer

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Size.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ColorManagementEngine.Description & "##" & EliminateNull(_Header.ColorManagementEngine.CMM))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Version.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileClass.Description & "##" & EliminateNull(_Header.ProfileClass.Class))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.SourceColorSpace.Description & "##" & EliminateNull(_Header.SourceColorSpace.Space))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DestColorSpace.Description & "##" & EliminateNull(_Header.DestColorSpace.Space))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.CreationTime.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Signatur.Description & "##" & EliminateNull(_Header.Signatur.Signature))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.PrimaryPlattformSignature.Description & "##" & EliminateNull(_Header.PrimaryPlattformSignature.Platform))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Flags.Description & "##" & EliminateNull(_Header.Flags.Flags.ToString))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceManufacturer.Description & "##" & EliminateNull(_Header.DeviceManufacturer.Manufacturer))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceModel.Description & "##" & EliminateNull(_Header.DeviceModel.Device))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceAttributes.Description & "##" & EliminateNull(_Header.DeviceAttributes.Attributes.ToString))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.VenderAttributes.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.RenderIntent.Description & "##" & EliminateNull(_Header.RenderIntent.RenderType.ToString))
            ' The white-point components share one line, each followed by "¶". The Length change
            ' below then cuts the end of that line.
            Text.Append(JPEG.Indent(Level, Indentation) & "│" & Mark)
            For n = 0 To _Header.DestWhitePoint.GetUpperBound(0)
                Text.Append(_Header.DestWhitePoint(n).ToString & "¶")
            Next
            With Text
                .Length = .Length - 2
            End With
            Text.AppendLine()

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileCreator.Description & "##" & EliminateNull(_Header.ProfileCreator.Manufacturer))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileID.Description & "##" & EliminateNull(_Header.ProfileID.ID))

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Tags.Count)

            ' Level is passed by value, so these increments and decrements only shape the
            ' indentation inside this call.
            Level += 1
            For i = 0 To _Tags.Count - 1

                Dim Tag As TagStructure = _Tags(i)

                Text.AppendLine(JPEG.Indent(Level, Indentation) & Tag.Name.Description & ")" & Tag.Name.Name & "(")

                Level += 1

                Try
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & Tag.DataOffset.ToString)
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & Tag.DataLength.ToString)
                    ' Throws when a tag got no type because its payload could not be read. The
                    ' outer catch then skips the rest of that tag, while the Level restore after
                    ' it still runs.
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Tag.Type.Text & "+Ļ" & Mark & Tag.Type.Description)

                    Try
                        Level += 1
                        For n = 0 To Tag.Value.Count - 1
                            Dim ICCVal As ICCData = Tag.Value(n)

                            Text.AppendLine(JPEG.Indent(Level, Indentation) & ICCVal.Description & ";" & Mark & ICCVal.Value)
                        Next
                    Catch

                    Finally
                        ' The restore is in Finally so that an error while listing the values
                        ' cannot leave later tags indented too deep.
                        Level -= 1
                    End Try

                Catch

                End Try

                Level -= 1

            Next

            Level -= 1

            ' Cuts the last two characters so the text does not end with a line break, which is
            ' two characters on Windows.
            Return Text.ToString(0, Text.Length - 2)

        End Function

    End Class

End Namespace
