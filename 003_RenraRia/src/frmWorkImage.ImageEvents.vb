Imports RenraRia.Picture.ColorProfile.CMS.CMSEnum
Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Localization

Partial Public Class frmWorkImage
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Member and Constants definitions"

#End Region

    ''' <summary>
    ''' Returns True only when the save dialog closes with OK. It returns False when Picture is
    ''' Nothing, when the format is not in the accepted list, or when the dialog ends any other way.
    ''' All preparation is done on a clone of _WorkImage, so the working image is left unchanged.
    ''' </summary>
    Private Function SavePicture(ByVal FileName As String, ByVal Picture As RenraRia.Picture.Picture, ByVal imgFileFormat As String) As Boolean
        ' With no format given, it is taken from the file name's extension, upper-cased and
        ' including its dot; for example, "shot.tif" gives ".TIF".
        If String.IsNullOrEmpty(imgFileFormat) Then
            imgFileFormat = IO.Path.GetExtension(FileName).ToUpper
        End If
        ' This check runs after the format is derived, and no dialog is shown for a missing
        ' picture.
        If Picture Is Nothing Then Return False

        Dim bOK As Boolean = False
        ' Matching uses the upper-cased format, so the caller's casing does not matter. A format
        ' outside the listed codes falls through with bOK still False.
        Select Case imgFileFormat.ToUpper
            Case StringCrypt.Decode("*ŉɒ͆"), StringCrypt.Decode("*Őɑ͈"), StringCrypt.Decode("*ŉɒ͒"), StringCrypt.Decode("*Ŏɒ͎"),
                 StringCrypt.Decode("*ŗɋ͇"), StringCrypt.Decode("*œɌ͆"), StringCrypt.Decode("*œɌ͒"), StringCrypt.Decode("*Łɏ͑"),
                 StringCrypt.Decode("*œɒ͌"), StringCrypt.Decode("+œɆ̀ё"), StringCrypt.Decode("*ŉɚ͓"), StringCrypt.Decode("*ŋɆ͑"),
                 StringCrypt.Decode("*ŔɆ͑"), StringCrypt.Decode("*œɁ͙")
                ' The clone is disposed when the Using block ends. Brightness and pixel-format
                ' changes made for saving land only on this copy.
                Using TempBmp As RenraRia.Picture.ColorProfile.CMS.CMSBitmapData = _WorkImage.Clone
                    If Color_Favorite_Value_IsChanged() Then     'must be here after converting to CMYK - luminosity may not be 8 bit
                        RebuildHelligkeit(TempBmp)
                        ' The colour adjustment is also appended to the work list with its current
                        ' value whenever the change check is true.
                        _WorkListBoxAppend(frmWorkImage.WorkType.ColorAdjustment, Color_Favorite_Value_Get())
                    End If
                    'must be here to apply ImageTool actions
                    If TempBmp.PixelFormat <> _SourcePixelFormat Then TempBmp.ConvertToPixelFormat(_SourcePixelFormat)
                    ' These tags are handed to the save dialog. Each carries the assembly name and
                    ' version, joined by an encoded separator.
                    Dim myTags() As IFDTag
                    ' Raw source files get an extra MakerNote tag next to the UserComment tag;
                    ' other files get only UserComment.
                    If RenraRia.Picture.Picture.IsFileRaw(Picture.FileName) Then
                        myTags = {New IFDTag(ExifTag.MakerNote, StringCrypt.Decode(" ") & My.Application.Info.AssemblyName & StringCrypt.Decode("!") & My.Application.Info.Version.ToString, Nothing, Nothing, Nothing), New IFDTag(ExifTag.UserComment, My.Application.Info.AssemblyName & StringCrypt.Decode("!") & My.Application.Info.Version.ToString, Nothing, Nothing, Nothing)}
                    Else
                        myTags = {New IFDTag(ExifTag.UserComment, My.Application.Info.AssemblyName & StringCrypt.Decode("!") & My.Application.Info.Version.ToString, Nothing, Nothing, Nothing)}
                    End If
                    ' The last argument is True only when Exif write support is set to UTF8.
                    Using objform As New dlgPictureSaveFormat(FileName, TempBmp, Picture, imgFileFormat, myTags, AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
                        ' Each CROP entry in the work list that has a parameter becomes one crop
                        ' rectangle on the dialog, added in list order.
                        For i As Integer = 0 To lstWork.Items.Count - 1
                            Dim cf As WorkListBoxItem = CType(lstWork.Items(i), WorkListBoxItem)
                            'if figure = cut
                            If cf.Action = frmWorkImage.WorkType.CROP AndAlso Not String.IsNullOrEmpty(cf.Parameter) Then
                                ' The parameter is split on four encoded separators and empty
                                ' pieces are dropped. The first four pieces are read as X, Y,
                                ' width and height. CInt throws on a non-numeric piece, and fewer
                                ' than four pieces cause an index error.
                                Dim values() As String = cf.Parameter.Split({StringCrypt.Decode(")"), StringCrypt.Decode("("), StringCrypt.Decode("-"), StringCrypt.Decode("y")}, StringSplitOptions.RemoveEmptyEntries)
                                objform.AddCropRectangle(New Rectangle(CInt(values(0)), CInt(values(1)), CInt(values(2)), CInt(values(3))))
                            End If
                            cf = Nothing
                        Next
                        ' A result of None shows an information message from resource index 2 and
                        ' leaves bOK False. Results other than OK also leave it False.
                        Select Case objform.ShowDialog(Me)
                            Case DialogResult.None
                                RenraRia.MessageBox.Message.Show(_Resources(2), StringCrypt.Decode(""), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, StringCrypt.Decode(""))
                            Case DialogResult.OK
                                bOK = True
                        End Select
                    End Using
                End Using
        End Select
        Return bOK
    End Function

#Region "Image handling"

    Private Sub txtZoom_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtZoom.Enter
        ' Selecting everything on entry lets typing replace the whole zoom text.
        txtZoom.TextBox.SelectAll()
    End Sub

    Private Sub txtZoom_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtZoom.KeyDown
        ' KeyData must equal Enter alone, so Enter with a modifier key is ignored.
        Select Case e.KeyData
            Case Keys.Enter
                Dim item As WPImage.BaseItem = Image.BaseFigure
                ' Without a base figure there is nothing to zoom, so the field is cleared and the
                ' key is not suppressed.
                If item Is Nothing Then
                    txtZoom.Text = StringCrypt.Decode("")
                    Exit Sub
                End If
                e.SuppressKeyPress = True
                ' Encoded characters are stripped and one is replaced before parsing, so decorated
                ' text from SetZoomFromFactor can be entered again as it is.
                Dim Value As String = txtZoom.Text.Replace(StringCrypt.Decode("$"), StringCrypt.Decode("")).Replace(StringCrypt.Decode(")"), StringCrypt.Decode("")).Replace(StringCrypt.Decode("("), StringCrypt.Decode("")).Replace(StringCrypt.Decode("-"), StringCrypt.Decode("/")).Trim
                If Not String.IsNullOrEmpty(Value) Then
                    ' Val reads the leading number as a percentage, so "150" gives 1.5. Text with
                    ' no leading number gives 0.
                    Dim zoom As Double = Val(Value) / 100.0
                    Image.ZoomFactor = zoom
                Else
                    ' Empty text sets -1, the special value that SetZoomFromFactor shows using
                    ' Image.GetZoomFactor instead.
                    Image.ZoomFactor = -1
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Shows the zoom as a percentage rounded to one decimal. Any exception is swallowed and the
    ''' text is left as it was.
    ''' </summary>
    Private Sub SetZoomFromFactor(Optional ByVal BeginUpdate As Boolean = True)
        Dim zoom As Double
        Try
            zoom = Image.ZoomFactor
            Select Case zoom
                ' For -1 the real factor comes from GetZoomFactor. When BeginUpdate is True, a
                ' BeginUpdate/EndUpdate(True) pair runs first, and EndUpdate sits in Finally so it
                ' runs even if BeginUpdate throws.
                Case -1
                    If BeginUpdate Then
                        Try
                            Image.BeginUpdate()
                        Finally
                            Image.EndUpdate(True)
                        End Try
                    End If
                    txtZoom.Text = StringCrypt.Decode(")") & CStr(Math.Round(Image.GetZoomFactor * 100.0, 1)) & StringCrypt.Decode("'Ĩ")
                Case Else
                    ' A stored factor is shown directly; for example, 0.12345 becomes "12.3"
                    ' followed by the encoded suffix.
                    txtZoom.Text = CStr(Math.Round(zoom * 100.0, 1)) & StringCrypt.Decode("$")
            End Select
        Catch
        End Try
    End Sub

    Private Sub Image_FigureMove(sender As Object, figure As WPImage.FigureItem, inRectangle As Boolean) Handles Image.FigureMove
        Dim X As Integer = CInt(figure.Origin.X)
        Dim Y As Integer = CInt(figure.Origin.Y)

        ' The moved figure is kept inside the base figure. With a base 800 wide and a figure 200
        ' wide, an X of 700 becomes 600. If the figure is wider than the base, the limit goes
        ' negative and the next line floors it to 0.
        X = CInt(Math.Min(X, Image.BaseFigure.Dimensions.Width - figure.Dimensions.Width))
        If X < 0 Then X = 0
        Y = CInt(Math.Min(Y, Image.BaseFigure.Dimensions.Height - figure.Dimensions.Height))
        If Y < 0 Then Y = 0

        ' The origin is reassigned and the control repainted only when clamping changed a value,
        ' which avoids a repaint on every move event.
        If CInt(figure.Origin.X) <> X OrElse CInt(figure.Origin.Y) <> Y Then
            figure.Origin = New PointF(X, Y)
            Image.Invalidate()
            Image.Update()
        End If
    End Sub

    Private Sub Image_FigureResize(sender As Object, figure As WPImage.FigureItem) Handles Image.FigureResize
        ' Only AspectRectangleFigure items are trimmed; other figures resize freely.
        Dim rect As AspectRectangleFigure = TryCast(figure, AspectRectangleFigure)
        If rect Is Nothing Then Exit Sub
        Dim bMod As Boolean = False
        ' The size is trimmed to the right and bottom edges. For example, an origin X of 700, a
        ' width of 400 and a base 1000 wide give a width of 300.
        If figure.Dimensions.Width + figure.Origin.X > Image.BaseFigure.Dimensions.Width Then
            figure.Dimensions = New SizeF(Image.BaseFigure.Dimensions.Width - figure.Origin.X, figure.Dimensions.Height)
            bMod = True
        End If
        If figure.Dimensions.Height + figure.Origin.Y > Image.BaseFigure.Dimensions.Height Then
            figure.Dimensions = New SizeF(figure.Dimensions.Width, Image.BaseFigure.Dimensions.Height - figure.Origin.Y)
            bMod = True
        End If
        If figure.Dimensions.Width + figure.Origin.X > Image.BaseFigure.Dimensions.Width Then
            figure.Dimensions = New SizeF(Image.BaseFigure.Dimensions.Width - figure.Origin.X, figure.Dimensions.Height)
            bMod = True
        End If
        If bMod Then
            Image.Invalidate()
            Image.Update()
        End If

    End Sub

    'Assigned to Image
    Private Sub Image_KeyUp(sender As Object, e As KeyEventArgs) Handles Image.KeyUp
        ' In each handled key case the key is marked handled and suppressed even when no figure is
        ' selected. Actions run only for the figure whose name matches the one encoded name.
        Select Case e.KeyData
            Case Keys.Escape
                e.Handled = True
                e.SuppressKeyPress = True

                Dim item As WPImage.FigureItem = Image.SelectedFigure

                If item Is Nothing Then Exit Sub

                ' Escape removes the named figure, then any selected figure is deselected.
                Select Case Image.SelectedFigure.Name
                    Case StringCrypt.Decode("Gőɍ͑")
                        Image.RemoveFigure(Image.SelectedFigure, True)
                End Select

                Image.DeselectFigure(True)
            ' Tab opens crop-frame sizing through its menu item.
            Case Keys.Tab
                e.Handled = True
                e.SuppressKeyPress = True
                Dim item1 As WPImage.FigureItem = Image.SelectedFigure
                If item1 Is Nothing Then Exit Sub
                Select Case Image.SelectedFigure.Name
                    Case StringCrypt.Decode("Gőɍ͑")
                        tsmSizeCropFrame.PerformClick()
                End Select

            ' Ctrl+Insert and Ctrl+C both copy through the clipboard menu item.
            Case Keys.Control Or Keys.Insert, Keys.Control Or Keys.C
                e.Handled = True
                e.SuppressKeyPress = True

                Dim item1 As WPImage.FigureItem = Image.SelectedFigure

                If item1 Is Nothing Then Exit Sub

                Select Case Image.SelectedFigure.Name
                    Case StringCrypt.Decode("Gőɍ͑")
                        tsmCopy2Clipboard.PerformClick()
                End Select
            ' Enter crops through the crop menu item.
            Case Keys.Enter
                e.Handled = True
                e.SuppressKeyPress = True

                Dim item1 As WPImage.FigureItem = Image.SelectedFigure

                If item1 Is Nothing Then Exit Sub

                Select Case Image.SelectedFigure.Name
                    Case StringCrypt.Decode("Gőɍ͑")
                        tsmCrop.PerformClick()
                End Select
        End Select
    End Sub

    Private Sub Image_ZoomFactorChanged(sender As Object, e As WPImage.WPImageEventArgs) Handles Image.ZoomFactorChanged
        ' Keeps the zoom text in step with zoom changes from any source.
        SetZoomFromFactor(True)
    End Sub

    Private Sub CANCEL_Click(sender As Object, e As EventArgs) Handles CANCEL.Click
        ' DialogResult is set before Close so the caller sees Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' The view and source rectangles are stored even when no work image exists. Otherwise the
    ''' source area of _WorkImage is scaled bicubically to the view size, and brightness is applied
    ''' to that scaled copy only.
    ''' </summary>
    Private Sub _WorkFigure_ChangeView(sender As InstantWorkBaseItem, ViewRect As Rectangle, SourceRect As Rectangle) Handles _WorkFigure.ChangeView
        ViewRectangle = ViewRect
        SourceRectangle = SourceRect
        If _WorkImage Is Nothing Then Exit Sub
        ' The previous view image is disposed first, so only one scaled copy is held at a time.
        If _ViewImage IsNot Nothing Then _ViewImage.Dispose()
        _ViewImage = _WorkImage.ScaledClientDataEx(SourceRect, ViewRect.Size, RenraRia.Picture.ColorProfile.CMS.CMSBitmapData.ScaleType.Bicubic)
        RebuildHelligkeit(_ViewImage)
        ' The bitmap held by Image.Image is captured before the new crop image is assigned and
        ' disposed only after it.
        Dim oldBitmap As Bitmap = CType(Image.Image, Bitmap)
        _WorkFigure.CropImage = _ViewImage.toBitmap()
        If oldBitmap IsNot Nothing Then oldBitmap.Dispose()
        Me.Image.Invalidate()
        Image.Update()
    End Sub

    Protected Sub txtFigureState(ByVal _Figure As WPImage.FigureItem)
        ' The status shows an encoded prefix and the figure name, followed by the action bounds
        ' formatted with an encoded format string.
        Dim rect As Drawing.RectangleF = _Figure.ActionBounds
        staFigureState.Text = StringCrypt.Decode("!") & _Figure.Name & String.Format(StringCrypt.Decode(""), rect.X, rect.Y, rect.Width, rect.Height)
        ' The parent tool strip and its children are invalidated and updated so the status
        ' repaints at once.
        Dim ts As System.Windows.Forms.ToolStrip = staFigureState.GetCurrentParent
        ts.Invalidate(True)
        ts.Update()
        ts = Nothing
    End Sub

    Protected Sub txtFigureState(ByVal Text As String)
        ' Same immediate repaint as the figure overload, but with plain text.
        staFigureState.Text = Text
        Dim ts As System.Windows.Forms.ToolStrip = staFigureState.GetCurrentParent
        ts.Invalidate(True)
        ts.Update()
        ts = Nothing
    End Sub

    Private Sub ToolStrip_tsbCrop_ButtonClick(sender As Object, e As EventArgs) Handles tsbCrop.ButtonClick
        ' The button's Tag holds a crop menu item to replay. No Tag falls back to free crop, and a
        ' Tag of another type does nothing.
        Dim obj As Object = tsbCrop.Tag

        If obj Is Nothing Then
            tsmCropFree.PerformClick()
            Exit Sub
        End If

        Dim ts As ToolStripMenuItem = TryCast(tsbCrop.Tag, ToolStripMenuItem)
        If ts Is Nothing Then Exit Sub
        CType(tsbCrop.Tag, ToolStripMenuItem).PerformClick()
    End Sub

    Private Sub Image_FigureDoubleClicked(sender As Object, _Figure As WPImage.FigureItem) Handles Image.FigureDoubleClicked
        ' A double-click crops only when the figure is already selected.
        If Not _Figure.Selected Then Exit Sub
        Me.tsmCrop.PerformClick()
    End Sub

    Private Sub Image_FigureSelected(sender As Object, newFigure As WPImage.FigureItem, oldFigure As WPImage.FigureItem, source As WPImage.EventSource) Handles Image.FigureSelected
        txtFigureState(newFigure)
    End Sub

    Private Sub Image_FigureDeSelected(sender As Object, _Figure As WPImage.FigureItem, source As WPImage.EventSource) Handles Image.FigureDeSelected
        ' The status is cleared, and the named figure is removed when it loses selection.
        txtFigureState(StringCrypt.Decode(""))
        Select Case _Figure.Name
            Case StringCrypt.Decode("Gőɍ͑")
                Image.RemoveFigure(_Figure, False)
        End Select
    End Sub

