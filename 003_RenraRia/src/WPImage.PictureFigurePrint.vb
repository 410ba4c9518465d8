Option Explicit On

Imports System.Drawing.Drawing2D
Imports RenraRia.Photo

Partial Public Class WPImage
    Inherits System.Windows.Forms.UserControl

    Partial Public Class PictureFigure
        Inherits FigureItem
        Implements FigureTextServer

        ''' <summary>
        ''' Draws the picture into its rounded frame on a print page. The image comes from the first
        ''' source that is present: the cached bitmap, then _Bitmap, then _Picture, then the file.
        ''' It is then placed by the first frame flag set, tested in the order Fit, Fill, Crop,
        ''' Scale. If no flag matches, nothing is drawn.
        ''' </summary>
        Public Overrides Sub PrintFigure(Page As Printing.PageSettings, g As Graphics)

            ' The origin is rounded and the size rounded up, so a frame of 10.4 by 20.2 becomes 10
            ' by 21 and partial pixels are still covered.
            Dim mBoundsRectangle As New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))

            ' The empty branches only pick a source. The file is read only when no in-memory image
            ' exists, and later steps build the missing cache from whichever source is present.
            If Not _CacheBitmap Is Nothing Then

            ElseIf Not _Bitmap Is Nothing Then

            ElseIf Not _Picture Is Nothing Then

            ElseIf Not String.IsNullOrEmpty(_FileName) Then
                ' Counts failed read attempts. An I/O error or an exception is retried until the
                ' fifth failure, which then prints the error text in the frame instead of the
                ' picture.
                Dim mTry As Integer = 0
                Do

                    Dim mPicture As RenraRia.Picture.Picture = Nothing

                    Try
                        mPicture = New RenraRia.Picture.Picture(_FileName, False, False)
                        Select Case mPicture.ImageType
                            ' An unreadable image is not retried. Its error list is printed inside
                            ' the frame and the method ends without drawing a picture.
                            Case RenraRia.Picture.Type.[Nothing]
                                Dim mError As New System.Text.StringBuilder
                                For Each mErr As ErrorSingle In mPicture.Error.Errors()
                                    mError.AppendLine("Error " & mErr.Number & " => " & mErr.Description)
                                Next
                                g.DrawString(mError.ToString, Control.DefaultFont, Brushes.Black, mBoundsRectangle)
                                mPicture.Dispose()
                                Return
                            Case RenraRia.Picture.Type.IOError
                                mTry += 1
                                If mTry < 5 Then Continue Do
                                Dim mError As New System.Text.StringBuilder
                                For Each mErr As ErrorSingle In mPicture.Error.Errors()
                                    mError.AppendLine("Error " & mErr.Number & " => " & mErr.Description)
                                Next
                                g.DrawString(mError.ToString, Control.DefaultFont, Brushes.Black, mBoundsRectangle)
                                mPicture.Dispose()
                                Return
                        End Select
                    Catch ex As Exception
                        ' Exceptions share the retry count with I/O errors. The final message
                        ' starts with the exception text, followed by any errors the partly built
                        ' picture recorded.
                        mTry += 1
                        If mTry < 5 Then Continue Do
                        Dim mError As New System.Text.StringBuilder
                        mError.AppendLine(ex.Message)
                        If Not mPicture Is Nothing Then
                            For Each mErr As ErrorSingle In mPicture.Error.Errors()
                                mError.AppendLine("Error " & mErr.Number & " => " & mErr.Description)
                            Next
                        End If
                        g.DrawString(mError.ToString, Control.DefaultFont, Brushes.Black, mBoundsRectangle)
                        If Not mPicture Is Nothing Then mPicture.Dispose()
                        Return

                    End Try

                    If mPicture Is Nothing Then Return

                    Try
                        ' A failure while adopting the loaded picture is only logged. The loop
                        ' still exits, and the checks below decide whether anything can be drawn.
                        Picture = mPicture
                    Catch ex As Exception
                        AppFunctions.ProtokollAppendText("Fehler beim Laden von Bild: " & CStr(IIf(_FileName Is Nothing, "unbekannte Datei", _FileName)))
                        AppFunctions.ProtokollAppendText(vbTab & ex.Message)
                    End Try

                    Exit Do
                Loop
            End If

            ' Without a bitmap, the first frame of the picture is used.
            If _Bitmap Is Nothing AndAlso Not _Picture Is Nothing Then _Bitmap = _Picture.Bitmap(0)

            If _CacheBitmap Is Nothing AndAlso Not _Bitmap Is Nothing Then
                Try
                    ' _Intern is raised only around this assignment, and Finally resets it even if
                    ' the assignment throws.
                    _Intern = True
                    Try
                        Image = _Bitmap
                    Catch ex As Exception
                        AppFunctions.ProtokollAppendText("Fehler beim Laden von Bild: " & CStr(IIf(_FileName Is Nothing, "unbekannte Datei", _FileName)))
                        AppFunctions.ProtokollAppendText(vbTab & ex.Message)
                    End Try
                Finally
                    _Intern = False
                End Try
            End If

            ' Drawing goes on only if a cached bitmap exists at this point.
            If _CacheBitmap Is Nothing Then Return

            ' SourceOver blends transparent image pixels with what is already on the page instead
            ' of replacing it.
            g.CompositingMode = CompositingMode.SourceOver

            ' Fit shrinks the frame to the image aspect and centres it, leaving bands on two
            ' sides. Aspects are compared at three decimals, so tiny differences don't shrink the
            ' frame.
            If _Flags And FrameFlags.Fit Then

                Dim mAspect As Double = _Aspect
                Dim mCurrAspect As Double = mBoundsRectangle.Width / mBoundsRectangle.Height
                If Math.Round(mAspect, 3) <> Math.Round(mCurrAspect, 3) Then
                    If mAspect > mCurrAspect Then
                        ' For example, a 400x200 frame with image aspect 4 gives height 100, and Y
                        ' moves down by (200-100)>>1 = 50.
                        Dim mHeight As Integer = mBoundsRectangle.Width / mAspect
                        mBoundsRectangle.Y = mBoundsRectangle.Y + ((mBoundsRectangle.Height - mHeight) >> 1)
                        mBoundsRectangle.Height = mHeight
                    Else
                        Dim mWidth As Integer = mBoundsRectangle.Height * mAspect
                        mBoundsRectangle.X = mBoundsRectangle.X + ((mBoundsRectangle.Width - mWidth) >> 1)
                        mBoundsRectangle.Width = mWidth
                    End If
                End If
                g.DrawImage(_CacheBitmap, mBoundsRectangle)

            ElseIf _Flags And FrameFlags.Fill Then

                ' Fill keeps the whole frame and cuts the source rectangle to the frame aspect,
                ' centred in the image.
                Dim mImageRectangle As New Rectangle(0, 0, _CacheBitmap.Width, _CacheBitmap.Height)

                Dim mCurrAspect As Double = mBoundsRectangle.Width / mBoundsRectangle.Height
                If Math.Round(_Aspect, 3) <> Math.Round(mCurrAspect, 3) Then
                    If _Aspect > mCurrAspect Then
                        ' For example, an 800x400 image in a square frame gives width 400*1 = 400
                        ' and X = (800-400)>>1 = 200. Source pixels 200 to 600 then fill the
                        ' frame.
                        Dim mWidth As Integer = mImageRectangle.Height * mCurrAspect
                        mImageRectangle.X = (mImageRectangle.Width - mWidth) >> 1
                        mImageRectangle.Width = mWidth
                    Else
                        Dim mHeight As Integer = mImageRectangle.Width / mCurrAspect
                        mImageRectangle.Y = (mImageRectangle.Height - mHeight) >> 1
                        mImageRectangle.Height = mHeight
                    End If
                End If

                g.DrawImage(_CacheBitmap, mBoundsRectangle, mImageRectangle, GraphicsUnit.Pixel)

            ElseIf _Flags And FrameFlags.Crop Then
                ' Crop cuts the source like Fill, but the cut is moved by _CropValue instead of
                ' being centred.
                Dim mImageRectangle As New Rectangle(0, 0, _CacheBitmap.Width, _CacheBitmap.Height)

                Dim mCurrAspect As Double = mBoundsRectangle.Width / mBoundsRectangle.Height
                If Math.Round(_Aspect, 3) <> Math.Round(mCurrAspect, 3) Then
                    If _Aspect > mCurrAspect Then
                        Dim mWidth As Integer = mImageRectangle.Height * mCurrAspect
                        ' X starts at the largest possible offset, and _CropValue is clamped to
                        ' it, so the cut never leaves the image.
                        mImageRectangle.X = mImageRectangle.Width - mWidth
                        If _CropValue > mImageRectangle.X Then _CropValue = mImageRectangle.X

                        ' At 180 and 270 the offset is counted from the far edge. For example,
                        ' with a largest offset of 400 and a crop value of 100, X is 100 at 0
                        ' degrees but 300 at 180.
                        Select Case _Angle
                            Case 180
                                mImageRectangle.X = mImageRectangle.X - CropValue
                                If mImageRectangle.X < 0 Then mImageRectangle.X = 0
                            Case 270
                                mImageRectangle.X = mImageRectangle.X - CropValue
                                If mImageRectangle.X < 0 Then mImageRectangle.X = 0
                            Case Else
                                If _CropValue >= mImageRectangle.X Then
                                    _CropValue = mImageRectangle.X
                                Else
                                    mImageRectangle.X = _CropValue
                                End If
                        End Select
                        mImageRectangle.Width = mWidth
                    Else
                        ' The vertical case mirrors the horizontal one. Outside 180 and 270, Y is
                        ' the crop value, which has already been clamped to the largest offset.
                        Dim mHeight As Integer = mImageRectangle.Width / mCurrAspect
                        mImageRectangle.Y = mImageRectangle.Height - mHeight
                        If _CropValue > mImageRectangle.Y Then _CropValue = mImageRectangle.Y

                        Select Case _Angle
                            Case 180
                                mImageRectangle.Y = mImageRectangle.Y - CropValue
                                If mImageRectangle.Y < 0 Then mImageRectangle.Y = 0
                            Case 270
                                mImageRectangle.Y = mImageRectangle.Y - CropValue
                                If mImageRectangle.Y < 0 Then mImageRectangle.Y = 0
                            Case Else
                                mImageRectangle.Y = _CropValue
                        End Select
                        mImageRectangle.Height = mHeight
                    End If
                End If

                g.DrawImage(_CacheBitmap, mBoundsRectangle, mImageRectangle, GraphicsUnit.Pixel)

            ElseIf _Flags And FrameFlags.Scale Then

                ' Scale draws the image at a physical size taken from its own DPI and
                ' _ScaleFactor. It is clipped to the frame rather than fitted.
                Dim mImageSize As New Rectangle(Point.Empty, _CacheBitmap.Size)

                Dim mAspect As Double = mBoundsRectangle.Width / mBoundsRectangle.Height

                Dim mDpi As New PointF(Page.PrinterResolution.X, Page.PrinterResolution.Y)
                ' A printer resolution of zero or below gives no usable dot count, so the DPI of a
                ' measurement graphics for the page is used instead.
                If mDpi.X <= 0 OrElse mDpi.Y <= 0 Then
                    Using mGraphics As Graphics = Page.PrinterSettings.CreateMeasurementGraphics(Page)
                        mDpi.X = mGraphics.DpiX
                        mDpi.Y = mGraphics.DpiY
                    End Using
                End If

                ' Printer DPI over image DPI, times the scale factor, gives output units per image
                ' pixel. For example, 600 DPI print of a 300 DPI image at factor 1 gives 2, so a
                ' 1000-pixel-wide image spans 2000.
                Dim mImageDpiX As Double = mDpi.X * _ScaleFactor / _ImageXDPI
                Dim mImageDpiY As Double = mDpi.Y * _ScaleFactor / _ImageYDPI

                ' _ScaleOrigin is in image pixels and is scaled by the same factors, so panning
                ' stays aligned with the image.
                Dim mRenderedImage As New Rectangle(_ScaleOrigin.X * mImageDpiX, _ScaleOrigin.Y * mImageDpiY, _CacheBitmap.Width * mImageDpiX, _CacheBitmap.Height * mImageDpiY)

                ' Clip and transform are set only for this image. Restore brings back the previous
                ' state so later drawing on the same graphics is not clipped or shifted.
                Dim mGraphicsState As GraphicsState = g.Save

                g.SetClip(mBoundsRectangle)
                ' After the translation, mRenderedImage is relative to the frame corner.
                g.TranslateTransform(mBoundsRectangle.X, mBoundsRectangle.Y)
                g.DrawImage(_CacheBitmap, mRenderedImage, 0, 0, _CacheBitmap.Width, _CacheBitmap.Height, GraphicsUnit.Pixel)
                g.Restore(mGraphicsState)

            End If

            Return
        End Sub

        Private Function CreateGrayscaleAttributes() As Imaging.ImageAttributes

            Dim colorMatrixElements As Single()() = {
                    New Single() {0.3F, 0.3F, 0.3F, 0, 0},
                    New Single() {0.59F, 0.59F, 0.59F, 0, 0},
                    New Single() {0.11F, 0.11F, 0.11F, 0, 0},
                    New Single() {0, 0, 0, 1, 0},
                    New Single() {0, 0, 0, 0, 1}}

            Dim colorMatrix As New Imaging.ColorMatrix(colorMatrixElements)
            Dim attributes As New Imaging.ImageAttributes

            attributes.SetColorMatrix(
               colorMatrix,
               Imaging.ColorMatrixFlag.Default,
               Imaging.ColorAdjustType.Bitmap)

            Return attributes
        End Function

    End Class

End Class
