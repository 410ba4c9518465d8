Imports System.Drawing.Imaging
Imports System.Text
Imports RenraRia.Picture

Namespace Global
    Partial Public Class ExifView

#If False Then ' repeat: declared in another file of this class
        Private WithEvents mv_TreeView As TreeView
        Private WithEvents mv_ContextClipboardMenu As ToolStripMenuItem
        Private WithEvents mv_ContextClpBrdInsertMenu As ToolStripMenuItem
        ''' <summary>
        ''' mv_Node holds the node last right-clicked, set in NodeMouseClick, and it is the target
        ''' of the keyboard clipboard shortcuts in KeyDown and of the insert entry built in the
        ''' clipboard menu handler.
        ''' </summary>
        Private mv_Node As TreeNode
#End If

#If False Then ' repeat: declared in another file of this class
        Private Property _CurrentTiffObject As Tiff
#End If

#If False Then ' repeat: declared in another file of this class
        Private mv_bDrawedMain As Boolean, mv_bDrawedDetail As Boolean
        Private mv_Edit As Boolean
#End If

#If False Then ' repeat: declared in another file of this class
        Public Property Dirty As Boolean
#End If


        ''' <summary>
        ''' Handles two separate groups of keys. Pressing Ctrl alone over a node toggles its tooltip
        ''' between its normal text and a decoded view of the raw bytes. Then, for the last
        ''' right-clicked node, Ctrl+C or Ctrl+Insert copies and Ctrl+V or Shift+Insert opens the
        ''' insert menu.
        ''' </summary>
        Private Sub mv_TreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_TreeView.KeyDown
            Select Case e.KeyData
                ' Pressing Ctrl by itself reports KeyData as ControlKey combined with the Control
                ' modifier, so this case matches only the bare Ctrl key.
                Case Keys.Control Or Keys.ControlKey
                    ' The node is taken from the mouse position, not from the selection, so the
                    ' toggle acts on whatever node the cursor is over.
                    Dim nrel As Point = mv_TreeView.PointToClient(Control.MousePosition)
                    Dim node As TreeNode = mv_TreeView.GetNodeAt(nrel)
                    If node IsNot Nothing Then
                        If node.Parent IsNot Nothing Then
                            ' Only child nodes qualify, and only when the parent node carries the
                            ' IFDTag, so the bytes shown belong to the parent's tag.
                            If TypeOf (node.Parent.Tag) Is IFDTag Then
                                Dim _IfdTag As IFDTag = CType(node.Parent.Tag, IFDTag)
                                Select Case _IfdTag.ValueType
                                    Case TIFF_IFDType.UNDEFINED
                                        ' node.Tag is used as the store for the saved tooltip.
                                        ' When it is Nothing, the original tooltip is saved and
                                        ' replaced by the decoded view. When it holds text, the
                                        ' original is restored and the store is cleared, so each
                                        ' Ctrl press flips between the two.
                                        If node.Tag Is Nothing Then
                                            node.Tag = node.ToolTipText
                                            If _IfdTag.Tag = ExifTag.MakerNote Then
                                                If TypeOf _IfdTag.Value Is MakerNotes Then
                                                    Dim _mn As MakerNotes = CType(_IfdTag.Value, MakerNotes)
                                                    Dim s As StringBuilder = New StringBuilder
                                                    s.AppendLine("Makernotes")
                                                    s.AppendLine("Typ: " + _mn.Manufactor)
                                                    s.AppendLine("Datenlänge: " & _mn.DataLength & " Byte")
                                                    s.AppendLine("Byte-Folge: " & _mn.ByteOrder.ToString)
                                                    s.AppendLine("Lesbar: " & _mn.Accessable)
                                                    ' The raw maker note bytes are appended only when
                                                    ' the note is not readable. A readable note shows
                                                    ' just the summary lines above.
                                                    If Not _mn.Accessable Then
                                                        ' The bytes are decoded with the system default code
                                                        ' page, and every Chr(1) is shown as "±" in the
                                                        ' tooltip.
                                                        s.Append(Encoding.Default.GetString(_mn.BinData.toArray()).Replace(Chr(1), "±"))
                                                    End If
                                                    node.ToolTipText = s.ToString
                                                    _mn = Nothing
                                                Else
                                                    ' If the maker note value is not a byte array, the
                                                    ' cast fails and is ignored. In that case the
                                                    ' tooltip stays unchanged, but node.Tag already
                                                    ' holds its copy.
                                                    Try
                                                        node.ToolTipText = Encoding.Default.GetString(CType(_IfdTag.Value, Byte())).Replace(Chr(1), "±")
                                                    Catch
                                                    End Try
                                                End If
                                            Else
                                                ' For any other UNDEFINED tag, the value is cast
                                                ' straight to a byte array and decoded the same way.
                                                node.ToolTipText = Encoding.Default.GetString(CType(_IfdTag.Value, Byte())).Replace(Chr(1), "±")
                                            End If
                                        Else
                                            node.ToolTipText = CType(node.Tag, String)
                                            node.Tag = Nothing
                                        End If

                                End Select
                                _IfdTag = Nothing
                            End If
                        End If
                    End If
            End Select

            ' This part runs for every key, independent of the Ctrl toggle above. Whether the node
            ' has its own context menu decides between the menu-driven clipboard actions and a
            ' plain text copy.
            If mv_Node IsNot Nothing Then
                If mv_Node.ContextMenuStrip IsNot Nothing Then
                    Select Case e.KeyData
                        Case Keys.Control Or Keys.C, Keys.Control Or Keys.Insert
                            ' Copying is delegated to the details item of the clipboard menu,
                            ' found by name, so it does the same as choosing that menu entry.
                            mv_ContextClipboardMenu.DropDownItems("mv_ContextClpBrdDetailsMenu").PerformClick()
                            e.Handled = True
                            e.SuppressKeyPress = True
                        Case Keys.Control Or Keys.V, Keys.Shift Or Keys.Insert
                            ' Every item of mv_ContextMenu is hidden before the menu opens, so the
                            ' keyboard paste shows the menu without its other entries.
                            For i As Integer = 0 To mv_ContextMenu.Items.Count - 1
                                mv_ContextMenu.Items(i).Visible = False
                            Next
                            Try
                                ' Setting Owner moves the insert submenu into the node's own
                                ' strip. The strip then opens just below the node's bounds, 5
                                ' pixels in from its left edge. Any failure while opening is
                                ' ignored.
                                mv_ContextClpBrdInsertMenu.Owner = mv_Node.ContextMenuStrip
                                mv_Node.ContextMenuStrip.Show(mv_TreeView.PointToScreen(New Point(mv_Node.Bounds.Location.X + 5, mv_Node.Bounds.Location.Y + mv_Node.Bounds.Height)))
                            Catch
                            End Try
                            e.Handled = True
                            e.SuppressKeyPress = True
                    End Select
                Else
                    Select Case e.KeyData
                        Case Keys.Control Or Keys.C, Keys.Control Or Keys.Insert
                            e.Handled = True
                            e.SuppressKeyPress = True
                            ' A node without a menu copies its tooltip if it has one, and
                            ' otherwise its label. After a Ctrl toggle, the tooltip holds the
                            ' decoded view, so that view is what gets copied.
                            If String.IsNullOrEmpty(mv_Node.ToolTipText) Then
                                Clipboard.SetText(mv_Node.Text)
                            Else
                                Clipboard.SetText(mv_Node.ToolTipText)
                            End If
                    End Select
                End If
            End If
        End Sub

        Private Sub mv_TreeView_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles mv_TreeView.NodeMouseClick
            Select Case e.Button
                Case MouseButtons.Right
                    ' Only right clicks update mv_Node. Left clicks leave the clipboard target
                    ' unchanged.
                    mv_Node = mv_TreeView.GetNodeAt(e.Location)
            End Select
        End Sub


        Private Sub mv_TreeView_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles mv_TreeView.NodeMouseDoubleClick

            ' Editing happens only in edit mode, and only on nodes whose Tag is an IFDTag and
            ' which have no context menu. Among those, only ASCII and ASCIIZ values react. Every
            ' other value type is ignored on double click.
            If mv_Edit Then
                Dim _Ifd As IFDTag = TryCast(e.Node.Tag, IFDTag)
                If _Ifd IsNot Nothing Then
                    If e.Node.ContextMenuStrip Is Nothing Then
                        Dim _IfdTag As IFDTag = CType(e.Node.Tag, IFDTag)
                        Select Case _IfdTag.ValueType
                            Case TIFF_IFDType.ASCII, TIFF_IFDType.ASCIIZ
                                Select Case _IfdTag.Tag
                                    ' The unique ID and the tags listed below open only an
                                    ' information message from the resource table and are not
                                    ' edited in place.
                                    Case ExifTag.ImageUniqueID
                                        RenraRia.MessageBox.Message.Show(_Resources(107), _Resources(105), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    Case ExifTag.Software, ExifTag.ImageHistory, ExifTag.ImageDescription, ExifTag.Copyright
                                        RenraRia.MessageBox.Message.Show(_Resources(106), _Resources(105), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    Case ExifTag.DateTime, ExifTag.DateTimeDigitized, ExifTag.DateTimeOriginal
                                        ' Date tags are edited through a dialog seeded with the
                                        ' current string. On OK, its EXIF formatted result
                                        ' replaces both the tag value and the node text.
                                        Dim dialog As New dlgDateTime(CType(_IfdTag.Value, String))
                                        Dim _Datetime As String
                                        Dim _Result As DialogResult = dialog.ShowDialog(mv_TreeView)
                                        Select Case _Result
                                            Case Windows.Forms.DialogResult.OK
                                                _Datetime = dialog.GetExifDateTime
                                                _IfdTag.Value = _Datetime
                                                e.Node.Text = _Datetime
                                                Dirty = True
                                                ' The grids are redrawn only when the edited tag
                                                ' belongs to the TIFF object currently shown. Both
                                                ' drawn flags are cleared before the two redraw
                                                ' calls.
                                                If _IfdTag.Root Is _CurrentTiffObject Then
                                                    mv_bDrawedDetail = False
                                                    mv_bDrawedMain = False
                                                    DrawMainGrid(_CurrentTiffObject)
                                                    DrawDetailGrid(_CurrentTiffObject)
                                                End If
                                        End Select
                                        dialog.Dispose()
                                    Case Else
                                        ' LabelEdit is switched on only for this one edit.
                                        ' AfterLabelEdit switches it off again in its Finally
                                        ' block, so other nodes can't be renamed by a slow click.
                                        mv_TreeView.LabelEdit = True
                                        e.Node.BeginEdit()
                                End Select
                        End Select
                        _IfdTag = Nothing
                    End If
                End If
            End If
        End Sub

        Private Sub mv_TreeView_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles mv_TreeView.AfterLabelEdit
            Try
                ' An empty label, or Nothing when the edit was cancelled, leaves the tag
                ' untouched. The Finally block still turns LabelEdit off.
                If String.IsNullOrEmpty(e.Label) Then
                    Exit Sub
                End If
                Dim _Ifd As IFDTag = TryCast(e.Node.Tag, IFDTag)
                If _Ifd IsNot Nothing Then
                    Dim _IfdTag As IFDTag = CType(e.Node.Tag, IFDTag)
                    Select Case _IfdTag.ValueType
                        Case TIFF_IFDType.ASCII, TIFF_IFDType.ASCIIZ
                            Dim _Value As String
                            ' The UTF-8 path applies only when UTF-8 writing is enabled and the
                            ' tag sits directly in the IFD named EXIF or GPS. Tags in other
                            ' directories take the code page path below.
                            If AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8 AndAlso TypeOf _IfdTag.Parent Is IFD AndAlso
                               (DirectCast(_IfdTag.Parent, IFD).Name = "EXIF" OrElse DirectCast(_IfdTag.Parent, IFD).Name = "GPS") Then
                                _Value = e.Label
                                ' A label recognised as UTF-8 is converted to the default code
                                ' page before it is stored.
                                If _Value.IsCharSetUTF8 Then
                                    _Value = TextExtension.ConvertUTF82Ansi(_Value)
                                End If
                                If AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8 Then
                                    ' The type is chosen from the label as typed, not from the
                                    ' converted value. Pure 7-bit text keeps ASCIIZ, and anything
                                    ' else marks the tag as UTF8.
                                    If e.Label.IsCharSetASCII7 Then
                                        _IfdTag.ValueType = TIFF_IFDType.ASCIIZ
                                    Else
                                        _IfdTag.ValueType = TIFF_IFDType.UTF8
                                    End If
                                    _IfdTag.Value = _Value
                                Else
                                    _IfdTag.ValueType = TIFF_IFDType.ASCIIZ
                                    _IfdTag.Value = _Value
                                End If
                            Else
                                ' Outside the UTF-8 path, text that the default code page can
                                ' represent is stored as typed. Anything else is stored after
                                ' ConvertAnsi2UTF8.
                                If e.Label.CanConvertFromDefault Then
                                    _IfdTag.Value = e.Label
                                Else
                                    _IfdTag.Value = e.Label.ConvertAnsi2UTF8
                                End If
                            End If
                        Case Else
                            ' Values of every non-text type receive the label string unchanged.
                            _IfdTag.Value = e.Label
                    End Select

                    ' Any accepted edit marks the document dirty. When the tag belongs to the TIFF
                    ' currently shown, both grids are redrawn as after the date dialog.
                    Dirty = True
                    If _IfdTag.Root Is _CurrentTiffObject Then
                        mv_bDrawedDetail = False
                        mv_bDrawedMain = False
                        DrawMainGrid(_CurrentTiffObject)
                        DrawDetailGrid(_CurrentTiffObject)
                    End If

                    _IfdTag = Nothing
                End If

            Finally
                mv_TreeView.LabelEdit = False
            End Try

        End Sub

        ''' <summary>
        ''' Reacts only to the insert key entry of the clipboard submenu, and only when the
        ''' right-clicked node carries an IFDTag.
        ''' </summary>
        Private Sub mv_ContextMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles mv_ContextClipboardMenu.DropDownItemClicked
            Select Case e.ClickedItem.Name
                Case ExifTranslateTags.ClpBrdInsertMenuKey
                    If TypeOf mv_Node.Tag Is IFDTag Then
                        Dim _Item As ToolStripMenuItem = New ToolStripMenuItem
                        ' The new entry is named from the current time converted to text. It shows
                        ' the node label and carries the node's IFDTag in its Tag, so the copied
                        ' tag travels with the menu item.
                        _Item.Name = Now
                        _Item.Text = mv_Node.Text
                        _Item.Tag = mv_Node.Tag
                        mv_ContextClpBrdInsertMenu.DropDownItems.Add(_Item)
                    End If
            End Select
        End Sub

    End Class
End Namespace
