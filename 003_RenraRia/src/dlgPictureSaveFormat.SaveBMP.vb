Imports System.Windows.Media.Imaging
Imports RenraRia.File
Imports RenraRia.Picture

Partial Public Class dlgPictureSaveFormat
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Variables"

#End Region

#Region "WB.BMP"

    Public Function SaveBMP(Optional ByVal SourcePicture As Picture = Nothing, Optional ByVal TargetFile As FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean
        ' When no picture is passed, the dialog's _Picture is used. It may still be Nothing here,
        ' which is allowed as long as _BitmapData is present. In that case the ICC and DPI block
        ' near the end is skipped.
        If SourcePicture Is Nothing Then SourcePicture = _Picture
        If SourcePicture Is Nothing AndAlso _BitmapData Is Nothing Then Return False
        ' With no explicit target, the path comes from _FileName. A blank or whitespace name
        ' returns False before any pixel work is done.
        If TargetFile Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            TargetFile = New IOFileInfo(_FileName)
        End If

        ' Bitmap starts as Nothing because the SaveBitmap label tests it. The _BitmapData branch
        ' can jump to that label with Bitmap already filled by ConvertBitmap.
        Dim BMPImage As BMP, Bitmap As Bitmap = Nothing

        ' Raw bitmap data takes priority over SourcePicture even when both exist. Its pixel format
        ' is checked against BMP.SupportedPixelFormats before any scaling or conversion.
        If _BitmapData IsNot Nothing Then
            If BMP.SupportedPixelFormats().Contains(_BitmapData.BitmapPixelFormat) = False Then
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "ImageMagick", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Return False
            End If
            Dim BitmapSource As BitmapSource
            ' Falls back to 300 when neither _Picture nor _BitmapData carries a DPI. Only the X
            ' value is read, and it is passed as both the horizontal and the vertical DPI of the
            ' BitmapSource.
            Dim DPI As Double = 300
            If _Picture IsNot Nothing Then
                DPI = _Picture.DPI.CalcDPIX
            ElseIf _BitmapData.DPI IsNot Nothing Then
                DPI = _BitmapData.DPI.CalcDPIX
            End If
            Dim SourceWidth As Integer = _BitmapData.Width, SourceHeight As Integer = _BitmapData.Height
            ' Scaling is triggered only by a width mismatch. For example, a 800x600 source with
            ' numWidth 800 and numHeight 500 is saved at 800x600, unscaled.
            If Scale AndAlso SourceWidth <> CInt(numWidth.Value) Then
                ' Produces a new bicubic-scaled copy at numWidth x numHeight. The BitmapSource is
                ' built inside this Using block, before CMSData is disposed.
                Using CMSData As ColorProfile.CMS.CMSBitmapData = _BitmapData.ScaledClientDataEx(Rectangle.Empty, New Size(CInt(numWidth.Value), CInt(numHeight.Value)), ColorProfile.CMS.CMSBitmapData.ScaleType.Bicubic)
                    Bitmap = ConvertBitmap(CMSData)
                    ' When a GDI+ Bitmap can be made, control leaves the Using block for the
                    ' shared GDI+ save path. Leaving the block this way still disposes CMSData.
                    If Bitmap IsNot Nothing Then GoTo SaveBitmap
                    ' A format with no direct WPF equivalent is converted in place to a compatible
                    ' one. If that conversion also fails, the save returns False.
                    If ColorProfile.CMS.CMSBitmapData.CanMediaPixelFormat(CMSData.PixelFormat) = False AndAlso CMSData.ConvertToPixelFormat(ColorProfile.CMS.CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(CMSData.PixelFormat)) = False Then Return False
                    Dim MediaPixelFormat As System.Windows.Media.PixelFormat = ColorProfile.CMS.CMSBitmapData.GetMediaPixelFormat(CMSData.PixelFormat)
                    BitmapSource = BitmapSource.Create(CMSData.Width, CMSData.Height, DPI, DPI, MediaPixelFormat, Nothing, CMSData.PixelArray, CMSData.Stride)
                End Using
            Else
                Bitmap = ConvertBitmap(_BitmapData)
                If Bitmap IsNot Nothing Then GoTo SaveBitmap
                ' Unlike the scaled branch, this conversion changes the pixel format of the
                ' dialog's own _BitmapData, so the converted data remains for later calls.
                If ColorProfile.CMS.CMSBitmapData.CanMediaPixelFormat(_BitmapData.PixelFormat) = False AndAlso _BitmapData.ConvertToPixelFormat(ColorProfile.CMS.CMSBitmapData.GetCompatibleFormat4MediaPixelFormat(_BitmapData.PixelFormat)) = False Then Return False
                Dim MediaPixelFormat As System.Windows.Media.PixelFormat = ColorProfile.CMS.CMSBitmapData.GetMediaPixelFormat(_BitmapData.PixelFormat)
                BitmapSource = BitmapSource.Create(_BitmapData.Width, _BitmapData.Height, DPI, DPI, MediaPixelFormat, Nothing, _BitmapData.PixelArray, _BitmapData.Stride)
            End If
            ' Compression index 1 picks a mode from the pixel layout: 24/32-bit RGB gives JPEG,
            ' alpha or 16-bit-per-channel formats give PNG, and Indexed4/Indexed8 give RLE4/RLE8.
            ' Any other index or format stays uncompressed RGB, so Bgra32 with index 1 becomes
            ' PNG, while Gray8 with index 1 stays RGB.
            Dim BMPMode As BMP.BitmapCompressionMode = BMP.BitmapCompressionMode.RGB
            Select Case cmbBMPCompression.SelectedIndex
                Case 1
                    Select Case BitmapSource.Format
                        Case Windows.Media.PixelFormats.Bgr24, Windows.Media.PixelFormats.Rgb24, Windows.Media.PixelFormats.Bgr32
                            BMPMode = BMP.BitmapCompressionMode.JPEG
                        Case Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32, Windows.Media.PixelFormats.Rgb48, Windows.Media.PixelFormats.Rgba64, Windows.Media.PixelFormats.Prgba64
                            BMPMode = BMP.BitmapCompressionMode.PNG
                        Case Windows.Media.PixelFormats.Indexed4
                            BMPMode = BMP.BitmapCompressionMode.RLE4
                        Case Windows.Media.PixelFormats.Indexed8
                            BMPMode = BMP.BitmapCompressionMode.RLE8
                    End Select
            End Select
            ' Subsampling indices 0 to 3 map to 4:4:4, 4:2:2, 4:2:0 and 4:4:0. Any other index
            ' keeps the 4:4:4 default.
            Dim Subsampling4 As SubSampling = SubSampling.Sampling_4_4_4
            Select Case cmbBMPSubSampling.SelectedIndex
                Case 0
                    Subsampling4 = SubSampling.Sampling_4_4_4
                Case 1
                    Subsampling4 = SubSampling.Sampling_4_2_2
                Case 2
                    Subsampling4 = SubSampling.Sampling_4_2_0
                Case 3
                    Subsampling4 = SubSampling.Sampling_4_4_0
            End Select
            BMPImage = New BMP(BitmapSource, BMPMode, CInt(numBMPQuality.Value), Subsampling4)

        Else
            ' A picture that can supply a WPF BitmapSource takes the WPF path. Otherwise it is
            ' rendered through GDI+ and continues at SaveBitmap.
            If SourcePicture.CanBitmapSource Then
                Dim BitmapSource As BitmapSource = Nothing, ColorBitmapSource As BitmapSource = Nothing
                If Scale Then
                    ' Scales to the dialog's size and honours the transparency checkbox. The
                    ' results come back through the ByRef arguments.
                    If ScaleBitmap(SourcePicture, BitmapSource, ColorBitmapSource, chkBMPTransparency.Checked) = False Then Return False
                Else
                    If SplitImage(SourcePicture, BitmapSource, ColorBitmapSource) = False Then Return False
                End If

                If BitmapSource Is Nothing Then Return False
                ' Here the format is checked after scaling or splitting. The WPF format is
                ' translated into the enum that BMP.SupportedPixelFormats uses.
                If BMP.SupportedPixelFormats().Contains(translateMediaPixelFormat(BitmapSource.Format)) = False Then
                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "ImageMagick", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return False
                End If
                Dim BMPMode As BMP.BitmapCompressionMode = BMP.BitmapCompressionMode.RGB
                Select Case cmbBMPCompression.SelectedIndex
                    Case 1
                        Select Case BitmapSource.Format
                            Case Windows.Media.PixelFormats.Bgr24, Windows.Media.PixelFormats.Rgb24, Windows.Media.PixelFormats.Bgr32
                                BMPMode = BMP.BitmapCompressionMode.JPEG
                            Case Windows.Media.PixelFormats.Bgra32, Windows.Media.PixelFormats.Pbgra32, Windows.Media.PixelFormats.Rgb48, Windows.Media.PixelFormats.Rgba64, Windows.Media.PixelFormats.Prgba64
                                BMPMode = BMP.BitmapCompressionMode.PNG
                            Case Windows.Media.PixelFormats.Indexed4
                                BMPMode = BMP.BitmapCompressionMode.RLE4
                            Case Windows.Media.PixelFormats.Indexed8
                                BMPMode = BMP.BitmapCompressionMode.RLE8
                        End Select
                End Select
                Dim Subsampling4 As SubSampling = SubSampling.Sampling_4_4_4
                Select Case cmbBMPSubSampling.SelectedIndex
                    Case 0
                        Subsampling4 = SubSampling.Sampling_4_4_4
                    Case 1
                        Subsampling4 = SubSampling.Sampling_4_2_2
                    Case 2
                        Subsampling4 = SubSampling.Sampling_4_2_0
                    Case 3
                        Subsampling4 = SubSampling.Sampling_4_4_0
                End Select
                BMPImage = New BMP(BitmapSource, BMPMode, CInt(numBMPQuality.Value), Subsampling4)
            Else
                Dim ColorBitmap As Bitmap = Nothing
                If Scale Then
                    If ScaleBitmap(SourcePicture, Bitmap, ColorBitmap, chkBMPTransparency.Checked) = False Then Return False
                Else
                    If SplitImage(SourcePicture, Bitmap, ColorBitmap) = False Then Return False
                End If

' Reached in two ways: by falling through from the GDI+ picture path, or by GoTo from the
' _BitmapData path. In the GoTo case SourcePicture may be Nothing.
SaveBitmap:
                If Bitmap Is Nothing Then Return False
                If BMP.SupportedPixelFormats().Contains(Bitmap.PixelFormat) = False Then
                    RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), ""), "ImageMagick", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    Return False
                End If
                Dim BMPMode As BMP.BitmapCompressionMode = BMP.BitmapCompressionMode.RGB
                Select Case cmbBMPCompression.SelectedIndex
                    Case 1
                        ' The GDI+ mapping covers fewer formats than the WPF one. 48- and 64-bit
                        ' GDI+ formats are not listed, so they stay RGB.
                        Select Case Bitmap.PixelFormat
                            Case Imaging.PixelFormat.Format24bppRgb, Imaging.PixelFormat.Format32bppRgb
                                BMPMode = BMP.BitmapCompressionMode.JPEG
                            Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb
                                BMPMode = BMP.BitmapCompressionMode.PNG
                            Case Imaging.PixelFormat.Format4bppIndexed
                                BMPMode = BMP.BitmapCompressionMode.RLE4
                            Case Imaging.PixelFormat.Format8bppIndexed
                                BMPMode = BMP.BitmapCompressionMode.RLE8
                        End Select
                End Select
                Dim Subsampling4 As SubSampling = SubSampling.Sampling_4_4_4
                Select Case cmbBMPSubSampling.SelectedIndex
                    Case 0
                        Subsampling4 = SubSampling.Sampling_4_4_4
                    Case 1
                        Subsampling4 = SubSampling.Sampling_4_2_2
                    Case 2
                        Subsampling4 = SubSampling.Sampling_4_2_0
                    Case 3
                        Subsampling4 = SubSampling.Sampling_4_4_0
                End Select
                BMPImage = New BMP(Bitmap, BMPMode, CInt(numBMPQuality.Value), Subsampling4)
            End If
        End If
        ' DPI is always copied from a present picture. ICC data is copied only when the picture
        ' has a profile and the copy checkbox is ticked.
        If SourcePicture IsNot Nothing Then
            If SourcePicture.HasICC AndAlso chkICCCopy.Checked Then BMPImage.ICCData = SourcePicture.ICCObject
            BMPImage.DPI = SourcePicture.DPI
        End If
        ' The BMP is wrapped as a BMP-typed Picture so the common Save writes it. The result of
        ' Save is returned, and the wrapper is disposed afterwards.
        Using p As New Picture(BMPImage, RenraRia.Picture.Type.BMP)
            Return p.Save(TargetFile)
        End Using
    End Function

#End Region

End Class