#End Region
    Private Sub Image_FigureModify(sender As Object, _Figure As WPImage.FigureItem) Handles Image.FigureModify
        Dim bMod As Boolean = False
        Dim rect As Drawing.RectangleF = _Figure.ActionBounds
        Dim rel As Drawing.SizeF, ori As Drawing.PointF
        ' A negative origin is pulled back to 0 and repainted at once. rect keeps the bounds read
        ' before this correction, and the checks below use it.
        If rect.X < 0 OrElse rect.Y < 0 Then
            _Figure.Origin = New Drawing.PointF(Math.Max(rect.X, 0), Math.Max(rect.Y, 0))
            Image.Invalidate()
            Image.Update()
        End If
        rel = Image.BaseFigure.Dimensions
        ' FrameResize trims the size to the right and bottom edges. For Move, a Default cursor
        ' does nothing, while SizeAll clamps the origin; for example, a base 800 wide, a frame 200
        ' wide and an X of 650 give 600. Any other cursor trims the size as in a resize.
        Select Case Image.ActionType
            Case WPImage.MouseActionType.FrameResize
                If _Figure.Dimensions.Width > rel.Width - rect.X Then
                    _Figure.Dimensions = New Drawing.SizeF(rel.Width - rect.X, _Figure.Dimensions.Height)
                    bMod = True
                End If
                If _Figure.Dimensions.Height > rel.Height - rect.Y Then
                    _Figure.Dimensions = New Drawing.SizeF(_Figure.Dimensions.Width, rel.Height - rect.Y)
                    bMod = True
                End If
                If _Figure.Dimensions.Width > rel.Width - rect.X Then
                    _Figure.Dimensions = New Drawing.SizeF(rel.Width - rect.X, _Figure.Dimensions.Height)
                    bMod = True
                End If
            Case WPImage.MouseActionType.Move
                If Image.Cursor = Cursors.Default Then Exit Select
                If Image.Cursor = Cursors.SizeAll Then
                    ori = _Figure.Origin
                    _Figure.Origin = New PointF(Math.Min(rel.Width - rect.Width, rect.X), Math.Min(rel.Height - rect.Height, rect.Y))
                    If ori <> _Figure.Origin Then bMod = True
                Else
                    If _Figure.Dimensions.Width > rel.Width - rect.X Then
                        _Figure.Dimensions = New Drawing.SizeF(rel.Width - rect.X, _Figure.Dimensions.Height)
                        bMod = True
                    End If
                    If _Figure.Dimensions.Height > rel.Height - rect.Y Then
                        _Figure.Dimensions = New Drawing.SizeF(_Figure.Dimensions.Width, rel.Height - rect.Y)
                        bMod = True
                    End If
                    If _Figure.Dimensions.Width > rel.Width - rect.X Then
                        _Figure.Dimensions = New Drawing.SizeF(rel.Width - rect.X, _Figure.Dimensions.Height)
                        bMod = True
                    End If
                End If
        End Select
        ' Repainting, including Refresh, happens only when a clamp changed something, but the
        ' status text is refreshed on every call.
        If bMod Then
            Image.Invalidate()
            Image.Update()
            Image.Refresh()
        End If
        txtFigureState(_Figure)
    End Sub

    Private Sub Image_FigureDrawed(sender As Object, _Figure As WPImage.FigureItem) Handles Image.FigureDrawed
        ' A pending _FigureName is applied once to the newly drawn figure and then cleared, so
        ' later figures keep their own names unless it is set again.
        If Not String.IsNullOrEmpty(_FigureName) Then
            _Figure.SetName(_FigureName)
        End If
        _FigureName = Nothing
        txtFigureState(_Figure)
    End Sub

End Class
