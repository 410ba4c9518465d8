' Builds the display nodes for one metadata tag inside a tree of image metadata. ExifNodeAdd
' inspects the tag's value and picks one rendering per case. Nested directories, TIFF pages and
' readable maker notes go to the IFD overload of ExifNodeAdd, which recurses. Binary blocks, XMP,
' strings, comments, single values and numeric arrays each become text nodes. The method colours
' and keys both the new node and the node that owns the target collection. It reads the shared
' _Resources strings and mv_ContextMenu, so both must be set before nodes are built.
Imports RenraRia.Picture
Imports PT = RenraRia.Picture

Namespace Global
    Partial Public Class ExifView
#If False Then ' repeat: declared in another file of this class
        Implements Localization.ILocalizationResource
#End If

#Region "Module Globals"
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Localized texts read by index; entries 67 and 69 label warning nodes for tag 37510.
        ''' </summary>
        Private Shared _Resources() As String
        ''' <summary>
        ''' Menu attached to every node created for an entry of an IFD array.
        ''' </summary>
        Private WithEvents mv_ContextMenu As ContextMenuStrip
#End If

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Adds the rendering of tg under tnc and returns after the first matching case, so earlier
        ''' checks take priority over later ones. tnc must be the Nodes collection of an existing
        ''' node, because almost every branch restyles or renames tn.Parent. When append is True,
        ''' node keys come from tg.TiffName; otherwise they come from the tag number in decimal.
        ''' </summary>
        Public Sub ExifNodeAdd(ByVal tnc As TreeNodeCollection, ByRef tg As PT.IFDTag, ByVal imgType As Integer, Optional ByVal append As Boolean = True)
            Select Case TypeOf tg.Value Is PT.IFD
                Case True
                    ' A nested directory is passed on whole with False as the fourth argument, and
                    ' the caller's append flag is kept.
                    ExifNodeAdd(tnc, DirectCast(tg.Value, PT.IFD), imgType, False, append)
                    Return
                Case False
            End Select
            Select Case TypeOf tg.Value Is PT.Tiff
                Case True
                    ' Only the first page of an embedded TIFF is shown.
                    ExifNodeAdd(tnc, DirectCast(tg.Value, PT.Tiff).Page(0), imgType, False, append)
                    Return
                Case False
            End Select
            Select Case TypeOf tg.Value Is PT.MakerNotes
                Case True
                    ' Maker notes with a readable directory are walked like any IFD; the rest are
                    ' shown as raw bytes.
                    Select Case DirectCast(tg.Value, PT.MakerNotes).Accessable
                        Case True
                            ExifNodeAdd(tnc, DirectCast(tg.Value, PT.MakerNotes).IFD, imgType, False, append)
                            Return
                        Case False
                            '' Dump the raw MakerNotes binary data
                            Dim ValueToDump() As Byte = DirectCast(tg.Value, MakerNotes).BinData.getByteArray
                            Dim upb As Integer = ValueToDump.GetUpperBound(0)
                            '' Dump max of 200
                            upb = If(upb > 199, 199, upb)
                            Dim sdump(upb) As String
                            For ctr As Integer = 0 To upb
                                sdump(ctr) = ValueToDump.GetValue(ctr).ToString
                            Next
                            ' The original bound is compared with the capped one, so the trailing
                            ' "..." appears only when bytes were cut off. In the 500-byte example,
                            ' 499 > 199.
                            If ValueToDump.GetUpperBound(0) > upb Then
                                Dim tn As TreeNode = tnc.Add(String.Concat(String.Join("!", sdump), "..."))
                                ' The owning node is painted red to mark maker notes that could
                                ' not be parsed.
                                tn.Parent.BackColor = Color.Red
                                tn.Parent.ForeColor = Color.White
                                tn = Nothing
                            Else
                                Dim tn As TreeNode = tnc.Add(String.Join("!", sdump))
                                tn.Parent.BackColor = Color.Red
                                tn.Parent.ForeColor = Color.White
                                tn = Nothing
                            End If
                    End Select
                    Return
                Case False
            End Select
            Select Case TypeOf tg.Value Is Binary
                Case True
                    ' Only tags 33723 and 34152 get a size node; a Binary value under any other
                    ' tag returns without adding anything.
                    Select Case CUShort(tg.Tag)
                        Case 33723, 34152
                            ' Shows only the byte count as formatted by FormatBytes, not the
                            ' content.
                            Dim tn As TreeNode = tnc.Add(String.Concat("", FormatBytes(DirectCast(tg.Value, Binary).Count)))
                            tn.Parent.ForeColor = Color.White
                            tn.Parent.BackColor = Color.Blue
                            ' Both the new node and its parent get the same key, so a later key
                            ' search can find either one.
                            If append Then
                                tn.Parent.Name = tg.TiffName
                                tn.Name = tg.TiffName
                            Else
                                tn.Parent.Name = CUShort(tg.Tag).ToString
                                tn.Name = CUShort(tg.Tag).ToString
                            End If
                            tn = Nothing
                    End Select
                    Return
                Case False
            End Select
            If tg.Tag = PT.ExifTag.XMP Then
                Dim tn As TreeNode
                ' Each byte of the value becomes one character, so the packet is read one byte per
                ' character rather than decoded.
                Dim sdump As Char() = New Char(tg.Length - 1) {}
                If sdump.Length > 0 Then
                    Array.Copy(DirectCast(tg.Value, Byte()), 0, sdump, 0, tg.Length)
                End If
                Dim s1 As String = New String(sdump)
                ' Embedded nulls are removed so they do not cut off or corrupt the node text.
                Dim ss1 As String = s1.Replace(vbNullChar, "")
                tn = tnc.Add(ss1)
                tn.Parent.ForeColor = Color.Black
                tn.Parent.BackColor = Color.LightCyan
                If append Then
                    tn.Parent.Name = tg.TiffName
                    tn.Name = tg.TiffName
                Else
                    tn.Parent.Name = CUShort(tg.Tag).ToString
                    tn.Name = CUShort(tg.Tag).ToString
                End If
                tn.ToolTipText = ss1
                tn = Nothing
                Return
            End If
            ' ASCIIZ and UTF8 values share this branch; a Nothing value returns with no node
            ' added.
            Select Case ({PT.TIFF_IFDType.ASCIIZ, PT.TIFF_IFDType.UTF8}.Contains(tg.ValueType))
                Case True
                    Dim metavalue As Object = tg.Value
                    Select Case metavalue Is Nothing
                        Case False : Exit Select
                        Case True : Return
                    End Select
                    ' Tag 37510 stored as text in a directory with an empty name gets a warning
                    ' node, with the actual text placed beneath it.
                    If CUShort(tg.Tag) = 37510 AndAlso TryCast(tg.Parent, IFD) IsNot Nothing AndAlso CType(tg.Parent, IFD).Name = "" Then
                        Dim tn As TreeNode = tnc.Add(_Resources(67))
                        tn.BackColor = Color.DarkRed
                        tn.ForeColor = Color.White
                        tn.Parent.BackColor = Color.DarkRed
                        tn.Parent.ForeColor = Color.White
                        If append Then
                            tn.Parent.Name = tg.TiffName
                            tn.Name = tg.TiffName
                        Else
                            tn.Parent.Name = CUShort(tg.Tag).ToString
                            tn.Name = CUShort(tg.Tag).ToString
                        End If
                        ' Trailing nulls are trimmed and inner ones become line breaks. For
                        ' example, "ab" & Null & "cd" & Null & Null becomes "ab" & vbCr & "cd".
                        Dim s As String = CType(tg.Value, String).TrimEnd(vbNullChar).Replace(vbNullChar, vbCr)
                        Dim t As TreeNode = tn.Nodes.Add(s)
                        t.ToolTipText = s
                        t = Nothing
                        tn = Nothing
                    Else
                        Dim multicode As String = DirectCast(tg.Value, String)
                        Dim asm As Boolean = False
                        ' The whole string is tested once; only when it passes are the individual
                        ' pieces tested and converted.
                        Select Case IsCharSetUTF8(multicode)
                            Case True
                                asm = True
                            Case False
                        End Select
                        ' A multi-string value keeps one array entry per string. A trailing null
                        ' leaves an empty last entry, so "A" & Null shows as "A±".
                        Dim stv() As String = multicode.Split(vbNullChar)
                        multicode = Nothing
                        ' Value type 129 skips the ANSI conversion and keeps its strings as they
                        ' are.
                        Select Case CUShort(tg.ValueType)
                            Case 129
                            Case Else
                                Select Case asm
                                    Case True
                                        ' convert Asciiz array to ansi
                                        For ctr As Integer = 0 To stv.GetUpperBound(0)
                                            Select Case IsCharSetUTF8(stv(ctr))
                                                Case True : stv(ctr) = ConvertUTF82Ansi(stv(ctr))
                                                Case False
                                            End Select
                                        Next
                                End Select
                        End Select
                        ' The node text joins the pieces with "±" so they fit on one line, while
                        ' the tooltip puts each piece on its own line.
                        Dim tn As TreeNode = tnc.Add(String.Join("±", stv))
                        tn.ToolTipText = String.Join(Environment.NewLine, stv)
                        Select Case append
                            Case True
                                tn.Parent.Name = tg.TiffName
                                tn.Name = tg.TiffName
                            Case False
                                tn.Parent.Name = CUShort(tg.Tag).ToString
                                tn.Name = CUShort(tg.Tag).ToString
                        End Select
                        ' The source tag is stored on the node so later handlers can reach the
                        ' metadata behind it.
                        tn.Tag = tg
                        tn = Nothing
                    End If
                    Return
                Case False
            End Select
            ' A single value is shown through its ToString. This check comes before the IFD-array
            ' check below.
            If tg.Length = 1UL Then
                Dim tn As TreeNode = tnc.Add(tg.Value.ToString)
                Select Case append
                    Case True
                        tn.Parent.Name = tg.TiffName
                        tn.Name = tg.TiffName
                    Case False
                        tn.Parent.Name = CUShort(tg.Tag).ToString
                        tn.Name = CUShort(tg.Tag).ToString
                End Select
                tn = Nothing
                Return
            End If
            ' A zero-length tag shows nothing.
            If tg.Length = 0UL Then
                Return
            End If
            Select Case TypeOf tg.Value Is IFD()
                Case True
                    Dim ifdcoll() As IFD = DirectCast(tg.Value, IFD())
                    For ctr As Integer = 0 To ifdcoll.GetUpperBound(0)
                        ' Each sub-directory node is first created with its Name as both key and
                        ' text. The key is then overwritten by the shared key rule below.
                        Dim tn As TreeNode = tnc.Add(ifdcoll(ctr).Name, ifdcoll(ctr).Name)
                        tn.Tag = tg
                        ' Directory nodes get the shared context menu and carry tg, which gives
                        ' menu handlers the tag that owns the array.
                        tn.ContextMenuStrip = mv_ContextMenu
                        tn.Parent.ForeColor = Color.White
                        tn.Parent.BackColor = Color.ForestGreen
                        Select Case append
                            Case True
                                tn.Parent.Name = tg.TiffName
                                tn.Name = tg.TiffName
                            Case False
                                tn.Parent.Name = CUShort(tg.Tag).ToString
                                tn.Name = CUShort(tg.Tag).ToString
                        End Select
                        ' The recursion fills the directory's own node, so nested directories nest
                        ' in the tree.
                        ExifNodeAdd(tn.Nodes, ifdcoll(ctr), imgType, False, append)
                        tn = Nothing
                    Next
                    Return
                Case False
            End Select
            ' The parent is cast to IFD; special decoding applies only when the first four
            ' characters of its name, lower-cased, equal "gps" or "exif".
            Select Case Left(CType(tg.Parent, IFD).Name, 4).ToLower
                Case "gps", "exif"
                    Select Case CUShort(tg.Tag)
                        Case 37510
                            Dim dattyp() As Byte = DirectCast(tg.Value, Byte())
                            ' The first 8 bytes are treated as a header that is shown as the node
                            ' text. A value shorter than that gets the resource 69 warning
                            ' instead.
                            Select Case tg.Length >= 8L
                                Case True
                                    ' Decoded with the system default code page; nulls are removed
                                    ' so a zero-padded header shows as its letters only.
                                    Dim phrase As String = System.Text.Encoding.Default.GetString(dattyp, 0, 8).Replace(vbNullChar, "")
                                    Dim tn As TreeNode = tnc.Add(phrase)
                                    Select Case append
                                        Case True
                                            tn.Parent.Name = tg.TiffName
                                            tn.Name = tg.TiffName
                                        Case False
                                            tn.Parent.Name = CUShort(tg.Tag).ToString
                                            tn.Name = CUShort(tg.Tag).ToString
                                    End Select
                                    tn.Parent.BackColor = Color.LightGray
                                    ' Only bytes beyond the 8-byte header produce a child, decoded
                                    ' with the root's byte order. For example, 20 bytes give a
                                    ' header plus a child built from the whole array.
                                    Select Case tg.Length > 8L
                                        Case True
                                            Dim tnn As TreeNode = tn.Nodes.Add(PT.Picture.ConvertUserCommentValueToString(dattyp, tg.Root.ByteOrder))
                                            tnn.ToolTipText = tnn.Text
                                            tnn = Nothing
                                        Case False
                                    End Select
                                    tn = Nothing
                                Case False
                                    Dim tn As TreeNode = tnc.Add(_Resources(69))
                                    Select Case append
                                        Case True
                                            tn.Parent.Name = tg.TiffName
                                            tn.Name = tg.TiffName
                                        Case False
                                            tn.Parent.Name = CUShort(tg.Tag).ToString
                                            tn.Name = CUShort(tg.Tag).ToString
                                    End Select
                                    tn.ForeColor = Color.White
                                    tn.BackColor = Color.DarkRed
                                    tn = Nothing
                            End Select
                            Return
                        Case 40093, 40092, 40094, 40095, 40091 ' XPAuthor, XPComment, XPKeywords, XPSubject, XPTitle
                            Dim ba() As Byte = DirectCast(tg.Value, Byte())
                            ' The bytes are decoded as little-endian UTF-16 across the full array,
                            ' so any terminating zero pair stays in the text.
                            Dim tn As TreeNode = tnc.Add(System.Text.Encoding.Unicode.GetString(DirectCast(tg.Value, Byte()), 0, ba.Length))
                            Select Case append
                                Case True
                                    tn.Parent.Name = tg.TiffName
                                    tn.Name = tg.TiffName
                                Case False
                                    tn.Parent.Name = CUShort(tg.Tag).ToString
                                    tn.Name = CUShort(tg.Tag).ToString
                            End Select
                            tn = Nothing
                            Return
                        Case Else
                    End Select
                Case Else
            End Select
            ' Fallback for numeric arrays: at most 200 elements are listed.
            Dim len As Integer = CInt(tg.Length)
            Select Case len
                ' A value of 350 elements is cut to 200 and marked with "...". The tooltip is
                ' copied before spaces are swapped, so it keeps the plain listing.
                Case Is > 200
                    len = 200
                    Dim ts As String = MakerNotes.ListNumberArray(DirectCast(tg.Value, Array), len, False)
                    Dim tn As TreeNode = tnc.Add(String.Concat(ts, "..."))
                    tn.ToolTipText = tn.Text
                    ' Spaces between numbers become "!" in the visible text, matching the raw-byte
                    ' dump above.
                    tn.Text = tn.Text.Replace(" ", "!")
                    tn = Nothing
                    Return
                Case Else
            End Select
            ' Arrays of 200 or fewer elements are listed in full, with no ellipsis.
            Dim tnl As TreeNode = tnc.Add(RenraRia.Picture.MakerNotes.ListNumberArray(DirectCast(tg.Value, Array), len, False))
            tnl.ToolTipText = tnl.Text
            tnl.Text = tnl.Text.Replace(" ", "!")
            tnl = Nothing
        End Sub
#End Region

    End Class
End Namespace
