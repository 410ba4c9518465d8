' Paints owner-drawn buttons and button-like cells with GDI+. Shared helpers lay out an optional
' image and a caption inside a rectangle, and ButtonProperties adds the fill, frame and focus ring
' for one button. The layout insets the area by 3 px, measures the text, and splits the area into
' an image box and a text box according to a TextImageRelation. It then draws the image through
' DrawAlignedImage, grayed by the shared GrayAttributes for a disabled ColorButton, and the text
' over it, optionally with a 1 px shadow. ButtonProperties.Paint and PaintFrame must rebuild the
' outline paths through CalculateBorder before drawing, because every later step reads those paths
' and the possibly adjusted _ClientRectangle. DrawImageTextContainer bundles caption settings for
' a property grid and runs the same layout with its own font, trimming and optional vertical text.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace RenraRia.Dialog.Routinen.Drawing
''' <summary>
''' DebuggerStepThrough makes the debugger step over these members rather than into them. The class
''' holds only shared drawing helpers plus the nested ButtonProperties and DrawImageTextContainer
''' types, so callers never need an instance of it.
''' </summary>
<DebuggerStepThrough()> Public Class Button

    ''' <summary>
    ''' Color matrix for disabled images. Each of the red, green and blue outputs becomes 0.3·R +
    ''' 0.59·G + 0.11·B of the source pixel, alpha passes through unchanged, and the fifth row adds
    ''' no offset. The weights sum to 1, so white stays white, while a pure red pixel (255, 0, 0)
    ''' becomes (76.5, 76.5, 76.5), a mid gray.
    ''' </summary>
    Public Shared GrayMatrix As ColorMatrix
    ''' <summary>
    ''' ImageAttributes wrapping GrayMatrix, built once and shared by every grayscale DrawImage call
    ''' in this class: the disabled branch of DrawAlignedImage and the stretched disabled image in
    ''' DrawImageText. It is not disposed anywhere here, so it lives as long as the process.
    ''' </summary>
    Public Shared GrayAttributes As ImageAttributes

    ''' <summary>
    ''' Runs once, before the first access to any shared member of Button, so GrayAttributes is
    ''' ready by the time a paint method needs it. The matrix has to be assigned before
    ''' GenerateImageAttributes is called, because it is the argument of that call.
    ''' </summary>
    Shared Sub New()

        GrayMatrix = New ColorMatrix(New Single()() _
            {New Single() {0.3F, 0.3F, 0.3F, 0, 0},
            New Single() {0.59F, 0.59F, 0.59F, 0, 0},
            New Single() {0.11F, 0.11F, 0.11F, 0, 0},
            New Single() {0, 0, 0, 1, 0},
            New Single() {0, 0, 0, 0, 1}})
        GrayAttributes = GenerateImageAttributes(GrayMatrix)

    End Sub

    ''' <summary>
    ''' Returns a new ImageAttributes whose color adjustment is the given matrix, so any image drawn
    ''' with it has each pixel run through that matrix. The caller owns the returned object and
    ''' decides when to dispose it; in the shown code the only instance made this way is the shared
    ''' GrayAttributes.
    ''' </summary>
    Public Shared Function GenerateImageAttributes(CMatrix As ColorMatrix) As ImageAttributes

        Dim ia As New ImageAttributes

        ia.SetColorMatrix(CMatrix)
        Return ia

    End Function

    ''' <summary>
    ''' Draws one string into r, inset by 2 px on each side, always centered vertically, while sf
    ''' picks the horizontal alignment. With wrap False the text stays on one line; with
    ''' TrimmingLongText True, text that does not fit ends in an ellipsis instead of being cut at a
    ''' character. The format and brush are created per call and disposed by the Using blocks.
    ''' </summary>
    Public Shared Sub DrawText(g As System.Drawing.Graphics, r As Rectangle, fo As Font, Text As String, c As Color, sf As StringAlignment, wrap As Boolean, TrimmingLongText As Boolean)

        ' Inflate with negative amounts shrinks from both sides, e.g. r = (10, 10, 100, 30) gives
        ' (12, 12, 96, 26).
        Dim rText As Rectangle = Rectangle.Inflate(r, -2, -2)

        Using f As New StringFormat
            Using b As New SolidBrush(c)
                With f
                    If Not wrap Then .FormatFlags = StringFormatFlags.NoWrap
                    .LineAlignment = StringAlignment.Center
                    .Alignment = sf
                    If TrimmingLongText Then .Trimming = StringTrimming.EllipsisCharacter
                End With
                g.DrawString(Text, fo, b, rText, f)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Draws image i at its own pixel size inside bo, inset by 2 px, at the corner, edge or centre
    ''' named by ivz. Centering adds half the slack. For an inset area of 96 × 26 at (12, 12) and a
    ''' 16 × 16 image, MiddleCenter gives x = (80 &gt;&gt; 1) + 12 = 52 and y = (10 &gt;&gt; 1) + 12
    ''' = 17. Nothing is clipped, so a larger image spills over bo, and an alignment value outside
    ''' the nine listed draws nothing.
    ''' </summary>
    Public Shared Sub DrawImage(g As System.Drawing.Graphics, bo As Rectangle, i As Image, Optional ByVal ivz As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim iRect As Rectangle = Rectangle.Inflate(bo, -2, -2)

        ' In VB the shift binds more loosely than subtraction, so W - w >> 1 means (W - w) >> 1. A
        ' negative slack shifts arithmetically toward minus infinity, e.g. −5 >> 1 = −3, so an
        ' oversized image starts before the left or top edge.
        Select Case ivz
            Case ContentAlignment.BottomCenter
                g.DrawImage(i, (iRect.Width - i.Width >> 1) + iRect.X, iRect.Height - i.Height + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.BottomLeft
                g.DrawImage(i, iRect.X, iRect.Height - i.Height + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.BottomRight
                g.DrawImage(i, iRect.Width - i.Width + iRect.X, iRect.Height - i.Height + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.MiddleCenter
                g.DrawImage(i, (iRect.Width - i.Width >> 1) + iRect.X, (iRect.Height - i.Height >> 1) + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.MiddleLeft
                g.DrawImage(i, iRect.X, (iRect.Height - i.Height >> 1) + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.MiddleRight
                g.DrawImage(i, iRect.Width - i.Width + iRect.X, (iRect.Height - i.Height >> 1) + iRect.Y, i.Width, i.Height)
            Case ContentAlignment.TopCenter
                g.DrawImage(i, (iRect.Width - i.Width >> 1) + iRect.X, iRect.Y, i.Width, i.Height)
            Case ContentAlignment.TopLeft
                g.DrawImage(i, iRect.X, iRect.Y, i.Width, i.Height)
            Case ContentAlignment.TopRight
                g.DrawImage(i, iRect.Width - i.Width + iRect.X, iRect.Y, i.Width, i.Height)
        End Select

    End Sub
    ''' <summary>
    ''' Uses the same nine-way placement as DrawImage, but without the 2 px inset and clipped to bo,
    ''' so an image larger than its box is cut at the box edge instead of overlapping the text
    ''' beside it. With en False the image is drawn through GrayAttributes, giving the grayscale
    ''' look. Both DrawImageText overloads and DrawImageTextContainer.DrawImageText call it with the
    ''' image box their layout computed.
    ''' </summary>
    Private Shared Sub DrawAlignedImage(g As System.Drawing.Graphics, bo As Rectangle, i As Image, Optional ByVal ivz As ContentAlignment = ContentAlignment.MiddleCenter, Optional en As Boolean = True, Optional st As Boolean = False)

        ' The Graphics.Clip getter returns a copy of the current clip region. That copy lets
        ' Finally restore the caller's clip even if DrawImage throws, and it is disposed once it
        ' has been assigned back.
        Dim clip As Region = g.Clip
        Try
            ' SetClip with a rectangle replaces the current clip, so while the image is drawn only
            ' bo counts, even where the caller's clip was narrower.
            g.SetClip(bo)

            If en Then
                Dim alignment As ContentAlignment = ivz
                Select Case alignment
                    Case ContentAlignment.BottomCenter
                        g.DrawImage(i, (bo.Width - i.Width >> 1) + bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.BottomLeft
                        g.DrawImage(i, bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.BottomRight
                        g.DrawImage(i, bo.Width - i.Width + bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.MiddleCenter
                        g.DrawImage(i, (bo.Width - i.Width >> 1) + bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.MiddleLeft
                        g.DrawImage(i, bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.MiddleRight
                        g.DrawImage(i, bo.Width - i.Width + bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height)
                    Case ContentAlignment.TopCenter
                        g.DrawImage(i, (bo.Width - i.Width >> 1) + bo.X, bo.Y, i.Width, i.Height)
                    Case ContentAlignment.TopLeft
                        g.DrawImage(i, bo.X, bo.Y, i.Width, i.Height)
                    Case ContentAlignment.TopRight
                        g.DrawImage(i, bo.Width - i.Width + bo.X, bo.Y, i.Width, i.Height)
                End Select
            Else
                ' The disabled branch uses the DrawImage overload that takes a destination
                ' rectangle, a source rectangle in pixels and ImageAttributes, since that overload
                ' is the one that accepts the gray matrix. Destination and source have the same
                ' size, so the image is not scaled.
                Dim alignment As ContentAlignment = ivz
                Select Case alignment
                    Case ContentAlignment.BottomCenter
                        g.DrawImage(i, New Rectangle((bo.Width - i.Width >> 1) + bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.BottomLeft
                        g.DrawImage(i, New Rectangle(bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.BottomRight
                        g.DrawImage(i, New Rectangle(bo.Width - i.Width + bo.X, bo.Height - i.Height + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.MiddleCenter
                        g.DrawImage(i, New Rectangle((bo.Width - i.Width >> 1) + bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.MiddleLeft
                        g.DrawImage(i, New Rectangle(bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.MiddleRight
                        g.DrawImage(i, New Rectangle(bo.Width - i.Width + bo.X, (bo.Height - i.Height >> 1) + bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.TopCenter
                        g.DrawImage(i, New Rectangle((bo.Width - i.Width >> 1) + bo.X, bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.TopLeft
                        g.DrawImage(i, New Rectangle(bo.X, bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                    Case ContentAlignment.TopRight
                        g.DrawImage(i, New Rectangle(bo.Width - i.Width + bo.X, bo.Y, i.Width, i.Height), 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                End Select
            End If

        Finally
            g.Clip = clip
            clip.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Draws a WinForms Button's image and text into r, using the button's own Text, Font,
    ''' TextAlign, ImageAlign, TextImageRelation, AutoEllipsis and Enabled state. An explicit i
    ''' replaces b.Image, fr is the text brush, and shd, when given, is the shadow brush offset by
    ''' t3d. The area is inset by 3 px and the text measured; the area is then split into an image
    ''' box rib and a text box rtb, and the image is drawn first with the text over it.
    ''' </summary>
    Public Shared Sub DrawImageText(b As System.Windows.Forms.Button, g As System.Drawing.Graphics, r As Rectangle, fr As Brush, Optional i As Image = Nothing, Optional wrap As Boolean = True, Optional t3d As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None, Optional shd As Brush = Nothing)

        ' Without a button there is nothing to draw, so the method returns before creating any
        ' GDI+ object.
        If b Is Nothing Then Return
        Dim vb As Rectangle = Rectangle.Inflate(r, -3, -3)                  'vb = verfügbarer bereich

        If i Is Nothing Then i = b.Image                                    'aktuelles bild falls keins vorgegeben
        Dim gibt As Size                                                    'größe des Bildes

        Using f As New StringFormat
            ' The format is configured only when there is text to draw; the measurement below runs
            ' with it either way.
            If Not String.IsNullOrEmpty(b.Text) Then
                With f
                    If Not wrap Then .FormatFlags = StringFormatFlags.NoWrap     'zeilenumbruch?
                    ' Show underlines the character after &. Hide still removes the & from the
                    ' drawn text but draws no underline.
                    If b.Enabled Then                                            'hotkey-präfix anzeigen / ausblenden
                        .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
                    Else
                        .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
                    End If
                    If b.AutoEllipsis Then .Trimming = StringTrimming.EllipsisCharacter '... einfügen

                    ' Maps the nine ContentAlignment values onto two StringAlignment axes.
                    ' Alignment is horizontal (Near = left, Far = right) and LineAlignment is
                    ' vertical (Near = top, Far = bottom); TopRight, for instance, becomes Far and
                    ' Near.
                    Select Case b.TextAlign                                      'Textausrichtung testen und anwenden
                        Case ContentAlignment.BottomCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.BottomLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.BottomRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.MiddleCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.MiddleLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.MiddleRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.TopCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Near
                        Case ContentAlignment.TopLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Near
                        Case ContentAlignment.TopRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Near
                    End Select
                End With
            End If

            'Bild oder leere Größe
            If i IsNot Nothing Then
                gibt = i.Size
            Else
                ' Without an image its size counts as 0 × 0 in the sums below. An image box is
                ' still computed, but nothing is drawn into it, because the drawing step needs i.
                gibt = Size.Empty
            End If

            'kleinen Rahmen zum Zentrieren ziehen
            Dim gr As Size = g.MeasureString(b.Text, b.Font, vb.Width, f).ToSize                           'bestimmt noch frei benötigte Rahmengröße
            ' MeasureString wraps at vb.Width unless NoWrap is set, and ToSize truncates the
            ' fractional SizeF. The height is then clamped to vb.Height, so every later sum works
            ' with a text box that fits inside the area.
            If gr.Height > vb.Height Then gr.Height = vb.Height                                            'Text vertikal umbrechen

            'Rechtecke bestimmen
            Dim rtb As Rectangle                                            'Textkasten
            Dim rib As Rectangle                                            'Imagekasten
            ' Each branch produces rtb for the text and rib for the image, both inside vb.
            ' Rectangle.Empty for rib means the image is skipped.
            Select Case b.TextImageRelation
                ' Overlay gives image and text the same full box: the image is aligned within vb
                ' and the text is drawn on top of it.
                Case TextImageRelation.Overlay
                    rtb = vb                                                'Text-Kasten = Voll
                    rib = vb                                                'Bild-Kasten = Voll
                ' Stacks the image box above the text box. With vb 50 high, a 16 px image and 13
                ' px of text, h = 29 fits; rib gets 16 + (21 >> 1) = 26 rows from the top and rtb
                ' the remaining 24. The slack is halved, and the odd pixel goes to the text box.
                Case TextImageRelation.ImageAboveText
                    Dim h As Integer = gibt.Height + gr.Height
                    ' When image and text together are taller than vb, the text keeps its full
                    ' measured height at the bottom and the image box shrinks to what is left
                    ' above it. DrawAlignedImage later clips the image to that box.
                    If h > vb.Height Then
                        Dim bp = New Point(vb.X, vb.Y + vb.Height - gr.Height)                                              'Textkasten ermitteln
                        Dim bs = New Size(vb.Width, gr.Height)
                        rtb = New Rectangle(bp, bs)
                        Dim ip = vb.Location                                                                                'Imagekasten ermitteln
                        Dim si = New Size(vb.Width, vb.Height - rtb.Height)
                        rib = New Rectangle(ip, si)
                    Else
                        Dim ip = vb.Location                                                                                'Imagekasten ermitteln
                        Dim si = New Size(vb.Width, gibt.Height + ((vb.Height - h) >> 1))
                        rib = New Rectangle(ip, si)
                        Dim bp = New Point(vb.X, vb.Y + rib.Height)                                                         'Textkasten ermitteln
                        Dim bs = New Size(vb.Width, vb.Height - rib.Height)
                        rtb = New Rectangle(bp, bs)
                    End If
                    ' A height of zero or less means the text needs every row, so the image is
                    ' left out rather than drawn into an empty box.
                    If rib.Height <= 0 Then                                                                             'kein Raum übrig, Bild weglassen
                        rib = Rectangle.Empty
                    End If
                ' Mirror of ImageAboveText, with the text box on top and the image box below. With
                ' vb 50 high, 13 px of text and a 16 px image, rtb gets 13 + 10 = 23 rows and rib
                ' the bottom 27, so here the odd pixel of slack lands in the image box.
                Case TextImageRelation.TextAboveImage
                    Dim h As Integer = gibt.Height + gr.Height
                    ' Too tall for both: the text takes its full measured height at the top and
                    ' the image box gets the rows below it.
                    If h > vb.Height Then
                        Dim ip = vb.Location                                                                                'Textkasten ermitteln
                        Dim si = New Size(vb.Width, gr.Height)
                        rtb = New Rectangle(ip, si)
                        Dim bp = New Point(vb.X, vb.Y + gr.Height)                                                          'Imagekasten ermitteln
                        Dim bs = New Size(vb.Width, vb.Height - rtb.Height)
                        rib = New Rectangle(bp, bs)
                    Else
                        Dim ip = vb.Location                                                                                'Textkasten ermitteln
                        Dim si = New Size(vb.Width, gr.Height + ((vb.Height - h) >> 1))
                        rtb = New Rectangle(ip, si)
                        Dim bp = New Point(vb.X, vb.Y + rtb.Height)                                                         'Imagekasten ermitteln
                        Dim bs = New Size(vb.Width, vb.Height - rtb.Height)
                        rib = New Rectangle(bp, bs)
                    End If
                    If rib.Height <= 0 Then                                                                             'kein Raum übrig, Bild weglassen
                        rib = Rectangle.Empty
                    End If
                ' Places the image box to the left of the text box. breit is always True, so each
                ' breit = (condition) test is simply the condition itself.
                Case TextImageRelation.ImageBeforeText
                    Dim w As Integer = gibt.Width + gr.Width
                    Dim breit As Boolean = True
                    If breit = (gr.Height > vb.Height AndAlso w > vb.Width) Then
                        rtb = vb                                                'Text-Kasten = Voll
                        rib = Rectangle.Empty                                   'Bild-Kasten = wird nicht angezeigt
                    Else
                        ' The image alone is wider than vb. The text gets the narrowest width that
                        ' still fits vertically and sits at the right edge, and the image box gets
                        ' the columns to its left.
                        If breit = (gibt.Width > vb.Width) Then
                            'Bild wird schmaler angezeigt als vorhergesehen
                            gr = g.MeasureString(b.Text, b.Font, vb.Width - gibt.Width, f).ToSize
                            'breites Wort suchen
                            Dim ew As Integer = vb.Width
                            Dim nw As Integer = vb.Width
                            ' Starts at vb.Width and steps down by 10 while the measured height
                            ' stays within vb.Height; nw keeps the last width that fitted. With
                            ' vb.Width 95 and text that fits at 95, 85, 75, 65 and 55 but
                            ' overflows at 45, nw = 55. If it fits at every step, the loop ends
                            ' once ew drops below zero, with nw at the last non-negative width
                            ' tried (5 for a start of 95).
                            While ew >= 0
                                gr = g.MeasureString(b.Text, b.Font, ew, f).ToSize()
                                If gr.Height <= vb.Height Then
                                    nw = ew
                                    ew -= 10
                                Else
                                    Exit While
                                End If
                            End While
                            ' The text box is right-aligned, its left edge at vb.X + vb.Width −
                            ' nw. rib fills the gap from vb.X, so its width is vb.Width − nw, 40
                            ' in the example above.
                            Dim bp = New Point(vb.X + vb.Width - nw, vb.Y)
                            Dim bs = New Size(nw, vb.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip = vb.Location
                            Dim si = New Size(vb.Width - rtb.Width, vb.Height)
                            rib = New Rectangle(ip, si)
                        ElseIf breit = (w > vb.Width) Then
                            'Text wird schmaler angezeigt als vorhergesehen
                            Dim ip = vb.Location
                            ' Image and text side by side are wider than vb, though the image
                            ' alone fits. The image box gets exactly the image width and the text
                            ' box all remaining columns, in which the format wraps or trims the
                            ' text.
                            Dim si = New Size(gibt.Width, vb.Height)
                            rib = New Rectangle(ip, si)
                            Dim bp = New Point(vb.X + rib.Width, vb.Y)
                            Dim bs = New Size(vb.Width - rib.Width, vb.Height)
                            rtb = New Rectangle(bp, bs)
                        Else
                            ' Both fit, so the horizontal slack is halved and added to the image
                            ' box, and the text box takes the rest. With vb.Width 100, a 16 px
                            ' image and 50 px of text: w = 66, slack 34, rib width 16 + 17 = 33,
                            ' and rtb starts at vb.X + 33 with width 67.
                            Dim ip = vb.Location
                            Dim si = New Size(gibt.Width + ((vb.Width - w) >> 1), vb.Height)
                            rib = New Rectangle(ip, si)
                            Dim bp = New Point(vb.X + rib.Width, vb.Y)
                            Dim bs = New Size(vb.Width - rib.Width, vb.Height)
                            rtb = New Rectangle(bp, bs)
                        End If
                    End If
                    ' Every branch above gives rib either the full vb.Height or Empty, so this
                    ' drops the image only when vb itself is zero rows high.
                    If rib.Height = 0 Then rib = Rectangle.Empty                        'kein Raum übrig, Bild weglassen
                ' Mirror of ImageBeforeText, with the text box on the left and the image box to
                ' its right. The same three width cases apply, including the 10 px narrowing
                ' search when the image alone is wider than vb.
                Case TextImageRelation.TextBeforeImage
                    Dim w As Integer = gibt.Width + gr.Width
                    Dim breit As Boolean = True
                    If breit = (gr.Height > vb.Height AndAlso w > vb.Width) Then
                        rtb = vb                                                'Text-Kasten = Voll
                        rib = Rectangle.Empty                                   'Bild-Kasten = wird nicht angezeigt
                    Else
                        If breit = (gibt.Width > vb.Width) Then
                            'Bild wird schmaler angezeigt als vorhergesehen
                            gr = g.MeasureString(b.Text, b.Font, vb.Width - gibt.Width, f).ToSize
                            'breites Wort suchen
                            Dim ew As Integer = vb.Width
                            Dim nw As Integer = vb.Width
                            While ew >= 0
                                gr = g.MeasureString(b.Text, b.Font, ew, f).ToSize()
                                If gr.Height <= vb.Height Then
                                    nw = ew
                                    ew -= 10
                                Else
                                    Exit While
                                End If
                            End While
                            ' The narrowed text box stays at the left edge, and the image box
                            ' starts right after its nw columns.
                            Dim bp = vb.Location
                            Dim bs = New Size(nw, vb.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip = New Point(vb.X + rtb.Width, vb.Y)
                            Dim si = New Size(vb.Width - rtb.Width, vb.Height)
                            rib = New Rectangle(ip, si)
                        ElseIf breit = (w > vb.Width) Then
                            'Text wird schmaler angezeigt als vorhergesehen
                            Dim bp = vb.Location
                            ' The text box is vb.Width minus the image width, so the image box to
                            ' its right comes out exactly as wide as the image: with vb.Width 100
                            ' and a 30 px image, rtb is 70 and rib 30.
                            Dim bs = New Size(vb.Width - gibt.Width, vb.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip = New Point(vb.X + rtb.Width, vb.Y)
                            Dim si = New Size(vb.Width - rtb.Width, vb.Height)
                            rib = New Rectangle(ip, si)
                        Else
                            Dim bp = vb.Location
                            ' The slack is split as in ImageBeforeText but added to the text box.
                            ' vb.Width 100, 50 px of text and a 16 px image give rtb width 50 + 17
                            ' = 67 and rib width 33, starting at vb.X + 67.
                            Dim bs = New Size(gr.Width + ((vb.Width - w) >> 1), vb.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip = New Point(rtb.X + rtb.Width, vb.Y)
                            Dim si = New Size(vb.Width - rtb.Width, vb.Height)
                            rib = New Rectangle(ip, si)
                        End If
                    End If
                    If rib.Height = 0 Then rib = Rectangle.Empty
            End Select

            ' The image is drawn before the text, so in Overlay mode the text lands on top of it.
            ' It is drawn only when there is an image and a non-empty box for it.
            If i IsNot Nothing AndAlso Not rib.Equals(Rectangle.Empty) Then
                Dim bt As ColorButton
                ' For a ColorButton, StretchImage overrides the layout: the image is scaled to the
                ' whole inset area vb, not rib, and drawn gray through GrayAttributes when the
                ' button is disabled. Without StretchImage the image is aligned in rib by
                ' ImageAlign, again gray when disabled. Any other Button always gets the colored
                ' image, whatever its Enabled state.
                bt = TryCast(b, ColorButton)
                If bt IsNot Nothing Then
                    If bt.StretchImage Then
                        If bt.Enabled Then
                            g.DrawImage(i, vb)
                        Else
                            g.DrawImage(i, vb, 0, 0, i.Width, i.Height, GraphicsUnit.Pixel, GrayAttributes)
                        End If
                    Else
                        DrawAlignedImage(g, rib, i, b.ImageAlign, bt.Enabled, False)
                    End If
                Else
                    DrawAlignedImage(g, rib, i, b.ImageAlign, True, False)
                End If

            End If
            'Text anzeigen
            If Not String.IsNullOrEmpty(b.Text) Then
                ' With a shadow brush and a LowerRight or UpperLeft direction, the text is first
                ' drawn 1 px down-right or up-left in shd, then in fr at its true place, so the
                ' shadow shows only as a 1 px edge. The offset is undone at once because rtb is
                ' reused for the main text; None or any other direction draws no shadow.
                If shd IsNot Nothing Then
                    Select Case t3d
                        Case ColorButton.Text3DDirection.LowerRight
                            rtb.Offset(1, 1)
                            g.DrawString(b.Text, b.Font, shd, rtb, f)
                            rtb.Offset(-1, -1)
                        Case ColorButton.Text3DDirection.UpperLeft
                            rtb.Offset(-1, -1)
                            g.DrawString(b.Text, b.Font, shd, rtb, f)
                            rtb.Offset(1, 1)
                    End Select
                End If
                g.DrawString(b.Text, b.Font, fr, rtb, f)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Grid-cell variant of the layout above: the caller passes text, alignments, relation and wrap
    ''' directly, and only the style's Font comes from s. Trimming is always EllipsisCharacter and
    ''' the image is never grayed here. ButtonProperties.Paint uses this overload in every state,
    ''' passing its own settings where the other overload reads a Button.
    ''' </summary>
    Public Shared Sub DrawImageText(s As DataGridViewCellStyle, g As System.Drawing.Graphics, r As Rectangle, Text As String, fo As Brush, fa As ContentAlignment, Optional i As Image = Nothing, Optional iva As ContentAlignment = ContentAlignment.MiddleCenter, Optional tir As TextImageRelation = TextImageRelation.Overlay, Optional wrap As Boolean = True, Optional ShowHotKeys As Boolean = True, Optional AutoEllipsis As Boolean = False, Optional t3d As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None)

        ' Without a style there is no font to measure or draw with, so nothing is drawn.
        If s Is Nothing Then Return

        Dim v_b As Rectangle = Rectangle.Inflate(r, -3, -3)                 'vb = verfügbarer bereich
        Dim b_s As Size                                                     'Bildgröße

        Using sf As New StringFormat

            If Not String.IsNullOrEmpty(Text) Then
                With sf
                    If Not wrap Then .FormatFlags = StringFormatFlags.NoWrap     'zeilenumbruch?
                    ' ShowHotKeys True underlines the & mnemonic. Paint passes its Enabled flag
                    ' here, so a button painted disabled through the Default state hides the
                    ' underline.
                    If ShowHotKeys Then                                          'hotkey-präfix anzeigen / ausblenden
                        .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
                    Else
                        .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
                    End If
                    .Trimming = StringTrimming.EllipsisCharacter                'Ellipsis einfügen

                    Select Case fa                                              'Textausrichtung testen und anwenden
                        Case ContentAlignment.BottomCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.BottomLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.BottomRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Far
                        Case ContentAlignment.MiddleCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.MiddleLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.MiddleRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Center
                        Case ContentAlignment.TopCenter
                            .Alignment = StringAlignment.Center
                            .LineAlignment = StringAlignment.Near
                        Case ContentAlignment.TopLeft
                            .Alignment = StringAlignment.Near
                            .LineAlignment = StringAlignment.Near
                        Case ContentAlignment.TopRight
                            .Alignment = StringAlignment.Far
                            .LineAlignment = StringAlignment.Near
                    End Select
                End With
            End If

            'Bild oder leere Größe
            If i IsNot Nothing Then
                b_s = i.Size
            Else
                b_s = Size.Empty
            End If

            'kleinen Rahmen zum Zentrieren ziehen
            Dim gr As Size = g.MeasureString(Text, s.Font, v_b.Width, sf).ToSize()          'bestimmt noch frei benötigte Rahmengröße
            If gr.Height > v_b.Height Then gr.Height = v_b.Height                           'Text vertikal umbrechen

            'Rechtecke bestimmen
            Dim rtb As Rectangle                                        'Textkasten
            Dim rib As Rectangle                                        'Imagekasten
            ' Overlay gives text and image the whole box. The other relations split v_b as in the
            ' Button overload: ImageAboveText in a 50 px high area with a 16 px image and 13 px of
            ' text gives a 26 px image box above a 24 px text box.
            Select Case tir
                Case TextImageRelation.Overlay
                    rtb = v_b                                           'Text-Kasten = Voll
                    rib = v_b                                           'Bild-Kasten = Voll
                Case TextImageRelation.ImageAboveText
                    Dim h As Integer = b_s.Height + gr.Height
                    If h > v_b.Height Then
                        Dim bp As Point = New Point(v_b.X, v_b.Y + v_b.Height - gr.Height)                  'Textkasten ermitteln
                        Dim bs As Size = New Size(v_b.Width, gr.Height)
                        rtb = New Rectangle(bp, bs)
                        Dim ip As Point = v_b.Location                                                      'Imagekasten ermitteln
                        Dim si As Size = New Size(v_b.Width, v_b.Height - rtb.Height)
                        rib = New Rectangle(ip, si)
                    Else
                        Dim ip As Point = v_b.Location                                                      'Imagekasten ermitteln
                        Dim si As Size = New Size(v_b.Width, b_s.Height + ((v_b.Height - h) >> 1))
                        rib = New Rectangle(ip, si)
                        Dim bp As Point = New Point(v_b.X, v_b.Y + rib.Height)                              'Textkasten ermitteln
                        Dim bs As Size = New Size(v_b.Width, v_b.Height - rib.Height)
                        rtb = New Rectangle(bp, bs)
                    End If
                    If rib.Height <= 0 Then                                                                 'kein Raum übrig, Bild weglassen
                        rib = Rectangle.Empty
                    End If
                Case TextImageRelation.TextAboveImage
                    Dim h As Integer = b_s.Height + gr.Height
                    If h > v_b.Height Then
                        Dim ip As Point = v_b.Location                                                      'Textkasten ermitteln
                        Dim si As Size = New Size(v_b.Width, gr.Height)
                        rtb = New Rectangle(ip, si)
                        Dim bp As Point = New Point(v_b.X, v_b.Y + gr.Height)                               'Imagekasten ermitteln
                        Dim bs As Size = New Size(v_b.Width, v_b.Height - rtb.Height)
                        rib = New Rectangle(bp, bs)
                    Else
                        Dim ip As Point = v_b.Location                                                      'Textkasten ermitteln
                        Dim si As Size = New Size(v_b.Width, gr.Height + ((v_b.Height - h) >> 1))
                        rtb = New Rectangle(ip, si)
                        Dim bp As Point = New Point(v_b.X, v_b.Y + rtb.Height)                              'Imagekasten ermitteln
                        Dim bs As Size = New Size(v_b.Width, v_b.Height - rtb.Height)
                        rib = New Rectangle(bp, bs)
                    End If
                    If rib.Height <= 0 Then                                                                 'kein Raum übrig, Bild weglassen
                        rib = Rectangle.Empty
                    End If
                Case TextImageRelation.ImageBeforeText
                    Dim w As Integer = b_s.Width + gr.Width
                    Dim breit As Boolean = True
                    If breit = (gr.Height > v_b.Height AndAlso w > v_b.Width) Then
                        rtb = v_b                                           'Text-Kasten = Voll
                        rib = Rectangle.Empty                               'Bild-Kasten = wird nicht angezeigt
                    Else
                        If breit = (b_s.Width > v_b.Width) Then
                            'Bild wird schmaler angezeigt als vorhergesehen
                            gr = g.MeasureString(Text, s.Font, v_b.Width - b_s.Width, sf).ToSize
                            'breites Wort suchen
                            Dim ew As Integer = v_b.Width
                            Dim nw As Integer = v_b.Width
                            ' Narrowing search for an image wider than the cell: it steps down
                            ' from v_b.Width in 10 px steps while the text still fits in
                            ' v_b.Height, and nw ends as the narrowest width tried that fitted.
                            While ew >= 0
                                gr = g.MeasureString(Text, s.Font, ew, sf).ToSize()
                                If gr.Height <= v_b.Height Then
                                    nw = ew
                                    ew -= 10
                                Else
                                    Exit While
                                End If
                            End While
                            Dim bp As Point = New Point(v_b.X + v_b.Width - nw, v_b.Y)
                            Dim bs As Size = New Size(nw, v_b.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip As Point = v_b.Location
                            Dim si As Size = New Size(v_b.Width - rtb.Width, v_b.Height)
                            rib = New Rectangle(ip, si)
                        ElseIf breit = (w > v_b.Width) Then
                            'Text wird schmaler angezeigt als vorhergesehen
                            Dim ip As Point = v_b.Location
                            Dim si As Size = New Size(b_s.Width, v_b.Height)
                            rib = New Rectangle(ip, si)
                            Dim bp As Point = New Point(v_b.X + rib.Width, v_b.Y)
                            Dim bs As Size = New Size(v_b.Width - rib.Width, v_b.Height)
                            rtb = New Rectangle(bp, bs)
                        Else
                            Dim ip As Point = v_b.Location
                            ' Example: v_b.Width 120, a 20 px image and 60 px of text give w = 80
                            ' and slack 40, so the image box is 20 + 20 = 40 wide and the text box
                            ' 80 wide, starting at v_b.X + 40.
                            Dim si As Size = New Size(b_s.Width + ((v_b.Width - w) >> 1), v_b.Height)
                            rib = New Rectangle(ip, si)
                            Dim bp As Point = New Point(v_b.X + rib.Width, v_b.Y)
                            Dim bs As Size = New Size(v_b.Width - rib.Width, v_b.Height)
                            rtb = New Rectangle(bp, bs)
                        End If
                    End If
                    If rib.Height = 0 Then rib = Rectangle.Empty            'kein Raum übrig, Bild weglassen
                Case TextImageRelation.TextBeforeImage
                    Dim w As Integer = b_s.Width + gr.Width
                    Dim breit As Boolean = True
                    If breit = (gr.Height > v_b.Height AndAlso w > v_b.Width) Then
                        rtb = v_b                                           'Text-Kasten = Voll
                        rib = Rectangle.Empty                               'Bild-Kasten = wird nicht angezeigt
                    Else
                        If breit = (b_s.Width > v_b.Width) Then
                            'Bild wird schmaler angezeigt als vorhergesehen
                            gr = g.MeasureString(Text, s.Font, v_b.Width - b_s.Width, sf).ToSize
                            'breites Wort suchen
                            Dim ew As Integer = v_b.Width
                            Dim nw As Integer = v_b.Width
                            While ew >= 0
                                gr = g.MeasureString(Text, s.Font, ew, sf).ToSize()
                                If gr.Height <= v_b.Height Then
                                    nw = ew
                                    ew -= 10
                                Else
                                    Exit While
                                End If
                            End While
                            Dim bp As Point = v_b.Location
                            Dim bs As Size = New Size(nw, v_b.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip As Point = New Point(v_b.X + rtb.Width, v_b.Y)
                            Dim si As Size = New Size(v_b.Width - rtb.Width, v_b.Height)
                            rib = New Rectangle(ip, si)
                        ElseIf breit = (w > v_b.Width) Then
                            'Text wird schmaler angezeigt als vorhergesehen
                            Dim bp As Point = v_b.Location
                            Dim bs As Size = New Size(v_b.Width - b_s.Width, v_b.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip As Point = New Point(v_b.X + rtb.Width, v_b.Y)
                            Dim si As Size = New Size(v_b.Width - rtb.Width, v_b.Height)
                            rib = New Rectangle(ip, si)
                        Else
                            Dim bp As Point = v_b.Location
                            ' Example: v_b.Width 120, 60 px of text and a 20 px image give a text
                            ' box 60 + 20 = 80 wide from the left and an image box 40 wide
                            ' starting at v_b.X + 80.
                            Dim bs As Size = New Size(gr.Width + ((v_b.Width - w) >> 1), v_b.Height)
                            rtb = New Rectangle(bp, bs)
                            Dim ip As Point = New Point(rtb.X + rtb.Width, v_b.Y)
                            Dim si As Size = New Size(v_b.Width - rtb.Width, v_b.Height)
                            rib = New Rectangle(ip, si)
                        End If
                    End If
                    If rib.Height = 0 Then rib = Rectangle.Empty
            End Select

            ' Drawn with en True, so the image keeps its colors here. A grayed look has to come
            ' from the image passed in, which Paint converts beforehand for disabled buttons.
            If i IsNot Nothing AndAlso Not rib.Equals(Rectangle.Empty) Then
                DrawAlignedImage(g, rib, i, iva, True, False)
            End If
            'Text anzeigen
            If Not String.IsNullOrEmpty(Text) Then
                ' Unlike the Button overload, no shadow brush is passed in. LowerRight draws
                ' Graphics.BrushWhiteTransparent one pixel down-right and UpperLeft draws
                ' Graphics.BrushBlackTransparent one pixel up-left; the main text in fo is drawn
                ' last, on top.
                Select Case t3d
                    Case ColorButton.Text3DDirection.LowerRight
                        rtb.Offset(1, 1)
                        g.DrawString(Text, s.Font, Graphics.BrushWhiteTransparent, rtb, sf)
                        rtb.Offset(-1, -1)
                    Case ColorButton.Text3DDirection.UpperLeft
                        rtb.Offset(-1, -1)
                        g.DrawString(Text, s.Font, Graphics.BrushBlackTransparent, rtb, sf)
                        rtb.Offset(1, 1)
                End Select
                g.DrawString(Text, s.Font, fo, rtb, sf)
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Holds the look and state of one owner-drawn button and turns it into pixels. CalculateBorder
    ''' builds up to three outline paths and a region from a rectangle, according to ButtonStyle and
    ''' the skin. Paint and PaintFrame call it first, then fill _DrawPathArea, stroke
    ''' _DrawPathBorder and ring _DrawPathFocus. The object owns its two frame pens, the paths and
    ''' the region, so it has to be disposed.
    ''' </summary>
    Public Class ButtonProperties
        Implements IDisposable

        ''' <summary>
        ''' _FramePen strokes the frame of an enabled button and _FramePenDisabled that of a
        ''' disabled one. The constructor creates both, 2 px wide for Modern and 1 px otherwise, and
        ''' only Dispose releases them.
        ''' </summary>
        Private _FramePen As Pen
        Private _FramePenDisabled As Pen
        ''' <summary>
        ''' Chooses the path builder in CalculateBorder and the inset of the bevel rectangle in
        ''' Paint and PaintFrame. Setting ButtonStyle later does not recreate the frame pens, whose
        ''' width was fixed by the style given to the constructor.
        ''' </summary>
        Private _ButtonStyle As ColorButton.ColorButtonStyle

        Public Property ButtonStyle As ColorButton.ColorButtonStyle
            Set(value As ColorButton.ColorButtonStyle)
                _ButtonStyle = value
            End Set
            Get
                Return _ButtonStyle
            End Get
        End Property

        ''' <summary>
        ''' The rectangle last passed to CalculateBorder, except in UserControl style, which
        ''' replaces it with one widened by 1 px around its adjusted outline. Paint and PaintFrame
        ''' read it back after CalculateBorder, so that adjustment also moves the text area and the
        ''' bevel lines.
        ''' </summary>
        Private _ClientRectangle As Rectangle
        ''' <summary>
        ''' _DrawPathBorder is stroked as the frame, _DrawPathFocus as the hover, checked or plain
        ''' ring, and _DrawPathArea is filled as the background. _DrawPathBorder stays Nothing for
        ''' Flat and UserControl, which therefore get no frame.
        ''' </summary>
        Private _DrawPathBorder As GraphicsPath
        Private _DrawPathFocus As GraphicsPath
        Private _DrawPathArea As GraphicsPath
        ''' <summary>
        ''' Built by CalculateBorder for Standard outside the Windows8 skin and for Flat,
        ''' UserControl and Modern; Standard with the Windows8 skin leaves it Nothing.
        ''' </summary>
        Private _Region As Region

        Private _HotColor As Color
        Public Property HotColor As Color
            Set(value As Color)
                _HotColor = value
            End Set
            Get
                Return _HotColor
            End Get
        End Property

        Private _PressedColor As Color
        Public Property PressedColor As Color
            Set(value As Color)
                _PressedColor = value
            End Set
            Get
                Return _PressedColor
            End Get
        End Property

        ''' <summary>
        ''' Fill color for a checked button that is not under the mouse: Paint passes it to
        ''' DrawWin8Bar or DrawVistaBar with BarType.UserDefined.
        ''' </summary>
        Private _CheckedColor As Color
        Public Property CheckedColor As Color
            Set(value As Color)
                _CheckedColor = value
            End Set
            Get
                Return _CheckedColor
            End Get
        End Property

        Private _CheckOnClick As Boolean
        Public Property CheckOnClick As Boolean
            Set(value As Boolean)
                _CheckOnClick = value
            End Set
            Get
                Return _CheckOnClick
            End Get
        End Property

        ''' <summary>
        ''' Checked changes both the fill, through CheckedColor, and the ring: Paint and PaintFrame
        ''' then draw a gold ring plus, outside Modern style, a two-tone bevel.
        ''' </summary>
        Private _Checked As Boolean
        Public Property Checked As Boolean
            Set(value As Boolean)
                _Checked = value
            End Set
            Get
                Return _Checked
            End Get
        End Property

        Private _ForeColor As Color
        Public Property ForeColor As Color
            Set(value As Color)
                _ForeColor = value
            End Set
            Get
                Return _ForeColor
            End Get
        End Property

        ''' <summary>
        ''' Picks the fill of an unchecked button that is not hovered or pressed. Color.Empty leaves
        ''' the background unpainted, Transparent or SystemColors.Control draws the standard bar,
        ''' Black draws the black bar, and any other color draws a UserDefined bar in that color.
        ''' </summary>
        Private _BackColor As Color
        Public Property BackColor As Color
            Set(value As Color)
                _BackColor = value
            End Set
            Get
                Return _BackColor
            End Get
        End Property

        Private _Wrap As Boolean
        Public Property Wrap As Boolean
            Set(value As Boolean)
                _Wrap = value
            End Set
            Get
                Return _Wrap
            End Get
        End Property

        ''' <summary>
        ''' With Enabled False and BackState Default, Paint draws the disabled look: parent
        ''' background fill, gray text, converted image and the disabled frame pen.
        ''' </summary>
        Private _Enabled As Boolean
        Public Property Enabled As Boolean
            Set(value As Boolean)
                _Enabled = value
            End Set
            Get
                Return _Enabled
            End Get
        End Property

        Private _ImageAlignment As ContentAlignment
        Public Property ImageAlignment As ContentAlignment
            Set(value As ContentAlignment)
                _ImageAlignment = value
            End Set
            Get
                Return _ImageAlignment
            End Get
        End Property

        Private _StretchImage As Boolean
        Public Property StretchImage As Boolean
            Set(value As Boolean)
                _StretchImage = value
            End Set
            Get
                Return _StretchImage
            End Get
        End Property

        Private _TextAlignment As ContentAlignment
        Public Property TextAlignment As ContentAlignment
            Set(value As ContentAlignment)
                _TextAlignment = value
            End Set
            Get
                Return _TextAlignment
            End Get
        End Property

        Private _TextImageRelation As TextImageRelation
        Public Property TextImageRelation As TextImageRelation
            Set(value As TextImageRelation)
                _TextImageRelation = value
            End Set
            Get
                Return _TextImageRelation
            End Get
        End Property

        ''' <summary>
        ''' Shrinks only the text and image area inside the outline in Paint and PaintFrame; the
        ''' fill, frame and ring still use the full rectangle.
        ''' </summary>
        Private _Padding As Padding
        Public Property Padding As Padding
            Set(value As Padding)
                _Padding = value
            End Set
            Get
                Return _Padding
            End Get
        End Property

        ''' <summary>
        ''' Shadow direction for the text in the Normal state and in Default when the button is
        ''' neither hovered nor pressed. Hover and pressed states turn any value above None into
        ''' UpperLeft.
        ''' </summary>
        Private _Text3D As ColorButton.Text3DDirection
        Public Property Text3D As ColorButton.Text3DDirection
            Set(value As ColorButton.Text3DDirection)
                _Text3D = value
            End Set
            Get
                Return _Text3D
            End Get
        End Property

        ''' <summary>
        ''' Sets the appearance properties to their defaults and creates the two frame pens: 2 px
        ''' wide for Modern, 1 px for every other style. No paths exist yet, so CalculateBorder,
        ''' which Paint and PaintFrame run first, must happen before anything reads them.
        ''' </summary>
        Public Sub New(cbstyle As ColorButton.ColorButtonStyle, Optional frame_white As Boolean = False, Optional frame_semitransparent As Boolean = False)

            Me.HotColor = Color.LightCyan
            Me.PressedColor = Color.LightSkyBlue
            Me.CheckedColor = Color.Gold
            Me.CheckOnClick = False
            Me.Checked = False
            Me.ForeColor = SystemColors.ControlText
            Me.BackColor = SystemColors.Control
            Me.Wrap = True
            Me.Enabled = True
            Me.ImageAlignment = ContentAlignment.MiddleCenter
            Me.StretchImage = False
            Me.TextAlignment = ContentAlignment.MiddleCenter
            Me.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
            Me.Padding = New Padding(0)
            Me.Text3D = ColorButton.Text3DDirection.None

            Select Case cbstyle
                Case ColorButton.ColorButtonStyle.Modern
                    _FramePen = New Pen(Color.FromArgb(112, 112, 112), 2.0F)
                    _FramePenDisabled = New Pen(Color.FromArgb(173, 178, 181), 2.0F)
                Case Else
                    _FramePen = New Pen(Color.FromArgb(112, 112, 112))
                    _FramePenDisabled = New Pen(Color.FromArgb(173, 178, 181))
            End Select

            _ButtonStyle = cbstyle

        End Sub

        ''' <summary>
        ''' Stores rect and rebuilds the outline objects for the current ButtonStyle. Paint and
        ''' PaintFrame call it on every paint, so the paths always match the size being drawn. A
        ''' style value outside the four listed leaves the previous paths in place.
        ''' </summary>
        Public Sub CalculateBorder(rect As Rectangle)

            _ClientRectangle = rect

            Select Case _ButtonStyle
                Case ColorButton.ColorButtonStyle.Standard
                    CalculateOldStandardBorder()

                Case ColorButton.ColorButtonStyle.Flat
                    CalculateOldFlatBorder()

                Case ColorButton.ColorButtonStyle.UserControl
                    CalculateOldUserControlBorder()

                Case ColorButton.ColorButtonStyle.Modern
                    CalculateModernBorder()

            End Select
        End Sub

        ''' <summary>
        ''' Builds the Standard-style outlines. With the Windows8 skin they are plain rectangles,
        ''' and no region is made. Border and focus are 1 px narrower and lower, so DrawPath's
        ''' stroke, which covers Width + 1 pixels, stays inside the control, while the fill area
        ''' keeps full size. Otherwise every path uses the 12-point outline with stepped corners
        ''' from CalculateOldStandardPaths.
        ''' </summary>
        Private Sub CalculateOldStandardBorder()

            Dim ico As Rectangle = _ClientRectangle

            ' Disposes and clears the previous paths and region first, because each branch below
            ' replaces some of them and the Windows8 branch leaves _Region Nothing.
            DisposeBorderObjects()
            Select Case RenraRia.Skin.Skin.SkinStyle
                Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                    ico.Width -= 1
                    ico.Height -= 1

                    _DrawPathBorder = New GraphicsPath()
                    _DrawPathBorder.AddRectangle(ico)

                    ' The focus ring gets a clone of the border path rather than the same object,
                    ' because DisposeBorderObjects and Dispose release each field separately, and
                    ' one shared path would be disposed twice.
                    _DrawPathFocus = CType(_DrawPathBorder.Clone(), GraphicsPath)

                    ico.Width += 1
                    ico.Height += 1

                    _DrawPathArea = New GraphicsPath()
                    _DrawPathArea.AddRectangle(ico)
                Case Else
                    'Standard Button border
                    ico.Width += 1
                    ' For the region the rectangle grows by 1 px to the right and bottom, since
                    ' the stepped outline lies 2 px inside those edges. A client of (0, 0, 80, 24)
                    ' becomes (0, 0, 81, 25), whose outline reaches x = 79 and y = 23, the last
                    ' column and row of the control.
                    ico.Height += 1

                    Using regionPath As GraphicsPath = CalculateOldStandardPaths(ico)
                        _Region = New Region(regionPath)
                    End Using

                    ' The border follows the client rectangle itself, while focus and fill use the
                    ' rectangle inset by 1 px, one pixel inside the frame.
                    _DrawPathBorder = CalculateOldStandardPaths(_ClientRectangle)

                    _DrawPathFocus = CalculateOldStandardPaths(Rectangle.Inflate(_ClientRectangle, -1, -1))

                    _DrawPathArea = CalculateOldStandardPaths(Rectangle.Inflate(_ClientRectangle, -1, -1))
            End Select

        End Sub

        ''' <summary>
        ''' Builds a 12-point outline with a 1 px step cut at each corner. It lies 1 px inside the
        ''' left and top of ico and 2 px inside its right and bottom. Example for ico (0, 0, 20,
        ''' 10): (2,1) (17,1) (17,2) (18,2) (18,7) (17,7) (17,8) (2,8) (2,7) (1,7) (1,2) (2,2). The
        ''' first point starts the figure and the last closes it, so DrawPath strokes the whole
        ''' outline.
        ''' </summary>
        Public Shared Function CalculateOldStandardPaths(ico As Rectangle) As GraphicsPath

            'Store the points of the outer path of the button
            Dim outerPath As Point() = New Point(11) {}

            'Start
            outerPath(0).X = ico.X + 2
            outerPath(0).Y = ico.Y + 1

            'Top-Left to Top-Right
            outerPath(1).X = ico.Right - 3
            outerPath(1).Y = outerPath(0).Y

            'Top-Right one down
            outerPath(2).X = outerPath(1).X
            outerPath(2).Y = outerPath(1).Y + 1

            'Top-Right one to the right
            outerPath(3).X = outerPath(2).X + 1
            outerPath(3).Y = outerPath(2).Y

            'Bottom-Right one up
            outerPath(4).X = outerPath(3).X
            outerPath(4).Y = ico.Bottom - 3

            'Bottom-Right one to the left
            outerPath(5).X = outerPath(1).X
            outerPath(5).Y = outerPath(4).Y

            'Bottom-Right one down
            outerPath(6).X = outerPath(5).X
            outerPath(6).Y = outerPath(5).Y + 1

            'Bottom-Left one left
            outerPath(7).X = outerPath(0).X
            outerPath(7).Y = outerPath(6).Y

            'Bottom-Left one up
            outerPath(8).X = outerPath(7).X
            outerPath(8).Y = outerPath(4).Y

            'Top-Left one up
            outerPath(9).X = outerPath(0).X - 1
            outerPath(9).Y = outerPath(8).Y

            'Top-Left one right
            outerPath(10).X = outerPath(9).X
            outerPath(10).Y = outerPath(3).Y

            'Top-Left one down
            outerPath(11).X = outerPath(8).X
            outerPath(11).Y = outerPath(2).Y

            ' One type byte per point, twelve in all: every point is a line, the first is marked
            ' Start and the last also carries CloseSubpath. The GraphicsPath constructor takes
            ' both arrays together, so their lengths must match.
            Dim outerTypes As Byte() = New Byte(outerPath.GetUpperBound(0)) {}
            For i As Integer = 0 To outerTypes.GetUpperBound(0) Step 1
                outerTypes(i) = CByte(PathPointType.Line)
            Next i
            outerTypes(0) = CByte(PathPointType.Start)
            outerTypes(outerTypes.GetUpperBound(0)) = CByte(PathPointType.Line Or PathPointType.CloseSubpath)

            Dim groundPath As New GraphicsPath(outerPath, outerTypes)

            Return groundPath
        End Function

        ''' <summary>
        ''' Flat style: a plain rectangular region 2 px wider and higher than the client, no frame
        ''' path, and identical focus and fill paths. Both paths come from the client inset by 2 px
        ''' and then grown by CalculateFlatPath, so a client of (0, 0, 80, 24) gives the rectangle
        ''' (1, 1, 77, 21).
        ''' </summary>
        Private Sub CalculateOldFlatBorder()

            'Flat Button border
            DisposeBorderObjects()
            Dim ico As Rectangle = _ClientRectangle
            ico.Width += 2
            ico.Height += 2
            _Region = New Region(ico)
            _DrawPathBorder = Nothing
            ' Focus and fill are separate path objects built from the same rectangle, so each can
            ' be disposed on its own.
            _DrawPathFocus = CalculateFlatPath(Rectangle.Inflate(_ClientRectangle, -2, -2))
            _DrawPathArea = CalculateFlatPath(Rectangle.Inflate(_ClientRectangle, -2, -2))
        End Sub

        ''' <summary>
        ''' Returns a rectangle path grown by 1 px to the left and top only. X and Y move back by
        ''' one while Width and Height grow by one, so Right and Bottom stay put: ico (2, 2, 76, 20)
        ''' becomes (1, 1, 77, 21), still ending at x = 78 and y = 22.
        ''' </summary>
        Public Shared Function CalculateFlatPath(ico As Rectangle) As GraphicsPath

            Dim path As New GraphicsPath()

            ico.Width += 1
            ico.Height += 1
            ico.X -= 1
            ico.Y -= 1
            path.AddRectangle(ico)

            Return path
        End Function

        ''' <summary>
        ''' UserControl style: the outline starts 1 px in from the left and keeps its right edge. A
        ''' client of (0, 0, 80, 24) gives ico (1, 0, 79, 24), a focus rectangle (1, 0, 78, 23), a
        ''' fill rectangle (0, -1, 80, 25) and a new _ClientRectangle of (0, -1, 81, 26).
        ''' </summary>
        Private Sub CalculateOldUserControlBorder()
            'User Control border
            DisposeBorderObjects()
            Dim ico As Rectangle = _ClientRectangle
            ico.X += 1
            ico.Width -= 1
            _Region = New Region(ico)
            _DrawPathBorder = Nothing
            _DrawPathFocus = CalculateFlatPath(Rectangle.Inflate(ico, -1, -1))
            ' Overwriting _ClientRectangle here changes what Paint and PaintFrame read back after
            ' CalculateBorder, so padding and the bevel lines are measured from this widened
            ' rectangle.
            _ClientRectangle = Rectangle.Inflate(ico, 1, 1)
            _DrawPathArea = CalculateFlatPath(ico)
        End Sub

        ''' <summary>
        ''' Modern style: rounded rectangles with corner radius 8 for the frame and 10 for the
        ''' region built from the client grown by 1 px. The focus ring sits 1 px inside with radius
        ''' 7. The fill area, radius 6, is shifted 1 px right and down but keeps the client size.
        ''' </summary>
        Private Sub CalculateModernBorder()

            Dim bowl As Integer = 8

            DisposeBorderObjects()
            ' The region path is needed only to build the Region, so Using disposes it right
            ' afterwards.
            Using regionPath As GraphicsPath = CalculateModernPath(Rectangle.Inflate(_ClientRectangle, 1, 1), bowl + 2)
                _Region = New Region(regionPath)
            End Using

            _DrawPathBorder = CalculateModernPath(_ClientRectangle, bowl)

            _DrawPathFocus = CalculateModernPath(Rectangle.Inflate(_ClientRectangle, -1, -1), bowl - 1)

            Dim ico As Rectangle = _ClientRectangle
            ico.X += 1
            ico.Y += 1
            _DrawPathArea = CalculateModernPath(ico, bowl - 2)
        End Sub

        ''' <summary>
        ''' Disposes each outline object that exists and sets all four fields to Nothing, so a later
        ''' CalculateBorder or Dispose never touches an already disposed path or region.
        ''' </summary>
        Private Sub DisposeBorderObjects()
            If _Region IsNot Nothing Then _Region.Dispose()
            If _DrawPathBorder IsNot Nothing Then _DrawPathBorder.Dispose()
            If _DrawPathFocus IsNot Nothing Then _DrawPathFocus.Dispose()
            If _DrawPathArea IsNot Nothing Then _DrawPathArea.Dispose()
            _Region = Nothing
            _DrawPathBorder = Nothing
            _DrawPathFocus = Nothing
            _DrawPathArea = Nothing
        End Sub

        ''' <summary>
        ''' Builds a closed rounded rectangle from four quarter arcs, each in a 2·bowl square at a
        ''' corner, added clockwise from the top-left with start angles 180°, 270°, 0° and 90°.
        ''' AddArc joins consecutive arcs with straight lines, and CloseFigure adds the left edge.
        ''' The outline ends at ico.Right − 1 and ico.Bottom − 1, so ico (0, 0, 80, 24) with bowl 8
        ''' gives 16 × 16 arcs at x = 0 and 63 and y = 0 and 7.
        ''' </summary>
        Public Shared Function CalculateModernPath(ico As Rectangle, Optional bowl As Integer = 4) As GraphicsPath

            Dim path As New GraphicsPath()
            Dim arc As Rectangle

            'Top-Left
            arc = New Rectangle(ico.X, ico.Y, bowl * 2, bowl * 2)
            path.AddArc(arc, 180, 90)

            'Top-Right
            arc.X = ico.X + ico.Width - 1 - bowl * 2
            path.AddArc(arc, 270, 90)

            'Bottom-Right
            arc.Y = ico.Y + ico.Height - 1 - bowl * 2
            path.AddArc(arc, 0, 90)

            'Bottom-Left
            arc.X = ico.X
            path.AddArc(arc, 90, 90)

            path.CloseFigure()

            Return path

        End Function

        ''' <summary>
        ''' Paints the whole button in layers: CalculateBorder, padding, background fill, image and
        ''' text through the grid-cell DrawImageText, then the frame and the ring. BackState chooses
        ''' the look. Default works out hover and pressed from the live mouse position and buttons,
        ''' while Normal, Hot, Pressed and Disabled force their look. The MouseOver argument only
        ''' affects the ring drawn at the end.
        ''' </summary>
        Public Sub Paint(Parent As Control, Style As DataGridViewCellStyle, Text As String, Image As Image, ClientRect As Rectangle, g As System.Drawing.Graphics, Optional MouseOver As Boolean = False, Optional BackState As VisualStyles.PushButtonState = VisualStyles.PushButtonState.Default)

            ' graySecondTick stays True, so the ElseIf below compares True with _Enabled and is
            ' just a test of _Enabled.
            Dim graySecondTick As Boolean = True

            ' The rectangle as passed in is kept for the hit test in the Default state, because
            ' ClientRect is replaced by _ClientRectangle and then shrunk by the padding below.
            Dim graphics_rectangle_button As Rectangle = ClientRect

            'set region first so it doesn't reset our clip region
            CalculateBorder(ClientRect)

            ' Read back after CalculateBorder because UserControl style replaces _ClientRectangle
            ' with a widened one.
            ClientRect = _ClientRectangle

            ' Padding.All is -1 when the four sides differ, so a uniform padding shrinks the
            ' rectangle evenly and an uneven one is applied side by side. Left 4, Top 2, Right 6
            ' and Bottom 2 on (0, 0, 80, 24) give (4, 2, 70, 20).
            If _Padding.All > -1 Then
                ClientRect = Rectangle.Inflate(ClientRect, -_Padding.All, -_Padding.All)
            Else
                ClientRect.X += _Padding.Left
                ClientRect.Y += _Padding.Top
                ClientRect.Width -= _Padding.Left + _Padding.Right
                ClientRect.Height -= _Padding.Top + _Padding.Bottom
            End If

            Dim border As Pen = Nothing
            Dim bMouseOver, bStateClicked As Boolean
            Dim c As Color

            bMouseOver = False
            bStateClicked = False

            ' Rectangle for the bevel lines of a checked button: 2 px inside the client for
            ' Standard, 1 px for the other styles.
            Dim ico As Rectangle
            Select Case _ButtonStyle
                Case ColorButton.ColorButtonStyle.Standard
                    ico = Rectangle.Inflate(_ClientRectangle, -2, -2)
                Case Else
                    ico = Rectangle.Inflate(_ClientRectangle, -1, -1)
            End Select

            Select Case BackState
                Case VisualStyles.PushButtonState.Default
                    'START Custom
                    If Not _Enabled Then
                        ' A disabled button gets a flat fill in the background color of the
                        ' nearest ancestor above its own parent whose BackColor is not
                        ' Transparent, or SystemColors.Control if there is none. The walk starts
                        ' at Parent.Parent, so the immediate parent's color is not considered.
                        c = SystemColors.Control
                        Dim p As Control = Parent.Parent
                        Do While (p IsNot Nothing)
                            If (p.BackColor <> Color.Transparent) Then
                                c = p.BackColor
                                Exit Do
                            End If
                            p = p.Parent
                        Loop

                        Using sb As New SolidBrush(c)
                            g.FillPath(sb, _DrawPathArea)
                        End Using

                        ' Disabled look: GrayText brush, no shadow, and an image converted by
                        ' Graphics.ConvertBitmapColorToGray; TryCast yields Nothing for an Image
                        ' that is not a Bitmap. Passing _Enabled as ShowHotKeys hides the mnemonic
                        ' underline.
                        DrawImageText(Style, g, ClientRect, Text, SystemBrushes.GrayText, _TextAlignment, Graphics.ConvertBitmapColorToGray(TryCast(Image, Bitmap)), _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, , ColorButton.Text3DDirection.None)

                        'Enabled
                        border = _FramePenDisabled

                    ElseIf graySecondTick = _Enabled Then

                        ' The mouse position, converted from screen to Parent's client
                        ' coordinates, is tested against the rectangle originally passed in. With
                        ' the left button down the button counts as pressed, otherwise as hovered.
                        ' The Windows8 skin fills through DrawWin8Bar, every other skin through
                        ' DrawVistaBar, with the same decisions in both branches.
                        Select Case RenraRia.Skin.Skin.SkinStyle
                            Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                                'Standard Button border
                                If graphics_rectangle_button.Contains(Parent.PointToClient(Control.MousePosition)) Then
                                    'Mouse over button, check mouse state
                                    If Control.MouseButtons = MouseButtons.Left Then
                                        'Should the mouse be over the button AND left button down
                                        'fill the inner area of the button only
                                        bStateClicked = True
                                        c = _PressedColor
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Pressed)
                                    Else
                                        'Should the mouse be over the button AND left button up
                                        'fill the inner area of the button only
                                        bMouseOver = True
                                        c = _HotColor
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Hover)
                                    End If
                                Else
                                    If _Checked Then
                                        'fill the inner area of the button only
                                        c = _CheckedColor
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                    Else
                                        c = _BackColor
                                        ' Select Case on a Color uses Color equality, which
                                        ' compares the known-color state as well as ARGB. A
                                        ' FromArgb color with the same channels as
                                        ' SystemColors.Control therefore does not match it and
                                        ' gets a UserDefined bar, while Color.Empty matches the
                                        ' empty first case and draws no fill.
                                        Select Case c
                                            Case Color.Empty
                                            Case Color.Transparent, SystemColors.Control
                                                Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Standard)
                                            Case Color.Black
                                                Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Black)
                                            Case Else
                                                'fill the inner area of the button only
                                                Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                        End Select
                                    End If
                                End If
                            Case Else
                                If graphics_rectangle_button.Contains(Parent.PointToClient(Control.MousePosition)) Then
                                    'Mouse over button, check mouse state
                                    If Control.MouseButtons = MouseButtons.Left Then
                                        'Should the mouse be over the button AND left button down
                                        'fill the inner area of the button only
                                        bStateClicked = True
                                        c = _PressedColor
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Pressed)
                                    Else
                                        'Should the mouse be over the button AND left button up
                                        'fill the inner area of the button only
                                        bMouseOver = True
                                        c = _HotColor
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Hover)
                                    End If
                                Else
                                    If _Checked Then
                                        'fill the inner area of the button only
                                        c = _CheckedColor
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                    Else
                                        c = _BackColor
                                        Select Case c
                                            Case Color.Empty
                                            Case Color.Transparent, SystemColors.Control
                                                Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Standard)
                                            Case Color.Black
                                                Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Black)
                                            Case Else
                                                'fill the inner area of the button only
                                                Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                        End Select
                                    End If
                                End If
                        End Select

                        ' Select Case True runs the first case whose value is True. Hover and
                        ' pressed text use ControlText and turn any shadow setting above None into
                        ' UpperLeft, and pressed text is also moved 1 px right and down. Otherwise
                        ' the text uses ForeColor and the configured Text3D.
                        Select Case True
                            Case bMouseOver
                                DrawImageText(Style, g, ClientRect, Text, SystemBrushes.ControlText, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, False, If(Me.Text3D > ColorButton.Text3DDirection.None, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))
                            Case bStateClicked
                                ClientRect.Offset(1, 1)
                                DrawImageText(Style, g, ClientRect, Text, SystemBrushes.ControlText, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, False, If(Me.Text3D > ColorButton.Text3DDirection.None, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))
                            Case Else
                                ' The ForeColor brush is created per paint and disposed right
                                ' after the text is drawn.
                                Using b As New SolidBrush(_ForeColor)
                                    DrawImageText(Style, g, ClientRect, Text, b, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, False, _Text3D)
                                End Using
                        End Select

                        'END Custom
                        border = _FramePen
                    End If

                ' Normal forces the resting look without any mouse check: checked or BackColor
                ' fill, ForeColor text with the configured shadow, and the normal frame.
                Case VisualStyles.PushButtonState.Normal

                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                            If _Checked Then
                                'fill the inner area of the button only
                                c = _CheckedColor
                                Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                            Else
                                c = _BackColor
                                Select Case c
                                    Case Color.Empty
                                    Case Color.Transparent, SystemColors.Control
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Standard)
                                    Case Color.Black
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Black)
                                    Case Else
                                        'fill the inner area of the button only
                                        Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                End Select
                            End If
                        Case Else
                            If _Checked Then
                                'fill the inner area of the button only
                                c = _CheckedColor
                                Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                            Else
                                c = _BackColor
                                Select Case c
                                    Case Color.Empty
                                    Case Color.Transparent, SystemColors.Control
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Standard)
                                    Case Color.Black
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Black)
                                    Case Else
                                        'fill the inner area of the button only
                                        Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.UserDefined, c)
                                End Select
                            End If
                    End Select
                    Using b_f As New SolidBrush(_ForeColor)
                        DrawImageText(Style, g, ClientRect, Text, b_f, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, , _Text3D)
                    End Using
                    border = _FramePen

                ' Hot forces the hover look wherever the mouse is. Setting bMouseOver here keeps
                ' the Highlight ring from being drawn for MouseOver at the end.
                Case VisualStyles.PushButtonState.Hot
                    bMouseOver = True

                    'Standard Button
                    'fill the inner area of the button only

                    c = _HotColor
                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                            Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Hover)
                        Case Else
                            Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Hover)
                    End Select

                    DrawImageText(Style, g, ClientRect, Text, SystemBrushes.ControlText, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, , If(Me.Text3D > ColorButton.Text3DDirection.None, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))

                    border = _FramePen

                ' Pressed forces the pushed look: the pressed bar, and text shifted 1 px right and
                ' down.
                Case VisualStyles.PushButtonState.Pressed

                    'fill the inner area of the button
                    c = _PressedColor

                    Select Case RenraRia.Skin.Skin.SkinStyle
                        Case RenraRia.Skin.Skin.SkinStyleMember.Windows8
                            Graphics.DrawWin8Bar(_DrawPathArea, g, Graphics.BarType.Pressed)
                        Case Else
                            Graphics.DrawVistaBar(_DrawPathArea, g, Graphics.BarType.Pressed)
                    End Select

                    bStateClicked = True

                    ClientRect.Offset(1, 1)

                    DrawImageText(Style, g, ClientRect, Text, SystemBrushes.ControlText, _TextAlignment, Image, _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, , If(Me.Text3D > ColorButton.Text3DDirection.None, ColorButton.Text3DDirection.UpperLeft, ColorButton.Text3DDirection.None))

                    border = _FramePen

                ' Same look as Default with Enabled False, but forced by the state even when
                ' Enabled is True; in that case the mnemonic underline stays visible because
                ' ShowHotKeys receives _Enabled.
                Case VisualStyles.PushButtonState.Disabled
                    c = SystemColors.Control
                    Dim p As Control = Parent.Parent
                    Do While (p IsNot Nothing)
                        If (p.BackColor <> Color.Transparent) Then
                            c = p.BackColor
                            Exit Do
                        End If
                        p = p.Parent
                    Loop

                    Using sb As New SolidBrush(c)
                        g.FillPath(sb, _DrawPathArea)
                    End Using

                    DrawImageText(Style, g, ClientRect, Text, SystemBrushes.GrayText, _TextAlignment, Graphics.ConvertBitmapColorToGray(TryCast(Image, Bitmap)), _ImageAlignment, _TextImageRelation, _Wrap, _Enabled, , ColorButton.Text3DDirection.None)

                    border = _FramePenDisabled

            End Select

            ' Flat and UserControl styles have no border path and so get no frame. Every state
            ' sets border, so a pen is present whenever a path exists.
            If _DrawPathBorder IsNot Nothing Then g.DrawPath(border, _DrawPathBorder)

            ' boolInvariant is always True, so each Case tests its expression directly and the
            ' first true one wins. The Highlight ring is drawn when MouseOver is passed and the
            ' button is not drawn as hovered; otherwise a gold ring when checked, otherwise
            ' Graphics.PenWhiteTransparent.
            Dim boolInvariant As Boolean = True
            Select Case True
                Case boolInvariant = (Not bMouseOver AndAlso MouseOver)
                    g.DrawPath(SystemPens.Highlight, _DrawPathFocus)
                    If _Checked Then
                        If Not _ButtonStyle = ColorButton.ColorButtonStyle.Modern Then
                            ' Bevel of a checked button outside Modern style: ButtonShadow lines
                            ' along the top and left, yellow along the bottom and right. For a
                            ' Standard client of (0, 0, 80, 24), ico is (2, 2, 76, 20), giving top
                            ' (3, 3)–(75, 3), left (3, 3)–(3, 19), bottom (3, 20)–(76, 20) and
                            ' right (76, 3)–(76, 20).
                            g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.Right - 3, ico.Y + 1)
                            g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.X + 1, ico.Bottom - 3)
                            g.DrawLine(Pens.Yellow, ico.X + 1, ico.Bottom - 2, ico.Right - 2, ico.Bottom - 2)
                            g.DrawLine(Pens.Yellow, ico.Right - 2, ico.Y + 1, ico.Right - 2, ico.Bottom - 2)
                        End If
                    End If
                Case boolInvariant = _Checked
                    ' Checked without the MouseOver highlight: a gold ring and the same bevel.
                    g.DrawPath(Pens.Gold, _DrawPathFocus)
                    If Not _ButtonStyle = ColorButton.ColorButtonStyle.Modern Then
                        g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.Right - 3, ico.Y + 1)
                        g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.X + 1, ico.Bottom - 3)
                        g.DrawLine(Pens.Yellow, ico.X + 1, ico.Bottom - 2, ico.Right - 2, ico.Bottom - 2)
                        g.DrawLine(Pens.Yellow, ico.Right - 2, ico.Y + 1, ico.Right - 2, ico.Bottom - 2)
                    End If
                Case Else
                    g.DrawPath(Graphics.PenWhiteTransparent, _DrawPathFocus)
            End Select
        End Sub
        ''' <summary>
        ''' Draws only the outline parts of Paint: the frame in frameColor, then the same ring and
        ''' bevel rules. framehighlight plays the role of Paint's MouseOver argument, and MouseOver
        ''' plays that of Paint's own hover flag. No fill, image or text is drawn.
        ''' </summary>
        Public Sub PaintFrame(rect As Rectangle, g As System.Drawing.Graphics, frameColor As Color, Optional framehighlight As Boolean = False, Optional MouseOver As Boolean = False, Optional pressed As Boolean = False)
            'set region first so it doesn't reset our clip region
            CalculateBorder(rect)

            rect = _ClientRectangle
            If _Padding.All > -1 Then
                rect = Rectangle.Inflate(rect, -_Padding.All, -_Padding.All)
            Else
                rect.X += _Padding.Left
                rect.Y += _Padding.Top
                rect.Width -= _Padding.Left + _Padding.Right
                rect.Height -= _Padding.Top + _Padding.Bottom
            End If

            Dim ico As Rectangle
            Select Case _ButtonStyle
                Case ColorButton.ColorButtonStyle.Standard
                    ico = Rectangle.Inflate(_ClientRectangle, -2, -2)
                Case Else
                    ico = Rectangle.Inflate(_ClientRectangle, -1, -1)
            End Select

            ' This frame pen is 1 px wide whatever the style, unlike _FramePen, and is disposed
            ' right after the stroke.
            Using border As New Pen(frameColor)
                If _DrawPathBorder IsNot Nothing Then g.DrawPath(border, _DrawPathBorder)
            End Using

            Dim boolInvariant As Boolean = True
            Select Case True
                ' framehighlight draws the Highlight ring unless MouseOver is True; in that case
                ' the checked and default rings follow in the same order as in Paint.
                Case boolInvariant = (Not MouseOver AndAlso framehighlight)
                    g.DrawPath(SystemPens.Highlight, _DrawPathFocus)
                    If _Checked Then
                        If Not _ButtonStyle = ColorButton.ColorButtonStyle.Modern Then
                            g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.Right - 3, ico.Y + 1)
                            g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.X + 1, ico.Bottom - 3)
                            g.DrawLine(Pens.Yellow, ico.X + 1, ico.Bottom - 2, ico.Right - 2, ico.Bottom - 2)
                            g.DrawLine(Pens.Yellow, ico.Right - 2, ico.Y + 1, ico.Right - 2, ico.Bottom - 2)
                        End If
                    End If
                Case boolInvariant = _Checked
                    g.DrawPath(Pens.Gold, _DrawPathFocus)
                    If Not _ButtonStyle = ColorButton.ColorButtonStyle.Modern Then
                        g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.Right - 3, ico.Y + 1)
                        g.DrawLine(SystemPens.ButtonShadow, ico.X + 1, ico.Y + 1, ico.X + 1, ico.Bottom - 3)
                        g.DrawLine(Pens.Yellow, ico.X + 1, ico.Bottom - 2, ico.Right - 2, ico.Bottom - 2)
                        g.DrawLine(Pens.Yellow, ico.Right - 2, ico.Y + 1, ico.Right - 2, ico.Bottom - 2)
                    End If
                Case Else
                    g.DrawPath(Graphics.PenWhiteTransparent, _DrawPathFocus)
            End Select
        End Sub

        Private disposedValue As Boolean

        ''' <summary>
        ''' Releases the pens, paths and region when called through Dispose, and disposedValue makes
        ''' any later call do nothing. _DrawPathFocus is disposed together with _DrawPathArea, since
        ''' each style that builds the area path also builds the focus path. The colors are reset to
        ''' Color's default value.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _FramePen.Dispose()
                    _FramePenDisabled.Dispose()
                    If _DrawPathArea IsNot Nothing Then
                        _DrawPathFocus.Dispose()
                        _DrawPathArea.Dispose()
                    End If
                    If _DrawPathBorder IsNot Nothing Then _DrawPathBorder.Dispose()
                    _ForeColor = Nothing
                    _BackColor = Nothing
                    If _Region IsNot Nothing Then _Region.Dispose()
                    With Me
                        .HotColor = Nothing
                        .PressedColor = Nothing
                        .CheckedColor = Nothing
                    End With
                End If
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Public IDisposable entry: releases the owned GDI+ objects and tells the garbage
        ''' collector not to run a finalizer for this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in "Dispose(disposing As Boolean)" Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Settings bundle for drawing a caption with an optional image. ExpandableObjectConverter lets
    ''' a property grid show it as an expandable node with its properties beneath, and the
    ''' DefaultValue attributes tell the designer which values need no serializing.
    ''' </summary>
    <DebuggerStepThrough()> <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class DrawImageTextContainer

        ''' <summary>
        ''' Font used by DrawImageText when no fnt is passed, initialised from Control.DefaultFont.
        ''' </summary>
        <Description("Attribute für TabReiter")>
        <DefaultValue(GetType(Font), "Microsoft Sans Serif; 8.25pt")>
        Public Property Font As Font = Control.DefaultFont

        <DefaultValue(GetType(ContentAlignment), "MiddleCenter")>
        <Description("Textanordnung")>
        Public Property TextAlignment As ContentAlignment = ContentAlignment.MiddleCenter

        ''' <summary>
        ''' HotKeyPrefix and TextTrimming are copied straight into the StringFormat. With the Hide
        ''' default the &amp; is removed and no underline is drawn.
        ''' </summary>
        <DefaultValue(GetType(System.Drawing.Text.HotkeyPrefix), "Hide")>
        <Description("HotKey-Anzeige")>
        Public Property HotKeyPrefix As System.Drawing.Text.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide

        <Description("Textumbruchart festlegen")>
        <DefaultValue(GetType(StringTrimming), "None")>
        Public Property TextTrimming As StringTrimming = StringTrimming.None

        ''' <summary>
        ''' TextWrap controls line breaking. The wrap parameter of DrawImageText does not; it only
        ''' switches the shadow on or off.
        ''' </summary>
        <Description("Textumbruch festlegen")>
        <DefaultValue(GetType(Boolean), "False")>
        Public Property TextWrap As Boolean = False

        <Description("Bild zu Textanordnung festlegen")>
        <DefaultValue(GetType(TextImageRelation), "Overlay")>
        Public Property TextImageRelation As TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay

        <DefaultValue(GetType(ContentAlignment), "MiddleCenter")>
        <Description("Bildanordnung")>
        Public Property ImageAlign As ContentAlignment = ContentAlignment.MiddleCenter

        <DefaultValue(GetType(Boolean), "False")>
        <Description("Legt fest, ob Bild gestreckt werden soll")>
        Public Property StretchImage As Boolean = False

        ''' <summary>
        ''' Default shadow direction, used when DrawImageText receives
        ''' Graphics.Text3DDirection.Unknown.
        ''' </summary>
        <Description("3D-Text-Anzeige festlegen")>
        <DefaultValue(GetType(Graphics.Text3DDirection), "LowerRight")>
        Public Property Text3D As Graphics.Text3DDirection = Graphics.Text3DDirection.LowerRight

        ''' <summary>
        ''' Vertical adds DirectionVertical to the format and makes DrawImageText rotate the text
        ''' drawing by 180°.
        ''' </summary>
        <DefaultValue(GetType(OrientationFlag), "Horizontal")>
        <Description("Textrichtung")>
        Public Property Orientation As OrientationFlag = OrientationFlag.Horizontal

        Public Enum OrientationFlag
            Horizontal
            Vertical
        End Enum

        ''' <summary>
        ''' Lays out and draws Text with an optional image inside rect, inset by 3 px, following the
        ''' same relation rules as the shared DrawImageText methods. Alignment, wrapping, trimming,
        ''' hotkeys and orientation come from this object. fnt overrides Font and t3d overrides
        ''' Text3D only when given, and a stretched image fills the whole inset area whatever image
        ''' box was computed.
        ''' </summary>
        Public Sub DrawImageText(Text As String, g As System.Drawing.Graphics, rect As Rectangle, fo As Brush, Optional i As Image = Nothing, Optional wrap As Boolean = True, Optional fnt As Font = Nothing, Optional t3d As Graphics.Text3DDirection = Graphics.Text3DDirection.Unknown)

            ' Everything runs inside a Try with an empty Catch, so any exception while measuring
            ' or drawing ends the method, keeps whatever was already drawn, and never reaches the
            ' caller.
            Try
                Dim r2 As Rectangle = Rectangle.Inflate(rect, -3, -3)

                ' The fnt and t3d parameters take precedence; Nothing or Unknown fall back to the
                ' container's own properties.
                If fnt Is Nothing Then fnt = _Font
                If t3d = Graphics.Text3DDirection.Unknown Then t3d = Text3D
                Dim iSize As Size

                Using sf As New StringFormat
                    If Not String.IsNullOrEmpty(Text) Then
                        With sf
                            If Not _TextWrap Then .FormatFlags = StringFormatFlags.NoWrap

                            ' Or keeps NoWrap if it was already set, so vertical text can be
                            ' combined with no wrapping.
                            If _Orientation = OrientationFlag.Vertical Then .FormatFlags = .FormatFlags Or StringFormatFlags.DirectionVertical

                            .HotkeyPrefix = _HotKeyPrefix
                            .Trimming = _TextTrimming

                            Select Case _TextAlignment
                                Case ContentAlignment.BottomCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.BottomLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.BottomRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Far
                                Case ContentAlignment.MiddleCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.MiddleLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.MiddleRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Center
                                Case ContentAlignment.TopCenter
                                    .Alignment = StringAlignment.Center
                                    .LineAlignment = StringAlignment.Near
                                Case ContentAlignment.TopLeft
                                    .Alignment = StringAlignment.Near
                                    .LineAlignment = StringAlignment.Near
                                Case ContentAlignment.TopRight
                                    .Alignment = StringAlignment.Far
                                    .LineAlignment = StringAlignment.Near
                            End Select
                        End With
                    End If

                    If i IsNot Nothing Then
                        iSize = i.Size
                    Else
                        iSize = Size.Empty
                    End If
                    ' The width of r2 is the measuring limit even for vertical text. The result is
                    ' truncated to whole pixels and its height clamped to r2.
                    Dim gr As Size = g.MeasureString(Text, fnt, r2.Width, sf).ToSize()
                    If gr.Height > r2.Height Then gr.Height = r2.Height

                    Dim rText As Rectangle
                    Dim rImage As Rectangle
                    Select Case _TextImageRelation
                        Case TextImageRelation.Overlay
                            rText = r2
                            rImage = r2
                        Case TextImageRelation.ImageAboveText
                            Dim h As Integer = iSize.Height + gr.Height
                            If h > r2.Height Then
                                Dim bp As Point = New Point(r2.X, r2.Y + r2.Height - gr.Height)
                                Dim bs As Size = New Size(r2.Width, gr.Height)
                                rText = New Rectangle(bp, bs)
                                Dim ip As Point = r2.Location
                                Dim si As Size = New Size(r2.Width, r2.Height - rText.Height)
                                rImage = New Rectangle(ip, si)
                            Else
                                Dim ip As Point = r2.Location
                                Dim si As Size = New Size(r2.Width, iSize.Height + ((r2.Height - h) >> 1))
                                rImage = New Rectangle(ip, si)
                                Dim bp As Point = New Point(r2.X, r2.Y + rImage.Height)
                                Dim bs As Size = New Size(r2.Width, r2.Height - rImage.Height)
                                rText = New Rectangle(bp, bs)
                            End If
                            If rImage.Height <= 0 Then
                                rImage = Rectangle.Empty
                            End If
                        Case TextImageRelation.TextAboveImage
                            Dim h As Integer = iSize.Height + gr.Height
                            If h > r2.Height Then
                                Dim ip As Point = r2.Location
                                Dim si As Size = New Size(r2.Width, gr.Height)
                                rText = New Rectangle(ip, si)
                                Dim bp As Point = New Point(r2.X, r2.Y + gr.Height)
                                Dim bs As Size = New Size(r2.Width, r2.Height - rText.Height)
                                rImage = New Rectangle(bp, bs)
                            Else
                                Dim ip As Point = r2.Location
                                Dim si As Size = New Size(r2.Width, gr.Height + ((r2.Height - h) >> 1))
                                rText = New Rectangle(ip, si)
                                Dim bp As Point = New Point(r2.X, r2.Y + rText.Height)
                                Dim bs As Size = New Size(r2.Width, r2.Height - rText.Height)
                                rImage = New Rectangle(bp, bs)
                            End If
                            If rImage.Height <= 0 Then
                                rImage = Rectangle.Empty
                            End If
                        Case TextImageRelation.ImageBeforeText
                            Dim w As Integer = iSize.Width + gr.Width
                            Dim breit As Boolean = True
                            If breit = (gr.Height > r2.Height AndAlso w > r2.Width) Then
                                rText = r2
                                rImage = Rectangle.Empty
                            Else
                                If breit = (iSize.Width > r2.Width) Then
                                    gr = g.MeasureString(Text, fnt, r2.Width - iSize.Width, sf).ToSize
                                    ' Same 10 px narrowing search as in the shared methods. With
                                    ' r2.Width 70 and text that fits at 70, 60 and 50 but not at
                                    ' 40, the text box is 50 wide at the right and the image box
                                    ' 20 wide at the left.
                                    Dim ew As Integer = r2.Width
                                    Dim nw As Integer = r2.Width
                                    While ew >= 0
                                        gr = g.MeasureString(Text, fnt, ew, sf).ToSize()
                                        If gr.Height <= r2.Height Then
                                            nw = ew
                                            ew -= 10
                                        Else
                                            Exit While
                                        End If
                                    End While
                                    Dim bp As Point = New Point(r2.X + r2.Width - nw, r2.Y)
                                    Dim bs As Size = New Size(nw, r2.Height)
                                    rText = New Rectangle(bp, bs)
                                    Dim ip As Point = r2.Location
                                    Dim si As Size = New Size(r2.Width - rText.Width, r2.Height)
                                    rImage = New Rectangle(ip, si)
                                ElseIf breit = (w > r2.Width) Then
                                    Dim ip As Point = r2.Location
                                    Dim si As Size = New Size(iSize.Width, r2.Height)
                                    rImage = New Rectangle(ip, si)
                                    Dim bp As Point = New Point(r2.X + rImage.Width, r2.Y)
                                    Dim bs As Size = New Size(r2.Width - rImage.Width, r2.Height)
                                    rText = New Rectangle(bp, bs)
                                Else
                                    Dim ip As Point = r2.Location
                                    Dim si As Size = New Size(iSize.Width + ((r2.Width - w) >> 1), r2.Height)
                                    rImage = New Rectangle(ip, si)
                                    Dim bp As Point = New Point(r2.X + rImage.Width, r2.Y)
                                    Dim bs As Size = New Size(r2.Width - rImage.Width, r2.Height)
                                    rText = New Rectangle(bp, bs)
                                End If
                            End If
                            If rImage.Height = 0 Then
                                rImage = Rectangle.Empty
                            End If
                        Case TextImageRelation.TextBeforeImage
                            Dim w As Integer = iSize.Width + gr.Width
                            Dim breit As Boolean = True
                            If breit = (gr.Height > r2.Height AndAlso w > r2.Width) Then
                                rText = r2
                                rImage = Rectangle.Empty
                            Else
                                If breit = (iSize.Width > r2.Width) Then
                                    gr = g.MeasureString(Text, fnt, r2.Width - iSize.Width, sf).ToSize
                                    Dim ew As Integer = r2.Width
                                    Dim nw As Integer = r2.Width
                                    While ew >= 0
                                        gr = g.MeasureString(Text, fnt, ew, sf).ToSize()
                                        If gr.Height <= r2.Height Then
                                            nw = ew
                                            ew -= 10
                                        Else
                                            Exit While
                                        End If
                                    End While
                                    Dim bp As Point = r2.Location
                                    Dim bs As Size = New Size(nw, r2.Height)
                                    rText = New Rectangle(bp, bs)
                                    Dim ip As Point = New Point(r2.X + rText.Width, r2.Y)
                                    Dim si As Size = New Size(r2.Width - rText.Width, r2.Height)
                                    rImage = New Rectangle(ip, si)
                                ElseIf breit = (w > r2.Width) Then
                                    Dim bp As Point = r2.Location
                                    Dim bs As Size = New Size(r2.Width - iSize.Width, r2.Height)
                                    rText = New Rectangle(bp, bs)
                                    Dim ip As Point = New Point(r2.X + rText.Width, r2.Y)
                                    Dim si As Size = New Size(r2.Width - rText.Width, r2.Height)
                                    rImage = New Rectangle(ip, si)
                                Else
                                    Dim bp As Point = r2.Location
                                    Dim bs As Size = New Size(gr.Width + ((r2.Width - w) >> 1), r2.Height)
                                    rText = New Rectangle(bp, bs)
                                    Dim ip As Point = New Point(rText.X + rText.Width, r2.Y)
                                    Dim si As Size = New Size(r2.Width - rText.Width, r2.Height)
                                    rImage = New Rectangle(ip, si)
                                End If
                            End If
                            If rImage.Height = 0 Then
                                rImage = Rectangle.Empty
                            End If
                    End Select

                    ' The image is drawn whenever one is given. When rImage is Rectangle.Empty,
                    ' DrawAlignedImage clips to an empty rectangle, so none of the image shows.
                    If i IsNot Nothing Then
                        If _StretchImage Then
                            g.DrawImage(i, r2)
                        Else
                            Button.DrawAlignedImage(g, rImage, i, _ImageAlign, True, False)
                        End If
                    End If

                    If Orientation = OrientationFlag.Vertical Then

                        ' Translates to the lower-right corner of the text box (plus 1 px) and
                        ' turns by 180°, so a box drawn at (0, 0) with the same size lands back on
                        ' rText upside down. rText (10, 5, 20, 60) translates to (31, 65), and (0,
                        ' 0)–(20, 60) maps to (31, 65)–(11, 5). Combined with DirectionVertical,
                        ' the caption reads from bottom to top.
                        g.TranslateTransform(rText.X + rText.Width + 1, rText.Y + rText.Height)
                        g.RotateTransform(180)
                        rText.Location = New Point
                        ' In the rotated frame the shadow offsets are inverted, so LowerRight
                        ' still appears below and to the right of the text on screen. wrap only
                        ' switches the shadow here; line breaking comes from TextWrap.
                        If wrap Then
                            Select Case t3d
                                Case Graphics.Text3DDirection.LowerRight
                                    rText.Offset(-1, -1)
                                    g.DrawString(Text, fnt, Graphics.BrushWhiteTransparent, rText, sf)
                                    rText.Offset(1, 1)
                                Case Graphics.Text3DDirection.UpperLeft
                                    rText.Offset(1, 1)
                                    g.DrawString(Text, fnt, Graphics.BrushBlackTransparent, rText, sf)
                                    rText.Offset(-1, -1)
                            End Select
                        End If
                        g.DrawString(Text, fnt, fo, rText, sf)
                        ' ResetTransform returns g to the identity transform, which also drops any
                        ' transform the caller had set before this method.
                        g.ResetTransform()
                    Else
                        If wrap Then
                            Select Case t3d
                                Case Graphics.Text3DDirection.LowerRight
                                    rText.Offset(1, 1)
                                    g.DrawString(Text, fnt, Graphics.BrushWhiteTransparent, rText, sf)
                                    rText.Offset(-1, -1)
                                Case Graphics.Text3DDirection.UpperLeft
                                    rText.Offset(-1, -1)
                                    g.DrawString(Text, fnt, Graphics.BrushBlackTransparent, rText, sf)
                                    rText.Offset(1, 1)
                            End Select
                        End If
                        ' Horizontal text: a shadow 1 px down-right for LowerRight or up-left for
                        ' UpperLeft is drawn first, then the text in fo on top.
                        g.DrawString(Text, fnt, fo, rText, sf)
                    End If
                End Using
            Catch ex As Exception

            End Try

        End Sub

    End Class

End Class
End Namespace
