Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.Routinen.Drawing
Imports RenraRia.Types

Partial Public Class frmStereo
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Membervariablen"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Saves the current stereo result in the format chosen in a save dialog. Filter entries 1 to 6
    ''' build a stereo file from the left and right sources or the displayed halves. Entries 7 to 10
    ''' write the flat image shown in img3DView. Every failure reports through _Resources(11),
    ''' formatted with the chosen path. The wait cursor stays on while the file is built and is
    ''' always reset.
    ''' </summary>
    Private Sub btnSave3D_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave3D.Click
        ' Nothing is saved without a rendered 3D view, even for the stereo formats that read only
        ' the side images.
        If img3DView.Image Is Nothing Then Exit Sub

        ' The suggested name comes from the left source's path without its extension, so
        ' "C:\Pics\beach_3D.jpg" becomes "C:\Pics\beach_3D" before the suffix handling below.
        Dim fileName As String = Nothing
        If _LeftImage IsNot Nothing Then
            fileName = Path.Combine(Path.GetDirectoryName(_LeftImage.FileName), Path.GetFileNameWithoutExtension(_LeftImage.FileName))
        End If
        ' With no left source, or with a path that produced no name, the user's pictures folder
        ' path is used as the starting point.
        If String.IsNullOrEmpty(fileName) Then
            fileName = Path.Combine(RenraRia.Path.GetSpecialFolderPath(RenraRia.Path.SpecialFolderNames.MyPictures), "")
        End If
        ' Both five-character suffixes are stripped as often as they repeat, so a name can't keep
        ' piling them up across successive saves.
        Do While fileName.EndsWith("Zķɇ͝ѓ") OrElse fileName.EndsWith("Zķɇ͝э")
            fileName = fileName.Substring(0, fileName.Length - 5)
        Loop
        ' Every trailing "_3D" is removed before one is appended, so "beach_3D_3D" and "beach"
        ' both end up as "beach_3D". Saving a result again never lengthens the name.
        Do While fileName.EndsWith("_3D")
            fileName = fileName.Substring(0, fileName.Length - 3)
        Loop
        fileName &= "_3D"

        Using dlg As New SaveFileDialog()
            With dlg
                .Title = _Resources(10)
                .FileName = fileName
                ' When no view, or a view index of 7 or more, is selected, only the first six
                ' filter entries are joined into the dialog filter. The flat-image formats
                ' (entries 7 to 10) are offered only for view indices 0 to 6.
                If ((Me.cmb3DView.SelectedIndex < 0) OrElse (Me.cmb3DView.SelectedIndex >= 7)) Then
                    .Filter = String.Join("|", _3DFilter, 0, 6)
                Else
                    .Filter = String.Join("|", _3DFilter)
                End If
                .FilterIndex = 1
                ' The default extension is the last three characters of the first filter entry, so
                ' an entry ending in "*.mpo" gives "mpo". Each entry must therefore end in a
                ' three-letter pattern.
                .DefaultExt = _3DFilter(.FilterIndex - 1).Substring(_3DFilter(.FilterIndex - 1).Length - 3, 3)
                .DereferenceLinks = True
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .CheckPathExists = True
                ' The initial folder is taken from the suggested name, so the dialog opens beside
                ' the left source when one exists.
                .InitialDirectory = Path.GetDirectoryName(fileName)
                .OverwritePrompt = True
                .RestoreDirectory = True
                .SupportMultiDottedExtensions = True
                .ValidateNames = True

                ' Only OK leads to a save; a cancelled dialog leaves everything unchanged.
                Select Case .ShowDialog(Me)

                    Case System.Windows.Forms.DialogResult.OK

                        Try
                            ' The wait cursor is switched on inside the Try, so the Finally below
                            ' switches it off even when an exception other than Exception3D
                            ' escapes a branch.
                            Me.ThreadSaveUseWaitCursor(True)

                            ' FilterIndex is 1-based and follows the order of _3DFilter; the Case
                            ' numbers below must stay in step with that array.
                            Select Case .FilterIndex
                                Case 1 '' MPO
                                    Dim leftJpeg As JPEG
                                    ' Original compressed data is reused only when recompression
                                    ' isn't requested and the pair hasn't been edited (_Dirty).
                                    ' Otherwise the displayed image is re-encoded with the quality
                                    ' from numQuality.
                                    If Not (chkJPEGNewCompress.Checked OrElse _Dirty) Then
                                        Select Case _LeftImage.ImageType
                                            Case RenraRia.Picture.Type.JPEG
                                                ' In side-by-side mode the left picture box holds
                                                ' only one half of the source, so that half is
                                                ' re-encoded. The source's Exif, IPTC and XMP are
                                                ' copied onto it, and a fresh Exif thumbnail is made
                                                ' to match the new pixels.
                                                If (btnSideBySide.Checked) Then
                                                    leftJpeg = New JPEG(imgLeft.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                                    leftJpeg.ExifImport(_LeftImage.ExifObject)
                                                    leftJpeg.IPTCData = _LeftImage.IPTCObject
                                                    leftJpeg.XMPData = _LeftImage.XMPDataEx
                                                    If (leftJpeg.HasExif) Then
                                                        leftJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                    End If
                                                Else
                                                    ' A plain JPEG source is copied byte for byte,
                                                    ' keeping its original compression. ClearAll3DData
                                                    ' then removes any existing stereo information
                                                    ' before the new MPO pair is built.
                                                    Dim source As JPEG = _LeftImage.SourceClass()
                                                    leftJpeg = New JPEG(source.Data())
                                                    leftJpeg.ClearAll3DData()
                                                End If

                                            Case RenraRia.Picture.Type.MPO
                                                ' A page number of -1 means no page was chosen yet
                                                ' (the delete handlers set it). Page 0 is then used,
                                                ' and the choice is written back to the field.
                                                If (_LeftImageNr = -1) Then

                                                    _LeftImageNr = 0
                                                End If
                                                ' The chosen page of a multi-picture source becomes
                                                ' a standalone JPEG with its stereo data cleared.
                                                Dim source As JPEG = _LeftImage.SourceClass()
                                                Dim page As JPEG = source.Page(_LeftImageNr)
                                                leftJpeg = New JPEG(page.Data())
                                                leftJpeg.ClearAll3DData()

                                            ' Source types other than JPEG and MPO have no
                                            ' reusable JPEG stream, so the displayed image is
                                            ' always encoded.
                                            Case Else
                                                leftJpeg = New JPEG(imgLeft.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                                leftJpeg.ExifImport(_LeftImage.ExifObject)
                                                leftJpeg.IPTCData = _LeftImage.IPTCObject
                                                leftJpeg.XMPData = _LeftImage.XMPDataEx
                                                If (leftJpeg.HasExif) Then
                                                    leftJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                End If

                                        End Select
                                    Else
                                        ' Recompression or unsaved edits force a re-encode with
                                        ' quality from numQuality and 4:4:4 subsampling, carrying
                                        ' over the source's metadata.
                                        leftJpeg = New JPEG(imgLeft.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                        leftJpeg.ExifImport(_LeftImage.ExifObject)
                                        leftJpeg.IPTCData = _LeftImage.IPTCObject
                                        leftJpeg.XMPData = _LeftImage.XMPDataEx
                                        If (leftJpeg.HasExif) Then
                                            leftJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                        End If
                                    End If

                                    ' The right image is prepared like the left one. In the
                                    ' re-encoded paths only its Exif is imported, because IPTC and
                                    ' XMP are taken from the left image.
                                    Dim rightJpeg As JPEG
                                    If Not (chkJPEGNewCompress.Checked OrElse _Dirty) Then
                                        Select Case _RightImage.ImageType
                                            Case RenraRia.Picture.Type.JPEG
                                                ' Same side-by-side handling as the left image: the
                                                ' shown half is re-encoded and gets a new Exif
                                                ' thumbnail.
                                                If (btnSideBySide.Checked) Then
                                                    rightJpeg = New JPEG(imgRight.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                                    rightJpeg.ExifImport(_RightImage.ExifObject)
                                                    If (rightJpeg.HasExif) Then
                                                        rightJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                    End If
                                                Else
                                                    ' Reused right-hand data loses all APP3 marker
                                                    ' segments and its stereo data, and always gets a
                                                    ' fresh Exif thumbnail, before it becomes the second
                                                    ' picture of the MPO.
                                                    Dim source As JPEG = _RightImage.SourceClass()
                                                    rightJpeg = New JPEG(source.Data())
                                                    With rightJpeg
                                                        .MarkerDelete(JPEG_Marker.APP3, JPEG_Marker.Data, -1)
                                                        .ClearAll3DData()
                                                        .ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                    End With
                                                End If

                                            ' The right source's page is taken from _RightImageNr
                                            ' as it stands. Unlike the left side, -1 isn't mapped
                                            ' to page 0 here.
                                            Case RenraRia.Picture.Type.MPO
                                                Dim source As JPEG = _RightImage.SourceClass()
                                                Dim page As JPEG = source.Page(_RightImageNr)
                                                rightJpeg = New JPEG(page.Data())
                                                With rightJpeg
                                                    .MarkerDelete(JPEG_Marker.APP3, JPEG_Marker.Data, -1)
                                                    .ClearAll3DData()
                                                    .ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                End With

                                            Case Else
                                                ' Other source types are encoded from the right
                                                ' picture box with the same settings as the left
                                                ' side.
                                                rightJpeg = New JPEG(imgRight.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                                rightJpeg.ExifImport(_RightImage.ExifObject)
                                                If (rightJpeg.HasExif) Then
                                                    rightJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                                End If

                                        End Select
                                    Else
                                        rightJpeg = New JPEG(imgRight.Image, System.Convert.ToInt32(numQuality.Value), SubSampling.Sampling_4_4_4, False)
                                        rightJpeg.ExifImport(_RightImage.ExifObject)
                                        If (rightJpeg.HasExif) Then
                                            rightJpeg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                        End If
                                    End If
                                    Try
                                        ' The two prepared JPEGs are combined into an MPO. Quality
                                        ' -1 is passed because both halves are already compressed.
                                        ' The left and right angles and the distance come from the
                                        ' numeric fields as Bruch_INT and Bruch_UINT values.
                                        Dim mpoPicture As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(leftJpeg, rightJpeg, RenraRia.Picture.Type.MPO, -1, New Bruch_INT(System.Convert.ToDouble(Me.numLeftAngle.Value)), New Bruch_INT(System.Convert.ToDouble(Me.numRightAngle.Value)), New Bruch_UINT(System.Convert.ToDouble(Me.numDistance.Value)))
                                        mpoPicture.FileName = .FileName
                                        ' Save returns False for a write failure. Failures raised
                                        ' as Exception3D are caught below and shown with the
                                        ' exception text added.
                                        If (Not mpoPicture.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                Case 2 '' JPS
                                    Try
                                        Dim viewType As RenraRia.Picture.Picture.StereoViewType
                                        ' The orientation index decides which image is for the
                                        ' left eye and whether the halves are split vertically. No
                                        ' selection (-1) is treated like index 1. Any index
                                        ' outside 0 to 3 leaves the flags at their default of
                                        ' zero.
                                        Select Case Me.cmbOrientation.SelectedIndex
                                            Case 0
                                                viewType = RenraRia.Picture.Picture.StereoViewType.FirstImageLeftEye
                                            Case 1, -1
                                                viewType = RenraRia.Picture.Picture.StereoViewType.SecondImageLeftEye
                                            Case 2
                                                viewType = RenraRia.Picture.Picture.StereoViewType.FirstImageLeftEye Or RenraRia.Picture.Picture.StereoViewType.SplitVertical
                                            Case 3
                                                viewType = RenraRia.Picture.Picture.StereoViewType.SecondImageLeftEye Or RenraRia.Picture.Picture.StereoViewType.SplitVertical
                                        End Select
                                        ' HalfSize is added on top of the orientation bits as a
                                        ' separate flag.
                                        If (Me.chkHalfSize.Checked) Then
                                            viewType = viewType Or RenraRia.Picture.Picture.StereoViewType.HalfSize
                                        End If
                                        ' The Separation flag is set only for a positive gap. The
                                        ' same value is then passed as an integer width, so a gap
                                        ' of 0 sends neither the flag nor a width.
                                        If (Me.numSeparation.Value > Decimal.Zero) Then
                                            viewType = viewType Or RenraRia.Picture.Picture.StereoViewType.Separation
                                        End If
                                        ' A JPS is built from the displayed left and right images
                                        ' and encoded with the numQuality value. Angles and
                                        ' distance aren't used for this format.
                                        Dim pic As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(imgLeft.Image, imgRight.Image, RenraRia.Picture.Type.JPS, System.Convert.ToInt32(Me.numQuality.Value), Nothing, Nothing, Nothing, viewType, System.Convert.ToInt32(Me.numSeparation.Value))

                                        ' The thumbnail made by Create3DPicture is saved first,
                                        ' because importing the left source's Exif replaces the
                                        ' Exif object and would drop it.
                                        If (_LeftImage.HasExif()) Then
                                            Dim thumbnail As Binary = pic.ExifObject.Page(1).ThumbNail
                                            pic.ExifImport(_LeftImage.ExifObject)
                                            If (pic.HasExif()) Then
                                                Dim exifData As Tiff = pic.ExifObject
                                                ' If the imported Exif has only one page, a second
                                                ' one is added so the saved thumbnail has a Page(1)
                                                ' to go back into.
                                                If (exifData.Pages = 1) Then
                                                    exifData.Page(0).PageAdd("")
                                                End If
                                                exifData.Page(1).ThumbNail = thumbnail
                                            End If
                                        End If

                                        ' IPTC and XMP always come from the left source, whether
                                        ' or not it had Exif.
                                        pic.IPTCObject = _LeftImage.IPTCObject
                                        pic.XMPDocument = _LeftImage.XMPDocument
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If


                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                ' A side-by-side parallel JPEG is made from the two displayed
                                ' images at numQuality. No view flags, separation or metadata are
                                ' applied.
                                Case 3 '' JPEG im SBS Parallel
                                    Try
                                        Dim pic As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(imgLeft.Image, imgRight.Image, RenraRia.Picture.Type.JPEG3DSBSParallel, System.Convert.ToInt32(Me.numQuality.Value), Nothing, Nothing, Nothing, RenraRia.Picture.Picture.StereoViewType.Unknown, 0)
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                ' Same as the parallel case but with the HDTV side-by-side layout;
                                ' no metadata is copied.
                                Case 4 '' JPEG im SBS HDTV
                                    Try
                                        Dim pic As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(imgLeft.Image, imgRight.Image, RenraRia.Picture.Type.JPEG3DSBSHDTV, System.Convert.ToInt32(Me.numQuality.Value), Nothing, Nothing, Nothing, RenraRia.Picture.Picture.StereoViewType.Unknown, 0)
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                ' A PNS stereo file is made from the displayed images at
                                ' numQuality, with no view flags and no source metadata.
                                Case 5 '' PNS
                                    Try
                                        Dim pic As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(imgLeft.Image, imgRight.Image, RenraRia.Picture.Type.PNS, System.Convert.ToInt32(Me.numQuality.Value), Nothing, Nothing, Nothing, RenraRia.Picture.Picture.StereoViewType.Unknown, 0)
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                Case 6 '' SSI
                                    Try
                                        Dim viewType As RenraRia.Picture.Picture.StereoViewType
                                        ' Only orientation indices 0 and 1 are mapped here. Any
                                        ' other index, including none, leaves the view type at
                                        ' zero apart from an optional HalfSize.
                                        Select Case Me.cmbOrientation.SelectedIndex
                                            Case 0
                                                viewType = RenraRia.Picture.Picture.StereoViewType.FirstImageLeftEye
                                            Case 1
                                                viewType = RenraRia.Picture.Picture.StereoViewType.SecondImageLeftEye
                                        End Select
                                        If (Me.chkHalfSize.Checked) Then
                                            viewType = viewType Or RenraRia.Picture.Picture.StereoViewType.HalfSize
                                        End If
                                        ' SSI takes the angles and distance like the MPO case,
                                        ' plus the view type, with no separation.
                                        Dim pic As RenraRia.Picture.Picture = RenraRia.Picture.Picture.Create3DPicture(imgLeft.Image, imgRight.Image, RenraRia.Picture.Type.SSI, System.Convert.ToInt32(Me.numQuality.Value), New Bruch_INT(System.Convert.ToDouble(Me.numLeftAngle.Value)), New Bruch_INT(System.Convert.ToDouble(Me.numRightAngle.Value)), New Bruch_UINT(System.Convert.ToDouble(Me.numDistance.Value)), viewType, 0)
                                        ' Metadata comes from the left source if there is one,
                                        ' otherwise from the right, so a pair with only a right
                                        ' image still keeps that image's Exif, IPTC and XMP.
                                        If (_LeftImage IsNot Nothing) Then
                                            pic.ExifImport(_LeftImage.ExifObject)
                                            pic.IPTCObject = _LeftImage.IPTCObject
                                            pic.XMPDocument = _LeftImage.XMPDocument
                                        ElseIf (_RightImage IsNot Nothing) Then
                                            pic.ExifImport(_RightImage.ExifObject)
                                            pic.IPTCObject = _RightImage.IPTCObject
                                            pic.XMPDocument = _RightImage.XMPDocument
                                        End If
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    Catch ex As Exception3D
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11) & Environment.NewLine & ex.Message, .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                    Exit Select
                                ' The flat formats save the rendered 3D view, not the source
                                ' images.
                                Case 7 '' JPG
                                    If (Me.cmb3DView.SelectedIndex >= 11) Then
                                        Me.btnCrop.PerformClick()
                                    End If
                                    ' The JPEG is encoded at a fixed quality of 97 with 4:4:4
                                    ' subsampling. The numQuality setting doesn't apply to this
                                    ' branch.
                                    Dim pic As New RenraRia.Picture.Picture(New JPEG(img3DView.Image, 97, SubSampling.Sampling_4_4_4, False), RenraRia.Picture.Type.JPEG)
                                    If (_LeftImage IsNot Nothing) Then
                                        pic.ExifImport(_LeftImage.ExifObject)
                                        pic.IPTCObject = _LeftImage.IPTCObject
                                        pic.XMPDocument = _LeftImage.XMPDocument
                                    End If
                                    ' The thumbnail is created after the Exif import, so it shows
                                    ' the combined image rather than the thumbnail brought in with
                                    ' the left source's Exif.
                                    pic.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                    pic.FileName = .FileName
                                    If (Not pic.Save("")) Then
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End If
                                Case 9 '' TIFF
                                    If (Me.cmb3DView.SelectedIndex >= 11) Then
                                        Me.btnCrop.PerformClick()
                                    End If
                                    ' The view is first encoded as TIFF in memory by
                                    ' System.Drawing and then wrapped in the library's Tiff type.
                                    ' Only through that type can metadata be imported and a
                                    ' thumbnail added before saving.
                                    Using stream As New MemoryStream()
                                        img3DView.Image.Save(stream, System.Drawing.Imaging.ImageFormat.Tiff)
                                        Dim pic As New RenraRia.Picture.Picture(New Tiff(New Binary(stream.ToArray(), Nothing, "", BinaryCharSet.Default, -1), 42, "PŪɤͧ", True, Nothing, Nothing, Nothing), RenraRia.Picture.Type.TIFF)
                                        stream.Close()
                                        ' Metadata is copied only from the left source. Without
                                        ' one, the TIFF keeps just what the in-memory encoding
                                        ' produced.
                                        If (_LeftImage IsNot Nothing) Then
                                            pic.ExifImport(_LeftImage.ExifObject)
                                            pic.IPTCObject = _LeftImage.IPTCObject
                                            pic.XMPDocument = _LeftImage.XMPDocument
                                        End If
                                        pic.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
                                        pic.FileName = .FileName
                                        If (Not pic.Save("")) Then
                                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                        End If
                                    End Using
                                ' PNG is written directly through System.Drawing, so no Exif, IPTC
                                ' or XMP is added. Any exception, not only Exception3D, is turned
                                ' into the failure message.
                                Case 8 '' PNG
                                    If (Me.cmb3DView.SelectedIndex >= 11) Then
                                        Me.btnCrop.PerformClick()
                                    End If
                                    Try

                                        img3DView.Image.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)

                                    Catch
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End Try
                                ' PPM saves the pixels of the rendered view only; no source
                                ' metadata is copied.
                                Case 10 '' PPM
                                    If (Me.cmb3DView.SelectedIndex >= 11) Then
                                        Me.btnCrop.PerformClick()
                                    End If
                                    Dim ppmImage As New PPM()
                                    ppmImage.Picture = img3DView.Image
                                    Dim pic As New RenraRia.Picture.Picture(ppmImage, RenraRia.Picture.Type.PPM)
                                    pic.FileName = .FileName
                                    If (Not pic.Save("")) Then
                                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(11), .FileName), .Title, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                                    End If
                            End Select
                        Finally
                            ' The cursor is reset even when saving failed or threw, so the form is
                            ' never left in the waiting state.
                            Me.ThreadSaveUseWaitCursor(False)
                        End Try

                    ' A cancelled or closed dialog needs no action.
                    Case Else

                End Select

            End With
        End Using

    End Sub

    ''' <summary>
    ''' Removes the left image. Setting the page number back to -1 means a later MPO save starts
    ''' again at page 0. CaptionPicture refreshes the captions for the new state.
    ''' </summary>
    Private Sub btnLeftDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLeftDelete.Click
        imgLeft.Image = Nothing
        _LeftImage = Nothing
        _LeftImageNr = -1
        CaptionPicture()
    End Sub

    ''' <summary>
    ''' Removes the right image and resets its page number to -1, the same "no page chosen" value as
    ''' on the left, then refreshes the captions.
    ''' </summary>
    Private Sub btnRightDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRightDelete.Click
        imgRight.Image = Nothing
        _RightImage = Nothing
        _RightImageNr = -1
        CaptionPicture()
    End Sub

    ''' <summary>
    ''' Toggles the left box between its default zoom (-1.0 when unchecked) and a zoom factor kept
    ''' in _LeftZoomFaktor.
    ''' </summary>
    Private Sub btnLeftZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLeftZoom.Click
        Select Case Me.btnLeftZoom.Checked
            Case False
                Me.imgLeft.ZoomFactor = -1.0
            Case True
                ' The factor is read from the box only while the stored value is still -1.0. After
                ' the first check it is reused, so every later toggle returns to that same factor.
                ' For example, a first reading of 0.5 stays 0.5 afterwards.
                If _LeftZoomFaktor = -1.0 Then _LeftZoomFaktor = Me.imgLeft.GetZoomFactor()
                Me.imgLeft.ZoomFactor = Me._LeftZoomFaktor
        End Select
    End Sub

    ''' <summary>
    ''' Works like the left zoom toggle, with its own stored factor for the right box.
    ''' </summary>
    Private Sub btnRightZoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRightZoom.Click
        Select Case Me.btnRightZoom.Checked
            Case False
                imgRight.ZoomFactor = -1.0
            Case True
                ' The right box's current factor is captured only the first time, while the stored
                ' value is still -1.0, and reused for every later check.
                If (_RightZoomFaktor = -1.0) Then
                    _RightZoomFaktor = imgRight.GetZoomFactor()
                End If
                Me.imgRight.ZoomFactor = Me._RightZoomFaktor
        End Select
    End Sub
#End Region

End Class
