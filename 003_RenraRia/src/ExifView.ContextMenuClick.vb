Imports RenraRia

Partial Public Class ExifView
    Implements Localization.ILocalizationResource

#Region "ContextMenu / Events"

    ''' <summary>
    ''' Handles items on the context menu of mv_Node and returns at once when that node has no Tag.
    ''' The menu is closed before any dialog opens, and each item is recognised by its Name.
    ''' </summary>
    Private Sub OnMenuItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mv_ContextMenu.ItemClicked
        Dim nd As Object = mv_Node.Tag
        If nd Is Nothing Then
            Exit Sub
        End If
        mv_ContextMenu.Close()

        Select Case e.ClickedItem.Name
            Case "InfoToolStripMenuItem"
                ' For a single tag, the name shown depends on the first three lowercased letters
                ' of the parent IFD's name. "gps", "sub" and "mak" use TiffName, "int" uses
                ' GPSName, and any other prefix shows the numeric tag. A tag without an IFD parent
                ' shows no name.
                If TypeOf mv_Node.Tag Is Picture.IFDTag Then
                    Dim t As Picture.IFDTag = CType(mv_Node.Tag, Picture.IFDTag)
                    Dim sInfo As String = _Resources(75) & ": "

                    Dim parent As Picture.IFD = TryCast(t.Parent, Picture.IFD)
                    If parent IsNot Nothing Then
                        Dim pt As Picture.IFD = CType(t.Parent, Picture.IFD)
                        Select Case Left(pt.Name.ToLower, 3)
                            Case "gps", "sub"
                                sInfo &= CType(mv_Node.Tag, Picture.IFDTag).TiffName
                            Case "mak"
                                sInfo &= CType(mv_Node.Tag, Picture.IFDTag).TiffName
                            Case "int"
                                sInfo &= CType(mv_Node.Tag, Picture.IFDTag).GPSName
                            Case Else
                                sInfo &= CType(CType(mv_Node.Tag, Picture.IFDTag).Tag, UInt16)
                        End Select
                        pt = Nothing
                    End If

                    ' MakerNotes values report only manufacturer and byte order. Every other value
                    ' reports its tag number and value type. A value holding one IFD or an array
                    ' of IFDs also reports the entry count and data length of each. The element
                    ' count closes this part.
                    Dim mn As Picture.MakerNotes = TryCast(t.Value, Picture.MakerNotes)
                    If mn IsNot Nothing Then
                        Dim m As Picture.MakerNotes = CType(t.Value, Picture.MakerNotes)
                        sInfo &= $"{vbLf}{_Resources(49)}: {m.Manufactor()}"
                        sInfo &= $"{vbLf}{_Resources(27)}: {m.ByteOrder}"
                        m = Nothing
                    Else
                        sInfo &= vbLf & "Tag: " & CType(t.Tag, UInt16)
                        sInfo &= $"{vbLf}{_Resources(70)}: {t.ValueType.ToString}"

                        If TypeOf t.Value Is Picture.IFD OrElse TypeOf t.Value Is Picture.IFD() Then
                            sInfo &= " / " & _Resources(76)
                            If t.Length = 1 Then
                                Dim i As Picture.IFD = CType(t.Value, Picture.IFD)
                                sInfo &= $"{_Resources(77)}: {i.Count}"
                                sInfo &= $"{_Resources(78)}: {FormatBytes(i.DataLength)} ({i.DataLength} (Byte))"
                                i = Nothing
                            ElseIf t.Length > 1 Then
                                ' Length is unsigned, so one is subtracted as 1UL before
                                ' conversion. With Length 3, the IFDs at 0, 1 and 2 are listed,
                                ' each prefixed with its index and a semicolon.
                                For x As Integer = 0 To CInt(t.Length - 1UL)
                                    With CType(t.Value, Picture.IFD())(x)
                                        sInfo &= $"{x};"
                                        sInfo &= $"{_Resources(77)}: { .Count}"
                                        sInfo &= $"{_Resources(78)}: {FormatBytes(.DataLength)} ({ .DataLength} (Byte))"
                                    End With
                                Next
                            End If
                        End If

                        sInfo &= $"{vbLf}{_Resources(72)}: {t.Length}"
                    End If

                    ' The size is Width times Length: a tag of 4-byte elements with Length 3
                    ' reports 12 bytes.
                    sInfo &= $"{vbLf}{_Resources(78)}: {FormatBytes(t.Width * t.Length)} ({t.Width * t.Length} (Byte))"
                    MessageBox.Message.Show(mv_TreeView, sInfo, _Resources(79), MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                    t = Nothing
                ElseIf TypeOf mv_Node.Tag Is Picture.IFD Then
                    Dim ifd As Picture.IFD = CType(mv_Node.Tag, Picture.IFD)
                    Dim s As String = _Resources(75) & ": " & ifd.Name
                    ' The node named "MakerNotes" reads its details from the root's MakerNotes,
                    ' and a failure in Manufactor is ignored so the rest is still shown. An entry
                    ' count is added only when Accessable is true and its IFD exists. The data
                    ' length is shown either way.
                    If mv_Node.Name = "MakerNotes" Then
                        Try
                            s &= $"{vbLf}{_Resources(49)}: {ifd.Root.MakerNotes.Manufactor()}"
                        Catch
                        End Try

                        s &= $"{vbLf}{_Resources(27)}: {ifd.ByteOrder}"
                        With ifd.Root.MakerNotes
                            If .Accessable() Then
                                If .IFD() IsNot Nothing Then
                                    s &= $"{vbLf}{_Resources(77)}: { .IFD.Count}"
                                End If
                                s &= $"{vbLf}{_Resources(78)}: {FormatBytes(.DataLength())} ({ .DataLength()} (Byte))"
                            Else
                                s &= $"{vbLf}{_Resources(78)}: {FormatBytes(.DataLength())} ({ .DataLength()} (Byte))"
                            End If
                        End With
                    Else
                        s &= $"{vbLf}{_Resources(77)}: {ifd.Count}"
                        s &= $"{vbLf}{_Resources(78)}: {FormatBytes(ifd.DataLength)} ({ifd.DataLength} (Byte))"
                    End If
                    MessageBox.Message.Show(mv_TreeView, s, _Resources(79), MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                    ifd = Nothing
                End If

            ' A new empty tag is created with TagAdd(0, Nothing, 0) in the IFD behind the node:
            ' the IFD itself, an IFD held as a tag's value, or the IFD inside accessible
            ' MakerNotes. The tag is handed to the editor with True as the last argument, while
            ' editing an existing tag passes its node and False. MakerNotes that are not
            ' accessible get no new tag.
            Case "cmiNewTag"
                If TypeOf mv_Node.Tag Is Picture.IFD Then
                    Dim ifd As Picture.IFD = CType(mv_Node.Tag, Picture.IFD)
                    ' CreateEditTiffTags runs before _ExifTagEdit is used on each of these paths.
                    CreateEditTiffTags()
                    _ExifTagEdit.SetTiffTag(ifd.TagAdd(0, Nothing, 0), Nothing, True)
                    ifd = Nothing
                ElseIf TypeOf mv_Node.Tag Is Picture.IFDTag AndAlso TypeOf CType(mv_Node.Tag, Picture.IFDTag).Value Is Picture.IFD Then
                    Dim ifd As Picture.IFD = CType(CType(mv_Node.Tag, Picture.IFDTag).Value, Picture.IFD)
                    CreateEditTiffTags()
                    _ExifTagEdit.SetTiffTag(ifd.TagAdd(0, Nothing, 0), Nothing, True)
                    ifd = Nothing
                ElseIf TypeOf mv_Node.Tag Is Picture.IFDTag AndAlso TypeOf CType(mv_Node.Tag, Picture.IFDTag).Value Is Picture.MakerNotes Then
                    With CType(CType(mv_Node.Tag, Picture.IFDTag).Value, Picture.MakerNotes)
                        If .Accessable Then
                            CreateEditTiffTags()
                            _ExifTagEdit.SetTiffTag(.IFD.TagAdd(0, Nothing, 0), Nothing, True)
                        End If
                    End With
                End If
            Case "cmiEditTag"
                If TypeOf mv_Node.Tag Is Picture.IFDTag Then
                    ' The edited node becomes the selected node before the editor opens.
                    mv_TreeView.SelectedNode = mv_Node
                    CreateEditTiffTags()
                    Dim t As Picture.IFDTag = CType(mv_Node.Tag, Picture.IFDTag)
                    _ExifTagEdit.SetTiffTag(t, mv_Node, False)
                End If
            Case "cmiDeleteTags"
                If TypeOf mv_Node.Tag Is Picture.IFDTag Then
                    Dim t As Picture.IFDTag = CType(mv_Node.Tag, Picture.IFDTag)
                    ' Every deletion first asks a Yes/No question built from _Resources(80) and
                    ' the node text, and anything but Yes leaves the data unchanged. Each
                    ' successful deletion marks the view Dirty, clears mv_bDrawedTree and rebuilds
                    ' the tree with CreateTreeView.
                    Select Case MessageBox.Message.Show(mv_TreeView, String.Format(_Resources(80), mv_Node.Text), Application.ProductName, MessageBox.eIcon.Question, MessageBox.eButton.YesNo, MessageBox.eButton.None, "")
                        Case MessageBox.eButton.Yes
                            ' The tag is removed from its parent by tag number. The parent must be
                            ' an IFD, otherwise the cast throws.
                            CType(t.Parent, Picture.IFD).TagDelete(t.Tag)
                            Dirty = True
                            mv_bDrawedTree = False

                            CreateTreeView()
                    End Select
                    t = Nothing
                ElseIf TypeOf mv_Node.Tag Is Picture.IFD Then
                    Dim ifd As Picture.IFD = CType(mv_Node.Tag, Picture.IFD)
                    Dim n As TreeNode = mv_Node
                    Select Case MessageBox.Message.Show(mv_TreeView, String.Format(_Resources(80), n.Text), Application.ProductName, MessageBox.eIcon.Question, MessageBox.eButton.YesNo, MessageBox.eButton.None, "")
                        Case MessageBox.eButton.Yes
                            ' IFDs whose name starts with "mak" and is at most six characters long
                            ' are looked up in the parent IFD under tag &H14A, and errors there,
                            ' such as a missing tag, are swallowed. A Length of 0 changes nothing.
                            ' A Length of 1 deletes the whole tag only when its value is this
                            ' node's IFD.
                            If Left(ifd.Name.ToLower, 3) = "mak" AndAlso ifd.Name.Length <= 6 Then
                                Dim t As Picture.IFD = TryCast(ifd.Parent, Picture.IFD)
                                If t IsNot Nothing Then
                                    Dim p As Picture.IFD = CType(ifd.Parent, Picture.IFD)
                                    Dim tS As Picture.IFDTag
                                    Try
                                        tS = p.Tag(&H14A)
                                        Select Case tS.Length
                                            Case 0
                                            Case 1
                                                If tS.Value Is n.Tag Then
                                                    p.TagDelete(&H14A)
                                                    Dirty = True
                                                    mv_bDrawedTree = False

                                                    CreateTreeView()
                                                End If
                                            Case Else
                                                ' With several IFDs, the one matching the node is
                                                ' taken out. For exactly two, i Xor 1 picks the
                                                ' other index (0 gives 1, 1 gives 0), and that
                                                ' single IFD replaces the array. For more, a copy
                                                ' one element shorter is built without it: four
                                                ' entries with i = 2 become entries 0, 1 and 3.
                                                For i = 0 To CType(tS.Value, Picture.IFD()).GetUpperBound(0)
                                                    If CType(tS.Value, Picture.IFD())(i) Is n.Tag Then
                                                        If tS.Length = 2 Then
                                                            CType(tS.Value, Picture.IFD())(i) = Nothing
                                                            tS.InternValue = CType(tS.Value, Picture.IFD())(i Xor 1)
                                                            Dirty = True
                                                            mv_bDrawedTree = False

                                                            CreateTreeView()
                                                        Else
                                                            Dim sA() As Picture.IFD = CType(tS.Value, Picture.IFD())
                                                            Dim sN(sA.Length - 2) As Picture.IFD
                                                            Dim c As Integer = 0
                                                            For x = 0 To sA.GetUpperBound(0)
                                                                If x = i Then
                                                                    sA(x) = Nothing
                                                                Else
                                                                    sN(c) = sA(x)
                                                                    c += 1
                                                                End If
                                                            Next
                                                            tS.InternValue = sN
                                                            Dirty = True
                                                            mv_bDrawedTree = False

                                                            CreateTreeView()
                                                        End If
                                                        Exit For
                                                    End If
                                                Next
                                        End Select
                                    Catch
                                    End Try
                                    p = Nothing
                                End If
                            ElseIf TypeOf ifd.Parent Is Picture.IFD Then
                                ' Other IFDs under an IFD are removed from the parent by the tag
                                ' number this Select pairs with the first three letters of the
                                ' name. "ifd" instead deletes, from the IFD on the parent tree
                                ' node, the number parsed from the node text before "(": text
                                ' 12(...) deletes tag 12. Text that does not parse is ignored.
                                Select Case Left(ifd.Name.ToLower, 3)
                                    Case "gps"
                                        CType(ifd.Parent, Picture.IFD).TagDelete(&H8769)
                                        Dirty = True
                                        mv_bDrawedTree = False

                                        CreateTreeView()
                                    Case "mak"
                                        CType(ifd.Parent, Picture.IFD).TagDelete(&HA005)
                                        Dirty = True
                                        mv_bDrawedTree = False

                                        CreateTreeView()
                                    Case "int"
                                        CType(ifd.Parent, Picture.IFD).TagDelete(&H8825)
                                        Dirty = True
                                        mv_bDrawedTree = False

                                        CreateTreeView()
                                    Case "ifd"
                                        Dim pNode As Windows.Forms.TreeNode = n.Parent
                                        Dim pIFD As Picture.IFD = TryCast(pNode.Tag, Picture.IFD)
                                        If pIFD Is Nothing Then Exit Select

                                        Try
                                            CType(pNode.Tag, Picture.IFD).TagDelete(CUShort(n.Text.Split("("c)(0)))
                                            Dirty = True
                                            mv_bDrawedTree = False
                                            CreateTreeView()
                                        Catch
                                        End Try
                                    ' Any other name deletes the page through the parent's
                                    ' PageDelete.
                                    Case Else
                                        CType(ifd.Parent, Picture.IFD).PageDelete()
                                        Dirty = True
                                        mv_bDrawedTree = False

                                        CreateTreeView()
                                End Select
                            ElseIf TypeOf ifd.Parent Is Picture.Tiff Then
                                ' A root IFD whose parent is a Tiff stands for the image's whole
                                ' EXIF block, and how it is removed depends on the image type.
                                ' JPEG and JPS use the JPEG source class. In that case, and for
                                ' WebP through ExifImport(Nothing), the shown Tiff is dropped,
                                ' cmdExifCreate is enabled again and all three views are redrawn
                                ' empty.
                                Select Case _Picture.ImageType
                                    Case Picture.Type.JPEG, Picture.Type.JPS
                                        Dim j As Picture.JPEG = CType(_Picture.SourceClass, Picture.JPEG)
                                        j.ExifDelete()
                                        j = Nothing

                                        _CurrentTiffObject = Nothing
                                        Dirty = True
                                        mv_ToolStrip.Items("cmdExifCreate").Enabled = True
                                        mv_bDrawedTree = False
                                        mv_bDrawedMain = False
                                        mv_bDrawedDetail = False
                                        CreateTreeView()
                                        DrawMainGrid(Nothing)
                                        DrawDetailGrid(Nothing)

                                    Case Picture.Type.MPO
                                        ' MPO deletions need an EXIFTreeNode to know the page. A
                                        ' Page above -1 addresses an embedded page: only its own
                                        ' Exif object is deleted, a missing page is reported, and
                                        ' an MPO structure is refused with a message. Page -1
                                        ' deletes the EXIF of the main image.
                                        Dim pn As EXIFTreeNode = TryCast(n, EXIFTreeNode)
                                        If pn IsNot Nothing Then
                                            Dim pageNode As EXIFTreeNode = CType(n, EXIFTreeNode)
                                            Dim rootTiff As Picture.Tiff = CType(pageNode.IFD.Root, Picture.Tiff)
                                            ' If the page's Tiff is the one shown, that reference
                                            ' is cleared and cmdExifCreate is enabled again.
                                            If CType(pageNode.IFD.Parent, Picture.Tiff) Is _CurrentTiffObject Then
                                                _CurrentTiffObject = Nothing
                                                mv_ToolStrip.Items("cmdExifCreate").Enabled = True
                                            End If

                                            Dim pageIndex As Integer = pageNode.Page
                                            Dim j As Picture.JPEG = CType(_Picture.SourceClass, Picture.JPEG)
                                            If pageIndex > -1 Then
                                                Dim pj As Picture.JPEG = j.Page(pageIndex)
                                                If pj Is Nothing Then
                                                    MessageBox.Message.Show(mv_TreeView, _Resources(81), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                                ElseIf pj.ExifObject Is rootTiff Then
                                                    pj.ExifDelete()
                                                    Dirty = True
                                                ElseIf pj.MPOStructure Is rootTiff Then
                                                    MessageBox.Message.Show(mv_TreeView, String.Format(_Resources(82), Environment.NewLine), "", MessageBox.eIcon.Error, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                                End If
                                            Else
                                                j.ExifDelete()
                                                Dirty = True
                                            End If
                                            j = Nothing

                                            mv_bDrawedTree = False
                                            ' The main and detail grids are redrawn only when the
                                            ' page's root is the shown Tiff, while the tree is
                                            ' rebuilt in every case.
                                            If pageNode.IFD.Root Is _CurrentTiffObject Then
                                                mv_bDrawedMain = False
                                                mv_bDrawedDetail = False
                                                DrawMainGrid(_CurrentTiffObject)
                                                DrawDetailGrid(_CurrentTiffObject)
                                            End If
                                            CreateTreeView()
                                            pageNode = Nothing
                                        Else
                                            MessageBox.Message.Show(mv_TreeView, _Resources(83), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                        End If

                                    Case Picture.Type.WEBP
                                        Dim l As Picture.WebP = CType(_Picture.SourceClass, Picture.WebP)
                                        l.ExifImport(Nothing)
                                        l = Nothing

                                        _CurrentTiffObject = Nothing
                                        Dirty = True
                                        mv_ToolStrip.Items("cmdExifCreate").Enabled = True
                                        mv_bDrawedTree = False
                                        mv_bDrawedMain = False
                                        mv_bDrawedDetail = False
                                        CreateTreeView()
                                        DrawMainGrid(Nothing)
                                        DrawDetailGrid(Nothing)

                                    Case Else
                                        ' Other image types are left unchanged and only get a
                                        ' message.
                                        MessageBox.Message.Show(mv_TreeView, _Resources(84), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                                End Select
                            ElseIf TypeOf ifd.Parent Is Picture.IFDTag Then
                                ' An IFD held in a tag is deleted by removing that tag from the
                                ' tag's parent IFD, and removing &H8769 enables cmdExifCreate
                                ' again. The grids are redrawn only when the tag's root is the
                                ' shown Tiff. A tag without an IFD parent changes nothing.
                                Dim t As Picture.IFDTag = CType(ifd.Parent, Picture.IFDTag)
                                Dim tT As Picture.ExifTag = t.Tag
                                Dim pIFD As Picture.IFD = TryCast(t.Parent, Picture.IFD)
                                If pIFD IsNot Nothing Then
                                    With CType(t.Parent, Picture.IFD)
                                        .TagDelete(tT)
                                    End With

                                    If tT = &H8769 Then
                                        mv_ToolStrip.Items("cmdExifCreate").Enabled = True
                                    End If

                                    Dirty = True
                                    mv_bDrawedTree = False
                                    If t.Root Is _CurrentTiffObject Then
                                        mv_bDrawedMain = False
                                        mv_bDrawedDetail = False
                                        DrawMainGrid(_CurrentTiffObject)
                                        DrawDetailGrid(_CurrentTiffObject)
                                    End If

                                    CreateTreeView()
                                End If
                                t = Nothing
                            End If
                    End Select
                    ifd = Nothing
                End If
        End Select
    End Sub

#End Region

End Class
