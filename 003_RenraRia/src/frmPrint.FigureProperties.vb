' Puts image files into the picture figures of a print layout and carries edits from the property
' controls onto the figure that is selected in the print preview. AddPictureToTemplate fills one
' given template, a template inside a group, or all template pictures in turn. It clones pages
' when there are too few slots, adds any files left over as new pictures, and reports files that
' fail to load in a dialog. The property handlers share the _ElementsIntern flag: each one sets it
' while it writes, and returns at once when it finds it set, so a change made by code is not
' applied back to the figure. Width, height and position edits restart _NumTimer. Most handlers
' end by invalidating and updating PrintPreview so the change is repainted.
Imports WPLs = RenraRia.Localization
Imports System.Text
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports RenraRia
Imports System.Threading
Imports IxteRio.BusinessObjects

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements WPLs.ILocalizationResource

    ''' <summary>
    ''' Passes the list on as an array with no template, so the single-template shortcuts are
    ''' skipped and placement starts with the template pictures of all pages.
    ''' </summary>
    Public Function AddPictureToTemplate(ByVal Files As List(Of RenraRia.File.FileInfo)) As Boolean

        Return Me.AddPictureToTemplate(Files.ToArray)

    End Function

    ''' <summary>
    ''' Returns False when Files is Nothing or when some file could not be loaded, and True
    ''' otherwise, including when the loop skips files whose type is not accepted.
    ''' </summary>
    Public Function AddPictureToTemplate(ByVal Files As RenraRia.File.FileInfo(), Optional ByVal TemplateImage As WPImage.FigureItem = Nothing) As Boolean

        Dim Errors As New StringBuilder()
        Dim TemplateFigures As WPImage.FigureItem()
        Dim f As Integer
        Dim Templates As List(Of WPImage.FigureItem)
        Dim x As Integer
        Dim NewIndex As Integer, Count As Integer, AddedCount As Integer
        Dim Added As Boolean
        Dim NLength As Integer
        Dim AddList As RenraRia.File.FileInfo()

        If Files Is Nothing Then Return False
        Try
            ' BeginUpdate is matched by EndUpdate in the Finally block, so every exit from this
            ' Try, including Exit Try and GoTo, closes the update and hides the progress bar.
            Me.PrintPreview.BeginUpdate()
            Me.SetWaitCursor(True)
            staProgress.Minimum = 0
            staProgress.Maximum = Files.Length
            staProgress.Step = 1
            staProgress.Visible = True

            ' Shortcut for one file and a picture that is selected or marked as a template: the
            ' picture's image is replaced in place. A load failure is swallowed here, so it never
            ' reaches the error dialog.
            If Files.Length = 1 Then
                If TypeOf TemplateImage Is WPImage.PictureFigure Then
                    If TemplateImage.Selected OrElse TemplateImage.IsTemplate Then
                        Dim Picture As WPImage.PictureFigure
                        Picture = TemplateImage
                        Try
                            Me.staProgress.PerformStep()
                            Picture.ImageFile = Files(0).FullName
                        Catch

                        End Try
                        Picture = Nothing
                        ' Leaving here skips SelectLastFigure, so the current selection is kept.
                        Exit Try
                    End If
                End If
            End If

            ' Shortcut for one file and a template group: the file goes into the first picture
            ' among the group's templates. If the group holds no picture, Added stays False and
            ' the general template search below runs.
            If Files.Length = 1 Then
                If TypeOf TemplateImage Is WPImage.GroupFigure Then
                    If TemplateImage.IsTemplate Then
                        Added = False
                        Dim Group As WPImage.GroupFigure
                        Group = TemplateImage
                        TemplateFigures = Group.FindTemplates
                        For f = 0 To TemplateFigures.GetUpperBound(0)
                            If TypeOf TemplateFigures(f) Is WPImage.PictureFigure Then
                                Me.staProgress.PerformStep()
                                CType(TemplateFigures(f), WPImage.PictureFigure).ImageFile = Files(0).FullName
                                Added = True
                                Exit For
                            End If
                        Next
                        Group = Nothing
                        If Added Then Exit Try
                    End If
                End If
            End If

            ' General case. The first picture among all template figures becomes the start slot;
            ' when none is found, a TemplateImage passed in is kept and looked up instead.
            Templates = Me.GetAllTemplateFigures
            If Templates.Count <> 0 Then
                For f = 0 To Templates.Count - 1
                    If TypeOf Templates(f) Is WPImage.PictureFigure Then
                        TemplateImage = Templates(f)
                        Exit For
                    End If
                Next
                If Not TemplateImage Is Nothing Then
                    NewIndex = Templates.IndexOf(TemplateImage)
                    ' A start figure that is not in the list falls back to slot 0.
                    If NewIndex = -1 Then NewIndex = 0

                    ' NLength is taken once, so only the pages that existed before this call are
                    ' cloned, in order, as often as needed. Example: one page with 2 templates,
                    ' start 0 and 5 files: cloning page 0 gives 4 slots, still short, then again
                    ' gives 6, and the loop stops.
                    NLength = Me._Pages.Count - 1
                    Do While Templates.Count - NewIndex < Files.Length
                        For n = 0 To NLength
                            Me._Pages.Add(Me._Pages(n).Clone)
                            Me.tscPage.Items.Add(Me._Pages.Count.ToString)
                            If Me.tsbNextPage.Enabled = False Then Me.tsbNextPage.Enabled = True
                            Me.RefreshElementsItems()
                            Templates = Me.GetAllTemplateFigures
                            ' The template list is read again after each clone, so the check
                            ' counts the new page's templates as well.
                            If Templates.Count - NewIndex >= Files.Length Then Exit Do
                        Next
                    Loop

                    ' Count is the number of template slots visited and AddedCount the number of
                    ' files placed. Visiting stops once every slot has been seen, so no slot gets
                    ' two files in one call.
                    Count = 0 : AddedCount = 0
                    For n = 0 To Files.GetUpperBound(0)
                        Do
                            Try
                                ' A picture slot takes the current file and moves to the next
                                ' file. Any other slot is passed over with the same file, in the
                                ' Do loop below.
                                If TypeOf Templates(NewIndex) Is WPImage.PictureFigure Then
                                    Dim NewWPImage As WPImage.PictureFigure
                                    NewWPImage = Templates(NewIndex)
                                    Me.staProgress.PerformStep()
                                    NewWPImage.ImageFile = Files(n).FullName
                                    AddedCount += 1
                                    Count += 1
                                    If Count >= Templates.Count Then Exit For
                                    Continue For
                                End If
                            Finally
                                ' Finally runs on Continue For and Exit For as well, so the index
                                ' always moves on. It wraps to 0, which lets slots before the
                                ' start index be filled after those at the end.
                                NewIndex += 1
                                If NewIndex >= Templates.Count Then NewIndex = 0
                            End Try
                            Count += 1
                            If Count >= Templates.Count Then Exit For
                        Loop
                    Next

                    ' When every file found a slot, no new pictures are created.
                    If AddedCount >= Files.Length Then GoTo SelectLastFigure

                    ' The bound Files.GetUpperBound(0) - AddedCount gives exactly Files.Length -
                    ' AddedCount elements. Example: 5 files with 3 placed copies files 3 and 4
                    ' into a 2-element array.
                    ReDim AddList(Files.GetUpperBound(0) - AddedCount)
                    If AddList.Length <= 0 Then GoTo SelectLastFigure
                    Array.Copy(Files, AddedCount, AddList, 0, AddList.Length)
                    Files = AddList
                End If
            End If

            ' --- Bilder Hinzufügen
            For x = 0 To Files.GetUpperBound(0)
                ' Files with a type that is not accepted are skipped silently and do not advance
                ' the progress bar.
                If RenraRia.Picture.Picture.TestFileType(Files(x).Name) = False Then Continue For
                Me.staProgress.PerformStep()
                Dim Picture As RenraRia.Picture.Picture
                Picture = New RenraRia.Picture.Picture(Files(x), False, False)
                ' A type below JPEG (the first picture type) counts as a failed load. The file name and each of its
                ' errors are collected, and the picture is disposed instead of added.
                If Picture.ImageType < RenraRia.Picture.Type.JPEG Then
                    Errors.AppendLine(Files(x).Name)
                    Dim mErrors As ErrorContainer
                    mErrors = Picture.Error
                    For fi = 0 To mErrors.Count - 1
                        Dim SingleError As ErrorSingle
                        Dim sError As String
                        SingleError = mErrors(fi)
                        Try
                            ' Cause may fail to convert to text. ToString is tried first, then
                            ' CStr, and if both throw the cause part is left empty.
                            sError = "(" & SingleError.Cause.ToString & ")"
                        Catch ex As Exception
                            Try
                                sError = "(" & CStr(SingleError.Cause) & ")"
                            Catch ex2 As Exception
                                sError = ""
                            End Try
                        End Try
                        Errors.AppendLine("#Fehler" & SingleError.Number.ToString("Y") & ": " & SingleError.Description & " (#Fehler-Ursache: " & SingleError.Creator & sError)
                        SingleError = Nothing
                    Next
                    mErrors = Nothing
                    Picture.Dispose()
                    Continue For
                End If
                AddPicture(Picture)
            Next

