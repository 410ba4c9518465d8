' Shows a picture in the viewer form, taken either from a supplied Image or loaded from a file
' path, and sets up the rating and selection controls from the EXIF data. SetPicture first clears
' per-picture state: rotation, any open region dialog and the save timer. It then stores the EXIF
' and XMP objects in fields the rest of the form reads, and resizes the view to the image before
' assigning it. A load failure shows a message, hides the form and returns early. When XMP is
' present and selection viewing is checked, regions are imported using the EXIF orientation.
Imports System.IO
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region " Load properties"

#End Region

    ' ========================================================================================================
    '   SetPicture
    '
    '   NewImage: the image to be visualized.
    '   PictureFile: mediafile. Name of the picture file.
    '   IsReadOnly: read only flag for the images.
    '   ExifTiff: Tiff class instance. ( provides a path to work with exif properties ).
    '   XMPDocument: for the support xmp
    '
    ' ========================================================================================================
    Public Sub SetPicture(ByVal NewImage As Image,
                          Optional ByVal PictureFile As String = "",
                          Optional ByVal IsReadOnly As Boolean = False,
                          Optional ByVal ExifTiff As Tiff = Nothing,
                          Optional ByVal XMPDocument As XMP.Document = Nothing)

        ' Initializate data
        _RotateAngle = 0

        ' A visible region dialog still shows the previous picture's region, so it is cleared
        ' before the image changes.
        If _dlgMWGRegion IsNot Nothing AndAlso _dlgMWGRegion.Visible Then
            _dlgMWGRegion.SetRegion(Nothing)
        End If

        ' Stopping the timer first keeps a pending save from running while the pictures are being
        ' swapped.
        SaveTimer.Stop()
        Try ' direct set from main form.
            _Exif = ExifTiff     ' need a picture load with exif
            _XMP = XMPDocument     ' support xmp
            ' Every SuspendLayout here has a matching ResumeLayout in a Finally block, including
            ' the nested pair in each loading branch.
            Me.SuspendLayout()
            If NewImage Is Nothing AndAlso Not String.IsNullOrEmpty(PictureFile) Then
                Try
                    Me.SuspendLayout()
                    ' GDI+ keeps the file open for as long as the loaded Image exists.
                    Dim temp As Image = Image.FromFile(PictureFile, True)
                    ImageView.BeginUpdate()
                    ' The view is resized to the image size before the image is assigned, and this
                    ' happens inside the BeginUpdate/EndUpdate pair.
                    ResizeView(temp.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = temp
                    ImageView.EndUpdate(True)
                    ' This only drops the local reference; ImageView still holds the image.
                    temp = Nothing
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(0),
                                               Environment.NewLine,
                                               ex.Message),
                                 PictureFile,
                                 eIcon.Exclamation, eButton.Ok, eButton.None,
                                 "")
                    ' Hiding and returning skips the rating setup and the file name label. The
                    ' outer Finally still resumes layout.
                    Me.Hide()
                    Return
                Finally
                    Me.ResumeLayout()
                End Try

            ElseIf NewImage Is Nothing AndAlso String.IsNullOrEmpty(PictureFile) Then

                ' With neither an image nor a path there is nothing to show. The rating and
                ' selection controls are hidden, and the status text is left unchanged.
                Rating.Visible = False
                tslSelection.Visible = False
                Return

            Else

                Try
                    Me.SuspendLayout()
                    ImageView.BeginUpdate()
                    ResizeView(NewImage.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = NewImage
                    ImageView.EndUpdate(True)
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(0),
                                               Environment.NewLine,
                                               ex.Message),
                                 PictureFile,
                                 eIcon.Exclamation, eButton.Ok, eButton.None,
                                 "")
                    Me.Hide()
                    Return
                Finally
                    Me.ResumeLayout()
                End Try

            End If

            ' The rating is reset so a value from the previous picture cannot carry over when the
            ' new one has no rating tag.
            Rating.Rating = 0 ' initilazed with 0
            ' Check if exif info
            If ExifTiff Is Nothing Then
                Rating.Visible = False
                tslSelection.Visible = True
                ' ensure we work.
                ImageView.WorkFigures = True
            Else
                ' show the icons of rating and selection
                tslSelection.Visible = True
                Rating.Visible = True
                ' Read-only pictures can still show their rating and figures, but editing both is
                ' turned off.
                If IsReadOnly Then
                    ImageView.WorkFigures = False
                    Rating.Enabled = False
                Else
                    ImageView.WorkFigures = True
                    Rating.Enabled = True
                End If
                ' --- IFD for work with rating 
                Dim _Ifd As IFD = ExifTiff.Page(0UI)
                ' The rating is read from the first page's IFD; a missing tag returns Nothing and
                ' the rating stays 0.
                Dim _iftag As IFDTag = _Ifd.Tag(ExifTag.Rating)
                If _iftag IsNot Nothing Then
                    Try
                        ' If the tag value does not convert to Integer, the exception is swallowed
                        ' and the rating stays 0.
                        Rating.Rating = CType(_iftag.Value, Integer)
                    Catch
                    End Try
                End If
                _Ifd = Nothing
                ' ------
            End If
            ' --- XMP Detect.
            If _XMP IsNot Nothing Then
                ' When ExifTiff is Nothing this keeps the enum's default value.
                Dim Orientation As TiffOrientation
                ' if exif, load data
                If ExifTiff IsNot Nothing Then
                    Orientation = ExifTiff.Orientation
                End If
                ' Regions are imported only while selection viewing is turned on; the orientation
                ' lets the regions follow a rotated image.
                If mnuViewSelection.Checked Then
                    ' xmp and exif rotate detect.
                    ImportMWGRegionsXMP(Orientation)
                End If
            End If

        Finally
            Me.ResumeLayout()
        End Try
        ' This runs only on the success paths. When an Image is passed without a file name, the
        ' label shows an empty name.
        staFile.Text = Path.GetFileName(PictureFile)

    End Sub

End Class
