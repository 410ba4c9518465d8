Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile.CMS
Imports RenraRia.Picture.XMP

Partial Public Class dlgPictureSaveFormat
    Inherits Form
    Implements ILocalizationResource

    'Resourcen

    'Lokale Variablen
    Protected _CropRectangles As List(Of Rectangle)
    ''' <summary>
    ''' _NewTags are added to the Exif IFD of the written Exif data, creating that IFD if needed.
    ''' _CropRectangles are applied in list order to the size and region information in Exif and
    ''' XMP.
    ''' </summary>
    Protected _NewTags() As IFDTag

    'Steuerelemente

    Public Function SavePNG(Optional ByVal SourcePicture As Picture = Nothing, Optional ByVal TargetFile As FileInfo = Nothing, Optional ByVal Scale As Boolean = True) As Boolean
        ' Saves as PNG or, for a 3D source with format pns, as a stereo picture, and returns False
        ' when refused. The bitmap is built as in SavePCX. Exif and IPTC are then copied as they
        ' are or converted into an XMP document, crop and orientation adjustments are applied to
        ' the metadata, and DPI and optionally the ICC profile are copied before saving.
        Dim mFormat As String
        Dim mOrientation As TiffOrientation
        Dim mPngPicture As Bitmap = Nothing
        Dim mPngMask As Bitmap = Nothing
        Dim mPngMeta As Picture
        Dim mPng As PNG
        Dim W, H As Integer
        Dim mParseInfoExif As Boolean
        Dim mXmpBin As Binary
        Dim mScaledData As CMSBitmapData
        Dim mCropSize As Size

        'Dateiformat ermitteln
        mFormat = _NewExtension
        ' The _NewExtension override takes precedence; otherwise the target file's lowercased
        ' extension is used. Only the value pns selects the 3D path below.
        If String.IsNullOrWhiteSpace(mFormat) Then
            mFormat = TargetFile.Extension.ToLower
        End If

        'Bild und Bitmap-Daten vorhanden?
        If SourcePicture Is Nothing Then SourcePicture = _Picture
        ' With both the argument and _Picture missing, saving continues only from _BitmapData.
        If SourcePicture Is Nothing AndAlso _BitmapData Is Nothing Then Return False

        'FileSystem-Info
        If TargetFile Is Nothing Then
            If String.IsNullOrWhiteSpace(_FileName) Then Return False
            TargetFile = New IOFileInfo(_FileName)
        End If

        'Bild auf aktuelle Bitmap-Daten ausrichten
        If _BitmapData IsNot Nothing Then

            'Neue Größe in den Eigenschaften prüfen
            W = _BitmapData.Width
            ' W and H hold the size before scaling and serve below as the starting size for
            ' cropping and rescaling the Exif data.
            H = _BitmapData.Height
            If Scale AndAlso W <> CInt(numWidth.Value) Then

                'Daten skalieren und in ein Bitmap umwandeln
                mScaledData = _BitmapData.ScaledClientData(Rectangle.Empty, New Size(CInt(numWidth.Value), CInt(numHeight.Value)))
                ' The scaled copy is disposed in Finally, even if conversion throws. If
                ' ConvertBitmap returns Nothing, the raw conversion is used instead.
                Try
                    mPngPicture = ConvertBitmap((mScaledData))
                    If mPngPicture Is Nothing Then mPngPicture = mScaledData.toBitmap

                Finally
                    If mScaledData IsNot Nothing Then mScaledData.Dispose()
                End Try

            Else

                'Daten in ein Bitmap umwandeln
                mPngPicture = ConvertBitmap(_BitmapData)
                If mPngPicture Is Nothing Then mPngPicture = _BitmapData.toBitmap

            End If

        Else

            'Bild selbst ausrichten
            W = SourcePicture.Width
            H = SourcePicture.Height
            If Scale Then
                ' Besides the bitmap, these helpers return a mask, which only the 3D path uses.
                If Not ScaleBitmap(SourcePicture, mPngPicture, mPngMask, chkPNGTransparency.Checked) Then Return False
            Else
                If Not SplitImage(SourcePicture, mPngPicture, mPngMask) Then Return False
            End If
        End If
        If mPngPicture Is Nothing Then Return False

        'Unterstützte Farbtiefe testen
        If Not PNG.SupportedPixelFormats.Contains(mPngPicture.PixelFormat) Then
            Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), vbNullString), "Error", eIcon.Information, eButton.Ok, eButton.None, "")
            Return False
        End If

        'Exif-Orientierung ausrichten
        If SourcePicture IsNot Nothing Then mOrientation = SourcePicture.Orientation
        If SourcePicture IsNot Nothing AndAlso SourcePicture.Is3D AndAlso mFormat = "pns" Then
            ' The stereo picture is built from the bitmap and its mask. Every other case wraps a
            ' PNG object, and a failed Init is reported the same way as an unsupported pixel
            ' format.
            mPngMeta = Picture.Create3DPicture(mPngPicture, mPngMask, RenraRia.Picture.Type.PNS, -1, Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
        Else
            mPng = New PNG
            mPng.Picture = mPngPicture
            If Not mPng.Init() Then
                Message.Show(String.Format(_Resources(ResourceIndex.MsgPixelFormatNotSupported), vbNullString), "Error", eIcon.Information, eButton.Ok, eButton.None, "")
                Return False
            End If
            mPngMeta = New Picture(mPng, RenraRia.Picture.Type.PNG)
        End If

        'Metadaten übertragen
        Dim mXmp As Document = Nothing
        ' XMP comes from the embedded document through CloneMe, or else from the sidecar file read
        ' into a new document. Without the XMP checkbox, mXmp stays Nothing unless the Exif or
        ' IPTC conversion below creates one.
        If SourcePicture IsNot Nothing AndAlso chkPNGXMP.Checked Then
            If SourcePicture.HasXMP Then

                'XMP-Metadaten auslesen
                mXmp = SourcePicture.XMPDocument.CloneMe
            ElseIf SourcePicture.HasXMPSideCar Then

                'XMP-Metadaten aus der XMP-Sidecar-Datei
                Dim mXmpFileName As String = SourcePicture.XMPSideCarFileName
                mXmpBin = New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
                mXmpBin.ReadFile(mXmpFileName, -1)
                mXmp = New Document(mXmpBin)
                mXmp.SuspendEvents()
            End If
        End If

        'Falls nötig Exif-Daten konvertieren
        Dim mExifIptcLock = New Object
        If chkPNGExif.Checked Then

            Select Case cmbPNGFormatExif.SelectedIndex
                Case 0

                    'Exif übernehmen
                    SyncLock mExifIptcLock
                        ' The PNG-level ConvertExifIPTC2XMP switch is turned off while the Exif
                        ' import runs. Finally restores its earlier value, even on an exception.
                        mParseInfoExif = PNG.ConvertExifIPTC2XMP
                        Try
                            PNG.ConvertExifIPTC2XMP = False
                            If SourcePicture IsNot Nothing Then mPngMeta.ExifImport(SourcePicture.ExifObject)
                            Dim mTiff As Tiff = mPngMeta.ExifObject
                            If mTiff IsNot Nothing Then

                                'Rechtecke auf die Größe abstimmen
                                Dim mOldSize As Size
                                ' The starting size follows the Exif orientation: Rotate90 and
                                ' Rotate270 swap width and height, so a 4000x3000 bitmap starts as
                                ' 3000x4000. Each crop then takes the previous rectangle's size as
                                ' its old size, so after a 2000x1500 crop the next one starts from
                                ' 2000x1500. Any other orientation value leaves the size empty.
                                If _CropRectangles.Count > 0 Then
                                    Select Case mTiff.Orientation
                                        Case TiffOrientation.Normal
                                            mOldSize = New Size(W, H)
                                        Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
                                            mOldSize = New Size(H, W)
                                        Case TiffOrientation.Rotate180
                                            mOldSize = New Size(W, H)
                                    End Select
                                End If
                                For I As Integer = 0 To _CropRectangles.Count - 1
                                    Picture.CropExifInfo(mTiff, mOldSize, _CropRectangles(I))
                                    mOldSize = _CropRectangles(I).Size
                                Next

                                'Orientierung anpassen
                                Select Case mPngMeta.Orientation
                                    Case TiffOrientation.Rotate90
                                        Picture.ScaleExifInfo(mTiff, New Size(H, W), New Size(mPngPicture.Width, mPngPicture.Height))
                                    Case TiffOrientation.Rotate270
                                        Picture.ScaleExifInfo(mTiff, New Size(H, W), New Size(mPngPicture.Width, mPngPicture.Height))
                                    Case TiffOrientation.Rotate180
                                        Picture.ScaleExifInfo(mTiff, New Size(W, H), New Size(mPngPicture.Width, mPngPicture.Height))
                                End Select

                                'Neue Tags hinzufügen
                                If _NewTags IsNot Nothing AndAlso _NewTags.Length > 0 Then

                                    'Tags setzen
                                    With mTiff
                                        ' The Exif IFD is created first when missing, so the new
                                        ' tags have somewhere to go.
                                        If Not .ExifExists Then .ExifCreate()
                                        With .GetIFDByDef(IFDPos.ExifIFD)
                                            For I As Integer = 0 To _NewTags.Length - 1
                                                .TagAdd(_NewTags(I))
                                            Next
                                        End With
                                    End With
                                End If

                                'Orientierung auf Normal setzen
                                mTiff.Orientation = TiffOrientation.Normal
                            End If

                        Finally
                            PNG.ConvertExifIPTC2XMP = mParseInfoExif
                        End Try
                    End SyncLock

                Case Else

                    'Exif -> XMP
                    If mXmp Is Nothing Then
                        mXmp = New Document
                        mXmp.SuspendEvents()
                    End If
                    ' A fresh Tiff is filled from the source Exif. The tags that describe the
                    ' raster layout of the original image are then removed before conversion.
                    Dim mExifTiff As Tiff = New Tiff
                    If SourcePicture IsNot Nothing Then mExifTiff.ImportLazyTags(SourcePicture.ExifObject)

                    'Bildbezogene Tags entfernen
                    With mExifTiff.Page(0)
                        .TagDelete(ExifTag.TileByteCounts)
                        .TagDelete(ExifTag.StripByteCounts)
                        .TagDelete(ExifTag.StripOffsets)
                        .TagDelete(ExifTag.TileOffsets)
                        .TagDelete(ExifTag.RowsPerStrip)
                        .TagDelete(ExifTag.CellLength)
                        .TagDelete(ExifTag.CellWidth)
                        .TagDelete(ExifTag.ImageLength)
                        .TagDelete(ExifTag.ImageWidth)
                        .TagDelete(ExifTag.SampleFormat)
                        .TagDelete(ExifTag.SamplesPerPixel)
                        .TagDelete(ExifTag.PlanarConfiguration)
                    End With

                    'Rechtecke auf die Größe abstimmen
                    Dim mOldSize1 As Size
                    ' Same crop chaining as in the copy path: the starting size depends on
                    ' orientation, and each rectangle's size feeds the next crop.
                    If _CropRectangles.Count > 0 Then
                        Select Case mExifTiff.Orientation
                            Case TiffOrientation.Normal
                                mOldSize1 = New Size(W, H)
                            Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
                                mOldSize1 = New Size(H, W)
                            Case TiffOrientation.Rotate180
                                mOldSize1 = New Size(W, H)
                        End Select
                        For I As Integer = 0 To _CropRectangles.Count - 1
                            Picture.CropExifInfo(mExifTiff, mOldSize1, _CropRectangles(I))
                            mOldSize1 = _CropRectangles(I).Size
                        Next
                    End If
                    Dim mOldSize2 As Size
                    If _CropRectangles.Count > 0 Then
                        Select Case mExifTiff.Orientation
                            Case TiffOrientation.Normal
                                mOldSize2 = New Size(W, H)
                            Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
                                mOldSize2 = New Size(H, W)
                            Case TiffOrientation.Rotate180
                                mOldSize2 = New Size(W, H)
                        End Select
                        For I As Integer = 0 To _CropRectangles.Count - 1
                            Picture.CropExifInfo(mExifTiff, mOldSize2, _CropRectangles(I))
                            mOldSize2 = _CropRectangles(I).Size
                        Next
                    End If

                    'Orientierung anpassen
                    Select Case mExifTiff.Orientation
                        ' As in the copy path, only the rotations rescale from the unscaled size
                        ' to the final bitmap size before the orientation is set to Normal.
                        Case TiffOrientation.Rotate90
                            Picture.ScaleExifInfo(mExifTiff, New Size(H, W), New Size(mPngPicture.Width, mPngPicture.Height))
                        Case TiffOrientation.Rotate270
                            Picture.ScaleExifInfo(mExifTiff, New Size(H, W), New Size(mPngPicture.Width, mPngPicture.Height))
                        Case TiffOrientation.Rotate180
                            Picture.ScaleExifInfo(mExifTiff, New Size(W, H), New Size(mPngPicture.Width, mPngPicture.Height))
                    End Select
                    mExifTiff.Orientation = TiffOrientation.Normal

                    'Neue Tags hinzufügen
                    If _NewTags IsNot Nothing AndAlso _NewTags.Length > 0 Then
                        With mExifTiff.ExifObject
                            If Not .ExifExists Then .ExifCreate()
                            With .GetIFDByDef(IFDPos.ExifIFD)
                                For I As Integer = 0 To _NewTags.Length - 1
                                    .TagAdd(_NewTags(I))
                                Next
                            End With
                        End With
                    End If

                    ' The prepared Tiff tags are written into the XMP document's database.
                    With New ConvertFromTiff(mExifTiff, mXmp.DataBase)
                        .Import(False, True, True)
                    End With
            End Select
        End If

        'Falls nötig IPTC-Daten konvertieren
        If chkPNGIPTC.Checked AndAlso SourcePicture IsNot Nothing Then
            ' Index 0 assigns the source IPTC object directly, with the same switch handling as
            ' Exif. Any other index converts it into XMP, creating the document if needed.
            Select Case cmbPNGFormatIPTC.SelectedIndex
                Case 0

                    'IPTC übernehmen
                    SyncLock mExifIptcLock
                        mParseInfoExif = PNG.ConvertExifIPTC2XMP
                        Try
                            PNG.ConvertExifIPTC2XMP = False
                            mPngMeta.IPTCObject = SourcePicture.IPTCObject

                        Finally
                            PNG.ConvertExifIPTC2XMP = mParseInfoExif
                        End Try
                    End SyncLock

                Case Else

                    'IPTC -> XMP
                    If mXmp Is Nothing Then
                        mXmp = New Document
                        mXmp.SuspendEvents()
                    End If
                    With New ConvertFromIPTC(New IPTC(SourcePicture.IPTCObject, Nothing), mXmp.DataBase)
                        .Import(False, True, True)
                    End With
            End Select
        End If

        'Bild auf XMP-Infos überprüfen
        If SourcePicture IsNot Nothing AndAlso mXmp IsNot Nothing Then

            'XMP-Orientierung anpassen
            Select Case mOrientation
                ' Case Is > Normal matches every orientation value above Normal, but only the
                ' three rotations change the XMP data.
                Case Is > TiffOrientation.Normal

                    'XMP-Daten rotieren
                    Dim mXmpDB As System.Xml.XmlDocument = mXmp.DataBase
                    Dim mOK As Boolean = False
                    Select Case SourcePicture.Orientation
                        Case TiffOrientation.Rotate90
                            mOK = Picture.RotateXMPInfo(mXmpDB, TiffOrientation.Rotate90)
                        Case TiffOrientation.Rotate270
                            mOK = Picture.RotateXMPInfo(mXmpDB, TiffOrientation.Rotate270)
                        Case TiffOrientation.Rotate180
                            mOK = Picture.RotateXMPInfo(mXmpDB, TiffOrientation.Rotate180)
                    End Select

            End Select

            'XMP-Cropinfo anpassen
            If _CropRectangles.Count > 0 Then
                If mXmp Is Nothing Then mXmp = SourcePicture.XMPDocument
                If mXmp IsNot Nothing Then
                    ' The crop size here stays at the unscaled W by H for every rectangle, while
                    ' the Exif path carries each rectangle's size forward.
                    mCropSize = New Size(W, H)
                    For I As Integer = 0 To _CropRectangles.Count - 1
                        Picture.CropXMPInfo(mXmp.DataBase, mCropSize, _CropRectangles(I))
                    Next
                End If
            End If

            'XMP-Daten speichern
            mPngMeta.XMPDocument = mXmp
        End If
        ' DPI and the ICC profile come only from a source picture. The profile is copied only when
        ' the source has one and the copy box is checked.
        If SourcePicture IsNot Nothing Then mPngMeta.DPI = SourcePicture.DPI

        'ICC-Profil speichern?
        If SourcePicture IsNot Nothing AndAlso SourcePicture.HasICC AndAlso chkICCCopy.Checked Then mPngMeta.ICCObject = SourcePicture.ICCObject

        'Bild speichern
        Try
            ' The save result is returned, and mPngMeta is disposed in Finally whether Save
            ' succeeds or throws.
            Return mPngMeta.Save(TargetFile)
        Finally

            'Objekte freigeben
            mPngMeta.Dispose()
        End Try
    End Function

End Class
