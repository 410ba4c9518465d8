' Builds a WinForms tree from a picture's image file directories and their tags, and handles the
' menu items that show or hide the viewer's panes. ExifNodeAdd recurses in two directions: into
' each tag under its node, and along m_IFD.Child to add the next directory beside the current one.
' It stops when it meets Nothing. Every node it creates stores its directory or tag in Tag and
' shares mv_ContextMenu. Node colours and label layout depend on the lowercased first three
' characters of the directory name, compared with localized resource strings. FormatBytes scales a
' byte count and appends a unit taken from the resources.
Imports RenraRia.Localization

Partial Public Class ExifView
    Implements ILocalizationResource

    ''' <summary>
    ''' When Child is True, the directory gets its own coloured node. When Child is False, the
    ''' directory is merged into the node that owns m_Nodes, so m_Nodes must then belong to a node
    ''' that has a Parent. Tag labels are built from the tag number, value type and length, with
    ''' resource strings as separators.
    ''' </summary>
    Public Sub ExifNodeAdd(ByVal m_Nodes As TreeNodeCollection, ByVal m_IFD As RenraRia.Picture.IFD, ByVal m_ImageIFD As Integer, Optional ByVal Child As Boolean = False, Optional ByVal WithTagValues As Boolean = True)
        If Not m_IFD Is Nothing Then
            Dim tnExifNode As TreeNode

            tnExifNode = New EXIFTreeNode(m_IFD.Name, m_IFD, m_ImageIFD)
            tnExifNode.Tag = m_IFD
            tnExifNode.ContextMenuStrip = mv_ContextMenu

            m_Nodes.Add(tnExifNode)

            If Child Then
                With tnExifNode
                    .ForeColor = Color.White
                    .BackColor = Color.LimeGreen
                End With
            Else
                ' The node just added serves only to reach its parent. The parent's text is
                ' extended with the directory name and its Tag is set to the directory. The added
                ' node is then removed, and the parent becomes tnExifNode, so tags are added under
                ' the parent.
                With tnExifNode.Parent
                    .Text = .Text & _Resources(47) & m_IFD.Name & "("
                    .Name = _Resources(64) & m_IFD.Name & "("
                    .Tag = m_IFD
                End With

                tnExifNode = tnExifNode.Parent
                ' RemoveByKey matches on node Name, so this removes the parent's children whose
                ' Name equals m_IFD.Name.
                tnExifNode.Nodes.RemoveByKey(m_IFD.Name)
                With tnExifNode
                    ' Only the lowercased prefix picks the colours.
                    Select Case Left(m_IFD.Name, 3).ToLower
                        Case _Resources(48)
                            ' The change to WithTagValues is passed into every tag recursion and
                            ' the sibling call. Below a maker-notes root, labels therefore use tag
                            ' numbers.
                            If CType(m_IFD.Root, RenraRia.Picture.Tiff).IsMakerNotes Then
                                WithTagValues = False
                            End If
                            .ForeColor = Color.White
                            .BackColor = Color.Green
                            ' Each branch replaces the Name set above with the bare directory
                            ' name.
                            .Name = m_IFD.Name
                        Case _Resources(49)
                            .ForeColor = Color.White
                            .BackColor = Color.Red
                            .Name = m_IFD.Name
                        Case _Resources(50)
                            .ForeColor = Color.White
                            .BackColor = Color.Green
                            .Name = m_IFD.Name
                        Case _Resources(51), _Resources(65)
                            .ForeColor = Color.Black
                            .BackColor = Color.Yellow
                            .Name = m_IFD.Name
                        Case _Resources(52)
                            .ForeColor = Color.Black
                            .BackColor = Color.LightCyan
                            .Name = m_IFD.Name
                        Case Else
                            .ForeColor = Color.White
                            .BackColor = Color.Red
                            .Name = m_IFD.Name
                    End Select
                End With
            End If

            Dim tnTagNode As TreeNode = tnExifNode
            ' If the array is empty, GetUpperBound returns -1 and the loops below add no nodes.
            Dim m_Tags() As RenraRia.Picture.IFDTag = m_IFD.Tags(VariantType.Object)

            ' Repeats the prefix test from above, this time to choose how tag labels start: with
            ' TiffName, with GPSName, or with the tag number.
            Select Case Left(m_IFD.Name, 3).ToLower
                Case _Resources(48), _Resources(51), _Resources(65)
                    If WithTagValues Then
                        Dim Index As Integer

                        For Index = 0 To m_Tags.GetUpperBound(0)
                            ' In this branch WithTagValues is True, so the label starts with
                            ' TiffName and the inner test always sets Name to TiffName.
                            With tnTagNode.Nodes.Add(m_Tags(Index).TiffName & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                                If WithTagValues Then
                                    .Name = m_Tags(Index).TiffName
                                Else
                                    .Name = CInt(m_Tags(Index).Tag).ToString
                                    .ToolTipText = CInt(m_Tags(Index).Tag).ToString(_Resources(66)) & _Resources(57)
                                End If

                                If TypeOf m_Tags(Index) Is RenraRia.Picture.XMP.ConvertTo.ImportIFDTag Then
                                    .BackColor = Color.MediumAquamarine
                                End If

                                .Tag = m_Tags(Index)
                                .ContextMenuStrip = mv_ContextMenu
                                ' The fourth argument fills the Child parameter, and WithTagValues
                                ' keeps its default of True. With True, the tag's content gets its
                                ' own lime-green node under this one. With False, it is merged
                                ' into this tag node, whose text is extended.
                                ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                            End With
                        Next
                    Else
                        Dim Index As Integer

                        For Index = 0 To m_Tags.GetUpperBound(0)
                            ' Here WithTagValues is False, so the label starts with the tag
                            ' number, Name is the number, and a tooltip is set.
                            With tnTagNode.Nodes.Add(CStr(m_Tags(Index).Tag) & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                                If WithTagValues Then
                                    .Name = m_Tags(Index).TiffName
                                Else
                                    .Name = CInt(m_Tags(Index).Tag).ToString
                                    .ToolTipText = CInt(m_Tags(Index).Tag).ToString(_Resources(66)) & _Resources(57)
                                End If

                                If TypeOf m_Tags(Index) Is RenraRia.Picture.XMP.ConvertTo.ImportIFDTag Then
                                    .BackColor = Color.MediumAquamarine
                                End If

                                .Tag = m_Tags(Index)
                                .ContextMenuStrip = mv_ContextMenu
                                ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                            End With
                        Next
                    End If
                Case _Resources(49)
                    ' Names of six characters or fewer start labels with TiffName; a
                    ' seven-character name starts them with the tag number. In both arms the
                    ' tooltip is set whatever WithTagValues is.
                    If m_IFD.Name.Length <= 6 Then
                        Dim Index As Integer

                        For Index = 0 To m_Tags.GetUpperBound(0)
                            With tnTagNode.Nodes.Add(m_Tags(Index).TiffName & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                                If WithTagValues Then
                                    .Name = m_Tags(Index).TiffName
                                Else
                                    .Name = CInt(m_Tags(Index).Tag).ToString
                                End If

                                .ToolTipText = CInt(m_Tags(Index).Tag).ToString(_Resources(66)) & _Resources(57)
                                .Tag = m_Tags(Index)
                                .ContextMenuStrip = mv_ContextMenu
                                ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                            End With
                        Next
                    Else
                        Dim Index As Integer

                        For Index = 0 To m_Tags.GetUpperBound(0)
                            With tnTagNode.Nodes.Add(CStr(m_Tags(Index).Tag) & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                                If WithTagValues Then
                                    .Name = m_Tags(Index).TiffName
                                Else
                                    .Name = CInt(m_Tags(Index).Tag).ToString
                                End If

                                .ToolTipText = CInt(m_Tags(Index).Tag).ToString(_Resources(66)) & _Resources(57)
                                .Tag = m_Tags(Index)
                                .ContextMenuStrip = mv_ContextMenu
                                ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                            End With
                        Next
                    End If
                Case _Resources(52)
                    Dim Index As Integer

                    For Index = 0 To m_Tags.GetUpperBound(0)
                        ' Labels start with GPSName, but Name still uses TiffName when
                        ' WithTagValues is True. No tooltip is set in this branch.
                        With tnTagNode.Nodes.Add(m_Tags(Index).GPSName & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                            If WithTagValues Then
                                .Name = m_Tags(Index).TiffName
                            Else
                                .Name = CInt(m_Tags(Index).Tag).ToString
                            End If

                            If TypeOf m_Tags(Index) Is RenraRia.Picture.XMP.ConvertTo.ImportIFDTag Then
                                .BackColor = Color.MediumAquamarine
                            End If

                            .Tag = m_Tags(Index)
                            .ContextMenuStrip = mv_ContextMenu
                            ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                        End With
                    Next
                Case Else
                    Dim Index As Integer

                    For Index = 0 To m_Tags.GetUpperBound(0)
                        ' Any prefix not matched above falls back to labels that start with the
                        ' tag number, plus a tooltip.
                        With tnTagNode.Nodes.Add(CStr(m_Tags(Index).Tag) & _Resources(53) & CStr(m_Tags(Index).Tag) & _Resources(54) & _Resources(70) & _Resources(62) & m_Tags(Index).ValueType.ToString & _Resources(63) & _Resources(71) & _Resources(62) & m_Tags(Index).Length & "(")
                            If WithTagValues Then
                                .Name = m_Tags(Index).TiffName
                            Else
                                .Name = CInt(m_Tags(Index).Tag).ToString
                            End If

                            .ToolTipText = CInt(m_Tags(Index).Tag).ToString(_Resources(66)) & _Resources(57)
                            .Tag = m_Tags(Index)
                            .ContextMenuStrip = mv_ContextMenu
                            ExifNodeAdd(.Nodes, m_Tags(Index), m_ImageIFD, WithTagValues)
                        End With
                    Next
            End Select

            ' Walks the sibling chain. The next directory is added to the same collection with
            ' Child set to True, so it gets its own node instead of being merged. A Nothing Child
            ' ends the recursion at the first test.
            ExifNodeAdd(m_Nodes, m_IFD.Child, m_ImageIFD, True, WithTagValues)
            If Child Then
                ' Only a node added in its own right is expanded. When Child is False, tnExifNode
                ' points at the parent, which is left collapsed or expanded as it was.
                tnExifNode.Expand()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Divides by 1024 at most three times, so GB is the largest unit. For example, 1536 gives 1.50
    ''' with _Resources(59), and 2 TB still shows as 2,048.00 in GB. Values below 1024, negatives
    ''' included, stay in bytes with no decimals.
    ''' </summary>
    Public Function FormatBytes(ByVal Size As Long) As String
        Dim Symbol As String = ""
        Dim Val As Double = Size

        Symbol = _Resources(58)

        If Val >= 1024 Then
            Val /= 1024

            Symbol = _Resources(59)
        End If

        If Val >= 1024 Then
            Val /= 1024

            Symbol = _Resources(60)
        End If

        If Val >= 1024 Then
            Val /= 1024

            Symbol = _Resources(61)
        End If

        ' Decimals depend on whether any division happened. This test relies on _Resources(58)
        ' being different from the three larger unit strings.
        If Symbol = _Resources(58) Then
            ' FormatNumber shows a leading zero, writes negatives with a minus sign rather than
            ' parentheses, and groups digits by the current culture.
            Return FormatNumber(Val, 0, TriState.True, TriState.False, TriState.UseDefault) & Symbol
        Else
            Return FormatNumber(Val, 2, TriState.True, TriState.False, TriState.UseDefault) & Symbol
        End If
    End Function

    ''' <summary>
    ''' Checking the item hides a pane. If the detail item is also checked, only
    ''' DetailContainer.Panel1 collapses; otherwise MainContainer.Panel1 collapses. Unchecking
    ''' restores MainContainer.Panel1 if it is collapsed, and otherwise DetailContainer.Panel1.
    ''' </summary>
    Private Sub mv_cmdExifMainViewClick(ByVal sender As Object, ByVal e As EventArgs) Handles mv_cmdExifMainView.Click
        If mv_cmdExifMainView.Checked Then
            If mv_cmdExifDetailView.Checked Then
                mv_DetailContainer.Panel1Collapsed = True
            Else
                mv_MainContainer.Panel1Collapsed = True
            End If
        Else
            If mv_MainContainer.Panel1Collapsed Then
                mv_MainContainer.Panel1Collapsed = False
            Else
                mv_DetailContainer.Panel1Collapsed = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the main-view handler but uses DetailContainer.Panel2. If the main item is checked
    ''' first and this one second, both MainContainer.Panel1 and DetailContainer.Panel2 end up
    ''' collapsed. That is why restoring MainContainer.Panel1 also reopens DetailContainer.Panel2.
    ''' </summary>
    Private Sub mv_cmdExifDetailViewClick(ByVal sender As Object, ByVal e As EventArgs) Handles mv_cmdExifDetailView.Click
        If mv_cmdExifDetailView.Checked Then
            If mv_cmdExifMainView.Checked Then
                mv_DetailContainer.Panel2Collapsed = True
            Else
                mv_MainContainer.Panel1Collapsed = True
            End If
        Else
            If mv_MainContainer.Panel1Collapsed Then
                mv_MainContainer.Panel1Collapsed = False
                If mv_DetailContainer.Panel2Collapsed Then
                    mv_DetailContainer.Panel2Collapsed = False
                End If
            Else
                mv_DetailContainer.Panel2Collapsed = False
            End If
        End If
    End Sub

    Private Sub mv_cmdExifTreeViewClick(ByVal sender As Object, ByVal e As EventArgs) Handles mv_cmdExifTreeView.Click
        ' A checked item collapses MainContainer.Panel2, and an unchecked item shows it again.
        mv_MainContainer.Panel2Collapsed = mv_cmdExifTreeView.Checked
    End Sub

#Region "ILocalizationResource Support"

#End Region

End Class
