' Implements the print form's toolbar and element-panel handlers: the grid-size prompt, drawing
' new rectangle, text and picture figures, and applying the unit spin boxes, format presets, view
' style, rotation, template and group settings to the figure selected in PrintPreview. Editing
' handlers read the selected tree node or PrintPreview.SelectedFigure and write figure properties.
' Afterwards they force a repaint with Invalidate followed by Update. The shared _ElementsIntern
' flag is set while a handler pushes values into the panel or a figure. Handlers that check it
' skip their work, so programmatic control changes are not written back into the figure. The index
' of cmbUnit selects millimetres, centimetres, inches or pixels in several handlers, and
' _BoundType chooses which pair of figure properties receives a new position and size.
Partial Public Class frmPrint
    Inherits Form

    Private Sub tsbPrintGrid_Click(sender As Object, e As EventArgs) Handles tsbPrintGrid.Click
        ' Checking the button prompts for a grid size; unchecking only turns the grid off. Every
        ' early exit below leaves FigureGrid unchanged.
        If tsbPrintGrid.Checked = True Then
            Dim gridSize As WPImage.Measure = PrintPreview.FigureGridSize
            Dim sGridThisCaption As String = gridSize.Value.ToString() & gridSize.Unit.ToString()
            Dim dGridSize As Double

