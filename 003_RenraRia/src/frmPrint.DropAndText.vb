Option Strict On
Option Explicit On
Imports System.Text
Imports WPImage
Imports RenraRia.Picture

Partial Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Grafik bearbeiten"

#Region "Drag and Drop"

    ''' <summary>
    ''' Dropped files first fill picture templates: a template under the drop point, or all
    ''' templates from the drop point onward, with pages cloned as needed. Files left over are added
    ''' as new picture figures at the drop point.
    ''' </summary>
    Private Sub PrintPreview_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles PrintPreview.DragDrop
        Dim Files() As String = RenraRia.Dialog.Routinen.DragDrop.DragFiles(e)
        ' The drop effect is never changed from None in this handler.
        Dim Effect As DragDropEffects = DragDropEffects.None

        Dim ErrorText As New StringBuilder
        Dim TemplateFigure As FigureItem
        Dim pc As Point
        Try
            PrintPreview.BeginUpdate()

            Me.SetWaitCursor(True)

            staProgress.Minimum = 0
            ' The progress bar counts one step per file.
            staProgress.Maximum = Files.Length
            staProgress.Step = 1
            staProgress.Visible = True

            ' The drop position arrives in screen coordinates and is converted to preview client
            ' coordinates.
            pc = PrintPreview.PointToClient(New Point(e.X, e.Y))

            ' A selected figure under the point is preferred; otherwise a template figure there is
            ' used. The Do loop runs at most once because of Exit Do, so it acts as an If.
            TemplateFigure = PrintPreview.GetAnySelectedFigureAtPointOfView(pc)
            Do While TemplateFigure Is Nothing
                TemplateFigure = PrintPreview.GetTemplateFigureAtPointOfView(pc)
                Exit Do
            Loop
            If Files.Length = 1 Then
                ' A single file dropped on a selected or template picture replaces that picture's
                ' image. Exit Try skips the new-figure code and the final selection, but the
                ' Finally still runs.
                If TypeOf TemplateFigure Is PictureFigure Then
                    If TemplateFigure.Selected OrElse TemplateFigure.IsTemplate Then
                        With DirectCast(TemplateFigure, PictureFigure)
                            Try
                                staProgress.PerformStep()
                                ' Errors while loading the image into the picture are ignored.
                                .ImageFile = Files(0)
                            Catch
                            End Try
                        End With
                        Exit Try
                    End If
                End If
            End If
            If Files.Length = 1 Then
                If TypeOf TemplateFigure Is GroupFigure Then
                    ' A single file dropped on a template group goes into the group's first
                    ' picture template. If the group has none, the method falls through to the
                    ' code below.
                    If TemplateFigure.IsTemplate Then
                        Dim Found As Boolean = False
                        With DirectCast(TemplateFigure, GroupFigure)
                            Dim Templates() As FigureItem = .FindTemplates()
                            For n As Integer = 0 To Templates.GetUpperBound(0)
                                If TypeOf Templates(n) Is PictureFigure Then
                                    staProgress.PerformStep()
                                    DirectCast(Templates(n), PictureFigure).ImageFile = Files(0)
                                    Found = True
                                    Exit For
                                End If
                            Next n
                        End With
                        If Found Then
                            Exit Try
                        End If
                    End If
                End If
            End If
            If TemplateFigure IsNot Nothing Then
                ' For several files, the run starts at the dropped-on template's position in the
                ' list of all templates, or at 0 if that figure is not a template.
                Dim TemplateFigures As List(Of FigureItem) = GetAllTemplateFigures()
                If TemplateFigures.Count <> 0 Then
                    Dim TemplateFigureStart As Integer = TemplateFigures.IndexOf(TemplateFigure)
                    If TemplateFigureStart = -1 Then
                        TemplateFigureStart = 0
                    End If

                    Dim PageCount As Integer = _Pages.Count - 1
                    ' The original pages 0 to PageCount are cloned in order until there are enough
                    ' templates from the start point. Example: 2 pages with 3 templates each,
                    ' start at 4, 5 files: 6 - 4 = 2 is too few, so page 1 is cloned, giving 9 - 4
                    ' = 5, and the loop stops.
                    Do While TemplateFigures.Count - TemplateFigureStart < Files.Length
                        For n As Integer = 0 To PageCount
                            _Pages.Add(_Pages(n).Clone())
                            tscPage.Items.Add(_Pages.Count.ToString())
                            If tsbNextPage.Enabled = False Then
                                tsbNextPage.Enabled = True
                            End If
                            RefreshElementsItems()

                            ' Templates are collected again after each clone so the new page's
                            ' templates are counted.
                            TemplateFigures = GetAllTemplateFigures()
                            If TemplateFigures.Count - TemplateFigureStart >= Files.Length Then
                                Exit For
                            End If
                        Next n
                    Loop

                    ' Each file walks the templates and wraps at the end. A picture template takes
                    ' the file and the loop moves to the next file; other templates are skipped.
                    ' The Finally advances the index even on Continue For or Exit For. FilesNext
                    ' counts visited templates, so one full lap ends the distribution.
                    Dim FilesNext As Integer = 0
                    Dim NewFiles As Integer = 0
                    For n As Integer = 0 To Files.GetUpperBound(0)
                        Do
                            Try
                                If TypeOf TemplateFigures(TemplateFigureStart) Is PictureFigure Then
                                    With CType(TemplateFigures(TemplateFigureStart), PictureFigure)
                                        staProgress.PerformStep()
                                        .ImageFile = Files(n)
                                        NewFiles += 1
                                        FilesNext += 1
                                        If FilesNext >= TemplateFigures.Count Then
                                            Exit For
                                        End If
                                    End With
                                    Continue For
                                End If
                            Finally
                                TemplateFigureStart += 1
                                If TemplateFigureStart >= TemplateFigures.Count Then
                                    TemplateFigureStart = 0
                                End If
                            End Try

                            FilesNext += 1
                            If FilesNext >= TemplateFigures.Count Then
                                Exit For
                            End If
                        Loop
                    Next n

                    ' Files that found no template are kept for the code below. Example: 5 files
                    ' with 3 placed gives NewArray(4 - 3), which holds 2 items, Files(3) and
                    ' Files(4). When every file was placed, the code jumps to the final selection.
                    If NewFiles < Files.Length Then
                        Dim NewArray(Files.GetUpperBound(0) - NewFiles) As String
                        If NewArray.Length > 0 Then
                            Array.Copy(Files, NewFiles, NewArray, 0, NewArray.Length)
                            Files = NewArray
                        Else
                            GoTo _SelectFigure
                        End If
                    Else
                        GoTo _SelectFigure
                    End If
                End If
            End If

            For n As Integer = 0 To Files.GetUpperBound(0)
                ' Files that fail the type test are skipped without an error entry.
                If RenraRia.Picture.Picture.TestFileType(Files(n)) = False Then
                    Continue For
                End If

                staProgress.PerformStep()
                Dim Img As New RenraRia.Picture.Picture(Files(n), False, False)
                Select Case Img.ImageType
                    ' When a file cannot be loaded, its path and each error entry are collected
                    ' for the report dialog, and the image is disposed.
                    Case RenraRia.Picture.Type.[Nothing]
                        ErrorText.AppendLine(Files(n))
                        With Img.Error
                            For n2 As Integer = 0 To .Count - 1
                                With .Item(n2)
                                    Dim Text As String
                                    Try
                                        ' The cause is formatted with ToString first, then CStr;
                                        ' if both fail, it is left out.
                                        Text = "(" & .Cause.ToString & ")"
                                    Catch ex As Exception
                                        Try
                                            Text = "(" & CStr(.Cause) & ")"
                                        Catch ex2 As Exception
                                            Text = ""
                                        End Try
                                    End Try
                                    ErrorText.AppendLine("(" & .Number.ToString("") & ")" & .Description & "(" & .Creator & Text)
                                End With
                            Next n2
                        End With

                        Img.Dispose()
                    Case Else
                        ' AddPicture appends the figure, so the last figure in the list is the new
                        ' one and is moved to the drop point in image coordinates.
                        AddPicture(Img)
                        Dim Position As New Point(e.X, e.Y)
                        Position = PrintPreview.PointToImage(PrintPreview.PointToClient(Position))
                        PrintPreview.Figures(PrintPreview.Figures.Count - 1).Origin = Position
                End Select
            Next n

_SelectFigure:
            ' The last figure in the list is selected, whether it is a new figure or the last one
            ' after template filling.
            PrintPreview.SelectFigure(PrintPreview.Figures(PrintPreview.Figures.Count - 1), True)

        Finally
            ' The progress bar, cursor and preview update are always restored, including after
            ' Exit Try.
            staProgress.Visible = False

            Me.SetWaitCursor(False)

            PrintPreview.EndUpdate(True)
            PrintPreview.Invalidate()
            PrintPreview.Update()
        End Try
        ' The error report is shown after the Finally, so the preview has already been redrawn.
        If ErrorText.Length <> 0 Then
            Using InfoDlg As New frmInfo
                InfoDlg.ClipBoard.Visible = True
                InfoDlg.ThreadSaveAppend(ErrorText.ToString())
                InfoDlg.ShowDialog(Me)
            End Using
        End If

        e.Effect = Effect
    End Sub

#End Region

#End Region

#Region "Toolstrip"

    Private Sub tsbPrevPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPrevPage.Click
        ' Page is 1-based while _CurrentPage is 0-based, so _CurrentPage is the previous page's
        ' number. For example, index 2 sets Page to 2, which is index 1.
        Page = _CurrentPage
    End Sub

    Private Sub tsbNextPage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbNextPage.Click
        ' Adding 2 gives the next page's 1-based number; the Page setter clamps values past the
        ' end.
        Page = _CurrentPage + 2
    End Sub

    Private Sub tsbPageAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPageAdd.Click
        PageAdd()
    End Sub

    Private Sub tsbPageDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPageDelete.Click
        ' With nothing selected this passes 0, which PageDelete rejects.
        PageDelete(tscPage.SelectedIndex + 1)
    End Sub

    Private Sub tscPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tscPage.SelectedIndexChanged
        ' Button state follows the selection. For example, with 4 items and index 3, Prev is on
        ' and Next is off; with one item, both are off.
        Select Case tscPage.SelectedIndex
            Case -1
                tsbPageDelete.Enabled = False
                If tscPage.Items.Count > 0 Then
                    tsbNextPage.Enabled = True
                Else
                    tsbNextPage.Enabled = False
                End If
                tsbPrevPage.Enabled = False
            Case Else
                If tscPage.Items.Count <= 1 Then
                    tsbNextPage.Enabled = False
                    tsbPrevPage.Enabled = False
                Else
                    Select Case tscPage.SelectedIndex
                        Case Is < 1
                            tsbPrevPage.Enabled = False
                            tsbNextPage.Enabled = True
                        Case tscPage.Items.Count - 1
                            tsbPrevPage.Enabled = True
                            tsbNextPage.Enabled = False
                        Case Else
                            tsbPrevPage.Enabled = True
                            tsbNextPage.Enabled = True
                    End Select
                End If
                tsbPageDelete.Enabled = True
        End Select

        ' When the index was set by code, only the buttons are updated. A user choice switches the
        ' page.
        If _ElementsIntern Then
            Exit Sub
        End If
        Try
            _ElementsIntern = True

            Page = tscPage.SelectedIndex + 1
        Finally
            _ElementsIntern = False
        End Try
    End Sub

#End Region

#Region "Elemente"

    Private Sub btnFigureEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFigureEdit.Click
        If treeElements.SelectedNode Is Nothing Then
            ' With no node selected, the Edit button disables itself instead of starting an edit.
            btnFigureEdit.Enabled = False
        Else
            treeElements.Focus()
            treeElements.SelectedNode.BeginEdit()
        End If
    End Sub

#End Region

#Region "Text"


    Private Sub btnTextSetVariable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTextSetVariable.Click
        ' The Static list is built on the first click and reused for the form's lifetime. Each
        ' entry has the form "label: %token%".
        Static Variables As String() =
        {
            _Resources(18) & ": %Name%",
            _Resources(19) & ": %FileName%",
            _Resources(20) & ": %FilePath%",
            _Resources(21) & ": %FileDirectoryName%",
            _Resources(22) & ": %FileLength%",
            _Resources(23) & ": %ImageSize%",
            _Resources(24) & ": %Resolution%",
            _Resources(25) & ": %EXIF-Camera%",
            _Resources(26) & ": %EXIF-Make%",
            _Resources(27) & ": %EXIF-Model%",
            _Resources(28) & ": %EXIF-SerialNumber%",
            _Resources(29) & ": %EXIF-Software%",
            _Resources(30) & ": %EXIF-Exposure%",
            _Resources(31) & ": %EXIF-Aperture%",
            _Resources(32) & ": %EXIF-ISO%",
            _Resources(33) & ": %EXIF-Flash%",
            _Resources(34) & ": %EXIF-Focallength%",
            _Resources(35) & ": %EXIF-Artist%",
            _Resources(36) & ": %EXIF-Copyright%",
            _Resources(37) & ": %EXIF-Date%",
            _Resources(38) & ": %EXIF-Author%",
            _Resources(39) & ": %EXIF-Description%",
            _Resources(40) & ": %EXIF-Text%",
            _Resources(41) & ": %EXIF-Lon-Long%",
            _Resources(42) & ": %EXIF-Lon-Short%",
            _Resources(43) & ": %EXIF-Lat-Long%",
            _Resources(44) & ": %EXIF-Lat-Short%",
            _Resources(45) & ": %EXIF-Altitude%",
            _Resources(46) & ": %BitsPerSample%",
            _Resources(47) & ": %ColorDomain%",
            _Resources(48) & ": %ColorModel%",
            _Resources(49) & ": %ColorType%",
            _Resources(50) & ": %ColorChannels%",
            _Resources(51) & ": %SamplesPerPixel%",
            String.Format(_Resources(52), _Resources(15), _Resources(16)),
            String.Format(_Resources(53), _Resources(15), _Resources(16)),
            String.Format(_Resources(54), _Resources(15), _Resources(16)),
            String.Format(_Resources(55), _Resources(15), _Resources(16)),
            String.Format(_Resources(56), _Resources(17)),
            _Resources(57) & ": %A%",
            _Resources(58) & ": %a%",
            _Resources(59) & ": %R%",
            _Resources(60) & ": %N%",
            _Resources(61) & ": %J%",
            _Resources(62) & ": %j%",
            _Resources(63) & ": %y%",
            _Resources(64) & ": %Y%",
            _Resources(65) & ": %B%",
            _Resources(66) & ": %b%",
            _Resources(67) & ": %d%",
            _Resources(68) & ": %D%",
            _Resources(69) & ": %k%",
            _Resources(70) & ": %K%",
            _Resources(71) & ": %g%",
            _Resources(72) & ": %G%",
            _Resources(73) & ": %m%",
            _Resources(74) & ": %M%",
            _Resources(75) & ": %s%",
            _Resources(76) & ": %S%",
            _Resources(77) & ": %p%",
            _Resources(78) & ": %P%"
        }

        Dim Variable As String = RenraRia.Dialog.Listen.ListenAuswahl(Me, Variables, _Resources(14), False, Nothing, Nothing)
        If String.IsNullOrEmpty(Variable) Then Exit Sub

        Dim Start As Integer = txtTextText.SelectionStart
        Dim Length As Integer = txtTextText.SelectionLength
        ' A negative selection length is normalized so that Start is the left edge.
        If Length < 0 Then
            Start += Length
            Length = -Length
        End If
        txtTextText.Focus()

        ' The text after ": " is the token. For example, "Name: %Name%" inserts "%Name%".
        Dim VariableText As String = Variable.Substring(Variable.IndexOf(":"c) + 2)
        If txtTextText.TextLength = 0 Then
            txtTextText.Text = VariableText
        Else
            ' The token replaces the selected text, and the caret is placed after it.
            txtTextText.Text = txtTextText.Text.Substring(0, Start) & VariableText & txtTextText.Text.Substring(Start + Length)
        End If
        txtTextText.SelectionStart = Start + VariableText.Length
    End Sub

    Private Sub cmbTextTextColor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTextTextColor.SelectedIndexChanged
        ' Like the other text handlers: changes made by code while the flag is set are ignored,
        ' only a selected TextFigure is changed, and the preview is repainted.
        If _ElementsIntern Then Exit Sub
        If cmbTextTextColor.SelectedIndex = -1 Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            Figure.TextColor = cmbTextTextColor.CurrentColor

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub cmbTextFont_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles cmbTextFont.DrawItem
        ' Each font is drawn in its own typeface. If that family cannot build a Font at this size,
        ' the item's default font is used instead.
        e.DrawBackground()
        If Not e.Index = -1 Then
            Dim Type As FontFamily = DirectCast(cmbTextFont.Items(e.Index), FontFamily)
            Try
                Using Font As New Font(Type.Name, Me.Font.Size)
                    TextRenderer.DrawText(e.Graphics, Type.Name, Font, e.Bounds, cmbTextFont.ForeColor, TextFormatFlags.VerticalCenter)
                End Using
            Catch
                TextRenderer.DrawText(e.Graphics, Type.Name, e.Font, e.Bounds, cmbTextFont.ForeColor, TextFormatFlags.VerticalCenter)
            End Try
        End If
    End Sub

    Private Sub cmbTextFont_DrawMainItem(ByVal sender As Object, ByVal e As WPComboBox.DrawMainItemEventArgs) Handles cmbTextFont.DrawMainItem
        Dim Item As FontFamily

        If Not e.Index = -1 Then
            With cmbTextFont.Items
                Item = DirectCast(.Item(e.Index), FontFamily)
            End With

            ' The closed combo shows the family name in the event's font rather than in the
            ' family's own face.
            TextRenderer.DrawText(e.Graphics, Item.Name, e.Font, e.Bounds, cmbTextFont.ForeColor, TextFormatFlags.VerticalCenter)
            e.Handled = True
        End If
    End Sub

    Private Sub cmbTextFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTextFont.SelectedIndexChanged
        If _ElementsIntern Then Exit Sub
        If cmbTextFont.SelectedIndex = -1 Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            Dim Selected As FontFamily = DirectCast(cmbTextFont.SelectedItem, FontFamily)
            Figure.FontFamilyName = Selected.Name
            ToolTip.SetToolTip(cmbTextFont, Selected.Name)

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub txtTextText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTextText.TextChanged
        If _ElementsIntern Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            Figure.Text = txtTextText.Text

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub


    ''' <summary>
    ''' The handler also runs on Leave, so a value typed and then left is applied too.
    ''' </summary>
    Private Sub numTextFontSize_ValueChanged(sender As Object, e As EventArgs) Handles numTextFontSize.ValueChanged, numTextFontSize.Leave
        If _ElementsIntern Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            Figure.FontSize = System.Convert.ToSingle(numTextFontSize.Value)

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub


    Private Sub trkTextTransparency_ValueChanged(sender As Object, e As EventArgs) Handles trkTextTransparency.ValueChanged
        If _ElementsIntern Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            Figure.Transparency = trkTextTransparency.Value
            ' The label shows the value read back from the figure, not the raw trackbar value.
            labTextTransparency.Text = _Resources(13) & ": " & Figure.Transparency

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub trkTextAngle_ValueChanged(sender As Object, e As EventArgs) Handles trkTextAngle.ValueChanged
        If _ElementsIntern Then Exit Sub
        Dim Figure As TextFigure = TryCast(PrintPreview.SelectedFigure, TextFigure)
        If Figure Is Nothing Then Exit Sub
        Try
            _ElementsIntern = True
            ' The trackbar works in tenths of a degree. For example, 455 gives an angle of 45.5.
            Figure.Angle = CSng(trkTextAngle.Value / 10.0F)
            labTextRotate.Text = Figure.Angle & ""

            labTextRotate.Invalidate()
            labTextRotate.Update()

            PrintPreview.Invalidate()
            PrintPreview.Update()
        Finally
            _ElementsIntern = False
        End Try
    End Sub

#End Region

End Class
