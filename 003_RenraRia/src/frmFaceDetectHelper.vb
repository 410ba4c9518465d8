' Shows the picture focused in a thumbnail view, runs face detection on it, and displays the
' detector's histogram, scan image and current scan window. The constructor stores the view and
' loads whatever picture is focused at that moment. After that, the view's focus events drive
' reloading and clearing, and each reload disposes the previous detector and picture first. The
' handlers near the end update the controls whenever _FaceDetect raises its events.
Option Explicit On
Option Infer Off

Public Class frmFaceDetectHelper

    Sub New(Source As Thumbnail.View)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _SourceView = Source

        Dim PictureInfo As Thumbnail.PictureInfo = Nothing

        ' GetFileFocus fills PictureInfo through its argument. If it stays Nothing, the form opens
        ' empty.
        With _SourceView.GetFileFocus(PictureInfo)
            If PictureInfo IsNot Nothing Then
                SetPicture(PictureInfo)
            End If
        End With

    End Sub

    Protected WithEvents _SourceView As Thumbnail.View
    ''' <summary>
    ''' Losing focus releases the detector and picture, so no stale image stays on screen.
    ''' </summary>
    Private Sub _SourceView_FileDeFocused(FileInfo As RenraRia.File.FileInfo) Handles _SourceView.FileDeFocused
        If _FaceDetect IsNot Nothing Then
            _FaceDetect.Dispose()
            _FaceDetect = Nothing
        End If
        If _Picture IsNot Nothing Then
            _Picture.Dispose()
            _Picture = Nothing
        End If

        MainImage.Image = Nothing
        DetectImage.Image = Nothing
        FoundImage.Image = Nothing
    End Sub
    Private Sub _SourceView_FileFocused(PictureInfo As Thumbnail.PictureInfo) Handles _SourceView.FileFocused
        ' Focus changes are ignored while the form is hidden, so after a defocus it stays empty
        ' until a picture is focused while it is visible.
        If Visible Then
            SetPicture(PictureInfo)
        Else
            Return
        End If

    End Sub
    Private Sub SetPicture(PictureInfo As Thumbnail.PictureInfo)
        If _FaceDetect IsNot Nothing Then
            _FaceDetect.Dispose()
            _FaceDetect = Nothing
        End If
        If _Picture IsNot Nothing Then
            _Picture.Dispose()
            _Picture = Nothing
        End If

        MainImage.Image = Nothing
        DetectImage.Image = Nothing
        FoundImage.Image = Nothing


        _Picture = New RenraRia.Picture.Picture(PictureInfo.FileInfo, False, False)
        ' Only a loaded image type gets a detector. Otherwise every image control stays cleared.
        If _Picture.ImageType > RenraRia.Picture.Type.[Nothing] Then
            MainImage.Image = _Picture.Bitmap(0)
            ' The detector works on the first frame, as shown in MainImage. Calc runs before
            ' ScanFullImage.
            _FaceDetect = New RenraRia.Picture.FaceDetection.FaceDetection(TryCast(MainImage.Image, Bitmap))
            _FaceDetect.Calc()
            _FaceDetect.ScanFullImage()
        End If
    End Sub


    Protected WithEvents _FaceDetect As RenraRia.Picture.FaceDetection.FaceDetection
    Private Sub _FaceDetect_NewHistogram(sender As RenraRia.Picture.FaceDetection.FaceDetection, Histogram As RenraRia.Picture.FaceDetection.FaceDetection.oHistogram) Handles _FaceDetect.NewHistogram
        ' The histogram image is drawn to the control's current client height.
        imgHistogram.Image = Histogram.CreateHistogramImage(imgHistogram.ClientRectangle.Height, Color.Yellow, Color.Green)
    End Sub

    Private Sub _FaceDetect_ScanFace(sender As RenraRia.Picture.FaceDetection.FaceDetection, facematrix As RenraRia.Picture.FaceDetection.FaceDetection.FaceMatrix) Handles _FaceDetect.ScanFace
        ' Shows the window currently being scanned, with its score and bounds.
        txtScanValue.Text = facematrix.ToString
        txtX.Text = facematrix.Bound.X.ToString
        txtY.Text = facematrix.Bound.Y.ToString
        txtWidth.Text = facematrix.Bound.Width.ToString
        txtHeight.Text = facematrix.Bound.Height.ToString
    End Sub
    Private Sub _FaceDetect_ScanImageChanged(sender As RenraRia.Picture.FaceDetection.FaceDetection) Handles _FaceDetect.ScanImageChanged
        DetectImage.Image = _FaceDetect.ScanDisplayImage
    End Sub


    Protected WithEvents _Picture As RenraRia.Picture.Picture

End Class
