' Handles the viewer's selection and region menus: a split add button that remembers and replays
' the last chosen region type, handlers that start interactive drawing of rectangle or circle
' figures on ImageView, deletion of the Exif subject area, and conversion of the Exif autofocus
' points into XMP MWG focus regions drawn as figures. The add-menu items store themselves in
' tslSelectionAdd.Tag and forward through PerformClick to the mnu handlers, which choose circle or
' rectangle from tsmCircleSelection. Each drawing handler first checks the overlay view menus so
' the new figure shows, then sets _DrawElement and stops SaveTimer before DrawFigure. Figures are
' grouped by name tags, so a group can be removed with RemoveFiguresByName and rebuilt.
Imports System.Drawing.Drawing2D
Imports WPImage
Imports RenraRia.Picture

Partial Public Class ViewPicture
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Declarations"

#Region "Codigo Otro"

    ''' <summary>
    ''' Clicking the button part replays the last region type stored in Tag. With no stored type it
    ''' opens the drop-down instead, so the first click always asks the user what to add.
    ''' </summary>
    Private Sub tslSelectionAdd_ButtonClick(sender As Object, e As EventArgs) Handles tslSelectionAdd.ButtonClick
        Select Case True
            Case tslSelectionAdd.Tag Is Nothing : tslSelectionAdd.ShowDropDown()
            Case tslSelectionAdd.Tag Is tsmAddExifSubjectArea : tsmAddExifSubjectArea.PerformClick()
            Case tslSelectionAdd.Tag Is tsmAddMWGFace : tsmAddMWGFace.PerformClick()
            Case tslSelectionAdd.Tag Is tsmAddMWGPet : tsmAddMWGPet.PerformClick()
            Case tslSelectionAdd.Tag Is tsmAddMWGBarcode : tsmAddMWGBarcode.PerformClick()
            ' Here the stored item is cast back and clicked, which has the same effect as clicking
            ' tsmFaceAutomatic directly.
            Case tslSelectionAdd.Tag Is tsmFaceAutomatic : DirectCast(tslSelectionAdd.Tag, ToolStripMenuItem).PerformClick()
        End Select
    End Sub

    ''' <summary>
    ''' Opening the list forgets the remembered type and restores the generic Add image. After this,
    ''' a click on the button part only opens the drop-down until the user picks an item again.
    ''' </summary>
    Private Sub tslSelectionAdd_DropDownOpening(sender As Object, e As EventArgs) Handles tslSelectionAdd.DropDownOpening
        If tslSelectionAdd.Tag IsNot Nothing Then
            tslSelectionAdd.Image = My.Resources.Add
            tslSelectionAdd.Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Keeps the rectangle and circle shape options mutually exclusive: the rectangle option takes
    ''' the opposite state of the circle option.
    ''' </summary>
    Private Sub tsmSelectionRect_Click(sender As Object, e As EventArgs)
        tsmRectSelection.Checked = Not tsmCircleSelection.Checked
    End Sub

    ''' <summary>
    ''' Mirror of the rectangle handler. The circle option is set to the opposite of the rectangle
    ''' option's state.
    ''' </summary>
    Private Sub tsmSelectionCriculo_Click(sender As Object, e As EventArgs)
        tsmCircleSelection.Checked = Not tsmRectSelection.Checked
    End Sub

    ''' <summary>
    ''' Shared handler for the plain selection types. It stores the clicked item and its image on
    ''' the add button so the next button click repeats it.
    ''' </summary>
    Private Sub tsmSelectionTipoClick(sender As System.Object, e As System.EventArgs)
        If tslSelection.Tag IsNot sender Then
            tslSelectionAdd.Tag = sender
            tslSelectionAdd.Image = CType(sender, ToolStripMenuItem).Image

        End If
        ' The selection and subject-area overlays are switched on so the figure about to be drawn
        ' is visible.
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewSubjectArea.Checked = False Then
            mnuViewSubjectArea.Checked = True
        End If
        ' The shape option decides which drawing command runs. Both forwarded handlers create a
        ' figure tagged as the Exif subject area.
        If tsmCircleSelection.Checked = True Then
            mnuCircleSelection.PerformClick()
        Else
            mnuRectangleSelection.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Remembers the face item on the add button, then starts a face region drawn as a circle or
    ''' rectangle according to the shape option.
    ''' </summary>
    Private Sub tsmAddMWGFace_Click(sender As Object, e As EventArgs)
        If tslSelectionAdd.Tag IsNot sender Then
            tslSelectionAdd.Tag = sender
            tslSelectionAdd.Image = CType(sender, ToolStripMenuItem).Image
        End If
        If tsmCircleSelection.Checked = True Then
            mnuMWGFaceDrawCircle.PerformClick()
        Else
            mnuMWGFaceDrawRect.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the face handler, forwarding to the pet drawing commands.
    ''' </summary>
    Private Sub tsmAddMWGPet_Click(sender As Object, e As EventArgs)
        If tslSelectionAdd.Tag IsNot sender Then
            tslSelectionAdd.Tag = sender
            tslSelectionAdd.Image = CType(sender, ToolStripMenuItem).Image
        End If
        If tsmCircleSelection.Checked = True Then
            mnuMWGPetDrawCircle.PerformClick()
        Else
            mnuMWGPetDrawRect.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Barcode regions ignore the shape option and are always drawn as rectangles.
    ''' </summary>
    Private Sub tsmAddMWGBarcode_Click(sender As Object, e As EventArgs)
        If tslSelectionAdd.Tag IsNot sender Then
            tslSelectionAdd.Tag = sender
            tslSelectionAdd.Image = CType(sender, ToolStripMenuItem).Image
        End If
        mnuMWGBarCodeDrawRect.PerformClick()
    End Sub

