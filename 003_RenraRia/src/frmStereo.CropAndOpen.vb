Imports IxteRio.Captions.Languages
Imports RenraRia.InteropServices
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class frmStereo
    Inherits Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Mirrors a resized crop figure into the width and height spinners; each assignment raises
    ''' ValueChanged, so numCropSize_ValueChanged writes the same size back. NumericUpDown throws
    ''' ArgumentOutOfRangeException for a value outside its Minimum and Maximum, and unlike the move
    ''' handler this has no Try, so the size limits set when the crop entry was created have to
    ''' hold.
    ''' </summary>
    Private Sub img3DView_FigureResize(sender As Object, figure As WPImage.FigureItem) Handles img3DView.FigureResize

        Select Case figure.Name
            Case Captions.Configuration.CropEntry
                numCropWidth.Value = figure.Dimensions.Width
                numCropHeight.Value = figure.Dimensions.Height
        End Select

    End Sub

    ''' <summary>
    ''' Figures with an empty name are the ones this form looks up as picture figures. Selecting one
    ''' enables the X/Y adjustment controls, and the deselect handler disables them again.
    ''' </summary>
    Private Sub img3DView_FigureSelected(sender As Object, figure As WPImage.FigureItem, colission As WPImage.FigureItem, source As WPImage.EventSource) Handles img3DView.FigureSelected

        Select Case figure.Name
            Case ""
                labAdjustX.Enabled = True
                labAdjustY.Enabled = True
                numAdjustX.Enabled = True
                numAdjustY.Enabled = True
        End Select

    End Sub

    ''' <summary>
    ''' Deselecting the crop figure unchecks the crop button, whose CheckedChanged handler removes
    ''' the crop figures by name and disables the crop controls.
    ''' </summary>
    Private Sub img3DView_FigureDeSelected(sender As Object, figure As WPImage.FigureItem, source As WPImage.EventSource) Handles img3DView.FigureDeSelected

        Select Case figure.Name
            Case Captions.Configuration.CropEntry
                btnCropEntry.Checked = False
            Case ""
                labAdjustX.Enabled = False
                labAdjustY.Enabled = False
                numAdjustX.Enabled = False
                numAdjustY.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Reflects a moved figure in the view. Its truncated position goes into the adjustment
    ''' spinners. For figures that are not PictureFigure, the view bitmap is then redrawn with the
    ''' right image at the origin, and the left image is passed to ValteVel.InCopy with the Red
    ''' layer and the SET link.
    ''' </summary>
    Private Sub UpdateAnaglyph(figure As WPImage.FigureItem)

        Dim bounds = Rectangle.Truncate(figure.ActionBounds)
        numAdjustX.Value = bounds.X
        numAdjustY.Value = bounds.Y

        ' A PictureFigure only updates the spinners; the view bitmap is left as it is.
        If TypeOf figure Is WPImage.PictureFigure Then Return

        ' Drawing goes straight into the bitmap shown by img3DView, which therefore has to hold a
        ' Bitmap; this method does not request a repaint.
        Dim bmp As Bitmap = CType(img3DView.Image, Bitmap)

        Using g = Graphics.FromImage(bmp)

            g.DrawImage(imgRight.Image, Point.Empty)

        End Using

        Dim rectLayer1 As New Rectangle(Point.Empty, imgLeft.Image.Size)
        Dim rectLayer2 As New Rectangle(Point.Empty, imgRight.Image.Size)

        ' Per axis only one rectangle is shifted, so both offsets stay non-negative: bounds.X = 10
        ' sets rectLayer1.X to 10, while bounds.X = -10 leaves rectLayer1.X at 0 and sets
        ' rectLayer2.X to 10. Y works the same way.
        If bounds.X < 0 Then rectLayer2.X = -bounds.X
        If bounds.X > 0 Then rectLayer1.X = bounds.X

        If bounds.Y < 0 Then rectLayer2.Y = -bounds.Y
        If bounds.Y > 0 Then rectLayer1.Y = bounds.Y

        ValteVel.InCopy(bmp, rectLayer1, CType(imgLeft.Image, Bitmap), rectLayer2, ValteVel.LayerType.Red, ValteVel.PixelLink.SET)

    End Sub

    ''' <summary>
    ''' Moves the selected crop figure to the typed X/Y. The origin alignment is switched to TopLeft
    ''' while the origin is set, so the spinner values name the top-left corner, and the former
    ''' alignment is restored afterwards. Nothing happens when no figure is selected or the
    ''' selection is not the crop entry.
    ''' </summary>
    Private Sub numCropLocation_ValueChanged(sender As Object, e As EventArgs) Handles numCropX.ValueChanged, numCropY.ValueChanged

        Dim cropFigure = img3DView.SelectedFigure()

        If cropFigure IsNot Nothing Then
            If cropFigure.Name <> Captions.Configuration.CropEntry Then Return
            Dim nAlignment = cropFigure.OriginPosition
            cropFigure.OriginPosition = ContentAlignment.TopLeft
            cropFigure.Origin = New PointF(CSng(numCropX.Value), CSng(numCropY.Value))
            cropFigure.OriginPosition = nAlignment
            ' Invalidate followed by Update repaints at once instead of waiting for the next paint
            ' message.
            img3DView.Invalidate()
            img3DView.Update()
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for width and height: the new size is applied while the origin alignment is
    ''' TopLeft, then the former alignment is restored.
    ''' </summary>
    Private Sub numCropSize_ValueChanged(sender As Object, e As EventArgs) Handles numCropWidth.ValueChanged, numCropHeight.ValueChanged

        Dim cropFigure = img3DView.SelectedFigure()

        If cropFigure IsNot Nothing Then
            If cropFigure.Name <> Captions.Configuration.CropEntry Then Return
            Dim nAlignment = cropFigure.OriginPosition
            cropFigure.OriginPosition = ContentAlignment.TopLeft
            cropFigure.Dimensions = New SizeF(CSng(numCropWidth.Value), CSng(numCropHeight.Value))
            cropFigure.OriginPosition = nAlignment
            img3DView.Invalidate()
            img3DView.Update()
        End If

    End Sub

    ''' <summary>
    ''' Dragging the crop figure updates the X/Y spinners. The empty Catch drops positions outside
    ''' the spinners' range, so the spinners keep their last accepted value. Moving any other figure
    ''' redraws the anaglyph.
    ''' </summary>
    Private Sub img3DView_FigureMove(sender As Object, figure As WPImage.FigureItem, moved As Boolean) Handles img3DView.FigureMove

        Select Case figure.Name
            Case Captions.Configuration.CropEntry
                Dim rect = Rectangle.Truncate(figure.ActionBounds)
                Try
                    numCropX.Value = rect.X
                    numCropY.Value = rect.Y

                Catch
                End Try

            Case Else
                UpdateAnaglyph(figure)
        End Select

    End Sub

    ''' <summary>
    ''' Returns the crop controls to the whole left image: offsets 0, position 0, and size equal to
    ''' the image size. Each Minimum is set before its zero Value and each Maximum before the size
    ''' values, because NumericUpDown rejects a Value outside its current range. Without a left
    ''' image the limits stay as they were. Unchecking the crop button at the end also clears the
    ''' crop figure.
    ''' </summary>
    Private Sub ResetCrop()

        numAdjustX.Value = 0
        numAdjustY.Value = 0

        numCropX.Minimum = 0
        numCropY.Minimum = 0
        numCropX.Value = 0
        numCropY.Value = 0

        If imgLeft.Image IsNot Nothing Then
            With imgLeft.Image
                numCropX.Maximum = .Width
                numCropY.Maximum = .Height
                numCropWidth.Maximum = .Width
                numCropHeight.Maximum = .Height

                numCropWidth.Value = .Width
                numCropHeight.Value = .Height
            End With
        End If

        btnCropEntry.Checked = False

    End Sub

    ''' <summary>
    ''' Each of the three image controls repaints itself completely after its size changes.
    ''' </summary>
    Private Sub Image_SizeChanged(sender As Object, e As EventArgs) Handles img3DView.SizeChanged, imgLeft.SizeChanged, imgRight.SizeChanged

        With CType(sender, WPImage)
            .Refresh()
        End With

    End Sub

    Private Sub btnCropEntry_CheckedChanged(sender As Object, e As ColorButton.CheckedEventArgs) Handles btnCropEntry.CheckedChanged

        Const enable = True

        ' Every existing crop figure is removed first, so switching on always starts from a fresh
        ' rectangle and switching off leaves none.
        img3DView.RemoveFiguresByName(Captions.Configuration.CropEntry)

        Select Case btnCropEntry.Checked
            Case True
                labCropX.Enabled = enable
                labCropY.Enabled = enable
                labCropHeight.Enabled = enable
                labCropWidth.Enabled = enable
                numCropX.Enabled = enable
                numCropY.Enabled = enable
                numCropWidth.Enabled = enable
                numCropHeight.Enabled = enable

                ' The first figure with an empty name is used as the picture; without one, only
                ' the controls are enabled and no crop figure is created.
                Dim pictureFigures = img3DView.GetFiguresByName("", False)
                Dim iLast = pictureFigures.Count

                If iLast <> 0 Then

                    Dim pictureBounds = Rectangle.Truncate(pictureFigures(0).ActionBounds)
                    Dim rect = New Rectangle(0, 0, img3DView.Image.Width, img3DView.Image.Height)

                    ' The initial crop is the part of the picture that lies inside the view image.
                    ' For an 800x600 view image and picture bounds (100, 50, 800, 600), the
                    ' intersection is (100, 50, 700, 550) and p, its centre, is (450, 325).
                    Dim cropBounds = Rectangle.Intersect(rect, pictureBounds)
                    Dim p As New Point(Math.Max(pictureBounds.X, cropBounds.X) + (cropBounds.Width >> 1), Math.Max(pictureBounds.Y, cropBounds.Y) + (cropBounds.Height >> 1))

                    Dim figure As New WPImage.RectangleFigure(p, cropBounds.Size, New Pen(Brushes.Blue, 2), Captions.Configuration.CropEntry, cropBounds, False)

                    img3DView.Figures.Add(figure)

                    Dim rectLayer = Rectangle.Truncate(figure.ActionBounds)

                    ' The limits are opened to the full Integer range before the values are
                    ' written, so the assignments cannot throw whatever limits an earlier crop
                    ' left behind.
                    numCropX.Minimum = Integer.MinValue
                    numCropX.Maximum = Integer.MaxValue
                    numCropY.Minimum = Integer.MinValue
                    numCropY.Maximum = Integer.MaxValue
                    numCropWidth.Minimum = Integer.MinValue
                    numCropWidth.Maximum = Integer.MaxValue
                    numCropHeight.Minimum = Integer.MinValue
                    numCropHeight.Maximum = Integer.MaxValue

                    numCropX.Value = rectLayer.X
                    numCropY.Value = rectLayer.Y
                    numCropWidth.Value = rectLayer.Width
                    numCropHeight.Value = rectLayer.Height

                    ' The limits are then narrowed to the initial crop: in the example above, X
                    ' may range from 100 to 799 and width from 1 to 700.
                    numCropX.Minimum = numCropX.Value
                    numCropX.Maximum = numCropX.Value + numCropWidth.Value - 1
                    numCropY.Minimum = numCropY.Value
                    numCropY.Maximum = numCropY.Value + numCropHeight.Value - 1
                    numCropWidth.Minimum = 1
                    numCropWidth.Maximum = numCropWidth.Value
                    numCropHeight.Minimum = 1
                    numCropHeight.Maximum = numCropHeight.Value

                    ' The new figure is selected because the crop spinners' ValueChanged handlers
                    ' act only on a selected crop figure.
                    img3DView.SelectFigure(figure, True)

                    img3DView.Invalidate()
                    img3DView.Update()

                End If

            Case Else
                labCropX.Enabled = False
                labCropY.Enabled = False
                labCropHeight.Enabled = False
                labCropWidth.Enabled = False
                numCropX.Enabled = False
                numCropY.Enabled = False
                numCropWidth.Enabled = False
                numCropHeight.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Crops both images to one rectangle in view coordinates. With the crop figure selected, the
    ''' rectangle is that figure's bounds; with any other figure selected, it is the visible part of
    ''' the picture figure. Nothing happens without a selection or without a picture figure.
    ''' </summary>
    Private Sub btnCrop_Click(sender As Object, e As EventArgs) Handles btnCrop.Click

        Dim selectedFigure = img3DView.SelectedFigure()

        If selectedFigure Is Nothing Then Return

        Dim pictureFigures = img3DView.GetFiguresByName("", False)

        If pictureFigures.Count = 0 Then Return

        Dim pictureBounds = Rectangle.Truncate(pictureFigures(0).ActionBounds)
        Dim rect As Rectangle

        Select Case selectedFigure.Name
            Case Captions.Configuration.CropEntry
                ' The bounds are read before the button is unchecked, because the uncheck handler
                ' removes the crop figure from the view.
                rect = Rectangle.Truncate(selectedFigure.ActionBounds)
                btnCropEntry.Checked = False
            Case Else
                rect = New Rectangle(0, 0, img3DView.Image.Width, img3DView.Image.Height)
                rect = Rectangle.Intersect(rect, pictureBounds)
        End Select

        Dim bmp As Bitmap

        ' The right image is cut with rect unchanged, which matches UpdateAnaglyph drawing the
        ' right image at the view origin.
        bmp = CType(imgRight.Image, Bitmap)

        Dim BrightCopy = New Bitmap(rect.Width, rect.Height, bmp.PixelFormat)
        BrightCopy.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)

        Using g = Graphics.FromImage(BrightCopy)

            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmp, New Rectangle(Point.Empty, rect.Size), rect, GraphicsUnit.Pixel)

        End Using

        imgRight.Image = BrightCopy

        bmp = CType(imgLeft.Image, Bitmap)

        Dim ColorCopy = New Bitmap(rect.Width, rect.Height, bmp.PixelFormat)

        Using g = Graphics.FromImage(ColorCopy)

            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            ' The left source is offset by the picture figure's position: with the picture at (30,
            ' 20) and rect at (100, 50), the left copy starts at (70, 30), while the right copy
            ' starts at (100, 50).
            g.DrawImage(bmp, New Rectangle(Point.Empty, rect.Size),
                        New Rectangle(Point.Subtract(rect.Location, CType(pictureBounds.Location, Size)), rect.Size), GraphicsUnit.Pixel)

        End Using

        imgLeft.Image = ColorCopy

        ' After both images are replaced, the form is marked changed, the crop limits are
        ' recomputed from the new left image size, and the view mode selector goes back to its
        ' first entry.
        _Dirty = True

        ResetCrop()

        cmb3DView.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Swaps the two sides completely. The Picture objects, their page indices and the displayed
    ''' bitmaps are exchanged together so that each index stays with its picture; then the captions
    ''' and the 3D view are rebuilt in the current mode.
    ''' </summary>
    Private Sub btnImageSwap_Click(sender As Object, e As EventArgs) Handles btnImageSwap.Click

        Dim Tmp As Picture, iNr As Integer, img As Image

        Tmp = _LeftImage
        _LeftImage = _RightImage
        _RightImage = Tmp

        iNr = _LeftImageNr
        _LeftImageNr = _RightImageNr
        _RightImageNr = iNr

        img = imgLeft.Image
        imgLeft.Image = imgRight.Image
        imgRight.Image = img

        Call CaptionPicture()

        Call SetView3D(CType(cmb3DView.SelectedIndex, View3DFaktor))

    End Sub

    ''' <summary>
    ''' After a picture has loaded, the form starts clean. ResetCrop runs through Invoke, which
    ''' executes it on the thread that owns the form and waits, so the controls are touched there
    ''' even when this callback comes from another thread.
    ''' </summary>
    Private Sub OnPictureLoaded(info As Thumbnail.PictureInfo)

        _Dirty = False

        LoadFromSource(Nothing)

        Invoke(New Action(AddressOf ResetCrop))

    End Sub

    ''' <summary>
    ''' Loads the left picture. The file dialog starts from the current left file. Cancelling, or a
    ''' file whose ImageType is 0 or less, leaves the current left picture unchanged. A non-3D
    ''' picture shows its first bitmap, with page index -1.
    ''' </summary>
    Private Sub btnLeftOpen_Click(sender As Object, e As EventArgs) Handles btnLeftOpen.Click

        Dim sFile As String = ""

        If _LeftImage IsNot Nothing Then sFile = _LeftImage.FileName

        sFile = SelectFile(sFile)

        If String.IsNullOrEmpty(sFile) Then Exit Sub

        Dim lefImage As New Picture(sFile, False, False)

        If lefImage.ImageType <= 0 Then Exit Sub

        _LeftImage = lefImage

        If _LeftImage.Is3D Then

            Dim leftView, rightView As Bitmap
            Dim code As IFD, tag As IFDTag

            _LeftImage.Get3DSingleImages(leftView, rightView, _LeftImageNr, 0, RenraRia.Picture.Type.Nothing, -1)

            ' When no left view comes back, the image is cleared and the page index is set to -1.
            If leftView IsNot Nothing Then

                imgLeft.Image = leftView

                Select Case lefImage.ImageType

                    Case RenraRia.Picture.Type.JPEG

                        With CType(_LeftImage.SourceClass(), RenraRia.Picture.JPEG).Page(_LeftImageNr)

                            code = .MPOPropertyIFD()

                            While code IsNot Nothing

                                tag = code.Tag(ExifTag.MPConvergenceAngle)

                                If tag IsNot Nothing Then
                                    numLeftAngle.Value = CType(tag.Value, RenraRia.Types.Bruch).ToDouble
                                End If

                                tag = code.Tag(ExifTag.MPBaselineLength)

                                If tag IsNot Nothing Then
                                    numDistance.Value = CType(tag.Value, RenraRia.Types.Bruch).ToDouble
                                End If

                                Exit While

                            End While

                        End With

                End Select

            Else

                imgLeft.Image = Nothing
                _LeftImageNr = -1

            End If

        Else

            imgLeft.Image = lefImage.Bitmap(0)
            _LeftImageNr = -1

        End If

        CaptionPicture()

        Call SetView3D(CType(cmb3DView.SelectedIndex, View3DFaktor))

    End Sub

    ''' <summary>
    ''' Same steps as the left side, except that the convergence angle goes to the right angle
    ''' spinner; the baseline length overwrites the shared distance spinner here too.
    ''' </summary>
    Private Sub btnRightOpen_Click(sender As Object, e As EventArgs) Handles btnRightOpen.Click

        Dim sFile As String = ""

        If _RightImage IsNot Nothing Then sFile = _RightImage.FileName

        sFile = SelectFile(sFile)

        If String.IsNullOrEmpty(sFile) Then Exit Sub

        Dim nrImage As New Picture(sFile, False, False)

        If nrImage.ImageType <= 0 Then Exit Sub

        _RightImage = nrImage

        If _RightImage.Is3D Then

            Dim leftView, rightView As Bitmap
            Dim code As IFD, tag As IFDTag

            _RightImage.Get3DSingleImages(rightView, rightView, _RightImageNr, 0, RenraRia.Picture.Type.Nothing, -1)

            ' When no view comes back, the right image is cleared and the page index is set to -1.
            If rightView IsNot Nothing Then

                imgRight.Image = rightView

                Select Case nrImage.ImageType

                    Case RenraRia.Picture.Type.JPEG

                        With CType(_RightImage.SourceClass(), RenraRia.Picture.JPEG).Page(_RightImageNr)

                            code = .MPOPropertyIFD()

                            While code IsNot Nothing

                                tag = code.Tag(ExifTag.MPConvergenceAngle)

                                If tag IsNot Nothing Then
                                    numRightAngle.Value = CType(tag.Value, RenraRia.Types.Bruch).ToDouble
                                End If

                                tag = code.Tag(ExifTag.MPBaselineLength)

                                If tag IsNot Nothing Then
                                    numDistance.Value = CType(tag.Value, RenraRia.Types.Bruch).ToDouble
                                End If

                                Exit While

                            End While

                        End With

                End Select

            Else

                imgRight.Image = Nothing
                _RightImageNr = -1

            End If

        Else

            imgRight.Image = nrImage.Bitmap(0)
            _RightImageNr = -1

        End If

        CaptionPicture()

        Call SetView3D(CType(cmb3DView.SelectedIndex, View3DFaktor))

    End Sub

End Class
