' Prepares a picture for saving by resizing it and converting it to the pixel format chosen in the
' dialog's width, height, pixel-format and ICC-copy controls. Each ScaleBitmap overload takes the
' full-resolution image, or the two 3D images, from a Picture. It works out the target size from
' the numeric boxes, scales, and converts to the selected format, handing results back through its
' ByRef parameters. ConvertBitmap does the GDI+ format change and picks a route from the flags of
' the target format: quantizing for indexed formats, a plain redraw for GDI-drawable formats, a
' WPF or colour-management route for CMYK, and a redraw for 48 and 64 bit formats. Most failures
' are shown in a message box and returned as Nothing or False instead of being thrown.
#Region " Imports "

Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.PixelFormatTranslation

Imports System.Windows.Media.Imaging

#End Region ' Imports

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form

#Region " Member Variables "

#If False Then ' repeat: declared in another file of this class
    Protected _FileName As String
#End If

#If False Then ' repeat: declared in another file of this class
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
#End If
#If False Then ' repeat: declared in another file of this class
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
#End If
#If False Then ' repeat: declared in another file of this class
    Friend WithEvents chkICCCopy As System.Windows.Forms.CheckBox
#End If
#If False Then ' repeat: declared in another file of this class
    Friend WithEvents cmbPixelFormat As RenraRia.WPComboBox
#End If

#End Region ' Member Variables

