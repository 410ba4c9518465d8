' Static GDI+ helpers paint gradient bar backgrounds in three families: a two-band glass look, a
' single Win8 gradient and a two-band Vista look. There is also a grayscale bitmap converter. Each
' family has a Draw routine that fills a rectangle, or a GraphicsPath by clipping to it. Colors
' come from fixed presets or from the brightness band of a caller color, adjusted through
' RGBHSL.SetBrightness and ModifyBrightness. Get...Image wrappers render a Draw routine into a new
' 32bpp bitmap; Get...Brush wrappers also turn it into a tiling TextureBrush. The *OS and
' GenerateBackgroundImage* routines choose a family, partly from Skin.Skin.SkinStyle, and paint a
' narrow strip that becomes a control's stretched BackgroundImage.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports RenraRia.ColorUtilities
Imports RenraRia.ColorUtilities.RGBHSL
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Skin

Namespace RenraRia.Dialog.Routinen
''' <summary>
''' This class shares its name with System.Drawing.Graphics, so every GDI+ drawing surface in this
''' file is written with its full name to avoid resolving to this class.
''' </summary>
Public Class Graphics
#Region "GDI+ / UI Design"
    ''' <summary>
    ''' DrawWin8Bar and DrawVistaBar read this value. Every member except UserDefined picks a fixed
    ''' color preset, and UserDefined derives the colors from the UserColor argument. A value
    ''' outside the enum hits Case Else, and the routine returns without drawing.
    ''' </summary>
    Public Enum BarType
        Standard
        Hover
        Pressed
        Black
        BlackPressed
        UserDefined
    End Enum

    Public Enum ColorButtonStyle
        Standard
        Flat
        UserControl
        Modern
    End Enum

    Public Enum Text3DDirection
        [Unknown] = -1
        None = 0
        UpperLeft = 1
        LowerRight = 2
    End Enum

#Region "Drawing trought (WP related)"
    ''' <summary>
    ''' This is the gradient start point for the glass routines. Those routines first translate the
    ''' surface to the target rectangle, so local coordinate (0,0) is the rectangle's top-left
    ''' corner.
    ''' </summary>
    Public Shared ReadOnly ZeroPoint As Point = New Point(0, 0)
    ''' <summary>
    ''' Win8 and Vista gradients start here, one pixel above and to the left of the filled area, so
    ''' the start color sits just outside the first painted row. The gradient vector ends at (0,
    ''' height), so it is tilted by one pixel sideways.
    ''' </summary>
    Private Shared ReadOnly MinusPoint As Point = New Point(-1, -1)
    ''' <summary>
    ''' This semi-transparent white highlight is blended over the upper band, from alpha 100 at the
    ''' top down to UnderWhiteColor's alpha 30.
    ''' </summary>
    Private Shared ReadOnly UpperWhiteColor As Color = Color.FromArgb(100, 255, 255, 255)
    Private Shared ReadOnly UnderWhiteColor As Color = Color.FromArgb(30, 255, 255, 255)
    Public Shared FramePen, FramePenDisabled, FramePenHover, FramePenHoverDark, FramePenToolstripHover As Pen
    Public Shared BrushWhiteTransparent, BrushBlackTransparent As SolidBrush
    Public Shared PenWhiteTransparent, PenBlackTransparent As Pen

    ''' <summary>
    ''' The color matrix maps every pixel to the weighted sum 0.3R + 0.59G + 0.11B in all three
    ''' color channels and keeps alpha unchanged. For example, pure red (255,0,0) becomes 76.5 in
    ''' each channel, which gives a mid-dark gray. A Nothing source returns Nothing. The source is
    ''' only read, and the caller owns the returned bitmap.
    ''' </summary>
    Public Shared Function ConvertBitmapColorToGray(ByVal source As Bitmap) As Bitmap
        If source Is Nothing Then Return Nothing
        ' In a GDI+ ColorMatrix, each row belongs to one input channel and each column to one
        ' output channel. Giving each input the same weight in all three output columns produces
        ' the same sum in R, G and B. The weights add up to 1.0, so white stays white.
        Const Rv As Single = 0.3
        Const Rg As Single = 0.3
        Const Rb As Single = 0.3

        Const Gv As Single = 0.59
        Const Gg As Single = 0.59
        Const Gb As Single = 0.59

        Const Bv As Single = 0.11
        Const Bg As Single = 0.11
        Const Bb As Single = 0.11

        ' Row four passes alpha through unchanged. Row five is the translation row, and it is all
        ' zero, so no offset is added to any channel.
        Dim MatrixColor As ColorMatrix = New ColorMatrix(New Single()() _
                            {
                                New Single() {Rv, Rg, Rb, 0, 0},
                                New Single() {Gv, Gg, Gb, 0, 0},
                                New Single() {Bv, Bg, Bb, 0, 0},
                                New Single() {0, 0, 0, 1, 0},
                                New Single() {0, 0, 0, 0, 1}
                            })

        ' The Bitmap(width, height) constructor creates a 32bpp ARGB image, so any transparency in
        ' the source survives the identity alpha row.
        Dim ResultBitmap As Bitmap = New Bitmap(source.Width, source.Height)
        Using IA As ImageAttributes = New ImageAttributes()
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(ResultBitmap)
                Dim ColorBounds As Rectangle = New Rectangle(0, 0, ResultBitmap.Width, ResultBitmap.Height)
                IA.SetColorMatrix(MatrixColor)
                ' The whole source is drawn 1:1 into a rectangle of the same size, so the only
                ' change is the per-pixel color transform from IA.
                g.DrawImage(source, ColorBounds, 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, IA)
            End Using
        End Using

        Return ResultBitmap
    End Function

#Region "Draw Glass style"

    ''' <summary>
    ''' Paints two vertical gradients into rc. The top band covers rows 0 to halfHeight, and the
    ''' bottom band starts at halfHeight+1. For height 21, halfHeight is 10, so the top band covers
    ''' rows 0–10 and the bottom band rows 11–20. The brightness band of color, a value from 0 to 1,
    ''' chooses the shades. The routine ends with ResetTransform, so any transform the caller had
    ''' set on graphic is discarded.
    ''' </summary>
    Public Shared Sub DrawGlassBarLight(ByVal rc As Rectangle, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        ' Shifting right by one halves the height with integer truncation: a height of 21 gives
        ' 10.
        Dim halfHeight As Integer = rc.Height >> 1

        graphic.TranslateTransform(rc.X, rc.Y)

        ' Select Case takes the first matching branch. Exactly 0 is tested before "< 0.3", so pure
        ' black gets its own absolute levels via SetBrightness instead of the relative factors
        ' used for the other colors.
        Select Case color.GetBrightness()
            Case Is = 0
                ' Black
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight), color, RGBHSL.SetBrightness(color, 0.2)), 0, halfHeight + 1, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight + 1), RGBHSL.SetBrightness(color, 0.8), color), 0, 0, rc.Width, halfHeight + 1)
            Case Is < 0.3F
                ' DarkColors
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight), RGBHSL.ModifyBrightness(color, 0.8), RGBHSL.ModifyBrightness(color, 1.3)), 0, halfHeight + 1, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight + 1), RGBHSL.ModifyBrightness(color, 2), color), 0, 0, rc.Width, halfHeight + 1)
            Case Else
                ' Normal and light Colors
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight), RGBHSL.ModifyBrightness(color, 0.8), RGBHSL.ModifyBrightness(color, 1.3)), 0, halfHeight + 1, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(New PointF(0, 0), New Point(0, halfHeight + 1), RGBHSL.ModifyBrightness(color, 1.6), color), 0, 0, rc.Width, halfHeight + 1)
        End Select

        ' This sets the identity matrix rather than restoring an earlier transform, so callers
        ' must reapply their own transform after this call.
        graphic.ResetTransform()
    End Sub

    ''' <summary>
    ''' This is the same two-band layout as the rectangle overload, but the fill is clipped to the
    ''' path so the bands take the path's outline. It also sets FillMode on the path object passed
    ''' in by the caller.
    ''' </summary>
    Public Shared Sub DrawGlassBarLight(ByVal path As GraphicsPath, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        Dim rc As Rectangle = Rectangle.Truncate(path.GetBounds)
        ' The Graphics.Clip getter returns a Region, and that region is reassigned at the end so
        ' the path intersection does not remain on the caller's surface.
        Dim oldClip As Region = graphic.Clip
        graphic.SetClip(path, CombineMode.Intersect)
        path.FillMode = FillMode.Alternate
        Dim halfHeight As Integer = rc.Height >> 1, heightOne As Integer = halfHeight + 1
        ' These are the gradient end points for the top band (halfHeight+1) and the bottom band
        ' (halfHeight). Both are in local coordinates after the translation below.
        Dim VerlaufUpperPoint As New PointF(0, heightOne), VerlaufDownerPoint As New PointF(0, halfHeight)
        graphic.TranslateTransform(rc.X, rc.Y)

        Select Case color.GetBrightness()
            Case Is = 0
                ' Black
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, color, SetBrightness(color, 0.2)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, SetBrightness(color, 0.8), color), 0, 0, rc.Width, heightOne)
            Case Is < 0.3F
                ' DarkColors
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.8), ModifyBrightness(color, 1.3)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 2), color), 0, 0, rc.Width, heightOne)
            Case Else
                ' Normal and light Colors
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.8), ModifyBrightness(color, 1.3)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 1.6), color), 0, 0, rc.Width, heightOne)
        End Select

        ' The transform is reset to identity before the clip is restored. The caller's transform
        ' is not restored.
        graphic.ResetTransform()
        graphic.Clip = oldClip
    End Sub

    ''' <summary>
    ''' The returned bitmap is new, and the caller owns it. RotateFlip runs after drawing so a
    ''' horizontal-band gradient can be turned into a vertical one. With a 90-degree rotation, a
    ''' 100x20 size yields a 20x100 image, so size is given in the unrotated orientation.
    ''' </summary>
    Public Shared Function GetGlassBarLightImage(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Bitmap
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBarLight(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        Return bmp
    End Function

    ''' <summary>
    ''' The bands change only along the height, so every column is the same. A tile at most 32
    ''' pixels wide carries the full pattern, and WrapMode.Tile repeats it. For example, a requested
    ''' width of 200 becomes a 32-pixel tile.
    ''' </summary>
    Public Shared Function GetGlassBarLightBrush(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        If size.Width > 32 Then size.Width = 32
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBarLight(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        ' The bitmap is disposed right after the brush is built, and only the brush is returned.
        ' The caller must dispose the brush.
        Dim brush As TextureBrush = New TextureBrush(bmp)
        bmp.Dispose()
        ' A TextureBrush's tile is anchored to the target surface's origin. If the filled area
        ' does not start at y 0, the gradient appears shifted unless the caller translates the
        ' brush.
        brush.WrapMode = WrapMode.Tile
        Return brush
    End Function

#End Region

#Region "Draw Win8-Style"

    ''' <summary>
    ''' Fills drawrect with a single gradient from upper to bottom. Standard, Hover and Pressed
    ''' derive their grays and blues from the bar height, so taller bars get more contrast up to a
    ''' cap. UserDefined picks factors by the brightness band of UserColor. The routine ends with
    ''' ResetTransform, so the caller's transform is lost.
    ''' </summary>
    Public Shared Sub DrawWin8Bar(ByVal drawrect As Rectangle, ByVal graphics As System.Drawing.Graphics, ByVal Type As BarType, Optional ByVal UserColor As Color = Nothing)
        Dim upper, bottom As Color, rect As Rectangle, VerlaufEndPoint As Point
        Select Case Type
            Case BarType.Standard
                '-- Standard
                Dim Whiteness As Integer = Math.Min(234 + (drawrect.Height >> 1), 250)
                Dim DiffOne As Integer = Whiteness - 234
                Dim DiffTwo As Integer = 234 - DiffOne
                upper = Color.FromArgb(Whiteness, Whiteness, Whiteness)
                bottom = Color.FromArgb(DiffTwo, DiffTwo, DiffTwo)
            Case BarType.Hover
                '-- Hover
                Dim Whiteness As Integer = Math.Min(227 + (drawrect.Height >> 1), 238)
                Dim DiffOne As Integer = Whiteness - 227
                ' The 223 cap keeps DiffTwo+32 at 255 or below, and the 238 cap keeps Whiteness+17
                ' at 255 or below. Color.FromArgb throws if a component goes above 255.
                Dim DiffTwo As Integer = Math.Min(227 - DiffOne, 223)
                upper = Color.FromArgb(Whiteness, Whiteness + 9, Whiteness + 17)
                bottom = Color.FromArgb(DiffTwo, DiffTwo + 16, DiffTwo + 32)
            Case BarType.Pressed
                '-- Pressed
                Dim Whiteness As Integer = Math.Min(207 + (drawrect.Height >> 1), 220)
                Dim DiffOne As Integer = Whiteness - 207
                ' The caps of 220 and 199 keep Whiteness+34 and DiffTwo+56 within 255, for the
                ' same FromArgb range reason.
                Dim DiffTwo As Integer = Math.Min(207 - DiffOne, 199)
                upper = Color.FromArgb(Whiteness, Whiteness + 18, Whiteness + 34)
                bottom = Color.FromArgb(DiffTwo, DiffTwo + 28, DiffTwo + 56)
            Case BarType.Black
' A UserDefined call with exactly Color.Black jumps to this label to reuse the fixed black preset.
Black:
                upper = Color.FromArgb(22, 22, 22)
                bottom = Color.FromArgb(10, 10, 10)
            Case BarType.BlackPressed
                upper = Color.FromArgb(15, 15, 15)
                ' FromArgb with a single Int32 takes the whole ARGB value, so 0 is fully
                ' transparent black. The gradient fades to transparent instead of to opaque black.
                bottom = Color.FromArgb(0)
            Case BarType.UserDefined
                '-- User defined
                Select Case UserColor.GetBrightness()
                    Case Is = 0
                        ' Color equality also compares the known-color identity, not only ARGB. A
                        ' black built from numbers, such as FromArgb(255,0,0,0) from a "0-0-0"
                        ' tag, is not equal to Color.Black. That color gets the
                        ' 60%-brightness-to-transparent gradient instead of the black preset.
                        If UserColor = Color.Black Then
                            GoTo Black
                        Else
                            ' hoverColorsLight
                            upper = SetBrightness(UserColor, 0.6)
                            bottom = Color.FromArgb(0)
                        End If
                    Case Is < 0.3F
                        ' hoverColorsLight 
                        upper = ModifyBrightness(UserColor, 1.7)
                        bottom = ModifyBrightness(UserColor, 0.8)
                    Case Is > 0.8F
                        upper = ModifyBrightness(UserColor, 1.2)
                        bottom = ModifyBrightness(UserColor, 0.9)
                    Case Else
                        upper = ModifyBrightness(UserColor, 1.25)
                        bottom = ModifyBrightness(UserColor, 0.75)
                End Select
            ' An out-of-range BarType returns before any transform or brush is created, so nothing
            ' is drawn.
            Case Else
                Exit Sub
        End Select
        ' The gradient spans from MinusPoint to the bottom edge, so the bottom color is reached at
        ' the last row.
        VerlaufEndPoint = New Point(0, drawrect.Height)
        rect = drawrect
        ' The rectangle is moved to the origin because the translation below places it at
        ' drawrect's position.
        rect.Location = Point.Empty
        Using LDCB As Brush = New LinearGradientBrush(MinusPoint, VerlaufEndPoint, upper, bottom)
            ' Try/Finally resets the transform even if FillRectangle throws, so a failed fill
            ' leaves no translation on the surface.
            Try
                graphics.TranslateTransform(drawrect.X, drawrect.Y)
                graphics.FillRectangle(LDCB, rect)
            Finally
                graphics.ResetTransform()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Draws the same single gradient as the rectangle overload, clipped to the path. Here
    ''' Standard, Hover and Pressed use fixed colors instead of height-based ones. Graphics.Save
    ''' captures both the caller's transform and clip, and Restore in the Finally brings them back.
    ''' Unlike the rectangle overload, the caller's transform survives this call.
    ''' </summary>
    Public Shared Sub DrawWin8Bar(ByVal path As GraphicsPath, ByVal graphics As System.Drawing.Graphics, ByVal Type As BarType, Optional ByVal UserColor As Color = Nothing)
        Dim drawrect As Rectangle = Rectangle.Truncate(path.GetBounds)
        ' The fill starts one row above the path bounds and is one pixel narrower. The clip still
        ' limits painting to the path itself.
        drawrect.Width -= 1
        drawrect.Y -= 1
        Dim oldClip As Region = graphics.Clip
        Dim state As GraphicsState = graphics.Save
        Try
            Dim upper, bottom As Color, rect As Rectangle, VerlaufEndPoint As Point
            ' Intersecting with the path keeps any clip the caller already set, and painting
            ' happens only where both overlap.
            graphics.SetClip(path, CombineMode.Intersect)
            path.FillMode = FillMode.Alternate
            Select Case Type
                Case BarType.Standard
                    '-- Standard
                    upper = Color.FromArgb(240, 240, 240)
                    bottom = Color.FromArgb(229, 229, 229)
                Case BarType.Hover
                    '-- Hover
                    upper = Color.FromArgb(235, 244, 252)
                    bottom = Color.FromArgb(220, 236, 252)
                Case BarType.Pressed
                    '-- Pressed
                    upper = Color.FromArgb(218, 236, 252)
                    bottom = Color.FromArgb(196, 224, 252)
                Case BarType.Black
Black:
                    upper = Color.FromArgb(22, 22, 22)
                    bottom = Color.FromArgb(10, 10, 10)
                Case BarType.BlackPressed
                    upper = Color.FromArgb(15, 15, 15)
                    bottom = Color.FromArgb(0)
                Case BarType.UserDefined
                    '-- User defined
                    Select Case UserColor.GetBrightness()
                        Case Is = 0
                            If UserColor = Color.Black Then
                                GoTo Black
                            Else
                                ' hoverColorsLight
                                upper = SetBrightness(UserColor, 0.6)
                                bottom = Color.FromArgb(0)
                            End If
                        Case Is < 0.3F
                            ' hoverColorsLight 
                            upper = ModifyBrightness(UserColor, 1.7)
                            bottom = ModifyBrightness(UserColor, 0.8)
                        Case Is > 0.8F
                            upper = ModifyBrightness(UserColor, 1.2)
                            bottom = ModifyBrightness(UserColor, 0.9)
                        Case Else
                            upper = ModifyBrightness(UserColor, 1.25)
                            bottom = ModifyBrightness(UserColor, 0.75)
                    End Select
                Case Else
                    ' Exit Sub inside the Try still runs the Finally block, so the clip and saved
                    ' state are restored even when nothing is drawn.
                    Exit Sub
            End Select
            VerlaufEndPoint = New Point(0, drawrect.Height)
            rect = drawrect
            rect.Location = Point.Empty
            Using LDCB As Brush = New LinearGradientBrush(MinusPoint, VerlaufEndPoint, upper, bottom)
                Try
                    graphics.TranslateTransform(drawrect.X, drawrect.Y)
                    graphics.FillRectangle(LDCB, rect)
                Finally
                    graphics.ResetTransform()
                End Try
            End Using
        Finally
            ' The clip is reassigned first and then the saved state is restored. Restore also puts
            ' back the transform that ResetTransform cleared inside.
            graphics.Clip = oldClip
            graphics.Restore(state)
        End Try
    End Sub

    ''' <summary>
    ''' Paints two stacked gradients: an upper band rectDiv and a lower divider band rect, with a
    ''' boundary near mid-height. The boundary is shifted by WhiteLineHeight. Horizontal placement
    ''' comes from drawrect.X kept in both rectangles, while vertical placement comes from
    ''' TranslateTransform. The result spans drawrect.Height+1 rows, from drawrect.Y-1 to
    ''' drawrect.Y+Height-1.
    ''' </summary>
    Public Shared Sub DrawVistaBar(ByVal drawrect As Rectangle, ByVal graphics As System.Drawing.Graphics, ByVal Type As BarType, Optional ByVal UserColor As Color = Nothing)
        Dim upperDiv, bottomDiv, upper, bottom As Color, rectDiv As Rectangle, rect As Rectangle
        ' Pressed and BlackPressed keep this negative default, while the other presets recompute a
        ' positive value. CInt uses banker's rounding, so for height 20, -0.6 gives -1, and
        ' subtracting 1 gives -2. For height 100, the result is -4.
        Dim WhiteLineHeight As Integer = CInt(-3 * drawrect.Height / 100) - 1
        Select Case Type
            Case BarType.Standard
                '-- Standard
                upper = Color.FromArgb(250, 250, 250)
                bottom = Color.FromArgb(230, 230, 230)
                upperDiv = Color.FromArgb(219, 219, 219)
                bottomDiv = Color.FromArgb(207, 207, 207)
                ' For height 20, 0.6 rounds to 1, and subtracting 1 gives 0. For height 100, 3
                ' minus 1 gives 2.
                WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
            Case BarType.Hover
                '-- Hover
                upper = Color.FromArgb(234, 246, 253)
                bottom = Color.FromArgb(194, 234, 255)
                upperDiv = Color.FromArgb(186, 224, 249)
                bottomDiv = Color.FromArgb(167, 217, 245)
                WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
            Case BarType.Pressed
                '-- Pressed
                upper = Color.FromArgb(229, 244, 252)
                bottom = Color.FromArgb(196, 229, 246)
                upperDiv = Color.FromArgb(152, 209, 239)
                bottomDiv = Color.FromArgb(104, 179, 219)
            Case BarType.Black
Black:
                upper = Color.FromArgb(162, 162, 162)
                bottom = Color.FromArgb(73, 73, 73)
                upperDiv = Color.FromArgb(1, 1, 1)
                bottomDiv = Color.FromArgb(2, 2, 2)
                WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
            Case BarType.BlackPressed
                upper = Color.FromArgb(64, 64, 64)
                bottom = Color.FromArgb(41, 41, 41)
                upperDiv = Color.FromArgb(2, 2, 2)
                bottomDiv = Color.FromArgb(0)
            Case BarType.UserDefined
                '-- User defined
                WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
                ' WhiteLineHeight is set before the branch. A jump to the Black label recomputes
                ' the same value, so Color.Black keeps the positive offset.
                Select Case UserColor.GetBrightness()
                    Case Is = 0
                        If UserColor = Color.Black Then
                            ' After this jump, Type is still UserDefined, so the black preset also
                            ' gets the white highlight overlay painted further down.
                            GoTo Black
                        Else
                            ' hoverColorsLight
                            upper = SetBrightness(UserColor, 0.6)
                            bottom = UserColor
                            ' Black that is not Color.Black, such as Color.Empty, gets a
                            ' transparent divider band. With FromArgb(0) as both ends, the lower
                            ' band paints nothing visible.
                            upperDiv = Color.FromArgb(0)
                            bottomDiv = Color.FromArgb(0)
                        End If
                    Case Is < 0.3F
                        ' hoverColorsLight
                        upper = ModifyBrightness(UserColor, 2)
                        bottom = UserColor
                        upperDiv = ModifyBrightness(UserColor, 0.9)
                        bottomDiv = ModifyBrightness(UserColor, 0.8)
                    Case Is > 0.8F
                        upper = ModifyBrightness(UserColor, 1.6)
                        bottom = UserColor
                        upperDiv = ModifyBrightness(UserColor, 0.8)
                        bottomDiv = ModifyBrightness(UserColor, 1.3)
                    Case Else
                        upper = ModifyBrightness(UserColor, 1.025)
                        bottom = ModifyBrightness(UserColor, 0.935)
                        upperDiv = ModifyBrightness(UserColor, 0.85)
                        bottomDiv = ModifyBrightness(UserColor, 0.75)
                End Select
            Case Else
                Exit Sub
        End Select
        ' Divider
        rectDiv = drawrect
        ' rectDiv keeps drawrect's X and Width. Only Y is zeroed, because the vertical offset is
        ' applied by the transform.
        rectDiv.Height = drawrect.Height >> 1
        rectDiv.Y = 0

        rect = rectDiv
        ' The boundary moves up by WhiteLineHeight. For height 20 with Standard, rectDiv is 10
        ' rows and rect is 20-10+1 = 11 rows. With Pressed, rectDiv is 10-(-2) = 12 rows and rect
        ' is 9, so the boundary sits two rows lower.
        rectDiv.Height -= WhiteLineHeight
        rect.Height = drawrect.Height - rectDiv.Height + 1
        rect.Y = 0

        ' The upper gradient ends one row below rectDiv, so its last visible row stops just short
        ' of the bottom color.
        Dim point As Point = New Point(0, rectDiv.Height + 1)

        Using LDCB As Brush = New LinearGradientBrush(MinusPoint, point, upper, bottom)
            Using LDDiv As Brush = New LinearGradientBrush(MinusPoint, New Point(0, rect.Height + 1), upperDiv, bottomDiv)
                Try
                    ' The whole bar is drawn starting one row above drawrect.Y.
                    graphics.TranslateTransform(0, drawrect.Y - 1)
                    graphics.FillRectangle(LDCB, rectDiv)
                    Select Case Type
                        Case BarType.UserDefined
                            ' Only UserDefined bars receive the white overlay, which runs from
                            ' alpha 100 down to alpha 30 across the upper band.
                            Using LDBG As Brush = New LinearGradientBrush(MinusPoint, point, UpperWhiteColor, UnderWhiteColor)
                                graphics.FillRectangle(LDBG, rectDiv) 'white Line
                            End Using
                    End Select
                    ' TranslateTransform adds to the current transform, so the lower band starts
                    ' at drawrect.Y-1 plus rectDiv.Height. That is the row right after the upper
                    ' band.
                    graphics.TranslateTransform(0, rectDiv.Height)
                    graphics.FillRectangle(LDDiv, rect)
                Finally
                    graphics.ResetTransform()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same two-band layout and WhiteLineHeight rule as the rectangle overload, clipped to
    ''' the path, with the caller's clip and transform restored through Save/Restore. There is no
    ''' Black label here. A UserDefined Color.Black therefore takes the SetBrightness branch (upper
    ''' at 60% brightness, bottom black, transparent divider) instead of the black preset used by
    ''' the rectangle overload.
    ''' </summary>
    Public Shared Sub DrawVistaBar(ByVal path As GraphicsPath, ByVal graphics As System.Drawing.Graphics, ByVal Type As BarType, Optional ByVal UserColor As Color = Nothing)
        Dim drawrect As Rectangle = Rectangle.Truncate(path.GetBounds)
        Dim oldClip As Region = graphics.Clip
        Dim state As GraphicsState = graphics.Save
        Try
            Dim upperDiv, bottomDiv, upper, bottom As Color, rectDiv As Rectangle, rect As Rectangle
            Dim WhiteLineHeight As Integer = CInt(-3 * drawrect.Height / 100) - 1
            graphics.SetClip(path, CombineMode.Intersect)
            path.FillMode = FillMode.Alternate
            Select Case Type
                Case BarType.Standard
                    '-- Standard
                    upper = Color.FromArgb(250, 250, 250)
                    bottom = Color.FromArgb(230, 230, 230)
                    upperDiv = Color.FromArgb(219, 219, 219)
                    bottomDiv = Color.FromArgb(207, 207, 207)
                    WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
                Case BarType.Hover
                    '-- Hover
                    upper = Color.FromArgb(234, 246, 253)
                    bottom = Color.FromArgb(194, 234, 255)
                    upperDiv = Color.FromArgb(186, 224, 249)
                    bottomDiv = Color.FromArgb(167, 217, 245)
                    WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
                Case BarType.Pressed
                    '-- Pressed
                    upper = Color.FromArgb(229, 244, 252)
                    bottom = Color.FromArgb(196, 229, 246)
                    upperDiv = Color.FromArgb(152, 209, 239)
                    bottomDiv = Color.FromArgb(104, 179, 219)
                ' In this overload, the Black preset is reached only through BarType.Black.
                Case BarType.Black
                    upper = Color.FromArgb(162, 162, 162)
                    bottom = Color.FromArgb(73, 73, 73)
                    upperDiv = Color.FromArgb(1, 1, 1)
                    bottomDiv = Color.FromArgb(2, 2, 2)
                    WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
                Case BarType.BlackPressed
                    upper = Color.FromArgb(64, 64, 64)
                    bottom = Color.FromArgb(41, 41, 41)
                    upperDiv = Color.FromArgb(2, 2, 2)
                    bottomDiv = Color.FromArgb(0)
                Case BarType.UserDefined
                    '-- User defined
                    WhiteLineHeight = CInt(3 * drawrect.Height / 100) - 1
                    Select Case UserColor.GetBrightness()
                        ' Every color with brightness 0 lands here, including Color.Black.
                        Case Is = 0
                            ' hoverColorsLight
                            upper = SetBrightness(UserColor, 0.6)
                            bottom = UserColor
                            upperDiv = Color.FromArgb(0)
                            bottomDiv = Color.FromArgb(0)
                        Case Is < 0.3F
                            ' hoverColorsLight
                            upper = ModifyBrightness(UserColor, 2)
                            bottom = UserColor
                            upperDiv = ModifyBrightness(UserColor, 0.9)
                            bottomDiv = ModifyBrightness(UserColor, 0.8)
                        Case Is > 0.8F
                            upper = ModifyBrightness(UserColor, 1.6)
                            bottom = UserColor
                            upperDiv = ModifyBrightness(UserColor, 0.8)
                            bottomDiv = ModifyBrightness(UserColor, 1.3)
                        Case Else
                            upper = ModifyBrightness(UserColor, 1.025)
                            bottom = ModifyBrightness(UserColor, 0.935)
                            upperDiv = ModifyBrightness(UserColor, 0.85)
                            bottomDiv = ModifyBrightness(UserColor, 0.75)
                    End Select
                Case Else
                    ' The Finally below still restores the clip and state after this early exit.
                    Exit Sub
            End Select
            ' Divider
            rectDiv = drawrect
            rectDiv.Height = drawrect.Height >> 1
            rectDiv.Y = 0

            rect = rectDiv
            rectDiv.Height -= WhiteLineHeight
            rect.Height = drawrect.Height - rectDiv.Height + 1
            rect.Y = 0

            Dim point As Point = New Point(0, rectDiv.Height + 1)

            Using LDCB As Brush = New LinearGradientBrush(MinusPoint, point, upper, bottom)
                Using LDDiv As Brush = New LinearGradientBrush(MinusPoint, New Point(0, rect.Height + 1), upperDiv, bottomDiv)
                    Try
                        graphics.TranslateTransform(0, drawrect.Y - 1)
                        graphics.FillRectangle(LDCB, rectDiv)
                        Select Case Type
                            Case BarType.UserDefined
                                Using LDBG As Brush = New LinearGradientBrush(MinusPoint, point, UpperWhiteColor, UnderWhiteColor)
                                    graphics.FillRectangle(LDBG, rectDiv) 'white Line
                                End Using
                        End Select
                        graphics.TranslateTransform(0, rectDiv.Height)
                        graphics.FillRectangle(LDDiv, rect)
                    Finally
                        graphics.ResetTransform()
                    End Try
                End Using
            End Using
        Finally
            ' The clip is reassigned and then Restore returns both clip and transform to their
            ' state at entry.
            graphics.Clip = oldClip
            graphics.Restore(state)
        End Try
    End Sub

    ''' <summary>
    ''' Renders a Win8 bar into a new 32bpp bitmap, then rotates or flips it. For Standard, Hover
    ''' and Pressed, the colors depend on size.Height before rotation.
    ''' </summary>
    Public Shared Function GetWin8BarImage(ByVal size As Size, ByVal BType1 As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone) As Bitmap
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawWin8Bar(New Rectangle(ZeroPoint, size), gr, BType1, UserColor)
        End Using
        bmp.RotateFlip(RotateFlip)
        Return bmp
    End Function

    ''' <summary>
    ''' The width is clamped to 32, but the height is kept, because Standard, Hover and Pressed
    ''' colors depend on the height. The bitmap is disposed once the TextureBrush exists, and the
    ''' caller owns the returned brush.
    ''' </summary>
    Public Shared Function GetWin8BarBrush(ByVal size As Size, ByVal BType1 As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone) As Brush
        If size.Width > 32 Then size.Width = 32
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawWin8Bar(New Rectangle(ZeroPoint, size), gr, BType1, UserColor)
        End Using
        bmp.RotateFlip(RotateFlip)
        Dim brush As TextureBrush = New TextureBrush(bmp)
        bmp.Dispose()
        brush.WrapMode = WrapMode.Tile
        Return brush
    End Function

    ''' <summary>
    ''' Renders a Vista bar into a new 32bpp bitmap. The bar is drawn starting one row above the
    ''' bitmap, so its top row is clipped off and its last row lands on the bitmap's bottom row.
    ''' </summary>
    Public Shared Function GetVistaBarImage(ByVal size As Size, ByVal BType1 As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone) As Bitmap
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawVistaBar(New Rectangle(ZeroPoint, size), gr, BType1, UserColor)
        End Using
        bmp.RotateFlip(RotateFlip)
        Return bmp
    End Function

    ''' <summary>
    ''' The width is clamped to 32 because the Vista bands are uniform across each row. The tile
    ''' repeats horizontally, and the caller owns the returned brush.
    ''' </summary>
    Public Shared Function GetVistaBarBrush(ByVal size As Size, ByVal BType1 As BarType, Optional ByVal UserColor As Color = Nothing, Optional ByVal RotateFlip As Drawing.RotateFlipType = Drawing.RotateFlipType.RotateNoneFlipNone) As Brush
        If size.Width > 32 Then size.Width = 32
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawVistaBar(New Rectangle(ZeroPoint, size), gr, BType1, UserColor)
        End Using
        bmp.RotateFlip(RotateFlip)
        Dim brush As TextureBrush = New TextureBrush(bmp)
        bmp.Dispose()
        brush.WrapMode = WrapMode.Tile
        Return brush
    End Function

#End Region

#Region "UI-Design-Options"

    '*** Bar ***'
    Public Shared Sub DrawBarOS(ByVal rc As Rectangle, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        ' An empty rectangle draws nothing. A bar under 2 pixels in either direction gets a plain
        ' solid fill, so the two-band gradient routines never get a one-pixel dimension.
        If rc.IsEmpty Then Exit Sub
        If rc.Width < 2 OrElse rc.Height < 2 Then
            graphic.FillRectangle(New SolidBrush(color), rc)
            Exit Sub
        End If

        ' Skin.Skin.SkinStyle is read on each call, so changing the skin affects the next paint
        ' without any cached state here.
        Select Case Skin.Skin.SkinStyle
            Case Skin.Skin.SkinStyleMember.Win81
                ' Windows-8.1-Style
                DrawWin8Bar(rc, graphic, BarType.UserDefined, color)
            Case Else
                ' Windows-7/Vista-Style
                DrawVistaBar(rc, graphic, BarType.UserDefined, color)
        End Select
    End Sub

#Region "Draw and Create Glass style"

    ''' <summary>
    ''' Draws a glass bar: two gradient halves chosen by the brightness band of color, plus a white
    ''' highlight over the top half. Each brush passes through FillAndDispose, so none outlives its
    ''' single fill. The surface is translated to rc and then reset to identity, so the caller's
    ''' transform is dropped.
    ''' </summary>
    Public Shared Sub DrawGlassBar(ByVal rc As Rectangle, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        If rc.IsEmpty Then Exit Sub
        ' Thin bars skip the gradients. A 1-pixel height would make halfHeight 0 and leave nothing
        ' to split.
        If rc.Width < 2 OrElse rc.Height < 2 Then
            graphic.FillRectangle(New SolidBrush(color), rc)
            Exit Sub
        End If

        Dim halfHeight As Integer = rc.Height >> 1, heightOne As Integer = halfHeight + 1
        graphic.TranslateTransform(rc.X, rc.Y)
        Dim VerlaufUpperPoint As New PointF(0, heightOne), VerlaufDownerPoint As New PointF(0, halfHeight)

        ' For pure black, the lower half is a solid fill and the upper half fades from 60%
        ' brightness down to black. The other bands scale the color by factors instead.
        Select Case color.GetBrightness()
            Case Is = 0
                ' Schwarze Farben
                FillAndDispose(graphic, New SolidBrush(color), 0, heightOne, rc.Width, halfHeight)
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, SetBrightness(color, 0.6), color), 0, 0, rc.Width, heightOne)
            Case Is < 0.3F
                ' dunklere bzw dunkle Farben
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.9), ModifyBrightness(color, 0.8)), 0, heightOne, rc.Width, halfHeight)
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 2), color), 0, 0, rc.Width, heightOne)
            Case Is > 0.8F
                ' hellere bzw sehr hell Farben
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.8), ModifyBrightness(color, 1.3)), 0, heightOne, rc.Width, halfHeight)
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 1.6), color), 0, 0, rc.Width, heightOne)
            Case Else
                ' normale farben wie hell und dunkler
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.85), ModifyBrightness(color, 0.75)), 0, heightOne, rc.Width, halfHeight)
                FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 1.025), ModifyBrightness(color, 0.935)), 0, 0, rc.Width, heightOne)
        End Select

        ' The highlight is drawn last, so it blends over whichever colors the branch above chose.
        FillAndDispose(graphic, New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, UpperWhiteColor, UnderWhiteColor), 0, 0, rc.Width, heightOne)
        graphic.ResetTransform()
    End Sub

    ''' <summary>
    ''' Takes ownership of brush and disposes it right after the one fill, so callers pass a freshly
    ''' created brush and must not use it again afterwards.
    ''' </summary>
    Private Shared Sub FillAndDispose(ByVal graphic As System.Drawing.Graphics, ByVal brush As Brush, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Using brush
            graphic.FillRectangle(brush, x, y, width, height)
        End Using
    End Sub

    ''' <summary>
    ''' Paints the same bands and highlight as the rectangle overload, clipped to the path. There is
    ''' no early exit for empty or tiny bounds. Only the clip is restored; the transform is reset to
    ''' identity rather than returned to the caller's.
    ''' </summary>
    Public Shared Sub DrawGlassBar(ByVal path As GraphicsPath, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        Dim rc As Rectangle = Rectangle.Truncate(path.GetBounds)
        ' The region saved here is reassigned at the end, which removes the path intersection
        ' added below.
        Dim oldClip As Region = graphic.Clip
        graphic.SetClip(path, CombineMode.Intersect)
        path.FillMode = FillMode.Alternate
        Dim halfHeight As Integer = rc.Height >> 1, heightOne As Integer = halfHeight + 1
        Dim VerlaufUpperPoint As New PointF(0, heightOne), VerlaufDownerPoint As New PointF(0, halfHeight)
        graphic.TranslateTransform(rc.X, rc.Y)

        Select Case color.GetBrightness()
            Case Is = 0
                ' # 0 -> Schwarze Farben
                graphic.FillRectangle(New SolidBrush(color), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, SetBrightness(color, 0.6), color), 0, 0, rc.Width, heightOne)
            Case Is < 0.3F
                ' # 1 -> dunklere bzw dunkle Farben
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.9), ModifyBrightness(color, 0.8)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 2), color), 0, 0, rc.Width, heightOne)
            Case Is > 0.8F
                ' # 2 -> hellere bzw sehr hell Farben
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.8), ModifyBrightness(color, 1.3)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 1.6), color), 0, 0, rc.Width, heightOne)
            Case Else
                ' # 3 -> normale farben wie hell und dunkler
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 0.85), ModifyBrightness(color, 0.75)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, ModifyBrightness(color, 1.025), ModifyBrightness(color, 0.935)), 0, 0, rc.Width, heightOne)
        End Select

        graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, UpperWhiteColor, UnderWhiteColor), 0, 0, rc.Width, heightOne)
        ' The reset happens before the clip is restored, so an outer transform the caller relied
        ' on is not brought back.
        graphic.ResetTransform()
        graphic.Clip = oldClip
    End Sub

    ''' <summary>
    ''' The caller owns the returned bitmap. Sizes under 2 pixels produce a solid fill through
    ''' DrawGlassBar's guard.
    ''' </summary>
    Public Shared Function GetGlassBarImage(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Bitmap
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBar(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        Return bmp
    End Function

    ''' <summary>
    ''' The width is clamped to 32 before drawing. Because DrawGlassBar's guard depends on the
    ''' clamped size, widths of 0 or 1 still produce a solid tile.
    ''' </summary>
    Public Shared Function GetGlassBarBrush(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        If size.Width > 32 Then size.Width = 32
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBar(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        Dim brush As TextureBrush = New TextureBrush(bmp)
        bmp.Dispose()
        brush.WrapMode = WrapMode.Tile
        Return brush
    End Function

#End Region

#End Region

#Region "Designs - Glasses"

    '*** Bar pressed ***'
    Public Shared Sub DrawWin8BarPressed(ByVal drawrect As Rectangle, ByVal graphics As System.Drawing.Graphics, ByVal UserColor As Color)
        ' This is the pressed counterpart of the UserDefined Win8 bar with the ends swapped:
        ' darker at the top, lighter at the bottom. For mid colors, it runs from factor 0.75 to
        ' 1.25, where the normal bar runs from 1.25 to 0.75. There is no Color.Black special case
        ' and no size guard. The transform is reset at the end.
        Dim upper, bottom As Color, rect As Rectangle, VerlaufEndPoint As Point
        Select Case UserColor.GetBrightness()
            ' Black starts fully transparent at the top and ends at 60% brightness at the bottom.
            Case Is = 0
                ' hoverColorsLight
                upper = Color.FromArgb(0)
                bottom = SetBrightness(UserColor, 0.6)
            Case Is < 0.3F
                ' hoverColorsLight
                upper = ModifyBrightness(UserColor, 0.8)
                bottom = ModifyBrightness(UserColor, 1.7)
            Case Is > 0.8F
                upper = ModifyBrightness(UserColor, 0.9)
                bottom = ModifyBrightness(UserColor, 1.2)
            Case Else
                upper = ModifyBrightness(UserColor, 0.75)
                bottom = ModifyBrightness(UserColor, 1.25)
        End Select
        VerlaufEndPoint = New Point(0, drawrect.Height)
        rect = drawrect
        rect.Location = Point.Empty
        Using LDCB As Brush = New LinearGradientBrush(MinusPoint, VerlaufEndPoint, upper, bottom)
            Try
                graphics.TranslateTransform(drawrect.X, drawrect.Y)
                graphics.FillRectangle(LDCB, rect)
            Finally
                graphics.ResetTransform()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Applies the same empty and thin guards as DrawBarOS. The Win81 skin uses DrawWin8BarPressed;
    ''' every other skin uses the glass pressed style, not the Vista style.
    ''' </summary>
    Public Shared Sub DrawBarPressedOS(ByVal rc As Rectangle, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        If rc.IsEmpty Then Exit Sub
        If rc.Width < 2 OrElse rc.Height < 2 Then
            graphic.FillRectangle(New SolidBrush(color), rc)
            Exit Sub
        End If

        Select Case Skin.Skin.SkinStyle
            Case Skin.Skin.SkinStyleMember.Win81
                ' Windows-8 & 8.1-Style
                DrawWin8BarPressed(rc, graphic, color)
            Case Else
                ' Windows-7/Vista-Style
                DrawGlassBarPressed(rc, color, graphic)
        End Select
    End Sub

#Region "Draw and Create Glass style"

    ''' <summary>
    ''' Draws the pressed glass look: each half runs from the base color toward a lighter shade,
    ''' roughly the reverse of DrawGlassBar. There is no highlight overlay and no size guard. The
    ''' transform is reset to identity at the end.
    ''' </summary>
    Public Shared Sub DrawGlassBarPressed(ByVal rc As Rectangle, ByVal color As Color, ByVal graphic As System.Drawing.Graphics)
        Dim halfHeight As Integer = rc.Height >> 1, heightOne As Integer = halfHeight + 1
        Dim VerlaufUpperPoint As New PointF(0, heightOne), VerlaufDownerPoint As New PointF(0, halfHeight)
        graphic.TranslateTransform(rc.X, rc.Y)

        ' Order matters: exactly 0 and exactly 1 are tested before the range checks. Pure white
        ' would otherwise fall into Case Else, where factors above 1 cannot lighten it further.
        Select Case color.GetBrightness()
            Case Is = 0
                ' # Schwarze Farben
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, SetBrightness(color, 0.7), color), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, color, SetBrightness(color, 0.5)), 0, 0, rc.Width, heightOne)
            ' For white, the lower half goes from white to 95% brightness, and the upper half from
            ' 80% back up to white.
            Case Is = 1
                ' # Weisse Farben
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, color, SetBrightness(color, 0.95)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, SetBrightness(color, 0.8), color), 0, 0, rc.Width, heightOne)
            Case Is < 0.3F
                ' # 1 & 0 -> dunklere bzw dunkle Farben
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 1.75), ModifyBrightness(color, 1.2)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, color, ModifyBrightness(color, 1.6)), 0, 0, rc.Width, heightOne)
            Case Else
                ' # 3, 2, 0 & 1 -> normale farben wie hell und dunkler
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufDownerPoint, ModifyBrightness(color, 1.4), ModifyBrightness(color, 1.1)), 0, heightOne, rc.Width, halfHeight)
                graphic.FillRectangle(New LinearGradientBrush(ZeroPoint, VerlaufUpperPoint, color, ModifyBrightness(color, 1.3)), 0, 0, rc.Width, heightOne)
        End Select

        graphic.ResetTransform()
    End Sub

    ''' <summary>
    ''' Renders the pressed glass bar into a new 32bpp bitmap owned by the caller.
    ''' </summary>
    Public Shared Function GetGlassBarPressedImage(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Bitmap
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBarPressed(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        Return bmp
    End Function

    ''' <summary>
    ''' The tile is at most 32 pixels wide and repeats with WrapMode.Tile. The bitmap is disposed
    ''' once the brush is created.
    ''' </summary>
    Public Shared Function GetGlassBarPressedBrush(ByVal size As Size, ByVal color As Color, Optional ByVal RotateFlip As RotateFlipType = RotateFlipType.RotateNoneFlipNone) As Brush
        If size.Width > 32 Then size.Width = 32
        Dim bmp As Bitmap
        bmp = New Bitmap(size.Width, size.Height, PixelFormat.Format32bppArgb)
        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            Call DrawGlassBarPressed(New Rectangle(ZeroPoint, size), color, gr)
        End Using
        bmp.RotateFlip(RotateFlip)
        Dim brush As TextureBrush = New TextureBrush(bmp)
        bmp.Dispose()
        brush.WrapMode = WrapMode.Tile
        Return brush
    End Function

#End Region

#End Region

#Region "Generation und Save of Background-Images by Designs"

#Region "*** Buttons ***"

    ' *** Button ***'

    Public Shared Function GenerateBackgroundImageGlassBar(ByVal UserColor As Color, ByVal size As Size) As Bitmap
        ' The 24bpp format has no alpha channel, so the result is opaque. Translucent layers such
        ' as the white highlight blend onto whatever the bitmap already holds.
        Dim bmp As Bitmap = New Bitmap(size.Width, size.Height, PixelFormat.Format24bppRgb)

        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            DrawGlassBar(New Rectangle(Point.Empty, bmp.Size), UserColor, gr)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' This is the pressed-glass version of the generator above, with the same 24bpp opaque result.
    ''' There is no size guard in DrawGlassBarPressed.
    ''' </summary>
    Public Shared Function GenerateBackgroundImagePressedGlassBar(ByVal UserColor As Color, ByVal size As Size) As Bitmap
        Dim bmp As Bitmap = New Bitmap(size.Width, size.Height, PixelFormat.Format24bppRgb)

        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            DrawGlassBarPressed(New Rectangle(Point.Empty, bmp.Size), UserColor, gr)
        End Using
        Return bmp
    End Function

#End Region

#Region "*** divers ***"

    ' *** ColorTrackbar ***'
    Public Shared Sub GenerateBackgroundImageVistaBar(ByVal ct As System.Windows.Forms.Control, Optional ByVal index As Integer = 0)
        ' Reads a color from the control's Tag, paints a 10-pixel-wide Vista strip as tall as the
        ' control, and stretches it as BackgroundImage. Entries in Tag are separated by ":" here,
        ' not ";" as in the other Tag readers. Each entry is a decimal "R-G-B" triplet or a color
        ' name. For Tag "Red:10-20-30" and index 1, the color is (255,10,20,30). A non-string Tag,
        ' or an index past the end, changes nothing.
        With ct
            If TypeOf .Tag Is String Then
                ' The temp array is filled only when the chosen entry holds a dash.
                Dim Splitres() As String = Split(ct.Tag, ":"), temp() As String
                If Splitres.Length > index Then
                    ' The bitmap is created before the Try, so a control with a height of 0 makes
                    ' the constructor throw straight to the caller.
                    Dim BackSave As Bitmap = New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                            ' With fewer than three parts, a non-numeric part or a value over 255,
                            ' the code inside the Try throws. The Catch then disposes the strip
                            ' and leaves the previous background in place.
                            If 0 < InStr(Splitres(index), "-") Then
                                temp = Split(Splitres(index), "-")
                                DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(temp(0)), CInt(temp(1)), CInt(temp(2))))
                            Else
                                ' Color.FromName does not throw for an unknown name; it returns a
                                ' color with an ARGB value of 0. That color has brightness 0 and
                                ' falls into DrawVistaBar's near-black branch.
                                DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromName(Splitres(index)))
                            End If
                        End Using
                        ' The strip's columns are identical, so a 10-pixel width stretched across
                        ' the control looks the same as a full-width render.
                        .BackgroundImage = BackSave
                        .BackgroundImageLayout = ImageLayout.Stretch
                    Catch
                        BackSave.Dispose()
                        BackSave = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' This variant takes the color directly instead of reading it from Tag. Any drawing failure
    ''' disposes the strip and leaves the control unchanged.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageVistaBar(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, color)
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' This is the Win8 version of the Tag reader. Entries are separated by ";". The "R-G-B" or
    ''' color-name parsing and the failure handling are the same as in the Vista reader.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageWin8Bar(ByVal ct As System.Windows.Forms.Control, Optional ByVal index As Integer = 0)
        With ct
            If TypeOf .Tag Is String Then
                ' With ";" as the separator, the Tag "10-20-30;Blue" and index 1 selects
                ' Color.Blue.
                Dim Splitres() As String = Split(ct.Tag, ";"), temp() As String
                If Splitres.Length > index Then
                    Dim BackSave As Bitmap = New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                            If 0 < InStr(Splitres(index), "-") Then
                                temp = Split(Splitres(index), "-")
                                DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(temp(0)), CInt(temp(1)), CInt(temp(2))))
                            Else
                                DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromName(Splitres(index)))
                            End If
                        End Using
                        .BackgroundImage = BackSave
                        .BackgroundImageLayout = ImageLayout.Stretch
                    Catch
                        BackSave.Dispose()
                        BackSave = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    Public Shared Sub GenerateBackgroundImageWin8Bar(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, color)
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The glass version of the Tag reader uses a 16-pixel strip. It parses with String.Contains
    ''' and String.Split, which split on the same dash as the InStr-based readers.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageGlassBar(ByVal ct As System.Windows.Forms.Control, Optional ByVal index As Integer = 0)
        With ct
            If TypeOf .Tag Is String Then
                Dim Splitres() As String = Split(ct.Tag, ";"), temp() As String
                If Splitres.Length > index Then
                    ' The strip is 16 pixels wide here, while the Vista and Win8 readers use 10.
                    ' Since the image is stretched, only the height affects the look.
                    Dim BackSave As Bitmap = New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                            If Splitres(index).Contains("-") Then
                                temp = Splitres(index).Split("-")
                                DrawGlassBar(New Rectangle(Point.Empty, BackSave.Size), System.Drawing.Color.FromArgb(255, CInt(temp(0)), CInt(temp(1)), CInt(temp(2))), gr)
                            Else
                                DrawGlassBar(New Rectangle(Point.Empty, BackSave.Size), System.Drawing.Color.FromName(Splitres(index)), gr)
                            End If
                        End Using
                        .BackgroundImage = BackSave
                        .BackgroundImageLayout = ImageLayout.Stretch
                    Catch
                        BackSave.Dispose()
                        BackSave = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Paints a 16-pixel glass strip in the given color and stretches it over the control.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageGlassBar(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    DrawGlassBar(New Rectangle(Point.Empty, BackSave.Size), color, gr)
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Paints the pressed glass strip. On any drawing error, the bitmap is disposed and the old
    ''' background stays.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImagePressedGlassBar(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    DrawGlassBarPressed(New Rectangle(Point.Empty, BackSave.Size), color, gr)
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

#End Region

#Region "*** Bar ***"

    ' *** Bar ***'

    Public Shared Sub GenerateBackgroundImageBarOS(ByVal ct As System.Windows.Forms.Control, Optional ByVal index As Integer = 0)
        ' Parses Tag like the glass reader, then lets Skin.Skin.SkinStyle choose the bar: Win81
        ' gets DrawWin8Bar and every other skin gets DrawVistaBar, both as UserDefined. The skin
        ' is checked separately in the dashed and named branches, with the same outcome in each.
        With ct
            If TypeOf .Tag Is String Then
                Dim Splitres() As String = Split(ct.Tag, ";"), temp() As String
                If Splitres.Length > index Then
                    Dim BackSave As Bitmap = New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
                    Try
                        Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                            If Splitres(index).Contains("-") Then
                                temp = Splitres(index).Split("-")
                                ' The RGB triplet is parsed inside each skin branch, so a bad
                                ' number still throws inside the Try and is caught.
                                Select Case Skin.Skin.SkinStyle
                                    Case Skin.Skin.SkinStyleMember.Win81
                                        ' Windows-8.1-Style
                                        DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(temp(0)), CInt(temp(1)), CInt(temp(2))))
                                    Case Else
                                        ' Windows-7/Vista-Style
                                        DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromArgb(255, CInt(temp(0)), CInt(temp(1)), CInt(temp(2))))
                                End Select
                            Else
                                Select Case Skin.Skin.SkinStyle
                                    Case Skin.Skin.SkinStyleMember.Win81
                                        ' Windows-8.1-Style
                                        DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromName(Splitres(index)))
                                    Case Else
                                        ' Windows-7/Vista-Style
                                        DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, System.Drawing.Color.FromName(Splitres(index)))
                                End Select
                            End If
                        End Using
                        .BackgroundImage = BackSave
                        .BackgroundImageLayout = ImageLayout.Stretch
                    Catch
                        BackSave.Dispose()
                        BackSave = Nothing
                    End Try
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' This is the direct-color form of GenerateBackgroundImageBarOS, using the same Win81 versus
    ''' Vista choice and a 16-pixel strip.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImageBarOS(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(16, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    Select Case Skin.Skin.SkinStyle
                        Case Skin.Skin.SkinStyleMember.Win81
                            ' Windows-8.1-Style
                            DrawWin8Bar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, color)
                        Case Else
                            ' Windows-7/Vista-Style
                            DrawVistaBar(New Rectangle(Point.Empty, BackSave.Size), gr, BarType.UserDefined, color)
                    End Select
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Always paints the pressed glass style on a 10-pixel strip, whatever the skin.
    ''' DrawBarPressedOS, by contrast, switches to DrawWin8BarPressed under Win81.
    ''' </summary>
    Public Shared Sub GenerateBackgroundImagePressedBarOS(ByVal ct As System.Windows.Forms.Control, ByVal color As Color)
        With ct
            Dim BackSave As Bitmap = New Bitmap(10, .Height, PixelFormat.Format24bppRgb)
            Try
                Using gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(BackSave)
                    DrawGlassBarPressed(New Rectangle(Point.Empty, BackSave.Size), color, gr)
                End Using
                .BackgroundImage = BackSave
                .BackgroundImageLayout = ImageLayout.Stretch
            Catch
                BackSave.Dispose()
                BackSave = Nothing
            End Try
        End With
    End Sub

#End Region

#End Region

#End Region

#End Region
End Class
End Namespace
