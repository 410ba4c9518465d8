' Prints a text figure onto a page's Graphics by one of two paths. In preview printing the text is
' drawn straight onto the page, and the page transform is turned about the figure's centre by the
' quarter-turn degrees plus the free angle. Otherwise the text is drawn into a transparent bitmap
' sized from Bounds, or from the measured text size where a side is zero. The free angle is
' applied inside that bitmap, the quarter turn is applied with RotateFlip, and the bitmap is then
' stretched into Bounds. The measured size is cached in _MeasureStringSize between prints.
Option Strict Off
Option Explicit On
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Accord.Imaging
Imports System.Drawing.Text

Imports IxteRio.IxteRio

Partial Public Class WPImage
    Inherits UserControl

#Region "Figures"
    Partial Public Class TextFigure
        Inherits FigureItem
        Implements FigureTextClient

        ''' <summary>
        ''' Draws the figure's text onto PrintGraphics, which the caller supplies. Page is not read
        ''' here.
        ''' </summary>
        Public Overrides Sub PrintFigure(ByVal Page As PageSettings, ByVal PrintGraphics As Graphics)
            Using textFormat As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
                ' Maps each of the nine ContentAlignment values to a horizontal Alignment and a
                ' vertical LineAlignment. Any other value keeps the StringFormat defaults of Near
                ' for both.
                Select Case _Alignment
                    Case ContentAlignment.BottomCenter
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.BottomLeft
                        textFormat.Alignment = StringAlignment.Near
                        textFormat.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.BottomRight
                        textFormat.Alignment = StringAlignment.Far
                        textFormat.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.MiddleCenter
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.MiddleLeft
                        textFormat.Alignment = StringAlignment.Near
                        textFormat.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.MiddleRight
                        textFormat.Alignment = StringAlignment.Far
                        textFormat.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.TopCenter
                        textFormat.Alignment = StringAlignment.Center
                        textFormat.LineAlignment = StringAlignment.Near

                    Case ContentAlignment.TopLeft
                        textFormat.Alignment = StringAlignment.Near
                        textFormat.LineAlignment = StringAlignment.Near

                    Case ContentAlignment.TopRight
                        textFormat.Alignment = StringAlignment.Far
                        textFormat.LineAlignment = StringAlignment.Near
                End Select
                Dim TextToDraw As String
                ' With a text server the text is formatted on each print. When the figure has no
                ' dimensions, the cached size is cleared so that it is measured again further down
                ' for this formatted text.
                If Not _TextServer Is Nothing Then
                    TextToDraw = _TextServer.FormattedText(_Text)
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                Else
                    TextToDraw = _Text
                End If
                ' Returns before any transform, font or bitmap is created, so empty text leaves
                ' the page untouched.
                If String.IsNullOrEmpty(TextToDraw) Then Return
                If IsPreviewPrint Then
                    If _Degrees = 0 AndAlso _Angle = 0 Then
                        Using NotRotatedFont As New Font(_FontFamilyName, _FontSize),
                            NotRotated As New SolidBrush(_TextColor)
                            PrintGraphics.DrawString(TextToDraw, NotRotatedFont, NotRotated, New RectangleF(_Origin, _Dimensions), textFormat)
                        End Using
                        Return
                    End If
                    ' Saves the page state, moves the origin to the centre of the figure
                    ' rectangle, and places the rectangle so that its centre sits on that origin.
                    ' The rotation then turns the text about its own centre. For example, origin
                    ' (100,50) with size 200x40 translates to (200,70) and r starts at (-100,-20).
                    ' The Restore call keeps the transform from reaching figures printed later.
                    Dim gs = PrintGraphics.Save
                    Dim r As RectangleF = New RectangleF(_Origin, _Dimensions)
                    PrintGraphics.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    PrintGraphics.RotateTransform(_Degrees + _Angle)
                    Using RotatedFont As New Font(_FontFamilyName, _FontSize),
                        Rotated As New SolidBrush(_TextColor)
                        PrintGraphics.DrawString(TextToDraw, RotatedFont, Rotated, r, textFormat)
                    End Using
                    PrintGraphics.Restore(gs)
                    Return
                End If
                ' Measures only when no size is cached, with _Dimensions as the layout size.
                ' Size.Ceiling rounds up, so 119.3 x 18.6 becomes 120 x 19.
                If _MeasureStringSize.IsEmpty Then
                    Using MeasureFont As New Font(_FontFamilyName, _FontSize, _FontStyle)
                        _MeasureStringSize = Size.Ceiling(PrintGraphics.MeasureString(TextToDraw, MeasureFont, _Dimensions, textFormat))
                    End Using
                End If
                ' _Degrees is held at 0 only while Bounds is read, then restored, so printRect is taken
                ' with no quarter turn; no early return may sit between these lines.
                Dim Degrees As Integer = _Degrees
                _Degrees = 0
                Dim printRect As Rectangle = Rectangle.Ceiling(Bounds)
                _Degrees = Degrees
                Dim W, HH As Boolean
                ' A zero width or height falls back to the measured text size and shifts the edge
                ' back by half. For example, text 120 wide at X 300 gives printRect.X 240 and Width 120.
                If printRect.Width = 0 OrElse printRect.Height = 0 Then
                    Dim TextSize As Size = Size.Ceiling(_MeasureStringSize)
                    If printRect.Width = 0 Then
                        printRect.Width = TextSize.Width
                        printRect.X = printRect.X - (TextSize.Width >> 1)
                    End If
                    If printRect.Height = 0 Then
                        printRect.Height = TextSize.Height
                        printRect.Y = printRect.Y - (TextSize.Height >> 1)
                    End If
                End If
                ' Returns when the rectangle has zero width and zero height even after the
                ' fallback, for example when the cached measured size is also empty.
                If printRect.Size.IsEmpty Then Return
                ' The resolution is set to the printer's DPI, so point-sized fonts come out in the
                ' bitmap at the same physical size they would have on the page.
                Dim printBitmap As New Bitmap(printRect.Width, printRect.Height, PixelFormat.Format32bppPArgb)
                printBitmap.SetResolution(PrintGraphics.DpiX, PrintGraphics.DpiY)
                Using g = Graphics.FromImage(printBitmap)
                    ' A transparent background means that only the glyphs cover what is already on
                    ' the page when the bitmap is drawn.
                    g.Clear(Color.Transparent)
                    If _Angle = 0 Then
                        Using NotRotatedFont As New Font(_FontFamilyName, _FontSize),
                            NotRotated As New SolidBrush(_TextColor)
                            Dim P As Point = Point.Empty
                            ' With a zero-width layout rectangle, DrawString treats P.X as an
                            ' anchor line. Centre alignment puts that line at half the bitmap
                            ' width and Far puts it at the right edge. For example, a width of 120
                            ' gives P.X 60 for centre and 120 for right, while left stays at 0.
                            If _Dimensions.Width = 0 Then
                                Select Case _Alignment
                                    Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                                        P.X = printRect.Width >> 1

                                    Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                                        P.X = printRect.Width
                                End Select
                            End If
                            ' Applies the same anchor rule vertically. Middle alignment uses half
                            ' the height and bottom alignment uses the full height.
                            If _Dimensions.Height = 0 Then
                                Select Case _Alignment
                                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                        P.Y = printRect.Height >> 1

                                    Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                        P.Y = printRect.Height
                                End Select
                            End If

                            g.DrawString(TextToDraw, NotRotatedFont, NotRotated, New RectangleF(P, _Dimensions), textFormat)
                        End Using
                    Else
                        Dim gs = PrintGraphics.Save
                        Dim r As RectangleF = New RectangleF(_Origin, _Dimensions)
                        ' The origin moves to the centre of the bitmap, not of the page. The
                        ' rectangle is then centred on it, so the later RotateTransform turns the
                        ' text about the middle of the bitmap.
                        g.TranslateTransform(printRect.Width / 2, printRect.Height / 2)
                        r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                        ' With zero width, r.X becomes an anchor offset by half the measured
                        ' width, so the text stays centred in the bitmap under every alignment.
                        ' For example, with a measured width of 120, left alignment gives r.X -60,
                        ' so the text runs from -60 to +60. Right alignment gives r.X 60, and
                        ' Far-aligned text ends there.
                        If _Dimensions.Width = 0 Then
                            Select Case _Alignment
                                Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                                    r.X = -_MeasureStringSize.Width / 2

                                Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                                    r.X = 0

                                Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                                    r.X = _MeasureStringSize.Width / 2
                            End Select
                        End If
                        ' Applies the same rule vertically with the measured height. Top alignment
                        ' starts the text half a height above the centre, and bottom alignment
                        ' ends it half a height below.
                        If _Dimensions.Height = 0 Then
                            Select Case _Alignment
                                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                                    r.Y = -_MeasureStringSize.Height / 2

                                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                    r.Y = 0

                                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                    r.Y = _MeasureStringSize.Height / 2
                            End Select
                        End If

                        ' The rotation comes after the translation, so the free angle turns the
                        ' text about the bitmap centre rather than its corner.
                        g.RotateTransform(_Angle)
                        Using RotatedFont As New Font(_FontFamilyName, _FontSize),
                            Rotated As New SolidBrush(_TextColor)
                            g.DrawString(TextToDraw, RotatedFont, Rotated, r, textFormat)
                        End Using
                        PrintGraphics.Restore(gs)
                    End If
                End Using
                ' Applies the quarter turn to the finished bitmap. RotateFlip turns clockwise, so
                ' 90 degrees uses Rotate270, which is a counter-clockwise quarter turn. A 90 or
                ' 270 turn swaps the bitmap's width and height. Any other value of _Degrees leaves
                ' the bitmap as drawn.
                Select Case _Degrees
                    Case 90
                        printBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    Case 180
                        printBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Case 270
                        printBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                End Select

                ' Bounds is read again here with the real _Degrees, unlike printRect. The whole
                ' bitmap, in pixels, is scaled to fill that rectangle.
                PrintGraphics.DrawImage(printBitmap, Rectangle.Ceiling(Bounds), New Rectangle(0, 0, printBitmap.Width, printBitmap.Height), GraphicsUnit.Pixel)

            End Using

        End Sub

    End Class
#End Region
End Class