#Region " Methods "

    ' This function creates a copy of a bitmap in the pixel format selected in the dialog. If no pixel
    ' format is selected or it is the same as the original, the original is returned.
    Private Function ConvertBitmap(ByVal bg As Drawing.Bitmap, Optional ByVal DisposeOrg As Boolean = False) As Drawing.Bitmap
        If (bg Is Nothing) Then Return Nothing
        ' With no list selection the caller gets back the same object it passed in, so nothing is
        ' converted and nothing is disposed.
        If (cmbPixelFormat.SelectedIndex < 0) Then Return bg

        ' Every list item is expected to be a ComboBoxPixelFormatItem; any other item type makes
        ' this cast throw.
        Dim bgPixelFormat As Drawing.Imaging.PixelFormat = CType(cmbPixelFormat.SelectedItem, ComboBoxPixelFormatItem).PixelFormat
        ' Returning bg itself means DisposeOrg is ignored here, so a caller that passes True still
        ' owns a live bitmap when the formats already match.
        If (bg.PixelFormat = bgPixelFormat) Then Return bg

        Dim bmp As Drawing.Bitmap

        ' Indexed targets need a palette and quantization, which a Graphics redraw cannot produce,
        ' so they go through the converter classes.
        If (bgPixelFormat And Drawing.Imaging.PixelFormat.Indexed) <> 0 Then
            If (bg.PixelFormat And Drawing.Imaging.PixelFormat.Extended) <> 0 Then
                ' Need to convert to ARGB so that we have the pixels. (For colour limited palettes we automatically quantize)
                bmp = New Drawing.Bitmap(bg.Width, bg.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
                ' Copies the source DPI onto the intermediate ARGB bitmap so the later
                ' SetResolution on the result reads the same values.
                bmp.SetResolution(bg.HorizontalResolution, bg.VerticalResolution)
                Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                    If IsTransparent(bgPixelFormat) Then
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                        g.Clear(Drawing.Color.Transparent)
                    Else
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                    End If
                    g.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                    g.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                    g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                    g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                    ' DrawImageUnscaled keeps the source's pixel size, so the ARGB copy matches it
                    ' one to one.
                    g.DrawImageUnscaled(bg, New Drawing.Rectangle(Drawing.Point.Empty, bmp.Size))
                End Using
                ' The ARGB copy stands in for the source for the rest of this branch; bmp is
                ' cleared so the converter's result is the only thing assigned to it.
                bg = bmp
                bmp = Nothing
            End If
            Try
                ' Convert directly to specified pixel format.
                bmp = BitmapConverterAccord.ConvertBitmapToSpecified(bg, bgPixelFormat, BitmapConverterAccord.Dithering.Stucki)
                ' When the dithering converter does not land exactly on the requested format, a
                ' second converter is run on its output to reach it.
                If (bmp.PixelFormat <> bgPixelFormat) Then
                    bmp = BitmapConverter.ConvertBitmapToSpecified(bmp, bgPixelFormat, Nothing)
                End If
            Catch ex As Exception
                RenraRia.MessageBox.Message.Show(Me, ex.Message, "Conversion failed", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Return Nothing
            End Try
            ' GIF's return 0 res, others may return 0 res too.
            bmp.SetResolution(bg.HorizontalResolution, bg.VerticalResolution)
            ' Only this indexed branch returns without looking at DisposeOrg.
            Return bmp
        End If

        ' Formats carrying the Gdi flag can be a Graphics target, so a single unscaled draw
        ' performs the conversion.
        If (bgPixelFormat And Drawing.Imaging.PixelFormat.Gdi) <> 0 Then
            ' Easy, just draw!
            bmp = New Drawing.Bitmap(bg.Width, bg.Height, bgPixelFormat)
            bmp.SetResolution(bg.HorizontalResolution, bg.VerticalResolution)
            Try
                Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                    ' For formats with alpha the target is first cleared to transparent and drawn
                    ' with SourceOver, so transparent source pixels stay transparent; opaque
                    ' targets use SourceCopy to overwrite directly.
                    If IsTransparent(bgPixelFormat) Then
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                        g.Clear(Drawing.Color.Transparent)
                    Else
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                    End If
                    g.DrawImageUnscaled(bg, New Drawing.Rectangle(Drawing.Point.Empty, bmp.Size))
                End Using
            Catch ex As Exception
                RenraRia.MessageBox.Message.Show(Me, ex.Message, "Conversion failed", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                bmp.Dispose()
                Return Nothing
            End Try
            ' The source is disposed only after a successful draw, so on failure the caller keeps
            ' a usable original.
            If DisposeOrg Then
                bg.Dispose()
            End If
            Return bmp
        End If

        ' GDI+ 32bpp CMYK.
        If (bgPixelFormat = CType(8207, Drawing.Imaging.PixelFormat)) Then

            ' GDI+ cannot draw into this format, so the pixels are produced through WPF and
            ' written into the locked bitmap instead.
            bmp = New Drawing.Bitmap(bg.Width, bg.Height, bgPixelFormat)
            bmp.SetResolution(bg.HorizontalResolution, bg.VerticalResolution)

            Try
                ' The GDI+ bitmap is wrapped as a WPF BitmapSource so FormatConvertedBitmap can do
                ' the colour translation.
                Dim hBitmap As IntPtr = bg.GetHbitmap
                Dim bSource As System.Windows.Media.Imaging.BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, New System.Windows.Int32Rect(0, 0, bg.Width, bg.Height), System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
                ' For indexed sources the GDI+ palette entries are copied colour by colour into
                ' the WPF source's palette, dropping their alpha.
                If (bg.PixelFormat And Drawing.Imaging.PixelFormat.Indexed) <> 0 Then
                    Dim bgPalette As Drawing.Imaging.ColorPalette = bg.Palette
                    Dim ConvertedColors(bgPalette.Entries.Count - 1) As System.Windows.Media.Color
                    For i As Integer = 0 To ConvertedColors.GetUpperBound(0)
                        With bgPalette.Entries(i)
                            bSource.Palette.Colors(i) = System.Windows.Media.Color.FromRgb(.R, .G, .B)
                        End With
                    Next i
                End If

                ' Translate to Cmyk32. Alpha channel is lost.
                Dim bFormat As New System.Windows.Media.Imaging.FormatConvertedBitmap(bSource, System.Windows.Media.PixelFormats.Cmyk32, Nothing, 0)

                ' bmdError tells the Finally block whether to throw away the half-written target
                ' after the bits have been unlocked.
                Dim bmd As Drawing.Imaging.BitmapData = Nothing
                Dim bmdError As Boolean = False
                Try
                    bmd = bmp.LockBits(New Drawing.Rectangle(0, 0, bg.Width, bg.Height), Drawing.Imaging.ImageLockMode.ReadWrite, bgPixelFormat)
                    ' Stride can be negative for bottom-up bitmaps; its absolute value is the byte
                    ' length of one row buffer for CopyPixels.
                    Dim Stride As Integer = Math.Abs(bmd.Stride)
                    Dim PixData As IntPtr = bmd.Scan0
                    Dim targetRect As New System.Windows.Int32Rect(0, 0, bmd.Width, 1)
                    ' Rows are copied one at a time with a 1-pixel-high rectangle, and the pointer
                    ' advances by the signed stride. For example, a 100 pixel wide Cmyk32 row is
                    ' 400 bytes, so each pass fills the next 400 byte row at Scan0 plus h times
                    ' the stride.
                    For h As Integer = 0 To bmd.Height - 1
                        targetRect.Y = h
                        bFormat.CopyPixels(targetRect, PixData, Stride, bmd.Stride)
                        PixData += bmd.Stride
                    Next h
                Catch
                    ' A failure while copying returns Nothing straight away and does not reach the
                    ' RGB fallback below; the Finally still unlocks and disposes bmp.
                    bmdError = True
                    Return Nothing
                Finally
                    If bmd IsNot Nothing Then
                        bmp.UnlockBits(bmd)
                    End If
                    If bmdError Then
                        bmp.Dispose()
                    End If
                End Try

                ' On success the original bg is not disposed on this path, whatever DisposeOrg
                ' says.
                Return bmp
            Catch
                ' Fall back to drawing as 24-bit RGB and let the colour management translate it.
                Dim bmpRgb As New Drawing.Bitmap(bg.Width, bg.Height, Drawing.Imaging.PixelFormat.Format24bppRgb)
                ' Any failure in the WPF route lands here. The image is redrawn as opaque 24 bit
                ' RGB, and the CMS routines then fill the already-allocated target bmp from it.
                Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmpRgb)
                    g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                    g.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                    g.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                    g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                    Using attr As New Drawing.Imaging.ImageAttributes
                        g.DrawImage(bg, New Drawing.Rectangle(Drawing.Point.Empty, bg.Size), 0, 0, bg.Width, bg.Height, Drawing.GraphicsUnit.Pixel, attr)
                    End Using
                End Using
                ' ApplyPixelFormat reports whether it managed the translation; on False the method
                ' returns Nothing without disposing the original.
                Dim converted As Boolean = ColorProfile.CMS.ApplyPixelFormat(bmpRgb, bmp)
                ColorProfile.CMS.AdjustBitmap(bmp, 2.0, 4.0, 0.0, 1.0, 6000, 6000)
                bmpRgb.Dispose()
                If (Not converted) Then
                    Return Nothing
                End If
                If DisposeOrg Then
                    bg.Dispose()
                End If
                Return bmp
            End Try
        End If

        ' The 16 bit per channel formats carry no Gdi flag, but a Graphics object can still draw
        ' into them, so they follow the same redraw pattern as the Gdi branch.
        If {Drawing.Imaging.PixelFormat.Format48bppRgb, Drawing.Imaging.PixelFormat.Format64bppArgb, Drawing.Imaging.PixelFormat.Format64bppPArgb}.Contains(bgPixelFormat) Then

            bmp = New Drawing.Bitmap(bg.Width, bg.Height, bgPixelFormat)
            bmp.SetResolution(bg.HorizontalResolution, bg.VerticalResolution)

            Try
                Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                    If IsTransparent(bgPixelFormat) Then
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                        g.Clear(Drawing.Color.Transparent)
                    Else
                        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                    End If
                    g.DrawImageUnscaled(bg, New Drawing.Rectangle(Drawing.Point.Empty, bmp.Size))
                End Using
            Catch ex As Exception
                RenraRia.MessageBox.Message.Show(Me, ex.Message, "Conversion failed", RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                bmp.Dispose()
                Return Nothing
            End Try
            If DisposeOrg Then
                bg.Dispose()
            End If
            Return bmp
        End If

        ' Any target format outside the indexed, Gdi, CMYK and 48/64 bit groups ends up here and
        ' produces Nothing.
        MsgBox("Unknown Pixelformat" & bgPixelFormat.ToString, MsgBoxStyle.OkOnly, "Conversion failed")
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True on success. Afterwards bmp holds the scaled and converted image, and bmpICC
    ''' holds the second image when the picture is 3D or Get3DSingleImages fills it. Any exception
    ''' is shown to the user and gives False.
    ''' </summary>
    Public Function ScaleBitmap(ByVal P As RenraRia.Picture.Picture, ByRef bmp As Drawing.Bitmap, ByRef bmpICC As Drawing.Bitmap, Optional ApplyColorProfiles As Boolean = True) As Boolean
        Try
            ' The ICC checkbox decides whether the picture's profile is applied while the pixels
            ' are pulled out. The picture's own setting is put back afterwards so the dialog
            ' leaves it as it found it.
            Dim useICCProfile_Orig As Boolean = P.UseICCProfile
            P.UseICCProfile = Not chkICCCopy.Checked

            If P.Is3D Then
                P.Get3DSingleImages(bmp, bmpICC)
            Else
                bmp = P.Bitmap(P.PageMaxRes)
            End If
            P.UseICCProfile = useICCProfile_Orig

            Dim newSize As Drawing.Size
            ' For a 90 or 270 degree orientation the height box supplies the bitmap width and the
            ' width box its height. For example, boxes of 800 wide and 600 high give an 800 high,
            ' 600 wide target.
            Select Case P.Orientation
                Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
                    newSize = New Drawing.Size(CInt(numHeight.Value), CInt(numWidth.Value))
                Case Else
                    newSize = New Drawing.Size(CInt(numWidth.Value), CInt(numHeight.Value))
            End Select

            Dim outPixelFormat As Drawing.Imaging.PixelFormat = selectedPixelFormat()
            ' When the size already matches, no scaling happens and only a format conversion may
            ' be needed.
            If (newSize = bmp.Size) Then
                If (outPixelFormat = bmp.PixelFormat) Then
                    Return True
                End If

                ' DisposeOrg is True, so on most conversion paths the old bmp is disposed and
                ' replaced by the new one.
                Dim newBmp As Drawing.Bitmap = ConvertBitmap(bmp, True)
                If newBmp Is Nothing Then
                    Return False
                End If
                bmp = newBmp
                ' A failed conversion of the second image is tolerated: bmpICC keeps its previous
                ' bitmap and the call still returns True.
                newBmp = ConvertBitmap(bmpICC, True)
                If (newBmp IsNot Nothing) Then
                    bmpICC = newBmp
                End If
                Return True
            End If

            ' Palette-indexed sources are converted before scaling. The flag is set for every
            ' indexed source, even when no conversion happened, so the post-scale conversion is
            ' skipped for all of them.
            Dim bitmapBitDepthChanged As Boolean = False
            If IsPaletteIndexed(bmp.PixelFormat) Then
                bitmapBitDepthChanged = True
                If outPixelFormat <> Drawing.Imaging.PixelFormat.Undefined AndAlso outPixelFormat <> bmp.PixelFormat Then
                    Dim newBmp As Drawing.Bitmap = ConvertBitmap(bmp, True)
                    If (newBmp IsNot Nothing) Then
                        bmp = newBmp
                    End If
                    newBmp = ConvertBitmap(bmpICC, True)
                    If (newBmp IsNot Nothing) Then
                        bmpICC = newBmp
                    End If
                End If
            End If

            ' HQScale is given the ApplyColorProfiles flag and bicubic interpolation, and its
            ' result replaces bmp.
            bmp = RenraRia.Picture.Picture.HQScale(bmp, newSize, ApplyColorProfiles, Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
            If (bmpICC IsNot Nothing) Then
                bmpICC = RenraRia.Picture.Picture.HQScale(bmpICC, newSize, ApplyColorProfiles, Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
            End If

            ' Formats are converted after scaling for non-indexed sources, so the resize works on
            ' the original, usually richer, pixel data.
            If (Not bitmapBitDepthChanged) Then
                ' Only if we've not already been changed, and no resize previously.
                If outPixelFormat <> Drawing.Imaging.PixelFormat.Undefined AndAlso outPixelFormat <> bmp.PixelFormat Then
                    Dim newBmp As Drawing.Bitmap = ConvertBitmap(bmp, True)
                    If (newBmp IsNot Nothing) Then
                        bmp = newBmp
                    End If
                    newBmp = ConvertBitmap(bmpICC, True)
                    If (newBmp IsNot Nothing) Then
                        bmpICC = newBmp
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' The dialog's current file name is included in the error title.
            RenraRia.MessageBox.Message.Show(ex.Message, "Error saving " & _FileName, RenraRia.MessageBox.eIcon.[Error], RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is the WPF counterpart of the Drawing.Bitmap overload. GDI+ pixel formats are compared
    ''' through translateMediaPixelFormat, and the BitmapSource results go back through the ByRef
    ''' parameters.
    ''' </summary>
    Public Function ScaleBitmap(ByVal P As RenraRia.Picture.Picture, ByRef bmp As BitmapSource, ByRef bmpICC As BitmapSource, Optional ApplyColorProfiles As Boolean = True) As Boolean
        Try
            Dim useICCProfile_Orig As Boolean = P.UseICCProfile
            P.UseICCProfile = Not chkICCCopy.Checked

            If P.Is3D Then
                P.Get3DSingleImages(bmp, bmpICC)
            Else
                bmp = P.BitmapSource(P.PageMaxRes)
            End If
            P.UseICCProfile = useICCProfile_Orig

            Dim newSize As Drawing.Size
            Select Case P.Orientation
                Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
                    newSize = New Drawing.Size(CInt(numHeight.Value), CInt(numWidth.Value))
                Case Else
                    newSize = New Drawing.Size(CInt(numWidth.Value), CInt(numHeight.Value))
            End Select

            Dim outPixelFormat As Drawing.Imaging.PixelFormat = selectedPixelFormat()
            ' Size is compared in pixels (PixelWidth and PixelHeight), not in DPI-dependent units.
            If (newSize = New Drawing.Size(bmp.PixelWidth, bmp.PixelHeight)) Then
                If (outPixelFormat = translateMediaPixelFormat(bmp.Format)) Then
                    Return True
                End If

                Dim newBmp As BitmapSource = ConvertBitmap(bmp, True)
                If (newBmp Is Nothing) Then
                    Return False
                End If
                bmp = newBmp
                newBmp = ConvertBitmap(bmpICC, True)
                If (newBmp IsNot Nothing) Then
                    bmpICC = newBmp
                End If
                Return True
            End If

            Dim bitmapBitDepthChanged As Boolean = False
            If IsPaletteIndexed(translateMediaPixelFormat(bmp.Format)) Then
                bitmapBitDepthChanged = True
                If outPixelFormat <> Drawing.Imaging.PixelFormat.Undefined AndAlso outPixelFormat <> translateMediaPixelFormat(bmp.Format) Then
                    Dim newBmp As BitmapSource = ConvertBitmap(bmp, True)
                    If (newBmp IsNot Nothing) Then
                        bmp = newBmp
                    End If
                    newBmp = ConvertBitmap(bmpICC, True)
                    If (newBmp IsNot Nothing) Then
                        bmpICC = newBmp
                    End If
                End If
            End If

            ' Below 48 bits per pixel WPF scales lazily through a TransformedBitmap. For example,
            ' a 1000 pixel wide source with an 800 pixel target gives scaleX = 0.8.
            If bmp.Format.BitsPerPixel < 48 Then
                Dim scaleX As Double = newSize.Width / bmp.PixelWidth
                Dim scaleY As Double = newSize.Height / bmp.PixelHeight
                Dim d As New Windows.Media.ScaleTransform(scaleX, scaleY)
                bmp = New System.Windows.Media.Imaging.TransformedBitmap(bmp, d)
            Else
                ' Deep formats are resampled through CMSBitmapData and rebuilt with
                ' BitmapSource.Create from its pixel array and stride.
                Using cmsBM As New ColorProfile.CMS.CMSBitmapData(bmp)
                    Using sMap As ColorProfile.CMS.CMSBitmapData = cmsBM.ScaledClientDataEx(Drawing.Rectangle.Empty, newSize, ColorProfile.CMS.CMSBitmapData.ScaleType.Bilinear)
                        ' The DPI arguments are read from the old bmp before the assignment, so
                        ' the source DPI carries over to the new image.
                        bmp = BitmapSource.Create(sMap.Width, sMap.Height, bmp.DpiX, bmp.DpiY, ColorProfile.CMS.CMSBitmapData.GetMediaPixelFormat(sMap.PixelFormat), Nothing, sMap.PixelArray, sMap.Stride)
                    End Using
                End Using
            End If
            If (bmpICC IsNot Nothing) Then
                If bmpICC.Format.BitsPerPixel < 48 Then
                    Dim scaleX As Double = newSize.Width / bmpICC.PixelWidth
                    Dim scaleY As Double = newSize.Height / bmpICC.PixelHeight
                    Dim d As New Windows.Media.ScaleTransform(scaleX, scaleY)
                    bmpICC = New System.Windows.Media.Imaging.TransformedBitmap(bmpICC, d)
                Else
                    Using cmsBM As New ColorProfile.CMS.CMSBitmapData(bmpICC)
                        ' The second image is resampled bicubically here, while the main image
                        ' above uses bilinear.
                        Using sMap As ColorProfile.CMS.CMSBitmapData = cmsBM.ScaledClientDataEx(Drawing.Rectangle.Empty, newSize, ColorProfile.CMS.CMSBitmapData.ScaleType.Bicubic)
                            bmpICC = BitmapSource.Create(sMap.Width, sMap.Height, bmpICC.DpiX, bmpICC.DpiY, ColorProfile.CMS.CMSBitmapData.GetMediaPixelFormat(sMap.PixelFormat), Nothing, sMap.PixelArray, sMap.Stride)
                        End Using
                    End Using
                End If
            End If

            ' As in the GDI+ overload, indexed sources were already handled before scaling, so
            ' only the others are converted at this point.
            If (Not bitmapBitDepthChanged) Then
                ' Only if we've not already been changed, and no resize previously.
                If outPixelFormat <> Drawing.Imaging.PixelFormat.Undefined AndAlso outPixelFormat <> translateMediaPixelFormat(bmp.Format) Then
                    Dim newBmp As BitmapSource = ConvertBitmap(bmp, True)
                    If (newBmp IsNot Nothing) Then
                        bmp = newBmp
                    End If
                    newBmp = ConvertBitmap(bmpICC, True)
                    If (newBmp IsNot Nothing) Then
                        bmpICC = newBmp
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(ex.Message, "Error saving " & _FileName, RenraRia.MessageBox.eIcon.[Error], RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Return False
        End Try
    End Function

#End Region ' Methods

End Class