SelectLastFigure:
            ' Selects the figure last in PrintPreview.Figures. Every path that places or adds
            ' pictures ends here; only the two single-file shortcuts do not.
            Me.PrintPreview.SelectFigure(Me.PrintPreview.Figures(Me.PrintPreview.Figures.Count - 1), True)

        Finally
            Me.staProgress.Visible = False
            Me.SetWaitCursor(False)
            Me.PrintPreview.EndUpdate(True)
            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        End Try
        ' The error dialog is shown only after the preview has been repainted, and it offers a
        ' clipboard button for the collected text.
        If Errors.Length <> 0 Then
            Dim frmErrors As New frmInfo
            Try
                frmErrors.ClipBoard.Visible = True
                frmErrors.ThreadSaveAppend(Errors.ToString)
                frmErrors.ShowDialog(Me)
                Return False
            Finally
                If Not frmErrors Is Nothing Then frmErrors.Dispose()
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Handles both size boxes. When btnSizeLock is checked, the other box is recomputed to keep
    ''' the aspect ratio. For a picture with a loaded image the ratio is the image's pixel ratio;
    ''' otherwise it is the figure's own dimensions.
    ''' </summary>
    Private Sub numSize_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numWidth.ValueChanged, numHeight.ValueChanged
        ' Set while code writes the boxes, including the write below, so the counterpart's
        ' ValueChanged returns here and does not recompute back.
        If Me._ElementsIntern = True Then Return
        Dim GroupFigure As FigureTreeNode
        Dim Figure As WPImage.FigureItem
        Dim NewValue As Double
        Dim FigureIntern As Boolean

        GroupFigure = TryCast(Me.treeElements.SelectedNode, FigureTreeNode)
        If GroupFigure Is Nothing Then Return
        Figure = GroupFigure.Figure

        Me._NumTimer.Stop()
        ' Always False at this point because of the early return, so the Finally block clears the
        ' flag.
        FigureIntern = Me._ElementsIntern
        Try
            Me._ElementsIntern = True
            If Me.btnSizeLock.Checked = True Then
                Dim Picture As WPImage.PictureFigure
                Picture = TryCast(Figure, WPImage.PictureFigure)
                If Not Picture Is Nothing Then
                    If Picture.Image Is Nothing Then
                        NewValue = (Figure.Dimensions.Width / Figure.Dimensions.Height)
                    Else
                        ' Example: a 400 x 300 image gives a ratio of 1.333, so a width of 80 sets
                        ' the height to 60, and a height of 60 sets the width back to 80.
                        NewValue = (CDbl(Picture.Image.Width) / CDbl(Picture.Image.Height))
                    End If
                    Picture = Nothing
                Else
                    NewValue = (Figure.Dimensions.Width / Figure.Dimensions.Height)
                End If
                If sender Is numWidth Then
                    ' A zero height can give an infinite or NaN result, which Convert.ToDecimal
                    ' rejects. The other box is then set to 0 instead.
                    Try
                        Me.numHeight.Value = System.Convert.ToDecimal(Me.numWidth.Value / NewValue)
                    Catch
                        Me.numHeight.Value = 0
                    End Try
                ElseIf sender Is numHeight Then
                    Try
                        Me.numWidth.Value = System.Convert.ToDecimal(Me.numHeight.Value * NewValue)
                    Catch
                        Me.numWidth.Value = 0
                    End Try
                End If
            End If
        Finally
            Me._ElementsIntern = FigureIntern
        End Try
        ' Restarted after every edit, so its interval is counted from the last change to either
        ' box.
        Me._NumTimer.Start()
    End Sub

    ''' <summary>
    ''' Only changes made by the user restart the timer; changes made by code while _ElementsIntern
    ''' is set are ignored.
    ''' </summary>
    Private Sub numPos_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numPosY.ValueChanged, numPosX.ValueChanged
        If Me._ElementsIntern = False Then
            Me._NumTimer.Stop()
            Me._NumTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Applies the check state to every selected tree node that holds a figure, so a multiple
    ''' selection is changed in one step. Exit Sub still runs the Finally block, which clears the
    ''' flag.
    ''' </summary>
    Private Sub chkReadOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkReadOnly.CheckedChanged
        If Me._ElementsIntern = True Then Return

        Try
            Me._ElementsIntern = True
            Dim FItems() As TreeNode
            Dim GroupFigure As FigureTreeNode
            Dim n As Integer

            FItems = Me.treeElements.SelectedNodes
            For n = 0 To FItems.GetUpperBound(0)
                GroupFigure = TryCast(FItems(n), FigureTreeNode)
                If Not GroupFigure Is Nothing Then
                    GroupFigure.Figure.ReadOnly = Me.chkReadOnly.Checked
                End If
            Next
            Exit Sub
        Finally
            Me._ElementsIntern = False
        End Try


    End Sub

    ''' <summary>
    ''' Takes effect only when the preview's selected figure is a rectangle figure with pen
    ''' properties. Update is called after the color is set, before the repaint.
    ''' </summary>
    Private Sub cmbForeColor_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbForeColor.SelectionChangeCommitted
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            With Figure.PenProperties
                .ForeColor = Me.cmbForeColor.CurrentColor
                .Update()
            End With

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the fore color handler, for the back color of the pen.
    ''' </summary>
    Private Sub cmbBackColor_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbBackColor.SelectionChangeCommitted
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            With Figure.PenProperties
                .BackColor = Me.cmbBackColor.CurrentColor
                .Update()
            End With

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The numeric value is converted to world units according to the unit box. Then the figure's
    ''' pen is scaled by the preview zoom factor on both axes before the properties are updated.
    ''' </summary>
    Private Sub numRectangleThickness_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numRectanlgeThickness.ValueChanged
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            With Figure.PenProperties
                Select Case Me.cmbUnit.SelectedIndex
                    Case 0
                        .Width = GetWorldPointFromMicrometer(Me.numRectanlgeThickness.Value)
                    Case 1
                        ' Unit index 1 multiplies the value by 10 before the micrometer
                        ' conversion, so 5 is passed on as 50.
                        .Width = GetWorldPointFromMicrometer(Me.numRectanlgeThickness.Value * 10)
                    Case 2
                        .Width = GetWorldPointFromMillimeter(Me.numRectanlgeThickness.Value)
                    Case 3
                        .Width = CInt(Me.numRectanlgeThickness.Validate)
                End Select
                With Figure.Pen
                    .ScaleTransform(Me.PrintPreview.GetZoomFactor, Me.PrintPreview.GetZoomFactor)
                End With
                .Update()
                Me.PrintPreview.Invalidate()
                Me.PrintPreview.Update()
            End With
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The visibility of the hatch and gradient controls is updated before the _ElementsIntern
    ''' check, so it follows the list even when the list is filled by code. A hatch brush shows only
    ''' the hatch controls, a linear gradient shows only the gradient controls, and any other type
    ''' shows neither.
    ''' </summary>
    Private Sub cmbRectangleFrameType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRectangleFrameType.SelectedIndexChanged
        If Me.cmbRectangleFrameType.SelectedItem Is Nothing Then Exit Sub
        ' The list entries must be names of BrushType members, because the selected item is parsed
        ' by its text.
        Select Case CType([Enum].Parse(GetType(WPImage.PenSerializeable.BrushType), Me.cmbRectangleFrameType.SelectedItem), WPImage.PenSerializeable.BrushType)
            Case WPImage.PenSerializeable.BrushType.None
                Me.cmbGradientType.Visible = False
                Me.labVerlauf.Visible = False
                Me.cmbHatchType.Visible = False
                Me.labSchraffur.Visible = False
            Case WPImage.PenSerializeable.BrushType.SolidBrush
                Me.cmbGradientType.Visible = False
                Me.labVerlauf.Visible = False
                Me.cmbHatchType.Visible = False
                Me.labSchraffur.Visible = False
            Case WPImage.PenSerializeable.BrushType.HatchBrush
                Me.cmbGradientType.Visible = False
                Me.labVerlauf.Visible = False
                Me.cmbHatchType.Visible = True
                Me.labSchraffur.Visible = True
            Case WPImage.PenSerializeable.BrushType.LinearGradientBrush
                Me.cmbGradientType.Visible = True
                Me.labVerlauf.Visible = True
                Me.cmbHatchType.Visible = False
                Me.labSchraffur.Visible = False
            Case Else
                Me.cmbGradientType.Visible = False
                Me.labVerlauf.Visible = False
                Me.cmbHatchType.Visible = False
                Me.labSchraffur.Visible = False
        End Select

        ' Only from here on is the brush type written to the selected rectangle figure's pen.
        If Me._ElementsIntern = True Then Return
        Try
            Me._ElementsIntern = True
            If Me.cmbRectangleFrameType.SelectedIndex = -1 Then Exit Sub
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            With Figure.PenProperties
                .Type = CType([Enum].Parse(GetType(WPImage.PenSerializeable.BrushType), Me.cmbRectangleFrameType.SelectedItem), WPImage.PenSerializeable.BrushType)
                .Update()
            End With

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The hatch list entries are parsed by name as HatchStyle members and stored on the pen.
    ''' </summary>
    Private Sub cmbHatchType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbHatchType.SelectedIndexChanged
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            If Me.cmbHatchType.SelectedIndex = -1 Then Exit Sub
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            With Figure.PenProperties
                .HatchStyle = [Enum].Parse(GetType(Drawing2D.HatchStyle), Me.cmbHatchType.SelectedItem)
                .Update()
            End With

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The gradient list entries are parsed as RectangleFrameType names and set as the figure's
    ''' FrameType, not on the pen. Pen properties must still be present for the change to apply.
    ''' </summary>
    Private Sub cmbGradientType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbGradientType.SelectedIndexChanged
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            If Me.cmbGradientType.SelectedIndex = -1 Then Exit Sub
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            Figure.FrameType = [Enum].Parse(GetType(WPImage.RectangleFigure.RectangleFrameType), Me.cmbGradientType.SelectedItem)

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The fill color goes to the figure itself. As in the other handlers, the change is skipped
    ''' when the figure has no pen properties.
    ''' </summary>
    Private Sub cmbFillColor_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFillColor.SelectionChangeCommitted
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            If Me.cmbFillColor.SelectedIndex = -1 Then Exit Sub
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub

            If Figure.PenProperties Is Nothing Then Exit Sub
            Figure.FillColor = Me.cmbFillColor.CurrentColor

            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Both track bars are handled here, but the value is always read from trkRectangleRotate.
    ''' </summary>
    Private Sub trkRotate_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles trkRotate.ValueChanged, trkRectangleRotate.ValueChanged
        If Me._ElementsIntern = True Then Exit Sub
        Try
            Me._ElementsIntern = True
            Dim Figure As WPImage.RectangleFigure
            Figure = TryCast(Me.PrintPreview.SelectedFigure, WPImage.RectangleFigure)
            If Figure Is Nothing Then Exit Sub
            ' Each step of the track bar adds 90 to Angle, so a value of 2 gives 180.
            Figure.Angle = Me.trkRectangleRotate.Value * 90
            Me.PrintPreview.Invalidate()
            Me.PrintPreview.Update()
        Finally
            Me._ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The nine buttons form a grid of origin positions for the preview.
    ''' </summary>
    Private Sub radOriginAlignment_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radOL.CheckedChanged, radOM.CheckedChanged, radOR.CheckedChanged, radML.CheckedChanged, radMM.CheckedChanged, radMR.CheckedChanged, radUL.CheckedChanged, radUM.CheckedChanged, radUR.CheckedChanged
        ' Select Case True takes the first checked button in this order, so the origin follows
        ' whichever button is currently checked.
        Select Case True
            Case Me.radOL.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.TopLeft
            Case Me.radOM.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.TopCenter
            Case Me.radOR.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.TopRight
            Case Me.radML.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.MiddleLeft
            Case Me.radMM.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.MiddleCenter
            Case Me.radMR.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.MiddleRight
            Case Me.radUL.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.BottomLeft
            Case Me.radUM.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.BottomCenter
            Case Me.radUR.Checked
                Me.PrintPreview.OriginPosition = ContentAlignment.BottomRight
        End Select
        ' A switch raises CheckedChanged on both the cleared and the newly checked button; only
        ' the checked one redraws the bounds, so they are shown once per switch.
        If CType(sender, RadioButton).Checked Then
            _ShowFigureBounds(Me.PrintPreview.SelectedFigure)
        End If
    End Sub

End Class
