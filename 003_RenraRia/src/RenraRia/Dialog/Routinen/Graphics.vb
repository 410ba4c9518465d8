' Paints gradient bars used as control backgrounds in several looks: a flat two-stop bar, a
' four-stop bar with separate upper and lower gradients, and glass bars made of two half-height
' gradients plus a white gloss, with pressed variants. Every look has a Draw routine for a
' rectangle, and most also have one for a GraphicsPath that clips to the path and restores the
' caller's clip afterwards. The Get*Image and Get*Brush functions render these routines into a new
' bitmap, and the brush forms limit the width to 32 and tile it. The GenerateBackgroundImage
' routines render a narrow bitmap as tall as a control, taking the colour from an argument or from
' the control's Tag, and set it as a stretched background. Colour variants are chosen from the bar
' colour's HSL brightness through RGBHSL, and the OS routines choose a look from
' skin.Skin.SkinStyle.
Option Strict On
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports RenraRia.ColorUtilities

Namespace RenraRia.Dialog.Routinen
''' <summary>
''' Every member is Shared, so the class is used like a module. Inside it, the plain name Graphics
''' refers to this class rather than to System.Drawing.Graphics, which is why every drawing
''' parameter and local spells out the full System.Drawing.Graphics name.
''' </summary>
Public Class Graphics

    ''' <summary>
    ''' Standard has the value 0, so a field of this type that was never assigned reads as Standard.
    ''' </summary>
    Public Enum ColorButtonStyle As Integer
        Standard
        Flat
        UserControl
        Modern
    End Enum

    Public Enum Text3DDirection As Integer
        ''' <summary>
        ''' Unknown is set to -1 so that None keeps the value 0 and the later members count on from
        ''' it: UpperLeft is 1 and LowerRight is 2. A zero-initialised field of this type therefore
        ''' reads as None, never as Unknown.
        ''' </summary>
        Unknown = -1
        None
        UpperLeft
        LowerRight
    End Enum

    ' Graphics Anwendung! Standartn Zeichenfarben für Maussteuerung
    Public Shared FramePen As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(112, 112, 112))
    ''' <summary>
    ''' These pens are single instances shared by every user of the class. Nothing here disposes
    ''' them, and a caller that disposes or changes one affects all other users. The fields are not
    ''' ReadOnly, so assigning a new pen replaces it for everyone.
    ''' </summary>
    Public Shared FramePenDisabled As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(173, 178, 181))
    Public Shared FramePenHover As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(183, 217, 237))
    Public Shared FramePenHoverDark As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(60, 127, 177))
    Public Shared FramePenToolstripHover As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(51, 153, 255))
    ' Graphics Anwendung! Standartn Zeichenfarben für mittelt Transparenz
    Public Shared BrushWhiteTransparent As New System.Drawing.SolidBrush(Color.FromArgb(128, Color.White)), BrushBlackTransparent As New System.Drawing.SolidBrush(Color.FromArgb(128, Color.Black))
    Public Shared PenWhiteTransparent As New System.Drawing.Pen(Color.FromArgb(128, Color.White)), PenBlackTransparent As New System.Drawing.Pen(Color.FromArgb(128, Color.Black))

    ''' <summary>
    ''' A public origin. Most gradient brushes start here, and the bitmap-sized rectangles are
    ''' placed here. Point is a Structure, so ReadOnly keeps its value fixed.
    ''' </summary>
    Public Shared ReadOnly ZeroPoint As Point = New Point(0, 0)
    ''' <summary>
    ''' This is the start point of the flat and four-stop gradients. Starting one unit left of and
    ''' above the origin puts the first colour just outside the filled rows. Because its X differs
    ''' from the end point's X of 0, the two brush points can never coincide, even when the height
    ''' is zero.
    ''' </summary>
    Private Shared ReadOnly MinusPoint As Point = New Point(-1, -1)

    ''' <summary>
    ''' These are the top and bottom colours of the white gloss laid over upper halves. It is white
    ''' at alpha 100 fading to alpha 30, so the bar colour shows through more strongly towards the
    ''' middle of the bar.
    ''' </summary>
    Private Shared ReadOnly UpperWhiteColor As Color = Color.FromArgb(100, 255, 255, 255)
    Private Shared ReadOnly UnderWhiteColor As Color = Color.FromArgb(30, 255, 255, 255)

    ''' <summary>
    ''' Selects the fixed colour sets in DrawWin8Bar and DrawVistaBar. Only UserDefined reads the
    ''' UserColor argument. Any value outside these six makes both routines return without drawing
    ''' anything.
    ''' </summary>
    Public Enum BarType As Integer
        Standard
        Hover
        Pressed
        Black
        BlackPressed
        UserDefined
    End Enum

    ''' <summary>
    ''' Integer division truncates toward zero, so Size(7, 5) divided by 2 gives Size(3, 2). A
    ''' Divisor of 0 throws DivideByZeroException.
    ''' </summary>
    Public Shared Function SizeDivision(ByVal Value As Size, ByVal Divisor As Integer) As Size
        Return New Size(Value.Width \ Divisor, Value.Height \ Divisor)
    End Function

    ''' <summary>
    ''' Divides as Double and rounds with CInt, which rounds halves to the even integer. Size(7, 5)
    ''' divided by 2.0 gives 3.5 and 2.5, which become Size(4, 2). A Divisor of 0.0 gives infinity
    ''' or NaN, and CInt rejects these with an OverflowException.
    ''' </summary>
    Public Shared Function SizeDivision(ByVal Value As Size, ByVal Divisor As Double) As Size
        Return New Size(CInt(Value.Width / Divisor), CInt(Value.Height / Divisor))
    End Function

    ''' <summary>
    ''' Single division keeps fractions, so SizeF(7, 5) divided by 2 gives SizeF(3.5, 2.5). A
    ''' Divisor of 0 gives infinity or NaN instead of throwing.
    ''' </summary>
    Public Shared Function SizeDivision(ByVal Value As SizeF, ByVal Divisor As Integer) As SizeF
        Return New SizeF(Value.Width / Divisor, Value.Height / Divisor)
    End Function

    ''' <summary>
    ''' Divides in Double precision, then narrows each result back to Single with CSng.
    ''' </summary>
    Public Shared Function SizeDivision(ByVal Value As SizeF, ByVal Divisor As Double) As SizeF
        Return New SizeF(CSng(Value.Width / Divisor), CSng(Value.Height / Divisor))
    End Function

    ''' <summary>
    ''' Konvertiert das 'Bild' anschließend in Grayscale
    ''' </summary>
    ''' <param name="Source">Bild, welches konvertiert wird</param>
    ''' <returns>Bitmap</returns>
    Public Shared Function ConvertBitmapColorToGray(ByVal Source As System.Drawing.Bitmap) As System.Drawing.Bitmap
        ' A missing source returns Nothing rather than throwing, so callers must check the result
        ' before using it.
        If Source Is Nothing Then Return Nothing
        ' Each output red, green and blue is 0.3 R + 0.59 G + 0.11 B of the source pixel, and the
        ' fourth row copies alpha unchanged. The weights add up to 1, so white stays white. Pure
        ' red (255, 0, 0) becomes a gray of about 76 in every channel.
        Dim matrix As ColorMatrix = New ColorMatrix(New Single()() {
            New Single() {0.3F, 0.3F, 0.3F, 0, 0},
            New Single() {0.59F, 0.59F, 0.59F, 0, 0},
            New Single() {0.11F, 0.11F, 0.11F, 0, 0},
            New Single() {0, 0, 0, 1, 0},
            New Single() {0, 0, 0, 0, 1}
            })
        ' The result is a new bitmap of the source's size in the default 32-bit ARGB format. The
        ' source is only read, and the caller owns the returned bitmap and must dispose it.
        Dim result As New System.Drawing.Bitmap(Source.Width, Source.Height)  ' Rec.GrY create non-canvas bitmap complete new
        Using ia As New ImageAttributes
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(result)
                Dim area As New System.Drawing.Rectangle(0, 0, result.Width, result.Height)
                ' The matrix is applied during drawing. DrawImage passes every source pixel
                ' through the attributes, so the conversion happens in a single pass into the new
                ' bitmap.
                ia.SetColorMatrix(matrix)
                ' The source rectangle covers the whole source in pixels and the destination
                ' covers the whole result, so the image is copied without scaling.
                g.DrawImage(Source, area, 0, 0, Source.Width, Source.Height, System.Drawing.GraphicsUnit.Pixel, ia)
            End Using
        End Using
        Return result
    End Function

    Public Shared Function ConvertBitmapInverse(ByVal Source As System.Drawing.Bitmap) As System.Drawing.Bitmap
        ' As with the grayscale filter, a missing source returns Nothing.
        If Source Is Nothing Then Return Nothing
        ' The -1 entries on the diagonal negate red, green and blue, and the last row adds 1 to
        ' each. Every colour channel becomes 1 minus its value, and alpha is kept. For example,
        ' (200, 50, 0) becomes (55, 205, 255).
        Dim matrix As ColorMatrix = New ColorMatrix(New Single()() {
            New Single() {-1, 0, 0, 0, 0},
            New Single() {0, -1, 0, 0, 0},
            New Single() {0, 0, -1, 0, 0},
            New Single() {0, 0, 0, 1, 0},
            New Single() {1, 1, 1, 0, 1}
            })
        ' A new bitmap of the same size that the caller must dispose. The source bitmap is left as
        ' it was.
        Dim result As New System.Drawing.Bitmap(Source.Width, Source.Height)   ' Invert create non-canvas bitmap complete new
        Using ia As New ImageAttributes()
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(result)
                Dim area As New System.Drawing.Rectangle(0, 0, result.Width, result.Height)
                ia.SetColorMatrix(matrix)
                g.DrawImage(Source, area, 0, 0, Source.Width, Source.Height, System.Drawing.GraphicsUnit.Pixel, ia)
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Fills one rectangle and disposes the brush in the Finally, even when FillRectangle throws.
    ''' Every caller here creates the brush inline for this single call. Passing a shared or reused
    ''' brush would leave it disposed afterwards.
    ''' </summary>
    Private Shared Sub FillAndDispose(ByVal g As System.Drawing.Graphics, ByVal b As Brush, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal hh As Integer)
        Try
            g.FillRectangle(b, x, y, w, hh)
        Finally
            b.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Zeichnet einen Glass Bar in dem größe und die Farbe
    ''' </summary>
    ''' <param name="Bounds">Farbige Rechteck</param>
    ''' <param name="BarColor">Die von welche Glass Bar erzeugt wird</param>
    ''' <param name="Gfx">Graphics: Zeichnet</param>
    Public Shared Sub DrawGlassBarLight(ByVal Bounds As Rectangle, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        ' The upper part covers rows 0 to hf and the lower part starts at hf + 1. Height 21 gives
        ' rows 0 to 10 and 11 to 20. The translation is undone at the end, so a transform set by
        ' the caller (a tool strip item's origin) survives.
        Dim hf As Integer = Bounds.Height >> 1
        ' Loading Graphics To Move The Specified Unit
        Gfx.TranslateTransform(Bounds.X, Bounds.Y)
        ' GetBrightness returns the HSL lightness from 0 to 1. Exactly 0 means red, green and blue
        ' are all zero. That case sets fixed lightness levels with SetBrightness, while the other
        ' bands pass factors to ModifyBrightness.
        Dim dk As Single = BarColor.GetBrightness ' Zur Feststellung der Helligkeit
        Select Case dk
            Case 0
                ' The lower brush spans brush rows 0 to hf, but the fill starts at hf + 1. A
                ' LinearGradientBrush repeats by default (WrapMode.Tile), so the lower part starts
                ' the gradient over near its first colour.
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf), BarColor, RGBHSL.SetBrightness(BarColor, 0.2)), 0, hf + 1, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf + 1), RGBHSL.SetBrightness(BarColor, 0.8), BarColor), 0, 0, Bounds.Width, hf + 1)
            ' Below lightness 0.3 the upper part starts from factor 2.0. From 0.3 upward, the Else
            ' band uses 1.6. In both bands the lower part runs from factor 0.8 to 1.3.
            Case Is < 0.3F
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf), RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, hf + 1, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf + 1), RGBHSL.ModifyBrightness(BarColor, 2.0), BarColor), 0, 0, Bounds.Width, hf + 1)
            Case Else
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf), RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, hf + 1, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(New PointF(0, 0), New Point(0, hf + 1), RGBHSL.ModifyBrightness(BarColor, 1.6), BarColor), 0, 0, Bounds.Width, hf + 1)
        End Select
        ' Reset Graphics State
        Gfx.TranslateTransform(-Bounds.X, -Bounds.Y)
    End Sub

    ''' <summary>
    ''' Zeichnet einen Glass Energy Ball Bar in dem <paramref name="BarPath"/> und die Farbe <paramref name="BarColor"/>
    ''' </summary>
    ''' <param name="BarPath">Die von welche Glass Bar erzeugt wird</param>
    ''' <param name="BarColor">Die Farbe der Bar</param>
    ''' <param name="Gfx">Graphics: Zeichnet</param>
    Public Shared Sub DrawGlassBarLight(ByVal BarPath As Drawing2D.GraphicsPath, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        ' The path's bounding box is truncated to whole pixels and used as the drawing area. The
        ' clip set next keeps the rectangular fills inside the path's real outline.
        Dim fs2 As Rectangle = Rectangle.Truncate(BarPath.GetBounds)
        ' The clip in force on entry is kept here and assigned back at the end, so the caller's
        ' clip is the same after the call.
        Dim intersects = Gfx.Clip
        Gfx.SetClip(BarPath, CombineMode.Intersect)
        ' This changes the caller's path object, and the new fill mode stays set on it after the
        ' call returns.
        BarPath.FillMode = FillMode.Alternate

        ' height is the row count of the lower part, and wheight is the row count of the upper
        ' part. A path 30 pixels high gives 15 and 16, so the lower fill starts at row 16 of the
        ' bounds.
        Dim height As Integer = fs2.Height >> 1
        Dim wheight As Integer = height + 1
        Dim sp As New PointF(0, wheight)
        Dim ep As New PointF(0, height)
        ' Loading Graphics To Move The Specified Unit
        Gfx.TranslateTransform(fs2.X, fs2.Y)
        ' Same bands and factors as the rectangle overload. The brushes start at ZeroPoint and use
        ' the end points computed above.
        Dim dk As Single = BarColor.GetBrightness ' Zur Feststellung der Helligkeit
        Select Case dk
            Case 0
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, BarColor, RGBHSL.SetBrightness(BarColor, 0.2)), 0, wheight, fs2.Width, height)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.SetBrightness(BarColor, 0.8), BarColor), 0, 0, fs2.Width, wheight)
            Case Is < 0.3F
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, wheight, fs2.Width, height)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 2.0), BarColor), 0, 0, fs2.Width, wheight)
            Case Else
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, wheight, fs2.Width, height)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 1.6), BarColor), 0, 0, fs2.Width, wheight)
        End Select
        ' Reset Graphics State
        Gfx.TranslateTransform(-fs2.X, -fs2.Y)
        ' The clip is restored only after the translation has been undone. Any transform the
        ' caller set before the call is kept, because the translation is reversed rather than
        ' reset.
        Gfx.Clip = intersects
    End Sub

    ''' <summary>
    ''' Erzeugt ein Bitmap mit einem Glass Bar in der größe und die Farbe
    ''' </summary>
    ''' <param name="BarSize">Default Grösse des Bitmaps</param>
    ''' <param name="BarColor">Default Farbe wird gezeichnet</param>
    ''' <param name="RotateFlip">Ursprüngliche Bild voll Rotiert oder gespiegelt</param>
    Public Shared Function GetGlassBarLightImage(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As System.Drawing.Bitmap
        ' Rendered into a 32-bit ARGB bitmap of BarSize, which the caller owns and must dispose.
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBarLight(recr, BarColor, dg)
        End Using

        ' The bar is drawn upright and then turned. A 90 or 270 degree RotateFlip returns a bitmap
        ' BarSize.Height wide and BarSize.Width high, with the gradient running across it.
        k.RotateFlip(RotateFlip)

        Return k
    End Function

    Public Shared Function GetGlassBarLightBrush(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        ' The gradient changes only from top to bottom, so 32 columns are enough for one tile.
        ' Wider sizes are cut to 32 and the height is kept, so a 100 by 24 request renders a 32 by
        ' 24 tile.
        If BarSize.Width > 32 Then BarSize.Width = 32
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBarLight(recr, BarColor, dg)
        End Using

        k.RotateFlip(RotateFlip)
        ' The brush is created before the bitmap is disposed. The returned TextureBrush belongs to
        ' the caller, who must dispose it.
        Dim tBrush As New TextureBrush(k)
        k.Dispose()
        ' Tile repeats the texture, so the brush can fill areas wider than its 32-pixel bitmap.
        tBrush.WrapMode = WrapMode.Tile

        Return tBrush
    End Function


    '-------------------------------------------------------------------------------------
    'Windows 8 Bar (Linear gradient with only two stops!)
    '-------------------------------------------------------------------------------------

    Public Shared Sub DrawWin8Bar(ByVal Bounds As Rectangle, ByVal Gfx As System.Drawing.Graphics, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing)
        ' tr is the top colour and tr2 the bottom colour of the single two-stop gradient.
        Dim tr, tr2 As System.Drawing.Color
        Select Case Style
            Case BarType.Standard
                ' The top gray rises by half the height up to 250, and the bottom falls by the
                ' same step below 234. Height 20 gives 244 over 224. Height 40 reaches the cap,
                ' giving 250 over 218.
                Dim tr3 As Integer = Math.Min(234 + (Bounds.Height >> 1), 250) ' Standard
                Dim tr4 As Integer = tr3 - 234
                Dim tr5 As Integer = 234 - tr4

                tr = Color.FromArgb(tr3, tr3, tr3)
                tr2 = Color.FromArgb(tr5, tr5, tr5)
            Case BarType.Hover
                ' Hover adds a blue tint with offsets of 9 and 17 at the top and 16 and 32 at the
                ' bottom. The caps 238 and 223 keep tr3 + 17 and tr5 + 32 at or below 255. Height
                ' 20 gives (237, 246, 254) over (217, 233, 249).
                Dim tr3 As Integer = Math.Min(227 + (Bounds.Height >> 1), 238) ' Hover
                Dim tr4 As Integer = tr3 - 227
                Dim tr5 As Integer = Math.Min(227 - tr4, 223)

                tr = Color.FromArgb(tr3, tr3 + 9, tr3 + 17)
                tr2 = Color.FromArgb(tr5, tr5 + 16, tr5 + 32)
            Case BarType.Pressed
                ' Pressed uses the same scheme with larger tint offsets. The caps 220 and 199 keep
                ' tr3 + 34 and tr5 + 56 within 255. Height 20 gives tr3 217 and tr5 197, which is
                ' (217, 235, 251) over (197, 225, 253).
                Dim tr3 As Integer = Math.Min(207 + (Bounds.Height >> 1), 220) ' Pressed
                Dim tr4 As Integer = tr3 - 207
                Dim tr5 As Integer = Math.Min(207 - tr4, 199)
                tr = Color.FromArgb(tr3, tr3 + 18, tr3 + 34)
                tr2 = Color.FromArgb(tr5, tr5 + 28, tr5 + 56)
            Case BarType.Black
' Also reached from the UserDefined branch when UserColor equals Color.Black, so that colour gets
' the same fixed near-black gradient as BarType.Black.
BlackBar:
                tr = Color.FromArgb(22, 22, 22)
                tr2 = Color.FromArgb(10, 10, 10)
            Case BarType.BlackPressed
                tr = Color.FromArgb(15, 15, 15)
                ' Color.FromArgb(0) has alpha 0, so the bottom of this gradient fades to fully
                ' transparent.
                tr2 = Color.FromArgb(0)
            Case BarType.UserDefined
                ' The user colour's HSL lightness chooses one of four colour pairs. A UserColor
                ' left at its default is Color.Empty. It has lightness 0 but is not equal to
                ' Color.Black, so it takes the SetBrightness pair with a transparent bottom.
                Dim brightness As Single = UserColor.GetBrightness
                Select Case brightness
                    Case 0
                        ' Color equality also compares the known-colour identity, not just the
                        ' ARGB value. A black built with Color.FromArgb(0, 0, 0) is therefore not
                        ' equal to Color.Black and takes the Else branch.
                        If UserColor = Color.Black Then
                            GoTo BlackBar
                        Else
                            tr = RGBHSL.SetBrightness(UserColor, 0.6)
                            tr2 = Color.FromArgb(0)
                        End If
                    Case Is < 0.3F
                        tr = RGBHSL.ModifyBrightness(UserColor, 1.7)
                        tr2 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                    ' Above 0.8 the pair stays close to the colour, with factors 1.2 and 0.9.
                    ' Between 0.3 and 0.8 the Else band spreads it wider, with 1.25 and 0.75.
                    Case Is > 0.8F
                        tr = RGBHSL.ModifyBrightness(UserColor, 1.2)
                        tr2 = RGBHSL.ModifyBrightness(UserColor, 0.9)
                    Case Else
                        tr = RGBHSL.ModifyBrightness(UserColor, 1.25)
                        tr2 = RGBHSL.ModifyBrightness(UserColor, 0.75)
                End Select
            Case Else
                Exit Sub
        End Select
        ' The gradient runs from MinusPoint to the bottom edge in the bar's own coordinates. This
        ' makes its colours the same wherever the bar sits on the surface.
        Dim ep = New Point(0, Bounds.Height)

        ' r keeps the bar's size but sits at the origin. The translation below moves it back onto
        ' Bounds, so the gradient and the fill share one coordinate system.
        Dim r = Bounds
        r.Location = Point.Empty

        Using b As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep, tr, tr2)
            Try
                Gfx.TranslateTransform(Bounds.X, Bounds.Y)
                Gfx.FillRectangle(b, r)
            Finally
                ' ResetTransform clears the whole world transform, including any transform the
                ' caller had set. Callers that draw with a transform must set it again after this
                ' call.
                Gfx.ResetTransform()
            End Try
        End Using
    End Sub

    Public Shared Sub DrawWin8Bar(ByVal BarPath As Drawing2D.GraphicsPath, ByVal Gfx As System.Drawing.Graphics, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing)
        ' The truncated bounds lose one column and move up one row before filling. The path clip
        ' still limits the painted pixels to the path's outline.
        Dim fs2 As Rectangle = Rectangle.Truncate(BarPath.GetBounds)
        fs2.Width -= 1
        fs2.Y -= 1
        Dim intersects = Gfx.Clip
        ' Save records the full graphics state, including the transform, and Restore in the
        ' Finally brings it back. So the ResetTransform inside does not leave the caller's
        ' transform cleared.
        Dim state = Gfx.Save
        Try
            Gfx.SetClip(BarPath, CombineMode.Intersect)
            BarPath.FillMode = Drawing2D.FillMode.Alternate

            Dim tr, tr2 As System.Drawing.Color
            Select Case Style
                Case BarType.Standard ' Selected (Standard)
                    ' The path overload uses fixed colours for Standard, Hover and Pressed. The
                    ' rectangle overload instead derives them from the bar height.
                    tr = Color.FromArgb(240, 240, 240)
                    tr2 = Color.FromArgb(229, 229, 229)
                Case BarType.Hover ' Wenn Ziel befindet
                    tr = Color.FromArgb(235, 244, 252)
                    tr2 = Color.FromArgb(220, 236, 252)
                Case BarType.Pressed
                    tr = Color.FromArgb(218, 236, 252)
                    tr2 = Color.FromArgb(196, 224, 252)
                Case BarType.Black
' Jump target used when UserColor equals Color.Black, giving it the BarType.Black colours.
BlackBar:
                    tr = Color.FromArgb(22, 22, 22)
                    tr2 = Color.FromArgb(10, 10, 10)
                Case BarType.BlackPressed
                    tr = Color.FromArgb(15, 15, 15)
                    tr2 = Color.FromArgb(0)
                Case BarType.UserDefined
                    ' Same lightness bands and factors as the rectangle overload, including the
                    ' transparent bottom for lightness 0.
                    Dim brightness As Single = UserColor.GetBrightness
                    Select Case brightness
                        Case 0
                            If UserColor = Color.Black Then
                                GoTo BlackBar
                            Else
                                tr = RGBHSL.SetBrightness(UserColor, 0.6)
                                tr2 = Color.FromArgb(0)
                            End If
                        Case Is < 0.3F
                            tr = RGBHSL.ModifyBrightness(UserColor, 1.7)
                            tr2 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                        Case Is > 0.8F
                            tr = RGBHSL.ModifyBrightness(UserColor, 1.2)
                            tr2 = RGBHSL.ModifyBrightness(UserColor, 0.9)
                        Case Else
                            tr = RGBHSL.ModifyBrightness(UserColor, 1.25)
                            tr2 = RGBHSL.ModifyBrightness(UserColor, 0.75)
                    End Select
                Case Else
                    ' Exit Sub still runs the outer Finally, so the clip and the saved state are
                    ' restored even when nothing is drawn.
                    Exit Sub
            End Select

            ' The gradient height comes from the truncated path bounds, so fractional bounds are
            ' rounded down before use.
            Dim ep = New Point(0, fs2.Height)
            Dim r = fs2
            r.Location = Point.Empty
            Using b As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep, tr, tr2)
                Try
                    Gfx.TranslateTransform(fs2.X, fs2.Y)
                    Gfx.FillRectangle(b, r)
                Finally
                    Gfx.ResetTransform()
                End Try
            End Using
        Finally
            ' The saved clip is assigned first. Restore then applies the state saved before
            ' SetClip, which holds that same clip and also the caller's transform.
            Gfx.Clip = intersects
            Gfx.Restore(state)
        End Try
    End Sub

    Public Shared Sub DrawVistaBar(ByVal Bounds As Rectangle, ByVal Gfx As System.Drawing.Graphics, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing)
        ' 3 % für Highlight oben
        Dim xadd As System.Int32 = CInt(-3 * Bounds.Height / 100) - 1
        ' tr to tr2 colours the upper part and tr3 to tr4 the lower part. The default xadd,
        ' negative 3 percent of the height minus 1, is kept only by the styles below that do not
        ' reassign it.
        Dim tr, tr2, tr3, tr4 As Color
        Select Case Style
            Case BarType.Standard
                tr = Color.FromArgb(250, 250, 250)
                tr2 = Color.FromArgb(230, 230, 230)
                tr3 = Color.FromArgb(219, 219, 219)
                tr4 = Color.FromArgb(207, 207, 207)
                ' Standard, Hover, Black and UserDefined switch xadd to positive 3 percent of the
                ' height minus 1, which shrinks the upper part. Pressed and BlackPressed keep the
                ' negative default, which enlarges it. CInt rounds halves to even, so height 50
                ' gives CInt(1.5) = 2 and xadd 1.
                xadd = CInt(3 * Bounds.Height / 100) - 1
            Case BarType.Hover
                tr = Color.FromArgb(234, 246, 253)
                tr2 = Color.FromArgb(194, 234, 255)
                tr3 = Color.FromArgb(186, 224, 249)
                tr4 = Color.FromArgb(167, 217, 245)
                xadd = CInt(3 * Bounds.Height / 100) - 1
            Case BarType.Pressed
                tr = Color.FromArgb(229, 244, 252)
                tr2 = Color.FromArgb(196, 229, 246)
                tr3 = Color.FromArgb(152, 209, 239)
                tr4 = Color.FromArgb(104, 179, 219)
            Case BarType.Black
