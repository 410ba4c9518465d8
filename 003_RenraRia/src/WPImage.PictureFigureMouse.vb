Imports System.Runtime.CompilerServices
Imports System.Text
Imports RenraRia.Picture

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class PictureFigure
        Inherits FigureItem
        Implements FigureTextServer

#Region "Declaration"

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' When True and no scale work is active, DrawSelectedFigure lays a grey diagonal hatch
        ''' over the image area.
        ''' </summary>
        Public MarkSelection As Boolean
#End If

#End Region

        ''' <summary>
        ''' Draws the figure in its selected state. It uses the same load, cache and
        ''' Fit/Fill/Crop/Scale layout steps as DrawFigure, and adds overlays for the crop and scale
        ''' values, an optional hatch, and a frame. The frame uses frameBrush and width, or 2-pixel
        ''' red during _ScaleWork.
        ''' </summary>
        Public Overrides Sub DrawSelectedFigure(sender As WPImage, graph As Graphics, frameBrush As Brush, width As Integer)
            _ParentDPIX = sender._BaseItem.HorizontalResolution
            _ParentDPIY = sender._BaseItem.VerticalResolution

            ' Calling this function at scale to a classic graphics does not provide SourceOver, so we explicitly set it here. 
            graph.CompositingMode = Drawing2D.CompositingMode.SourceOver

            ' vrect stays the full frame in view pixels and is used for the outline. rect is
            ' shrunk in Fit mode and gets the image and the hatch.
            Dim rect, vrect As Rectangle
            vrect = sender.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions)))

            rect = vrect

            ' With nothing loaded and no file name, this branch does nothing, and the method ends
            ' at the empty frame below. The next branch handles a known file name with nothing
            ' loaded.
            If _CacheBitmap Is Nothing AndAlso _Bitmap Is Nothing AndAlso _Picture Is Nothing AndAlso String.IsNullOrEmpty(_FileName) Then
                ' Error while loading the image.
            ElseIf _CacheBitmap Is Nothing AndAlso _Bitmap Is Nothing AndAlso _Picture Is Nothing Then
                ' Insert errormessage into image.
                Dim countwait As Int32 = 0

