Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Media.Imaging
Imports RenraRia
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Picture.Filters
Imports RenraRia.Picture.TIFFTags
Imports RenraRia.Picture.ExifTags
Imports RenraRia.Types
Imports RenraRia.Picture.XMP
Imports Microsoft.WindowsAPICodePack.Taskbar

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Shows the picture as WPF BitmapSource (SetPicture with SupportBitmapSource). Set apart from SetPicture: a method
    ''' that names WPF types does not run at all where WPF is missing (Mono).
    ''' </summary>
    Private Function SetBitmapSource(ByVal NewPicture As RenraRia.Picture.Picture, ByRef _Changed As Boolean, ByRef _ActualSize As Size) As Boolean
        ' Reads page 0 from _Picture, not NewPicture, so the caller must assign _Picture first.
        ' _Changed is set before anything can throw, so the caller's Finally always pairs this
        ' BeginUpdate with an EndUpdate.
        Try
            ImageView.BeginUpdate()
            _Changed = True
            Dim _BitmapSource As BitmapSource = _Picture.BitmapSource(0)
            ' _ActualSize is returned ByRef; the caller falls back to it for the size label when
            ' ImageView.Image is Nothing.
            _ActualSize = New Size(_BitmapSource.PixelWidth, _BitmapSource.PixelHeight)
            ResizeView(_ActualSize, ResizeType.DiagonaleDefault)
            ImageView.BitmapSource = _BitmapSource
            Return True
        Catch ex As Exception
            ' On failure the error is shown, the window is hidden, and the False result makes the
            ' caller leave SetPicture.
            Message.Show(String.Format(_Resources(0), Environment.NewLine, ex.Message), NewPicture.FileName, eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Me.Hide()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the displayed picture. It picks a render path (WPF BitmapSource, GDI+ bitmap, file,
    ''' or 3D), fills the size label, rating, AF and face overlays and MWG regions, then rebuilds
    ''' the page or anaglyph list for the picture's format.
    ''' </summary>
    Public Sub SetPicture(ByVal NewPicture As RenraRia.Picture.Picture, Optional ByVal IsReadOnly As Boolean = False)
        ' Stopping the timer first keeps an autosave from running while the Exif and XMP
        ' references are swapped.
        SaveTimer.Stop()
        _RotateAngle = 0
        If Not _dlgMWGRegion Is Nothing Then
            If _dlgMWGRegion.Visible = True Then
                _dlgMWGRegion.SetRegion(Nothing)
            End If
        End If
        Dim _ActualSize As Size
        Dim _Changed As Boolean = False
        Try
            ' A 3D render thread still working on the previous picture is aborted before any state
            ' is replaced.
            If Not _ViewThread Is Nothing Then
                If _ViewThread.IsAlive = True Then _ViewThread.Abort()
            End If

            _ReadOnly = IsReadOnly

            ' For a missing, empty or unreadable picture the view is cleared and either "-" or
            ' just the file name is shown. The sub then exits through Finally, so the lines after
            ' End Try are not reached.
            If NewPicture Is Nothing OrElse NewPicture.ImageType = Type.[Nothing] OrElse NewPicture.ImageType = Type.IOError Then
                ImageView.Image = Nothing
                If NewPicture Is Nothing Then
                    staFile.Text = "-"
                    AppFunctions.StatusLine.Update()
                Else
                    staFile.Text = System.IO.Path.GetFileName(NewPicture.FileName)
                    AppFunctions.StatusLine.Update()
                End If
                _Exif = Nothing
                _XMP = Nothing

                tslSelection.Visible = False

                Rating.Visible = False
                _Picture = Nothing
                Me.Text = _Title
                Exit Sub
            End If
            _Picture = NewPicture
            _Exif = NewPicture.ExifObject
            ' XMP is kept when it is embedded or in a sidecar, and cleared otherwise, so regions
            ' from the previous picture are never imported.
            If NewPicture.HasXMP = True OrElse NewPicture.HasXMPSideCar = True Then _XMP = NewPicture.XMPDocument Else _XMP = Nothing

            Dim _Value As Image = Nothing
            Me.SuspendLayout()
            Dim Show3D As Boolean

            ' The GDI+ bitmap is decoded only when the BitmapSource path will not be taken; this
            ' condition is the exact complement of the one below.
            If _SupportBitmapSource = False OrElse (NewPicture.PreferredImageSupport() And SupportedFeatures.BitmapSource) = 0 Then
                _Value = NewPicture.Bitmap(0)
            End If

            Show3D = _Picture.Is3D

            If _SupportBitmapSource = True AndAlso (NewPicture.PreferredImageSupport() And SupportedFeatures.BitmapSource) <> 0 Then
                ' The order matters: BitmapSource first, then a file fallback when Bitmap(0) gave
                ' Nothing, then 3D, then the decoded bitmap. A 3D picture whose bitmap is Nothing
                ' is therefore loaded from its file first, and Show3D stays set.
                If Not SetBitmapSource(NewPicture, _Changed, _ActualSize) Then Exit Sub
            ElseIf _Value Is Nothing AndAlso String.IsNullOrEmpty(NewPicture.FileName) = False Then
                Try
                    _Value = Image.FromFile(NewPicture.FileName, True)
                    ImageView.BeginUpdate()
                    _Changed = True
                    ResizeView(_Value.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = _Value
                    _Value = Nothing
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(0), Environment.NewLine, ex.Message), NewPicture.FileName, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                    Me.Hide()
                    Exit Sub
                End Try
            ElseIf Show3D = True Then
                ' In this branch nothing is put into the view; a 3D picture is drawn by
                ' Thread3DSelectedIndexChanged at the end. A JPS marker with layout NotUsable or
                ' Anaglyph turns 3D off.
                If TypeOf NewPicture.SourceClass Is JPEG Then
                    Dim _JPEG As JPEG = NewPicture.SourceClass
                    If _JPEG.IsJPS = True Then
                        Dim _JPS As New JPEG.JPSMarker(_JPEG.JPSData)
                        Select Case _JPS.Layout
                            Case JPEG.JPSMarker.LayoutView.NotUsable, JPEG.JPSMarker.LayoutView.Anaglyph
                                Show3D = False
                        End Select
                    End If
                End If
            Else
                Try
                    ImageView.BeginUpdate()
                    _Changed = True
                    ResizeView(_Value.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = _Value
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(0), Environment.NewLine, ex.Message), NewPicture.FileName, eIcon.Exclamation, eButton.Ok, eButton.None, "")
                    Me.Hide()
                    Exit Sub
                End Try
            End If

            ' For flat pictures the size comes from the shown image, or from SetBitmapSource when
            ' ImageView.Image is Nothing.
            If Show3D = False Then
                If ImageView.Image Is Nothing = False Then
                    _ActualSize = New Size(ImageView.Image.Width, ImageView.Image.Height)
                End If

                ' The aspect ratio is reduced by FractionReduce. Denominators up to 10 are shown
                ' as a fraction and larger ones as a decimal: 6000×4000 reduces to 3/2, while
                ' 1366×768 reduces to 683/384 and is shown as Math.Round(1.7786, 2) = 1.78.
                Dim _Bruch As New Bruch_INT(_ActualSize.Width, _ActualSize.Height)
                _Bruch.FractionReduce()
                Dim _Value_Temp As String
                If _Bruch.Denominator >= 11 Then
                    _Value_Temp = Math.Round(_Bruch.ToDouble, 2).ToString
                Else
                    _Value_Temp = _Bruch.ToString(True)
                End If

                staSize.Text = String.Format(_Resources(1), _ActualSize.Width, _ActualSize.Height, Thumbnail.View.FormatPixelSize(_ActualSize.Width * _ActualSize.Height), _Value_Temp)
                ImageView_ZoomFactorChanged(False)
            End If

            ' The rating and the AF-data menu items are reset so values from the previous picture
            ' never carry over.
            Rating.Rating = 0
            mnuAFDataMirrorVertical.Enabled = False
            mnuAFDataRotate180Degrees.Enabled = False

            ' Without Exif the rating is hidden, but figures stay editable.
            If _Exif Is Nothing Then
                Rating.Visible = False
                tslSelection.Visible = True
                ImageView.WorkFigures = True
            Else
                Try
                    ' _AFDataIntern is True only while the menu checks below are set, and Finally
                    ' clears it on every exit.
                    _AFDataIntern = True
                    mnuAFDataMirrorVertical.Enabled = True
                    mnuAFDataRotate180Degrees.Enabled = True
                    mnuAFDataRotate180Degrees.Checked = False
                    Dim _INI As INI.FileBase = AppFunctions.PropertyFile

                    ' When the section is missing, the message is shown and the section is then
                    ' added, so later pictures skip the message.
                    If _INI.SectionExists(MOD_STRING) = False Then
                        Message.Show(Me, String.Format(_Resources(15), MOD_AUTHOR), String.Format(_Resources(16), MOD_AUTHOR), eIcon.Information, eButton.Ok, eButton.None, "")
                        _INI.SectionAdd(MOD_STRING, True)
                    End If

                    With _INI(MOD_STRING, True)
                        ' The key is the trimmed Make, a separator, the trimmed Model and another
                        ' separator; remaining NULs become "°", and form feeds and vertical tabs
                        ' are removed. With Make but no Model the key is the Make alone, and with
                        ' no Make it stays Nothing.
                        Dim _src As String = Nothing
                        Dim ifd0 As IFD = _Exif.Page(0)
                        Dim CameraTag As IFDTag = ifd0.Tag(ExifTag.Make)
                        If Not CameraTag Is Nothing Then
                            _src = CStr(CameraTag.Value).Trim({Chr(0)})
                            CameraTag = ifd0.Tag(ExifTag.Model)
                            If Not CameraTag Is Nothing Then
                                _src = _src & _KeySeparator & CStr(CameraTag.Value).Trim({Chr(0)})
                                _src = _src.Replace(Chr(0), "°"c).Replace(_FormFeed, "").Replace(_VerticalTab, "") & _KeySeparator
                            End If
                        End If
                        If String.IsNullOrEmpty(_src) = False Then
                            ' The value stored for this camera key sets the mirror check; a
                            ' missing Make tag or any exception leaves it unchecked.
                            mnuAFDataMirrorVertical.Checked = CBool(.KeyExt(_src, False))
                        Else
                            mnuAFDataMirrorVertical.Checked = False
                        End If
                    End With
                Catch
                    mnuAFDataMirrorVertical.Checked = False
                Finally
                    _AFDataIntern = False
                End Try

                Rating.Visible = True
                tslSelection.Visible = True
                ' Read-only disables the rating and the selection menu items; in that case
                ' WorkFigures is not changed here.
                If _ReadOnly = True Then
                    Rating.Enabled = False
                    mnuCircleSelection.Enabled = False
                    mnuRectangleSelection.Enabled = False
                    mnuDeleteSelection.Enabled = False
                Else
                    Rating.Enabled = True
                    mnuCircleSelection.Enabled = True
                    mnuRectangleSelection.Enabled = True
                    mnuDeleteSelection.Enabled = True
                    ImageView.WorkFigures = True
                End If

                'Rating
                With _Exif.Page(0)
                    ' A rating value that cannot convert is ignored, and the rating stays 0.
                    Dim RatingTag As IFDTag = .Tag(ExifTag.Rating)
                    If RatingTag Is Nothing = False Then
                        Try
                            Rating.Rating = CInt(RatingTag.Value)
                        Catch
                        End Try
                    End If
                End With

                ' Subject area, AF fields and face frames are drawn only for flat pictures, each
                ' only when its view menu item is checked.
                If Show3D = False Then
                    Dim _ExifIFD As IFD = _Exif.GetIFDByDef(IFDPos.ExifIFD)
                    If _ExifIFD Is Nothing = False AndAlso mnuViewSubjectArea.Checked = True Then DrawSubjectAreaData()

                    Dim _Mark As IFDTag = _Exif.GetIFDByDef(IFDPos.Page0).Tag(ExifTag.Orientation)
                    ' Orientation defaults to 1 when the tag is absent or empty; a tag with
                    ' several values uses its first UShort.
                    Dim _Orientation As Integer = 1
                    If _Mark Is Nothing = False Then
                        Select Case _Mark.Length
                            Case 1
                                _Orientation = CInt(_Mark.Value)
                            Case Is > 1
                                _Orientation = CType(_Mark.Value, UShort())(0)
                        End Select
                    End If

                    'AF-Data
                    If mnuViewAFFields.Checked = True Then
                        ' AF data honours the "active fields only" option; face data always passes
                        ' False for it and draws with _FacePen.
                        DrawFocusFields(_Exif.GetAFData, mnuViewActiveAFFields.Checked, _Orientation, _AFFigureName, _ActualSize, _AFGoodPen, _AFBadPen, New Pen(Color.FromArgb(128, Color.White), 2), _AFPreDefinedGoodPen, _AFPreDefinedBadPen)
                    End If

                    'FaceDetect
                    If mnuViewFaceDetect.Checked = True Then
                        DrawFocusFields(_Exif.GetFaceData, False, _Orientation, _FaceFigureName, _ActualSize, _AFGoodPen, _AFBadPen, _FacePen, _AFPreDefinedGoodPen, _AFPreDefinedBadPen)
                    End If
                End If
            End If

            'Selection
            If Not _XMP Is Nothing AndAlso mnuViewSelection.Checked = True Then
                ' MWG regions are imported with the picture's own orientation, only when XMP
                ' exists and the selection view is on.
                ImportMWGRegionsXMP(NewPicture.Orientation)
            End If


            ' Rebuilds tscImagePage for the format. Picture entries carry a zero-based page index
            ' and are labelled from 1 (DNG labels use the raw index), while anaglyph entries carry
            ' -1. Branches that rebuild the list suspend its layout and resume it in Finally.
            Select Case NewPicture.ImageType
                Case Type.JPEG, Type.SSI
                    Try
                        tscImagePage.Control.SuspendLayout()
                        tscImagePage.Items.Clear()
                        If Show3D = True Then
                            With tscImagePage.Items
                                ' A 3D JPEG gets the six anaglyph modes followed by the picture
                                ' itself as page 0; nothing is selected yet, and the stored 3D
                                ' mode is chosen further down.
                                .Add(New PictureListItem(_Resources(3), PictureListItem.ItemType.SpezializeColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(4), PictureListItem.ItemType.OptimizedColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(5), PictureListItem.ItemType.HalfColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(6), PictureListItem.ItemType.ColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(7), PictureListItem.ItemType.GrayAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(8), PictureListItem.ItemType.RBAnaglyph, -1))
                            End With
                            With _Picture
                                tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), 1, _Picture.Width, _Picture.Height), PictureListItem.ItemType.Picture, 0))
                                tscImagePage.SelectedIndex = -1
                                tscImagePage.Visible = True
                            End With
                        ElseIf CType(_Picture.SourceClass, JPEG).Pages <= 0 Then
                            tscImagePage.Visible = False
                        Else
                            With CType(NewPicture.SourceClass, JPEG)
                                If .Pages > 1 Then
                                    Dim _JPEG As JPEG
                                    For u As Integer = 0 To .Pages - 1
                                        _JPEG = .Page(u)
                                        tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u + 1, _JPEG.Width(), _JPEG.Height()), PictureListItem.ItemType.Picture, u))
                                    Next
                                    tscImagePage.Visible = True
                                    tscImagePage.SelectedIndex = 0
                                Else
                                    tscImagePage.Visible = False
                                End If
                            End With
                        End If
                    Catch
                    Finally
                        tscImagePage.Control.ResumeLayout()
                    End Try
                Case Type.TIFF
                    Dim _Tiff As Tiff = NewPicture.SourceClass
                    Try
                        tscImagePage.Control.SuspendLayout()
                        tscImagePage.Items.Clear()
                        If _Tiff.Pages > 1 Then
                            Try
                                Dim _IFD As IFD
                                Dim lType As Integer
                                Dim SizeOriginal As Size
                                For u As Integer = 0 To _Tiff.Pages - 1
                                    _IFD = _Tiff.Page(u)
                                    ' Compression 6 is the TIFF value for JPEG, so that page's
                                    ' size is read from the IFD's thumbnail bytes; other pages use
                                    ' ImageWidth and ImageLength. Any missing tag hides the list.
                                    lType = CInt(_IFD.Tag(ExifTag.Compression).Value)
                                    If lType = 6 Then
                                        SizeOriginal = JPEG.JPEGSizeFromByteArray(_IFD.ThumbNail.toArray)
                                    Else
                                        SizeOriginal.Width = CInt(_IFD.Tag(ExifTag.ImageWidth).Value)
                                        SizeOriginal.Height = CInt(_IFD.Tag(ExifTag.ImageLength).Value)
                                    End If
                                    tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u + 1, SizeOriginal.Width, SizeOriginal.Height), PictureListItem.ItemType.Picture, u))
                                Next
                                tscImagePage.Visible = True
                                tscImagePage.SelectedIndex = 0
                            Catch
                                tscImagePage.Visible = False
                            End Try
                        Else
                            tscImagePage.Visible = False
                        End If
                    Finally
                        tscImagePage.Control.ResumeLayout()
                    End Try
                Case Type.JPEGXR
                    ' Works like the TIFF case, with sizes from each page's ImageWidth and
                    ' ImageHeight tags; a single page or any failing tag hides the list.
                    Dim _JPEGXR As JPEGXR = NewPicture.SourceClass
                    Try
                        tscImagePage.Control.SuspendLayout()
                        tscImagePage.Items.Clear()
                        If _JPEGXR.Pages > 1 Then
                            Try
                                Dim _Size As Size
                                Dim _JPEGXRIFD As JPEGXRIFD
                                For u As Integer = 0 To _JPEGXR.Pages - 1
                                    _JPEGXRIFD = _JPEGXR.Page(u)
                                    _Size = New Size(CInt(_JPEGXRIFD.Tag(JPEGXRTag.ImageWidth).Value), CInt(_JPEGXRIFD.Tag(JPEGXRTag.ImageHeight).Value))
                                    tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u + 1, _Size.Width, _Size.Height), PictureListItem.ItemType.Picture, u))
                                Next
                                tscImagePage.Visible = True
                                tscImagePage.SelectedIndex = 0
                            Catch
                                tscImagePage.Visible = False
                            End Try
                        Else
                            tscImagePage.Visible = False
                        End If
                    Finally
                        tscImagePage.Control.ResumeLayout()
                    End Try
                Case Type.MPO
                    Try
                        tscImagePage.Control.SuspendLayout()
                        tscImagePage.Items.Clear()
                        ' For MPO the anaglyph modes come first when 3D, then one entry per page;
                        ' page 0 is preselected only for flat display.
                        If Show3D = True Then
                            With tscImagePage.Items
                                .Add(New PictureListItem(_Resources(3), PictureListItem.ItemType.SpezializeColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(4), PictureListItem.ItemType.OptimizedColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(5), PictureListItem.ItemType.HalfColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(6), PictureListItem.ItemType.ColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(7), PictureListItem.ItemType.GrayAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(8), PictureListItem.ItemType.RBAnaglyph, -1))
                            End With
                        End If
                        With CType(NewPicture.SourceClass, JPEG)
                            If .Pages > 1 Then
                                Dim _JPEG As JPEG
                                For u As Integer = 0 To .Pages - 1
                                    _JPEG = .Page(u)
                                    tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u + 1, _JPEG.Width(), _JPEG.Height()), PictureListItem.ItemType.Picture, u))
                                Next
                                tscImagePage.Visible = True
                                If Show3D = False Then tscImagePage.SelectedIndex = 0
                            Else
                                tscImagePage.Visible = False
                            End If
                        End With
                    Catch
                    Finally
                        tscImagePage.Control.ResumeLayout()
                    End Try
                Case Type.DNG
                    Try
                        tscImagePage.Control.SuspendLayout()
                        tscImagePage.Items.Clear()
                        With _Picture
                            ' SubIFDs holds either one IFD or an array; a single value is wrapped
                            ' so the loop handles both.
                            Dim _SubURL As IFDTag = _Exif.Page(0).Tag(ExifTag.SubIFDs)
                            Dim _SubIFDs() As IFD
                            If _SubURL.Length = 1 Then
                                _SubIFDs = {CType(_SubURL.Value, IFD)}
                            Else
                                _SubIFDs = CType(_SubURL.Value, IFD())
                            End If

                            Dim _IFD As IFD
                            For u As Integer = 0 To _SubIFDs.GetUpperBound(0)
                                _IFD = _SubIFDs(u)
                                ' Only sub-IFDs with NewSubfileType 1 (a reduced-resolution image
                                ' in TIFF terms) and 8 bits in the first sample are listed; the
                                ' list is hidden when none qualify.
                                If CInt(_IFD.Tag(ExifTag.NewSubfileType).Value) = 1 AndAlso CInt(CType(_IFD.Tag(ExifTag.BitsPerSample).Value, Array).GetValue(0)) = 8 Then
                                    tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u, CInt(_IFD.Tag(ExifTag.ImageWidth).Value), CInt(_IFD.Tag(ExifTag.ImageLength).Value)), PictureListItem.ItemType.Picture, u))
                                End If
                            Next

                            tscImagePage.SelectedIndex = -1
                            Select Case tscImagePage.Items.Count
                                Case 0
                                    tscImagePage.Visible = False
                                Case Else
                                    tscImagePage.Visible = True
                            End Select
                        End With
                    Catch
                    Finally
                        tscImagePage.Control.ResumeLayout()
                    End Try
                Case Type.CR3
                    With CType(NewPicture.SourceClass, CR3)
                        Try
                            tscImagePage.Control.SuspendLayout()
                            tscImagePage.Items.Clear()
                            Try
                                ' Three entries come from the ISO box tree: the main track header
                                ' size, the small thumbnail in the first "uuid" box, and the large
                                ' thumbnail under moov/uuid. A missing box throws and hides the
                                ' list.
                                Dim _TrakHeader As ISO.BoxTrakHeader = CType(.FindBox("moov", 0, 0).FindBox("trak", 0, 0, -1, 0).FindBox("", 0, 0, -1, 0), ISO.BoxTrakHeader)
                                tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), 1, _TrakHeader.Width, _TrakHeader.Height), PictureListItem.ItemType.Picture, 0))
                                Dim _ThumnailSmall As CR3.CR3BoxThumbnail = CType(.FindBox("uuid", 1, 0).FindBox("thmb", 0, 0, -1, 0), CR3.CR3BoxThumbnail)
                                tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), 2, _ThumnailSmall.Width, _ThumnailSmall.Height), PictureListItem.ItemType.Picture, 1))
                                Dim _ThumbnailBig As CR3.CR3BoxThumbnail = CType(CType(.FindBox("moov", 0, 0).FindBox("uuid", 0, 0, -1, 0).FindBox("thmb", 0, 0, -1, 0), CR3.CR3BoxThumbnail), CR3.CR3BoxThumbnail)
                                tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), 3, _ThumbnailBig.Width, _ThumbnailBig.Height), PictureListItem.ItemType.Picture, 2))
                                tscImagePage.Visible = True
                                tscImagePage.SelectedIndex = 0
                            Catch
                                tscImagePage.Visible = False
                            End Try
                        Finally
                            tscImagePage.Control.ResumeLayout()
                        End Try
                    End With
                Case Type.PCD
                    With CType(NewPicture.SourceClass, PCD)
                        Try
                            ' The view shows _Picture.Bitmap(6), the last page entry is selected,
                            ' and the size label is recomputed from that image with the same ratio
                            ' rule as above.
                            ImageView.Image = _Picture.Bitmap(6)
                            tscImagePage.Control.SuspendLayout()
                            tscImagePage.Items.Clear()
                            If .Pages > 1 Then
                                Try
                                    Dim _ImageSize As Size() = .ImageSizes
                                    For u As Integer = 0 To .Pages - 1
                                        tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), u + 1, _ImageSize(u).Width, _ImageSize(u).Height), PictureListItem.ItemType.Picture, u))
                                    Next
                                    tscImagePage.Visible = True
                                    tscImagePage.SelectedIndex = tscImagePage.Items.Count - 1
                                    Dim _Bruch As New Bruch_INT(ImageView.Image.Width, ImageView.Image.Height)
                                    _Bruch.FractionReduce()
                                    Dim _Value_Temp As String
                                    If _Bruch.Denominator >= 11 Then
                                        _Value_Temp = Math.Round(_Bruch.ToDouble, 2).ToString
                                    Else
                                        _Value_Temp = _Bruch.ToString(True)
                                    End If
                                    staSize.Text = String.Format(_Resources(1), ImageView.Image.Width, ImageView.Image.Height, Thumbnail.View.FormatPixelSize(ImageView.Image.Width * ImageView.Image.Height), _Value_Temp)
                                    staSize.GetCurrentParent.Update()
                                Catch
                                    tscImagePage.Visible = False
                                End Try
                            Else
                                tscImagePage.Visible = False
                            End If
                        Finally
                            tscImagePage.Control.ResumeLayout()
                        End Try
                    End With
                Case Type.PNG, Type.JPS, Type.PNS
                    ' JPS and PNS always get the anaglyph list, but PNG gets it only when 3D; a
                    ' flat PNG leaves the list as it is.
                    If Show3D = True OrElse NewPicture.ImageType <> Type.PNG Then
                        Try
                            tscImagePage.Control.SuspendLayout()
                            tscImagePage.Items.Clear()
                            With tscImagePage.Items
                                .Add(New PictureListItem(_Resources(3), PictureListItem.ItemType.SpezializeColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(4), PictureListItem.ItemType.OptimizedColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(5), PictureListItem.ItemType.HalfColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(6), PictureListItem.ItemType.ColorAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(7), PictureListItem.ItemType.GrayAnaglyph, -1))
                                .Add(New PictureListItem(_Resources(8), PictureListItem.ItemType.RBAnaglyph, -1))
                            End With
                            With _Picture
                                tscImagePage.Items.Add(New PictureListItem(String.Format(_Resources(2), 1, _Picture.Width, _Picture.Height), PictureListItem.ItemType.Picture, 0))
                                tscImagePage.SelectedIndex = -1
                                tscImagePage.Visible = True
                            End With
                        Catch
                        Finally
                            tscImagePage.Control.ResumeLayout()
                        End Try
                    End If
                Case Else
                    tscImagePage.Visible = False
            End Select

            If Show3D = True Then
                Try
                    ' Reuses the remembered 3D mode _3DIndex when it is within the list, otherwise
                    ' the first entry.
                    If tscImagePage.Items.Count > 0 AndAlso _3DIndex < tscImagePage.Items.Count Then
                        tscImagePage.SelectedIndex = _3DIndex
                    Else
                        tscImagePage.SelectedIndex = 0
                    End If
                Catch
                End Try

                ' With a window handle the 3D image is rendered on a new highest-priority thread
                ' that uses the application culture; without one it is rendered synchronously
                ' here. The next SetPicture aborts that thread.
                If Me.IsHandleCreated Then
                    _ViewThread = New Thread(AddressOf Thread3DSelectedIndexChanged)
                    _ViewThread.CurrentCulture = My.Application.Culture
                    _ViewThread.Priority = ThreadPriority.Highest
                    _ViewThread.Start(tscImagePage.SelectedIndex)
                Else
                    Thread3DSelectedIndexChanged(tscImagePage.SelectedIndex)
                End If
            End If

        Finally
            ' EndUpdate runs only when a branch called BeginUpdate, as recorded in _Changed.
            Me.ResumeLayout()
            If _Changed = True Then ImageView.EndUpdate(True)
        End Try
        If _Active = True Then ImageView.Focus()
        ' Reached only on the success paths; every early exit skips the focus and the file name
        ' update.
        staFile.Text = System.IO.Path.GetFileName(_Picture.FileName)
    End Sub

End Class