TryAgain:
            ' The prompt starts with the current grid size written as value followed by unit. An
            ' empty result, including a cancelled prompt, ends the handler.
            sGridThisCaption = InputBox(_Resources(11), _Resources(10), sGridThisCaption)
            If String.IsNullOrEmpty(sGridThisCaption) = True Then
                Exit Sub
            End If

            ' Val reads only the leading number and ignores trailing unit text. The comma is
            ' replaced first so that "2,5cm" gives 2.5 rather than 2.
            dGridSize = Val(sGridThisCaption.Replace(",", "."))
            ' Zero covers both a typed zero and text with no leading number, such as "abc". OK
            ' returns to the prompt with the rejected text, and Cancel gives up.
            If dGridSize = 0 Then
                Select Case RenraRia.MessageBox.Message.Show(_Resources(12), _Resources(10), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.OkCancel, RenraRia.MessageBox.eButton.None, "")
                    Case RenraRia.MessageBox.eButton.Cancel
                        Exit Sub
                    Case Else
                        GoTo TryAgain
                End Select
            End If
            ' A negative entry like "-5mm" becomes a grid of 5 mm.
            dGridSize = Math.Abs(dGridSize)

            sGridThisCaption = sGridThisCaption.Trim(" "c, ControlChars.Tab)
            ' The order of the suffix tests matters. "cm", "mm" and "dm" all end in "m", so they
            ' must be tested before the bare "m" branch, or "5mm" would be taken as metres.
            If sGridThisCaption.EndsWith("cm", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.cm}
            ElseIf sGridThisCaption.EndsWith("mm", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.mm}
            ElseIf sGridThisCaption.EndsWith("dm", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.dm}
            ElseIf sGridThisCaption.EndsWith("m", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.m}
            ElseIf sGridThisCaption.EndsWith("""") OrElse sGridThisCaption.EndsWith("in", StringComparison.OrdinalIgnoreCase) OrElse sGridThisCaption.EndsWith("inch", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.inch}
            ElseIf sGridThisCaption.EndsWith("pt", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.pt}
            ElseIf sGridThisCaption.EndsWith("Pixel", StringComparison.OrdinalIgnoreCase) Then
                PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.Pixel}
            Else
                ' When the text has no known suffix, such as "5", the unit comes from cmbUnit: 0
                ' is mm, 1 is cm, 2 is inch and 3 is Pixel. Any other index falls back to mm.
                Select Case cmbUnit.SelectedIndex
                    Case 0
                        PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.mm}
                    Case 1
                        PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.cm}
                    Case 2
                        PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.inch}
                    Case 3
                        PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.Pixel}
                    Case Else
                        PrintPreview.FigureGridSize = New WPImage.Measure With {.Value = dGridSize, .Unit = WPImage.Unit.mm}
                End Select
            End If
            PrintPreview.FigureGrid = True
        Else
            PrintPreview.FigureGrid = False
        End If
    End Sub

    Private Sub tsbDrawPicture_Click(sender As Object, e As EventArgs) Handles tsbDrawRectangle.Click
        ' A document is created on demand, so drawing works before anything has been opened.
        If _Document Is Nothing Then CreateDocument(Nothing)
        ' The rectangle starts with an empty position and size. It uses PrintPreview's current
        ' drawing pen and a caption from the resource table.
        PrintPreview.DrawFigure(New WPImage.RectangleFigure(Point.Empty, Size.Empty, PrintPreview.GetNewDrawPen, _Resources(20), False))
    End Sub

    Private Sub tsbDrawText_Click(sender As Object, e As EventArgs) Handles tsbDrawText.Click
        If _Document Is Nothing Then CreateDocument(Nothing)
        ' DrawFigure returns the figure it was given as a FigureItem. The cast back to TextFigure
        ' allows relative text sizing to be switched on after the figure is placed.
        Dim textFigure As WPImage.TextFigure = DirectCast(PrintPreview.DrawFigure(New WPImage.TextFigure("", Point.Empty, New Size(10, 10), ContentAlignment.TopLeft, Color.Black, _Resources(18), 10, _Resources(19))), WPImage.TextFigure)
        textFigure.RelativeTextSize = True
    End Sub
    Private Sub tsbDrawGraphic_Click(sender As Object, e As EventArgs) Handles tsbDrawPicture.Click
        If _Document Is Nothing Then CreateDocument(Nothing)
        ' Unlike the text and rectangle handlers, this one casts DrawFigure's result so the new
        ' picture figure can be marked as a template.
        Dim pictureFigure As WPImage.PictureFigure = DirectCast(PrintPreview.DrawFigure(New WPImage.PictureFigure(Point.Empty, New Size(10, 10), PrintPreview.GetNewDrawPen, _Resources(22), False)), WPImage.PictureFigure)
        pictureFigure.IsTemplate = True
    End Sub

    ''' <summary>
    ''' Sets the step of the four position and size spin boxes, so one arrow click moves by the
    ''' given amount in the current unit.
    ''' </summary>
    Private Sub SetSkalerarray(skaler As Decimal)
        numPosX.Increment = skaler
        numPosY.Increment = skaler
        numWidth.Increment = skaler
        numHeight.Increment = skaler
    End Sub

    ''' <summary>
    ''' Adjusts the spin-box steps to the unit and then shows the clicked figure's bounds.
    ''' _ElementsIntern stays set while _ShowFigureBounds fills the boxes, so handlers that check it
    ''' skip.
    ''' </summary>
    Private Sub treeElements_Click(sender As Object, e As EventArgs) Handles treeElements.Click
        Try
            _ElementsIntern = True
            Dim figureNode As FigureTreeNode = TryCast(treeElements.SelectedNode, FigureTreeNode)
            If figureNode Is Nothing Then Exit Sub

            ' Millimetres (0) and pixels (3) step by 1, centimetres (1) and inches (2) by 0.1. Any
            ' other index keeps the previous step.
            Select Case cmbUnit.SelectedIndex
                Case 0
                    SetSkalerarray(1D)
                Case 1
                    SetSkalerarray(0.1D)
                Case 2
                    SetSkalerarray(0.1D)
                Case 3
                    SetSkalerarray(1D)
            End Select
            _ShowFigureBounds(figureNode.Figure)
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Applies the spin-box values to the selected figure. If another update is running, the timer
    ''' keeps running and the next tick tries again, because Stop is only reached after the flag
    ''' test.
    ''' </summary>
    Private Sub _NumTimer_Tick(sender As Object, e As EventArgs) Handles _NumTimer.Tick
        If _ElementsIntern = True Then Exit Sub

        _NumTimer.Stop()
        Try
            _ElementsIntern = True
            Dim sCurrFigure As WPImage.FigureItem = PrintPreview.SelectedFigure()
            If sCurrFigure Is Nothing Then Exit Sub

            ' The boxes hold values in the unit chosen in cmbUnit. Every branch converts them to
            ' the figure's pixel coordinates.
            Dim pointPosition As PointF = New PointF(numPosX.Value, numPosY.Value)
            Dim sizeSize As SizeF = New SizeF(numWidth.Value, numHeight.Value)
            Select Case cmbUnit.SelectedIndex
                Case 0
                    pointPosition = CalcMmToPixel(pointPosition)
                    sizeSize = CalcMmToPixel(sizeSize)
                Case 1
                    ' Centimetres are treated as millimetres and then scaled by ten. For example,
                    ' 2.5 cm is converted as 2.5 mm and multiplied by 10, giving the pixel value
                    ' of 25 mm.
                    pointPosition = CalcMmToPixel(pointPosition)
                    pointPosition.X *= 10
                    pointPosition.Y *= 10
                    sizeSize = CalcMmToPixel(sizeSize)
                    sizeSize.Width *= 10
                    sizeSize.Height *= 10
                Case 2
                    ' For inches only the position is rounded to whole pixels; the size keeps its
                    ' fraction.
                    pointPosition = Point.Round(CalcInchToPixel(pointPosition))
                    sizeSize = CalcInchToPixel(sizeSize)
                Case 3
                    pointPosition = Point.Round(pointPosition)
                    sizeSize = Size.Round(sizeSize)
            End Select

            ' _BoundType decides which representation receives the values. Origin sets Dimensions
            ' and Origin, Bounds sets Bounds and OriginOfBounds, and Client sets ClientRectangle
            ' and ClientOrigin.
            Select Case _BoundType
                Case BoundType.Origin
                    sCurrFigure.Dimensions = sizeSize
                    sCurrFigure.Origin = pointPosition
                Case BoundType.Bounds
                    sCurrFigure.Bounds = New RectangleF(pointPosition, sizeSize)
                    sCurrFigure.OriginOfBounds = pointPosition
                Case BoundType.Client
                    sCurrFigure.ClientRectangle = New RectangleF(pointPosition, sizeSize)
                    sCurrFigure.ClientOrigin = pointPosition
            End Select

            ' Update after Invalidate repaints at once instead of waiting for the next paint
            ' message.
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The size-lock button shows a lock image when checked and an unlock image otherwise.
    ''' </summary>
    Private Sub FigureLock_Checked(sender As Object, e As ColorButton.CheckedEventArgs) Handles btnSizeLock.CheckedChanged
        Dim ClickedButton As ColorButton = DirectCast(sender, ColorButton)
        Select Case ClickedButton.Checked
            Case False
                ClickedButton.Image = My.Resources.Unlock12
            Case True
                ClickedButton.Image = My.Resources.Lock12
        End Select
    End Sub

    Private Sub cmbViewStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewStyle.SelectedIndexChanged
        Dim pictureFigure As WPImage.PictureFigure
        Dim sNode As FigureTreeNode = TryCast(treeElements.SelectedNode, FigureTreeNode)
        If sNode Is Nothing Then Exit Sub

        pictureFigure = TryCast(sNode.Figure, WPImage.PictureFigure)
        Dim groupFigure As WPImage.GroupFigure = TryCast(sNode.Figure, WPImage.GroupFigure)
        ' For a group, the view style applies to its primary item when that item is a picture.
        If groupFigure IsNot Nothing Then pictureFigure = TryCast(groupFigure.PrimaryFigureItem, WPImage.PictureFigure)

        ' The picture-only controls are hidden before the _ElementsIntern test, so they are
        ' updated even during programmatic changes.
        If pictureFigure Is Nothing Then
            labImageViewStyle.Visible = False
            labSkaleFactor.Visible = False
            numPictureScale.Visible = False
            Exit Sub
        End If
        ' While the panel is being filled, the combo change must not be written back as the
        ' figure's Flags.
        If _ElementsIntern = True Then Return

        ' Only the Zoom entry, which maps to FrameFlags.Scale, shows the scale-factor label and
        ' spin box.
        Select Case cmbViewStyle.SelectedIndex
            Case 0 'Fit
                pictureFigure.Flags = WPImage.FrameFlags.Fit
                labSkaleFactor.Visible = False
                numPictureScale.Visible = False
            Case 1 'Fill
                pictureFigure.Flags = WPImage.FrameFlags.Fill
                labSkaleFactor.Visible = False
                numPictureScale.Visible = False
            Case 2 'Crop
                pictureFigure.Flags = WPImage.FrameFlags.Crop
                labSkaleFactor.Visible = False
                numPictureScale.Visible = False
            Case 3 'Zoom
                pictureFigure.Flags = WPImage.FrameFlags.Scale
                labSkaleFactor.Visible = True
                numPictureScale.Visible = True
        End Select

        PrintPreview.Invalidate()
        PrintPreview.Update()
    End Sub
    ''' <summary>
    ''' Applies a format preset to the selected figure and then clears the combo, so each choice
    ''' acts once.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        Try
            _ElementsIntern = True
            Dim currFigure As WPImage.FigureItem = PrintPreview.SelectedFigure()
            ' With no figure selected, the combo is reset. The event this raises finds
            ' SelectedIndex already -1 and returns at once.
            If currFigure Is Nothing Then
                If cmbFormat.SelectedIndex <> -1 Then
                    cmbFormat.SelectedIndex = -1
                End If
                Exit Sub
            End If
            ' Here "/" is floating-point division. blnBreite is True for a square or wider figure.
            ' A zero height with a positive width gives Infinity and so True, while 0/0 gives NaN
            ' and so False.
            Dim sclRel As Double = currFigure.Dimensions.Width / currFigure.Dimensions.Height
            Dim sclOrig As Double = 1
            Dim blnBreite = sclRel >= sclOrig
            Dim pointypNorm As PointF
            Dim sizeDimension As SizeF
            ' Entries 0 to 2 size the figure to a page area and also compute a matching origin.
            ' Entries 3 to 12 are fixed photo sizes, given in inches or millimetres and converted
            ' to pixels, and they leave pointypNorm unset.
            Select Case cmbFormat.SelectedIndex
                Case -1
                    Exit Sub
                ' Entry 0 uses the whole base figure, with the origin computed against its
                ' upper-left corner at Point.Empty.
                Case 0
                    sizeDimension = PrintPreview.BaseFigure.Dimensions
                    blnBreite = True
                    pointypNorm = currFigure.CalcOriginToViewPosition(Point.Empty, sizeDimension)
                Case 1
                    Dim baseFigure As WPImage.BaseItem = PrintPreview.BaseFigure
                    ' Entry 1 uses the first base-figure child accepted by IsPrintAreaFigure. If
                    ' there is none, it falls back to the whole base figure as in entry 0.
                    Dim figureIndex As Integer = baseFigure.Figures.FindIndex(AddressOf IsPrintAreaFigure)
                    If figureIndex = -1 Then
                        sizeDimension = PrintPreview.BaseFigure.Dimensions
                        blnBreite = True
                        pointypNorm = currFigure.CalcOriginToViewPosition(Point.Empty, sizeDimension)
                    Else
                        Dim figureItem As WPImage.FigureItem = baseFigure.Figures(figureIndex)
                        sizeDimension = figureItem.Dimensions
                        blnBreite = True
                        pointypNorm = currFigure.CalcOriginToViewPosition(figureItem.UpperLeft, sizeDimension)
                    End If
                Case 2
                    Dim baseFigure As WPImage.BaseItem = PrintPreview.BaseFigure
                    ' Entry 2 does the same with IsBorderlessAreaFigure.
                    Dim figureIndex As Integer = baseFigure.Figures.FindIndex(AddressOf IsBorderlessAreaFigure)
                    If figureIndex = -1 Then
                        sizeDimension = PrintPreview.BaseFigure.Dimensions
                        blnBreite = True
                        pointypNorm = currFigure.CalcOriginToViewPosition(Point.Empty, sizeDimension)
                    Else
                        Dim figureItem As WPImage.FigureItem = baseFigure.Figures(figureIndex)
                        sizeDimension = figureItem.Dimensions
                        blnBreite = True
                        pointypNorm = currFigure.CalcOriginToViewPosition(figureItem.UpperLeft, sizeDimension)
                    End If
                Case 3
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(5, 3.5F)))
                Case 4
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(6, 4)))
                Case 5
                    sizeDimension = Size.Round(CalcMmToPixel(New SizeF(170, 110)))
                Case 6
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(7, 5)))
                Case 7
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(12, 8)))
                Case 8
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(18, 12)))
                Case 9
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(24, 16)))
                Case 10
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(30, 20)))
                Case 11
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(36, 24)))
                Case 12
                    sizeDimension = Size.Round(CalcInchToPixel(New SizeF(40, 28)))
            End Select

            ' Only fixed presets can be turned. For example, a 100×200 figure gives sclRel 0.5 and
            ' blnBreite False, so the 6×4 inch preset is applied as 4×6. Page presets always keep
            ' their own orientation.
            If blnBreite = False Then
                sizeDimension = New SizeF(sizeDimension.Height, sizeDimension.Width)
            End If

            Select Case _BoundType
                Case BoundType.Origin
                    ' Size.Ceiling rounds up, so a fractional pixel size never shrinks the figure.
                    ' The origin is moved only for the page presets that computed one.
                    currFigure.Dimensions = Size.Ceiling(sizeDimension)
                    If cmbFormat.SelectedIndex < 3 Then
                        currFigure.Origin = pointypNorm
                    End If
                Case BoundType.Bounds
                    If cmbFormat.SelectedIndex < 3 Then
                        currFigure.Bounds = New Rectangle(Point.Truncate(currFigure.Bounds.Location), Size.Ceiling(sizeDimension))
                        currFigure.OriginOfBounds = pointypNorm
                    Else
                        ' Fixed presets keep the figure where it was. The current OriginOfBounds
                        ' is saved before resizing and written back afterwards.
                        pointypNorm = currFigure.OriginOfBounds
                        currFigure.Bounds = New Rectangle(Point.Truncate(currFigure.Bounds.Location), Size.Ceiling(sizeDimension))
                        currFigure.OriginOfBounds = pointypNorm
                    End If
                Case BoundType.Client
                    If cmbFormat.SelectedIndex < 3 Then
                        currFigure.ClientRectangle = New RectangleF(currFigure.ClientRectangle.Location, sizeDimension)
                        currFigure.ClientOrigin = pointypNorm
                    Else
                        ' The same save-and-restore keeps ClientOrigin for fixed presets in client
                        ' mode.
                        pointypNorm = currFigure.ClientOrigin
                        currFigure.ClientRectangle = New RectangleF(currFigure.ClientRectangle.Location, sizeDimension)
                        currFigure.ClientOrigin = pointypNorm
                    End If
            End Select
            _ShowFigureBounds(currFigure)
        Finally
            _ElementsIntern = False
        End Try

        PrintPreview.Invalidate()
        PrintPreview.Update()

        ' Resetting the combo lets the same preset be picked again. The change event this raises
        ' runs with _ElementsIntern cleared, reaches Case -1 and exits without altering the
        ' figure. The early Exit Sub paths inside Try skip both the repaint and this reset.
        cmbFormat.SelectedIndex = -1
    End Sub

    Private Sub cmbPrimaryElement_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPrimaryElement.SelectedIndexChanged
        If _ElementsIntern = True Then Exit Sub

        Dim groupFigure As WPImage.GroupFigure
        Dim figureNode As FigureTreeNode = TryCast(treeElements.SelectedNode, FigureTreeNode)
        ' The While loops each run at most once and act as nested If blocks. The work is done only
        ' when the selected node holds a group figure.
        While figureNode IsNot Nothing
            groupFigure = TryCast(figureNode.Figure, WPImage.GroupFigure)
            While groupFigure IsNot Nothing
                ' No selection, a Nothing item or an item whose text is empty clears the primary
                ' item. An item that is not a FigureItem also ends up as Nothing through TryCast.
                If cmbPrimaryElement.SelectedIndex = -1 OrElse cmbPrimaryElement.SelectedItem Is Nothing OrElse cmbPrimaryElement.SelectedItem.ToString.Length = 0 Then
                    groupFigure.PrimaryFigureItem = Nothing
                Else
                    groupFigure.PrimaryFigureItem = TryCast(cmbPrimaryElement.SelectedItem, WPImage.FigureItem)
                End If

                Exit While
            End While

            Exit While
        End While
    End Sub

    Private Sub chkPrintByEmptyElement_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrintByEmptyElement.CheckedChanged
        If _ElementsIntern = True Then Exit Sub

        Dim groupFigure As WPImage.GroupFigure
        Dim figureNode As FigureTreeNode = TryCast(treeElements.SelectedNode, FigureTreeNode)
        While figureNode IsNot Nothing
            groupFigure = TryCast(figureNode.Figure, WPImage.GroupFigure)
            While groupFigure IsNot Nothing
                ' The group takes the checkbox state directly. Nodes that are not groups are
                ' ignored by the single-pass loops.
                groupFigure.PrintByEmptyElement = chkPrintByEmptyElement.Checked
                Exit While
            End While

            Exit While
        End While
    End Sub
    Private Sub trkRotate_Scroll(sender As Object, e As EventArgs) Handles trkRotate.Scroll
        If _ElementsIntern = True Then Exit Sub

        Try
            _ElementsIntern = True
            Dim sCurrFigure As WPImage.PictureFigure = TryCast(PrintPreview.SelectedFigure(), WPImage.PictureFigure)
            If sCurrFigure Is Nothing Then Exit Sub

            ' The track bar counts quarter turns, so a value of 3 sets an angle of 270. Only
            ' picture figures rotate.
            sCurrFigure.Angle = trkRotate.Value * 90
            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub chkRectangleTemplate_CheckedChanged(sender As Object, e As EventArgs) Handles chkRectangleTemplate.CheckedChanged
        ' The delete button follows the checkbox before the _ElementsIntern test, so it stays in
        ' step even when the panel is being filled.
        btnPictureDelete.Enabled = chkRectangleTemplate.Checked
        If _ElementsIntern = True Then Exit Sub
        Dim sCurrFigure As WPImage.PictureFigure = Nothing
        Try
            _ElementsIntern = True
            ' The target is the selected figure when it is a picture. Otherwise it is the primary
            ' item of a selected group, provided that item is a picture.
            sCurrFigure = TryCast(PrintPreview.SelectedFigure(), WPImage.PictureFigure)
            If sCurrFigure Is Nothing Then
                Dim currFigure = PrintPreview.SelectedFigure()
                If currFigure IsNot Nothing Then
                    Dim selFigure = PrintPreview.SelectedFigure()
                    Dim groupFigure As WPImage.GroupFigure = TryCast(selFigure.Self, WPImage.GroupFigure)
                    If groupFigure IsNot Nothing Then
                        sCurrFigure = TryCast(DirectCast(selFigure.Self, WPImage.GroupFigure).PrimaryFigureItem, WPImage.PictureFigure)
                    End If
                End If
            End If
            If sCurrFigure Is Nothing Then Exit Sub

            sCurrFigure.IsTemplate = chkRectangleTemplate.Checked

        Finally
            _ElementsIntern = False
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same picture lookup as the template checkbox, with a single-pass While loop in
    ''' place of nested If blocks.
    ''' </summary>
    Private Sub btnRectangleDelete_Click(sender As Object, e As EventArgs) Handles btnPictureDelete.Click
        Dim sCurrFigure As WPImage.PictureFigure = TryCast(PrintPreview.SelectedFigure(), WPImage.PictureFigure)
        While sCurrFigure Is Nothing
            Dim currFigure = PrintPreview.SelectedFigure()
            If currFigure Is Nothing Then Exit While
            Dim selFigure = PrintPreview.SelectedFigure()
            Dim groupFigure As WPImage.GroupFigure = TryCast(selFigure.Self, WPImage.GroupFigure)
            If groupFigure IsNot Nothing Then
                sCurrFigure = TryCast(DirectCast(selFigure.Self, WPImage.GroupFigure).PrimaryFigureItem, WPImage.PictureFigure)
            End If
            Exit While
        End While
        If sCurrFigure Is Nothing Then Exit Sub

        ' Only the image is removed; the picture figure itself stays in the document.
        sCurrFigure.Picture = Nothing
        PrintPreview.Invalidate()
        PrintPreview.Update()
    End Sub

End Class