' Target for retries. An IOError result or an exception jumps back here and opens a new Picture,
' for at most five attempts. Type Nothing is reported at once.
waitload:
                Dim P As Picture = Nothing
                Try
                    P = New Picture(_FileName, False, False)

                    Select Case P.ImageType
                        Case RenraRia.Picture.Type.[Nothing]
                            Dim sbb As New StringBuilder()
                            For i As Int32 = 0 To P.Error.Count - 1
                                sbb.AppendLine("Load Error: " & P.Error(i).Number & " Description: " & Err.Description)
                            Next
                            ' Uses the control's DefaultFont, while DrawFigure uses the view's
                            ' Font.
                            graph.DrawString(sbb.ToString(), DefaultFont, Brushes.Black, vrect)
                            P.Dispose()
                            Return
                        Case RenraRia.Picture.Type.IOError
                            countwait += 1
                            If countwait < 5 Then
                                GoTo waitload
                            End If
                            Dim sbb As New StringBuilder()
                            For i As Int32 = 0 To P.Error.Count - 1
                                sbb.AppendLine("Load Error: " & P.Error(i).Number & " Description: " & Err.Description)
                            Next
                            graph.DrawString(sbb.ToString(), DefaultFont, Brushes.Black, vrect)
                            P.Dispose()
                            Return
                        ' Any other image type is accepted and assigned below.
                        Case Else

                    End Select
                Catch ex As Exception
                    countwait += 1
                    If countwait < 5 Then
                        GoTo waitload
                    End If
                    Dim sb As New StringBuilder
                    sb.AppendLine(ex.Message)
                    If Not P Is Nothing Then
                        For i As Int32 = 0 To P.Error.Count - 1
                            sb.AppendLine("Load Error: " & P.Error(i).Number & " Description: " & Err.Description)
                        Next
                    End If
                    graph.DrawString(sb.ToString(), DefaultFont, Brushes.Black, vrect)
                    If Not P Is Nothing Then P.Dispose()
                    Return
                End Try

                If P Is Nothing Then Return

                ' A failure in the Picture setter is written to the application log with the file
                ' name and is not passed on. Drawing goes on with whatever state remains.
                Try
                    Picture = P
                Catch ex As Exception
                    AppFunctions.ProtokollAppendText("FileName " & IIf(_FileName Is Nothing, "Nothing", _FileName))
                    AppFunctions.ProtokollAppendText(ex.Message)
                End Try

            End If

            ' Recovers the bitmap from frame 0 when a Picture exists but _Bitmap is empty.
            If _Bitmap Is Nothing AndAlso Not _Picture Is Nothing Then
                _Bitmap = _Picture.Bitmap(0)
            End If

            ' Rebuilds the rotated cache with _Intern set, so the file link and metadata are kept.
            If _CacheBitmap Is Nothing AndAlso Not _Bitmap Is Nothing Then
                Try
                    _Intern = True
                    Image = _Bitmap
                Finally
                    _Intern = False
                End Try
            End If

            ' Still no cache, so only the frame is drawn and the hatch and overlays are skipped.
            If _CacheBitmap Is Nothing Then
                Using pn As New Pen(frameBrush, width)
                    graph.DrawRectangle(pn, rect)
                End Using
                Exit Sub
            End If

            ' Same letterboxing as DrawFigure. Example: a 200x200 view (aspect 1) and an image
            ' aspect of 1.5 give x = 200/1.5, about 133, so Y moves down by (200-133)>>1 = 33.
            If _Flags And FrameFlags.Fit Then
                Dim viewAspect As Double = rect.Width / rect.Height
                If Math.Round(_Aspect, 3) <> Math.Round(viewAspect, 3) Then
                    ' Klammer <> Abfrage, die verschiedenen Detla's ohne Probleme zu vergleichen
                    If _Aspect > viewAspect Then
                        Dim x As Int32 = rect.Width / _Aspect
                        rect.Y += (rect.Height - x) >> 1
                        rect.Height = x
                    Else
                        Dim x As Int32 = rect.Height * _Aspect
                        rect.X += (rect.Width - x) >> 1
                        rect.Width = x
                    End If
                End If
                graph.DrawImage(_CacheBitmap, rect, 0, 0, _CacheBitmap.Width, _CacheBitmap.Height, GraphicsUnit.Pixel)
            ElseIf _Flags And FrameFlags.Fill Then
                ' Cuts the source to the view aspect, centred, so the whole rect is covered.
                Dim imageArea As New Rectangle(0, 0, _CacheBitmap.Width, _CacheBitmap.Height)
                Dim viewAspect As Double = rect.Width / rect.Height
                If Math.Round(_Aspect, 3) <> Math.Round(viewAspect, 3) Then
                    ' Klammer <> Abfrage, die verschiedenen Delta's ohne Probleme zu vergleichen
                    If _Aspect > viewAspect Then
                        Dim x As Int32 = imageArea.Height * viewAspect
                        imageArea.X = (imageArea.Width - x) >> 1
                        imageArea.Width = x
                    Else
                        Dim x As Int32 = imageArea.Width / viewAspect
                        imageArea.Y = (imageArea.Height - x) >> 1
                        imageArea.Height = x
                    End If
                End If
                graph.DrawImage(_CacheBitmap, rect, imageArea.X, imageArea.Y, imageArea.Width, imageArea.Height, GraphicsUnit.Pixel)
            ElseIf _Flags And FrameFlags.Crop Then
                ' imageArea.X starts at the largest offset allowed, and _CropValue is clamped to
                ' it before use.
                Dim imageArea As New Rectangle(0, 0, _CacheBitmap.Width, _CacheBitmap.Height)
                Dim viewAspect As Double = rect.Width / rect.Height
                If Math.Round(_Aspect, 3) <> Math.Round(viewAspect, 3) Then
                    ' Klammer <> Abfrage, die verschiedenen Delta's ohne Probleme zu vergleichen
                    If _Aspect > viewAspect Then
                        Dim x As Int32 = imageArea.Height * viewAspect
                        imageArea.X = imageArea.Width - x

                        ' Check valid Values
                        If _CropValue > imageArea.X Then
                            _CropValue = imageArea.X
                        End If
                        ' For 180 and 270 degrees the offset counts from the far edge.
                        ' WorkMouseMove reverses the drag sign for the same angles.
                        Select Case _Angle
                            Case 180
                                imageArea.X -= CropValue
                                If imageArea.X < 0 Then
                                    imageArea.X = 0
                                End If
                            Case 270
                                imageArea.X -= CropValue
                                If imageArea.X < 0 Then
                                    imageArea.X = 0
                                End If
                            Case Else
                                If _CropValue < imageArea.X Then
                                    imageArea.X = _CropValue
                                Else
                                    _CropValue = imageArea.X
                                End If
                        End Select
                        imageArea.Width = x
                    Else
                        ' The view is wider than the image, so the offset applies to rows. Case
                        ' Else uses the already clamped _CropValue directly.
                        Dim x As Int32 = imageArea.Width / viewAspect
                        imageArea.Y = imageArea.Height - x

                        ' Check valid Values
                        If _CropValue > imageArea.Y Then
                            _CropValue = imageArea.Y
                        End If
                        Select Case _Angle
                            Case 180
                                imageArea.Y -= CropValue
                                If imageArea.Y < 0 Then
                                    imageArea.Y = 0
                                End If
                            Case 270
                                imageArea.Y -= CropValue
                                If imageArea.Y < 0 Then
                                    imageArea.Y = 0
                                End If
                            Case Else
                                imageArea.Y = _CropValue
                        End Select

                        imageArea.Height = x
                    End If
                End If
                graph.DrawImage(_CacheBitmap, rect, imageArea, GraphicsUnit.Pixel)

                ' The current crop offset is printed twice, black and then red one pixel lower
                ' right, as a shadowed label in the image's top-left corner.
                Using f As New Font("Arial", 10)
                    graph.DrawString(String.Format("Crop {0}", _CropValue), f, Brushes.Black, rect.X + 4, rect.Y + 4)
                    graph.DrawString(String.Format("Crop {0}", _CropValue), f, Brushes.Red, rect.X + 5, rect.Y + 5)
                End Using
            ElseIf _Flags And FrameFlags.Scale Then
                ' Scale is drawn only with a positive zoom; -1 is resolved through GetZoomFactor
                ' first.
                Dim viewAspect As Double = rect.Width / rect.Height
                Dim zoom As Double = sender._ZoomFaktor
                If zoom = -1 Then
                    zoom = sender.GetZoomFactor()
                End If
                If zoom > 0 Then

                    ' r is relative to the frame's top-left corner, which is why the drawing is
                    ' translated by rect.X and rect.Y first.
                    Dim r = ScaledToViewRectangle(sender)

                    Dim Stack = graph.Save()
                    graph.SetClip(rect)
                    graph.TranslateTransform(rect.X, rect.Y)
                    graph.DrawImage(_CacheBitmap, r, 0, 0, _CacheBitmap.Width, _CacheBitmap.Height, GraphicsUnit.Pixel)

                    ' After the translation, (4, 4) lies just inside the frame's top-left corner,
                    ' and the clip still applies.
                    Using f As New Font("Arial", 10)
                        graph.DrawString(String.Format("Scale {0} {1} {2}", _ScaleOrigin.X, _ScaleOrigin.Y, _ScaleFactor), f, Brushes.Black, 4, 4)
                        graph.DrawString(String.Format("Scale {0} {1} {2}", _ScaleOrigin.X, _ScaleOrigin.Y, _ScaleFactor), f, Brushes.Red, 5, 5)
                    End Using
                    ' The clip is reset before the outline, so the checkerboard border of the
                    ' whole scaled image shows even where it reaches past the frame. Restore then
                    ' undoes the translation.
                    graph.ResetClip()

                    graph.DrawRectangle(New Pen(New Drawing2D.HatchBrush(Drawing2D.HatchStyle.LargeCheckerBoard, Color.Red, Color.Transparent), 2), r)

                    graph.Restore(Stack)
                End If
            End If

            ' Mark Complete Image if Selected Picture
            If Not _ScaleWork AndAlso MarkSelection Then
                ' The hatch covers rect. In Fit mode that is the letterboxed image area, not the
                ' whole frame.
                Using hatchBrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.ForwardDiagonal, Color.FromArgb(128, Drawing.Color.Gray), Drawing.Color.Transparent)
                    graph.FillRectangle(hatchBrush, rect)
                End Using
            End If

            ' The outline always uses vrect, the full frame, whatever layout was drawn.
            If Not _ScaleWork Then
                Using pn As New Pen(frameBrush, width)
                    graph.DrawRectangle(pn, vrect)

                End Using
            Else
                Using pn As New Pen(Brushes.Red, 2)
                    graph.DrawRectangle(pn, vrect)
                End Using
            End If

        End Sub

        ''' <summary>
        ''' Tests the point in figure coordinates, against _Origin and _Dimensions, not in view
        ''' pixels.
        ''' </summary>
        Public Overrides Function ContainsPoint(item As Point) As Boolean

            Return New RectangleF(_Origin, _Dimensions).Contains(item)

        End Function

        ''' <summary>
        ''' Turns the cursor chosen by WorkMouseCursor into a drag mode, but only when no mode is
        ''' active. Other cursors and an active mode go to the base class. Both diagonal cursors
        ''' mean a free resize.
        ''' </summary>
        Public Overrides Function WorkMouseDown(cursor As Cursor, mode As ChangeFigureMode) As ChangeFigureMode

            Select Case mode
                Case ChangeFigureMode.None
                    Select Case cursor
                        Case Cursors.SizeAll
                            Return ChangeFigureMode.Move
                        Case Cursors.SizeNS
                            Return ChangeFigureMode.ResizeVertical
                        Case Cursors.SizeWE
                            Return ChangeFigureMode.ResizeHorizontal
                        Case Cursors.SizeNESW, Cursors.SizeNWSE
                            Return ChangeFigureMode.Resize
                    End Select
            End Select

            Return MyBase.WorkMouseDown(cursor, mode)

        End Function

        ''' <summary>
        ''' Without _ScaleWork, a drag moves the whole figure and returns False. With it, Select
        ''' Case compares Flags as a whole value, so only exactly Scale or exactly Crop are handled
        ''' and return True. Combined flags return False.
        ''' </summary>
        Public Overrides Function WorkMouseMove(delta As Size, sender As WPImage) As Boolean

            If Not _ScaleWork Then

                _Origin += delta
                Return False
            End If

            With Me
                Select Case .Flags
                    Case FrameFlags.Scale
                        Dim factor As PointF = ScaleCalcFactors(sender)
                        ' The pointer delta is divided by _ScaleFactor, so the image follows the
                        ' pointer at the current scale. Example: a delta of 10 at scale 2 moves
                        ' _ScaleOrigin by 5.
                        _ScaleOrigin.X += CInt(CSng(delta.Width / _ScaleFactor))
                        _ScaleOrigin.Y += CInt(CSng(delta.Height / _ScaleFactor))
                        Return True
                    Case FrameFlags.Crop ' Cropping Hälfte
                        ' A zoom of -1 is resolved through GetZoomFactor, like in the draw
                        ' methods.
                        Dim zoom As Double = sender._ZoomFaktor
                        Select Case zoom
                            Case -1 : zoom = sender.GetZoomFactor()
                            Case Else
                        End Select
                        Dim va As Double = (_Dimensions.Width / _Dimensions.Height)
                        ' Klammer <> Abfrage, die verschiedenen Delta's ohne Probleme zu vergleichen
                        If _Aspect > va Then
                            Select Case _Angle
                                Case 270, 180
                                    _CropValue += CInt(delta.Width * _CacheBitmapSize.Width / _Dimensions.Width * zoom)
                                Case Else
                                    _CropValue -= CInt(delta.Width * _CacheBitmapSize.Width / _Dimensions.Width * zoom)
                            End Select
                            If _CropValue < 0 Then
                                _CropValue = 0
                            End If
                        Else
                            Select Case _Angle
                                Case 270, 180
                                    _CropValue += CInt(delta.Height * _CacheBitmapSize.Height / _Dimensions.Height * zoom)
                                Case Else
                                    _CropValue -= CInt(delta.Height * _CacheBitmapSize.Height / _Dimensions.Height * zoom)
                            End Select
                            If _CropValue < 0 Then
                                _CropValue = 0
                            End If
                        End If
                        Return True
                    Case Else
                        Return False
                End Select
            End With

        End Function

        Public Overrides Function WorkMouseCursor(item As Point, rect As Rectangle, e As MouseEventArgs) As Cursor

            ' The grip band reaches mso pixels on both sides of each edge. Example: a
            ' MouseSensitivity of 8 gives mso = 4, so a pointer up to 3 pixels from an edge counts
            ' as on it.
            Dim mso As Int32 = MouseSensitivity >> 1
            If Rectangle.Inflate(rect, mso, mso).Contains(item) Then
                Dim left As Boolean = Math.Abs(item.X - rect.Left) < mso
                Dim top As Boolean = Math.Abs(item.Y - rect.Y) < mso
                Dim right As Boolean = Math.Abs(item.X - rect.Right) < mso
                Dim bottom As Boolean = Math.Abs(item.Y - rect.Bottom) < mso

                ' Select Case True takes the first case that holds, so corners win over single
                ' edges.
                Select Case True
                    Case left AndAlso top
                        ' ContentAlignment's top-row values are the smallest and its bottom-row
                        ' values the largest. So "<= TopRight" means a top anchor and ">=
                        ' BottomLeft" a bottom anchor. A grip on a side where the anchor
                        ' _OriginPosition lies gives SizeAll (move) instead of a resize. Example:
                        ' with anchor TopLeft, the left edge gives SizeAll and the right edge
                        ' gives SizeWE.
                        If _OriginPosition <= ContentAlignment.TopRight OrElse (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNWSE
                    Case right AndAlso bottom
                        If _OriginPosition >= ContentAlignment.BottomLeft OrElse (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNWSE
                    Case left AndAlso bottom
                        If _OriginPosition >= ContentAlignment.BottomLeft OrElse (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNESW
                    Case right AndAlso top
                        If _OriginPosition <= ContentAlignment.TopRight OrElse (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNESW
                    Case left
                        If (_OriginPosition And (ContentAlignment.TopLeft Or ContentAlignment.MiddleLeft Or ContentAlignment.BottomLeft)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeWE
                    Case right
                        If (_OriginPosition And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeWE
                    Case top
                        If _OriginPosition <= ContentAlignment.TopRight Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNS
                    Case bottom
                        If _OriginPosition >= ContentAlignment.BottomLeft Then
                            Return Cursors.SizeAll
                        End If
                        Return Cursors.SizeNS
                    ' Inside the band but near no edge, the pointer moves the figure.
                    Case Else
                        Return Cursors.SizeAll
                End Select

            End If

            ' Outside the grip band, the base class chooses the cursor.
            Return MyBase.WorkMouseCursor(item, rect, e)

        End Function

    End Class

End Class
