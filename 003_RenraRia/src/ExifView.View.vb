Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Imports RenraRia.Dialog.Routinen.Conversion
Imports RenraRia.Dialog
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports RenraRia.Dialog.Routinen.Security
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Windows.Shell
Imports System.DirectoryServices
Imports RenraRia.Dialog.Routinen.Graphics
Imports System.Windows.Resources
Imports RenraRia.Localization
Imports RenraRia.Dialog.Routinen.Controls.Grid
Imports RenraRia.Dialog.Routinen.Controls
Imports RenraRia.Picture.Compress.Win_Specific
Imports RenraRia.Picture.Compress.CommandLine
Imports RenraRia.Dialog.Routinen.Windows.IO.Devices
Imports RenraRia.Box
Imports Microsoft.WindowsAPICodePack.Shell
Imports Accord.Vision.Detection
Imports System.Runtime.CompilerServices
Imports RenraRia.Picture
' ReSharper disable StringLiteralTypo
' ReSharper disable CommentTypo
' ReSharper disable LocalizableElement

Partial Public Class ExifView
    Implements ILocalizationResource

    ''' <summary>
    ''' Switches the view to SourcePicture. It resets the per-picture state, picks the Tiff object
    ''' for the current page, optionally merges XMP into it, sets the create command and redraws
    ''' every pane whose command is checked. Editable sets ExifEdit and, when there is no Tiff
    ''' object, also decides whether cmdExifCreate is enabled.
    ''' </summary>
    Public Sub View(ByVal SourcePicture As RenraRia.Picture.Picture, Optional ByVal Open As Boolean = False, Optional ByVal Editable As Boolean = True)
        mv_bExifInitial = False
        _XMPFullImport = False
        _XMP = Nothing
        _Picture = SourcePicture
        _CurrentTiffObject = Nothing
        ' The While runs at most once because of the Exit While at its end; a Nothing picture
        ' skips it and leaves _CurrentTiffObject as Nothing.
        While Not (SourcePicture Is Nothing)
            Select Case SourcePicture.ImageType
                Case RenraRia.Picture.Type.JPEG
                    Dim p As JPEG = DirectCast(SourcePicture.SourceClass, JPEG)
                    ' _Page carries over from the previous picture and is clamped to the last
                    ' page. Example: _Page 2 with a two-page JPEG becomes 1.
                    If _Page >= p.Pages Then
                        _Page = p.Pages - 1
                    End If
                    _CurrentTiffObject = p.Page(_Page).ExifObject
                    ' The second = is a comparison, so UseEXIF3UTFTagTypes is True only when
                    ' ExifWriteSupport is ExifCharSet.UTF8.
                    p.Page(_Page).UseEXIF3UTFTagTypes = ExifWriteSupport = ExifCharSet.UTF8
                    ' When the page has XMP and import is on, the converted XMP becomes the whole
                    ' Tiff object if there was no EXIF, which _XMPFullImport records. Otherwise
                    ' ImportLazyTags merges it into the existing object.
                    If XMP.ConvertData.ImportExif AndAlso p.Page(_Page).HasXMP Then
                        _XMP = New XMP.Document(p.Page(_Page).XMPData)
                        Dim Converter As New XMP.ConvertToExif(_XMP)
                        If _CurrentTiffObject Is Nothing Then
                            _CurrentTiffObject = Converter.Export
                            _XMPFullImport = True
                        Else : _CurrentTiffObject.ImportLazyTags(Converter.Export)
                        End If
                        Converter = Nothing
                    End If
                    p = Nothing
                Case Else
                    ' Pictures other than JPEG are handled as a single page, so _Page is reset to
                    ' 0.
                    _Page = 0
                    _CurrentTiffObject = SourcePicture.ExifObject
                    If _CurrentTiffObject IsNot Nothing Then _CurrentTiffObject.UseEXIF3UTFTagTypes = ExifWriteSupport = ExifCharSet.UTF8
                    If XMP.ConvertData.ImportExif Then
                        If _CurrentTiffObject Is Nothing OrElse _CurrentTiffObject?.IDName <> vbNullString Then
                            If SourcePicture.HasXMP Then
                                ' Follows the same XMP rule as for JPEG, using the picture's own
                                ' XMPDocument.
                                _XMP = SourcePicture.XMPDocument
                                Dim Converter As New XMP.ConvertToExif(_XMP)
                                If _CurrentTiffObject Is Nothing Then
                                    _CurrentTiffObject = Converter.Export
                                    _XMPFullImport = True
                                Else : _CurrentTiffObject.ImportLazyTags(Converter.Export)
                                End If
                                Converter = Nothing
                            End If
                        End If
                    End If
            End Select
            Exit While
        End While
        ' Clearing the drawn flags lets CreateTreeView, which checks mv_bDrawedTree, build again
        ' for the new picture.
        mv_TreeOpen = Open
        mv_bDrawedMain = False
        mv_bDrawedTree = False
        mv_bDrawedDetail = False
        ExifEdit = Editable
        ' With no Tiff object, create is enabled only when the view is editable; with one, create
        ' is enabled only when ExifExists is False, whatever Editable is.
        If _CurrentTiffObject Is Nothing Then
            If Editable Then mv_ToolStrip.Items("cmdExifCreate").Enabled = True Else mv_ToolStrip.Items("cmdExifCreate").Enabled = False
        Else
            If _CurrentTiffObject.ExifExists Then mv_ToolStrip.Items("cmdExifCreate").Enabled = False Else mv_ToolStrip.Items("cmdExifCreate").Enabled = True
        End If
        ' Only checked panes are drawn now; the collapse handlers draw a pane when it is shown
        ' later.
        If mv_cmdExifMainView.Checked Then Me.DrawMainGrid(_CurrentTiffObject)
        If mv_cmdExifTreeView.Checked Then CreateTreeView()
        If mv_cmdExifDetailView.Checked Then Me.DrawDetailGrid(_CurrentTiffObject)
    End Sub
    ''' <summary>
    ''' Builds the tree once per View call: mv_bDrawedTree is set on entry, and a second call leaves
    ''' at once. The While and Do loops are single-pass blocks left by Exit, and BeginUpdate is
    ''' paired with EndUpdate in Finally so the control repaints even if building throws.
    ''' </summary>
    Private Sub CreateTreeView()
        While Not (_Picture Is Nothing)
            If Not mv_bDrawedTree Then mv_bDrawedTree = True Else Exit While
            Try
                mv_TreeView.BeginUpdate()
                mv_TreeView.Nodes.Clear()
                Do While Not (_Picture Is Nothing)
                    Dim t1 As TreeNode = mv_TreeView.Nodes.Add("", Path.GetFileName(_Picture.FileName))
                    Select Case _Picture.ImageType
                        Case RenraRia.Picture.Type.JPEG
                            Dim Picture As JPEG = DirectCast(_Picture.SourceClass, JPEG)
                            Dim MPEntries As List(Of MPEntry) = Picture.MPOEntries
                            ' Each JPEG page gets a node keyed MPO1, MPO2 and so on, an APP2 node
                            ' under it, and then an IFD node with that page's EXIF. Example: page
                            ' index 0 is keyed MPO1, and its text is _Resources(5) formatted with
                            ' 1.
                            For i As Integer = 0 To Picture.Pages - 1
                                Dim Node As TreeNode = t1.Nodes.Add("MPO" & (i + 1).ToString, String.Format(_Resources(5), i + 1))
                                Node.BackColor = Color.Goldenrod
                                Node.ForeColor = Color.White
                                Dim MPENode As TreeNode = Node.Nodes.Add(_Resources(6))
                                Node.Expand()
                                MPENode.BackColor = Color.DarkGoldenrod
                                MPENode.ForeColor = Color.White
                                ' MPEntries can be shorter than Pages. In that case no properties
                                ' node is made, and the page's MPOStructure hangs directly under
                                ' the APP2 node. Otherwise MPENode is reassigned, so the structure
                                ' goes under the new properties node.
                                If i < MPEntries.Count Then
                                    MPENode = MPENode.Nodes.Add("", _Resources(7))
                                    CreateMPOTreeView(MPENode, MPEntries(i))
                                End If
                                Dim IFDNode As TreeNode
                                Dim p As JPEG = Picture.Page(i)
                                CreateTreeView(MPENode, p.MPOStructure, i)
                                MPENode.Collapse()
                                IFDNode = Node.Nodes.Add("", "IFD")
                                IFDNode.BackColor = Color.Yellow
                                IFDNode.ForeColor = Color.Black
                                CreateTreeView(IFDNode, p.ExifObject, i)
                                IFDNode.Expand()
                                p = Nothing
                            Next
                            Picture = Nothing
                        Case Else
                            ' Other pictures show the Tiff object chosen in View, including any
                            ' merged or imported XMP tags, with page -1.
                            CreateTreeView(t1, _CurrentTiffObject, -1)
                    End Select
                    If mv_TreeOpen Then t1.Expand()
                    Try
                        ' Reselects the node whose path ListChange saved; any exception while
                        ' restoring it is swallowed, so the rebuilt tree still shows.
                        If Not String.IsNullOrEmpty(mv_ExifTreeKey) Then
                            Dim tNode As TreeNode = FindFullTreeNodePath(mv_TreeView, mv_ExifTreeKey)
                            mv_TreeView.SelectedNode = tNode
                            tNode.Expand()
                            tNode.EnsureVisible()
                        End If
                    Catch ex As Exception
                    End Try
                    Exit Do
                Loop
            Finally
                mv_TreeView.EndUpdate()
            End Try
            Exit While
        End While
    End Sub
    ' Hängt einen Tiff-Knoten (mit Seite) unter ParentNode; das erste IFD wird in ihn gefaltet, die
    ' weiteren IFDs der Kette folgen als eigene Knoten (ExifNodeAdd).
    Private Sub CreateTreeView(ByVal ParentNode As TreeNode, ByVal Tiff As RenraRia.Picture.Tiff, ByVal Page As Integer)
        ' A missing Tiff object adds no node, so callers can pass page objects without checking
        ' them.
        If Tiff Is Nothing Then Return
        ' Every Tiff node gets the shared context menu, and ContextMenuOpening decides its
        ' commands from mv_Node.
        Dim TiffNode As New IFDTreeNode(Tiff.IDName, Tiff, Page) With {.ContextMenuStrip = mv_ContextMenu}
        ParentNode.Nodes.Add(TiffNode)
        ExifNodeAdd(TiffNode.Nodes, Tiff.Page(0), Page)
        If mv_TreeOpen Then TiffNode.Expand()
    End Sub

    ''' <summary>
    ''' Codes without a case fall back to the enum member's name from ToString.
    ''' </summary>
    Public Function MPOEntryTypeCodeTranslation(ByVal MPTypeCode As RenraRia.Picture.MPTypeCode) As String
        Select Case MPTypeCode
            Case RenraRia.Picture.MPTypeCode.Baseline_MP_PrimaryImage
                Return _Resources(ResourceIndex.MPOBasicPrimaryImage)
            Case RenraRia.Picture.MPTypeCode.LargeThumbnailClass1
                Return _Resources(ResourceIndex.MPOLargePreviewImageVGA)
            Case RenraRia.Picture.MPTypeCode.LargeThumbnailClass2
                Return _Resources(ResourceIndex.MPOLargePreviewImageFullHD)
            Case RenraRia.Picture.MPTypeCode.MultiFrameImageDisparity
                Return _Resources(ResourceIndex.MPO3DElement)
            Case RenraRia.Picture.MPTypeCode.MultiFrameImageMultiAngle
                Return _Resources(ResourceIndex.MPOMultipleAngleElement)
            Case RenraRia.Picture.MPTypeCode.MultiFrameImagePanorama
                Return _Resources(ResourceIndex.MPOPanoramaElement)
            Case RenraRia.Picture.MPTypeCode.Undefined
                Return _Resources(ResourceIndex.Undefined)
            Case Else
                Return MPTypeCode.ToString
        End Select
    End Function
    ''' <summary>
    ''' Indices 15 to 24 are the same slots as ResourceIndex MPFEntry through DependentImage2; each
    ''' one from 16 on is a format string filled with one MPEntry field.
    ''' </summary>
    Private Sub CreateMPOTreeView(ByVal ParentNode As TreeNode, ByVal MPEntry As MPEntry)
        ' Add MPO picture detail
        Dim EntryNode As TreeNode = ParentNode.Nodes.Add(_Resources(15))
        EntryNode.BackColor = Color.Maroon
        EntryNode.ForeColor = Color.White
        EntryNode.Nodes.Add(String.Format(_Resources(16), MPEntry.FlagRepresentativeImage))
        EntryNode.Nodes.Add(String.Format(_Resources(17), MPEntry.ImageDataFormat))
        EntryNode.Nodes.Add(String.Format(_Resources(18), MPOEntryTypeCodeTranslation(MPEntry.MPTypeCode)))
        EntryNode.Nodes.Add(String.Format(_Resources(19), MPEntry.ImageOffset))
        EntryNode.Nodes.Add(String.Format(_Resources(20), MPEntry.ImageSize))
        EntryNode.Nodes.Add(String.Format(_Resources(21), MPEntry.DependentParentImageFlag))
        EntryNode.Nodes.Add(String.Format(_Resources(22), MPEntry.DependentChildImageFlag))
        EntryNode.Nodes.Add(String.Format(_Resources(23), MPEntry.DependentImage1EntryNo))
        EntryNode.Nodes.Add(String.Format(_Resources(24), MPEntry.DependentImage2EntryNo))
    End Sub
    ''' <summary>
    ''' Adds five header sections to the main grid and then hides them all. Indices 32 to 35 are the
    ''' same slots as ResourceIndex Time, MainStreamData, Camera and GPS, while Section3 uses its
    ''' key as its title. The colours and the Text3D direction differ per section.
    ''' </summary>
    Public Sub InitMainGrid()
        With mv_MainGrid
            With .Sections.Add("Section1", _Resources(32)).HeaderRow
                .ForeColor = Color.Black
                .BackColor = Color.White
                .Text3D = Text3DDirection.LowerRight
            End With
            With .Sections.Add("Section2", _Resources(33)).HeaderRow
                .ForeColor = Color.White
                .BackColor = Color.Green
                .Text3D = Text3DDirection.UpperLeft
            End With
            With .Sections.Add("Section3", "Section3").HeaderRow
                .ForeColor = Color.White
                .BackColor = Color.Maroon
                .Text3D = Text3DDirection.UpperLeft
            End With
            With .Sections.Add("Section4", _Resources(34)).HeaderRow
                .ForeColor = Color.White
                .BackColor = Color.FromArgb(70, 70, 70)
                .Text3D = Text3DDirection.UpperLeft
            End With
            With .Sections.Add("Section5", _Resources(35)).HeaderRow
                .ForeColor = Color.Black
                .BackColor = Color.Cyan
                .Text3D = Text3DDirection.LowerRight
            End With
            .HideAllSection()
        End With
    End Sub
End Class
