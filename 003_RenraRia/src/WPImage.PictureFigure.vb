Imports RenraRia.Picture

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class PictureFigure
        Inherits FigureItem

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Width divided by height of the rotated cache bitmap. The Image and Picture setters set
        ''' it, and it is 1.0 when there is no bitmap. The Fit, Fill and Crop branches compare it
        ''' with the aspect of the target rectangle.
        ''' </summary>
        Protected _Aspect As Double
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Unrotated source image. The Picture setter fills it from frame 0 of the loaded Picture,
        ''' and the Image setter takes it as given.
        ''' </summary>
        Protected _Bitmap As Image
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Rotated version of _Bitmap, which is what the draw methods paint. At angle 0 it is the
        ''' same object as _Bitmap, not a clone. It is NonSerialized while _Bitmap is not, so it can
        ''' be Nothing while _Bitmap is set; DrawFigure handles that by rebuilding it.
        ''' </summary>
        <NonSerialized()>
        Protected _CacheBitmap As Image
#End If
#If False Then ' repeat: declared in another file of this class
        <NonSerialized()>
        Protected _CacheBitmapSize As Size
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Filled lazily from _FileName by the Picture and Image getters, and set directly by the
        ''' Picture setter.
        ''' </summary>
        <NonSerialized()>
        Protected _Picture As Picture
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Resolution of the owning view's base item, refreshed at the start of every draw.
        ''' </summary>
        <NonSerialized()>
        Protected _ParentDPIX As Double ' cache DPI to recalculate at change
#End If
#If False Then ' repeat: declared in another file of this class
        <NonSerialized()>
        Protected _ParentDPIY As Double
#End If
#If False Then ' repeat: declared in another file of this class
        Protected _FileName As String
#End If
#If False Then ' repeat: declared in another file of this class
        Protected _Flags As FrameFlags
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Image resolution used as the divisor in ScaledToViewRectangle and ScaleCalcFactors. The
        ''' setters swap the horizontal and vertical values for 90 and 270 degree angles.
        ''' </summary>
        Protected _ImageXDPI As Single
#End If
#If False Then ' repeat: declared in another file of this class
        Protected _ImageYDPI As Single
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Rotation in degrees. The Image and Picture setters have cases only for 0, 90, 180 and
        ''' 270.
        ''' </summary>
        Protected _Angle As Integer
#End If
#If False Then ' repeat: declared in another file of this class (backing field of the auto property)
        ''' <summary>
        ''' Pixel offset of the visible window in Crop mode. WorkMouseMove keeps it at 0 or more,
        ''' and the draw methods clamp it to the largest offset the current aspect allows.
        ''' </summary>
        Private _CropValue As Integer
#End If
#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' While True, an assignment to Image only rebuilds the cache. It keeps _Picture, _FileName
        ''' and the metadata.
        ''' </summary>
        Protected _Intern As Boolean
#End If
#If False Then ' repeat: declared in another file of this class
        <NonSerialized()>
        Protected _MetaDataRead As Boolean
#End If
#If False Then ' repeat: declared in another file of this class
        <NonSerialized()>
        Protected _IPTC As IPTC
#End If

        ''' <summary>
        ''' Paints the figure into the view. It first makes sure a rotated cache bitmap exists,
        ''' loading the file if needed. It then draws the cache by the first flag set among Fit,
        ''' Fill, Crop and Scale. If none of these flags is set, nothing is painted after loading.
        ''' </summary>
        Public Overrides Sub DrawFigure(imageView As WPImage, graph As Graphics)

            ' Cached here at each draw, so the values follow the current base item.
            _ParentDPIX = imageView._BaseItem.HorizontalResolution
            _ParentDPIY = imageView._BaseItem.VerticalResolution
            ' Figure bounds in figure coordinates, with the origin rounded and the size rounded up
            ' so fractional dimensions are never cut off. RectangleToView maps them to view
            ' pixels.
            Dim imgrect As New Rectangle( _
                Point.Round(_Origin), _
                Size.Ceiling(_Dimensions))
            Dim viewrect As Rectangle = imageView.RectangleToView(imgrect)
            ' read stops the loop from loading the same file twice after a successful load. cnt
            ' counts failed attempts, up to five.
            Dim read As Boolean = False
            Dim cnt As Integer = 0

            ' Rebuilds a lost cache from the stored bitmap. Setting _Intern makes the Image setter
            ' keep the file name, Picture and metadata. The Finally resets the flag even if
            ' rotation throws.
            If _CacheBitmap Is Nothing AndAlso _
                    _Bitmap IsNot Nothing Then
                Try
                    _Intern = True
                    Image = _Bitmap
                Finally
                    _Intern = False
                End Try
            End If
            ' The loop ends in one of three ways: Exit Do once a cache exists, Exit Sub after
            ' drawing error text or an empty border, or Continue Do to retry a failed load.
            ' Retries follow at once, with no pause. Trace: a file that reports IOError four times
            ' and then loads takes five passes. The fifth sets Picture and read, and the sixth
            ' sees the cache and leaves.
            Do While True 'Loop for file reading attempts
                ' Read the source picture into guard bitmap until it is
                ' read successful or attempts reach 5. Do not read again, when 
                ' the picture has been read successful. 
                If _CacheBitmap Is Nothing AndAlso (_FileName IsNot Nothing And read = False) Then
                    Dim wppic As Picture = Nothing
                    Try
                        wppic = New Picture(_FileName, False, False)
                        ' ImageType Nothing means the file could not be decoded, and this is
                        ' reported at once without a retry. Any type other than Nothing or IOError
                        ' falls out of the Select and is accepted below.
                        Select Case wppic.ImageType
                            Case RenraRia.Picture.Type.Nothing
                                Dim errorstring As New Text.StringBuilder
                                Dim ie As ErrorSingle
                                For i As Integer = 0 To wppic.Error.Count - 1 Step 1
                                    ie = wppic.Error(i)
                                    errorstring.AppendLine("Pic-Err: " & CStr(ie.Number) & "-" & Err.Description)
                                    ie = Nothing
                                Next
                                ' The error text is drawn into the figure's view rectangle in
                                ' place of the image.
                                graph.DrawString(errorstring.ToString, imageView.Font, Brushes.Black, viewrect)
                                wppic.Dispose()
                                Exit Sub
                            Case RenraRia.Picture.Type.IOError
                                ' An IOError is retried. On the fifth failed attempt the collected
                                ' error numbers are drawn and the method returns.
                                cnt += 1
                                If cnt >= 5 Then
                                    Dim errorstring As New Text.StringBuilder
                                    Dim ie As ErrorSingle
                                    For i As Integer = 0 To wppic.Error.Count - 1 Step 1
                                        ie = wppic.Error(i)
                                        errorstring.AppendLine("" & CStr(ie.Number) & "-" & Err.Description)
                                        ie = Nothing
                                    Next
                                    graph.DrawString(errorstring.ToString, imageView.Font, Brushes.Black, viewrect)
                                    wppic.Dispose()
                                    Exit Sub
                                End If
                                Continue Do
                        End Select
                    Catch ex As Exception
                        ' Exceptions while opening the file count toward the same five-attempt
                        ' limit as IOError results.
                        cnt += 1
                        If cnt >= 5 Then
                            Dim errorstring As New Text.StringBuilder
                            errorstring.AppendLine(ex.Message)
                            If wppic IsNot Nothing Then
                                Dim ie As ErrorSingle
                                For i As Integer = 0 To wppic.Error.Count - 1 Step 1
                                    ie = wppic.Error(i)
                                    errorstring.AppendLine("Pic-Err: " & CStr(ie.Number) & "-" & Err.Description)
                                    ie = Nothing
                                Next
                            End If
                            graph.DrawString(errorstring.ToString, imageView.Font, Brushes.Black, viewrect)
                            If wppic IsNot Nothing Then wppic.Dispose()
                            Exit Sub
                        End If
                        Continue Do
                    End Try
                    ' Reached only when no exception occurred and the type was accepted.
                    If wppic Is Nothing Then Exit Sub
                    ' The Picture setter takes frame 0, sets the DPI and builds _CacheBitmap and
                    ' _Aspect. If the cache is still Nothing afterwards, read = True sends the
                    ' next pass to the border branch instead of reloading.
                    Picture = wppic
                    read = True
                ElseIf _CacheBitmap Is Nothing Then
                    ' no source picture --> draw border and leave sub
                    graph.DrawRectangle(_Pen.Pen, viewrect)
                    Exit Sub
                Else
                    ' A cache bitmap exists, so drawing can start.
                    Exit Do
                End If
            Loop

            ' _CacheBitmap has now the source picture bitmap with correct angle.
            graph.CompositingMode = Drawing2D.CompositingMode.SourceOver
            ' Flags are tested bitwise in the order Fit, Fill, Crop, Scale, so only the first set
            ' flag counts. Fit shows the whole image: the destination shrinks along one axis and
            ' is centred. Example: a view of 400x200 (aspect 2.0) and an image aspect of 1.5 give
            ' newWidth = 200*1.5 = 300, and X moves by (400-300)>>1 = 50.
            If _Flags And FrameFlags.Fit Then
                Dim imgasp As Double = _Aspect
                Dim rectasp As Double = viewrect.Width / viewrect.Height
                ' Aspects are compared after rounding to three decimals, so tiny differences from
                ' integer pixel sizes do not cause a resize.
                If Math.Round(imgasp, 3) <> Math.Round(rectasp, 3) Then
                    If imgasp > rectasp Then
                        Dim newHeight As Integer = _
                            viewrect.Width / imgasp
                        viewrect.Y += (viewrect.Height - newHeight) >> 1
                        viewrect.Height = newHeight
                    Else
                        Dim newWidth As Integer = _
                            viewrect.Height * imgasp
                        viewrect.X += (viewrect.Width - newWidth) >> 1
                        viewrect.Width = newWidth
                    End If
                End If
                graph.DrawImage(_CacheBitmap, viewrect)
            ElseIf _Flags And FrameFlags.Fill Then
                ' Fill keeps the whole destination and cuts the source to the view's aspect,
                ' centred. Example: a cache of 3000x2000 (aspect 1.5) into a 100x100 view gives
                ' newWidth = 2000*1.0 = 2000 and X = (3000-2000)>>1 = 500, so columns 500 to 2499
                ' are shown.
                Dim srcrect As New Rectangle(0, 0, _
                    _CacheBitmap.Width, _
                    _CacheBitmap.Height)
                Dim rectasp As Double = viewrect.Width / viewrect.Height
                If Math.Round(_Aspect, 3) <> Math.Round(rectasp, 3) Then
                    If _Aspect > rectasp Then
                        Dim newWidth As Integer = srcrect.Height * rectasp
                        srcrect.X = srcrect.Width - newWidth >> 1
                        srcrect.Width = newWidth
                    Else
                        Dim newHeight As Integer = srcrect.Width / rectasp
                        srcrect.Y = srcrect.Height - newHeight >> 1
                        srcrect.Height = newHeight
                    End If
                End If
                graph.DrawImage(_CacheBitmap, viewrect, srcrect, GraphicsUnit.Pixel)
            ElseIf _Flags And FrameFlags.Crop Then
                ' Crop cuts the source to the same size as Fill, but places the window by
                ' _CropValue instead of centring it. srcrect.X first holds the largest possible
                ' offset, and _CropValue is clamped to it.
                Dim srcrect As New Rectangle(0, 0, _
                    _CacheBitmap.Width, _
                    _CacheBitmap.Height)
                Dim rectasp As Double = viewrect.Width / viewrect.Height
                If Math.Round(_Aspect, 3) <> Math.Round(rectasp, 3) Then
                    If _Aspect > rectasp Then
                        Dim newWidth As Integer = srcrect.Height * rectasp
                        srcrect.X = srcrect.Width - newWidth

                        If _CropValue > srcrect.X Then _CropValue = srcrect.X
                        ' For 180 and 270 degrees the offset is counted from the far edge: it is
                        ' subtracted from the largest offset and floored at 0. For other angles it
                        ' is used directly. Example: a 3000x2000 cache in a square view allows at
                        ' most 1000. A _CropValue of 300 puts X at 300 for angle 0 and at 700 for
                        ' angle 180.
                        Select Case _Angle
                            Case 180
                                srcrect.X = srcrect.X - CropValue
                                If srcrect.X < 0 Then
                                    srcrect.X = 0
                                End If
                            Case 270
                                srcrect.X = srcrect.X - CropValue
                                If srcrect.X < 0 Then
                                    srcrect.X = 0
                                End If
                            Case Else
                                ' After the clamp above, _CropValue is never larger than X. So
                                ' this either uses it as X or, when they are equal, leaves both
                                ' the same.
                                If _CropValue < srcrect.X Then
                                    srcrect.X = _CropValue
                                Else
                                    _CropValue = srcrect.X
                                End If
                        End Select
                        srcrect.Width = newWidth
                    Else
                        ' The view is wider than the image, so the same rule applies along Y to
                        ' rows of the cache.
                        Dim newHeight As Integer = srcrect.Width / rectasp
                        srcrect.Y = srcrect.Height - newHeight

                        If _CropValue > srcrect.Y Then _CropValue = srcrect.Y
                        Select Case _Angle
                            Case 180
                                srcrect.Y = srcrect.Y - CropValue
                                If srcrect.Y < 0 Then
                                    srcrect.Y = 0
                                End If
                            Case 270
                                srcrect.Y = srcrect.Y - CropValue
                                If srcrect.Y < 0 Then
                                    srcrect.Y = 0
                                End If
                            Case Else
                                srcrect.Y = _CropValue
                        End Select
                        srcrect.Height = newHeight
                    End If
                End If
                graph.DrawImage(_CacheBitmap, viewrect, srcrect, GraphicsUnit.Pixel)
            ElseIf _Flags And FrameFlags.Scale Then
                ' Scale draws the cache at the size and offset from ScaledToViewRectangle. The
                ' result may reach past the frame.
                Dim srcrect As New Rectangle(Point.Empty, _CacheBitmap.Size)
                Dim viewasp As Double = viewrect.Width / viewrect.Height
                Dim destrect As Rectangle = ScaledToViewRectangle(imageView)
                ' An empty rectangle means there is no positive zoom factor, so nothing is drawn.
                If destrect.IsEmpty Then Exit Sub
                ' The saved state lets the clip and translation be undone. The translation makes
                ' destrect relative to the frame's top-left corner, and the clip hides what lies
                ' outside the frame.
                Dim state As Drawing2D.GraphicsState = graph.Save
                graph.SetClip(viewrect)
                graph.TranslateTransform(viewrect.X, viewrect.Y)
                graph.DrawImage(_CacheBitmap, _
                    destrect, 0, 0, _
                    _CacheBitmap.Width, _
                    _CacheBitmap.Height, GraphicsUnit.Pixel)
                graph.Restore(state)
            End If

        End Sub

        ''' <summary>
        ''' Gives the Scale-mode destination relative to the frame origin. Each axis factor is base
        ''' resolution × zoom × _ScaleFactor ÷ image resolution, and it scales both _ScaleOrigin and
        ''' _CacheBitmapSize. Example: base 96 DPI, zoom 1, scale 1 and image 300 DPI give 0.32, so
        ''' a cache 3000 pixels wide covers 960 view pixels.
        ''' </summary>
        Public Overrides Function ScaledToViewRectangle(imageView As WPImage) As Rectangle
            ' A zoom of -1 means the factor is asked from GetZoomFactor. If the factor is still
            ' zero or negative, Rectangle.Empty is returned, which the draw methods treat as
            ' nothing to draw.
            Dim f As Double = imageView._ZoomFaktor
            Select Case f
                Case -1
                    f = imageView.GetZoomFactor
            End Select
            If f <= 0 Then Return Rectangle.Empty
            ' calculate the scaled rectangle:
            Dim base As BaseItem = imageView.BaseFigure
            Dim factorx As Double = (base.HorizontalResolution * f * _
                _ScaleFactor) / _ImageXDPI
            Dim factory As Double = (imageView.BaseFigure.VerticalResolution * f * _
                _ScaleFactor) / _ImageYDPI
            ' The Double products are converted to Integer when the Rectangle is built.
            Dim view As New Rectangle( _
                _ScaleOrigin.X * factorx, _
                _ScaleOrigin.Y * factory, _
                _CacheBitmapSize.Width * factorx, _
                _CacheBitmapSize.Height * factory)

            Return view
        End Function
        ''' <summary>
        ''' Gives the same per-axis factors as ScaledToViewRectangle, as a PointF. Without a
        ''' positive zoom it returns (1, 1) instead of an empty value.
        ''' </summary>
        Public Overrides Function ScaleCalcFactors(imageView As WPImage) _
                As PointF
            Dim f As Double = imageView._ZoomFaktor
            Select Case f
                Case -1
                    f = imageView.GetZoomFactor
            End Select
            If f <= 0 Then Return New PointF(1.0, 1.0)
            ' Assigning to the function name fills the implicit result, which is returned when the
            ' function ends.
            ScaleCalcFactors = New PointF()
            ScaleCalcFactors.X = (imageView.BaseFigure.HorizontalResolution * f * _
                _ScaleFactor) / _ImageXDPI
            ScaleCalcFactors.Y = (imageView.BaseFigure.VerticalResolution * f * _
                _ScaleFactor) / _ImageYDPI
        End Function

        Public Property Image As Image
            Get
                ' If there is neither a bitmap nor a Picture but a file name is known, loading
                ' through the Picture setter fills _Bitmap before it is returned.
                If _Bitmap Is Nothing AndAlso _
                        _Picture Is Nothing AndAlso _
                        _FileName IsNot Nothing Then
                    Picture = New Picture(_FileName, False, False)
                End If
                Return _Bitmap
            End Get
            Set(value As Image)
                ' Every assignment clears the cache. Unless _Intern is set, it also drops the file
                ' link and the Exif and IPTC metadata, and resets _MetaDataRead so metadata is
                ' read again later.
                _Bitmap = value
                _CacheBitmap = Nothing
                _CacheBitmapSize = Nothing
                If Not _Intern Then
                    _Picture = Nothing
                    _FileName = Nothing
                    _Exif = Nothing
                    _IPTC = Nothing
                    _MetaDataRead = False
                End If
                If value IsNot Nothing Then
                    ' At angle 0 the cache shares _Bitmap. Other angles rotate a clone, so _Bitmap
                    ' stays unrotated. At 90 and 270 the width and height swap, so the two
                    ' resolutions are swapped too. At angle 0 the stored resolutions are left as
                    ' they are.
                    Select Case _Angle
                        Case 0
                            _CacheBitmap = _Bitmap
                        Case 90
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            _ImageXDPI = _Bitmap.VerticalResolution
                            _ImageYDPI = _Bitmap.HorizontalResolution
                        Case 180
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                            _ImageXDPI = _Bitmap.HorizontalResolution
                            _ImageYDPI = _Bitmap.VerticalResolution
                        Case 270
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                            _ImageXDPI = _Bitmap.VerticalResolution
                            _ImageYDPI = _Bitmap.HorizontalResolution
                    End Select
                    ' Taken from the rotated cache. Example: 3000x2000 rotated by 90 becomes
                    ' 2000x3000, an aspect of about 0.667.
                    _Aspect = _CacheBitmap.Width /
                        _CacheBitmap.Height
                    _CacheBitmapSize = _CacheBitmap.Size
                Else
                    ' Without an image the aspect falls back to 1.0; the cache was already cleared
                    ' above.
                    _Aspect = 1.0
                End If
            End Set
        End Property

        Public Property Picture As Picture
            Get
                ' Loads lazily from _FileName, but only when the name is not empty.
                If _Picture Is Nothing AndAlso _
                        Not String.IsNullOrEmpty(_FileName) Then
                    _Picture = New Picture(_FileName, False, False)
                End If
                Return _Picture
            End Get
            Set(value As Picture)
                ' Metadata is always reset. The bitmap, file name and cache are then rebuilt from
                ' the new value.
                _Picture = value
                _Exif = Nothing
                _IPTC = Nothing
                _MetaDataRead = False
                If _Picture IsNot Nothing Then
                    ' Takes frame 0 of the picture and adopts the picture's file name.
                    _Bitmap = _Picture.Bitmap(0UI)
                    _FileName = _Picture.FileName
                    Dim picDpi As DPI = _Picture.DPI
                    If picDpi IsNot Nothing Then
                        ' The resolution is converted to dots per inch and raised to at least 72.
                        ' For 90 and 270 degrees it is swapped to match the rotated axes. When the
                        ' Picture has no DPI, the previous values stay.
                        picDpi.ConvertTo(DPIUnit.DPI)
                        _ImageXDPI = picDpi.XResolution.ToDouble
                        _ImageYDPI = picDpi.YResolution.ToDouble
                        If _ImageXDPI < 72.0! Then _ImageXDPI = 72.0!
                        If _ImageYDPI < 72.0! Then _ImageYDPI = 72.0!
                        If _Angle = 90 OrElse _
                                _Angle = 270 Then
                            Dim d As Single = _ImageXDPI
                            _ImageXDPI = _ImageYDPI
                            _ImageYDPI = d
                        End If
                    End If
                Else
                    _Bitmap = Nothing
                    _FileName = Nothing
                End If
                Dim bmp As Bitmap = _Bitmap
                If bmp IsNot Nothing Then
                    ' Writes the chosen resolution into the bitmap object itself, before the
                    ' rotated cache is built from it.
                    bmp.SetResolution( _
                        _ImageXDPI, _ImageYDPI)
                    ' Same rotation cases as the Image setter, except that 180 leaves the
                    ' resolutions untouched here.
                    Select Case _Angle
                        Case 0
                            _CacheBitmap = _Bitmap
                        Case 90
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            _ImageXDPI = _Bitmap.VerticalResolution
                            _ImageYDPI = _Bitmap.HorizontalResolution
                        Case 180
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                        Case 270
                            _CacheBitmap = _Bitmap.Clone
                            _CacheBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                            _ImageXDPI = _Bitmap.VerticalResolution
                            _ImageYDPI = _Bitmap.HorizontalResolution
                    End Select
                    _Aspect = _CacheBitmap.Width /
                        _CacheBitmap.Height
                    _CacheBitmapSize = _CacheBitmap.Size
                Else
                    ' No bitmap leaves an empty cache and an aspect of 1.0, so the draw methods
                    ' fall back to drawing the border.
                    _CacheBitmap = Nothing
                    _CacheBitmapSize = Size.Empty
                    _Aspect = 1.0
                End If
            End Set
        End Property

    End Class

End Class
