Imports System.Windows.Media.Imaging
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.Localization

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#If False Then ' repeat: declared in another file of this class
    Protected _FileName As String
#End If

    ''' <summary>
    ''' Sets pic.UseICCProfile to the inverse of chkICCCopy, so pixels are colour-managed only when
    ''' the profile will not be embedded. It then extracts the master image, plus an opacity image
    ''' for 3D pictures, and restores the flag. Each image is passed through the selected
    ''' pixel-format conversion. Any exception is shown in a message titled with _FileName, and the
    ''' method returns False.
    ''' </summary>
    Public Function SplitImage(pic As Picture, ByRef Master As Drawing.Bitmap, ByRef Opacity As Drawing.Bitmap) As Boolean

        Try
            Dim oldICCState As Boolean = pic.UseICCProfile
            pic.UseICCProfile = Not Me.chkICCCopy.Checked

            If pic.Is3D Then
                pic.Get3DSingleImages(Master, Opacity)
            Else
                ' For non-3D pictures the highest-resolution page is used, and Opacity is left as
                ' passed in.
                Master = pic.Bitmap(pic.PageMaxRes)
            End If

            pic.UseICCProfile = oldICCState

            If Master IsNot Nothing Then
                Dim newMaster As Drawing.Bitmap = ConvertBitmap(Master, True)
                ' A Nothing result, meaning no conversion or a failed one, keeps the extracted
                ' image.
                If newMaster IsNot Nothing Then Master = newMaster
            End If

            If Opacity IsNot Nothing Then
                Dim newOpacity As Drawing.Bitmap = ConvertBitmap(Opacity, True)
                If newOpacity IsNot Nothing Then Opacity = newOpacity
            End If

            Return True
        Catch ex As Exception
            Message.Show(ex.Message, _FileName, eIcon.Error, eButton.Ok)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies a GDI+ bitmap's pixel array into a WPF BitmapSource through CMSBitmapData. It keeps
    ''' the bitmap's resolution and maps the pixel format with GetMediaPixelFormat, passing no
    ''' palette. The CMSBitmapData wrapper is disposed in Finally, and the caller stays the owner of
    ''' bmp.
    ''' </summary>
    Private Function UsableMaster(bmp As Drawing.Bitmap) As BitmapSource

        Dim oReturn As BitmapSource

        Dim oCMSBitmapData As New CMSBitmapData(bmp)

        Try
            oReturn = BitmapSource.Create(oCMSBitmapData.Width, oCMSBitmapData.Height, bmp.HorizontalResolution, bmp.VerticalResolution, CMSBitmapData.GetMediaPixelFormat(oCMSBitmapData.PixelFormat), Nothing, oCMSBitmapData.PixelArray, oCMSBitmapData.Stride)
        Finally
            If oCMSBitmapData IsNot Nothing Then oCMSBitmapData.Dispose()
        End Try

        Return oReturn

    End Function

    ''' <summary>
    ''' Works like the Drawing.Bitmap overload but produces WPF images. When CanBitmapSource is
    ''' False it renders GDI+ bitmaps, converts them with UsableMaster and disposes the GDI+
    ''' temporaries.
    ''' </summary>
    Public Function SplitImage(pic As Picture, ByRef Master As BitmapSource, ByRef Opacity As BitmapSource) As Boolean

        Try
            Dim oldICCState As Boolean = pic.UseICCProfile
            pic.UseICCProfile = Not Me.chkICCCopy.Checked

            If pic.Is3D Then
                If pic.CanBitmapSource Then
                    pic.Get3DSingleImages(Master, Opacity)
                Else
                    Dim oMaster As Drawing.Bitmap = Nothing
                    Dim oOpacity As Drawing.Bitmap = Nothing
                    pic.Get3DSingleImages(oMaster, oOpacity)
                    Master = UsableMaster(oMaster)
                    Opacity = UsableMaster(oOpacity)
                    oMaster.Dispose()
                    oOpacity.Dispose()
                End If
            Else
                If pic.CanBitmapSource Then
                    Master = pic.BitmapSource(pic.PageMaxRes)
                Else
                    Dim oMaster As Drawing.Bitmap = pic.Bitmap(pic.PageMaxRes)
                    Master = UsableMaster(oMaster)
                    oMaster.Dispose()
                End If
            End If

            pic.UseICCProfile = oldICCState

            If Master IsNot Nothing Then
                Dim newMaster As BitmapSource = ConvertBitmap(Master, True)
                If newMaster IsNot Nothing Then Master = newMaster
            End If

            If Opacity IsNot Nothing Then
                Dim newOpacity As BitmapSource = ConvertBitmap(Opacity, True)
                If newOpacity IsNot Nothing Then Opacity = newOpacity
            End If

            Return True
        Catch ex As Exception
            Message.Show(ex.Message, _FileName, eIcon.Error, eButton.Ok)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns Undefined when nothing is selected, otherwise the format carried by the selected
    ''' ComboBoxPixelFormatItem.
    ''' </summary>
    Private Function selectedPixelFormat() As Drawing.Imaging.PixelFormat

        If Me.cmbPixelFormat.SelectedIndex = -1 Then Return Drawing.Imaging.PixelFormat.Undefined

        Dim pf As Drawing.Imaging.PixelFormat
        pf = CType(Me.cmbPixelFormat.SelectedItem, ComboBoxPixelFormatItem).PixelFormat

        Return pf

    End Function

    ''' <summary>
    ''' Returns Nothing when no format is selected or the data already has it. Indexed targets yield
    ''' a new quantized bitmap. Extended, Gdi or 8207 targets convert a clone and redirect the
    ''' caller's variable to it through ByRef, still returning Nothing. Callers must therefore fall
    ''' back to data.toBitmap, as SaveWebP does.
    ''' </summary>
    Private Function ConvertBitmap(ByRef data As CMSBitmapData) As Drawing.Bitmap

        If data Is Nothing Then Return Nothing

        Dim returnBitmap As Drawing.Bitmap = Nothing
        If Me.cmbPixelFormat.SelectedIndex <= -1 Then Return returnBitmap
        Dim comparePixelFormat As Drawing.Imaging.PixelFormat = CType(Me.cmbPixelFormat.SelectedItem, ComboBoxPixelFormatItem).PixelFormat

        Select Case comparePixelFormat
            Case data.BitmapPixelFormat
            Case Else
                ' A nonzero And result counts as True. Indexed is tested first because the GDI+
                ' indexed formats also carry the Gdi flag.
                If comparePixelFormat And Drawing.Imaging.PixelFormat.Indexed Then
                    returnBitmap = data.toBitmap
                    Dim tmpBitmap As Drawing.Bitmap = Nothing
                    ' Extended (wide-channel) bitmaps are first drawn onto a 32bpp ARGB canvas, so
                    ' the quantizer gets 8 bits per channel.
                    If returnBitmap.PixelFormat And Drawing.Imaging.PixelFormat.Extended Then
                        tmpBitmap = New Drawing.Bitmap(returnBitmap.Width, returnBitmap.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
                        tmpBitmap.SetResolution(returnBitmap.HorizontalResolution, returnBitmap.VerticalResolution)

                        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(tmpBitmap)
                            ' For transparent targets the canvas starts fully transparent and the
                            ' image is blended over it. Otherwise SourceCopy writes the source
                            ' pixels, alpha included, unchanged.
                            If PixelFormatTranslation.IsTransparent(comparePixelFormat) Then
                                g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
                                g.Clear(Drawing.Color.Transparent)
                            Else
                                g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                            End If
                            g.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
                            g.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
                            g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality
                            g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

                            g.DrawImageUnscaled(returnBitmap, New Drawing.Rectangle(Drawing.Point.Empty, tmpBitmap.Size))
                        End Using

                        returnBitmap.Dispose()
                        returnBitmap = tmpBitmap
                        tmpBitmap = Nothing
                    End If

                    Try
                        ' Stucki dithering is tried first. If that converter's result still
                        ' differs from the requested format, the second converter forces the exact
                        ' format.
                        tmpBitmap = BitmapConverterAccord.ConvertBitmapToSpecified(returnBitmap, comparePixelFormat, BitmapConverterAccord.Dithering.Stucki)
                        If tmpBitmap.PixelFormat <> comparePixelFormat Then
                            tmpBitmap = BitmapConverter.ConvertBitmapToSpecified(tmpBitmap, comparePixelFormat, Nothing)
                        End If
                    Catch ex As Exception
                        ' A conversion error is reported and Nothing is returned, so callers use
                        ' the unconverted image.
                        Message.Show(Me, ex.Message, "", eIcon.None, eButton.Ok)
                        Return Nothing
                    End Try

                    ' The resolution is copied from the source before the source is disposed.
                    tmpBitmap.SetResolution(returnBitmap.HorizontalResolution, returnBitmap.VerticalResolution)
                    returnBitmap.Dispose()

                    Return tmpBitmap
                ElseIf comparePixelFormat And Drawing.Imaging.PixelFormat.Extended Then
                    ' The conversion runs on the clone, and through ByRef the caller's variable
                    ' then points to the converted clone.
                    Dim newData As CMSBitmapData = data.Clone
                    newData.ConvertToPixelFormat(comparePixelFormat)
                    data = newData
                ElseIf comparePixelFormat And Drawing.Imaging.PixelFormat.Gdi Then
                    Dim newData As CMSBitmapData = data.Clone
                    newData.ConvertToPixelFormat(comparePixelFormat)
                    data = newData
                ElseIf comparePixelFormat = CType(8207, Drawing.Imaging.PixelFormat) Then
                    Dim newData As CMSBitmapData = data.Clone
                    newData.ConvertToPixelFormat(comparePixelFormat)
                    data = newData
                Else
                    ' An unmatched format only shows a message, and the Nothing return leaves the
                    ' data unconverted.
                    MsgBox("Unknwon PixelFormat: " & comparePixelFormat.ToString)
                End If

        End Select

        Return returnBitmap

    End Function

    ''' <summary>
    ''' Maps WPF pixel formats to GDI+ ones so they can be compared with the selected format. Bgr24
    ''' and Rgb24 both become 24bppRgb, so their channel order is not kept. Cmyk32 maps to 8207, and
    ''' any format not listed gives Undefined. An unlisted source format never matches a selection
    ''' and is always converted.
    ''' </summary>
    Private Function translateMediaPixelFormat(pf As System.Windows.Media.PixelFormat) As Drawing.Imaging.PixelFormat

        Select Case pf
            Case System.Windows.Media.PixelFormats.Bgr24, System.Windows.Media.PixelFormats.Rgb24
                Return Drawing.Imaging.PixelFormat.Format24bppRgb
            Case System.Windows.Media.PixelFormats.Bgr32
                Return Drawing.Imaging.PixelFormat.Format32bppRgb
            Case System.Windows.Media.PixelFormats.Bgr555
                Return Drawing.Imaging.PixelFormat.Format16bppRgb555
            Case System.Windows.Media.PixelFormats.Bgr565
                Return Drawing.Imaging.PixelFormat.Format16bppRgb565
            Case System.Windows.Media.PixelFormats.Bgra32
                Return Drawing.Imaging.PixelFormat.Format32bppArgb
            Case System.Windows.Media.PixelFormats.Pbgra32
                Return Drawing.Imaging.PixelFormat.Format32bppPArgb
            Case System.Windows.Media.PixelFormats.Rgb48
                Return Drawing.Imaging.PixelFormat.Format48bppRgb
            Case System.Windows.Media.PixelFormats.Rgba64
                Return Drawing.Imaging.PixelFormat.Format64bppArgb
            Case System.Windows.Media.PixelFormats.Prgba64
                Return Drawing.Imaging.PixelFormat.Format64bppPArgb
            Case System.Windows.Media.PixelFormats.Indexed1
                Return Drawing.Imaging.PixelFormat.Format1bppIndexed
            Case System.Windows.Media.PixelFormats.Indexed4
                Return Drawing.Imaging.PixelFormat.Format4bppIndexed
            Case System.Windows.Media.PixelFormats.Indexed8
                Return Drawing.Imaging.PixelFormat.Format8bppIndexed
            Case System.Windows.Media.PixelFormats.Cmyk32
                Return CType(8207, Drawing.Imaging.PixelFormat)
            Case Else
                Return Drawing.Imaging.PixelFormat.Undefined
        End Select

    End Function

    ''' <summary>
    ''' Returns the input unchanged when no format is selected or the translated source format
    ''' already matches. Otherwise it builds a converted image, using Stucki quantization for
    ''' indexed targets and FormatConvertedBitmap for the rest. It returns Nothing on an error or an
    ''' unknown target.
    ''' </summary>
    Private Function ConvertBitmap(ByVal bmap As BitmapSource, Optional isMaster As Boolean = False) As BitmapSource

        If bmap Is Nothing Then Return Nothing

        If Me.cmbPixelFormat.SelectedIndex <= -1 Then Return bmap

        Dim newBmap As BitmapSource
        Dim comparePixelFormat As Drawing.Imaging.PixelFormat = CType(Me.cmbPixelFormat.SelectedItem, ComboBoxPixelFormatItem).PixelFormat
        Dim sourcePixelFormat As Drawing.Imaging.PixelFormat = translateMediaPixelFormat(bmap.Format)

        Select Case comparePixelFormat
            Case sourcePixelFormat
            Case Else
                If comparePixelFormat And Drawing.Imaging.PixelFormat.Indexed Then
                    ' Extended sources are reduced to Bgr24 before quantizing, which drops any
                    ' alpha channel.
                    If sourcePixelFormat And Drawing.Imaging.PixelFormat.Extended Then
                        bmap = New FormatConvertedBitmap(bmap, System.Windows.Media.PixelFormats.Bgr24, Nothing, 0)
                        newBmap = Nothing
                    End If

                    Try
                        newBmap = BitmapConverterAccord.ConvertBitmapToSpecified(bmap, BitmapConverterAccord.TranslatePixelFormat(comparePixelFormat), BitmapConverterAccord.Dithering.Stucki)
                    Catch ex As Exception
                        Message.Show(Me, ex.Message, "", eIcon.None, eButton.Ok)
                        Return Nothing
                    End Try

                ElseIf comparePixelFormat And Drawing.Imaging.PixelFormat.Gdi Then
                    ' Gdi-flagged targets other than indexed ones are converted by WPF directly.
                    newBmap = New FormatConvertedBitmap(bmap, BitmapConverterAccord.TranslatePixelFormat(comparePixelFormat), Nothing, 0)
                ElseIf comparePixelFormat = CType(8207, Drawing.Imaging.PixelFormat) Then
                    newBmap = New FormatConvertedBitmap(bmap, BitmapConverterAccord.TranslatePixelFormat(comparePixelFormat), Nothing, 0)
                ElseIf {Drawing.Imaging.PixelFormat.Format48bppRgb,
                        Drawing.Imaging.PixelFormat.Format64bppArgb,
                        Drawing.Imaging.PixelFormat.Format64bppPArgb}.Contains(comparePixelFormat) Then
                    ' 48bpp and 64bpp formats do not carry the Gdi flag, so they are matched by
                    ' this explicit list.
                    newBmap = New FormatConvertedBitmap(bmap, BitmapConverterAccord.TranslatePixelFormat(comparePixelFormat), Nothing, 0)
                Else
                    MsgBox("Unknwon PixelFormat: " & comparePixelFormat.ToString)
                    Return Nothing
                End If

                Return newBmap

        End Select

        Return bmap

    End Function

End Class
