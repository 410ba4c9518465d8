' Handles the crop context menu and the crop-shape menu items of the image work form. A
' right-click on the figure named after WorkType.Crop opens cmStripRectangle. Its items crop the
' working image to that figure's bounds, copy the same region to the clipboard, or open a dialog
' that resizes the frame. The shape items replace any existing crop figure with a new free or
' fixed-ratio rectangle and copy the clicked item into the tsbCrop toolbar button. Cropping
' replaces _WorkImage, _HistogrammImageSrc, _ViewImage and the work figure's image in that order,
' each derived from the one before.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile

#End Region

Partial Public Class frmWorkImage
    Inherits Form

#Region "Members"

	Partial Public Class WorkListBoxItem
		Public Action As WorkType
		Public Parameter As String
	End Class

#End Region

#Region "Functions"

	''' <summary>
	''' Only a right-click on the crop figure opens the menu, at the click point relative to Image;
	''' other buttons and other figures are ignored.
	''' </summary>
	Private Sub Image_FigureClicked(ByVal sender As Object, ByVal figure As WPImage.FigureItem, ByVal e As MouseEventArgs) Handles Image.FigureClicked
		Select Case e.Button
			Case MouseButtons.Right
				Select Case figure.Name
					Case WorkType.Crop.ToString
						cmStripRectangle.Show(Image, e.Location)
				End Select
		End Select
	End Sub

	Private Sub tsmCrop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop.Click
		If cmStripRectangle.Visible Then cmStripRectangle.Hide()
		' Only the first crop figure found is used; with no crop figure the handler does nothing.
		Dim v = Image.GetFiguresByName(WorkType.Crop.ToString, False)
		If v.Count > 0 Then
			Dim f = v(0)
			Dim s = f.ActionBounds
			' Records the step in the work list before the image changes. ActionBounds is
			' floating-point and is written unrounded, while the crop below truncates it, so an X
			' of 10.7 is recorded as 10.7 but cropped at 10.
			_WorkListBoxAppend(WorkType.Crop, ")" & s.X & "-" & s.Y & "+ġ" & s.Width & "y" & s.Height)
			' The region is extracted before the old bitmap is disposed, because ClientData reads
			' from _WorkImage.
			Dim clipBitmap = _WorkImage.ClientData(Rectangle.Truncate(f.ActionBounds))
			_WorkImage.Dispose()
			_WorkImage = clipBitmap
			_HistogrammImageSrc.Dispose()
			' The histogram source is rebuilt from the cropped image at a width of 320 with
			' bicubic scaling, so the histogram reflects only the kept area.
			_HistogrammImageSrc = _WorkImage.ScaledClientDataEx(Nothing, New Size(320, -1), CMS.CMSBitmapData.ScaleType.Bicubic)
			If _ViewImage IsNot Nothing Then _ViewImage.Dispose()
			' The view image is a separate clone that receives the color profile, so _WorkImage
			' itself stays unprofiled.
			_ViewImage = _WorkImage.Clone
			applyColorProfile(_ViewImage)
			If imgHistogramm.Enabled Then
				Using bmpHist = _HistogrammImageSrc.Clone
					applyColorProfile(bmpHist)
					' 48 and 64 bits per pixel are reduced to 8-bit BGR or BGRA before measuring,
					' and the histogram is drawn over 0 to 255; other depths are measured as they
					' are.
					Select Case bmpHist.BitsPerPixel
						Case 48
							bmpHist.ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGR_8)
						Case 64
							bmpHist.ConvertToPixelFormat(CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
					End Select
					_Histogramm.MeasureBitmap(bmpHist.toBitmap)
					imgHistogramm.BackgroundImage = _Histogramm.CreateBitmap(imgHistogramm.ClientRectangle.Width, imgHistogramm.ClientRectangle.Height, Color.Gray, Histogram.HistogrammType.All, 0, 255)
				End Using
			End If
			' BeginUpdate and EndUpdate bracket the figure changes. Removing the crop figure takes
			' the frame off the now-cropped image.
			Image.BeginUpdate()
			_WorkFigure.Dimensions = New SizeF(_WorkImage.Width, _WorkImage.Height)
			_WorkFigure.Image = _ViewImage.toBitmap
			_WorkFigure.CropImage = Nothing
			Image.ValidateBounds()
			Image.RemoveFiguresByName(WorkType.Crop.ToString)
			Image.EndUpdate(True)
			Image.Invalidate()
			Image.Refresh()
			' Shows the new size together with the bit depth of _SourceBitmap, not that of the
			' cropped image.
			Status.Text = _WorkImage.Width & "x" & _WorkImage.Height & "_" & _SourceBitmap.BitsPerPixel & "_bpp"
			AppFunctions.StatusLine.Invalidate(True)
			AppFunctions.StatusLine.Update()
		End If
	End Sub

	Private Sub tsmCopy2Clipboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCopy2Clipboard.Click
		If cmStripRectangle.Visible Then cmStripRectangle.Hide()
		Dim v = Image.GetFiguresByName(WorkType.Crop.ToString, False)
		If v.Count > 0 Then
			Dim f = v(0)
			' Uses the same truncated rectangle as the crop but leaves _WorkImage untouched. The
			' Using block disposes the temporary region.
			Using bmp = _WorkImage.ClientData(Rectangle.Truncate(f.ActionBounds))
				applyColorProfile(bmp)
				' The region is first converted back to the source pixel format. If WPF media
				' cannot represent that format, it is converted again to a compatible one.
				If bmp.PixelFormat <> _SourcePixelFormat Then
					bmp.ConvertToPixelFormat(_SourcePixelFormat)
				End If
				If Not CMS.CMSBitmapData.CanMediaPixelFormat(bmp.PixelFormat) Then
					bmp.ConvertToPixelFormat(CMS.CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(bmp.PixelFormat))
				End If
				' Builds a WPF BitmapSource from the raw pixel array and stride, with the bitmap's
				' DPI and no palette, and puts it on the clipboard.
				System.Windows.Clipboard.SetImage(System.Windows.Media.Imaging.BitmapSource.Create(bmp.Width, bmp.Height,
													bmp.DPI.CalcDPIX, bmp.DPI.CalcDPIY,
													CMS.CMSBitmapData.GetMediaPixelFormat(bmp.PixelFormat),
													Nothing, bmp.PixelArray, bmp.Stride))
			End Using
		End If
	End Sub

    Private Sub tsmSizeCropFrame_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmSizeCropFrame.Click
        If cmStripRectangle.Visible Then cmStripRectangle.Hide()
        Dim v = Image.GetFiguresByName(WorkType.Crop.ToString, False)
        If v.Count > 0 Then
            ' The modal dialog works on the crop figure directly and opens at the cursor's screen
            ' position.
            Using dlg As New dlgMWGRegion(Image, v(0))
                dlg.Location = Control.MousePosition
                dlg.ShowDialog(Me)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Unlike the ratio items, this one changes tsbCrop only when a work image is loaded.
    ''' </summary>
    Private Sub tsmCropFree_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCropFree.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            ' Top-left origin and _FigureName prepare the next drawing. Removing existing crop
            ' figures first keeps at most one. The new rectangle starts empty at the origin,
            ' without a fixed ratio.
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            Image.DrawFigure(New WPImage.RectangleFigure(Point.Empty, Size.Empty, Image.GetNewDrawPen, WorkType.Crop.ToString, False))
            ' Tag keeps the chosen menu item, and the button takes over its image and tooltip.
            tsbCrop.Tag = sender
            With CType(sender, ToolStripMenuItem)
                tsbCrop.Image = .Image
                tsbCrop.ToolTipText = .ToolTipText
            End With
        End If
    End Sub

    Private Sub tsmCrop11_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop11.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' A ratio of 1 gives a square frame, bounded by the base figure's dimensions.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 1, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        ' This runs even without an image, so the chosen shape still shows on the toolbar button.
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCropOrigLandscape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCropOrigLandscape.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' Landscape uses the long side over the short side. 3000x2000 and 2000x3000 both give
            ' 1.5, and a square source takes the Else branch with 1.
            If _SourceBitmap.Width > _SourceBitmap.Height Then
                Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, _SourceBitmap.Width / _SourceBitmap.Height, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
            Else
                Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, _SourceBitmap.Height / _SourceBitmap.Width, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
            End If
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCrop43_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop43.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' VB's / is floating-point division, so 4 / 3 passes about 1.333, not 1. Landscape
            ' ratios here are above 1 and portrait ones below.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 4 / 3, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCrop32_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop32.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' 3 / 2 passes 1.5.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 3 / 2, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCrop169_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop169.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' 16 / 9 passes about 1.778.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 16 / 9, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCropDINLandscape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCropDINLandscape.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' The ratio is about 1.414 regardless of source orientation, including square.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, Math.Sqrt(2), Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        ' The toolbar button follows the menu item whether or not a figure was drawn.
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCropOrigPortrait_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCropOrigPortrait.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' Portrait uses the short side over the long side. 3000x2000 gives about 0.667, and a
            ' square source gives 1.
            If _SourceBitmap.Width > _SourceBitmap.Height Then
                Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, _SourceBitmap.Height / _SourceBitmap.Width, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
            Else
                Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, _SourceBitmap.Width / _SourceBitmap.Height, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
            End If
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCrop34_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop34.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' 3 / 4 passes 0.75, the portrait counterpart of 4 / 3.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 3 / 4, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCrop23_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCrop23.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' 2 / 3 passes about 0.667, the portrait counterpart of 3 / 2.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, 2 / 3, Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

    Private Sub tsmCropDINPortrait_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmCropDINPortrait.Click
        If _WorkFigure IsNot Nothing AndAlso _WorkFigure.Image IsNot Nothing Then
            Image.OriginPosition = ContentAlignment.TopLeft
            _FigureName = WorkType.Crop.ToString
            Image.Figures.RemoveAll(Function(f) f.Name = WorkType.Crop.ToString)
            ' Math.Sqrt(0.5) is about 0.707, the reciprocal of the landscape square-root-of-2
            ' ratio.
            Image.DrawFigure(New AspectRectangleFigure(Point.Empty, Size.Empty, Math.Sqrt(0.5), Image.GetNewDrawPen, WorkType.Crop.ToString, Image.BaseFigure.Dimensions, False))
        End If
        With CType(sender, ToolStripMenuItem)
            tsbCrop.Tag = sender
            tsbCrop.Image = .Image
            tsbCrop.ToolTipText = .ToolTipText
        End With
    End Sub

#End Region

End Class
