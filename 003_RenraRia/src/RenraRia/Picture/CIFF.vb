' Reads a CIFF camera image container and exposes its sizes, orientation, embedded pictures and
' derived Exif data through the MetaPicture interface. ReadHeader checks the byte-order mark,
' records the header fields and returns where the heap starts. A root CiffDir is then parsed from
' the bytes after the header, and each CiffDir splits its heap into CiffRecordEntry items whose
' CiffTypeCode bit fields decide how RecordValue decodes them. FindImageProps must run after
' mv_Init is set, because Width, Height, Orientation and ExifObject all read mv_ImageProps.
' ExifObject builds a Tiff once, caches it, and THMExport attaches that cached Tiff to a thumbnail
' JPEG.
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Windows
Imports RenraRia.Types

Namespace RenraRia.Picture
    ''' <summary>
    ''' Holds the parsed header fields, the root directory and the image-properties subdirectory. It
    ''' also holds a lazily built Tiff that later calls reuse.
    ''' </summary>
    Public Class CIFF
        Implements MetaPicture

        ''' <summary>
        ''' Storage kinds taken from the top two bits of a type code. HEAP data lives at
        ''' Offset/Length inside the directory's heap. RECORD data sits in the record's own eight
        ''' bytes. The two reserved kinds are not decoded by RecordValue.
        ''' </summary>
        Public Enum MemType As UShort
            HEAP
            RECORD
            Reserved1
            Reserved2
        End Enum

        ''' <summary>
        ''' Data kinds taken from bits 11 to 13 of a type code, giving eight values from 0 to 7. The
        ''' two HeapTypeProperty values mark records that point to a nested directory.
        ''' </summary>
        Public Enum DataType As UShort
            [BYTE]
            ASCII
            WORD
            DWORD
            BYTE2
            HeapTypeProperty1
            HeapTypeProperty2
            Reserved
        End Enum

        ''' <summary>
        ''' Wraps the raw 16-bit type code of a record and splits it into storage kind, data kind
        ''' and tag number with bit masks.
        ''' </summary>
        Public Class CiffTypeCode
            Public Sub New(ByVal Value As UShort)
                Me.Value = Value
            End Sub
            Public Sub New()
                Value = 0
            End Sub
            ''' <summary>
            ''' Example: Value &amp;H300A gives (&amp;H300A And &amp;HC000) &gt;&gt; 14 = 0, which
            ''' is HEAP.
            ''' </summary>
            Public Function storageType() As MemType
                Return CType((Value And &HC000) >> 14, MemType)
            End Function

            Public Function storageTypeName() As String
                Select Case storageType()
                    Case MemType.RECORD
                        Return ""
                    Case MemType.HEAP
                        Return ""
                    Case Else
                        Return ""
                End Select
            End Function

            ''' <summary>
            ''' Example: &amp;H300A And &amp;H3800 is &amp;H3000, and shifting right by 11 gives 6,
            ''' HeapTypeProperty2. For &amp;H1810 the result is 3, DWORD.
            ''' </summary>
            Public Function dataType() As DataType
                Return CType((Value And &H3800) >> 11, DataType)
            End Function

            Public Function dataTypeName() As String
                Select Case dataType()
                    Case CIFF.DataType.BYTE : Return "byte"
                    Case CIFF.DataType.ASCII : Return "ascii"
                    Case CIFF.DataType.WORD : Return "word"
                    Case CIFF.DataType.DWORD : Return "dword"
                    Case CIFF.DataType.BYTE2 : Return "byte2"
                    Case CIFF.DataType.HeapTypeProperty1 : Return ""
                    Case CIFF.DataType.HeapTypeProperty2 : Return ""
                    Case CIFF.DataType.Reserved : Return ""
                End Select
                Return ""
            End Function

            ''' <summary>
            ''' Keeps the low 14 bits, and these still include the data-type bits. Tag constants
            ''' used elsewhere, such as &amp;H1810 (6160) or &amp;H2007, therefore already fix the
            ''' data kind.
            ''' </summary>
            Public Function TagNr() As UShort
                Return Value And &H3FFF
            End Function

            ''' <summary>
            ''' Maps known tag numbers to display names. Any other number falls to Case Else, which
            ''' formats the full Value with storage bits included. The custom format "000x" pads it
            ''' to three digits and keeps the x as literal text, so a Value of 12 becomes "012xi".
            ''' </summary>
            Public Function TagName() As String
                Dim lNr As Integer = (Value And &H3FFF)

                Select Case lNr
                    Case 0 : Return ""
                    Case 1 : Return ""
                    Case 50 : Return ""
                    Case 2053 : Return ""
                    Case 2053 : Return ""
                    Case 2058 : Return "History"
                    Case 2059 : Return ""
                    Case 2060 : Return ""
                    Case 2061 : Return ""
                    Case 2064 : Return ""
                    Case 2069 : Return ""
                    Case 2070 : Return ""
                    Case 2071 : Return ""
                    Case 4106 : Return ""
                    Case 4112 : Return ""
                    Case 4113 : Return ""
                    Case 4118 : Return ""
                    Case 4124 : Return ""
                    Case 4136 : Return ""
                    Case 4137 : Return ""
                    Case 4138 : Return ""
                    Case 4140 : Return ""
                    Case 4141 : Return ""
                    Case 4144 : Return ""
                    Case 4145 : Return ""
                    Case 4147 : Return ""
                    Case 4152 : Return ""
                    Case 4153 : Return ""
                    Case 4243 : Return ""
                    Case 4264 : Return ""
                    Case 4265 : Return ""
                    Case 4266 : Return ""
                    Case 4270 : Return ""
                    Case 4276 : Return ""
                    Case 4277 : Return ""
                    Case 4288 : Return ""
                    Case 4289 : Return ""
                    Case 6147 : Return ""
                    Case 6148 : Return ""
                    Case 6150 : Return ""
                    Case 6151 : Return ""
                    Case 6155 : Return ""
                    Case 6158 : Return ""
                    Case 6160 : Return ""
                    Case 6163 : Return ""
                    Case 6164 : Return "G"
                    Case 6167 : Return ""
                    Case 6168 : Return ""
                    Case 6196 : Return ""
                    Case 6197 : Return ""
                    Case 6203 : Return ""
                    Case 8197 : Return ""
                    Case 8199 : Return ""
                    Case 8200 : Return ""
                    Case 10244 : Return ""
                    Case 10247 : Return ""
                    Case 12290 : Return ""
                    Case 12291 : Return ""
                    Case 12292 : Return ""
                    Case 12298 : Return ""
                    Case 12299 : Return ""
                    Case Else : Return Value.ToString("000x") & "i"
                End Select
            End Function

            ''' <summary>
            ''' Raw type code as read from the directory table. The parameterless constructor leaves
            ''' it at 0.
            ''' </summary>
            Public Value As UShort
        End Class

        ''' <summary>
        ''' One entry of a directory table: its type code, the Length and Offset words, the raw
        ''' eight bytes they came from, and, for directory-type records, the parsed subdirectory.
        ''' </summary>
        Public Class CiffRecordEntry
            Public Sub New()
                mv_TypeCode = New CiffTypeCode
                mv_TypeCode = New CiffTypeCode
                Directory = Nothing
            End Sub

            ''' <summary>
            ''' Returns True whenever Directory is set. SetData sets it for every HeapTypeProperty
            ''' record, even when the bounds check fails and only an empty CiffDir is stored.
            ''' </summary>
            Public Function IsDirectory() As Boolean
                Dim lDir As CiffDir = TryCast(Directory, CiffDir)
                If lDir Is Nothing Then Return False
                Return True
            End Function

            Public Property TypeCode As CiffTypeCode
                Get
                    Return mv_TypeCode
                End Get
                Set(ByVal value As CiffTypeCode)
                    mv_TypeCode = value
                End Set
            End Property
            ''' <summary>
            ''' For HEAP storage, Length and Offset are positions relative to the owning directory's
            ''' heap. Offset is the start, and Length counts bytes.
            ''' </summary>
            Public Length As UInteger
            Public Offset As UInteger
            ''' <summary>
            ''' The same eight bytes that hold Length and Offset. RECORD-storage values are decoded
            ''' from them directly.
            ''' </summary>
            Public Binary As Binary
            Public Directory As CiffDir

            Private mv_TypeCode As CiffTypeCode
        End Class

        ''' <summary>
        ''' One directory level: a heap of bytes whose last four bytes locate a table of records.
        ''' Nested directories are parsed recursively when the table is read.
        ''' </summary>
        Public Class CiffDir
            Public Sub New()
                ' Starts with an empty array so RecordCount returns 0 until SetData fills it.
                ReDim mv_Records(-1)
            End Sub
            Public Sub New(ByVal BinData As Binary)
                ReDim mv_Records(-1)
                SetData(BinData)
            End Sub

            ''' <summary>
            ''' Parses the table layout. The final UInteger of the heap is the table offset, and at
            ''' that offset come a UShort count and then 10-byte records: a 2-byte type code
            ''' followed by a 4-byte Length and a 4-byte Offset. Example: for a 1000-byte heap whose
            ''' last four bytes hold 900, the count is read at 900, the first record at 902 and the
            ''' second at 912.
            ''' </summary>
            Public Sub SetData(ByVal BinData As Binary)
                Heap = BinData
                Dim lPos As Integer = CInt(Heap.getUInteger(Heap.Count - 4))
                mv_lRecords = Heap.getUShort(lPos)
                lPos += 2
                ' With a count of 0 this resizes to bound -1, an empty array, and the loop runs
                ' zero times.
                ReDim Preserve mv_Records(mv_lRecords - 1)
                For lRec As Integer = 0 To mv_lRecords - 1
                    mv_Records(lRec) = New CiffRecordEntry
                    mv_Records(lRec).TypeCode = New CiffTypeCode(Heap.getUShort(lPos))
                    lPos += 2
                    ' Captures the eight bytes before lPos advances past Length and Offset, so
                    ' RECORD-storage values can later be read from them.
                    mv_Records(lRec).Binary = Heap.getSubBinary(lPos, 8, "", Nothing)
                    mv_Records(lRec).Length = Heap.getUInteger(lPos)
                    lPos += 4
                    mv_Records(lRec).Offset = Heap.getUInteger(lPos)
                    lPos += 4
                    Select Case mv_Records(lRec).TypeCode.dataType()
                        ' A nested directory is parsed only if its Offset plus Length stays inside
                        ' this heap. The sums use Long so large UInteger values cannot wrap around
                        ' before the comparison.
                        Case DataType.HeapTypeProperty1, DataType.HeapTypeProperty2
                            If CLng(mv_Records(lRec).Length) < Heap.Count AndAlso
                                CLng(mv_Records(lRec).Offset) + CLng(mv_Records(lRec).Length) <= Heap.Count Then
                                mv_Records(lRec).Directory = New CiffDir(Heap.getSubBinary(CInt(mv_Records(lRec).Offset), CInt(mv_Records(lRec).Length), "", Nothing))
                            Else
                                ' When out of bounds, an empty directory is stored instead of
                                ' Nothing. Structure and the recursive searches can then descend
                                ' into it without a null check.
                                mv_Records(lRec).Directory = New CiffDir()
                            End If
                        Case Else
                    End Select
                Next
            End Sub

            ''' <summary>
            ''' Counts the array itself, which matches the count read from the table after SetData.
            ''' </summary>
            Public Function RecordCount() As Integer
                Return mv_Records.Length
            End Function

            ''' <summary>
            ''' Out-of-range indexes give an empty string instead of throwing.
            ''' </summary>
            Public Function RecordName(ByVal index As Integer) As String
                If index < 0 Or index > mv_Records.GetUpperBound(0) Then
                    Return ""
                End If
                Return mv_Records(index).TypeCode.TagName()
            End Function

            ''' <summary>
            ''' Decodes one record into a .NET value, based on its storage and data kind.
            ''' Out-of-range indexes return an empty string.
            ''' </summary>
            Public Function RecordValue(ByVal index As Integer) As Object
                If index < 0 OrElse index > mv_Records.GetUpperBound(0) Then
                    Return ""
                End If

                Select Case mv_Records(index).TypeCode.storageType()
                    Case MemType.HEAP
                        Dim lPos As Integer = CInt(mv_Records(index).Offset)
                        Dim lLenght As Integer = CInt(mv_Records(index).Length)
                        ' A zero-length heap value returns an empty string, not an empty array, so
                        ' callers that cast the result to an array type need a non-zero length.
                        If lLenght = 0 Then
                            Return ""
                        End If

                        Select Case mv_Records(index).TypeCode.dataType()
                            Case DataType.BYTE
                                Return Heap.getByteArray(lPos, lLenght)
                            Case DataType.ASCII
                                Return Heap.getString(lPos, lLenght).ASCIIZ
                            Case DataType.WORD
                                ' A length of up to 2 bytes yields a single UShort. Longer values
                                ' yield an array of Length >> 1 elements, so 10 bytes give 5
                                ' values and an odd 5 gives 2, with the last byte ignored.
                                Select Case lLenght
                                    Case Is <= 2
                                        Return CObj(Heap.getUShort(lPos))
                                    Case Else
                                        Dim lArray((lLenght >> 1) - 1) As UShort
                                        For i As Integer = 0 To lArray.Length - 1
                                            lArray(i) = Heap.getUShort(lPos)
                                            lPos += 2
                                        Next
                                        Return lArray
                                End Select
                            Case DataType.DWORD
                                ' A length of up to 4 bytes yields a single UInteger. Otherwise
                                ' Length >> 2 values are read, so 8 bytes give an array of 2, the
                                ' shape Width, Height and Orientation expect for tag &H1810.
                                Select Case lLenght
                                    Case Is <= 4
                                        Return CObj(Heap.getUInteger(lPos))
                                    Case Else
                                        Dim lArray((lLenght >> 2) - 1) As UInteger
                                        For i As Integer = 0 To lArray.Length - 1
                                            lArray(i) = Heap.getUInteger(lPos)
                                            lPos += 4
                                        Next
                                        Return lArray
                                End Select
                            Case DataType.BYTE2
                                Return Heap.getByteArray(lPos, lLenght)
                            ' Directory-type heap records return the CiffDir parsed in SetData,
                            ' not raw bytes.
                            Case DataType.HeapTypeProperty1, DataType.HeapTypeProperty2
                                Return mv_Records(index).Directory
                        End Select
                    ' RECORD storage decodes the record's eight inline bytes. WORD always gives
                    ' four UShorts and DWORD always gives two UInteger values, whatever the Length
                    ' field holds.
                    Case MemType.RECORD
                        Select Case mv_Records(index).TypeCode.dataType()
                            Case DataType.BYTE
                                Return mv_Records(index).Binary.getByteArray(-1, -1)
                            Case DataType.ASCII
                                Return mv_Records(index).Binary.getASCIIZ(0, 0)
                            Case DataType.WORD
                                Dim lArray(3) As UShort
                                For i As Integer = 0 To 3
                                    lArray(i) = mv_Records(index).Binary.getUShort(i * 2)
                                Next
                                Return lArray
                            Case DataType.DWORD
                                Dim lArray(1) As UInteger
                                For i As Integer = 0 To 1
                                    lArray(i) = mv_Records(index).Binary.getUInteger(i * 4)
                                Next
                                Return lArray
                            Case DataType.BYTE2
                                Dim lArray As Object = mv_Records(index).Binary.getByteArray(-1, -1)
                                Return lArray
                        End Select
                End Select

                ' Reached for the reserved storage kinds and the Reserved data kind.
                Return Nothing
            End Function

            ''' <summary>
            ''' Returns Nothing for out-of-range indexes. Callers that loop from 0 to RecordCount -
            ''' 1 never hit that case.
            ''' </summary>
            Public Function Record(ByVal index As Integer) As CiffRecordEntry
                If index < 0 Or index > mv_Records.GetUpperBound(0) Then
                    Return Nothing
                End If
                Return mv_Records(index)
            End Function

            Public ReadOnly Property Item As String
                Get
                    Return ""
                End Get
            End Property

            Public Function toString() As String
                Return ""
            End Function

            ''' <summary>
            ''' The bytes this directory was parsed from. Heap-stored values are read from it.
            ''' </summary>
            Public Heap As Binary

            Private mv_Records() As CiffRecordEntry
            ''' <summary>
            ''' Count read from the table. Structure loops over this value, while RecordCount uses
            ''' the array length.
            ''' </summary>
            Private mv_lRecords As Integer

            ''' <summary>
            ''' Builds an indented text dump: a count line, then one line per record with tag name,
            ''' hex tag number and type names. Directory-type records recurse one level deeper.
            ''' </summary>
            Public Function [Structure](Optional ByVal indent As Integer = 0, Optional ByVal indentspaces As String = vbTab, Optional ByVal indentchr As Char = " "c) As String
                Dim strOut As New StringBuilder

                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & mv_lRecords.ToString)
                indent += 1
                For lRec As Integer = 0 To mv_lRecords - 1
                    With mv_Records(lRec)
                        With .TypeCode
                            strOut.Append(
                                JPEG.Indent(indent, indentspaces) &
                                .TagName() &
                                ")" &
                                .TagNr().ToString("000X") &
                                "" & .storageTypeName() &
                                "" & .dataTypeName() &
                                "+"
                            )
                        End With
                        Select Case .TypeCode.dataType
                            Case DataType.HeapTypeProperty1, DataType.HeapTypeProperty2
                                strOut.AppendLine()
                                indent += 1
                                strOut.AppendLine(.Directory.Structure(indent, indentspaces, indentchr))
                                indent -= 1
                            Case Else
                                With strOut
                                    ' Shortens the builder by two characters before the value part
                                    ' is appended to the same line.
                                    .Length -= 2
                                End With
                                Dim lData As Object = RecordValue(lRec)
                                strOut.Append("")
                                Select Case True
                                    ' Records &H2007 and &H2008 are parsed as embedded JPEG data,
                                    ' and that JPEG's own structure is nested under the record
                                    ' line.
                                    Case .TypeCode.TagNr() = &H2007, .TypeCode.TagNr() = &H2008
                                        strOut.AppendLine(CType(lData, Array).Length.ToString & "")
                                        indent += 1
                                        ' Any failure while parsing the embedded JPEG is
                                        ' swallowed, so one bad image does not stop the rest of
                                        ' the dump.
                                        Try
                                            Dim j As New JPEG(New Binary(lData, Nothing, "", BinaryCharSet.Default, -1))
                                            strOut.AppendLine(j.Structure(indent, indentspaces, indentchr))
                                        Catch ex As Exception

                                        End Try
                                        indent -= 1
                                        ' Skips the generic value output below, because the
                                        ' embedded image has already been described.
                                        Continue For
                                    Case TypeOf lData Is Array
                                        strOut.Append(CType(lData, Array).Length.ToString & "+")
                                    Case TypeOf lData Is Binary
                                        strOut.Append(CType(lData, Binary).Count.ToString & "+")
                                    Case Else
                                        strOut.Append(lData.ToString.Length & "+")
                                End Select
                                ' Value text goes through Ausgabe with a 100-character cap, and
                                ' control characters are replaced.
                                strOut.AppendLine(indentchr & CIFF.Ausgabe(lData, "", 100))
                        End Select
                    End With
                Next
                indent -= 1

                ' Drops the two characters of the final line break. At least one line is always
                ' appended, so the length is never below two.
                Return strOut.ToString(0, strOut.Length - 2)
            End Function
        End Class

        ''' <summary>
        ''' Parses a Binary. On a bad byte-order mark the object stays uninitialised and Directory
        ''' stays Nothing.
        ''' </summary>
        Public Sub New(ByVal Data As Binary)
            Dim lPos As Integer
            lPos = ReadHeader(Data)
            If lPos = -1 Then
                mv_Init = False
            Else
                Directory = New CiffDir(Data.getSubBinary(lPos, -1, "", Nothing))
                ' mv_Init must be True before FindImageProps runs, because it returns Nothing
                ' while mv_Init is False.
                mv_Init = True
                mv_ImageProps = FindImageProps()
                ' ReadHeader has already set Data.ByteOrder to the detected mark, so this copies
                ' the same value back.
                mv_ByteOrder = Data.ByteOrder
            End If
        End Sub
        ''' <summary>
        ''' Same parsing as the Binary constructor, but wraps the raw bytes in a new Binary first.
        ''' </summary>
        Public Sub New(ByVal Data() As Byte)
            Dim Source As New Binary(Data, Nothing, "", BinaryCharSet.Default, -1)
            Dim lPos As Integer
            lPos = ReadHeader(Source)

            If lPos = -1 Then
                mv_Init = False
            Else
                Directory = New CiffDir(Source.getSubBinary(lPos, -1, "", Nothing))
                mv_Init = True
                mv_ImageProps = FindImageProps()
                mv_ByteOrder = Source.ByteOrder
            End If
        End Sub
        ''' <summary>
        ''' Returns the recursive text dump of the root directory, with three spaces per nesting
        ''' level.
        ''' </summary>
        Public Function Test() As String
            Return GetStruktur(Directory, 0, 3)
        End Function

        Public WriteOnly Property Data As Binary
            Set(value As Binary)
                ' Runs the header check on the new data, but mv_Init ends False on every path and
                ' Directory is not rebuilt.
                If ReadHeader(value) < 0 Then
                    mv_Init = False
                End If
                mv_Init = False
            End Set
        End Property

        ''' <summary>
        ''' Concatenates a flat description of every record. Nested directories are inlined at pos +
        ''' 1, so their indent is pos * steps spaces.
        ''' </summary>
        Private Function GetStruktur(ByVal currentDir As CiffDir, Optional ByVal pos As Integer = 0, Optional ByVal steps As Integer = 3) As String
            Dim struk As String = ""

            ' Keeps the indent width at one or more spaces per level.
            If steps < 1 Then
                steps = 1
            End If
            For lR As Integer = 0 To currentDir.RecordCount - 1
                With currentDir.Record(lR)
                    struk &= "" & Space(pos * steps) & .TypeCode.TagName() & ")" & Hex(.TypeCode.TagNr()) & "" &
                        .TypeCode.storageTypeName() & "" & .TypeCode.dataTypeName & "+"
                    Select Case .TypeCode.dataType
                        Case DataType.HeapTypeProperty1, DataType.HeapTypeProperty2
                            ' Directory records add only their nested dump. Continue For skips the
                            ' value text, since RecordValue would just return the CiffDir.
                            struk &= ")" & GetStruktur(.Directory, pos + 1, steps)
                            Continue For
                        Case Else
                    End Select
                    Dim lD As Object = currentDir.RecordValue(lR)
                    struk &= Type2Text(lD) & ";" & CIFF.Ausgabe(lD, "", 100)
                End With
            Next
            ' The result starts at the third character of the accumulated string.
            Return Mid(struk, 3)
        End Function
        ''' <summary>
        ''' Formats a value as its type name, ")", its element count for arrays or its string length
        ''' otherwise, then "(".
        ''' </summary>
        Private Function Type2Text(ByVal Value As Object) As String
            If IsArray(Value) Then
                Return TypeName(Value) & ")" & CType(Value, Array).Length & "("
            Else
                Return TypeName(Value) & ")" & Len(CStr(Value)) & "("
            End If
        End Function
        ''' <summary>
        ''' Turns a record value into display text. Byte, UShort and UInteger arrays and Binary
        ''' contents become their decimal numbers joined by join, and other values use CStr. An
        ''' empty array yields an empty string, because GetUpperBound(0) is -1.
        ''' </summary>
        Public Shared Function Ausgabe(ByVal Value As Object, ByVal join As String, ByVal MaxLen As Integer) As String
            Dim strOut As String
            If IsArray(Value) Then
                Select Case True
                    Case TypeOf Value Is Byte()
                        Dim b As Byte()
                        b = Value
                        Dim bytes(b.GetUpperBound(0)) As String
                        For i As Integer = 0 To bytes.GetUpperBound(0)
                            bytes(i) = CStr(b(i))
                        Next
                        strOut = String.Join(join, bytes)
                    Case TypeOf Value Is UShort()
                        Dim ushorts() As UShort = Value
                        Dim strings(ushorts.GetUpperBound(0)) As String
                        For i As Integer = 0 To strings.GetUpperBound(0)
                            strings(i) = CStr(ushorts(i))
                        Next
                        strOut = String.Join(join, strings)
                    Case TypeOf Value Is UInteger()
                        Dim uintegers() As UInteger = Value
                        Dim strings(uintegers.GetUpperBound(0)) As String
                        For i As Integer = 0 To strings.GetUpperBound(0)
                            strings(i) = CStr(uintegers(i))
                        Next
                        strOut = String.Join(join, strings)
                    Case Else
                        strOut = TypeName(Value)
                End Select
            ElseIf TypeOf Value Is Binary Then
                With CType(Value, Binary)
                    Dim strings(.Count - 1) As String
                    For i As Integer = 0 To strings.GetUpperBound(0)
                        strings(i) = CStr(.getByte(i))
                    Next
                    strOut = String.Join(join, strings)
                End With
            Else
                strOut = CStr(Value)
            End If
            ' Long text is cut to MaxLen - 4 characters, so with MaxLen 100 a 150-character string
            ' becomes 96 characters.
            If strOut.Length > MaxLen Then
                strOut = strOut.Substring(0, MaxLen - 4) & ""
            End If
            ' Null characters become a degree sign first, so they stay visible instead of being
            ' caught by the control-character pass.
            strOut = strOut.Replace(CChar(vbNullChar), "°"c)
            For i As Integer = 1 To Len(strOut)
                ' Every remaining character with a code below &H0E, such as a tab (9) or a line
                ' feed (10), is replaced by "/". Line breaks in values therefore cannot split the
                ' dump's lines.
                If Asc(Mid(strOut, i, 1)) < &HE Then
                    strOut = Left(strOut, i - 1) & "/" & Mid(strOut, i + 1)
                End If
            Next
            Return strOut
        End Function
        Public Property ICCData As Binary
            Get
                Return Nothing
            End Get
            Set(value As Binary)
            End Set
        End Property

        ''' <summary>
        ''' Searches only the root directory, not nested ones, for tag &amp;H2008. If no record
        ''' matches, or the object is uninitialised, the function ends with the Boolean default,
        ''' False.
        ''' </summary>
        Public Function ThumbNailExists() As Boolean
            If Not mv_Init Then Exit Function
            For lRec As Integer = 0 To Directory.RecordCount - 1
                With Directory.Record(lRec)
                    Select Case .TypeCode.TagNr()
                        Case &H2008
                            Return True
                    End Select
                End With
            Next
        End Function
        ''' <summary>
        ''' Wraps the bytes of the root-level &amp;H2008 record in a new Binary. It returns Nothing
        ''' when there is no such record or the object is uninitialised.
        ''' </summary>
        Public Function ThumbNail() As Binary
            If Not mv_Init Then Exit Function

            For lRec As Integer = 0 To Directory.RecordCount - 1
                With Directory.Record(lRec)
                    Select Case .TypeCode.TagNr()
                        Case &H2008
                            With Directory
                                Return New Binary(CType(.RecordValue(lRec), Byte()), Nothing, "", BinaryCharSet.Default, -1)
                            End With
                    End Select
                End With
            Next
        End Function
        ''' <summary>
        ''' Reports Exif as available whenever parsing succeeded, because ExifObject can build Exif
        ''' data from the records.
        ''' </summary>
        Public Function HasExif() As Boolean Implements MetaPicture.HasExif
            Return mv_Init
        End Function
        Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Return False
        End Function
        ''' <summary>
        ''' Reads element 1 of tag &amp;H1810 in the image-properties directory. Only that
        ''' directory's top level is searched, and 0 is returned when the tag or the directory is
        ''' missing.
        ''' </summary>
        Public Function Height() As Integer Implements MetaPicture.Height
            If Not mv_Init Then Return 0
            If mv_ImageProps Is Nothing Then Return 0
            With Me
                For lRec As Integer = 0 To .mv_ImageProps.RecordCount - 1
                    Select Case mv_ImageProps.Record(lRec).TypeCode.TagNr()
                        Case &H1810
                            Dim dimensions() As UInteger = CType(mv_ImageProps.RecordValue(lRec), UInteger())
                            Return CInt(dimensions(1))
                    End Select
                Next
            End With
            Return 0
        End Function
        Public Function Init() As Boolean Implements MetaPicture.Init
            Return mv_Init
        End Function
        Public Property IPTCData As Binary Implements MetaPicture.IPTCData
            Get
                Return Nothing
            End Get
            Set(value As Binary)
            End Set
        End Property

        Public Property Orientation As TiffOrientation
            Get
                ' Searches mv_ImageProps recursively for tag 6160 (&H1810), the same record Width
                ' and Height use.
                Dim lValue As Object = RecordValue(6160)
                If lValue Is Nothing Then Return TiffOrientation.Normal
                ' Element 3 is compared with rotation angles in degrees. Any other value,
                ' including 0, maps to Normal.
                Select Case CType(lValue, UInteger())(3)
                    Case 90
                        Return TiffOrientation.Rotate90
                    Case 270
                        Return TiffOrientation.Rotate270
                    Case 180
                        Return TiffOrientation.Rotate180
                End Select
                Return TiffOrientation.Normal
            End Get
            Set(value As TiffOrientation)
                ' Orientation cannot be written back to a CIFF file.
                Throw New NotSupportedException("")
            End Set
        End Property

        ''' <summary>
        ''' Same search as Height, but returns element 0 of tag &amp;H1810.
        ''' </summary>
        Public Function Width() As Integer Implements MetaPicture.Width
            If Not mv_Init Then Return 0
            If mv_ImageProps Is Nothing Then Return 0
            With Me
                For lRec As Integer = 0 To .mv_ImageProps.RecordCount - 1
                    Select Case mv_ImageProps.Record(lRec).TypeCode.TagNr()
                        Case &H1810
                            Dim dimensions() As UInteger = CType(mv_ImageProps.RecordValue(lRec), UInteger())
                            Return CInt(dimensions(0))
                    End Select
                Next
            End With
            Return 0
        End Function
        ''' <summary>
        ''' Wraps the bytes of the root-level &amp;H2007 record in a new Binary. It returns Nothing
        ''' when there is no such record or the object is uninitialised.
        ''' </summary>
        Public Function Picture() As Binary
            If Not mv_Init Then Exit Function

            For lRec As Integer = 0 To Directory.RecordCount - 1
                With Directory.Record(lRec)
                    Select Case .TypeCode.TagNr()
                        Case &H2007
                            With Directory
                                Return New Binary(CType(.RecordValue(lRec), Byte()), Nothing, "", BinaryCharSet.Default, -1)
                            End With
                    End Select
                End With
            Next
        End Function
        ''' <summary>
        ''' Every page is reported as 24 bits per pixel, matching SupportedPixelFormats.
        ''' </summary>
        Public Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
            Return 24
        End Function
        Public Shared Function SupportedPixelFormats() As PixelFormat()
            Return {PixelFormat.Format24bppRgb}
        End Function
        ''' <summary>
        ''' Builds an Exif block from the image-properties records. It fills IFD0, the Exif IFD and
        ''' a maker-note IFD, and derives exposure, aperture, focal length, colour space, model and
        ''' dates from record values.
        ''' </summary>
        Public Function ExifObject() As Tiff
            If Not mv_Init Then Return Nothing
            If mv_ImageProps Is Nothing Then Return Nothing
            ' The Tiff is built once and cached. Later calls, including those from THMExport, get
            ' the same object with any changes made to it since.
            If mv_Tiff IsNot Nothing Then
                Return mv_Tiff
            End If
            mv_Tiff = New Tiff(mv_ByteOrder)
            ' The flag is copied when the Tiff is created. Later changes reach it through the
            ' UseEXIF3UTFTagTypes setter.
            mv_Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            mv_Tiff.ExifCreate()
            Dim lHertz As Double
            Dim lIFDMakerNotes As IFDTag
            Dim lExifIFD As IFD
            Dim lMakerIFD As IFD
            ' Page 0 is the IFD0 that ExifCreate set up, and the Exif IFD is then reached through
            ' its ExifIFDPointer tag.
            Dim lIFD0 As IFD = mv_Tiff.Page(0)

            ' Each AddTagFromRecord call copies one record, found by CIFF tag number, into the
            ' given IFD under an Exif tag number. It adds nothing if the record is missing.
            AddTagFromRecord(lIFD0, 271, 2058, -1)
            lIFD0.TagAdd(ExifTag.XResolution, New Bruch_UINT(180UI, 1UI), TIFF_IFDType.Fraction)
            lIFD0.TagAdd(ExifTag.YResolution, New Bruch_UINT(180UI, 1UI), TIFF_IFDType.Fraction)
            lIFD0.TagAdd(ExifTag.ResolutionUnit, 2, TIFF_IFDType.SHORT)
            lIFD0.TagAdd(ExifTag.YCbCrPositioning, 1, TIFF_IFDType.SHORT)
            lIFD0.TagAdd(ExifTag.Orientation, Orientation)
            AddTagFromRecord(lIFD0, 305, 2059, -1)

            lExifIFD = CType(lIFD0.Tag(ExifTag.ExifIFDPointer).Value, IFD)
            lMakerIFD = New IFD(mv_Tiff, lExifIFD, "")
            ' TagAdd returns the new MakerNote tag, so its InternValue can hold a MakerNotes
            ' object backed by lMakerIFD.
            lIFDMakerNotes = lExifIFD.TagAdd(ExifTag.MakerNote, Nothing, TIFF_IFDType.UNDEFINED)
            lIFDMakerNotes.InternValue = New MakerNotes(mv_Tiff, lExifIFD, Nothing, Nothing, lMakerIFD, "Canon", MakerNoteManufaktor.Canon)

            ' Maker-note tags are filled from records. An Index of 0 or 3 copies one element of an
            ' array record, and -1 copies the whole value.
            AddTagFromRecord(lMakerIFD, 1, 4141, -1)
            AddTagFromRecord(lMakerIFD, 2, 4137, -1)
            AddTagFromRecord(lMakerIFD, 3, 4136, -1)
            AddTagFromRecord(lMakerIFD, 4, 4138, -1)
            AddTagFromRecord(lMakerIFD, 6, 2069, -1)
            AddTagFromRecord(lMakerIFD, 7, 2059, -1)
            AddTagFromRecord(lMakerIFD, 8, 6167, 0)
            AddTagFromRecord(lMakerIFD, 9, 2064, -1)
            AddTagFromRecord(lMakerIFD, 10, 4144, -1)
            AddTagFromRecord(lMakerIFD, 12, 6155, 0)
            AddTagFromRecord(lMakerIFD, 13, 4138, -1)
            AddTagFromRecord(lMakerIFD, 15, 4147, -1)
            AddTagFromRecord(lMakerIFD, 16, 6196, 0)
            AddTagFromRecord(lMakerIFD, 18, 4152, -1)
            AddTagFromRecord(lMakerIFD, 19, 4153, -1)
            AddTagFromRecord(lMakerIFD, 21, 6203, -1)
            AddTagFromRecord(lMakerIFD, 22, 6160, 3)
            AddTagFromRecord(lMakerIFD, 147, 4243, -1)
            AddTagFromRecord(lMakerIFD, 168, 4264, -1)
            AddTagFromRecord(lMakerIFD, 169, 4265, -1)
            AddTagFromRecord(lMakerIFD, 170, 4266, -1)
            AddTagFromRecord(lMakerIFD, 174, 4270, -1)
            AddTagFromRecord(lMakerIFD, 180, 4276, -1)
            AddTagFromRecord(lMakerIFD, 181, 4277, -1)
            AddTagFromRecord(lMakerIFD, 192, 4288, -1)
            AddTagFromRecord(lMakerIFD, 193, 4289, -1)

            ' Uses element 5 of maker tag 4 as a signed value v, computing 2^(-v/32). For v = 192
            ' this gives 1/64, stored as 1/64, and for v = -32 it gives 2, stored as 2/1.
            lHertz = 2 ^ (-(CType(lMakerIFD.Tag(4).Value, Short())(5) / 32))
            ' Conversion failures, such as CUInt overflow on extreme values, are swallowed, and
            ' ExposureTime is then left out.
            Try
                If lHertz < 1 Then
                    lExifIFD.TagAdd(ExifTag.ExposureTime, New Bruch_UINT(1UI, CUInt(1 / lHertz)), TIFF_IFDType.Fraction)
                Else
                    lExifIFD.TagAdd(ExifTag.ExposureTime, New Bruch_UINT(CUInt(lHertz), 1UI), TIFF_IFDType.Fraction)
                End If
            Catch

            End Try

            ' Aperture is 2^(u/64) with u from element 4 of maker tag 4, scaled by 10 over 10. For
            ' u = 128 this gives 4, stored as 40/10.
            lExifIFD.TagAdd(ExifTag.FNumber, New Bruch_UINT(CUInt(2 ^ (CType(lMakerIFD.Tag(4).Value, UShort())(4) / 64) * 10), 10UI), TIFF_IFDType.Fraction)
            lExifIFD.TagAdd(ExifTag.ShutterSpeedValue, New Bruch_INT(CType(lMakerIFD.Tag(4).Value, Short())(5), 32), TIFF_IFDType.SFraction)
            AddTagFromRecord(lExifIFD, 37380, 6164, 0)

            ' Maker tag 180 picks the colour space. A value of 1 stores 1, a value of 2 stores 2
            ' and sets interop tag 1 to "R98", any other value adds no ColorSpace, and a missing
            ' tag defaults to 1.
            If lMakerIFD.TagExists(180) Then
                Select Case CUShort(lMakerIFD.Tag(180).Value)
                    Case 1
                        lExifIFD.TagAdd(ExifTag.ColorSpace, 1)
                    Case 2
                        lExifIFD.TagAdd(ExifTag.ColorSpace, 2)
                        CType(lExifIFD.Tag(ExifTag.ExifExif_INTERopIFDPointer).Value, IFD).Tag(1).Value = "R98"
                    Case Else
                End Select
            Else
                lExifIFD.TagAdd(ExifTag.ColorSpace, 1)
            End If
            lExifIFD.TagAdd(ExifTag.ExifImageWidth, Width())
            lExifIFD.TagAdd(ExifTag.ExifImageHeight, Height())
            lExifIFD.TagAdd(ExifTag.FileSource, CByte(3), TIFF_IFDType.UNDEFINED)
            AddTagFromRecord(lExifIFD, 34855, 4124, 0)
            lExifIFD.TagAdd(ExifTag.SceneCaptureType, 0, TIFF_IFDType.SHORT)

            ' Focal length is element 1 of maker tag 2 over element 25 of maker tag 1.
            lExifIFD.TagAdd(ExifTag.FocalLength, New Bruch_UINT(CType(lMakerIFD.Tag(2).Value, UShort())(1), CType(lMakerIFD.Tag(1).Value, UShort())(25)), TIFF_IFDType.Fraction)
            ' Reuses lIFDMakerNotes to hold maker tag 16. Its value selects the model text through
            ' the two parallel tables below.
            lIFDMakerNotes = lMakerIFD.Tag(16)
            If lIFDMakerNotes IsNot Nothing Then
                ' This table and cdata are parallel: the index of a match here picks the text at
                ' the same index in cdata, so entries must be added or removed in both at the same
                ' position.
                Dim inhalt() As UInteger = {
                    &H1010000,
                    &H1040000,
                    &H1060000,
                    &H1080000,
                    &H1090000,
                    &H1100000,
                    &H1110000,
                    &H1120000,
                    &H1130000,
                    &H1140000,
                    &H1150000,
                    &H1160000,
                    &H1170000,
                    &H1180000,
                    &H1190000,
                    &H1210000,
                    &H1230000,
                    &H1240000,
                    &H1250000,
                    &H1260000,
                    &H1270000,
                    &H1290000,
                    &H1300000,
                    &H1310000,
                    &H1340000,
                    &H1350000,
                    &H1360000,
                    &H1370000,
                    &H1380000,
                    &H1390000,
                    &H1400000,
                    &H1410000,
                    &H1420000,
                    &H1440000,
                    &H1450000,
                    &H1470000,
                    &H1490000,
                    &H1520000,
                    &H1530000,
                    &H1540000,
                    &H1550000,
                    &H1560000,
                    &H1570000,
                    &H1590000,
                    &H1640000,
                    &H1650000,
                    &H1660000,
                    &H1668000,
                    &H1700000,
                    &H1740000,
                    &H1750000,
                    &H1760000,
                    &H1780000,
                    &H1790000,
                    &H1800000,
                    &H1810000,
                    &H1870000,
                    &H1880000,
                    &H1900000,
                    &H1920000,
                    &H1940000,
                    &H1950000,
                    &H1960000,
                    &H1970000,
                    &H1990000,
                    &H3010000,
                    &H4040000,
                    &H6040000,
                    &H80000001UI,
                    &H80000167UI,
                    &H80000168UI,
                    &H80000170UI,
                    &H80000174UI,
                    &H80000175UI,
                    &H80000188UI,
                    &H80000189UI,
                    &H80000213UI,
                    &H80000232UI,
                    &H80000234UI,
                    &H80000236UI,
                    &H80000176UI,
                    &H80000190UI,
                    &H80000218UI,
                    &H2550000
                }
                Dim cdata() As String = {
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "G",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "",
                    "Fujifilm FinePIX S2Pro",
                    "Nikon",
                    "Nikon E990",
                    "Minolta DiMAGE 7",
                    "Minolta DiMAGE 5",
                    "Minolta DiMAGE 7i",
                    "Minolta DiMAGE 7HI",
                    "Minolta DiMAGE A1",
                    "Minolta DiMAGE A2",
                    "Minolta DiMAGE Z2",
                    "Pentax",
                    "Canon",
                    "",
                    "",
                    "",
                    "",
                    ""
                }
                ' Array.FindIndex needs a one-argument predicate, so the value being searched for
                ' is passed to ifound through the mv_uiSearch field.
                mv_uiSearch = CUInt(lIFDMakerNotes.Value)
                Dim lIndex As Integer = Array.FindIndex(inhalt, AddressOf ifound)
                If lIndex > -1 Then
                    lIFD0.TagAdd(ExifTag.Model, "5.0 " & cdata(lIndex))
                End If
            End If
            ' Element 0 of record 6158 counts seconds from the start of 1970. The resulting date
            ' is written to all three Exif date tags.
            Dim value As Object = RecordValue(6158)
            If value IsNot Nothing Then
                Dim dt As New DateTime(1970, 1, 1)
                dt = dt.AddSeconds(CType(value, UInteger())(0))
                lIFD0.TagAdd(ExifTag.DateTime, IFD.fromDate(dt), TIFF_IFDType.ASCIIZ)
                lExifIFD.TagAdd(ExifTag.DateTimeDigitized, IFD.fromDate(dt), TIFF_IFDType.ASCIIZ)
                lExifIFD.TagAdd(ExifTag.DateTimeOriginal, IFD.fromDate(dt), TIFF_IFDType.ASCIIZ)
            End If

            ' Fills the interop IFD that ExifCreate linked from the Exif IFD.
            With CType(lExifIFD.Tag(ExifTag.ExifExif_INTERopIFDPointer).Value, IFD)
                .TagAdd(ExifTag.UncompressedImageWidth, Width(), TIFF_IFDType.SHORT)
                .TagAdd(ExifTag.UncompressedImageHeight, Height(), TIFF_IFDType.SHORT)
            End With
            Return mv_Tiff
        End Function
        ''' <summary>
        ''' Produces a thumbnail JPEG carrying the derived Exif data. It uses the embedded
        ''' &amp;H2008 thumbnail when present, and otherwise scales the main &amp;H2007 picture.
        ''' </summary>
        Public Function THMExport() As Binary
            If Not mv_Init Then
                Return Nothing
            End If
            Dim lJ As JPEG
            If ThumbNailExists() Then
                lJ = New JPEG(ThumbNail())
            Else
                lJ = New JPEG(Picture())
                ' The bitmap is taken from the full-size JPEG and then re-encoded as a new JPEG.
                Dim lBMP As Bitmap = lJ.GetThumbFromPicture
                lJ = Nothing
                lJ = New JPEG(lBMP, 75, 34, False)
                ' Safe to dispose here, because the new JPEG was already built from the bitmap.
                lBMP.Dispose()
            End If
            lJ.ConvertToThumbnail()
            Dim lTiff As Tiff = ExifObject()
            ' Writes "THM" into interop tag 1 of the cached Tiff. The next ExifObject call returns
            ' that same object, so ExifImport receives this value, and later callers of ExifObject
            ' see it too.
            CType(CType(lTiff.Page(0).Tag(ExifTag.ExifIFDPointer).Value, IFD).Tag(ExifTag.ExifExif_INTERopIFDPointer).Value, IFD).Tag(1).Value = "THM"
            lJ.ExifImport(ExifObject())
            Return lJ.Data
        End Function
        ''' <summary>
        ''' Search value for ifound, set just before Array.FindIndex runs.
        ''' </summary>
        Private mv_uiSearch As UInteger = 0
        Private Function ifound(ByVal uiValue As UInteger) As Boolean
            Return mv_uiSearch = uiValue
        End Function

        ''' <summary>
        ''' Copies one record value into an IFD and picks the TIFF type from the value's .NET type.
        ''' When Index is 0 or more, only that element of an array value is stored.
        ''' </summary>
        Private Sub AddTagFromRecord(ByVal Page As IFD, ByVal ExifTagNr As UShort, ByVal RecordTagNr As UShort, Optional ByRef Index As Integer = -1)
            Dim lType As TIFF_IFDType
            Dim lObj As Object = RecordValue(RecordTagNr)
            ' Missing records add no tag at all.
            If lObj Is Nothing Then Exit Sub
            Select Case True
                Case TypeOf lObj Is UShort
                    lType = TIFF_IFDType.SHORT
                Case TypeOf lObj Is UShort()
                    lType = TIFF_IFDType.SHORT
                    ' An Index past the end of the array adds nothing, instead of throwing.
                    If Index > -1 Then
                        With CType(lObj, UShort())
                            If Index >= .Length Then Exit Sub
                            lObj = .GetValue(Index)
                        End With
                    End If
                Case TypeOf lObj Is UInteger
                    lType = TIFF_IFDType.LONG
                Case TypeOf lObj Is UInteger()
                    lType = TIFF_IFDType.LONG
                    If Index > -1 Then
                        With CType(lObj, UInteger())
                            If Index >= .Length Then Exit Sub
                            lObj = .GetValue(Index)
                        End With
                    End If
                Case TypeOf lObj Is Byte
                    lType = TIFF_IFDType.BYTE
                Case TypeOf lObj Is Byte()
                    lType = TIFF_IFDType.BYTE
                    If Index > -1 Then
                        With CType(lObj, Byte())
                            If Index >= .Length Then Exit Sub
                            lObj = .GetValue(Index)
                        End With
                    End If
                ' Strings come from ASCII records, stored as null-terminated ASCII. Any other
                ' type, including a CiffDir, is stored as UNDEFINED.
                Case TypeOf lObj Is String
                    lType = TIFF_IFDType.ASCIIZ
                Case Else
                    lType = TIFF_IFDType.UNDEFINED
            End Select
            Page.TagAdd(CType(ExifTagNr, ExifTag), lObj, lType)
        End Sub

        ''' <summary>
        ''' Searches the image-properties directory. It needs mv_ImageProps to be set, which callers
        ''' check first.
        ''' </summary>
        Private Function RecordValue(ByVal TagNr As UShort) As Object
            Return RecordValue(mv_ImageProps, TagNr)
        End Function
        ''' <summary>
        ''' Depth-first search that descends into each directory record before checking later
        ''' siblings. The first non-directory record with the tag wins, and records that are
        ''' directories are never matched by their own tag.
        ''' </summary>
        Private Function RecordValue(ByVal currentDir As CiffDir, ByVal TagNr As UShort) As Object
            Dim l As Object
            For lRec As Integer = 0 To currentDir.RecordCount - 1
                With currentDir.Record(lRec)
                    Select Case .IsDirectory
                        Case True
                            l = RecordValue(.Directory, TagNr)
                            If l IsNot Nothing Then
                                Return l
                            End If
                        Case Else
                            Select Case .TypeCode.TagNr()
                                Case TagNr
                                    Return currentDir.RecordValue(lRec)
                            End Select
                    End Select

                End With
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Resolution is always reported as 180 by 180 DPI, the same value ExifObject writes to
        ''' IFD0, and assignments are ignored.
        ''' </summary>
        Public Property DPI As DPI Implements MetaPicture.DPI
            Get
                Dim lDPI As New DPI()
                With lDPI
                    .Unit = DPIUnit.DPI
                    .XResolution = New Bruch_UINT(180.0)
                    .YResolution = New Bruch_UINT(180.0)
                End With
                Return lDPI
            End Get
            Set(value As DPI)

            End Set
        End Property

        Public Function HasICC() As Boolean
            Return False
        End Function

        Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            Return False
        End Function

        Public Property Comment(ByVal CommentKind As CommentType) As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                Throw New NotSupportedException("")
            End Set
        End Property

        ''' <summary>
        ''' Reads the fixed header. At offset 0 are two byte-order characters, at 2 a 4-byte header
        ''' length, at 6 a 4-character type, at 10 a 4-character subtype, and at 14 two UShorts for
        ''' the version. The function returns 26 as the heap start, or -1 when the byte-order mark
        ''' is unknown.
        ''' </summary>
        Private Function ReadHeader(ByVal Data As Binary) As Integer
            Dim lPos As Integer = 2
            mv_ByteOrder = Data.getString(0, 2)
            Select Case mv_ByteOrder
                Case Intel
                Case Motorola
                Case Else
                    ' Reports the bad mark through the Error container before returning -1, so
                    ' constructors can mark the object uninitialised.
                    [Error].Raise(&H80040001, "", Me.GetType.Name & ": ", "")
                    Return -1
            End Select
            ' Set before the integer reads below, so the header length and version words are read
            ' in the detected order.
            Data.ByteOrder = mv_ByteOrder

            mv_HeaderLength = Data.getInteger(lPos)
            lPos += 4
            mv_Type = Data.getString(lPos, 4)
            lPos += 4
            mv_SubType = Data.getString(lPos, 4)
            lPos += 4

            Select Case Data.ByteOrder
                Case Intel
                    ' With Intel order the word at offset 16 is printed first. With the other
                    ' order the word at offset 14 comes first.
                    Version = Data.getUShort(lPos + 2) & "/" & CStr(Data.getUShort(lPos))
                Case Else
                    Version = Data.getUShort(lPos) & "/" & CStr(Data.getUShort(lPos + 2))
            End Select
            ' The returned start is the fixed 26, not mv_HeaderLength.
            lPos += 12
            Return lPos
        End Function
        ''' <summary>
        ''' Writes the header fields one per line and then the indented directory dump. An
        ''' uninitialised object produces a single message line instead.
        ''' </summary>
        Public Function [Structure](Optional ByVal indent As Integer = 0, Optional ByVal indentspaces As String = vbTab, Optional ByVal indentchr As Char = " "c) As String Implements MetaPicture.Structure
            Dim strOut As New StringBuilder
            If Not mv_Init Then
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "Kein gültiges CIFF-File")
            Else
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & Version)
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & mv_Type)
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & mv_SubType)
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & mv_HeaderLength.ToString)
                strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "" & indentchr & mv_ByteOrder)
                If Directory IsNot Nothing Then
                    strOut.AppendLine(JPEG.Indent(indent, indentspaces) & "")
                    indent += 1
                    strOut.AppendLine(Directory.Structure(indent, indentspaces, indentchr))
                    indent -= 1
                End If
            End If

            ' Removes the final two-character line break from the last AppendLine.
            Return strOut.ToString(0, strOut.Length - 2)
        End Function

        ''' <summary>
        ''' Combined flags for the capabilities this class reports to callers.
        ''' </summary>
        Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
            Return RenraRia.Picture.SupportedFeatures.GDIPlus Or RenraRia.Picture.SupportedFeatures.BitmapSource Or RenraRia.Picture.SupportedFeatures.DPI Or RenraRia.Picture.SupportedFeatures.Exif Or RenraRia.Picture.SupportedFeatures.Structure
        End Function

        Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
            Return RenraRia.Picture.SupportedFeatures.GDIPlus
        End Function

        Private mv_ByteOrder As String = ""

        Private mv_Type As String
        Private mv_SubType As String
        Private mv_HeaderLength As Integer
        Public Version As String
        Public Directory As CiffDir
        Private mv_Init As Boolean = False
        Private mv_Tiff As Tiff = Nothing

        Private mv_ImageProps As CiffDir

        ''' <summary>
        ''' Returns the nested directory of the first root-level record with tag &amp;H300A, where
        ''' the size, orientation and Exif source records are looked up. It returns Nothing before
        ''' initialisation or when no such record exists.
        ''' </summary>
        Private Function FindImageProps() As CiffDir
            If mv_Init Then
                For lRec As Integer = 0 To Directory.RecordCount - 1
                    With Directory.Record(lRec)
                        Select Case .TypeCode.TagNr
                            Case &H300A
                                Return .Directory
                        End Select
                    End With
                Next
            End If
            Return Nothing
        End Function

        Protected _UseEXIF3UTFTagTypes As Boolean = False

        ''' <summary>
        ''' The setter also pushes the new value to an already built Tiff, so the cached Exif object
        ''' stays in step.
        ''' </summary>
        Public Property UseEXIF3UTFTagTypes As Boolean
            Get
                Return _UseEXIF3UTFTagTypes
            End Get
            Set(Value As Boolean)
                _UseEXIF3UTFTagTypes = Value
                If mv_Tiff IsNot Nothing Then
                    mv_Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
                End If
            End Set
        End Property

        ''' <summary>
        ''' Collects errors raised while reading the header, such as an unknown byte-order mark.
        ''' </summary>
        Public [Error] As New ErrorContainer("")

        Public Property UseICCProfile As Boolean = False
    End Class

End Namespace
