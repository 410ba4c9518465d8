Imports System.Drawing.Imaging

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Declares"

#If False Then ' repeat: declared in another file of this class
    Protected _BitmapData As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData
#End If
    ''' <summary>
    ''' Lowered extension set by the file-based constructors and used by Save and Extension. It
    ''' stays Nothing in the format-picker constructor, where Extension then follows the selected
    ''' tab.
    ''' </summary>
    Protected _NewExtension As String

#End Region 'Declares

#Region "Methods, Functions & Subs"

    ''' <summary>
    ''' Prepares the PNG tab. It disables the tabs of the other formats, selects its own, and then
    ''' sets the transparency and metadata boxes from the source Picture.
    ''' </summary>
    Public Sub FillPNG()
        FillSize()

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabJPEGXR.Enabled = False
        tabPCX.Enabled = False
        tabBMP.Enabled = False
        tabWebP.Enabled = False

        tbcParameter.SelectedTab = tabPNG

        ' When the extension matches the decoded literal, the PNG tab gets another caption and a
        ' dark khaki colour in both its normal and selected states.
        Select Case _NewExtension
            Case StringResource.Decode("*ųɬͲ")
                tabPNG.Text = StringResource.Decode("SŌɒ")
                tabPNG.TabColor = System.Drawing.Color.DarkKhaki
                tabPNG.TabColorSelected = System.Drawing.Color.DarkKhaki
        End Select

        ' Transparency is offered only for PNG, GIF, WebP or JPEG XR sources whose image at index
        ' 0 has one of the four alpha pixel formats. A JPEG source, or a PNG loaded as
        ' Format24bppRgb, ends with the box disabled and unchecked. Tag records the same decision
        ' as Checked.
        If _Picture IsNot Nothing AndAlso (_Picture.ImageType = RenraRia.Picture.Type.PNG OrElse _Picture.ImageType = RenraRia.Picture.Type.GIF OrElse _Picture.ImageType = RenraRia.Picture.Type.WebP OrElse _Picture.ImageType = RenraRia.Picture.Type.JPEGXR) Then
            Dim bmp As System.Drawing.Bitmap = _Picture.Bitmap(0)
            If bmp.PixelFormat = PixelFormat.Format32bppArgb OrElse bmp.PixelFormat = PixelFormat.Format32bppPArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppPArgb Then
                chkPNGTransparency.Enabled = True
                chkPNGTransparency.Checked = True
                chkPNGTransparency.Tag = True
            Else
                chkPNGTransparency.Enabled = False
                chkPNGTransparency.Checked = False
                chkPNGTransparency.Tag = False
            End If
            bmp = Nothing
        Else
            chkPNGTransparency.Enabled = False
            chkPNGTransparency.Checked = False
            chkPNGTransparency.Tag = False
        End If

        ' The shared PNG setting chooses the second entry of both metadata-format combos when set,
        ' and the first entry otherwise.
        If RenraRia.Picture.PNG.ConvertExifIPTC2XMP Then
            cmbPNGFormatExif.SelectedIndex = 1
            cmbPNGFormatIPTC.SelectedIndex = 1
        Else
            cmbPNGFormatExif.SelectedIndex = 0
            cmbPNGFormatIPTC.SelectedIndex = 0
        End If

        ' Metadata present in the source is checked. Metadata that is absent disables its box,
        ' together with the matching format combo where there is one, so nothing can be requested
        ' that does not exist.
        If _Picture IsNot Nothing AndAlso _Picture.HasExif() Then
            chkPNGExif.Checked = True
        Else
            chkPNGExif.Enabled = False
            cmbPNGFormatExif.Enabled = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasIPTC Then
            chkPNGIPTC.Checked = True
        Else
            chkPNGIPTC.Enabled = False
            cmbPNGFormatIPTC.Enabled = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasXMP Then
            chkPNGXMP.Checked = True
        Else
            chkPNGXMP.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Prepares the WebP tab: first compression entry with the quality input enabled, then alpha
    ''' detection as in FillPNG, then the metadata boxes.
    ''' </summary>
    Public Sub FillWebP()
        FillSize()

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabPNG.Enabled = False
        tabJPEGXR.Enabled = False
        tabPCX.Enabled = False
        tabBMP.Enabled = False

        tbcParameter.SelectedTab = tabWebP

        cmbWebPCompression.SelectedIndex = 0
        numWebPQuality.Enabled = True
        labWebPQuality.Enabled = True

        If _Picture IsNot Nothing AndAlso (_Picture.ImageType = RenraRia.Picture.Type.PNG OrElse _Picture.ImageType = RenraRia.Picture.Type.GIF OrElse _Picture.ImageType = RenraRia.Picture.Type.WebP OrElse _Picture.ImageType = RenraRia.Picture.Type.JPEGXR) Then
            Dim bmp As System.Drawing.Bitmap = _Picture.Bitmap(0)
            If bmp.PixelFormat = PixelFormat.Format32bppArgb OrElse bmp.PixelFormat = PixelFormat.Format32bppPArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppPArgb Then
                chkWebPTransparency.Enabled = True
                chkWebPTransparency.Checked = True
                chkWebPTransparency.Tag = True
            Else
                chkWebPTransparency.Enabled = False
                chkWebPTransparency.Checked = False
                chkWebPTransparency.Tag = False
            End If
            bmp = Nothing
        Else
            chkWebPTransparency.Enabled = False
            chkWebPTransparency.Checked = False
            chkWebPTransparency.Tag = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasExif() Then
            chkWebPExif.Checked = True
            chkWebPExifThumbnail.Checked = True
        Else
            chkWebPExif.Enabled = False
            chkWebPExifThumbnail.Enabled = False
        End If

        ' IPTC in the source also checks the XMP box, and the XMP box is disabled only when the
        ' source has no XMP and the IPTC box is unchecked.
        If _Picture IsNot Nothing AndAlso _Picture.HasIPTC Then
            chkWebPIPTC.Checked = True
            chkWebPXMP.Checked = True
        Else
            chkWebPIPTC.Enabled = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasXMP Then
            chkWebPXMP.Checked = True
        ElseIf Not chkWebPIPTC.Checked Then
            chkWebPXMP.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Prepares the JPEG XR tab in the same way as FillPNG. The thumbnail box is checked whatever
    ''' metadata the source carries.
    ''' </summary>
    Public Sub FillJPEGXR()
        FillSize()

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabPNG.Enabled = False
        tabPCX.Enabled = False
        tabBMP.Enabled = False
        tabWebP.Enabled = False

        tbcParameter.SelectedTab = tabJPEGXR

        cmbJXRCompression.SelectedIndex = 0

        If _Picture IsNot Nothing AndAlso (_Picture.ImageType = RenraRia.Picture.Type.PNG OrElse _Picture.ImageType = RenraRia.Picture.Type.GIF OrElse _Picture.ImageType = RenraRia.Picture.Type.WebP OrElse _Picture.ImageType = RenraRia.Picture.Type.JPEGXR) Then
            Dim bmp As System.Drawing.Bitmap = _Picture.Bitmap(0)
            If bmp.PixelFormat = PixelFormat.Format32bppArgb OrElse bmp.PixelFormat = PixelFormat.Format32bppPArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppArgb OrElse bmp.PixelFormat = PixelFormat.Format64bppPArgb Then
                chkJXRTransparency.Enabled = True
                chkJXRTransparency.Checked = True
                chkJXRTransparency.Tag = True
            Else
                chkJXRTransparency.Enabled = False
                chkJXRTransparency.Checked = False
                chkJXRTransparency.Tag = False
            End If
            bmp = Nothing
        Else
            chkJXRTransparency.Enabled = False
            chkJXRTransparency.Checked = False
            chkJXRTransparency.Tag = False
        End If

        chkJXRThumbnail.Checked = True

        If _Picture IsNot Nothing AndAlso _Picture.HasExif() Then
            chkJXRExif.Checked = True
        Else
            chkJXRExif.Enabled = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasIPTC Then
            chkJXRIPTC.Checked = True
        Else
            chkJXRIPTC.Enabled = False
        End If

        If _Picture IsNot Nothing AndAlso _Picture.HasXMP Then
            chkJXRXMP.Checked = True
        Else
            chkJXRXMP.Enabled = False
        End If

    End Sub

    Public Sub FillPCX()
        FillSize()

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabPNG.Enabled = False
        tabJPEGXR.Enabled = False
        tabBMP.Enabled = False
        tabWebP.Enabled = False

        If _Picture IsNot Nothing AndAlso (_Picture.ImageType = RenraRia.Picture.Type.PNG OrElse _Picture.ImageType = RenraRia.Picture.Type.GIF OrElse _Picture.ImageType = RenraRia.Picture.Type.WebP OrElse _Picture.ImageType = RenraRia.Picture.Type.JPEGXR) Then
            Dim bmp As System.Drawing.Bitmap = _Picture.Bitmap(0)
            ' Unlike PNG, WebP and JPEG XR, PCX accepts only the two 32 bpp alpha formats; a 64
            ' bpp ARGB source leaves transparency disabled.
            If bmp.PixelFormat = PixelFormat.Format32bppArgb OrElse bmp.PixelFormat = PixelFormat.Format32bppPArgb Then
                chkPCXTransparency.Enabled = True
                chkPCXTransparency.Checked = True
                chkPCXTransparency.Tag = True
            Else
                chkPCXTransparency.Enabled = False
                chkPCXTransparency.Checked = False
                chkPCXTransparency.Tag = False
            End If
            bmp = Nothing
        Else
            chkPCXTransparency.Enabled = False
            chkPCXTransparency.Checked = False
            chkPCXTransparency.Tag = False
        End If

        ' PCX starts at its second compression entry with ICC copying unchecked, and its tab is
        ' selected only after these settings are made.
        cmbPCXCompression.SelectedIndex = 1
        chkICCCopy.Checked = False

        tbcParameter.SelectedTab = tabPCX
    End Sub

    ''' <summary>
    ''' Prepares the BMP tab. BMP sources also count for alpha detection here, and when no Picture
    ''' decides it, the pixel format of the colour-managed bitmap data is checked instead.
    ''' </summary>
    Public Sub FillBMP()
        FillSize()

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabPNG.Enabled = False
        tabJPEGXR.Enabled = False
        tabPCX.Enabled = False
        tabWebP.Enabled = False

        If _Picture IsNot Nothing AndAlso (_Picture.ImageType = RenraRia.Picture.Type.PNG OrElse _Picture.ImageType = RenraRia.Picture.Type.GIF OrElse _Picture.ImageType = RenraRia.Picture.Type.WebP OrElse _Picture.ImageType = RenraRia.Picture.Type.JPEGXR OrElse _Picture.ImageType = RenraRia.Picture.Type.BMP) Then
            Dim bmp As System.Drawing.Bitmap = _Picture.Bitmap(0)
            If bmp.PixelFormat = PixelFormat.Format32bppArgb OrElse bmp.PixelFormat = PixelFormat.Format32bppPArgb Then
                chkBMPTransparency.Enabled = True
                chkBMPTransparency.Checked = True
                chkBMPTransparency.Tag = True
            Else
                chkBMPTransparency.Enabled = False
                chkBMPTransparency.Checked = False
                chkBMPTransparency.Tag = False
            End If
            bmp = Nothing
        ElseIf _BitmapData IsNot Nothing AndAlso _BitmapData.PixelFormat.ToString.Contains(StringResource.Decode("@")) Then
            chkBMPTransparency.Enabled = True
            chkBMPTransparency.Checked = True
            chkBMPTransparency.Tag = True
        Else
            chkBMPTransparency.Enabled = False
            chkBMPTransparency.Checked = False
            chkBMPTransparency.Tag = False
        End If

        cmbBMPCompression.SelectedIndex = 0
        chkICCCopy.Checked = False

        tbcParameter.SelectedTab = tabBMP
    End Sub

    ''' <summary>
    ''' Used for the PNM extension. It disables every format tab and ICC copying and selects no tab,
    ''' so the remaining state comes from the constructor and the designer.
    ''' </summary>
    Public Sub FillRest()
        FillSize()

        chkICCCopy.Enabled = False

        tabJPEG.Enabled = False
        tabTiff.Enabled = False
        tabPNG.Enabled = False
        tabJPEGXR.Enabled = False
        tabPCX.Enabled = False
        tabBMP.Enabled = False
        tabWebP.Enabled = False
    End Sub

    ''' <summary>
    ''' Dispatches on the extension again to the matching Save method, each called with Nothing,
    ''' Nothing, True. An extension that matches no case returns False and nothing is written.
    ''' </summary>
    Public Function Save() As Boolean
        Select Case _NewExtension.ToLower
            Case StringResource.Decode("*ũɲͦ")
                Return SaveJPEG(Nothing, Nothing, True)
            Case StringResource.Decode("*Ůɲͮ")
                Return SaveJPEG(Nothing, Nothing, True)
            Case StringResource.Decode("*ũɲͲ")
                Return SaveJPEG(Nothing, Nothing, True)
            Case StringResource.Decode("*Űɱͨ")
                Return SaveJPEG(Nothing, Nothing, True)
            Case StringResource.Decode("*ŷɫͧ")
                Return SaveTIFF(Nothing, Nothing, True)
            Case StringResource.Decode("*ųɬͦ")
                Return SavePNG(Nothing, Nothing, True)
            Case StringResource.Decode("*ųɬͲ")
                Return SavePNG(Nothing, Nothing, True)
            Case StringResource.Decode("*šɯͱ")
                Return SaveBMP(Nothing, Nothing, True)
            Case StringResource.Decode("*ųɲͬ")
                Return SavePPM(Nothing, Nothing, True)
            Case StringResource.Decode("+ųɦ͠ѱ")
                Return SaveWebP(Nothing, Nothing, True)
            Case StringResource.Decode("*ũɺͳ")
                Return SaveJPEGXR(Nothing, Nothing, True)
            Case StringResource.Decode("*Ŵɦͱ")
                Return SaveJPEGXR(Nothing, Nothing, True)
            Case StringResource.Decode("*ūɦͱ")
                Return SaveJPEGXR(Nothing, Nothing, True)
            Case StringResource.Decode("*")
                Return SavePCX(Nothing, Nothing, True)
            Case Else
                Return False
        End Select
    End Function

#End Region 'Methods

End Class
