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
    '   h: the image to be visualized.
    '   m: mediafile. Name of the picture file.
    '   q: read only flag for the images.
    '   t: Tiff class instance. ( provides a path to work with exif properties ).
    '   w: for the support xmp
    '
    ' ========================================================================================================
    Public Sub SetPicture(ByVal h As Image,
                          Optional ByVal m As String = "",
                          Optional ByVal q As Boolean = False,
                          Optional ByVal t As Tiff = Nothing,
                          Optional ByVal w As XMP.Document = Nothing)

        ' Initializate data
        _RotateAngle = 0

        ' Clear any region left from the previous picture while the region dialog is open.
        If _dlgMWGRegion IsNot Nothing AndAlso _dlgMWGRegion.Visible Then
            _dlgMWGRegion.SetRegion(Nothing)
        End If

        ' Stop a pending save before the Exif and XMP references are replaced with the new
        ' picture's.
        SaveTimer.Stop()
        Try ' direct set from main form.
            _Exif = t     ' need a picture load with exif
            _XMP = w     ' support xmp
            ' Every early Return still runs the outer Finally, so this SuspendLayout is always
            ' balanced.
            Me.SuspendLayout()
            If h Is Nothing AndAlso Not String.IsNullOrEmpty(m) Then
                Try
                    Me.SuspendLayout()
                    ' True applies the file's embedded colour management. GDI+ keeps the file
                    ' locked while this image is alive.
                    Dim temp As Image = Image.FromFile(m, True)
                    ImageView.BeginUpdate()
                    ResizeView(temp.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = temp
                    ImageView.EndUpdate(True)
                    temp = Nothing
                Catch ex As Exception
                    ' _Resources(0) gets the newline as argument 0 and the error text as argument
                    ' 1.
                    Message.Show(String.Format(_Resources(0),
                                               Environment.NewLine,
                                               ex.Message),
                                 m,
                                 eIcon.Exclamation, eButton.Ok, eButton.None,
                                 "")
                    ' On a load failure the window is hidden, and rating, orientation and the
                    ' status text are left untouched.
                    Me.Hide()
                    Return
                Finally
                    Me.ResumeLayout()
                End Try

            ElseIf h Is Nothing AndAlso String.IsNullOrEmpty(m) Then

                ' With no image and no file nothing is shown, and the status label keeps its old
                ' text.
                Rating.Visible = False
                tslSelection.Visible = False
                Return

            Else

                Try
                    Me.SuspendLayout()
                    ImageView.BeginUpdate()
                    ResizeView(h.Size, ResizeType.DiagonaleDefault)
                    ImageView.Image = h
                    ImageView.EndUpdate(True)
                Catch ex As Exception
                    Message.Show(String.Format(_Resources(0),
                                               Environment.NewLine,
                                               ex.Message),
                                 m,
                                 eIcon.Exclamation, eButton.Ok, eButton.None,
                                 "")
                    Me.Hide()
                    Return
                Finally
                    Me.ResumeLayout()
                End Try

            End If

            ' Reset first so a missing or unreadable tag never shows the previous picture's
            ' rating.
            Rating.Rating = 0 ' initilazed with 0
            ' Check if exif info
            If t Is Nothing Then
                ' Without Exif the rating cannot be read, so it is hidden, but figures stay
                ' editable.
                Rating.Visible = False
                tslSelection.Visible = True
                ' ensure we work.
                ImageView.WorkFigures = True
            Else
                ' show the icons of rating and selection
                tslSelection.Visible = True
                Rating.Visible = True
                ' Read-only blocks both figure editing and rating changes.
                If q Then
                    ImageView.WorkFigures = False
                    Rating.Enabled = False
                Else
                    ImageView.WorkFigures = True
                    Rating.Enabled = True
                End If
                ' --- IFD for work with rating 
                Dim _Ifd As IFD = t.Page(0UI)
                Dim _iftag As IFDTag = _Ifd.Tag(ExifTag.Rating)
                If _iftag IsNot Nothing Then
                    ' A value that cannot convert is ignored and the rating stays 0.
                    Try
                        Rating.Rating = CType(_iftag.Value, Integer)
                    Catch
                    End Try
                End If
                _Ifd = Nothing
                ' ------
            End If
            ' --- XMP Detect.
            If _XMP IsNot Nothing Then
                ' When t is Nothing this keeps the enum's default value.
                Dim i As TiffOrientation
                ' if exif, load data
                If t IsNot Nothing Then
                    i = t.Orientation
                End If
                ' Rotation is applied only while the selection view is checked.
                If mnuViewSelection.Checked Then
                    ' xmp and exif rotate detect.
                    ImportMWGRegionsXMP(i)
                End If
            End If

        Finally
            Me.ResumeLayout()
        End Try
        ' Shows only the file name, which is empty when just an image was passed.
        staFile.Text = Path.GetFileName(m)

    End Sub

End Class
