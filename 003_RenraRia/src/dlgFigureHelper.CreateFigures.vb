Imports WPImage

Partial Public Class dlgFigureHelper
    Inherits Form

    ''' <summary>
    ''' The values 0 to 3 must stay in the same order as the items of cmbUnit. _Unit and the third
    ''' item of _UserFormat are assigned directly from cmbUnit.SelectedIndex, and Convert_toPixel
    ''' uses the same order.
    ''' </summary>
    Public Enum WorldUnit
        None = -1
        mm = 0
        cm = 1
        inch = 2
        pixel = 3
    End Enum

    ''' <summary>
    ''' The member names double as resource IDs. SetCultureData parses incoming IDs against them and
    ''' uses the numeric value as the index into the resource array, so reordering shifts every
    ''' text.
    ''' </summary>
    Public Enum ResourceIndex
        InputLongSide
        InputLongSideTitle
        InputShortSide
        InputShortSideTitle
        IncorrectInput
    End Enum

    ''' <summary>
    ''' Namen der Figuren, die der Assistent auf der Seite anlegt.
    ''' </summary>
    Public Enum FigureType
        ''' <summary>
        ''' Figures are named with ToString of these members. CreateFigures searches the base figure
        ''' for Explicit, SimpleText and UserText by name, so renaming a member changes which
        ''' figures are found.
        ''' </summary>
        Empty
        Explicit
        SimpleText
        DefaultImage
        Passepartout
        Background
        [Date]
        Copyright
        UserText
        MonospaceFont
    End Enum

    ''' <summary>
    ''' Auflösung der Seite in Punkten je Zoll; die Maße der Vorlage werden in Bildpunkte der Seite umgerechnet.
    ''' </summary>
    Private Function PageDPI() As Double
        ' Falls back to 300 dpi when there is no base figure or its horizontal resolution is not
        ' positive. The vertical resolution is never consulted, so both axes use the horizontal
        ' value.
        If _BaseFigure IsNot Nothing AndAlso _BaseFigure.HorizontalResolution > 0 Then Return _BaseFigure.HorizontalResolution
        Return 300.0
    End Function
    ''' <summary>Zoll in Bildpunkte der Seite.</summary>
    Private Function Inch2Mm(ByVal Value As Double) As Integer
        ' Inches to page pixels, for example 5 inch at 300 dpi gives 1500. CInt rounds to the
        ' nearest integer, with .5 going to the even neighbour.
        Return CInt(Value * PageDPI())
    End Function
    ''' <summary>Millimeter in Bildpunkte der Seite.</summary>
    Private Function Px2Mm(ByVal Value As Double) As Integer
        ' Millimetres to page pixels, for example 10 mm at 300 dpi: 10 / 25.4 * 300 = 118.11,
        ' which rounds to 118.
        Return CInt(Value / 25.4 * PageDPI())
    End Function
    ''' <summary>Eingabe in Millimeter in Bildpunkte der Seite.</summary>
    Private Function pt2mm(ByVal Value As Double) As Integer
        Return Px2Mm(Value)
    End Function
    ''' <summary>Eingabe in Zentimeter in Bildpunkte der Seite.</summary>
    Private Function pt2cm(ByVal Value As Double) As Integer
        ' Ten times the centimetre value is the millimetre value. For example, 2.5 cm at 300 dpi
        ' becomes 25 mm, then 295.27, then 295.
        Return Px2Mm(Value * 10.0)
    End Function

    Public Function CreateFigures() As List(Of FigureItem)
        Dim figuresPlcmt As List(Of FigureItem) = New List(Of FigureItem)

        Dim printBySingleElement As Boolean = True
        Dim frameWidth, numBasedCols As Integer
        Dim primFig As PictureFigure = Nothing
        Dim baseWidth, baseHeight As Integer
        Dim randomWidth, randomHeight As Integer
        Dim xImage, yImageInit As Integer

        ' -1 means "not set". Below, baseWidth > -1 selects the size taken from the base figure;
        ' otherwise the fixed or user print size in randomWidth and randomHeight is used.
        baseWidth = -1
        baseHeight = -1
        randomWidth = -1
        randomHeight = -1

        xImage = 0
        yImageInit = 0

        ' Gap between repeated passepartouts. The numDistance value is treated as millimetres and
        ' converted to page pixels.
        Dim frameSpacing As Integer = Px2Mm(numDistance.Value)

        ' The format index chooses where the size comes from. 0 uses the whole base figure. 1 and
        ' 2 use a named figure on it (Explicit or SimpleText) together with its position. 3 to 12
        ' are fixed print sizes in inches, long side first. 13 is the user format. -1 and 5 set no
        ' size, so both sizes stay at -1.
        Select Case cmbFormat.SelectedIndex
            Case -1
            Case 0 'based
basedSize:
                With _BaseFigure.Dimensions : baseWidth = .Width : baseHeight = .Height : End With
            Case 1 'based element
                Dim figuresIndex As Integer
                With _BaseFigure
                    ' FindIndex returns -1 when no figure carries the name. The jump to basedSize
                    ' then takes the whole base figure's size with offset 0,0.
                    figuresIndex = .Figures.FindIndex(Function(temp As FigureItem) FigureType.Explicit.ToString = temp.Name)
                    Select Case figuresIndex
                        Case -1 : GoTo basedSize
                        Case Else
                            With .Figures(figuresIndex)
                                With .Dimensions : baseWidth = .Width : baseHeight = .Height : End With
                                ' The named figure's upper left corner becomes the image offset,
                                ' so the image is placed where that figure lies.
                                With .UpperLeft : yImageInit = .Y : xImage = .X : End With
                            End With
                    End Select
                End With
            Case 2
                Dim figuresIndex As Integer
                With _BaseFigure
                    figuresIndex = .Figures.FindIndex(Function(temp As FigureItem) FigureType.SimpleText.ToString = temp.Name)
                    Select Case figuresIndex
                        Case -1 : GoTo basedSize
                        Case Else
                            With .Figures(figuresIndex)
                                With .Dimensions : baseWidth = .Width : baseHeight = .Height : End With
                                With .UpperLeft : yImageInit = .Y : xImage = .X : End With
                            End With
                    End Select
                End With
            Case 3
randomSize:
                ' Also reached from case 13 when no user format exists. For example, 5 × 3.5 inch
                ' at 300 dpi gives 1500 × 1050.
                randomWidth = Inch2Mm(5) : randomHeight = Inch2Mm(3.5)
            Case 4
                randomWidth = Inch2Mm(6) : randomHeight = Inch2Mm(4)
            Case 5
            Case 6
                randomWidth = Inch2Mm(7) : randomHeight = Inch2Mm(5)
            Case 7
                randomWidth = Inch2Mm(12) : randomHeight = Inch2Mm(8)
            Case 8
                randomWidth = Inch2Mm(18) : randomHeight = Inch2Mm(12)
            Case 9
                randomWidth = Inch2Mm(24) : randomHeight = Inch2Mm(16)
            Case 10
                randomWidth = Inch2Mm(30) : randomHeight = Inch2Mm(20)
            Case 11
                randomWidth = Inch2Mm(36) : randomHeight = Inch2Mm(24)
            Case 12
                randomWidth = Inch2Mm(40) : randomHeight = Inch2Mm(28)
            Case 13 ' User
                ' _UserFormat holds (short side, long side, unit) as stored by
                ' cmbFormat_SelectedIndexChanged. Item2 becomes the width and Item1 the height,
                ' each converted from the stored unit. Pixel values are taken as they are.
                If _UserFormat IsNot Nothing Then
                    Select Case _UserFormat.Item3
                        Case WorldUnit.mm : randomWidth = pt2mm(_UserFormat.Item2) : randomHeight = pt2mm(_UserFormat.Item1)
                        Case WorldUnit.cm : randomWidth = pt2cm(_UserFormat.Item2) : randomHeight = pt2cm(_UserFormat.Item1)
                        Case WorldUnit.inch : randomWidth = Inch2Mm(_UserFormat.Item2) : randomHeight = Inch2Mm(_UserFormat.Item1)
                        Case Else : randomWidth = _UserFormat.Item2 : randomHeight = _UserFormat.Item1
                    End Select
                    Exit Select
                Else
                    ' Произошла ошибка
                    GoTo randomSize
                End If
        End Select

        ' printBySingleElement is True. When checked, the image is inset on every side by the
        ' frame width plus the passepartout width, so image and frame together keep the chosen
        ' size. For example, 1500 px wide with a 118 px frame and a 59 px passepartout gives 1500
        ' − 2 × 177 = 1146. When unchecked, frameWidth stays 0 and the frame is later built around
        ' the full-size image.
        Select Case chkFormatImageOrElement.Checked
            Case printBySingleElement
                If chkFrame.Checked Then
                    frameWidth = Px2Mm(numFrameWidth.Value)
                    If chkPasspartout.Checked Then frameWidth += Px2Mm(numPassepartoutWidth.Value)
                End If
                Select Case baseWidth
                    Case Is > -1
                        ' The image is shifted by frameWidth from the named figure's corner.
                        ' Origin is assigned while OriginPosition is TopLeft, and only afterwards
                        ' is it switched to MiddleCenter.
                        primFig = New PictureFigure(New Point(xImage + frameWidth, yImageInit + frameWidth), New Size(baseWidth - 2 * frameWidth, baseHeight - 2 * frameWidth), Pens.Black, FigureType.DefaultImage.ToString, True)
                        With primFig : .OriginPosition = ContentAlignment.TopLeft : .Origin = New Point(xImage, yImageInit) : End With
                        primFig.OriginPosition = ContentAlignment.MiddleCenter
                    Case Else
                        ' Fixed sizes are kept as long × short. Landscape uses them directly and
                        ' portrait swaps them: 6 × 4 inch at 300 dpi gives 1800 × 1200 in
                        ' landscape and 1200 × 1800 in portrait.
                        If radOrientationLandscape.Checked Then
                            primFig = New PictureFigure(Point.Empty, New Size(randomWidth - 2 * frameWidth, randomHeight - 2 * frameWidth), Pens.Black, FigureType.DefaultImage.ToString, True)
                        Else
                            primFig = New PictureFigure(Point.Empty, New Size(randomHeight - 2 * frameWidth, randomWidth - 2 * frameWidth), Pens.Black, FigureType.DefaultImage.ToString, True)
                        End If
                        primFig.OriginPosition = ContentAlignment.MiddleCenter
                End Select
                ' Сразу присваем, чтобы дальше были правильные габариты
                primFig.Flags = DirectCast(cmbImageFormat.SelectedItem, FrameFlags)
            Case False
                Select Case baseWidth
                    Case Is > -1
                        primFig = New PictureFigure(New Point(xImage, yImageInit), New Size(baseWidth, baseHeight), Pens.Black, FigureType.DefaultImage.ToString, True)
                        With primFig : .OriginPosition = ContentAlignment.TopLeft : .Origin = New Point(xImage, yImageInit) : End With
                        primFig.OriginPosition = ContentAlignment.MiddleCenter
                    Case Else
                        If radOrientationLandscape.Checked Then
                            primFig = New PictureFigure(Point.Empty, New Size(randomWidth, randomHeight), Pens.Black, FigureType.DefaultImage.ToString, True)
                        Else
                            primFig = New PictureFigure(Point.Empty, New Size(randomHeight, randomWidth), Pens.Black, FigureType.DefaultImage.ToString, True)
                        End If
                        primFig.OriginPosition = ContentAlignment.MiddleCenter
                End Select
        End Select
        ' Сразу присваем, чтобы дальше были правильные габариты
        primFig.Flags = DirectCast(cmbImageFormat.SelectedItem, FrameFlags)

        ' The image is the template and the first list entry until the frame is inserted ahead of
        ' it.
        primFig.IsTemplate = True
        figuresPlcmt.Add(primFig)

        Dim origin As PointF = primFig.Origin

        If chkFrame.Checked Then
            ' Inserted at index 0, so the frame comes before the image in the group's figure list.
            Dim frameFig As RectangleFigure = New RectangleFigure(Point.Empty, Size.Empty, Pens.Black, FigureType.Background.ToString, True)
            figuresPlcmt.Insert(0, frameFig)

            ' The frame rectangle starts at the image size. The passepartout adds twice its width,
            ' for example 1146 + Px2Mm(5 × 2) = 1146 + 118 = 1264 at 300 dpi.
            Dim rectWidth, rectHeight As Single
            rectWidth = primFig.Dimensions.Width
            rectHeight = primFig.Dimensions.Height

            If chkPasspartout.Checked Then
                rectWidth += Px2Mm(numPassepartoutWidth.Value * 2)
                rectHeight += Px2Mm(numPassepartoutWidth.Value * 2)
                frameFig.FillColor = cmbPassepartoutColor.CurrentColor
            End If

            frameFig.RelativePenWidth = True
            ' Передача свойств для прямоугольника.
            With frameFig.PenProperties
                ' The pen width is the frame width in page pixels, independent of the rectangle
                ' size computed above.
                .Width = Px2Mm(numFrameWidth.Value)
                .Type = DirectCast(cmbFrameType.SelectedItem, PenSerializeable.BrushType)
                Select Case .Type
                    Case PenSerializeable.BrushType.SolidBrush
                        .ForeColor = cmbFrameColor.CurrentColor
                    Case PenSerializeable.BrushType.HatchBrush
                        .ForeColor = cmbFrameColor.CurrentColor
                        ' The second colour is the frame colour at half its HSL brightness. For
                        ' hatch frames cmbFrameSubType holds HatchStyle names as strings, which
                        ' are parsed back here.
                        .BackColor = RenraRia.ColorUtilities.RGBHSL.SetBrightness(cmbFrameColor.CurrentColor, cmbFrameColor.CurrentColor.GetBrightness / 2)
                        .HatchStyle = DirectCast([Enum].Parse(GetType(Drawing2D.HatchStyle), cmbFrameSubType.SelectedItem), Drawing2D.HatchStyle)
                    Case PenSerializeable.BrushType.LinearGradientBrush
                        .ForeColor = cmbFrameColor.CurrentColor
                        .BackColor = RenraRia.ColorUtilities.RGBHSL.SetBrightness(cmbFrameColor.CurrentColor, cmbFrameColor.CurrentColor.GetBrightness / 2)
                        ' With no sub type chosen, index 1 is selected first so the cast below
                        ' gets an item. In the list filled by cmbFrameType_SelectedIndexChanged
                        ' that item is Window.
                        If cmbFrameSubType.SelectedIndex = -1 Then cmbFrameSubType.SelectedIndex = 1
                        frameFig.FrameType = DirectCast(cmbFrameSubType.SelectedItem, RectangleFigure.RectangleFrameType)
                    Case PenSerializeable.BrushType.None
                        ' Zero width and a transparent colour leave the rectangle without a
                        ' visible outline.
                        .Width = 0.0F
                        .ForeColor = Color.Transparent
                    Case PenSerializeable.BrushType.TextureBrush
                End Select
            End With

            ' The rectangle is sized at 0,0, then moved onto the image's anchor point by Origin.
            frameFig.ClientRectangle = New RectangleF(0.0F, 0.0F, rectWidth, rectHeight)
            frameFig.Origin = origin
        End If

        ' The date text spans the image area, is aligned bottom right and is linked to primFig
        ' through TextServer. An unset font falls back to the MonospaceFont name, and Color.Empty
        ' falls back to white.
        If chkDateTimeOriginal.Checked Then
            Dim dateFontName As String
            If (cmbDateFont.SelectedIndex >= 0) Then dateFontName = DirectCast(cmbDateFont.SelectedItem, FontFamily).Name Else dateFontName = FigureType.MonospaceFont.ToString
            Dim dateTextForeColor As Color = cmbDateColor.CurrentColor
            If dateTextForeColor = Color.Empty Then dateTextForeColor = Color.White
            Dim dateFig As TextFigure = New TextFigure(FigureType.Date.ToString, Point.Round(origin), Size.Round(primFig.Dimensions), ContentAlignment.BottomRight, dateTextForeColor, dateFontName, numDateFontSize.Value, FigureType.UserText.ToString)
            dateFig.TextServer = primFig
            dateFig.RelativeTextSize = True
            dateFig.OriginPosition = ContentAlignment.MiddleCenter
            dateFig.Origin = origin

            If chkDateWithShadow.Checked Then
                Dim shadowFig As TextFigure = dateFig.Clone
                origin.X += 6.0F : origin.Y += 6.0F
                shadowFig.RelativeTextSize = True
                shadowFig.Origin = origin
                shadowFig.Pen = Pens.Black
                shadowFig.Transparency = 128
                shadowFig.PenProperties.Update()
                figuresPlcmt.Add(shadowFig)
                ' Renamed after adding, so only the foreground text keeps the Date name.
                shadowFig.SetName(FigureType.Empty.ToString)
            End If
            figuresPlcmt.Add(dateFig)
        End If

        If chkCopyrightText.Checked Then
            Dim copyrightFontName As String
            If (cmbCopyrightFont.SelectedIndex >= 0) Then copyrightFontName = DirectCast(cmbCopyrightFont.SelectedItem, FontFamily).Name Else copyrightFontName = FigureType.MonospaceFont.ToString
            Dim textForeColor As Color = cmbCopyrightColor.CurrentColor
            If textForeColor = Color.Empty Then textForeColor = Color.White
            Dim copyrightFig As TextFigure = New TextFigure(FigureType.Copyright.ToString, Point.Round(origin), Size.Empty, ContentAlignment.MiddleCenter, textForeColor, copyrightFontName, numCopyrightFontSize.Value, FigureType.UserText.ToString)
            copyrightFig.TextServer = primFig
            copyrightFig.RelativeTextSize = True
            copyrightFig.OriginPosition = ContentAlignment.MiddleCenter
            copyrightFig.Origin = origin
            ' The negative angle of the image diagonal: for 1800 × 1200, atan(1200 / 1800) ≈
            ' 33.7°, so the angle is −33.7°.
            copyrightFig.Angle = -Math.Atan(primFig.Dimensions.Height / primFig.Dimensions.Width) * (180 / Math.PI)
            copyrightFig.Transparency = 128
            figuresPlcmt.Add(copyrightFig)
        End If
        ' Everything built so far becomes one group centred on its middle. The image is its
        ' primary figure, and PrintByEmptyElement follows the checkbox.
        Dim imgGrp As GroupFigure = New GroupFigure
        Dim passNumbers As Integer = 1
        imgGrp.Figures.AddRange(figuresPlcmt)
        imgGrp.SetName(String.Format(FigureType.Passepartout.ToString, passNumbers))
        imgGrp.OriginPosition = ContentAlignment.MiddleCenter
        imgGrp.PrimaryFigureItem = primFig
        imgGrp.PrintByEmptyElement = chkPrintByEmptyElement.Checked

        Dim resultList As List(Of FigureItem) = New List(Of FigureItem)
        ' NOTE: Assume single figure in all cases.
        If cmbFormat.SelectedIndex < 3 Then
            resultList.Add(imgGrp) : Return resultList
        End If
        ' NOTE: Place as many passepartout as we can on base figure.
        Dim basedFig As SizeF = _BaseFigure.Dimensions

        ' -1 returns an empty list. 0 fills the area of the first UserText figure and falls back
        ' to case 1 when there is none. 1 fills the whole base figure from 0,0. 2 returns one
        ' group centred on the base figure.
        Select Case cmbArrange.SelectedIndex
            Case -1 : Return resultList
            Case 0
                Dim pFieldLocExtracted As Boolean = False
                Dim pFieldLoc As PointF

                For Each excfig As FigureItem In _BaseFigure.Figures
                    If FigureType.UserText.ToString.Equals(excfig.Name) Then
                        basedFig = excfig.Dimensions
                        pFieldLoc = excfig.Origin
                        pFieldLocExtracted = True
                        Exit For
                    End If
                Next

                If Not pFieldLocExtracted Then GoTo case1

                Dim pSize As SizeF = imgGrp.Bounds.Size
                ' Copies per axis, with gaps only between them: n·w + (n−1)·s ≤ W, so n = trunc((W
                ' + s) / (w + s)). For example W 3000, w 1264, s 59 gives 3059 / 1323 = 2.31, so
                ' 2.
                Dim pCount As Size = New Size(Math.Truncate((basedFig.Width + frameSpacing) / (pSize.Width + frameSpacing)),
                                              Math.Truncate((basedFig.Height + frameSpacing) / (pSize.Height + frameSpacing)))
                ' numCount limits the grid. If the fitted grid holds more cells, a single row or
                ' column is used when it alone can take numCount; otherwise the rows become
                ' ceil(numCount / columns). For example, 4 × 3 with numCount 5 becomes 4 × 2.
                ' Every cell is filled, which gives 8 copies.
                numBasedCols = numCount.Value
                If pCount.Width * pCount.Height > numBasedCols Then
                    If pCount.Width >= numBasedCols Then
                        pCount.Width = numBasedCols : pCount.Height = 1
                    ElseIf pCount.Height >= numBasedCols Then
                        pCount.Width = 1 : pCount.Height = numBasedCols
                    Else
                        pCount.Height = Math.Ceiling(numBasedCols / pCount.Width)
                    End If
                End If
                ' Centres the grid by splitting the leftover space evenly, offset by the area's
                ' location. For example (3000 − 2 × 1264 − 59) / 2 = 206.5.
                Dim actBounds As PointF = New PointF(pFieldLoc.X + (basedFig.Width - pSize.Width * pCount.Width - frameSpacing * (pCount.Width - 1)) / 2,
                                                     pFieldLoc.Y + (basedFig.Height - pSize.Height * pCount.Height - frameSpacing * (pCount.Height - 1)) / 2)
                Dim start As PointF = actBounds
                ' Set before cloning, so every copy gets the TopLeft origin position.
                imgGrp.OriginPosition = ContentAlignment.TopLeft
                For y As Integer = 0 To pCount.Height - 1
                    actBounds.X = start.X
                    For x As Integer = 0 To pCount.Width - 1
                        ' Each cell gets its own clone, placed with OriginOfBounds. X advances by
                        ' one width plus the gap, and Y advances once per row.
                        Dim passApart As GroupFigure = DirectCast(imgGrp.Clone, GroupFigure)
                        passApart.SetName(String.Format(FigureType.Passepartout.ToString, passNumbers))
                        passApart.OriginOfBounds = actBounds
                        actBounds.X += (pSize.Width + frameSpacing)
                        resultList.Add(passApart)
                        passNumbers += 1
                    Next
                    actBounds.Y += pSize.Height + frameSpacing
                Next
                ' Only the positioned clones are returned; the template group itself is not in the
                ' list.
                imgGrp = Nothing
                figuresPlcmt = Nothing
            Case 1
case1:
                ' Same layout as case 0, but over the whole base figure and without a location
                ' offset.
                Dim pSize As SizeF = imgGrp.Bounds.Size
                ' Цель - найти число, для которого <a*b<=n, при этом a/b<asp ( n/asp )
                Dim pCount As Size = New Size(Math.Truncate((basedFig.Width + frameSpacing) / (pSize.Width + frameSpacing)),
                                              Math.Truncate((basedFig.Height + frameSpacing) / (pSize.Height + frameSpacing)))
                numBasedCols = numCount.Value
                If pCount.Width * pCount.Height > numBasedCols Then
                    If pCount.Width >= numBasedCols Then
                        pCount.Width = numBasedCols : pCount.Height = 1
                    ElseIf pCount.Height >= numBasedCols Then
                        pCount.Width = 1 : pCount.Height = numBasedCols
                    Else
                        pCount.Height = Math.Ceiling(numBasedCols / pCount.Width)
                    End If
                End If
                Dim actBounds As PointF = New PointF((basedFig.Width - pSize.Width * pCount.Width - frameSpacing * (pCount.Width - 1)) / 2,
                                                     (basedFig.Height - pSize.Height * pCount.Height - frameSpacing * (pCount.Height - 1)) / 2)
                Dim start As PointF = actBounds
                imgGrp.OriginPosition = ContentAlignment.TopLeft
                For y As Integer = 0 To pCount.Height - 1
                    actBounds.X = start.X
                    For x As Integer = 0 To pCount.Width - 1
                        Dim passApart As GroupFigure = DirectCast(imgGrp.Clone, GroupFigure)
                        passApart.SetName(String.Format(FigureType.Passepartout.ToString, passNumbers))
                        passApart.OriginOfBounds = actBounds
                        actBounds.X += (pSize.Width + frameSpacing)
                        resultList.Add(passApart)
                        passNumbers += 1
                    Next
                    actBounds.Y += pSize.Height + frameSpacing
                Next
                imgGrp = Nothing
                figuresPlcmt = Nothing
            ' Jumps past the Return below to the centring step.
            Case 2 : GoTo selectCenter
        End Select
        Return resultList

selectCenter:
        ' Uses the base figure's full dimensions. The group still has OriginPosition MiddleCenter
        ' from its creation, so this places its middle at the centre.
        imgGrp.Origin = New PointF(basedFig.Width / 2, basedFig.Height / 2)

        resultList.Add(imgGrp)
        Return resultList
    End Function


    Private Sub radOrienationPortrait_CheckedChanged(sender As Object, e As EventArgs)
        ' Keeps the two orientation buttons opposite. The recursion stops because a RadioButton
        ' raises CheckedChanged only when the value actually changes.
        radOrientationLandscape.Checked = Not DirectCast(sender, RadioButton).Checked
    End Sub

    Private Sub radOrientationLandscape_CheckedChanged(sender As Object, e As EventArgs)
        radOrienationPortrait.Checked = Not DirectCast(sender, RadioButton).Checked
    End Sub
End Class
