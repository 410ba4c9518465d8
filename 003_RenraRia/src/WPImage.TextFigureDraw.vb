Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.WindowsAPICodePack.Shell
Imports AppFunctions


Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class TextFigure
        Inherits FigureItem
        Implements FigureTextClient

        ''' <summary>
        ''' Text is placed in one of three ways. With _RelativeTextSize the font is scaled to the
        ''' image resolution and zoom. With no rotation the text is drawn straight into the view
        ''' rectangle at _FontSize. Otherwise it is drawn at _FontSize and turned about the
        ''' rectangle's center. Every branch uses the same StringFormat, so the alignment chosen
        ''' first applies to all of them.
        ''' </summary>
        Public Overrides Sub DrawFigure(ByVal imgView As WPImage, ByVal g As Graphics)


            ' MeasureTrailingSpaces keeps trailing blanks in both measuring and layout, so text
            ' ending in spaces is not reported narrower than what is drawn.
            Using strf As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)

                Dim drawText As String

                ' Each ContentAlignment value names a row and a column. The column goes to
                ' Alignment (Left Near, Center Center, Right Far) and the row goes to
                ' LineAlignment (Top Near, Middle Center, Bottom Far). A value outside these nine
                ' cases leaves both at their default, Near.
                Select Case _Alignment
                    Case ContentAlignment.BottomCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.BottomLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.BottomRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.MiddleCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.MiddleLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.MiddleRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.TopCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Near
                    Case ContentAlignment.TopLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Near
                    Case ContentAlignment.TopRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Near
                End Select


                ' Without a text server the stored text is drawn as it is.
                If _TextServer Is Nothing Then
                    drawText = _Text
                Else
                    drawText = _TextServer.FormattedText(_Text)
                    ' Formatted text can differ from one paint to the next, and with no fixed size
                    ' there is no layout box to hold it, so the cached measurement is cleared to
                    ' force a new one below.
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                End If

                ' The measured size is kept in _MeasureStringSize and computed only while it is
                ' empty, so it is measured once until something resets it.
                If _MeasureStringSize.IsEmpty Then
                    ' The point size is converted from the screen's DPI to the image's vertical
                    ' resolution. For example, 12 points with DpiX 96 and a resolution of 300
                    ' gives 12 / 96 * 300 = 37.5. _Dimensions is passed as the layout area, and
                    ' Size.Ceiling rounds each side up, so 80.2 x 19.6 becomes 81 x 20.
                    Using f As New Font(_FontFamilyName, _FontSize / g.DpiX * imgView._BaseItem.VerticalResolution)
                        If _MeasureStringSize.IsEmpty Then
                            _MeasureStringSize = Size.Ceiling(g.MeasureString(drawText, f, _Dimensions, strf))
                        End If
                    End Using
                End If
                ' This branch scales the font itself and stacks several transforms, so g's state
                ' is saved first and restored afterwards.
                If _RelativeTextSize Then
                    Dim s = g.Save()
                    ' Point.Round and Size.Ceiling turn the float origin and size into a
                    ' whole-pixel rectangle before it is mapped into the view.
                    Dim r = CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)

                    ' A negative ZoomFactor is replaced by GetZoomFactor, and zoomF then scales
                    ' the font below.
                    Dim zoomF As Single = imgView.ZoomFactor
                    If zoomF < 0 Then
                        zoomF = imgView.GetZoomFactor
                    End If
                    ' The origin moves to the rectangle's mapped top-left corner, and the axes
                    ' turn by -_Degrees about that point, so the whole block turns around its
                    ' anchor.
                    g.TranslateTransform(r.X, r.Y)
                    g.RotateTransform(-_Degrees)
                    ' r is recentered on the new origin. Together with the later shift by half the
                    ' size, the box's top-left lands back on the anchor.
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    ' With zero width only the vertical placement is corrected, so the anchor sits
                    ' at the text's top, middle or bottom. For example, with a height of 40 and a
                    ' middle alignment, r.Y goes from -20 to -40, and after the later shift of 20
                    ' the box runs from -20 to 20 around the anchor. With a bottom alignment r.Y
                    ' becomes -60 and the box ends at the anchor.
                    If r.Width = 0 Then
                        Select Case _Alignment
                            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                r.Y -= r.Height / 2 'Rahmen  ist verschoben
                            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                r.Y -= r.Height
                        End Select
                    End If
                    ' This shift puts the box's center at the origin, so the _Angle rotation on
                    ' the next line turns the text about that center.
                    g.TranslateTransform(r.Width / 2, r.Height / 2)
                    If _Angle <> 0 Then g.RotateTransform(_Angle)
                    ' The font size is the resolution-converted size times the zoom. For example,
                    ' 37.5 at zoom 0.5 gives 18.75, so the text scales with the displayed image.
                    Using fnt2 As New Font(_FontFamilyName, CSng(_FontSize / g.DpiX * imgView._BaseItem.VerticalResolution * zoomF), _FontStyle), b As New SolidBrush(_TextColor)
                        g.DrawString(drawText, fnt2, b, r, strf)
                    End Using


                    ' Restoring drops both translations and both rotations, so g keeps its earlier
                    ' transform for whatever is drawn next.
                    g.Restore(s)
                ElseIf _Degrees = 0 AndAlso _Angle = 0 Then

                    ' Unlike the relative branch, this font uses _FontSize with no scaling by
                    ' resolution or zoom.
                    Using fnt2 As New Font(_FontFamilyName, _FontSize, _FontStyle), b As New SolidBrush(_TextColor)
                        ' Drawing errors are written to the log instead of thrown, so an exception
                        ' from DrawString does not leave this method.
                        Try
                            g.DrawString(drawText, fnt2, b, CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF), strf)
                        Catch ex As ArgumentException
                            Dim txt As New System.Text.StringBuilder
                            ' For an ArgumentException the message and parameter name are logged,
                            ' then each Data entry as a tab and its key, followed by its value on
                            ' the next line.
                            ProtokollAppendText(ex.Message & vbNewLine & "Param: " & ex.ParamName)
                            Dim e As IDictionaryEnumerator = ex.Data.GetEnumerator
                            While e.MoveNext
                                Dim item As DictionaryEntry = e.Current
                                ProtokollAppendText(vbTab & item.Key.ToString & vbNewLine & item.Value.ToString)

                            End While
                        Catch ex As Exception
                            ' Any other exception logs only its message.
                            ProtokollAppendText(ex.Message)
                        End Try
                    End Using

                Else 'turntext
                    ' Turned text is rotated about the center of its view rectangle by the sum of
                    ' _Degrees and _Angle.
                    Dim s = g.Save
                    Dim r = CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)

                    ' The origin moves to the rectangle's center, and r is recentered on it. For
                    ' example, a rectangle at (100, 50) sized 80 x 20 moves the origin to (140,
                    ' 60) and places r at (-40, -10).
                    g.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    g.RotateTransform(_Degrees + _Angle)

                    ' As in the unrotated branch, the font uses _FontSize unscaled, and here no
                    ' style is given.
                    Using fnt2 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        g.DrawString(drawText, fnt2, b, r, strf)
                    End Using

                    g.Restore(s)
                End If

            End Using

        End Sub

        ''' <summary>
        ''' The text is drawn the same way as in DrawFigure, and frames in the selection brush are
        ''' added on top. The three branches match DrawFigure's and differ only in what gets framed.
        ''' </summary>
        Public Overrides Sub DrawSelectedFigure(ByVal imgView As WPImage, ByVal g As Graphics, ByVal selBrush As Brush, penWidth As Integer)
            Using strf As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
                Dim drawText As String
                Select Case _Alignment
                    Case ContentAlignment.BottomCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.BottomLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.BottomRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Far
                    Case ContentAlignment.MiddleCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.MiddleLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.MiddleRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.TopCenter
                        strf.Alignment = StringAlignment.Center
                        strf.LineAlignment = StringAlignment.Near
                    Case ContentAlignment.TopLeft
                        strf.Alignment = StringAlignment.Near
                        strf.LineAlignment = StringAlignment.Near
                    Case ContentAlignment.TopRight
                        strf.Alignment = StringAlignment.Far
                        strf.LineAlignment = StringAlignment.Near
                End Select


                If _TextServer Is Nothing Then
                    drawText = _Text
                Else
                    drawText = _TextServer.FormattedText(_Text)
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                End If

                ' The same cached measurement as in DrawFigure is made before the name fallback,
                ' so it is based on the real text.
                If _MeasureStringSize.IsEmpty Then
                    Using f As New Font(_FontFamilyName, _FontSize / g.DpiX * imgView._BaseItem.VerticalResolution)
                        _MeasureStringSize = Size.Ceiling(g.MeasureString(drawText, f, _Dimensions, strf))
                    End Using
                End If
                ' A figure with no text draws its name while selected, so an empty text figure
                ' still shows something.
                If String.IsNullOrEmpty(drawText) Then drawText = _Name
                If _RelativeTextSize Then
                    Dim s = g.Save
                    Dim r = CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)
                    Dim zoomF As Single = imgView.ZoomFactor
                    If zoomF < 0 Then
                        zoomF = imgView.GetZoomFactor
                    End If

                    ' This is the same transform chain as in DrawFigure, so the frame below lines
                    ' up with the text.
                    g.TranslateTransform(r.X, r.Y)
                    g.RotateTransform(-_Degrees)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    If r.Width = 0 Then
                        Select Case _Alignment
                            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                r.Y -= r.Height / 2 'Rahmen  ist verschoben
                            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                r.Y -= r.Height
                        End Select
                    End If
                    g.TranslateTransform(r.Width / 2, r.Height / 2)
                    If _Angle <> 0 Then g.RotateTransform(_Angle)
                    Using fnt2 As New Font(_FontFamilyName, CSng(_FontSize / g.DpiX * imgView._BaseItem.VerticalResolution * zoomF), _FontStyle), b As New SolidBrush(_TextColor)
                        g.DrawString(drawText, fnt2, b, r, strf)
                        Using p As New Pen(selBrush, penWidth)
                            ' The frame follows the rotated text box. Its width is at least 5, so
                            ' a zero-width box still shows as a narrow bar.
                            g.DrawRectangle(p, r.X, r.Y, Math.Max(r.Width, 5), r.Height)

                            ' The restore comes before the next two shapes, so they are drawn in
                            ' plain, unrotated view coordinates.
                            g.Restore(s)
                            ' Bounds is framed as an axis-aligned rectangle in the view; it is the
                            ' same area that ContainsPoint tests.
                            g.DrawRectangle(p, imgView.RectangleToView(Rectangle.Ceiling(Bounds)))
                            ' A red "Y" in 10-point type is centered on the view position of
                            ' _Origin, marking the anchor.
                            g.DrawString(
                                "Y", New Font(_FontFamilyName, 10), Brushes.Red, CType(imgView.PointToView(Point.Truncate(_Origin)), PointF),
                                New StringFormat With {
                                    .Alignment = StringAlignment.Center,
                                    .LineAlignment = StringAlignment.Center
                                })
                        End Using
                    End Using


                ElseIf _Degrees = 0 AndAlso _Angle = 0 Then

                    ' The unrotated text and its frame use the same view rectangle, so the frame
                    ' outlines the layout box exactly.
                    Using fnt2 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        g.DrawString(drawText, fnt2, b, CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF), strf)
                    End Using
                    Using p As New Pen(selBrush, penWidth)
                        g.DrawRectangle(p, imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))))
                    End Using
                Else 'turntext
                    Dim mm = g.Save

                    Dim r = CType(imgView.RectangleToView(New Rectangle(Point.Round(_Origin), Size.Ceiling(_Dimensions))), RectangleF)


                    g.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    g.RotateTransform(_Degrees + _Angle)

                    Using fnt3 As New Font(_FontFamilyName, _FontSize), b As New SolidBrush(_TextColor)
                        g.DrawString(drawText, fnt3, b, r, strf)
                    End Using

                    ' The frame is drawn before the restore, so it turns with the text around the
                    ' same center.
                    Using p As New Pen(selBrush, penWidth)
                        g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
                    End Using
                    g.Restore(mm)
                End If

            End Using
        End Sub
    End Class
End Class
