Imports System.Text
Imports RenraRia.Picture

Partial Public Class ExifView
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Tree node that carries a whole Tiff object and the page it came from. CreateTreeView passes
    ''' -1 as the page for pictures that are not JPEG and the page index for each JPEG page.
    ''' </summary>
    Private Class IFDTreeNode
        Inherits TreeNode

        Public Sub New(Name As String, TiffData As RenraRia.Picture.Tiff, Page As Integer)
            MyBase.New(Name)
            ' MyBase.New sets only the text; assigning Name as well makes the same string the
            ' node's key, so lookups by key find it.
            Me.Name = Name
            ' Because these colours are not empty, ViewFolders_DrawNode paints the node as a black
            ' glass bar instead of leaving it to default drawing.
            BackColor = Color.Black
            ForeColor = Color.White
            _Tiff = TiffData
            _Page = Page
        End Sub

        Private WithEvents _Tiff As RenraRia.Picture.Tiff = Nothing
        Private _Page As Integer = -1

        Public Property Tiff As RenraRia.Picture.Tiff
            Get
                Return _Tiff
            End Get
            Set(value As RenraRia.Picture.Tiff)
                _Tiff = value
            End Set
        End Property

        Public Property Page As Integer
            Get
                Return _Page
            End Get
            Set(value As Integer)
                _Page = value
            End Set
        End Property
    End Class

#Region "            TreeNode for EXIF IFD            "
    ''' <summary>
    ''' Follows the same pattern as IFDTreeNode, but the node carries a single IFD and its page
    ''' instead of a whole Tiff object.
    ''' </summary>
    Private Class EXIFTreeNode
        Inherits TreeNode

        Public Sub New(Name As String, IFD As RenraRia.Picture.IFD, Page As Integer)
            MyBase.New(Name)
            Me.Name = Name
            BackColor = Color.Black
            ForeColor = Color.White
            _IFD = IFD
            _Page = Page
        End Sub

        Private _Page As Integer = -1
        Public Property Page As Integer
            Get
                Return _Page
            End Get
            Set(value As Integer)
                _Page = value
            End Set
        End Property

        Private _IFD As RenraRia.Picture.IFD
        Public Property IFD As RenraRia.Picture.IFD
            Get
                Return _IFD
            End Get
            Set(value As RenraRia.Picture.IFD)
                _IFD = value
            End Set
        End Property

    End Class


#End Region

#Region "   Internal methods for representing the Metadata   "

