Imports System.Drawing.Drawing2D
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Picture.XMP

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Pens"

#End Region

    ''' <summary>
    ''' Every view-menu toggle comes here and rebuilds all overlay figures from scratch, so checking
    ''' or unchecking any item redraws Exif subject area, AF, face and MWG regions together. Save
    ''' runs before the old figures are cleared.
    ''' </summary>
    Private Sub ShowPictureData(sender As Object, e As EventArgs) Handles mnuViewSubjectArea.Click, mnuViewAFFields.Click, mnuViewActiveAFFields.Click, mnuViewFaceDetect.Click, mnuAFDataMirrorVertical.Click, mnuAFDataRotate180Degrees.Click,
            mnuViewMWGAFFields.Click, mnuViewMWGActiveAFFields.Click, mnuViewMWGFaceFields.Click, mnuViewMWGPetFields.Click, mnuViewMWGBarCodeFields.Click
        ' The BeginUpdate/EndUpdate pair brackets the rebuild, and the Finally still reaches
        ' EndUpdate when the sub leaves early because no image is loaded.
        Try
            Save()
            ImageView.BeginUpdate()
            ImageView.RemoveAllFigures()
            If ImageView.Image Is Nothing Then Exit Sub
            If _Exif IsNot Nothing Then
                DrawSubjectAreaData()
                ' The orientation defaults to 1 when the tag is missing or has length 0. A single
                ' value is read as a scalar. For a longer tag only its first element is used.
                Dim Orient As Integer = 1
                Dim ExifOrientTag As IFDTag
                ExifOrientTag = _Exif.GetIFDByDef(IFDPos.Page0).Tag(ExifTag.Orientation)
                If ExifOrientTag IsNot Nothing Then
                    Select Case ExifOrientTag.Length
                        Case 1US
                            Orient = CInt(ExifOrientTag.Value)
                        Case Is > 1US
                            Orient = CType(ExifOrientTag.Value, UShort())(0)
                    End Select
                End If
                ' AF and face coordinates are scaled to the displayed image's pixel size, not to
                ' the file's stored dimensions.
                Dim ScaleSize As Size = ImageView.Image.Size
                If mnuViewAFFields.Checked Then
                    ' Inactive AF fields get a new half-transparent white pen, 2 pixels wide.
                    ' OnlyActive follows the "active AF fields" menu item.
                    DrawFocusFields(_Exif.GetAFData, mnuViewActiveAFFields.Checked, Orient, "", ScaleSize, _AFGoodPen, _AFBadPen, New Pen(Color.FromArgb(&H80, Color.White), 2), _AFPreDefinedGoodPen, _AFPreDefinedBadPen)
                End If
                If mnuViewFaceDetect.Checked Then
                    ' Face areas are always drawn whether active or not. Faces that are neither
                    ' active nor preferred use _FacePen.
                    DrawFocusFields(_Exif.GetFaceData, False, Orient, "", ScaleSize, _AFGoodPen, _AFBadPen, _FacePen, _AFPreDefinedGoodPen, _AFPreDefinedBadPen)
                End If
            End If
            If _XMP IsNot Nothing Then
                If mnuViewSelection.Checked Then
                    ' MWG regions come from XMP and are drawn only while the selection menu item
                    ' is checked. The picture's orientation is passed so the regions can be
                    ' rotated to match the displayed image.
                    ImportMWGRegionsXMP(_Picture.Orientation)
                End If
            End If
        Finally
            ImageView.EndUpdate(True)
        End Try
    End Sub

    ''' <summary>
    ''' The Exif SubjectArea tag holds 2, 3 or 4 values. With 2 it is a point (x, y), drawn as a
    ''' fixed 10×10 circle. With 3 it is a circle with centre and diameter. With 4 it is a rectangle
    ''' with centre, width and height. Any other length draws nothing.
    ''' </summary>
    Private Sub DrawSubjectAreaData()
        If _Exif Is Nothing Then Exit Sub
        Dim ExifIFD As IFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
        If ExifIFD IsNot Nothing Then
            If mnuViewSubjectArea.Checked Then
                Dim SubjectArea As IFDTag
                SubjectArea = ExifIFD.Tag(ExifTag.SubjectArea)
                If SubjectArea IsNot Nothing Then
                    Dim SavedPosition As ContentAlignment = ImageView.OriginPosition
                    ' The SubjectArea coordinates name the centre of the area, so the origin is
                    ' switched to MiddleCenter while the figure is added. The Finally puts back
                    ' the caller's origin even if reading the value fails.
                    ImageView.OriginPosition = ContentAlignment.MiddleCenter
                    Try
                        'format: (horz) (vert) (diam)
                        Select Case SubjectArea.Length
                            Case 2
                                ' For example, the values {1200, 800} add a 10×10 circle centred
                                ' at 1200,800.
                                Dim Val As UShort() = SubjectArea.Value
                                ImageView.AddFigure(New WPImage.CircleFigure(New Point(Val(0), Val(1)), New Size(10, 10), _MarkPen, "", False))
                            Case 3
                                Dim Val As UShort() = SubjectArea.Value
                                ImageView.AddFigure(New WPImage.CircleFigure(New Point(Val(0), Val(1)), New Size(Val(2), Val(2)), _MarkPen, "", False))
                            Case 4
                                Dim Val As UShort() = SubjectArea.Value
                                ImageView.AddFigure(New WPImage.RectangleFigure(New Point(Val(0), Val(1)), New Size(Val(2), Val(3)), _MarkPen, "", False))
                        End Select
                    Finally
                        ImageView.OriginPosition = SavedPosition
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This parameterless overload only flags IPTC and XMP as changed. It reads and draws no
    ''' regions, unlike the overload that takes an orientation.
    ''' </summary>
    Private Sub ImportMWGRegionsXMP()
        SetDirty(ChangeType.IPTC Or ChangeType.XMP)
    End Sub

    ''' <summary>
    ''' Writes the MWG regions currently on screen back into the picture. Their titles and names are
    ''' merged into the IPTC keywords, and the regions themselves are converted into the XMP
    ''' document.
    ''' </summary>
    Private Sub ImportMWGRegionsAsIPTC()
        If _Picture Is Nothing Then Exit Sub
        'Get orientation
        Dim Orientation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
        Select Case _Picture.Orientation
            Case TiffOrientation.Rotate90
                Orientation = JPEG.RotateDegrees.Rotate_270
            Case TiffOrientation.Rotate270
                Orientation = JPEG.RotateDegrees.Rotate_90
        End Select

        ' Only MWGFigureItem wrappers are collected. The plain circle and rectangle figures they
        ' wrap are not taken on their own.
        Dim Figures As List(Of WPImage.FigureItem) = ImageView.GetFiguresByType(GetType(MWGFigureItem), True)
        Dim MWGData As New List(Of MWGRegion)
        'Set IPTC and the current # of names/titles
        Dim IPTC1 As IPTC
        ' Existing IPTC data is edited in place. Without it, a new block is created that uses the
        ' code page of the current escape sequence when one is set.
        If _Picture.HasIPTC Then
            IPTC1 = New IPTC(_Picture.IPTCObject, _Sequences)
        Else
            IPTC1 = New IPTC(_Sequences)
            Dim EscapeSeq As EscapeSequence = AppFunctions.IPTCCurrentEscape()
            If EscapeSeq IsNot Nothing Then
                IPTC1.CodePageNumber = EscapeSeq.CodePage
            End If
        End If
        Dim IPTCTagList As New List(Of IPTCTag)
        ' The existing keywords seed the list, and NewTagCount records how many there were. The
        ' IPTC block is rewritten later only if this count grows.
        IPTCTagList.AddRange(IPTC1.Tag(IPTCApplicationTag.Keywords))
        Dim NewTagCount As Integer = IPTCTagList.Count
        'Add objects
        For Each item As MWGFigureItem In Figures
            MWGData.Add(item.Region)
            With item.Region
                ' Keyword matching ignores case. For example, a region titled "anna" is not added
                ' when "Anna" is already a keyword. Blank or whitespace-only titles and names are
                ' skipped.
                If Not String.IsNullOrWhiteSpace(.Title) AndAlso
                                IPTCTagList.FindIndex(Function(Tag) (String.Compare(Tag.Value, .Title, True) = 0)) = -1 Then
                    'Title does not exist in list, add
                    IPTCTagList.Add(DirectCast(IPTC1.TagImport(IPTCApplicationTag.Keywords, .Title), IPTCTag))
                End If
                If Not String.IsNullOrWhiteSpace(.Name) AndAlso
                                IPTCTagList.FindIndex(Function(Tag) (String.Compare(Tag.Value, .Name, True) = 0)) = -1 Then
                    'Name does not exist in list, add
                    IPTCTagList.Add(DirectCast(IPTC1.TagImport(IPTCApplicationTag.Keywords, .Name), IPTCTag))
                End If
            End With
        Next
        'Set XMP
        If _XMP Is Nothing Then
            'Picture class enables XMP if it exists
            _XMP = _Picture.XMPDocument
            ' When neither the form nor the picture has an XMP document, a new one with a header
            ' is created and attached to the picture, so the conversion below always has a target.
            If _XMP Is Nothing Then
                'Does not exist, create
                _XMP = New XMP.Document
                _XMP.hasXMPHeader = True
                _Picture.XMPDocument = _XMP
            End If
        End If

        ' The converter works on the collected region data and the XMP document's database. It
        ' must run after _XMP has been ensured above.
        Dim XMPConvert As New XMP.ConvertFromMWG(MWGData.ToArray, _XMP.DataBase)
        ' Events are suspended during the import so that the import, creator tool and modify time
        ' produce no per-change notifications. The Finally resumes events, refreshes, and fires a
        ' single change notification, even if the import throws.
        _XMP.SuspendEvents()
        Try
            XMPConvert.Import(False, True, True)
            'Set creator tool
            XMPConvert.SetCreatorTool()
            'Set modify date
            XMPConvert.SetModifyTime(Now)
        Finally
            _XMP.ResumeEvents()
            _XMP.Refresh()
            _XMP.FireChanged()
        End Try

        'Export IPTC
        If NewTagCount <> IPTCTagList.Count Then
            ' For example, with 3 existing keywords and one region named "Ben", the count rises to
            ' 4 and the IPTC data is written back. If every name was already present, IPTC stays
            ' untouched.
            _Picture.IPTCObject = IPTC1.Data
        End If
        ' DataChanged is raised for both IPTC and XMP, even when only the XMP changed.
        RaiseEvent DataChanged(Me, ChangeType.IPTC Or ChangeType.XMP)
    End Sub

    ''' <summary>
    ''' Turns a figure the user drew or edited into the Exif SubjectArea tag. The figure is handled
    ''' only when its name marks it as the subject area and Exif data is loaded. A missing Exif IFD
    ''' is created first.
    ''' </summary>
    Private Sub NewRegion(item As WPImage.FigureItem)
        If item Is Nothing Then Exit Sub

        If item.Name <> Tags.ExifSubjectArea Then Exit Sub
        If _Exif Is Nothing Then Exit Sub
        Dim ExifIFD As IFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
        If ExifIFD Is Nothing Then
            _Exif.ExifCreate()
            ExifIFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
        End If
        If ExifIFD IsNot Nothing Then
            Dim SubjectAreaVal As UShort() = {}
            Dim SubjectArea As IFDTag = ExifIFD.Tag(ExifTag.SubjectArea)
            If SubjectArea IsNot Nothing Then
                ' An unreadable existing value is swallowed and treated as empty, so the
                ' comparison below sees a change and the tag gets rewritten.
                Try
                    SubjectAreaVal = SubjectArea.Value
                Catch
                End Try
            End If
            Dim NewSubjectAreaVal As UShort() = {}
            ' CUShort rounds to the nearest integer, with ties going to the even number, and
            ' throws an OverflowException for negative values or values above 65535. For example,
            ' a centre of (120.5, 80.6) becomes {120, 81}.
            Dim center As PointF = item.Center
            'Get coordinates to SubjectArea coordinates first
            If item.Dimensions.IsEmpty Then
                ' A figure without dimensions is stored as a 2-value point. A rectangle gives 4
                ' values: centre, width and height. A circle gives 3 values, using its width as
                ' the diameter. For any other figure type the array stays empty.
                NewSubjectAreaVal = {CUShort(center.X), CUShort(center.Y)}
            ElseIf TypeOf item Is WPImage.RectangleFigure Then
                NewSubjectAreaVal = {CUShort(center.X), CUShort(center.Y), CUShort(item.Dimensions.Width), CUShort(item.Dimensions.Height)}
            ElseIf TypeOf item Is WPImage.CircleFigure Then
                NewSubjectAreaVal = {CUShort(center.X), CUShort(center.Y), CUShort(item.Dimensions.Width)}
            End If
            ' If the new values match the stored ones, the tag is not rewritten and DataChanged is
            ' not raised.
            If _AreEqual(SubjectAreaVal, NewSubjectAreaVal) Then
                'Already exists
                Exit Sub
            End If
            'Add or Edit tag
            ExifIFD.TagAdd(ExifTag.SubjectArea, NewSubjectAreaVal, TIFF_IFDType.Short)
            ' The tag is written as TIFF Short values, which matches the UShort array built above.
            RaiseEvent DataChanged(Me, ChangeType.Exif)
        End If
    End Sub

    ''' <summary>
    ''' Reads MWG regions out of the XMP document. Each region becomes a drawable figure plus an
    ''' MWGFigureItem that ties that figure to its region record and to the update method, so edits
    ''' can later be written back.
    ''' </summary>
    Private Sub ImportMWGRegionsXMP(Orientation As TiffOrientation)
        Dim XMPConvert As New XMP.XMP_MWG_ExportRegions(_XMP)
        Dim MWGData As XMP.MWGRegion() = XMPConvert.Export
        'Get rotation from Orientation
        Dim RotateDegrees As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
        ' Only 90 and 270 degree orientations rotate the regions. Every other orientation value
        ' leaves them at Rotate_0.
        Select Case Orientation
            Case TiffOrientation.Rotate90
                RotateDegrees = JPEG.RotateDegrees.Rotate_90
            Case TiffOrientation.Rotate270
                RotateDegrees = JPEG.RotateDegrees.Rotate_270
        End Select
        'Get size
        Dim ImgSize As Size
        ' The file's stored size is preferred. The displayed bitmap's size is used only when no
        ' picture object exists.
        If _Picture IsNot Nothing Then
            ImgSize = New Size(_Picture.Width, _Picture.Height)
        Else
            With ImageView.Image
                ImgSize = New Size(.Width, .Height)
            End With
        End If
        Dim Data As Tiff.AFData
        Dim NewFigure As WPImage.FigureItem
        Dim NewPen As Pen
        Dim FacePen As WPImage.FigureItem, PetPen As WPImage.FigureItem, BarCodePen As WPImage.FigureItem
        Dim OldSize As Size = ImageView.Image.Size
        ' For example, a picture stored as 4000×3000 but displayed as 3000×4000 has ratios 1.33
        ' and 0.75, so the displayed size is swapped to 4000×3000. In every mismatch case the
        ' displayed size, swapped or not, becomes the scaling size.
        If ImgSize <> OldSize Then
            'Ensure that both sizes are either portrait or landscape.
            '(Exiftool does not modify the Width/Height tags if the whole file is rotated using metadata, while ViewPicture modifies the width/height tags
            '   depending on the orienation metadata.
            '   If Width, Height and orientation tags are untouched in Source file, Picture.Width/Picture.Height returns the non-modified size while ImageView.Image adjusts to width/height depending on the EXIF orientation flag)
            If (ImgSize.Width / ImgSize.Height) >= 1 AndAlso (OldSize.Width / OldSize.Height) < 1 Then
                'Swap
                OldSize = New Size(OldSize.Height, OldSize.Width)
            End If
            ImgSize = OldSize
        End If
        Dim SavedPosition As ContentAlignment = ImageView.OriginPosition
        Try
            ' Region figures are positioned by their centre. The Finally restores the previous
            ' origin even if creating a figure throws.
            ImageView.OriginPosition = ContentAlignment.MiddleCenter
            For r As Integer = 0 To MWGData.GetUpperBound(0)
                With MWGData(r)
                    Select Case .Type
                        Case MWGRegionType.Nothing
                            'Create unknown type Figure
                            NewFigure = Nothing
                            ' Here each region is scaled first and rotated second. DrawFocusFields
                            ' instead flips, rotates and then scales.
                            Data = .Data.Scale(ImgSize)
                            Data = Data.Rotate(RotateDegrees)
                            Select Case Data.Type
                                Case Tiff.AFData.DrawType.Circle
                                    ' Each region adds two figures: the visible shape, and the
                                    ' MWGFigureItem that wraps it. ImportMWGRegionsAsIPTC later
                                    ' collects the wrappers.
                                    NewFigure = New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), _RegionPenMWG, "", False)
                                    DirectCast(NewFigure, WPImage.CircleFigure).IsCircle = True
                                Case Tiff.AFData.DrawType.Point
                                    NewFigure = New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), _RegionPenMWG, "", False)
                                    DirectCast(NewFigure, WPImage.CircleFigure).IsCircle = True
                                Case Tiff.AFData.DrawType.Rectangle
                                    NewFigure = New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, _RegionPenMWG, "", False)
                            End Select
                            ImageView.AddFigure(NewFigure)
                            ImageView.AddFigure(New MWGFigureItem(Me, NewFigure, MWGData(r), "", _XMLRegionUpdateMethod))
                        Case MWGRegionType.Focus
                            'Create Focus Figure
                            Dim IsVisible As Boolean = True
                            ' A focus region is hidden when MWG AF display is off, or when "active
                            ' only" is on and the region is inactive. It is still added, so later
                            ' code can find it.
                            If Not mnuViewMWGAFFields.Checked Then IsVisible = False
                            If mnuViewMWGActiveAFFields.Checked AndAlso Not .Data.Active Then IsVisible = False
                            NewFigure = Nothing
                            Data = .Data.Scale(ImgSize)
                            Data = Data.Rotate(RotateDegrees)
                            Dim Preference As Boolean = True
                            ' Because Preference is True, the comparisons read in this order. A
                            ' field that is both active and preferred gets the predefined good
                            ' pen. An active field gets the good pen. A preferred field gets the
                            ' predefined bad pen. All others get a new half-transparent white pen.
                            If Preference = (Data.Active AndAlso Data.Preference) Then
                                NewPen = _AFPreDefinedGoodPen
                            ElseIf Preference = Data.Active Then
                                NewPen = _AFGoodPen
                            ElseIf Preference = Data.Preference Then
                                NewPen = _AFPreDefinedBadPen
                            Else
                                NewPen = New Pen(Color.FromArgb(128, Color.White))
                            End If
                            Select Case Data.Type
                                Case Tiff.AFData.DrawType.Circle
                                    ' The last argument makes the figure read-only unless MWG AF
                                    ' fields are set to be editable.
                                    NewFigure = New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), NewPen, "", Not _MWG_AFFieldsEditable)
                                    DirectCast(NewFigure, WPImage.CircleFigure).IsCircle = True
                                    NewFigure.Visible = IsVisible
                                Case Tiff.AFData.DrawType.Point
                                    NewFigure = New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), NewPen, "", Not _MWG_AFFieldsEditable)
                                    NewFigure.Visible = IsVisible
                                Case Tiff.AFData.DrawType.Rectangle
                                    NewFigure = New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, NewPen, "", Not _MWG_AFFieldsEditable)
                                    NewFigure.Visible = IsVisible
                            End Select
                            ImageView.AddFigure(NewFigure)
                            ImageView.AddFigure(New MWGFigureItem(Me, NewFigure, MWGData(r), "", _XMLRegionUpdateMethod))
                        Case MWGRegionType.Face
                            FacePen = Nothing
                            Data = .Data.Scale(ImgSize)
                            Data = Data.Rotate(RotateDegrees)
                            'Create Face Figure
                            Select Case Data.Type
                                Case Tiff.AFData.DrawType.Circle
                                    ' Face, pet and bar-code regions are always created and left
                                    ' editable. The matching menu item only controls whether they
                                    ' are visible.
                                    FacePen = New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), _FacePenMWG, "", False)
                                    DirectCast(FacePen, WPImage.CircleFigure).IsCircle = True
                                    FacePen.Visible = mnuViewMWGFaceFields.Checked
                                Case Tiff.AFData.DrawType.Point
                                    FacePen = New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), _FacePenMWG, "", False)
                                    DirectCast(FacePen, WPImage.CircleFigure).IsCircle = True
                                    FacePen.Visible = mnuViewMWGFaceFields.Checked
                                Case Tiff.AFData.DrawType.Rectangle
                                    FacePen = New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, _FacePenMWG, "", False)
                                    FacePen.Visible = mnuViewMWGFaceFields.Checked
                            End Select
                            ' The face figure and its MWGFigureItem wrapper are added as a pair,
                            ' like every other region type.
                            ImageView.AddFigure(FacePen)
                            ImageView.AddFigure(New MWGFigureItem(Me, FacePen, MWGData(r), "", _XMLRegionUpdateMethod))
                        Case MWGRegionType.Pet
                            PetPen = Nothing
                            Data = .Data.Scale(ImgSize)
                            Data = Data.Rotate(RotateDegrees)
                            'Create Pet Figure
                            Select Case Data.Type
                                Case Tiff.AFData.DrawType.Circle
                                    ' Pet regions follow the same pattern as faces, but use the
                                    ' pet pen and the pet menu item for visibility.
                                    PetPen = New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), _PetPenMWG, "", False)
                                    DirectCast(PetPen, WPImage.CircleFigure).IsCircle = True
                                    PetPen.Visible = mnuViewMWGPetFields.Checked
                                Case Tiff.AFData.DrawType.Point
                                    PetPen = New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), _PetPenMWG, "", False)
                                    DirectCast(PetPen, WPImage.CircleFigure).IsCircle = True
                                    PetPen.Visible = mnuViewMWGPetFields.Checked
                                Case Tiff.AFData.DrawType.Rectangle
                                    PetPen = New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, _PetPenMWG, "", False)
                                    PetPen.Visible = mnuViewMWGPetFields.Checked
                            End Select
                            ImageView.AddFigure(PetPen)
                            ImageView.AddFigure(New MWGFigureItem(Me, PetPen, MWGData(r), "", _XMLRegionUpdateMethod))
                        Case MWGRegionType.BarCode
                            BarCodePen = Nothing
                            Data = .Data.Scale(ImgSize)
                            Data = Data.Rotate(RotateDegrees)
                            'Create Bar Code Figure
                            Select Case Data.Type
                                Case Tiff.AFData.DrawType.Circle
                                    ' Bar-code regions reuse the same pattern with _BarCodePen and
                                    ' their own menu item.
                                    BarCodePen = New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), _BarCodePen, "", False)
                                    DirectCast(BarCodePen, WPImage.CircleFigure).IsCircle = True
                                    BarCodePen.Visible = mnuViewMWGBarCodeFields.Checked
                                Case Tiff.AFData.DrawType.Point
                                    BarCodePen = New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), _BarCodePen, "", False)
                                    DirectCast(BarCodePen, WPImage.CircleFigure).IsCircle = True
                                    BarCodePen.Visible = mnuViewMWGBarCodeFields.Checked
                                Case Tiff.AFData.DrawType.Rectangle
                                    BarCodePen = New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, _BarCodePen, "", False)
                                    BarCodePen.Visible = mnuViewMWGBarCodeFields.Checked
                            End Select
                            ImageView.AddFigure(BarCodePen)
                            ImageView.AddFigure(New MWGFigureItem(Me, BarCodePen, MWGData(r), "", _XMLRegionUpdateMethod))
                    End Select
                End With
            Next
        Finally
            ' The origin is put back so that later figures, added with the caller's origin, are
            ' not placed by their centre.
            ImageView.OriginPosition = SavedPosition
        End Try
    End Sub

    ''' <summary>
    ''' Zeichnet AF- oder Gesichtsfelder aus den Exif-Daten als schreibgeschützte Figuren: gespiegelt
    ''' und gedreht nach Menü und Exif-Ausrichtung, auf die Größe des angezeigten Bildes gebracht.
    ''' Vorgewählte Felder bekommen PreDefinedGoodPen (aktiv) oder PreDefinedBadPen, aktive GoodPen,
    ''' die übrigen FieldPen; mit OnlyActive nur die aktiven.
    ''' </summary>
    Private Sub DrawFocusFields(ByVal Fields As Tiff.AFData(), ByVal OnlyActive As Boolean, ByVal Orientation As Integer, ByVal Name As String, ByVal ViewSize As Size,
                                ByVal GoodPen As Pen, ByVal BadPen As Pen, ByVal FieldPen As Pen, ByVal PreDefinedGoodPen As Pen, ByVal PreDefinedBadPen As Pen)
        ' Exif orientation 3 maps to 180 degrees, 6 to 90 and 8 to 270. Any other value, including
        ' 1 and the mirrored orientations, leaves the fields unrotated.
        If Fields Is Nothing Then Exit Sub
        Dim Rotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
        Select Case Orientation
            Case 3 : Rotation = JPEG.RotateDegrees.Rotate_180
            Case 6 : Rotation = JPEG.RotateDegrees.Rotate_90
            Case 8 : Rotation = JPEG.RotateDegrees.Rotate_270
        End Select
        ' The enum value is added to 180 and taken modulo 360. If Rotate_90 holds 90, orientation
        ' 6 with this menu item checked gives 270.
        If mnuAFDataRotate180Degrees.Checked Then Rotation = CType((CInt(Rotation) + 180) Mod 360, JPEG.RotateDegrees)
        Dim FlipDirection As Tiff.AFData.eFlip = Tiff.AFData.eFlip.None
        If mnuAFDataMirrorVertical.Checked Then FlipDirection = Tiff.AFData.eFlip.FlipY
        Dim SavedPosition As ContentAlignment = ImageView.OriginPosition
        ImageView.OriginPosition = ContentAlignment.MiddleCenter
        Try
            For Each Field As Tiff.AFData In Fields
                ' With OnlyActive set, inactive fields are skipped before any pen is chosen or any
                ' figure is created.
                If OnlyActive AndAlso Not Field.Active Then Continue For
                Dim FieldPenUsed As Pen
                If Field.Preference Then
                    FieldPenUsed = If(Field.Active, PreDefinedGoodPen, PreDefinedBadPen)
                ElseIf Field.Active Then
                    FieldPenUsed = GoodPen
                Else
                    FieldPenUsed = FieldPen
                End If
                ' The flip and rotation are applied before scaling to the view size, so mirroring
                ' and turning happen in the field data's own coordinate space.
                Dim Data As Tiff.AFData = Field.Flip(FlipDirection).Rotate(Rotation).Scale(ViewSize)
                Select Case Data.Type
                    Case Tiff.AFData.DrawType.Circle
                        ImageView.AddFigure(New WPImage.CircleFigure(Data.AFCenter, New Size(Data.Diameter, Data.Diameter), FieldPenUsed, Name, True))
                    Case Tiff.AFData.DrawType.Point
                        ImageView.AddFigure(New WPImage.CircleFigure(Data.AFCenter, New Size(10, 10), FieldPenUsed, Name, True))
                    ' Every draw type other than Circle and Point, including unknown ones, is
                    ' drawn as a rectangle.
                    Case Else
                        ImageView.AddFigure(New WPImage.RectangleFigure(Data.AFCenter, Data.AFSize, FieldPenUsed, Name, True))
                End Select
            Next
        Finally
            ImageView.OriginPosition = SavedPosition
        End Try
    End Sub

    Private Sub RenderQualityChanged(sender As Object, e As EventArgs)
        ' DirectCast throws if the selected item is not an InterpolationMode value, for example
        ' when nothing is selected.
        ImageView.ScaleQuality = DirectCast(tscRenderQuality.SelectedItem, InterpolationMode)
    End Sub

    ''' <summary>
    ''' Keeps the form above other windows for as long as the sender toolbar button is checked. The
    ''' sender must be a ToolStripButton.
    ''' </summary>
    Private Sub ShowModalToggle(sender As Object, e As EventArgs)
        With DirectCast(sender, ToolStripButton)
            Select Case .Checked
                Case True
                    Me.TopMost = True
                Case False
                    Me.TopMost = False
            End Select
        End With
    End Sub

End Class