' Also reached from UserDefined when UserColor equals Color.Black. That branch has already set the
' positive xadd, and this case sets the same value again.
BlackBar:
                tr = Color.FromArgb(162, 162, 162)
                tr2 = Color.FromArgb(73, 73, 73)
                tr3 = Color.FromArgb(1, 1, 1)
                tr4 = Color.FromArgb(2, 2, 2)
                xadd = CInt(3 * Bounds.Height / 100) - 1
            Case BarType.BlackPressed
                tr = Color.FromArgb(64, 64, 64)
                tr2 = Color.FromArgb(41, 41, 41)
                tr3 = Color.FromArgb(2, 2, 2)
                ' Color.FromArgb(0) makes the bottom of the lower gradient transparent.
                tr4 = Color.FromArgb(0)
            Case BarType.UserDefined
                ' Set before the brightness test, so every user colour gets the positive offset,
                ' including one that jumps to BlackBar.
                xadd = CInt(3 * Bounds.Height / 100) - 1
                Dim brightness As Single = UserColor.GetBrightness
                Select Case brightness
                    Case 0
                        If UserColor = Color.Black Then
                            GoTo BlackBar
                        Else
                            tr = RGBHSL.SetBrightness(UserColor, 0.6)
                            tr2 = UserColor
                            tr3 = Color.FromArgb(0)
                            tr4 = Color.FromArgb(0)
                        End If
                    Case Is < 0.3F
                        ' In every UserDefined band except the Else band, the plain colour is the
                        ' end of the upper gradient. The Else band shades both parts with factors
                        ' from 1.025 down to 0.75.
                        tr = RGBHSL.ModifyBrightness(UserColor, 2.0)
                        tr2 = UserColor
                        tr3 = RGBHSL.ModifyBrightness(UserColor, 0.9)
                        tr4 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                    Case Is > 0.8F
                        tr = RGBHSL.ModifyBrightness(UserColor, 1.6)
                        tr2 = UserColor
                        tr3 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                        ' For bright colours the lower gradient ends at factor 1.3, a higher
                        ' factor than its start at 0.8.
                        tr4 = RGBHSL.ModifyBrightness(UserColor, 1.3)
                    Case Else
                        tr = RGBHSL.ModifyBrightness(UserColor, 1.025)
                        tr2 = RGBHSL.ModifyBrightness(UserColor, 0.935)
                        tr3 = RGBHSL.ModifyBrightness(UserColor, 0.85)
                        tr4 = RGBHSL.ModifyBrightness(UserColor, 0.75)
                End Select
            Case Else
                Exit Sub
        End Select
        ' area1 keeps Bounds.X and Bounds.Width at Y 0, with half the height minus xadd. area2
        ' takes the remaining rows plus one. Standard at height 40 gives xadd 0, area1 20 and
        ' area2 21. At height 100 it gives xadd 2, area1 48 and area2 100 - 48 + 1 = 53.
        Dim area1 As Rectangle = Bounds
        area1.Height = Bounds.Height >> 1
        area1.Y = 0
        Dim area2 As Rectangle = area1
        area1.Height -= xadd
        area2.Height = Bounds.Height - area1.Height + 1
        area2.Y = 0
        ' Each gradient starts at MinusPoint, one row above its part, and ends one row past it.
        ' Both end colours therefore sit just outside the rows actually filled.
        Dim ep = New Point(0, area1.Height + 1)
        Using br1 As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep, tr, tr2)
            Dim ep2 As New Point(0, area2.Height + 1)
            Using br2 As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep2, tr3, tr4)
                Try
                    ' This translation is vertical only, and the bar is drawn from one row above
                    ' Bounds.Y. With Bounds.Y 10 and Pressed at height 40, the upper part fills rows 9 to 30
                    ' and the lower part rows 31 to 49.
                    Gfx.TranslateTransform(0, Bounds.Y - 1)
                    Gfx.FillRectangle(br1, area1)

                    ' Only UserDefined bars get the white gloss over the upper part. It uses the
                    ' same end point as br1, so it fades over the same rows.
                    If Style = BarType.UserDefined Then
                        Using br3 As New Drawing2D.LinearGradientBrush(MinusPoint, ep, UpperWhiteColor, UnderWhiteColor)
                            Gfx.FillRectangle(br3, area1)
                        End Using
                    End If

                    ' The second translation adds to the first, so area2 starts at Bounds.Y - 1 +
                    ' area1.Height, directly below the upper part.
                    Gfx.TranslateTransform(0, area1.Height)
                    Gfx.FillRectangle(br2, area2)
                Finally
                    ' This clears the caller's transform as well as the two translations.
                    Gfx.ResetTransform()
                End Try
            End Using
        End Using
    End Sub

    Public Shared Sub DrawVistaBar(ByVal BarPath As Drawing2D.GraphicsPath, ByVal Gfx As System.Drawing.Graphics, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing)
        ' The same split as the rectangle overload, computed from the truncated path bounds. All
        ' fills are clipped to the path.
        Dim fs2 As Rectangle = Rectangle.Truncate(BarPath.GetBounds)
        Dim intersects = Gfx.Clip
        ' Save and the Restore in the outer Finally bring back the caller's transform after the
        ' ResetTransform below. The clip is also assigned back explicitly.
        Dim state = Gfx.Save
        Try
            Gfx.SetClip(BarPath, CombineMode.Intersect)
            BarPath.FillMode = Drawing2D.FillMode.Alternate

            ' 3 % für Highlight oben
            Dim xadd As System.Int32 = CInt(-3 * fs2.Height / 100) - 1
            Dim tr, tr2, tr3, tr4 As Color
            Select Case Style
                Case BarType.Standard
                    tr = Color.FromArgb(250, 250, 250)
                    tr2 = Color.FromArgb(230, 230, 230)
                    tr3 = Color.FromArgb(219, 219, 219)
                    tr4 = Color.FromArgb(207, 207, 207)
                    ' As in the rectangle overload, these styles switch to the positive offset,
                    ' which shrinks the upper part.
                    xadd = CInt(3 * fs2.Height / 100) - 1
                Case BarType.Hover
                    tr = Color.FromArgb(234, 246, 253)
                    tr2 = Color.FromArgb(194, 234, 255)
                    tr3 = Color.FromArgb(186, 224, 249)
                    tr4 = Color.FromArgb(167, 217, 245)
                    xadd = CInt(3 * fs2.Height / 100) - 1
                Case BarType.Pressed
                    tr = Color.FromArgb(229, 244, 252)
                    tr2 = Color.FromArgb(196, 229, 246)
                    tr3 = Color.FromArgb(152, 209, 239)
                    tr4 = Color.FromArgb(104, 179, 219)
                Case BarType.Black
                    tr = Color.FromArgb(162, 162, 162)
                    tr2 = Color.FromArgb(73, 73, 73)
                    tr3 = Color.FromArgb(1, 1, 1)
                    tr4 = Color.FromArgb(2, 2, 2)
                    xadd = CInt(3 * fs2.Height / 100) - 1
                Case BarType.BlackPressed
                    tr = Color.FromArgb(64, 64, 64)
                    tr2 = Color.FromArgb(41, 41, 41)
                    tr3 = Color.FromArgb(2, 2, 2)
                    tr4 = Color.FromArgb(0)
                Case BarType.UserDefined
                    xadd = CInt(3 * fs2.Height / 100) - 1
                    Dim brightness As Single = UserColor.GetBrightness
                    Select Case brightness
                        ' In this overload, lightness 0 always takes the SetBrightness colours.
                        ' There is no comparison with Color.Black and no jump to the Black
                        ' colours.
                        Case 0
                            tr = RGBHSL.SetBrightness(UserColor, 0.6)
                            tr2 = UserColor
                            tr3 = Color.FromArgb(0)
                            tr4 = Color.FromArgb(0)
                        Case Is < 0.3F
                            tr = RGBHSL.ModifyBrightness(UserColor, 2.0)
                            tr2 = UserColor
                            tr3 = RGBHSL.ModifyBrightness(UserColor, 0.9)
                            tr4 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                        Case Is > 0.8F
                            tr = RGBHSL.ModifyBrightness(UserColor, 1.6)
                            tr2 = UserColor
                            tr3 = RGBHSL.ModifyBrightness(UserColor, 0.8)
                            tr4 = RGBHSL.ModifyBrightness(UserColor, 1.3)
                        Case Else
                            tr = RGBHSL.ModifyBrightness(UserColor, 1.025)
                            tr2 = RGBHSL.ModifyBrightness(UserColor, 0.935)
                            tr3 = RGBHSL.ModifyBrightness(UserColor, 0.85)
                            tr4 = RGBHSL.ModifyBrightness(UserColor, 0.75)
                    End Select
                Case Else
                    Exit Sub
            End Select
            Dim area1 As Rectangle = fs2
            area1.Height = fs2.Height >> 1
            area1.Y = 0
            Dim area2 As Rectangle = area1
            area1.Height -= xadd
            area2.Height = fs2.Height - area1.Height + 1
            area2.Y = 0
            Dim ep = New Point(0, area1.Height + 1)
            Using br1 As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep, tr, tr2)
                Dim ep2 As New Point(0, area2.Height + 1)
                Using br2 As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep2, tr3, tr4)
                    Try
                        ' The one-row upward shift and the stacked second translation work as in
                        ' the rectangle overload, measured from the truncated path bounds.
                        Gfx.TranslateTransform(0, fs2.Y - 1)
                        Gfx.FillRectangle(br1, area1)

                        If Style = BarType.UserDefined Then
                            Using br3 As New Drawing2D.LinearGradientBrush(MinusPoint, ep, UpperWhiteColor, UnderWhiteColor)
                                Gfx.FillRectangle(br3, area1)
                            End Using
                        End If

                        Gfx.TranslateTransform(0, area1.Height)
                        Gfx.FillRectangle(br2, area2)
                    Finally
                        Gfx.ResetTransform()
                    End Try
                End Using
            End Using
        Finally
            ' Runs even on Exit Sub or an exception, restoring the clip first and then the full
            ' saved state.
            Gfx.Clip = intersects
            Gfx.Restore(state)
        End Try
    End Sub

    ''' <summary>
    ''' UserColor defaults to Color.Empty, which only matters when Style is UserDefined.
    ''' </summary>
    Public Shared Function GetWin8BarImage(ByVal BarSize As Size, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As System.Drawing.Bitmap
        ' The caller owns and disposes the returned bitmap. It is rotated or flipped after
        ' drawing, so the gradient turns with it.
        Dim tr As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using gfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tr)
            Dim area As New Rectangle(ZeroPoint, BarSize)
            DrawWin8Bar(area, gfx, Style, UserColor)
        End Using
        tr.RotateFlip(RotateFlip)

        Return tr
    End Function

    Public Shared Function GetWin8BarBrush(ByVal BarSize As Size, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        ' The flat gradient varies only vertically, so a 32-column tile repeats without visible
        ' seams. Only the width is limited, and it is limited before any rotation.
        If BarSize.Width > 32 Then BarSize.Width = 32
        Dim tr As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using gfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tr)
            Dim area As New Rectangle(ZeroPoint, BarSize)
            DrawWin8Bar(area, gfx, Style, UserColor)
        End Using
        tr.RotateFlip(RotateFlip)
        ' The bitmap is disposed right after the brush is made from it. The returned brush is the
        ' caller's to dispose.
        Dim tBrush As New TextureBrush(tr)
        tr.Dispose()
        tBrush.WrapMode = WrapMode.Tile

        Return tBrush
    End Function

    Public Shared Function GetVistaBarImage(ByVal BarSize As Size, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As System.Drawing.Bitmap
        ' Rendered upright at BarSize through DrawVistaBar, then rotated or flipped. The caller
        ' owns the result.
        Dim tr As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using gfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tr)
            Dim area As New Rectangle(ZeroPoint, BarSize)
            DrawVistaBar(area, gfx, Style, UserColor)
        End Using
        tr.RotateFlip(RotateFlip)

        Return tr
    End Function

    Public Shared Function GetVistaBarBrush(ByVal BarSize As Size, ByVal Style As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        ' The four-stop gradient also varies only vertically, so widths above 32 are cut to 32 for
        ' the tile.
        If BarSize.Width > 32 Then BarSize.Width = 32
        Dim tr As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using gfx As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tr)
            Dim area As New Rectangle(ZeroPoint, BarSize)
            DrawVistaBar(area, gfx, Style, UserColor)
        End Using
        tr.RotateFlip(RotateFlip)
        Dim tBrush As New TextureBrush(tr)
        tr.Dispose()
        tBrush.WrapMode = WrapMode.Tile

        Return tBrush
    End Function

    Public Shared Sub DrawBarOS(ByVal Bounds As Rectangle, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        ' IsEmpty is true only when X, Y, Width and Height are all zero. A zero-sized rectangle at
        ' any other location continues past this check.
        If Bounds.IsEmpty Then Exit Sub
        ' OrElse sends the bar to the gradient routines when either side is at least 2, for
        ' example 1 by 20. Only when both sides are below 2, such as 1 by 1, is it filled with the
        ' plain colour.
        If Bounds.Width >= 2 OrElse Bounds.Height >= 2 Then
            ' The Windows10 skin style gets the flat two-stop bar, and every other style gets the
            ' four-stop bar. Both use the UserDefined colours.
            Select Case skin.Skin.SkinStyle
                Case skin.Skin.SkinStyleMember.Windows10
                    DrawWin8Bar(Bounds, Gfx, BarType.UserDefined, BarColor)
                Case Else
                    DrawVistaBar(Bounds, Gfx, BarType.UserDefined, BarColor)
            End Select
        Else
            FillAndDispose(Gfx, New SolidBrush(BarColor), Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        End If
    End Sub

    Public Shared Sub DrawGlassBar(ByVal Bounds As Rectangle, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        If Bounds.IsEmpty Then Exit Sub

        If Bounds.Width >= 2 OrElse Bounds.Height >= 2 Then
            ' The same half split as DrawGlassBarLight. Height 21 gives hf 10, an upper part of 11
            ' rows and a lower part starting at row 11.
            Dim hf As Integer = Bounds.Height >> 1
            Dim wihf As Integer = hf + 1
            ' Loading Graphics To Move The Specified Unit 
            Gfx.TranslateTransform(Bounds.X, Bounds.Y)
            Dim sp As New System.Drawing.PointF(0, wihf)
            Dim ep As New System.Drawing.PointF(0, hf)
            Select Case BarColor.GetBrightness
                ' For lightness 0 the lower part is a solid fill of the colour, and the upper part
                ' fades from lightness 0.6 into the colour.
                Case 0      ' Selected (Standard)
                    FillAndDispose(Gfx, New SolidBrush(BarColor), 0, wihf, Bounds.Width, hf)    ' Lower gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.SetBrightness(BarColor, 0.6), BarColor), 0, 0, Bounds.Width, wihf) ' Upper gradient
                ' Dark colours get a strong top at factor 2.0 and a lower part shaded between
                ' factors 0.9 and 0.8.
                Case Is < 0.3F
                    ' Lower gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.9), RGBHSL.ModifyBrightness(BarColor, 0.8)), 0, wihf, Bounds.Width, hf)
                    ' Upper gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 2.0), BarColor), 0, 0, Bounds.Width, wihf)
                ' Bright colours use the same factors as DrawGlassBarLight: 1.6 at the top and 0.8
                ' to 1.3 below.
                Case Is > 0.8F
                    ' Lower gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, wihf, Bounds.Width, hf)
                    ' Upper gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 1.6), BarColor), 0, 0, Bounds.Width, wihf)
                ' Middle lightness shades the upper part from 1.025 to 0.935 and the lower part
                ' from 0.85 to 0.75. The white gloss drawn next covers the upper part in every
                ' band.
                Case Else
                    ' Lower gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.85), RGBHSL.ModifyBrightness(BarColor, 0.75)), 0, wihf, Bounds.Width, hf)
                    ' Upper gradient
                    FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 1.025), RGBHSL.ModifyBrightness(BarColor, 0.935)), 0, 0, Bounds.Width, wihf)
            End Select
            ' White Glass Union
            FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, UpperWhiteColor, UnderWhiteColor), 0, 0, Bounds.Width, wihf)
            ' Reset Graphics State
            Gfx.ResetTransform()
        Else
            ' Bars below 2 on both sides get no gradients, no translation and no gloss. They are
            ' filled with the plain colour at their own position.
            FillAndDispose(Gfx, New SolidBrush(BarColor), Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        End If
    End Sub

    ''' <summary>
    ''' Zeichnet einen Glass bar in dem <paramref name="BarPath"/> und die Farbe <paramref name="BarColor"/>
    ''' </summary>
    ''' <param name="BarPath">Die von welche Glass bar erzeugt wird</param>
    ''' <param name="BarColor">Die Farbe der Bar</param>
    ''' <param name="Gfx">Graphics: Zeichnet</param>
    Public Shared Sub DrawGlassBar(ByVal BarPath As Drawing2D.GraphicsPath, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        ' The same bands and factors as the rectangle overload, using the truncated path bounds.
        ' The path clip keeps the fills inside the outline.
        Dim fs2 As Rectangle = Rectangle.Truncate(BarPath.GetBounds)
        Dim intersects = Gfx.Clip
        ' The clip in force on entry is saved just above and assigned back at the end. The
        ' fill-mode change below stays on the caller's path.
        Gfx.SetClip(BarPath, CombineMode.Intersect)
        BarPath.FillMode = Drawing2D.FillMode.Alternate

        Dim height As Integer = fs2.Height >> 1
        Dim wheight As Integer = height + 1
        Dim sp As New System.Drawing.PointF(0, wheight)
        Dim ep As New System.Drawing.PointF(0, height)
        ' Loading Graphics To Move The Specified Unit 
        Gfx.TranslateTransform(fs2.X, fs2.Y)
        ' Lightness 0 gives a solid lower part, as in the rectangle overload.
        Select Case BarColor.GetBrightness
            Case 0      ' Selected (Standard)
                FillAndDispose(Gfx, New SolidBrush(BarColor), 0, wheight, fs2.Width, height)    ' Lower gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.SetBrightness(BarColor, 0.6), BarColor), 0, 0, fs2.Width, wheight) ' Upper gradient
            Case Is < 0.3F
                ' Lower gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.9), RGBHSL.ModifyBrightness(BarColor, 0.8)), 0, wheight, fs2.Width, height)
                ' Upper gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 2.0), BarColor), 0, 0, fs2.Width, wheight)
            Case Is > 0.8F
                ' Lower gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.8), RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, wheight, fs2.Width, height)
                ' Upper gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 1.6), BarColor), 0, 0, fs2.Width, wheight)
            Case Else
                ' Lower gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 0.85), RGBHSL.ModifyBrightness(BarColor, 0.75)), 0, wheight, fs2.Width, height)
                ' Upper gradient
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.ModifyBrightness(BarColor, 1.025), RGBHSL.ModifyBrightness(BarColor, 0.935)), 0, 0, fs2.Width, wheight)
        End Select
        ' White Glass Union
        FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, UpperWhiteColor, UnderWhiteColor), 0, 0, fs2.Width, wheight)
        ' Reset Graphics State
        Gfx.ResetTransform()
        ' The clip is restored after ResetTransform, and that ResetTransform has also dropped any
        ' transform the caller had set.
        Gfx.Clip = intersects
    End Sub

    Public Shared Function GetGlassBarImage(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As System.Drawing.Bitmap
        ' A 32-bit ARGB bitmap at BarSize, drawn through DrawGlassBar and rotated or flipped
        ' afterwards. The caller owns it.
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)

        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBar(recr, BarColor, dg)
        End Using

        k.RotateFlip(RotateFlip)

        Return k
    End Function

    Public Shared Function GetGlassBarBrush(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        ' The glass bands vary only vertically, so the tile is at most 32 pixels wide. The height
        ' is kept in full.
        If BarSize.Width > 32 Then BarSize.Width = 32
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBar(recr, BarColor, dg)
        End Using
        k.RotateFlip(RotateFlip)
        Dim tBrush As New TextureBrush(k)
        k.Dispose()
        tBrush.WrapMode = WrapMode.Tile

        Return tBrush
    End Function


    '-------------------------------------------------------------------------------------
    ' Pressed Bar
    ' - Windows 8 (Linear gradient with only two stops!)
    ' - Vista 
    ' - Windows 7
    '-------------------------------------------------------------------------------------

    Public Shared Sub DrawWin8BarPressed(ByVal Bounds As Rectangle, ByVal Gfx As System.Drawing.Graphics, ByVal BarColor As Color)
        ' The same lightness bands and factors as the UserDefined flat bar, without a Color.Black
        ' check. The brush below takes tr2 first, so the colour placed at the bottom of
        ' DrawWin8Bar appears at the top here.
        Dim tr, tr2 As System.Drawing.Color
        Select Case BarColor.GetBrightness
            Case 0
                tr2 = Color.FromArgb(0)
                tr = RGBHSL.SetBrightness(BarColor, 0.6)
            Case Is < 0.3F
                tr2 = RGBHSL.ModifyBrightness(BarColor, 0.8)
                tr = RGBHSL.ModifyBrightness(BarColor, 1.7)
            Case Is > 0.8F
                tr2 = RGBHSL.ModifyBrightness(BarColor, 0.9)
                tr = RGBHSL.ModifyBrightness(BarColor, 1.2)
            Case Else
                tr2 = RGBHSL.ModifyBrightness(BarColor, 0.75)
                tr = RGBHSL.ModifyBrightness(BarColor, 1.25)
        End Select
        ' The brush runs from MinusPoint to the bottom edge in the bar's own coordinates, as in
        ' DrawWin8Bar.
        Dim ep As New Point(0, Bounds.Height)
        Dim r = Bounds
        r.Location = Point.Empty

        Using b As Brush = New Drawing2D.LinearGradientBrush(MinusPoint, ep, tr2, tr)
            Try
                Gfx.TranslateTransform(Bounds.X, Bounds.Y)
                Gfx.FillRectangle(b, r)
            Finally
                ' As in DrawWin8Bar, this clears any transform the caller had set.
                Gfx.ResetTransform()
            End Try
        End Using
    End Sub

    Public Shared Sub DrawBarPressedOS(ByVal Bounds As Rectangle, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        If Bounds.IsEmpty Then Exit Sub
        ' A bar with either side at least 2 gets the skin-dependent pressed gradient. Smaller
        ' non-empty bars are filled with the plain colour.
        If Bounds.Width >= 2 OrElse Bounds.Height >= 2 Then
            ' Windows10 gets the flat pressed bar, and every other style gets the glass pressed
            ' bar.
            Select Case skin.Skin.SkinStyle
                Case skin.Skin.SkinStyleMember.Windows10
                    DrawWin8BarPressed(Bounds, Gfx, BarColor)
                Case Else
                    DrawGlassBarPressed(Bounds, BarColor, Gfx)
            End Select
        Else
            FillAndDispose(Gfx, New SolidBrush(BarColor), Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
        End If
    End Sub

    Public Shared Sub DrawGlassBarPressed(ByVal Bounds As Rectangle, ByVal BarColor As Color, ByVal Gfx As System.Drawing.Graphics)
        ' The same split as the other glass bars. The lower part starts at hf + 1, and the upper
        ' part covers rows 0 to hf.
        Dim hf As Integer = Bounds.Height >> 1
        Dim wihf As Integer = hf + 1
        Dim sp As New PointF(0, wihf)
        Dim ep As New PointF(0, hf)
        ' Loading Graphics To Move The Specified Unit
        Gfx.TranslateTransform(Bounds.X, Bounds.Y)
        ' The colours are reversed compared with DrawGlassBar: the upper part starts from the bar
        ' colour and moves to a derived colour. No white gloss is drawn over it.
        Select Case BarColor.GetBrightness
            Case 0
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.SetBrightness(BarColor, 0.7), BarColor), 0, wihf, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, BarColor, RGBHSL.SetBrightness(BarColor, 0.5)), 0, 0, Bounds.Width, wihf)
            ' Lightness exactly 1 is matched before the bands and uses fixed SetBrightness levels
            ' of 0.8 and 0.95. Without this case it would fall into the Else band.
            Case 1
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, BarColor, RGBHSL.SetBrightness(BarColor, 0.95)), 0, wihf, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, RGBHSL.SetBrightness(BarColor, 0.8), BarColor), 0, 0, Bounds.Width, wihf)
            ' Dark colours have both parts shaded between factors 1.75 and 1.2 below and 1.0 to
            ' 1.6 above. The Else band uses milder factors, 1.4 to 1.1 and up to 1.3.
            Case Is < 0.3F
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 1.75), RGBHSL.ModifyBrightness(BarColor, 1.2)), 0, wihf, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, BarColor, RGBHSL.ModifyBrightness(BarColor, 1.6)), 0, 0, Bounds.Width, wihf)
            Case Else
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, ep, RGBHSL.ModifyBrightness(BarColor, 1.4), RGBHSL.ModifyBrightness(BarColor, 1.1)), 0, wihf, Bounds.Width, hf)
                FillAndDispose(Gfx, New LinearGradientBrush(ZeroPoint, sp, BarColor, RGBHSL.ModifyBrightness(BarColor, 1.3)), 0, 0, Bounds.Width, wihf)
        End Select

        ' Reset Graphics State
        Gfx.ResetTransform()
    End Sub

    Public Shared Function GetGlassBarPressedImage(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As System.Drawing.Bitmap
        ' Rendered upright through DrawGlassBarPressed and then rotated or flipped. The caller
        ' owns the bitmap.
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBarPressed(recr, BarColor, dg)
        End Using

        k.RotateFlip(RotateFlip)

        Return k
    End Function

    Public Shared Function GetGlassBarPressedBrush(ByVal BarSize As Size, ByVal BarColor As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        ' As for the other brushes, the width is cut to 32 because the gradient varies only
        ' vertically.
        If BarSize.Width > 32 Then BarSize.Width = 32
        Dim k As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format32bppArgb)
        Using dg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(k)
            Dim recr As New Rectangle(ZeroPoint, BarSize)
            DrawGlassBarPressed(recr, BarColor, dg)
        End Using
        k.RotateFlip(RotateFlip)
        Dim tBrush As New TextureBrush(k)
        k.Dispose()
        tBrush.WrapMode = WrapMode.Tile

        Return tBrush
    End Function


    'Besondere Funktion
    Public Shared Function GenerateBackgroundImageGlassBar(ByVal BarColor As Color, ByVal BarSize As Size) As System.Drawing.Bitmap
        ' A 24-bit RGB bitmap has no alpha channel, so the bar is stored fully opaque. No rotation
        ' and no width limit are applied, and the caller owns the result.
        Dim bitmap As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format24bppRgb)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
            Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
            DrawGlassBar(area, BarColor, g)
        End Using
        Return bitmap
    End Function

    Public Shared Function GenerateBackgroundImagePressedGlassBar(ByVal BarColor As Color, ByVal BarSize As Size) As System.Drawing.Bitmap
        ' The same opaque 24-bit format as the unpressed version, drawn with the pressed glass
        ' colours.
        Dim bitmap As New Bitmap(BarSize.Width, BarSize.Height, PixelFormat.Format24bppRgb)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
            Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
            DrawGlassBarPressed(area, BarColor, g)
        End Using
        Return bitmap
    End Function

    ''' <summary>
    ''' This reads entry Index, counted from zero, of the control's Tag after splitting it on
    ''' qi.gdo(":"). The bar is drawn from that colour and set as a stretched background.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageVistaBar(ByVal Ctrl As Windows.Forms.Control, Optional ByVal Index As Int32 = 0)
        With Ctrl
            ' The Tag is read only when it holds a String. The string is then split with the value
            ' of qi.gdo(":") as the separator.
            Dim tag As String = TryCast(.Tag, String)
            If Not tag Is Nothing Then
                Dim entries() As String = Split(CStr(.Tag), qi.gdo(":"))
                ' A Tag that is not a string, or that has fewer than Index + 1 entries, leaves the
                ' control unchanged.
                If entries.Length > Index Then
                    ' The bar is 10 pixels wide and as tall as the control. Its gradient runs top
                    ' to bottom, so stretching it across the control's width keeps the gradient
                    ' intact.
                    Dim bitmap As New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                            ' An entry containing the value of qi.gdo("-") is split on it, and
                            ' CInt reads the first three parts as red, green and blue at full
                            ' alpha. Any other entry is looked up by name with Color.FromName.
                            If InStr(entries(Index), qi.gdo("-")) > 0 Then
                                Dim rgb() As String = Split(entries(Index), qi.gdo("-"))
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                DrawVistaBar(area, g, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))))
                            Else
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                DrawVistaBar(area, g, BarType.UserDefined, System.Drawing.Color.FromName(entries(Index)))
                            End If
                        End Using
                        ' Assigning BackgroundImage passes the bitmap to the control. This routine
                        ' disposes it only when drawing or parsing failed.
                        .BackgroundImage = bitmap
                        .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
                    Catch
                        bitmap.Dispose()
                        bitmap = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageVistaBar(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' The same 10-pixel-wide, control-high, opaque bitmap as the Tag variant, using the
            ' given colour directly.
            Dim bitmap As New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                    DrawVistaBar(area, g, BarType.UserDefined, BarColor)
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageWin8Bar(ByVal Ctrl As Windows.Forms.Control, Optional ByVal Index As Int32 = 0)
        With Ctrl
            Dim tag As String = TryCast(.Tag, String)
            If Not tag Is Nothing Then
                ' This variant splits the Tag on semicolons and draws the flat two-stop bar.
                Dim entries() As String = CType(.Tag, String).Split(";"c)
                If entries.Length > Index Then
                    Dim bitmap As New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                            ' Colour parsing works as in the four-stop Tag variant: parts split on
                            ' the value of qi.gdo("-"), or a colour name.
                            If InStr(entries(Index), qi.gdo("-")) > 0 Then
                                Dim rgb() As String = Split(entries(Index), qi.gdo("-"))
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                DrawWin8Bar(area, g, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))))
                            Else
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                DrawWin8Bar(area, g, BarType.UserDefined, System.Drawing.Color.FromName(entries(Index)))
                            End If
                        End Using
                        .BackgroundImage = bitmap
                        .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
                    Catch
                        bitmap.Dispose()
                        bitmap = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageWin8Bar(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' A 10-pixel-wide flat bar in the given colour, stretched across the control.
            Dim bitmap As New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                    DrawWin8Bar(area, g, BarType.UserDefined, BarColor)
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageGlassBar(ByVal Ctrl As Windows.Forms.Control, Optional ByVal Index As Int32 = 0)
        With Ctrl
            Dim tag As String = TryCast(.Tag, String)
            If Not tag Is Nothing Then
                ' The Tag is split on semicolons, and the glass bar is drawn 16 pixels wide.
                Dim entries() As String = CType(.Tag, String).Split(";"c)
                If entries.Length > Index Then
                    Dim bitmap As New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                            If entries(Index).Contains(qi.gdo("-")) Then
                                ' Selected (Standard)
                                Dim rgb() As String = entries(Index).Split(","c)
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                DrawGlassBar(area, System.Drawing.Color.FromArgb(255, CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))), g)
                            Else
                                Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                ' An entry without the tested separator is treated as a colour
                                ' name.
                                DrawGlassBar(area, System.Drawing.Color.FromName(entries(Index)), g)
                            End If
                        End Using
                        .BackgroundImage = bitmap
                        .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
                    Catch
                        bitmap.Dispose()
                        bitmap = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageGlassBar(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' A 16-pixel-wide glass bar in the given colour, set as a stretched background.
            Dim bitmap As New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                    DrawGlassBar(area, BarColor, g)
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImagePressedGlassBar(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' A 16-pixel-wide pressed glass bar, stretched over the control's width.
            Dim bitmap As New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                    DrawGlassBarPressed(area, BarColor, g)
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageBarOS(ByVal Ctrl As Windows.Forms.Control, Optional ByVal Index As Int32 = 0)
        With Ctrl
            Dim tag As String = TryCast(.Tag, String)
            If Not tag Is Nothing Then
                ' The Tag is split on semicolons, and the look is chosen from the skin style as in
                ' DrawBarOS.
                Dim entries() As String = CType(.Tag, String).Split(";"c)
                If entries.Length > Index Then
                    Dim bitmap As New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                            If entries(Index).Contains(qi.gdo("-")) Then
                                ' The parts are split on commas and read as red, green and blue at
                                ' full alpha. Bad parts end in the Catch, which disposes the
                                ' bitmap.
                                Dim rgb() As String = entries(Index).Split(","c)
                                ' Windows10 draws the flat bar, and any other style draws the
                                ' four-stop bar, both with UserDefined colours.
                                Select Case skin.Skin.SkinStyle
                                    Case skin.Skin.SkinStyleMember.Windows10
                                        Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                        DrawWin8Bar(area, g, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))))
                                    Case Else
                                        Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                        DrawVistaBar(area, g, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(rgb(0)), CInt(rgb(1)), CInt(rgb(2))))
                                End Select
                            Else
                                ' Named colours take the same skin-style choice.
                                Select Case skin.Skin.SkinStyle
                                    Case skin.Skin.SkinStyleMember.Windows10
                                        Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                        DrawWin8Bar(area, g, BarType.UserDefined, System.Drawing.Color.FromName(entries(Index)))
                                    Case Else
                                        Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                                        DrawVistaBar(area, g, BarType.UserDefined, System.Drawing.Color.FromName(entries(Index)))
                                End Select

                            End If
                        End Using
                        .BackgroundImage = bitmap
                        .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
                    Catch
                        bitmap.Dispose()
                        bitmap = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageBarOS(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' A 16-pixel-wide bitmap, drawn with the skin-style choice of DrawBarOS.
            Dim bitmap As New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Select Case skin.Skin.SkinStyle
                        Case skin.Skin.SkinStyleMember.Windows10
                            Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                            DrawWin8Bar(area, g, BarType.UserDefined, BarColor)
                        Case Else
                            Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                            DrawVistaBar(area, g, BarType.UserDefined, BarColor)
                    End Select
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImagePressedBarOS(ByVal Ctrl As Windows.Forms.Control, ByVal BarColor As System.Drawing.Color)
        With Ctrl
            ' A 10-pixel-wide bitmap drawn with DrawGlassBarPressed, whatever the skin style.
            Dim bitmap As New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    Dim area As New Rectangle(System.Drawing.Point.Empty, bitmap.Size)
                    DrawGlassBarPressed(area, BarColor, g)
                End Using
                .BackgroundImage = bitmap
                .BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Catch
                bitmap.Dispose()
                bitmap = Nothing
            End Try
        End With
    End Sub
End Class
End Namespace