#Region "   Content of the EXIF IFD "

    Partial Private Class IFDTreeNodeEXIF

        ''' <summary>
        ''' Holds one tag together with the IFD it belongs to, its ExifTag number, a user-comment
        ''' type and an index; only the tag and the ExifTag are exposed as properties.
        ''' </summary>
        Private _oTag As RenraRia.Picture.IFDTag
        Public Property IFDTag As RenraRia.Picture.IFDTag
            Get
                Return _oTag
            End Get
            Set(value As RenraRia.Picture.IFDTag)
                _oTag = value
            End Set
        End Property

        Private _oIFD As RenraRia.Picture.IFD
        Private _TagNr As RenraRia.Picture.ExifTag
        Public ReadOnly Property ExifTag As RenraRia.Picture.ExifTag
            Get
                Return _TagNr
            End Get
        End Property

        Private _Type As UserCommentType = UserCommentType.Unknown
        Private _Index As Integer
        Public Event Dirty As DirtyEventHandler

        ''' <summary>
        ''' Type defaults to Unknown, matching the field's initial value, and INdex defaults to 0.
        ''' </summary>
        Public Sub New(oTag As RenraRia.Picture.IFDTag, ByVal oIFD As RenraRia.Picture.IFD, Tag As RenraRia.Picture.ExifTag, Optional Type As UserCommentType = UserCommentType.Unknown, Optional INdex As Integer = 0)
            _oTag = oTag
            _oIFD = oIFD
            _TagNr = Tag
            _Type = Type
            _Index = INdex
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Writes a tab-indented text dump of one IFD into sb: a header line, its entry count,
    ''' addresses and memory size, then one line per tag, recursing into nested structures. nLevel
    ''' is ByRef and shared across the recursion; each call raises it by two and lowers it by two at
    ''' the end, so the caller's level comes back unchanged.
    ''' </summary>
    Private Sub _DumpIFD(ByVal sb As StringBuilder, ByVal IFDDATA As RenraRia.Picture.IFD, ByRef nLevel As Int32)
        With IFDDATA
            sb.AppendLine(New String(vbTab, nLevel) & "ifd: " & .Name)
            nLevel += 1
            ' _Resources(70), (72), (78) and (92) are the same slots as ResourceIndex Type,
            ' Entries, MemorySize and Address.
            sb.AppendLine(New String(vbTab, nLevel) & _Resources(72) & ":= " & .Count())
            sb.AppendLine(New String(vbTab, nLevel) & _Resources(92) & ":= " & .ReadAddress)
            sb.AppendLine(New String(vbTab, nLevel) & _Resources(92) & ":= " & .ChildAddress.ToString)
            sb.AppendLine(New String(vbTab, nLevel) & _Resources(78) & ":= " & .DataLength())

            nLevel += 1
            Dim tags() As RenraRia.Picture.IFDTag = .Tags(VariantType.Object)
            ' The first three lowercase letters of the IFD name choose the format, so .Name needs
            ' at least three characters. Example: "Tag" becomes "tag" with a length of 3 and takes
            ' the first branch, with TIFF names and full recursion. A name starting with gps uses
            ' GPS names and no recursion. "IFD0" gives "ifd" and falls to the last branch, which
            ' prints numeric tags and recurses only into a single IFD.
            Dim strType As String = .Name.ToLower.Substring(0, 3)
            If (strType = "iop" OrElse strType = "tag") AndAlso .Name.Length <= 7 Then
                For IFDCtr = 0 To .Count() - 1
                    With tags(IFDCtr)
                        ' Tags with IsOffset set also print their ValueOffset under the address
                        ' label.
                        If .IsOffset Then
                            sb.AppendLine(New String(vbTab, nLevel) & .TiffName() & "," & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & CStr(.Length()) & ";" & _Resources(92) & ":= " & .ValueOffset & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        Else
                            sb.AppendLine(New String(vbTab, nLevel) & .TiffName() & "," & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & .Length() & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        End If

                        ' Nested values are dumped one level deeper, and the level is restored
                        ' afterwards; an IFD array dumps its Length elements in order.
                        If (True = TypeOf .Value Is RenraRia.Picture.IFD) Then
                            nLevel += 1
                            _DumpIFD(sb, DirectCast(.Value, RenraRia.Picture.IFD), nLevel)
                            nLevel -= 1
                        ElseIf (True = TypeOf .Value Is RenraRia.Picture.IFD()) Then
                            nLevel += 1
                            For IFDArrayCtr As Integer = 0 To CInt(.Length() - 1)
                                _DumpIFD(sb, DirectCast(.Value, RenraRia.Picture.IFD())(IFDArrayCtr), nLevel)
                            Next
                            nLevel -= 1
                        ElseIf (True = TypeOf .Value Is RenraRia.Picture.MakerNotes) Then
                            nLevel += 1
                            Dim mn As MakerNotes = DirectCast(.Value, MakerNotes)
                            Dim mnData As Binary = mn.ID
                            ' The maker-note ID is printed only when present, and it passes
                            ' through Conv2Printable so that control characters stay readable.
                            If (Not mnData Is Nothing) Then
                                sb.AppendLine(New String(vbTab, nLevel) & _Resources(169) & Conv2Printable(mn.ID.getString(0, -1)))
                            End If
                            ' Accessable maker notes are dumped as their own IFD; otherwise the
                            ' raw bytes are printed, capped at 200. Example: 350 bytes print the
                            ' first 200 joined by ";" followed by _Resources(124).
                            If (mn.Accessable()) Then
                                With Me
                                    ._DumpIFD(sb, mn.IFD(), nLevel)
                                End With
                            Else
                                Dim len As Int32 = mn.BinData.Count
                                Dim add As String = ""
                                If (len > 200) Then
                                    len = 200
                                    add = _Resources(124)
                                End If
                                sb.AppendLine(New String(vbTab, nLevel) & ":= " & JoinBytes(mn.BinData.getByteArray(0, len), ";") & add)
                            End If

                            mn = Nothing
                            nLevel -= 1
                        End If

                    End With
                Next

            ElseIf strType = "gps" Then
                For IFDCtr = 0 To .Count() - 1
                    With tags(IFDCtr)
                        If (.IsOffset) Then
                            sb.AppendLine(New String(vbTab, nLevel) & .GPSName() & "," & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & CStr(.Length()) & ";" & _Resources(92) & ":= " & .ValueOffset & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        Else
                            sb.AppendLine(New String(vbTab, nLevel) & .GPSName() & "," & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & .Length() & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        End If
                    End With
                Next

            Else
                For IFDCtr = 0 To .Count() - 1
                    With tags(IFDCtr)
                        If (.IsOffset) Then
                            sb.AppendLine(New String(vbTab, nLevel) & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & CStr(.Length()) & ";" & _Resources(92) & ":= " & .ValueOffset & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        Else
                            sb.AppendLine(New String(vbTab, nLevel) & CStr(.Tag) & "," & _Resources(70) & ":= " & .ValueType.ToString & ";" & _Resources(72) & ":= " & .Length() & ";= " & _GetTagValueAsString(tags(IFDCtr), ";"))
                        End If

                        If (True = TypeOf .Value Is RenraRia.Picture.IFD) Then
                            nLevel += 1
                            _DumpIFD(sb, DirectCast(.Value, RenraRia.Picture.IFD), nLevel)
                            nLevel -= 1
                        End If
                    End With
                Next
            End If
            nLevel -= 2
        End With
    End Sub

    ''' <summary>
    ''' Turns a tag value into display text, testing in this order. Nothing gives an empty string,
    ''' and ASCII or String values go through Conv2Printable. An IFD, an IFD array or MakerNotes
    ''' gives a name followed by "(", and Binary gives its Name. Anything else is treated as a
    ''' scalar or as an array of up to 200 elements.
    ''' </summary>
    Private Function _GetTagValueAsString(ByVal Tag As RenraRia.Picture.IFDTag, strOffsetData As String) As String
        Dim nSize As Int32 = CInt(Tag.Length()) - 1
        If (Tag.Value Is Nothing) Then
            Return ""
        ElseIf (Tag.ValueType = TIFF_IFDType.Ascii OrElse TypeOf (Tag.Value) Is String) Then
            Return Conv2Printable(Tag.Value.ToString())
        ElseIf (TypeOf (Tag.Value) Is IFD) Then
            Return _Resources(89) & DirectCast(Tag.Value, IFD).Name & "("
        ElseIf (TypeOf (Tag.Value) Is IFD()) Then
            Dim sa() As IFD = DirectCast(Tag.Value, IFD())
            Dim str As String = ""
            For x = 0 To sa.GetUpperBound(0)
                str &= "." & DirectCast(sa.GetValue(x), IFD).Name
            Next
            Return Mid(str, 3) & "("

        ElseIf (TypeOf (Tag.Value) Is MakerNotes) Then
            Return DirectCast(Tag.Value, MakerNotes).Manufactor() & "("
        ElseIf (TypeOf (Tag.Value) Is Binary) Then
            Return DirectCast(Tag.Value, Binary).Name
        End If

        ' A Length of 1 (nSize 0) means a single value, which is printed with ToString without
        ' being treated as an array.
        If (nSize = 0) Then
            Return Tag.Value.ToString()
        End If
        ' Caps the output at 200 elements. Example: Length 500 gives nSize 199, so str1(0) to
        ' str1(199) are filled, the loop stops, and _Resources(176) is appended because 199 < 499.
        If (nSize > 199) Then nSize = 199
        Dim str1(nSize) As String
        Dim nCtr As Int32 = 0
        ' From here on the value must be an Array; the loop exits once index nSize is filled, so
        ' str1 is never overrun.
        For Each o In DirectCast(Tag.Value, Array)
            str1(nCtr) = o.ToString()
            If (nCtr = nSize) Then
                Exit For
            End If
            nCtr += 1
        Next

        If nSize < Tag.Length() - 1 Then
            Return String.Join("!", str1) & _Resources(176)
        End If
        Return String.Join("!", str1)
    End Function

    ''' <summary>
    ''' Writes each byte as a decimal number. Example: {1, 255} with ";" gives "1;255", and Nothing
    ''' gives an empty string.
    ''' </summary>
    Private Function JoinBytes(ByVal arrBytes() As Byte, Optional ByVal sDelimiter As String = " ") As String
        If (arrBytes Is Nothing) Then Return ""
        Dim strArray(arrBytes.GetUpperBound(0)) As String
        For nCtr As Int32 = 0 To arrBytes.GetUpperBound(0)
            strArray(nCtr) = CStr(arrBytes(nCtr))
        Next
        Return String.Join(sDelimiter, strArray)
    End Function

    ''' <summary>
    ''' Copies a string, replacing NUL with _Resources(184) and any other code below 32 with
    ''' _Resources(159), the decimal code and _Resources(9). Example: a tab (code 9) becomes
    ''' _Resources(159) &amp; "9" &amp; _Resources(9).
    ''' </summary>
    Private Function Conv2Printable(ByVal strData As String) As String
        Dim sb As New StringBuilder(strData.Length)
        For x As Int32 = 0 To strData.Length - 1
            Select Case Asc(strData.Substring(x, 1))
                Case 0
                    sb.Append(_Resources(184))
                    Continue For
                Case Is < 32
                    sb.Append(_Resources(159) & Asc(strData.Substring(x, 1)) & _Resources(9))
                    Continue For
                Case Else
                    sb.Append(strData.Substring(x, 1))
            End Select
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "   TREEVIEW: ManagedObjectColorTreeView        "

    ''' <summary>
    ''' Owner-draws a node. Nodes with empty bounds are skipped, and the focused node gets highlight
    ''' colours in an inset rectangle. A node with its own colours gets a glass bar one pixel
    ''' shorter, and a node with neither is left to default drawing.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub ViewFolders_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs)
        If (e.Node.Bounds.IsEmpty) Then Return
        Dim rect As Rectangle = e.Bounds
        Dim bgColor As Color = e.Node.BackColor
        Dim foreColor As Color = e.Node.ForeColor
        ' Focus is tested first, so the highlight colours win over a node's own colours.
        If (e.State And TreeNodeStates.Focused) <> 0 Then
            foreColor = SystemColors.HighlightText
            bgColor = SystemColors.Highlight
            rect.X += 1
            rect.Width -= 3
            rect.Height -= 1
        ElseIf Not e.Node.BackColor = Color.Empty OrElse Not e.Node.ForeColor = Color.Empty Then
            rect.Height -= 1
        Else
            e.DrawDefault = True
            Return
        End If

        RenraRia.Dialog.Routinen.Graphics.DrawGlassBar(rect, bgColor, e.Graphics)
        TextRenderer.DrawText(e.Graphics, e.Node.Text, mv_TreeView.Font, rect, foreColor)
    End Sub

    <DebuggerStepThrough()>
    Private Sub mv_TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mv_TreeView.AfterSelect
        ListChange()
    End Sub

    ' Der gewählte Knoten ist der, auf den Kontextmenü und Zwischenablage wirken; sein Pfad wird
    ' gemerkt, damit er nach dem Neuaufbau des Baums wieder gewählt wird.
    Private Sub ListChange()
        mv_Node = mv_TreeView.SelectedNode
        ' The path is updated only when a node is selected, so a cleared selection keeps the last
        ' path for the next rebuild.
        If mv_Node IsNot Nothing Then mv_ExifTreeKey = GenerateFullTreeNodePath(mv_Node)
    End Sub
#End Region

End Class
