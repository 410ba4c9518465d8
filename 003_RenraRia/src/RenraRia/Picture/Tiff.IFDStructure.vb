Imports System.IO
Imports RenraRia.Picture.ICaptionWriter
Imports RenraRia.Picture.XMP

Namespace RenraRia.Picture
''' <summary>
''' Represents a Tag Image File Format image
''' </summary>
<DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
Partial Public Class Tiff
    Inherits TiffContainer
    Implements MetaPicture, UNI_Tiff

    ''' <summary>
    ''' Creates a structure string for the specified IFD
    ''' </summary>
    ''' <param name="iIFD">The IFD to create the structure string from</param>
    ''' <param name="indent">The starting indent value, optional, Default=0</param>
    ''' <param name="indentString">The indent string, optional, Default=TABULATOR</param>
    ''' <param name="separator">The separator between the tag name and data, optional, Default=blank</param>
    ''' <returns>A string of the IFD structure</returns>
    Public Shared Function IFDStructure(iIFD As IFD, Optional indent As Integer = 0, Optional indentString As String = vbTab, Optional separator As Char = " ") As String
        ' The listing is built line by line with AppendLine; each nested IFD, maker note or
        ' embedded block is produced by a recursive call or a decoder's Structure method and
        ' appended as one block.
        Dim str As New System.Text.StringBuilder
        Dim sTags() As IFDTag
        Dim sName As String
        Dim i As Integer

        With iIFD
            ' The header is written at the caller's indent, its address and count lines one step
            ' deeper, and the tag lines two steps deeper.
            str.AppendLine(JPEG.Indent(indent, indentString) & "IFD: " & separator & .Name)
            indent += 1
            str.AppendLine(JPEG.Indent(indent, indentString) & "Address: " & separator & .ReadAddress)
            str.AppendLine(JPEG.Indent(indent, indentString) & "Next ChildAddress: " & separator & .ChildAddress.ToString)
            str.AppendLine(JPEG.Indent(indent, indentString) & "IFD Data Length: " & separator & .DataLength)
            str.AppendLine(JPEG.Indent(indent, indentString) & "Tags: " & separator & .Count)
            indent += 1
            sTags = .Tags(VariantType.Object)
            ' When the IFD belongs to a plain TIFF, every IFD in it, sub-IFDs included, takes the
            ' TIFF_ID branch and is named by StimTag, whatever its own name is.
            If (.Root IsNot Nothing) AndAlso (TypeOf .Root Is Tiff) AndAlso (CType(.Root, Tiff).IDName = TIFF_ID) Then
                sName = TIFF_ID
            Else
                ' Otherwise the branch is chosen from the first three letters of the lowercased
                ' IFD name. For example, a name "Exif" gives "exi".
                sName = Microsoft.VisualBasic.Strings.Left(.Name.ToLower, 3)
            End If
            Select Case True
                ' Only names starting with these prefixes and at most seven characters long get
                ' the Exif tag names, the descent into nested data and the payload decoding below.
                Case (sName = "exi" OrElse sName = "sub" OrElse sName = "int" OrElse sName = "mak") AndAlso (.Name.Length <= 7)
                    For i = 0 To .Count - 1
                        ' Offset tags also show where their value lies in brackets. Inline values
                        ' show only type and length.
                        If (sTags(i).IsOffset = True) Then
                            str.AppendLine(JPEG.Indent(indent, indentString) & sTags(i).TiffName & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & " [" & sTags(i).ValueOffset & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        Else
                            str.AppendLine(JPEG.Indent(indent, indentString) & sTags(i).TiffName & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        End If
                        ' Go inside
                        Select Case True
                            ' A nested IFD is listed one level deeper by calling this method
                            ' again. The indent is stepped back afterwards so the following tags
                            ' line up again.
                            Case (TypeOf sTags(i).Value Is IFD)
                                indent += 1
                                str.AppendLine(IFDStructure(CType(sTags(i).Value, IFD), indent, indentString, separator))
                                indent -= 1
                            Case (TypeOf sTags(i).Value Is IFD())
                                indent += 1
                                ' The tag's Length is used as the element count, so the IFD array
                                ' must hold at least that many entries.
                                For j As Integer = 0 To sTags(i).Length - 1
                                    str.AppendLine(IFDStructure(CType(sTags(i).Value, IFD())(j), indent, indentString, separator))
                                Next
                                indent -= 1
                            ' When the maker note can be read as an IFD, it is listed like any
                            ' other IFD. Otherwise its raw bytes are dumped instead.
                            Case (TypeOf sTags(i).Value Is MakerNotes)
                                indent += 1
                                With CType(sTags(i).Value, MakerNotes)
                                    If (.ID IsNot Nothing) Then
                                        str.AppendLine(JPEG.Indent(indent, indentString) & "ID: " & separator & Conv2Printable(.ID.getString(0, -1)))
                                    End If
                                    If (.Accessable = True) Then
                                        str.AppendLine(IFDStructure(.IFD, indent, indentString, separator))
                                    Else
                                        Dim l As Integer = .BinData.Count
                                        Dim addString As String = ""
                                        ' The dump is capped at 200 bytes. For example, a 350-byte
                                        ' block prints its first 200 bytes and then "
                                        ' truncated...".
                                        If (l > 200) Then
                                            l = 200
                                            addString = " truncated..."
                                        End If
                                        str.AppendLine(JPEG.Indent(indent, indentString) & "Data: " & JoinBytes(.BinData.getByteArray(0, l), ", ") & addString)
                                    End If
                                End With
                                indent -= 1
                        End Select
                        ' Some tags carry an embedded format. Each is decoded and listed beneath
                        ' the tag line, independently of the generic descent above.
                        Select Case sTags(i).Tag
                            Case ExifTag.IPTC, ExifTag.IPTC2
                                indent += 1
                                ' Every decoder runs in its own Try, so a malformed block prints
                                ' only the exception message at the nested indent, and the rest of
                                ' the listing goes on.
                                Try
                                    Dim iptcData As New IPTC(CType(sTags(i).Value, Binary), RenraRia.Metadata.IPTC.DefaultEscapeSequences())
                                    str.AppendLine(iptcData.Structure(indent, indentString, separator))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.xmp
                                indent += 1
                                Try
                                    ' The XMP packet is wrapped as a UTF-8 Binary under the XMP_ID
                                    ' name before the XMP document parses it.
                                    Dim xmpDoc As New XMP.Document(New Binary(sTags(i).Value, Nothing, XMP_ID, BinaryCharSet.UTF8, -1))
                                    str.AppendLine(xmpDoc.Structure(indent, indentString, separator))
                                    xmpDoc = Nothing
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.APP13
                                indent += 1
                                Try
                                    Dim a13 As New App13(CType(sTags(i).Value, Binary))
                                    str.AppendLine(a13.Structure(indent, indentString, separator))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.ICC_Profile
                                indent += 1
                                Try
                                    ' The tag value is cast to a Byte array here, so an ICC tag
                                    ' held in another form ends in the Catch and prints its
                                    ' message.
                                    Dim iccProfile As New ColorProfile.ICC(New Binary(CType(sTags(i).Value, Byte()), "ICC_Profile", "", BinaryCharSet.Default, -1))
                                    str.AppendLine(iccProfile.Structure(indent, indentString, separator))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.UserComment
                                indent += 1
                                Try
                                    ' The first line shows the character-code prefix, taken from
                                    ' the first element of the tag read as ASCIIZ strings.
                                    str.AppendLine(JPEG.Indent(indent, indentString) & "Code: " & separator & ASCIIZ(CType(sTags(i).ValueBySpecialIFDTypeArray(TIFF_IFDType.ASCIIZ), String())(0)))
                                    ' The comment text is then converted using the root's byte
                                    ' order, so the IFD must be attached to a root here.
                                    str.AppendLine(JPEG.Indent(indent, indentString) & JPEG.MakeBinaryReadable(Picture.ConvertUserCommentTagToString(sTags(i), iIFD.Root.ByteOrder), indent, indentString, separator, True))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & separator & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.WindowsTitle, ExifTag.WindowsComment, ExifTag.WindowsAuthor, ExifTag.WindowsSubject
                                indent += 1
                                Try
                                    ' The Windows tags hold UTF-16 little-endian text as bytes,
                                    ' which is why Encoding.Unicode decodes them.
                                    str.AppendLine(JPEG.Indent(indent, indentString) & JPEG.MakeBinaryReadable(System.Text.Encoding.Unicode.GetString(CType(sTags(i).Value, Byte())), indent, indentString, separator, True))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & separator & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.WindowsKeywords
                                indent += 1
                                Try
                                    str.AppendLine(JPEG.Indent(indent, indentString) & JPEG.MakeBinaryReadable(System.Text.Encoding.Unicode.GetString(CType(sTags(i).Value, Byte())), indent, indentString, separator, True))
                                Catch ex As Exception
                                    str.AppendLine(JPEG.Indent(indent, indentString) & separator & ex.Message)
                                End Try
                                indent -= 1
                            Case ExifTag.ThumbNail
                                indent += 1
                                Try
                                    ' The thumbnail comes from the IFD itself rather than from
                                    ' this tag's value. Any failure while parsing it is ignored
                                    ' silently, and no line is written.
                                    Dim thumb As Binary = iIFD.ThumbNail
                                    If (thumb IsNot Nothing) Then
                                        Dim jj As New JPEG(thumb)
                                        thumb = Nothing
                                        str.AppendLine(jj.Structure(indent, indentString, separator))
                                        jj = Nothing
                                    End If
                                Catch
                                End Try
                                indent -= 1
                        End Select
                    Next
                ' GPS tags are named with GPS names. There is no descent here, because GPS values
                ' never get recursed into.
                Case (sName = "gps")
                    For i = 0 To .Count - 1
                        If (sTags(i).IsOffset = True) Then
                            str.AppendLine(JPEG.Indent(indent, indentString) & sTags(i).GPSName & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & " [" & sTags(i).ValueOffset & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        Else
                            str.AppendLine(JPEG.Indent(indent, indentString) & sTags(i).GPSName & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        End If
                    Next
                Case (sName = TIFF_ID)
                    For i = 0 To .Count - 1
                        If (sTags(i).IsOffset = True) Then
                            str.AppendLine(JPEG.Indent(indent, indentString) & CType(sTags(i).Tag, StimTag).ToString & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & " [" & sTags(i).ValueOffset & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        Else
                            str.AppendLine(JPEG.Indent(indent, indentString) & CType(sTags(i).Tag, StimTag).ToString & ")" & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        End If
                        ' Go inside
                        If (TypeOf sTags(i).Value Is IFD) Then
                            indent += 1
                            ' The nested call leaves out the separator, so sub-IFDs in this branch
                            ' always use the default blank separator.
                            str.AppendLine(IFDStructure(CType(sTags(i).Value, IFD), indent, indentString))
                            indent -= 1
                        End If
                    Next
                ' Unrecognised IFDs show bare tag numbers without names, but they still descend
                ' into nested IFDs.
                Case Else
                    For i = 0 To .Count - 1
                        Select Case True
                            Case (sTags(i).IsOffset = True)
                                str.AppendLine(JPEG.Indent(indent, indentString) & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & " [" & sTags(i).ValueOffset & "]" & separator & TranslateTagValues(sTags(i), ", "))
                            Case Else
                                str.AppendLine(JPEG.Indent(indent, indentString) & (CUInt(sTags(i).Tag)).ToString & " " & sTags(i).ValueType.ToString & " " & sTags(i).Length.ToString & "]" & separator & TranslateTagValues(sTags(i), ", "))
                        End Select
                        ' Go inside
                        If (TypeOf sTags(i).Value Is IFD) Then
                            indent += 1
                            str.AppendLine(IFDStructure(CType(sTags(i).Value, IFD), indent, indentString))
                            indent -= 1
                        End If
                    Next
            End Select
            indent -= 2
        End With
        ' The last AppendLine leaves a two-character line break at the end, and it is cut off
        ' here. Callers AppendLine the result, so without this cut nested blocks would leave blank
        ' lines behind. The header lines make sure the text is never shorter than two characters.
        Return str.ToString(0, str.Length - 2)
    End Function
    ''' <summary>
    ''' Apply value replacements for IFD tag values
    ''' </summary>
    ''' <param name="iTag">A <see cref="IFDTag" /> to be used on the conversion</param>
    ''' <param name="separator">The separator char between the array values</param>
    ''' <returns>A suitable string containing the value</returns>
    Public Shared Function TranslateTagValues(iTag As IFDTag, separator As String) As String
        ' n is the last index to show. It is capped below so that long arrays print at most 200
        ' values.
        Dim n As Integer = CInt(iTag.Length) - 1

        If (IsNothing(iTag.Value) = True) Then
            Return ""
        ElseIf (iTag.ValueType = TIFF_IFDType.ASCIIZ) OrElse (TypeOf iTag.Value Is String) Then
            Return Conv2Printable(iTag.Value.ToString)
        Else
            ' Container values print only a short label ending in "(". Their content is listed
            ' separately by IFDStructure.
            If (TypeOf iTag.Value Is IFD) Then
                With CType(iTag.Value, IFD)
                    Return "IFD: " & .Name & "("
                End With
            End If
            If (TypeOf iTag.Value Is IFD()) Then
                Dim ia() As IFD = iTag.Value
                Dim s As String = ""
                For j As Integer = 0 To ia.GetUpperBound(0)
                    s &= separator & CType(ia.GetValue(j), IFD).Name
                Next
                ' Every name is prefixed with the separator, and Mid from position 3 drops the
                ' leading one. This assumes a two-character separator: with ", " and names A and
                ' B, s is ", A, B" and the result is "A, B".
                Return "" & Mid(s, 3) & "("
            End If
            If (TypeOf iTag.Value Is MakerNotes) Then
                Return "" & CType(iTag.Value, MakerNotes).Manufactor & "("
            End If
            ' A Binary value prints only its name, never its bytes.
            If (TypeOf iTag.Value Is Binary) Then
                Return CType(iTag.Value, Binary).Name
            End If
            ' A single-element tag (Length 1) is printed directly via ToString, with no array
            ' handling.
            If (n = 0) Then Return iTag.Value.ToString
            If (n > 199) Then n = 199
            Dim retString(n) As String
            Dim i As Integer = 0
            ' The value must be an Array at this point. Filling stops after index n, so no more
            ' than n+1 elements are read.
            For Each bb In CType(iTag.Value, Array)
                retString(i) = bb.ToString
                If (i = n) Then Exit For
                i += 1
            Next
            ' The truncation note is added only when the cap cut n below the real last index. For
            ' example, Length 500 gives n 199, so 200 values are shown followed by "
            ' [truncated...]".
            If (n < iTag.Length - 1) Then
                Return String.Join(separator, retString) & " [truncated...]"
            Else
                Return String.Join(separator, retString)
            End If
        End If
    End Function
    ''' <summary>
    ''' Join an array bytes to a printable text
    ''' </summary>
    ''' <param name="iArrayV">An array of bytes</param>
    ''' <param name="separator">The separator between the bytes (optional, default=" ")</param>
    ''' <returns>A string</returns>
    Public Shared Function JoinBytes(iArrayV() As Byte, Optional separator As String = " ") As String
        ' A null array gives an empty string. An empty array also gives an empty string, because
        ' String.Join over zero elements returns "".
        If (iArrayV Is Nothing) Then Return ""
        Dim retV(iArrayV.GetUpperBound(0)) As String
        For i As Integer = 0 To iArrayV.GetUpperBound(0)
            ' Each byte becomes its decimal text through implicit conversion. For example, {0,
            ' 255} with ", " gives "0, 255".
            retV(i) = iArrayV(i)
        Next
        Return String.Join(separator, retV)
    End Function
    ''' <summary>
    ''' Cleanup a string by converting control characters to their character codes
    ''' </summary>
    ''' <param name="iString">The source text</param>
    ''' <returns>A string</returns>
    Public Shared Function Conv2Printable(iString As String) As String
        ' The initial capacity equals the input length. The buffer grows when control codes expand
        ' into longer markers.
        Dim sb As New System.Text.StringBuilder(iString.Length)

        For i As Integer = 0 To iString.Length - 1
            ' Asc yields the character code, so only codes below 32 are replaced, and all other
            ' characters pass through unchanged.
            Dim ch As Int32 = Asc(iString.Substring(i, 1))
            Select Case ch
                ' A NUL character becomes a single "±" so that padding and terminators stay
                ' visible.
                Case 0
                    sb.Append("±")
                ' Any other control character becomes its code between bars. For example, a tab
                ' (9) becomes "|#9|".
                Case Is < 32
                    sb.Append($"|#{ch}|")
                Case Else
                    sb.Append(iString.Substring(i, 1))
            End Select
        Next
        Return sb.ToString
    End Function
End Class
End Namespace
