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

        Public Overrides Sub PrintFigure(ByVal Page As PageSettings, ByVal PrintGraphics As Graphics)
            ' Trailing spaces count toward the measured width and the alignment.
            Using FustyStrin As New StringFormat(StringFormatFlags.MeasureTrailingSpaces)
                Select Case _Alignment
                    Case ContentAlignment.BottomCenter
                        FustyStrin.Alignment = StringAlignment.Center
                        FustyStrin.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.BottomLeft
                        FustyStrin.Alignment = StringAlignment.Near
                        FustyStrin.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.BottomRight
                        FustyStrin.Alignment = StringAlignment.Far
                        FustyStrin.LineAlignment = StringAlignment.Far

                    Case ContentAlignment.MiddleCenter
                        FustyStrin.Alignment = StringAlignment.Center
                        FustyStrin.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.MiddleLeft
                        FustyStrin.Alignment = StringAlignment.Near
                        FustyStrin.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.MiddleRight
                        FustyStrin.Alignment = StringAlignment.Far
                        FustyStrin.LineAlignment = StringAlignment.Center

                    Case ContentAlignment.TopCenter
                        FustyStrin.Alignment = StringAlignment.Center
                        FustyStrin.LineAlignment = StringAlignment.Near

                    Case ContentAlignment.TopLeft
                        FustyStrin.Alignment = StringAlignment.Near
                        FustyStrin.LineAlignment = StringAlignment.Near

                    Case ContentAlignment.TopRight
                        FustyStrin.Alignment = StringAlignment.Far
                        FustyStrin.LineAlignment = StringAlignment.Near
                End Select
                Dim TextToDraw As String
                If Not _TextServer Is Nothing Then
                    TextToDraw = _TextServer.FormattedText(_Text)
                    If _Dimensions.IsEmpty Then
                        _MeasureStringSize = Size.Empty
                    End If
                Else
                    TextToDraw = _Text
                End If
                ' Empty or null text prints nothing.
                If String.IsNullOrEmpty(TextToDraw) Then Return
                If IsPreviewPrint Then
                    If _Degrees = 0 AndAlso _Angle = 0 Then
                        Using NotRotatedFont As New Font(_FontFamilyName, _FontSize),
                            NotRotated As New SolidBrush(_TextColor)
                            PrintGraphics.DrawString(TextToDraw, NotRotatedFont, NotRotated, New RectangleF(_Origin, _Dimensions), FustyStrin)
                        End Using
                        Return
                    End If
                    ' Preview rotates about the rectangle centre by the quarter turn plus the free
                    ' angle in one transform; the saved state undoes it.
                    Dim gs = PrintGraphics.Save
                    Dim r As RectangleF = New RectangleF(_Origin, _Dimensions)
                    PrintGraphics.TranslateTransform(r.X + r.Width / 2, r.Y + r.Height / 2)
                    r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                    PrintGraphics.RotateTransform(_Degrees + _Angle)
                    Using RotatedFont As New Font(_FontFamilyName, _FontSize),
                        Rotated As New SolidBrush(_TextColor)
                        PrintGraphics.DrawString(TextToDraw, RotatedFont, Rotated, r, FustyStrin)
                    End Using
                    PrintGraphics.Restore(gs)
                    Return
                End If
                ' The measured size is cached and only reset when a text server is set and
                ' _Dimensions is empty, so formatted text is measured again on each print.
                If _MeasureStringSize.IsEmpty Then
                    Using MeasureFont As New Font(_FontFamilyName, _FontSize, _FontStyle)
                        _MeasureStringSize = Size.Ceiling(PrintGraphics.MeasureString(TextToDraw, MeasureFont, _Dimensions, FustyStrin))
                    End Using
                End If
                ' _Degrees is held at 0 only while Bounds is read, then restored, so XX is taken
                ' with no quarter turn; no early return may sit between these lines.
                Dim Degrees As Integer = _Degrees
                _Degrees = 0
                Dim XX As Rectangle = Rectangle.Ceiling(Bounds)
                _Degrees = Degrees
                Dim W, HH As Boolean
                ' A zero width or height falls back to the measured text size and shifts the edge
                ' back by half. For example, text 120 wide at X 300 gives XX.X 240 and Width 120.
                If XX.Width = 0 OrElse XX.Height = 0 Then
                    Dim TextSize As Size = Size.Ceiling(_MeasureStringSize)
                    If XX.Width = 0 Then
                        XX.Width = TextSize.Width
                        XX.X = XX.X - (TextSize.Width >> 1)
                    End If
                    If XX.Height = 0 Then
                        XX.Height = TextSize.Height
                        XX.Y = XX.Y - (TextSize.Height >> 1)
                    End If
                End If
                ' Bitmap throws on a zero width or height, so nothing is printed in that case.
                If XX.Size.IsEmpty Then Return
                Dim BB As New Bitmap(XX.Width, XX.Height, PixelFormat.Format32bppPArgb)
                ' Matching the target DPI keeps font point sizes at the same scale once the bitmap
                ' is drawn onto the page.
                BB.SetResolution(PrintGraphics.DpiX, PrintGraphics.DpiY)
                Using g = Graphics.FromImage(BB)
                    ' A transparent background means only the glyphs cover the page beneath.
                    g.Clear(Color.Transparent)
                    If _Angle = 0 Then
                        Using NotRotatedFont As New Font(_FontFamilyName, _FontSize),
                            NotRotated As New SolidBrush(_TextColor)
                            Dim P As Point = Point.Empty
                            ' With a zero-size layout rectangle, DrawString aligns the text to the
                            ' point P. So Far needs P at the right or bottom edge to keep the text
                            ' inside the bitmap.
                            If _Dimensions.Width = 0 Then
                                Select Case _Alignment
                                    Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                                        P.X = XX.Width >> 1

                                    Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                                        P.X = XX.Width
                                End Select
                            End If
                            If _Dimensions.Height = 0 Then
                                Select Case _Alignment
                                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                                        P.Y = XX.Height >> 1

                                    Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                                        P.Y = XX.Height
                                End Select
                            End If

                            g.DrawString(TextToDraw, NotRotatedFont, NotRotated, New RectangleF(P, _Dimensions), FustyStrin)
                        End Using
                    Else
                        Dim gs = PrintGraphics.Save
                        Dim r As RectangleF = New RectangleF(_Origin, _Dimensions)
                        g.TranslateTransform(XX.Width / 2, XX.Height / 2)
                        r.Location = New PointF(-r.Width / 2, -r.Height / 2)
                        ' With no layout width, r.X places the aligned text so it spans the bitmap
                        ' centre. Near starts at -w/2, Center centres on 0, and Far ends at w/2,
                        ' where w is the measured width.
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

                        g.RotateTransform(_Angle)
                        Using RotatedFont As New Font(_FontFamilyName, _FontSize),
                            Rotated As New SolidBrush(_TextColor)
                            g.DrawString(TextToDraw, RotatedFont, Rotated, r, FustyStrin)
                        End Using
                        PrintGraphics.Restore(gs)
                    End If
                End Using
                ' Quarter turns are applied by turning the finished bitmap, not by a transform;
                ' only exactly 90, 180 and 270 turn it, and any other value leaves it as drawn.
                ' RotateFlip turns clockwise, so 90 maps to Rotate270 to keep the same direction
                ' as RotateTransform.
                Select Case _Degrees
                    Case 90
                        BB.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    Case 180
                        BB.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Case 270
                        BB.RotateFlip(RotateFlipType.Rotate90FlipNone)
                End Select

                ' The bitmap is stretched into Bounds taken with _Degrees restored, so it is
                ' scaled to whatever rectangle Bounds gives for the turned figure.
                PrintGraphics.DrawImage(BB, Rectangle.Ceiling(Bounds), New Rectangle(0, 0, BB.Width, BB.Height), GraphicsUnit.Pixel)

            End Using

        End Sub

    End Class
#End Region
End Class
