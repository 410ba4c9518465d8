' Exports the marked regions of the open picture as separate cropped image files, each carrying
' metadata adjusted for its crop. SaveRegionsAsPictures first asks for a target format and then a
' folder, and keeps the format dialog alive for the whole export because each crop reads its
' options again. Before the loop it builds a base IPTC set from which keywords matching any
' region's Name or Title are removed, so that each crop later gets back only its own region's
' labels. Each figure is then clipped to the image bounds, drawn into a new bitmap, and wrapped in
' a JPEG, TIFF, PNG, WebP or JPEG XR object. Exif, IPTC and XMP are attached to that object before
' it is written through RenraRia.Picture.Picture.SaveWithXMP.
#Region "Option Statements"

Option Explicit On

#End Region

#Region "Imports"

Imports PeldaVan
Imports RenraRia
Imports RenraRia.Localization
Imports RenraRia.Picture

#End Region

Partial Public Class ViewPicture
    Inherits Form
    Implements ILocalizationResource

#Region "Private Methods"

    ''' <summary>
    ''' Exports each figure in Figures as a separate cropped file in the format chosen in the save-format
    ''' dialog. Every item in Figures must be an MWGFigureItem, or the cast in the loop throws.
    ''' </summary>
    Private Sub SaveRegionsAsPictures(ByVal Figures As List(Of WPImage.FigureItem))
        Save()
        ' The dialog stays in scope until the end of the method because every pass of the figure
        ' loop reads its tab index, checkboxes, combos and quality fields again.
        Using fSaveFormat As New dlgPictureSaveFormat(_Picture.HasIPTC, _Picture.HasExif(), _Picture.HasXMP, False, True, Nothing, AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
            Select Case fSaveFormat.ShowDialog(Me)
                Case Windows.Forms.DialogResult.OK
                    'Start read MWG Collection
                    Dim pIPTC As IPTC = Nothing
                    ' The IPTC block is built only when the source has IPTC, so pIPTC stays
                    ' Nothing otherwise and iptagnames is never filled in that case.
                    If _Picture.HasIPTC Then
                        pIPTC = New IPTC(_Picture.IPTCObject, _Sequences)
                        ' The candidate labels come from every MWG figure in the view, not only
                        ' from the Figures argument, so a keyword that names any region is
                        ' stripped from the shared base.
                        Dim RegionCollection = ImageView.GetFiguresByType(GetType(MWGFigureItem), False)
                        Dim AppTagValues As List(Of IPTCTag) = New List(Of IPTCTag)
                        AppTagValues.AddRange(pIPTC.Tag(IPTCApplicationTag.Keywords))
                        ' The loop walks backwards so that RemoveAt(j) never shifts an index that
                        ' has not been visited yet. For example, with keywords "Anna", "Beach" and
                        ' "Bob" and regions named "Anna" and "Bob", only "Beach" remains.
                        For j As Integer = AppTagValues.Count - 1 To 0 Step -1
                            Dim keyword As String = CType(AppTagValues.Item(j).Value, Binary).getASCIIZ(0, 0).Trim
                            'Remove tag:
                            For i As Integer = 0 To RegionCollection.Count - 1
                                With CType(RegionCollection.Item(i), MWGFigureItem).Region
                                    ' Each region is compared by its trimmed Name and its trimmed
                                    ' Title. The first match removes the keyword and leaves the
                                    ' inner loop, so one keyword is never removed twice.
                                    If keyword.Equals(.Name.Trim) Then
                                        AppTagValues.RemoveAt(j)
                                        Exit For
                                    End If
                                    If keyword.Equals(.Title.Trim) Then
                                        AppTagValues.RemoveAt(j)
                                        Exit For
                                    End If
                                End With
                            Next i
                        Next j
                        ' All Keywords tags are deleted and the survivors are added back in their
                        ' original order. pIPTC then holds the base keyword set that every crop's
                        ' IPTC is copied from.
                        pIPTC.TagDelete(IPTCApplicationTag.Keywords)
                        For n As Integer = 0 To AppTagValues.Count - 1
                            pIPTC.TagAdd(AppTagValues(n))
                        Next n
                    End If
                    'END read MWG Collection
                    Dim SaveDirectory As String = Nothing
                    Using dlgFolderSave As New FolderBrowserDialog
                        ' Any exception while setting the start folder is swallowed, so a bad
                        ' stored path only leaves the dialog at its default location. This method
                        ' reads _SaveDir but never assigns it.
                        Try
                            If String.IsNullOrWhiteSpace(_SaveDir) Then
                                'first usage
                                dlgFolderSave.SelectedPath = _Picture.FileInfo.DirectoryName
                            Else
                                dlgFolderSave.SelectedPath = _SaveDir
                            End If
                        Catch
                            'Nix
                        End Try
                        dlgFolderSave.Description = _Resources(18)
                        ' Cancelling the folder choice leaves the method before any file is
                        ' written, even though Save() has already run and the IPTC base has
                        ' already been built.
                        Select Case dlgFolderSave.ShowDialog(Me)
                            Case Global.System.Windows.Forms.DialogResult.OK
                                SaveDirectory = dlgFolderSave.SelectedPath
                            Case Else
                                Return
                        End Select
                    End Using
                    ' strHash is put in front of every region label that is passed to GetSuffixedFileName.
                    Dim strHash As String = "_"
                    Dim counter As Integer = 0
                    ' Crops are cut from the bitmap currently shown in ImageView, and
                    ' SourceRectangle covers exactly its pixel bounds.
                    Dim SourceAsBitmap As Bitmap = CType(ImageView.Image, Bitmap)
                    Dim SourceRectangle As Rectangle = New Rectangle(Point.Empty, SourceAsBitmap.Size)
                    For i As Integer = 0 To Figures.Count - 1
                        Dim iptagnames As List(Of String) = New List(Of String)
                        ' The base name is rebuilt for every figure from the source file name
                        ' without its extension, so suffixes from an earlier figure never carry
                        ' over to the next one.
                        Dim targetImageFile As String = IO.Path.Combine(SaveDirectory, IO.Path.GetFileNameWithoutExtension(_Picture.FileName))
                        Dim mwgfi As MWGFigureItem = CType(Figures(i), MWGFigureItem)
                        If mwgfi.ParentFigure.Dimensions.IsEmpty Then Continue For
                        ' Rectangle.Ceiling rounds X, Y, Width and Height up separately, and the
                        ' intersection then clips the result to the image. With a 1000x800 image
                        ' and bounds (950.2, 700.5, 100, 200), this gives (951, 701, 100, 200) and
                        ' then (951, 701, 49, 99).
                        Dim cropRect As Rectangle = Rectangle.Intersect(SourceRectangle, Rectangle.Ceiling(mwgfi.ParentFigure.ActionBounds))
                        ' A figure that lies wholly outside the image intersects to an empty size
                        ' and is skipped without writing a file.
                        If cropRect.Size.IsEmpty Then Continue For
                        With mwgfi.Region
                            If .Type = XMP.MWGRegionType.Focus Then Exit Sub
                            ' The label is chosen in the order Name, Title, BarCodeValue, and each
                            ' is prefixed with strHash. For example, an empty Name with Title
                            ' "Beach" passes "_Beach" to GetSuffixedFileName. A region with none
                            ' of these gets a literal "_crop" appended instead.
                            If String.IsNullOrWhiteSpace(.Name) = False Then
                                targetImageFile = GetSuffixedFileName(targetImageFile, strHash & .Name)
                            ElseIf String.IsNullOrWhiteSpace(.Title) = False Then
                                targetImageFile = GetSuffixedFileName(targetImageFile, strHash & .Title)
                            ElseIf String.IsNullOrWhiteSpace(.BarCodeValue) = False Then
                                targetImageFile = GetSuffixedFileName(targetImageFile, strHash & .BarCodeValue)
                            Else
                                targetImageFile = targetImageFile & "_crop"
                            End If
                            ' Keywords for this crop are collected Title first, then Name. Both
                            ' are added when both are set. They are gathered only when a base IPTC
                            ' set exists.
                            If pIPTC IsNot Nothing Then
                                If String.IsNullOrWhiteSpace(.Title) = False Then
                                    iptagnames.Add(.Title)
                                End If
                                If String.IsNullOrWhiteSpace(.Name) = False Then
                                    iptagnames.Add(.Name)
                                End If
                            End If
                        End With
                        ' Crops are drawn in 24-bit RGB unless the TIFF tab (index 1) or the PNG
                        ' tab (index 2) is selected with its transparency box checked. In that
                        ' case 32-bit ARGB is used so that pixels left undrawn can carry alpha.
                        Dim targetformat As Imaging.PixelFormat = Imaging.PixelFormat.Format24bppRgb
                        Select Case fSaveFormat.tbcParameter.SelectedIndex
                            Case 1
                                If fSaveFormat.chkTIFFTransparency.Checked Then targetformat = Imaging.PixelFormat.Format32bppArgb
                            Case 2
                                If fSaveFormat.chkPNGTransparency.Checked Then targetformat = Imaging.PixelFormat.Format32bppArgb
                        End Select
                        Dim targetbmp As Bitmap = New Bitmap(cropRect.Width, cropRect.Height, targetformat)
                        Using g As Graphics = Graphics.FromImage(targetbmp)
                            g.CompositingMode = Drawing2D.CompositingMode.SourceOver
                            Dim isDone As Boolean = False
                            ' A rectangle figure copies cropRect one to one into the whole target
                            ' bitmap, and isDone stops the ellipse branch from drawing a second
                            ' time.
                            If TypeOf mwgfi.ParentFigure Is WPImage.RectangleFigure Then
                                g.DrawImage(SourceAsBitmap, New Rectangle(Point.Empty, targetbmp.Size), cropRect, GraphicsUnit.Pixel)
                                isDone = True
                            End If
                            ' For a circle figure, the ellipse is inscribed in the target bitmap
                            ' and set as the clip. Pixels outside the ellipse are therefore never
                            ' drawn, and they keep the bitmap's initial contents.
                            If TypeOf mwgfi.ParentFigure Is WPImage.CircleFigure AndAlso isDone = False Then
                                'START ellipse crop
                                Using circlepath As New Drawing2D.GraphicsPath()
                                    circlepath.AddEllipse(New Rectangle(Point.Empty, targetbmp.Size))
                                    Using Input As Region = New Region(circlepath)
                                        g.Clip = Input
                                        g.DrawImage(SourceAsBitmap, New Rectangle(Point.Empty, targetbmp.Size), cropRect, GraphicsUnit.Pixel)
                                        g.Clip.MakeInfinite()
                                    End Using
                                End Using
                                'END ellipse crop
                                isDone = True
                            End If
                            'For Polygon and freehand do nothing.
                        End Using
                        ' The tab index selects the output: 0 is JPEG, 1 is TIFF, 2 is PNG, 3 is
                        ' WebP and 4 is JPEG XR. Each branch appends its extension to the
                        ' label-suffixed base name.
                        Select Case fSaveFormat.tbcParameter.SelectedIndex
                            Case 0
                                targetImageFile &= ".jpg"
                                Dim SubSamp As SubSampling
                                ' The JPEG subsampling combo is read against a different list
                                ' depending on the active codec. The JPEGTurbo list has five
                                ' entries, while the DotNet list offers only 4:4:4 and 4:2:0.
                                Select Case JPEG.JPEGCodec
                                    Case JPEG.eJPEGCodec.JPEGTurbo
                                        Select Case (CType(fSaveFormat.cmbJPEGSubSampling, ComboBox)).SelectedIndex
                                            Case 0
                                                SubSamp = SubSampling.Sampling_4_4_4
                                            Case 1
                                                SubSamp = SubSampling.Sampling_4_2_2
                                            Case 2
                                                SubSamp = SubSampling.Sampling_4_2_0
                                            Case 3
                                                SubSamp = SubSampling.Sampling_4_4_0
                                            Case 4
                                                SubSamp = SubSampling.Sampling_4_4_4
                                        End Select
                                    Case JPEG.eJPEGCodec.DotNet
                                        Select Case (CType(fSaveFormat.cmbJPEGSubSampling, ComboBox)).SelectedIndex
                                            Case 0
                                                SubSamp = SubSampling.Sampling_4_4_4
                                            Case 1
                                                SubSamp = SubSampling.Sampling_4_2_0
                                        End Select
                                End Select
                                ' The quality value from the numeric control is converted to Long
                                ' for the JPEG constructor.
                                Dim MetaPicture = New JPEG(CType(targetbmp, Bitmap), CType(fSaveFormat.numJPEGQuality.Value, Long), SubSamp, False)
                                If fSaveFormat.chkJPEGExif.Checked Then
                                    MetaPicture.ExifImport(_Picture.ExifObject)
                                End If
                                ' The Exif SubjectArea tag is deleted because, by the Exif
                                ' standard, it holds coordinates in the full frame that no longer
                                ' fit the crop. Orientation is set to 1, meaning normal, so the
                                ' crop is shown as stored.
                                If MetaPicture.HasExif Then
                                    Dim fExif As Tiff = MetaPicture.ExifObject
                                    Dim ifdx As IFD = fExif.GetIFDByDef(IFDPos.ExifIFD)
                                    If ifdx IsNot Nothing Then
                                        ifdx.TagDelete(ExifTag.SubjectArea)
                                    End If
                                    fExif.Page(0).Tag(ExifTag.Orientation).Value = 1
                                    If fSaveFormat.chkJPEGEXIFThumbnail.Checked Then
                                        MetaPicture.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                    Else
                                        fExif.Page(0).PageDelete()
                                    End If
                                End If
                                If fSaveFormat.chkJPEGThumbnail.Checked Then
                                    MetaPicture.ThumbnailCreate(ThumbType.JPEG, JPEG.ThumbCreate.Allways)
                                End If
                                If fSaveFormat.chkJPEGMPOFullHDThumb.Checked OrElse fSaveFormat.chkJPEGMPOVGAThumbnail.Checked Then
                                    MetaPicture.ThumbnailCreate(ThumbType.MPO, JPEG.ThumbCreate.Allways)
                                End If
                                ' When this crop has labels, a new IPTC is built from the stripped
                                ' base data and gets this region's keywords added. Otherwise the
                                ' base set is attached unchanged.
                                If fSaveFormat.chkJPEGIPTC.Checked Then
                                    If iptagnames.Count > 0 Then
                                        Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                        For n As Integer = 0 To iptagnames.Count - 1
                                            cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                        Next n
                                        MetaPicture.IPTCData = cropIPTC.Data
                                        cropIPTC = Nothing
                                    Else
                                        MetaPicture.IPTCData = pIPTC.Data
                                    End If
                                End If
                                ' The XMP is taken from CloneMe, and ConvertFromMP and
                                ' ConvertFromMWG are run with Delete(False) on that clone's
                                ' database only. The result is then serialised and wrapped in a
                                ' Binary for the JPEG object.
                                If fSaveFormat.chkJPEGXMP.Checked Then
                                    Dim cropXMP As XMP.Document = _Picture.XMPDocument.CloneMe
                                    Dim MP As XMP.ConvertFromMP = New XMP.ConvertFromMP(Nothing, cropXMP.DataBase, 0, 0) : MP.Delete(False)
                                    Dim MWG As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Nothing, cropXMP.DataBase) : MWG.Delete(False)
                                    MP = Nothing : MWG = Nothing
                                    MetaPicture.XMPData = New Binary(cropXMP.BuildXMP(XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
                                End If
                                Dim pic = New RenraRia.Picture.Picture(CType(MetaPicture, RenraRia.Picture.MetaPicture), RenraRia.Picture.Type.JPEG)
                                ' counter goes up only when SaveWithXMP reports success, so it
                                ' counts the files that were actually written.
                                If pic.SaveWithXMP(targetImageFile) Then counter += 1
                            Case 1
                                targetImageFile &= ".tif"
                                Dim MetaPicture As Tiff = Nothing
                                ' Uncompressed, LZW and RLE are given a fixed quality of 97, and
                                ' only the two JPEG compressions take the user's JPEG quality. An
                                ' unknown index leaves MetaPicture as Nothing, and that figure is
                                ' skipped.
                                Select Case (CType(fSaveFormat.cmbTIFFCompression, System.Windows.Forms.ComboBox)).SelectedIndex
                                    Case 0 'Uncompressed
                                        MetaPicture = New Tiff(CType(targetbmp, Bitmap), Tiff.Compression.UnCompressed, 97)
                                    Case 1 'LZW
                                        MetaPicture = New Tiff(CType(targetbmp, Bitmap), Tiff.Compression.LZW, 97)
                                    Case 2 'JPEG_444
                                        MetaPicture = New Tiff(CType(targetbmp, Bitmap), Tiff.Compression.JPEG_444, CType(fSaveFormat.numJPEGQuality.Value, Integer))
                                    Case 3 'JPEG_420
                                        MetaPicture = New Tiff(CType(targetbmp, Bitmap), Tiff.Compression.JPEG_420, CType(fSaveFormat.numJPEGQuality.Value, Integer))
                                    Case 4 'RLE
                                        MetaPicture = New Tiff(CType(targetbmp, Bitmap), Tiff.Compression.RLE, 97)
                                End Select
                                If MetaPicture Is Nothing Then Continue For
                                ' The Exif import for TIFF passes the extra arguments 42, "P" and
                                ' True, which the other formats do not use.
                                If fSaveFormat.chkTIFFExif.Checked Then MetaPicture.ExifImport(_Picture.ExifObject, 42, "P", True)
                                If MetaPicture.ExifExists Then
                                    Dim fExif As Tiff = MetaPicture.ExifObject
                                    Dim ifdx As IFD = fExif.GetIFDByDef(IFDPos.ExifIFD)
                                    If ifdx IsNot Nothing Then
                                        ifdx.TagDelete(ExifTag.SubjectArea)
                                    End If
                                    ' As in the JPEG branch, SubjectArea is deleted and
                                    ' Orientation is reset to 1. Keeping the Exif thumbnail
                                    ' depends on chkTIFFEXIFThumb, and if it is unchecked the
                                    ' first Exif page is deleted.
                                    fExif.Page(0).Tag(ExifTag.Orientation).Value = 1
                                    If fSaveFormat.chkTIFFEXIFThumb.Checked Then
                                        fExif.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                    Else
                                        fExif.Page(0).PageDelete()
                                    End If
                                End If
                                ' This separate RGB thumbnail belongs to the TIFF itself and is
                                ' independent of the Exif thumbnail choice above.
                                If fSaveFormat.chkTIFFTiffThumb.Checked Then
                                    MetaPicture.ThumbnailCreate(ThumbType.RGB, JPEG.ThumbCreate.Allways)
                                End If
                                If fSaveFormat.chkTIFFIPTC.Checked Then
                                    If iptagnames.Count > 0 Then
                                        Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                        For n As Integer = 0 To iptagnames.Count - 1
                                            cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                        Next n
                                        MetaPicture.IPTCData = cropIPTC.Data
                                        cropIPTC = Nothing
                                    Else
                                        MetaPicture.IPTCData = pIPTC.Data
                                    End If
                                End If
                                If fSaveFormat.chkTIFFXMP.Checked Then
                                    Dim cropXMP As XMP.Document = _Picture.XMPDocument.CloneMe
                                    Dim MP As XMP.ConvertFromMP = New XMP.ConvertFromMP(Nothing, cropXMP.DataBase, 0, 0) : MP.Delete(False)
                                    Dim MWG As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Nothing, cropXMP.DataBase) : MWG.Delete(False)
                                    MP = Nothing : MWG = Nothing
                                    MetaPicture.XMPData = New Binary(cropXMP.BuildXMP(XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
                                End If
                                Dim pic = New RenraRia.Picture.Picture(CType(MetaPicture, RenraRia.Picture.MetaPicture), RenraRia.Picture.Type.TIFF)
                                If pic.SaveWithXMP(targetImageFile) Then counter += 1
                            Case 2
                                targetImageFile &= ".png"
                                ' Unlike the other branches, PNG gathers all of its XMP in cropXMP
                                ' and attaches it only once, after the Exif and IPTC steps have
                                ' added to it.
                                Dim MetaPicture = New PNG(CType(targetbmp, Bitmap))
                                Dim cropXMP As XMP.Document = Nothing
                                If fSaveFormat.chkPNGXMP.Checked Then
                                    cropXMP = _Picture.XMPDocument.CloneMe
                                    ' PNG collects all of its XMP in the single document cropXMP: the
                                    ' cleaned clone, plus Exif and IPTC converted to XMP when
                                    ' their combos ask for it. It is serialised once, at the end
                                    ' of this branch. Resuming events in Finally keeps cropXMP usable
                                    ' even if a conversion throws.
                                    cropXMP.SuspendEvents()
                                    Try
                                        Dim MP As XMP.ConvertFromMP = New XMP.ConvertFromMP(Nothing, cropXMP.DataBase, 0, 0) : MP.Delete(False)
                                        Dim MWG As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Nothing, cropXMP.DataBase) : MWG.Delete(False)
                                        MP = Nothing : MWG = Nothing
                                    Finally
                                        cropXMP.ResumeEvents()
                                    End Try
                                End If
                                If fSaveFormat.chkPNGExif.Checked Then
                                    ' Combo index 0 embeds the Exif block itself, and any other
                                    ' index converts the Exif into XMP held in cropXMP.
                                    Select Case CType(fSaveFormat.cmbPNGFormatExif, System.Windows.Forms.ComboBox).SelectedIndex
                                        Case 0
                                            ' PNG.ConvertExifIPTC2XMP is a shared setting read
                                            ' through the class. It is switched off only for this
                                            ' import and then restored, so the crop gets native
                                            ' Exif while the caller's setting is kept.
                                            Dim temp As Boolean = PNG.ConvertExifIPTC2XMP
                                            PNG.ConvertExifIPTC2XMP = False
                                            MetaPicture.ExifImport(_Picture.ExifObject)
                                            PNG.ConvertExifIPTC2XMP = temp
                                        Case Else
                                            ' When no XMP was chosen, an empty document with an
                                            ' XMP header is created here, so that converted Exif
                                            ' or IPTC still has a place to go.
                                            If cropXMP Is Nothing Then
                                                cropXMP = New XMP.Document With {.hasXMPHeader = True}
                                            End If
                                            Try
                                                cropXMP.SuspendEvents()
                                                Dim CV As XMP.ConvertFromTiff = New XMP.ConvertFromTiff(_Picture.ExifObject, cropXMP.DataBase)
                                                CV.Import(False, False, True)
                                            Finally
                                                cropXMP.ResumeEvents()
                                            End Try
                                    End Select
                                End If
                                If MetaPicture.HasExif Then
                                    Dim fExif As Tiff = MetaPicture.ExifObject
                                    Dim ifdx As IFD = fExif.GetIFDByDef(IFDPos.ExifIFD)
                                    If ifdx IsNot Nothing Then
                                        ifdx.TagDelete(ExifTag.SubjectArea)
                                    End If
                                    fExif.Page(0).Tag(ExifTag.Orientation).Value = 1
                                    ' PNG offers no Exif thumbnail option, so the first Exif page
                                    ' is deleted only when the block has more than one page. A
                                    ' single-page block is kept.
                                    If fExif.Pages > 1 Then
                                        fExif.Page(0).PageDelete()
                                    End If
                                End If
                                If fSaveFormat.chkPNGIPTC.Checked Then
                                    ' As with Exif, combo index 0 embeds the IPTC data and any
                                    ' other index converts it into cropXMP. The keyword handling
                                    ' is the same in both cases.
                                    Select Case CType(fSaveFormat.cmbPNGFormatIPTC, System.Windows.Forms.ComboBox).SelectedIndex
                                        Case 0
                                            If iptagnames.Count > 0 Then
                                                Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                                For n As Integer = 0 To iptagnames.Count - 1
                                                    cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                                Next n
                                                Dim temp As Boolean = PNG.ConvertExifIPTC2XMP
                                                PNG.ConvertExifIPTC2XMP = False
                                                MetaPicture.IPTCData = cropIPTC.Data
                                                PNG.ConvertExifIPTC2XMP = temp
                                                cropIPTC = Nothing
                                            Else
                                                MetaPicture.IPTCData = pIPTC.Data
                                            End If
                                        Case Else
                                            If cropXMP Is Nothing Then
                                                cropXMP = New XMP.Document With {.hasXMPHeader = True}
                                            End If
                                            Try
                                                cropXMP.SuspendEvents()
                                                ' With labels, a per-crop IPTC containing this
                                                ' region's keywords is converted into XMP. Without
                                                ' labels, the shared base pIPTC is converted
                                                ' directly.
                                                If iptagnames.Count > 0 Then
                                                    Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                                    For n As Integer = 0 To iptagnames.Count - 1
                                                        cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                                    Next n
                                                    Dim CV As XMP.ConvertFromIPTC = New XMP.ConvertFromIPTC(cropIPTC, cropXMP.DataBase)
                                                    CV.Import(False, False, True)
                                                    cropIPTC = Nothing
                                                Else
                                                    Dim CV As XMP.ConvertFromIPTC = New XMP.ConvertFromIPTC(pIPTC, cropXMP.DataBase)
                                                    CV.Import(False, False, True)
                                                End If
                                            Finally
                                                cropXMP.ResumeEvents()
                                            End Try
                                    End Select
                                End If
                                ' cropXMP is non-Nothing if the XMP option or either conversion
                                ' path was used. BuildXMP is assigned directly here, without the
                                ' Binary wrapper that the other formats use.
                                If cropXMP IsNot Nothing Then
                                    MetaPicture.XMPData = cropXMP.BuildXMP(XMP.Optimize.Default)
                                End If
                                Dim pic = New RenraRia.Picture.Picture(CType(MetaPicture, RenraRia.Picture.MetaPicture), RenraRia.Picture.Type.PNG)
                                If pic.SaveWithXMP(targetImageFile) Then counter += 1
                            Case 3
                                targetImageFile &= ".webp"
                                Dim MetaPicture As WebP = Nothing
                                ' Both WebP modes take the quality value as a Single, and the last
                                ' argument selects lossless. An unknown index skips the figure.
                                Select Case CType(fSaveFormat.cmbWebPCompression, System.Windows.Forms.ComboBox).SelectedIndex
                                    Case 0 'WEBP_LOSSY
                                        MetaPicture = New WebP(CType(targetbmp, Bitmap), CType(fSaveFormat.numWebPQuality.Value, Single), False)
                                    Case 1 'WEBP_LOSSLESS
                                        MetaPicture = New WebP(CType(targetbmp, Bitmap), CType(fSaveFormat.numWebPQuality.Value, Single), True)
                                End Select
                                If MetaPicture Is Nothing Then Continue For
                                ' The WebP branch runs the same SubjectArea and Orientation
                                ' cleanup as the others, then always deletes the first Exif page.
                                If fSaveFormat.chkWebPExif.Checked Then MetaPicture.ExifImport(_Picture.ExifObject)
                                If MetaPicture.HasExif Then
                                    Dim fExif As Tiff = MetaPicture.ExifObject
                                    Dim ifdx As IFD = fExif.GetIFDByDef(IFDPos.ExifIFD)
                                    If ifdx IsNot Nothing Then
                                        ifdx.TagDelete(ExifTag.SubjectArea)
                                    End If
                                    fExif.Page(0).Tag(ExifTag.Orientation).Value = 1
                                    fExif.Page(0).PageDelete() ' webP keine Thumbnails
                                End If
                                ' The IPTC rule here is the same as for JPEG: the base data is
                                ' used as it is when this crop has no labels, and a copy with the
                                ' region's keywords added is used otherwise.
                                If fSaveFormat.chkWebPIPTC.Checked Then
                                    If iptagnames.Count > 0 Then
                                        Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                        For n As Integer = 0 To iptagnames.Count - 1
                                            cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                        Next n
                                        MetaPicture.IPTCData = cropIPTC.Data
                                        cropIPTC = Nothing
                                    Else
                                        MetaPicture.IPTCData = pIPTC.Data
                                    End If
                                End If
                                If fSaveFormat.chkWebPXMP.Checked Then
                                    Dim cropXMP As XMP.Document = _Picture.XMPDocument.CloneMe
                                    Dim MP As XMP.ConvertFromMP = New XMP.ConvertFromMP(Nothing, cropXMP.DataBase, 0, 0) : MP.Delete(False)
                                    Dim MWG As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Nothing, cropXMP.DataBase) : MWG.Delete(False)
                                    MP = Nothing : MWG = Nothing
                                    MetaPicture.XMPData = New Binary(cropXMP.BuildXMP(XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
                                End If
                                Dim pic = New RenraRia.Picture.Picture(CType(MetaPicture, RenraRia.Picture.MetaPicture), RenraRia.Picture.Type.WEBP)
                                If pic.SaveWithXMP(targetImageFile) Then counter += 1
                            Case 4
                                targetImageFile &= ".wdp"
                                Dim MetaPicture As JPEGXR = Nothing
                                ' Index 0 uses a fixed quality of 95.0 with 4:4:4 subsampling.
                                ' Indexes 1 to 4 use the numeric quality with 4:4:4, 4:2:2, 4:2:0
                                ' and 4:4:0 subsampling in turn. The transparency checkbox is
                                ' passed through in every case.
                                Select Case CType(fSaveFormat.cmbJXRCompression, System.Windows.Forms.ComboBox).SelectedIndex
                                    Case 0 'WindowsMedia
                                        MetaPicture = New JPEGXR(CType(targetbmp, Bitmap), 95.0F, SubSampling.Sampling_4_4_4, True, CType(fSaveFormat.chkJXRTransparency.Checked, Boolean))
                                    Case 1 'High quality
                                        MetaPicture = New JPEGXR(CType(targetbmp, Bitmap), CType(fSaveFormat.numJXRQuality.Value, Single), SubSampling.Sampling_4_4_4, True, CType(fSaveFormat.chkJXRTransparency.Checked, Boolean))
                                    Case 2 'High quality
                                        MetaPicture = New JPEGXR(CType(targetbmp, Bitmap), CType(fSaveFormat.numJXRQuality.Value, Single), SubSampling.Sampling_4_2_2, True, CType(fSaveFormat.chkJXRTransparency.Checked, Boolean))
                                    Case 3 'High quality
                                        MetaPicture = New JPEGXR(CType(targetbmp, Bitmap), CType(fSaveFormat.numJXRQuality.Value, Single), SubSampling.Sampling_4_2_0, True, CType(fSaveFormat.chkJXRTransparency.Checked, Boolean))
                                    Case 4 'High quality
                                        MetaPicture = New JPEGXR(CType(targetbmp, Bitmap), CType(fSaveFormat.numJXRQuality.Value, Single), SubSampling.Sampling_4_4_0, True, CType(fSaveFormat.chkJXRTransparency.Checked, Boolean))
                                    Case Else
                                        Exit Sub
                                End Select
                                If fSaveFormat.chkJXRExif.Checked Then MetaPicture.ExifImport(_Picture.ExifObject)
                                ' For JPEG XR the orientation is reset through the picture's
                                ' Orientation property instead of the Exif tag. Only SubjectArea
                                ' is then removed from the Exif IFD.
                                MetaPicture.Orientation = TiffOrientation.Normal
                                If MetaPicture.ExifExists Then
                                    Dim fExif As Tiff = MetaPicture.ExifObject
                                    Dim ifdx As IFD = fExif.GetIFDByDef(IFDPos.ExifIFD)
                                    If ifdx IsNot Nothing Then
                                        ifdx.TagDelete(ExifTag.SubjectArea)
                                    End If
                                End If
                                If fSaveFormat.chkJXRThumbnail.Checked Then
                                    MetaPicture.ThumbnailCreate(ThumbType.JXR, JPEG.ThumbCreate.Allways)
                                End If
                                If fSaveFormat.chkJXRIPTC.Checked Then
                                    If iptagnames.Count > 0 Then
                                        Dim cropIPTC As New IPTC(pIPTC.Data, _Sequences)
                                        For n As Integer = 0 To iptagnames.Count - 1
                                            cropIPTC.TagAdd(IPTCApplicationTag.Keywords, iptagnames(n))
                                        Next n
                                        MetaPicture.IPTCData = cropIPTC.Data
                                        cropIPTC = Nothing
                                    Else
                                        MetaPicture.IPTCData = pIPTC.Data
                                    End If
                                End If
                                ' The JPEG XR branch builds its XMP the same way as the JPEG, TIFF
                                ' and WebP branches: the clone is stripped of what ConvertFromMP
                                ' and ConvertFromMWG delete, then serialised and wrapped in a
                                ' Binary.
                                If fSaveFormat.chkJXRXMP.Checked Then
                                    Dim cropXMP As XMP.Document = _Picture.XMPDocument.CloneMe
                                    Dim MP As XMP.ConvertFromMP = New XMP.ConvertFromMP(Nothing, cropXMP.DataBase, 0, 0) : MP.Delete(False)
                                    Dim MWG As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Nothing, cropXMP.DataBase) : MWG.Delete(False)
                                    MP = Nothing : MWG = Nothing
                                    MetaPicture.XMPData = New Binary(cropXMP.BuildXMP(XMP.Optimize.Default), Nothing, "", BinaryCharSet.Default, -1)
                                End If
                                Dim pic = New RenraRia.Picture.Picture(CType(MetaPicture, RenraRia.Picture.MetaPicture), RenraRia.Picture.Type.JPEGXR)
                                If pic.SaveWithXMP(targetImageFile) Then counter += 1
                        End Select
                    Next i
                ' Any result other than OK from the format dialog ends the method without asking
                ' for a folder or writing any file.
                Case Else
                    ' Nix
            End Select
        End Using
    End Sub

#End Region

End Class