#End Region

    Private Sub mnuSelectRectangle_Click(sender As Object, e As EventArgs) Handles mnuRectangleSelection.Click
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewSubjectArea.Checked = False Then
            mnuViewSubjectArea.Checked = True
        End If
        ' Marks the element being drawn as a non-editable figure. SaveTimer is stopped so a timed
        ' save does not fire while the user is still dragging out the shape.
        _DrawElement = Tags.NonEditableFigure
        SaveTimer.Stop()
        ' Starts interactive drawing of an empty rectangle at the origin with a fresh pen. Its
        ' final position and size come from the user's drag in ImageView.
        ImageView.DrawFigure(New RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen, Tags.ExifSubjectArea, False))
    End Sub

    Private Sub mnuSelectCircle_Click(sender As Object, e As EventArgs) Handles mnuCircleSelection.Click
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewSubjectArea.Checked = False Then
            mnuViewSubjectArea.Checked = True
        End If
        _DrawElement = Tags.NonEditableFigure
        SaveTimer.Stop()
        ' Same as the rectangle handler but with a circle figure. IsCircle is not set here, unlike
        ' the MWG face and AF circle paths.
        ImageView.DrawFigure(New CircleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen, Tags.ExifSubjectArea, False))
    End Sub

    Private Sub mnuDeleteSelection_Click(sender As Object, e As EventArgs) Handles mnuDeleteSelection.Click
        ' BeginUpdate and EndUpdate bracket both changes, so the view refreshes once after the
        ' figure and the tag are gone.
        ImageView.BeginUpdate()
        ' The figure is removed only when one with the subject-area name exists.
        If ImageView.ExistFigureByName(Tags.ExifSubjectArea, False) Then ImageView.RemoveFiguresByName(Tags.ExifSubjectArea)
        If _Exif IsNot Nothing Then
            Dim m_IFDExif As IFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
            If m_IFDExif IsNot Nothing Then
                ' The change events are raised only when TagDelete reports that a SubjectArea tag
                ' was actually removed. With no Exif data, or no Exif IFD, nothing is marked
                ' dirty.
                If m_IFDExif.TagDelete(ExifTag.SubjectArea) Then
                    RaiseEvent IsDirty(Me, ChangeType.Exif)
                    RaiseEvent DataChanged(Me, ChangeType.Exif)
                End If
            End If
        End If
        ImageView.EndUpdate(True)
    End Sub

    ''' <summary>
    ''' Rebuilds all AF overlay figures from the Exif autofocus data, pairing each AF point with an
    ''' MWG focus region. The two view menus are switched on so the result is visible.
    ''' </summary>
    Private Sub mnuConvertAllAFFieldstoXMP_Click(sender As Object, e As EventArgs) Handles mnuConvertAllAFFieldstoXMP.Click
        Dim m_Exif As Tiff = _Exif
        If m_Exif IsNot Nothing Then
            Dim vwmnuViewSel As Boolean = mnuViewSelection.Checked
            If vwmnuViewSel = False Then
                mnuViewSelection.Checked = True
            End If
            Dim vwmnuViewMWGAFFields As Boolean = mnuViewMWGAFFields.Checked
            If vwmnuViewMWGAFFields = False Then
                mnuViewMWGAFFields.Checked = True
            End If

            ' Any exception ends the conversion silently. Figures added before the failure remain,
            ' and SetDirty is not reached. If GetAFData returns Nothing, GetUpperBound throws and
            ' lands here.
            Try
                Dim Exif_Data() As Tiff.AFData = _Exif.GetAFData()
                Dim vOrientation As TiffOrientation = _Picture.Orientation
                Dim vPenGood As Pen
                Dim vSize As Size
                Dim vRotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
                vSize = New Size(_Picture.Width, _Picture.Height)
                Dim vInvertAngle As Boolean = False

                ' Works out the display size and rotation. For an unrotated picture stored taller
                ' than wide, the size is swapped and a 90 degree rotation is used. For example,
                ' 4000x6000 becomes 6000x4000 with Rotate_90 and vInvertAngle True. Mirrored and
                ' 180 degree orientations keep Rotate_0.
                Select Case vOrientation
                    Case TiffOrientation.None, TiffOrientation.Normal
                        'Actualizar a la orientación de visualización
                        If vSize.Height > vSize.Width Then
                            vRotation = JPEG.RotateDegrees.Rotate_90
                            vSize = New Size(vSize.Height, vSize.Width)
                            vInvertAngle = True
                        End If
                    Case TiffOrientation.MirrorHorizontal, TiffOrientation.Rotate180, TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270
                        'no girados
                    Case TiffOrientation.Rotate90
                        vRotation = JPEG.RotateDegrees.Rotate_90
                    Case TiffOrientation.MirrorHorizontalRotate90
                        'no girados
                    Case TiffOrientation.Rotate270
                        vRotation = JPEG.RotateDegrees.Rotate_270
                    Case Else
                        'NOP
                End Select


                ' Old AF figures and their region links are cleared first, so repeated conversions
                ' do not stack duplicates.
                ImageView.RemoveFiguresByName(Tags.MWG_AF_Figure)
                ImageView.RemoveFiguresByName(Tags.MWG_AF_Points)
                Dim vFlip As Tiff.AFData.eFlip = Tiff.AFData.eFlip.None
                ' The vertical-mirror menu option flips each AF point on the Y axis before it is
                ' converted.
                If mnuAFDataMirrorVertical.Checked Then vFlip = Tiff.AFData.eFlip.FlipY

                ' An empty AF array gives an upper bound of -1, so the loop is skipped and only
                ' SetDirty runs.
                For vAFData As Integer = 0 To Exif_Data.GetUpperBound(0)
                    Dim MWG_Region As XMP.MWGRegion
                    Dim MWG_DataFiltered As Tiff.AFData
                    ' When vInvertAngle is True, scaling, flipping and rotation are applied before
                    ' the region is built, so the region stores display coordinates. Otherwise the
                    ' region holds only the flipped data, and the scaling and rotation are applied
                    ' afterwards when drawing.
                    If vInvertAngle Then
                        MWG_DataFiltered = Exif_Data(vAFData).Scale(vSize).Flip(vFlip).Rotate(vRotation)
                        MWG_Region = New XMP.MWGRegion(MWG_DataFiltered)
                    Else
                        MWG_Region = New XMP.MWGRegion(Exif_Data(vAFData).Flip(vFlip))
                    End If
                    MWG_Region.Type = XMP.MWGRegionType.Focus

                    Dim Figure As FigureItem = Nothing
                    Dim ExifData As Tiff.AFData
                    If Not vInvertAngle Then
                        ExifData = MWG_Region.Data.Scale(vSize).Rotate(vRotation)
                    Else
                        ExifData = MWG_Region.Data
                    End If
                    ' Pen choice: an active point gets the good pen whether preferred or not. A
                    ' preferred but inactive point gets the bad pen. Any other point gets a
                    ' 2-pixel white pen at alpha 128.
                    If ExifData.Preference = True AndAlso ExifData.Active = True Then
                        vPenGood = _AFPreDefinedGoodPen
                    ElseIf ExifData.Active = True Then
                        vPenGood = _AFPreDefinedGoodPen
                    ElseIf ExifData.Preference = True Then
                        vPenGood = _AFPreDefinedBadPen
                    Else
                        vPenGood = New Pen(Color.FromArgb(128, Color.White), 2)
                    End If

                    ' AFData is derived the same way as ExifData. It supplies the figure geometry,
                    ' while ExifData only chose the pen.
                    Dim AFData As Tiff.AFData
                    If vInvertAngle Then
                        AFData = MWG_Region.Data
                    Else
                        AFData = MWG_Region.Data.Scale(vSize).Rotate(vRotation)
                    End If
                    ' A circle uses its diameter for both sides and is flagged IsCircle. A point
                    ' becomes a fixed 10x10 circle without that flag. A rectangle uses AFCenter
                    ' with AFSize. The figures are locked unless _MWG_AFFieldsEditable is set.
                    Select Case AFData.Type
                        Case Tiff.AFData.DrawType.Circle
                            Dim FigureSize As New Size(AFData.Diameter, AFData.Diameter)
                            Figure = New CircleFigure(AFData.AFCenter, FigureSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                            DirectCast(Figure, CircleFigure).IsCircle = True
                        Case Tiff.AFData.DrawType.Point
                            Dim FigureSize As New Size(10, 10)
                            Figure = New CircleFigure(AFData.AFCenter, FigureSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                        Case Tiff.AFData.DrawType.Rectangle
                            Figure = New RectangleFigure(AFData.AFCenter, AFData.AFSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                        Case Else
                            'NOP
                    End Select

                    ' Two figures are added per AF point: the visible shape tagged MWG_AF_Points,
                    ' and an MWGFigureItem tagged MWG_AF_Figure that ties the shape to its region.
                    ImageView.AddFigure(Figure)
                    ImageView.AddFigure(New MWGFigureItem(Me, Figure, MWG_Region, Tags.MWG_AF_Figure, _XMLRegionUpdateMethod))
                Next
                SetDirty(ChangeType.XMP)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same conversion as the all-fields handler, but only active AF points become regions and
    ''' figures. The dirty flags also include IPTC.
    ''' </summary>
    Private Sub mnuConvertActiveAFFieldstoXMP_Click(sender As Object, e As EventArgs) Handles mnuConvertActiveAFFieldstoXMP.Click
        Dim m_Exif As Tiff = _Exif
        If m_Exif IsNot Nothing Then
            Dim vwmnuViewSel As Boolean = mnuViewSelection.Checked
            If vwmnuViewSel = False Then
                mnuViewSelection.Checked = True
            End If
            Dim vwmnuViewMWGAFFields As Boolean = mnuViewMWGAFFields.Checked
            If vwmnuViewMWGAFFields = False Then
                mnuViewMWGAFFields.Checked = True
            End If

            Try
                Dim Exif_Data() As Tiff.AFData = _Exif.GetAFData()
                Dim vOrientation As TiffOrientation = _Picture.Orientation
                Dim vSize As Size
                Dim vRotation As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
                vSize = New Size(_Picture.Width, _Picture.Height)
                Dim vInvertAngle As Boolean = False

                Select Case vOrientation
                    Case TiffOrientation.None, TiffOrientation.Normal
                        'Actualizar a la orientación de visualización
                        If vSize.Height > vSize.Width Then
                            vRotation = JPEG.RotateDegrees.Rotate_90
                            vSize = New Size(vSize.Height, vSize.Width)
                            vInvertAngle = True
                        End If
                    Case TiffOrientation.MirrorHorizontal, TiffOrientation.Rotate180, TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270
                        'no girados
                    Case TiffOrientation.Rotate90
                        vRotation = JPEG.RotateDegrees.Rotate_90
                    Case TiffOrientation.MirrorHorizontalRotate90
                        'no girados
                    Case TiffOrientation.Rotate270
                        vRotation = JPEG.RotateDegrees.Rotate_270
                    Case Else
                        'NOP
                End Select

                ImageView.RemoveFiguresByName(Tags.MWG_AF_Figure)
                ImageView.RemoveFiguresByName(Tags.MWG_AF_Points)
                Dim vFlip As Tiff.AFData.eFlip = Tiff.AFData.eFlip.None
                If mnuAFDataMirrorVertical.Checked Then vFlip = Tiff.AFData.eFlip.FlipY

                For vAFData As Integer = 0 To Exif_Data.GetUpperBound(0)
                    If Exif_Data(vAFData).Active Then
                        Dim MWG_Region As XMP.MWGRegion
                        Dim MWG_DataFiltered As Tiff.AFData
                        If vInvertAngle Then
                            MWG_DataFiltered = Exif_Data(vAFData).Scale(vSize).Flip(vFlip).Rotate(vRotation)
                            MWG_Region = New XMP.MWGRegion(MWG_DataFiltered)
                        Else
                            MWG_Region = New XMP.MWGRegion(Exif_Data(vAFData).Flip(vFlip))
                        End If
                        MWG_Region.Type = XMP.MWGRegionType.Focus

                        Dim Figure As FigureItem = Nothing
                        ' Every converted point is active, so each one is drawn with the good pen.
                        Dim vPenGood As Pen = _AFPreDefinedGoodPen

                        Dim AFData As Tiff.AFData
                        ' Same geometry split as above: region data is used directly when
                        ' vInvertAngle is True, and is scaled and rotated at draw time otherwise.
                        If vInvertAngle Then AFData = MWG_Region.Data Else AFData = MWG_Region.Data.Scale(vSize).Rotate(vRotation)
                        If AFData.Preference Then vPenGood = _AFPreDefinedGoodPen
                        Select Case AFData.Type
                            Case Tiff.AFData.DrawType.Circle
                                Dim FigureSize As New Size(AFData.Diameter, AFData.Diameter)
                                Figure = New CircleFigure(AFData.AFCenter, FigureSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                                DirectCast(Figure, CircleFigure).IsCircle = True
                            Case Tiff.AFData.DrawType.Point
                                Dim FigureSize As New Size(10, 10)
                                Figure = New CircleFigure(AFData.AFCenter, FigureSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                            Case Tiff.AFData.DrawType.Rectangle
                                Figure = New RectangleFigure(AFData.AFCenter, AFData.AFSize, vPenGood, Tags.MWG_AF_Points, Not _MWG_AFFieldsEditable)
                            Case Else
                                'NOP
                        End Select

                        ImageView.AddFigure(Figure)
                        ImageView.AddFigure(New MWGFigureItem(Me, Figure, MWG_Region, Tags.MWG_AF_Figure, _XMLRegionUpdateMethod))
                    End If
                Next vAFData
                SetDirty(ChangeType.IPTC Or ChangeType.XMP)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes both AF figure groups. The data is marked IPTC and XMP dirty even when no AF figures
    ''' existed.
    ''' </summary>
    Private Sub mnuAFFieldsXMPDelete_Click(sender As Object, e As EventArgs) Handles mnuAFFieldsXMPDelete.Click
        Dim vImage As FigureItem = ImageView.SelectedFigure

        ImageView.RemoveFiguresByName(Tags.MWG_AF_Figure)
        ImageView.RemoveFiguresByName(Tags.MWG_AF_Points)

        SetDirty(ChangeType.IPTC Or ChangeType.XMP)
    End Sub

    ''' <summary>
    ''' Public entry to draw a new AF field by hand, with the shape taken from the circle option.
    ''' The figure is tagged as the Exif subject area.
    ''' </summary>
    Public Sub DrawAFField()
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewMWGAFFields.Checked = False Then
            mnuViewMWGAFFields.Checked = True
        End If
        _DrawElement = Tags.NonEditableFigure
        SaveTimer.Stop()
        If tsmCircleSelection.Checked = True Then
            ImageView.DrawFigure(
            New CircleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen,
                             Tags.ExifSubjectArea, False))
            ' The new circle is read back through SelectedFigure to set IsCircle. This depends on
            ' DrawFigure leaving that circle selected.
            Dim vCircle As CircleFigure = ImageView.SelectedFigure()
            vCircle.IsCircle = True
        Else
            ImageView.DrawFigure(
                New RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen,
                                    Tags.ExifSubjectArea, False))
        End If
    End Sub

    ''' <summary>
    ''' Starts a rectangular face region. The face-fields overlay is switched on so it shows while
    ''' being drawn.
    ''' </summary>
    Private Sub mnuViewMWGFaceFields_Click(sender As Object, e As EventArgs) Handles mnuMWGFaceDrawRect.Click
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewMWGFaceFields.Checked = False Then
            mnuViewMWGFaceFields.Checked = True
        End If
        _DrawElement = Tags.NonEditableFigure
        SaveTimer.Stop()
        ImageView.DrawFigure(
                New RectangleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen,
                                    Tags.ExifSubjectArea, False))
    End Sub

    ''' <summary>
    ''' Circular variant of the face handler. It reads the drawn circle back from SelectedFigure to
    ''' flag it as IsCircle.
    ''' </summary>
    Private Sub mnuViewMWGFaceFieldsCircle_Click(sender As Object, e As EventArgs) Handles mnuMWGFaceDrawCircle.Click
        If mnuViewSelection.Checked = False Then
            mnuViewSelection.Checked = True
        End If
        If mnuViewMWGFaceFields.Checked = False Then
            mnuViewMWGFaceFields.Checked = True
        End If
        _DrawElement = Tags.NonEditableFigure
        SaveTimer.Stop()
        ImageView.DrawFigure(
            New CircleFigure(Point.Empty, Size.Empty, ImageView.GetNewDrawPen,
                             Tags.ExifSubjectArea, False))
        Dim vCircle As CircleFigure = ImageView.SelectedFigure()
        vCircle.IsCircle = True
    End Sub

#End Region

End Class
