Imports RenraRia.Dialog
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class frmTimeSerialEdit
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Anzeige - Viewer"
#End Region

#Region "Listbox-Image-Handling"
    ''' <summary>
    ''' Draws one row of the destination list: a square bar at the row's left edge, green when the
    ''' item text names a file type whose metadata is writeable and red otherwise, with the item's
    ''' image drawn inside it. The colour is decided from the displayed item text, not from a stored
    ''' flag.
    ''' </summary>
    Private Sub _ListboxImageItemDrawing_DrawItemEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstImageDestination.DrawItem
        Dim myString As String = DirectCast(sender, VelmeLix).GetItemText(DirectCast(sender, VelmeLix).Items(e.Index))

        Dim myBounds As Rectangle = e.Bounds
        ' Setting the width to the row height turns the bounds into a square at the left end of
        ' the row.
        myBounds.Width = myBounds.Height
        ' Shrinks one pixel on each side: a row at (0,0) with height 20 gives a square of 18 by 18
        ' at (1,1).
        myBounds = Rectangle.Inflate(myBounds, -1, -1)

        If RenraRia.Picture.Picture.IsFileTypeMetaWriteable(myString) Then
            Routinen.Graphics.DrawBarOS(myBounds, Color.ForestGreen, e.Graphics)
            ' The darker vertical line on the square's right edge sets the bar apart from the text
            ' drawn beside it.
            e.Graphics.DrawLine(Pens.DarkGreen, myBounds.Right, myBounds.Y, myBounds.Right, myBounds.Bottom)
        Else
            Routinen.Graphics.DrawBarOS(myBounds, Color.Maroon, e.Graphics)
            e.Graphics.DrawLine(Pens.DarkRed, myBounds.Right, myBounds.Y, myBounds.Right, myBounds.Bottom)
        End If

        ' A further two pixels on each side leave room for the bar's border, so the 18 by 18
        ' square at (1,1) becomes 14 by 14 at (3,3).
        myBounds = Rectangle.Inflate(myBounds, -2, -2)

        ' Every item is expected to be a ReferenceListItem; when its Image is Nothing, only the
        ' bar is drawn.
        With DirectCast(DirectCast(sender, VelmeLix).Items(e.Index), ReferenceListItem)
            If .Image IsNot Nothing Then
                Dim graphRect As Rectangle = myBounds
                ' The target rectangle comes from CalculateGraphRect, given the inner square and
                ' the image size.
                e.Graphics.DrawImage(.Image, DirectCast(sender, VelmeLix).CalculateGraphRect(graphRect, .Image.Size))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same layout as the destination rows, but the bar is always silver, because no writeability
    ''' test is made here.
    ''' </summary>
    Private Sub _ListboxImageReferenceItemDrawing_DrawItemEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstImageReference.DrawItem
        Dim myString As String = DirectCast(sender, VelmeLix).GetItemText(DirectCast(sender, VelmeLix).Items(e.Index))

        Dim myBounds As Rectangle = e.Bounds
        myBounds.Width = myBounds.Height
        myBounds = Rectangle.Inflate(myBounds, -1, -1)

        Routinen.Graphics.DrawBarOS(myBounds, Color.Silver, e.Graphics)
        e.Graphics.DrawLine(Pens.DarkGray, myBounds.Right, myBounds.Y, myBounds.Right, myBounds.Bottom)

        myBounds = Rectangle.Inflate(myBounds, -2, -2)

        With DirectCast(DirectCast(sender, VelmeLix).Items(e.Index), ReferenceListItem)
            If .Image IsNot Nothing Then
                Dim graphRect As Rectangle = myBounds
                e.Graphics.DrawImage(.Image, DirectCast(sender, VelmeLix).CalculateGraphRect(graphRect, .Image.Size))
            End If
        End With
    End Sub
#End Region

    '--------------------------------------------------------
    'SelectedIndexChanged
    '--------------------------------------------------------
    Private Sub lstImageDestination_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstImageDestination.SelectedIndexChanged
        ' All labels are cleared first, so an empty selection or a file without data never shows
        ' values left from the previous file. Layout is suspended, and the Finally block resumes
        ' it even on the early Exit Sub.
        Try
            tlpDestination.SuspendLayout()

            staArtistDestination.Text = ""
            staMakeDestination.Text = ""
            staModelDestination.Text = ""
            staFileChangeDestination.Text = ""
            staExifDateTimeDestination.Text = ""
            staExifDateTimeOriginalDestination.Text = ""
            staExifDateTimeDigitizedDestination.Text = ""
            staStatusDestination.Text = ""
            staDirDestination.Text = ""

            ' With no selection, the labels stay blank, and neither _DiffSource nor the date
            ' picker is touched.
            If lstImageDestination.SelectedIndex = -1 Then Exit Sub

            ' The second Picture argument is True exactly when the viewer button is unchecked.
            Dim useAlternativeFile As Boolean = If(btnViewDestination.Checked, False, True)

            ' Using disposes the picture once its data has been read, so nothing keeps it open
            ' past this handler.
            Using picRaw As New RenraRia.Picture.Picture(DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).File, useAlternativeFile, False)

                ' An open viewer follows the selection and is given page 0 of the newly chosen
                ' file.
                If _ViewDestination IsNot Nothing Then _ViewDestination.SetPicture(picRaw.Bitmap(0), "", False, Nothing, Nothing)

                If picRaw.HasExif(True) Then
                    With picRaw.UNIExifObject()
                        ' Each date is read in its own Try, so a missing or odd DateTime tag does
                        ' not stop the Digitized date from being read. The label stays as cleared
                        ' above.
                        Try
                            ' DateTime is taken from the first page, and DateTimeDigitized from
                            ' the Exif IFD.
                            staExifDateTimeDestination.Text = RenraRia.Picture.Picture.ConvertExifDateTimeToDate(.Page(0).TagValue(ExifTag.DateTime)).ToString
                        Catch nre As NullReferenceException

                        Catch ice As InvalidCastException

                        Catch ex As Exception
                            staExifDateTimeDestination.Text = ""
                        End Try

                        Try
                            staExifDateTimeDigitizedDestination.Text = RenraRia.Picture.Picture.ConvertExifDateTimeToDate(.ExifIFD().TagValue(ExifTag.DateTimeDigitized)).ToString
                        Catch nre As NullReferenceException

                        Catch ice As InvalidCastException

                        Catch ex As Exception
                            staExifDateTimeDigitizedDestination.Text = ""
                        End Try
                    End With
                End If

                ' Without FileInfo there is no database record yet. When the list's Tag holds a
                ' BasicInfoThreadingStructure, ApplyPictureInfo is called with the file, the row
                ' index and that structure's GUID. Either way, artist, make, model, original date,
                ' change time and folder stay blank for this call.
                If DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).FileInfo Is Nothing Then
                    If TypeOf lstImageDestination.Tag Is Thumbnail.BasicInfoThreadingStructure Then
                        _ThumbManager.ApplyPictureInfo(DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).File,
                                                       lstImageDestination.SelectedIndex,
                                                       DirectCast(lstImageDestination.Tag, Thumbnail.BasicInfoThreadingStructure).GUID,
                                                       False)
                    End If
                Else
                    With DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).FileInfo.DBThumb
                        staArtistDestination.Text = .ExifArtist
                        staMakeDestination.Text = .ExifMake
                        staModelDestination.Text = .ExifModel
                        ' DateTime.MinValue stands for a missing original date and is shown as
                        ' blank, so the fallback below can move on to the next date.
                        If .ExifDateTimeOriginal = DateTime.MinValue Then
                            staExifDateTimeOriginalDestination.Text = ""
                        Else
                            staExifDateTimeOriginalDestination.Text = .ExifDateTimeOriginal.ToString
                        End If
                    End With

                    ' The destination side reads change time and folder from the file itself,
                    ' unlike the reference side, which reads them from DBInfo.
                    staFileChangeDestination.Text = DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).File.LastWriteTime.ToString
                    staDirDestination.Text = DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).File.DirectoryName
                End If

                ' The position is shown 1-based: index 4 in a list of 10 passes 5 and 10 to the
                ' resource format.
                staStatusDestination.Text = String.Format(_Resources(0), lstImageDestination.SelectedIndex + 1, lstImageDestination.Items.Count)

                ' The source time is the Original date if shown, else the Digitized date, else the
                ' file change time; the plain DateTime tag is never used. For example, with no
                ' Original date but a Digitized date, the Digitized date is used.
                If Not String.IsNullOrEmpty(staExifDateTimeOriginalDestination.Text) Then
                    staExifDateTimeOriginal.Text = staExifDateTimeOriginalDestination.Text
                ElseIf Not String.IsNullOrEmpty(staExifDateTimeDigitizedDestination.Text) Then
                    staExifDateTimeOriginal.Text = staExifDateTimeDigitizedDestination.Text
                Else
                    staExifDateTimeOriginal.Text = staFileChangeDestination.Text
                End If

                If Not String.IsNullOrEmpty(staExifDateTimeOriginal.Text) Then
                    ' _DiffSource is parsed back from the label text, so it depends on ToString
                    ' and Parse using the same culture.
                    _DiffSource = DateTime.Parse(staExifDateTimeOriginal.Text)
                    ' The current offset is applied to each newly selected image: a source of
                    ' 10:00 with _DiffTime of 1:30 puts 11:30 into the picker.
                    dtpNewExifDateTimeOriginal.Value = _DiffSource.Add(_DiffTime)
                    _DISP_TimeDifference()
                End If
            End Using
        Finally
            tlpDestination.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the destination handler for the reference list, with two differences. Change time
    ''' and folder come from FileInfo.DBInfo. The reference's Original date sets the picker and
    ''' redefines the offset instead of having the offset applied to it.
    ''' </summary>
    Private Sub lstImageReference_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstImageReference.SelectedIndexChanged
        Try
            staArtistReference.Text = ""
            staMakeReference.Text = ""
            staModelReference.Text = ""
            staFileChangeReference.Text = ""
            staExifDateTimeReference.Text = ""
            staExifDateTimeOriginalReference.Text = ""
            staExifDateTimeDigitizedReference.Text = ""
            staStatusReference.Text = ""
            staDirReference.Text = ""

            ' An empty selection leaves all reference labels blank and keeps _DiffTime as it was.
            If lstImageReference.SelectedIndex = -1 Then Exit Sub

            Dim useAlternativeFile As Boolean = If(btnViewReference.Checked, False, True)

            Using picRaw As New RenraRia.Picture.Picture(DirectCast(lstImageReference.SelectedItem, ReferenceListItem).File, useAlternativeFile, False)

                If _ViewReference IsNot Nothing Then _ViewReference.SetPicture(picRaw.Bitmap(0), "", False, Nothing, Nothing)

                If picRaw.HasExif(True) Then
                    With picRaw.UNIExifObject()
                        ' Only null reference and invalid cast are caught here, which leaves the
                        ' label blank as cleared above.
                        Try
                            staExifDateTimeReference.Text = RenraRia.Picture.Picture.ConvertExifDateTimeToDate(.Page(0).TagValue(ExifTag.DateTime)).ToString
                        Catch nre As NullReferenceException

                        Catch ice As InvalidCastException

                        End Try

                        Try
                            staExifDateTimeDigitizedReference.Text = RenraRia.Picture.Picture.ConvertExifDateTimeToDate(.ExifIFD().TagValue(ExifTag.DateTimeDigitized)).ToString
                        Catch nre As NullReferenceException

                        Catch ice As InvalidCastException

                        End Try
                    End With
                End If

                ' As on the destination side, a missing FileInfo only triggers ApplyPictureInfo
                ' when the list's Tag holds the threading structure.
                If DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo Is Nothing Then
                    If TypeOf lstImageReference.Tag Is Thumbnail.BasicInfoThreadingStructure Then
                        _ThumbManager.ApplyPictureInfo(DirectCast(lstImageReference.SelectedItem, ReferenceListItem).File,
                                                       lstImageReference.SelectedIndex,
                                                       DirectCast(lstImageReference.Tag, Thumbnail.BasicInfoThreadingStructure).GUID,
                                                       False)
                    End If
                Else
                    With DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo.DBThumb
                        staArtistReference.Text = .ExifArtist
                        staMakeReference.Text = .ExifMake
                        staModelReference.Text = .ExifModel
                        If .ExifDateTimeOriginal = DateTime.MinValue Then
                            staExifDateTimeOriginalReference.Text = ""
                        Else
                            staExifDateTimeOriginalReference.Text = .ExifDateTimeOriginal.ToString
                        End If
                    End With

                    staFileChangeReference.Text = DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo.DBInfo.LastWriteTime.ToString
                    staDirReference.Text = DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo.DBInfo.Folder
                End If

                ' The position is 1-based, as in the destination status.
                staStatusReference.Text = String.Format(_Resources(0), lstImageReference.SelectedIndex + 1, lstImageReference.Items.Count)

                If DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo IsNot Nothing Then
                    staDirReference.Text = DirectCast(lstImageReference.SelectedItem, ReferenceListItem).FileInfo.DBInfo.Folder
                End If

                'staDateTimeDiff, dtpNewExifDateTimeOriginal
                If Not String.IsNullOrEmpty(staExifDateTimeOriginalReference.Text) Then
                    ' The reference's Original date becomes the proposed new date directly.
                    Dim myExifDTOReference As DateTime = DateTime.Parse(staExifDateTimeOriginalReference.Text)
                    dtpNewExifDateTimeOriginal.Value = myExifDTOReference

                    ' The offset is reference minus source and is only computed when a destination
                    ' source time exists. A reference of 12:00 against a source of 10:30 gives
                    ' 1:30, and later destination selections add this offset to their own source
                    ' time.
                    If Not String.IsNullOrEmpty(staExifDateTimeOriginal.Text) Then
                        _DiffTime = myExifDTOReference - _DiffSource
                    End If

                    _DISP_TimeDifference()
                End If
            End Using
        Finally
            tlpReference.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' The day count is prefixed only when Days is non-zero, and hours, minutes and seconds then
    ''' follow with one shared format string. For a negative offset, every component comes out
    ''' negative, because TimeSpan carries the sign in each part.
    ''' </summary>
    Private Sub _DISP_TimeDifference()
        staDateTimeDiff.Text =
            IIf(_DiffTime.Days <> 0, CStr(_DiffTime.Days) & "!" & _Resources(3) & ".ġ", "") &
            _DiffTime.Hours.ToString("2ı") & ";" &
            _DiffTime.Minutes.ToString("2ı") & ";" &
            _DiffTime.Seconds.ToString("2ı")
    End Sub

    ''' <summary>
    ''' A manual change to the picker redefines the offset as picker minus _DiffSource, but only
    ''' once a source time has been found. Otherwise the previous offset is just shown again.
    ''' </summary>
    Private Sub dtpNewExifDateTimeOriginal_DataChanging(changedControl As Control) Handles dtpNewExifDateTimeOriginal.DataChanging
        If Not String.IsNullOrEmpty(staExifDateTimeOriginal.Text) Then _
            _DiffTime = dtpNewExifDateTimeOriginal.Value - _DiffSource

        _DISP_TimeDifference()
    End Sub

    ''' <summary>
    ''' Shared by all eight date buttons. The label in the same TableLayoutPanel row, one column to
    ''' the left of the clicked button, holds the date text, and that text is copied into the
    ''' picker. The button's parent must be a TableLayoutPanel for the cast to succeed.
    ''' </summary>
    Private Sub btnOK_Setting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFileChangeReference.Click, btnExifDateTimeReference.Click, btnExifDateTimeOriginalReference.Click, btnExifDateTimeDigitizedReference.Click, btnFileChangeDestination.Click, btnExifDateTimeDestination.Click, btnExifDateTimeOriginalDestination.Click, btnExifDateTimeDigitizedDestination.Click
        Dim myButton As Control = DirectCast(sender, Control)
        Dim table As TableLayoutPanel = DirectCast(myButton.Parent, TableLayoutPanel)
        Dim tlpcpDateButtonPosition As TableLayoutPanelCellPosition = table.GetCellPosition(myButton)
        Dim ctrl As Control = table.GetControlFromPosition(tlpcpDateButtonPosition.Column - 1, tlpcpDateButtonPosition.Row)
        ' TryCast lets a neighbour that is not a Label be ignored, and an empty label leaves the
        ' picker unchanged.
        Dim myLabel As Label = TryCast(ctrl, Label)

        If myLabel IsNot Nothing Then
            If Not String.IsNullOrEmpty(DirectCast(ctrl, Label).Text) Then
                dtpNewExifDateTimeOriginal.Value = DateTime.Parse(DirectCast(ctrl, Label).Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds one list from the files selected in _FileSource. Only files whose page-0 Exif tag
    ''' equals the text in the label left of the clicked button are kept; an empty label keeps every
    ''' selected file. The list to refill is the control at cell (0,1) of the button's table.
    ''' </summary>
    Private Sub PictureFilter(myButton As ColorButton, myTag As ExifTag)
        Dim myTable As TableLayoutPanel = DirectCast(myButton.Parent, TableLayoutPanel)
        Dim tlpcpColumnPosition As TableLayoutPanelCellPosition = myTable.GetPositionFromControl(myButton)
        Dim myText As Label = DirectCast(myTable.GetControlFromPosition(tlpcpColumnPosition.Column - 1, tlpcpColumnPosition.Row), Label)
        Dim li As VelmeLix = DirectCast(myTable.GetControlFromPosition(0, 1), VelmeLix)
        Dim oFiles() As RenraRia.File.FileInfo = _FileSource.SelectedFiles()
        Dim lstFiles As New List(Of RenraRia.File.FileInfo)

        If String.IsNullOrEmpty(myText.Text) Then
            lstFiles.AddRange(oFiles)
        Else
            ' Both the label text and the tag value are trimmed of spaces, null characters,
            ' non-breaking spaces and tabs, then compared case-sensitively. So a tag value of
            ' Canon followed by a null character matches a label reading Canon, but canon does
            ' not.
            Dim myTrim As String = myText.Text.Trim(" "c, ControlChars.NullChar, Chr(160), ControlChars.Tab)

            For Each picFile As RenraRia.File.FileInfo In oFiles
                ' Files whose DisplayName fails TestFileType are skipped without being opened.
                If RenraRia.Picture.Picture.TestFileType(picFile.DisplayName) = True Then
                    Using pic As New RenraRia.Picture.Picture(picFile, True, False)
                        If pic.HasExif(True) Then
                            With pic.UNIExifObject().Page(0)
                                If .TagExists(myTag) Then
                                    ' A tag value that is Nothing, cannot become a String, or
                                    ' raises any other error counts as no match.
                                    Try
                                        If StrComp(CStr(.TagValue(myTag)).Trim(" "c, ControlChars.NullChar, Chr(160), ControlChars.Tab), myTrim, CompareMethod.Binary) = 0 Then lstFiles.Add(picFile)
                                    Catch nre As NullReferenceException
                                    Catch ice As InvalidCastException

                                    Catch

                                    End Try
                                End If
                            End With
                        End If
                    End Using
                End If
            Next
        End If

        ' The list's Name is matched against resource texts 4 and 5 with " ... " removed.
        ' Destination lists load with True and reference lists with False. The status shows
        ' position 0, since the reloaded list has no selection; a name matching neither text
        ' discards the filtered files.
        Select Case li.Name
            Case Replace(_Resources(4), " ... ", "")
                LoadFileList(li, lstFiles.ToArray, True)
                staStatusDestination.Text = String.Format(_Resources(0), 0, lstImageDestination.Items.Count)
            Case Replace(_Resources(5), " ... ", "")
                LoadFileList(li, lstFiles.ToArray, False)
                staStatusReference.Text = String.Format(_Resources(0), 0, lstImageReference.Items.Count)
        End Select
    End Sub

    Private Sub btnMedaten_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilterArtistDestination.Click, btnFilterArtistReference.Click
        PictureFilter(DirectCast(sender, ColorButton), ExifTag.Artist)
    End Sub

    Private Sub btnFilterMakeDestination_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilterMakeDestination.Click, btnFilterMakeReference.Click
        PictureFilter(DirectCast(sender, ColorButton), ExifTag.Make)
    End Sub

    Private Sub btnFilterModelDestination_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilterModelDestination.Click, btnFilterModelReference.Click
        PictureFilter(DirectCast(sender, ColorButton), ExifTag.Model)
    End Sub

    ''' <summary>
    ''' Button text equal to resource 2 turns expert mode on; resource 1 or any other text turns it
    ''' off.
    ''' </summary>
    Private Sub btnExpertMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDialogSize.Click
        With DirectCast(sender, Button)
            Select Case .Text
                Case _Resources(1)
                    ExpertMode(False)
                Case _Resources(2)
                    ExpertMode(True)
                Case Else
                    ExpertMode(False)
            End Select
        End With
    End Sub

#Region "Viewer"
    ''' <summary>
    ''' Unchecking closes the destination viewer. Checking needs a selected row, or the button
    ''' unchecks itself. A viewer is created only when none exists or the old one is disposed, and
    ''' it is placed centred over this form on first use, or at the last saved position and size.
    ''' </summary>
    Private Sub _BanderoleViewReference_CheckedChanged(sender As Object, e As EventArgs) Handles btnViewDestination.CheckedChanged
        Dim myShow As Boolean = True
        Dim myFile As RenraRia.Picture.Picture

        With DirectCast(sender, ColorButton)
            Select Case .Checked
                Case False
                    Try
                        If _ViewDestination IsNot Nothing AndAlso
                        _ViewDestination.IsDisposed = False Then
                            _ViewDestination.Close()
                        End If
                    Catch

                    End Try

                Case myShow
                    ' Resetting Checked raises this handler again with False, which finds no
                    ' viewer to close, or else closes the viewer that is still open.
                    If lstImageDestination.SelectedIndex = -1 Then .Checked = False : Exit Sub

                    If _ViewDestination Is Nothing OrElse _ViewDestination.IsDisposed = True Then
                        _ViewDestination = New ViewPicture()
                        If _ViewRectangleDestination.IsEmpty Then
                            _ViewDestination.StartPosition = FormStartPosition.Manual
                            ' Shift binds looser than minus, so this halves the width difference:
                            ' a form 800 wide with a viewer 400 wide puts the viewer at Left plus
                            ' 200.
                            _ViewDestination.Location = New Point(Left + (Width - _ViewDestination.Width >> 1), Top + (Height - _ViewDestination.Height >> 1))
                        Else
                            _ViewDestination.StartPosition = FormStartPosition.Manual
                            _ViewDestination.Location = _ViewRectangleDestination.Location
                            _ViewDestination.Size = _ViewRectangleDestination.Size
                        End If

                        ' The viewer loads the file with False as the second argument, the same
                        ' value the selection handler passes while the viewer button is checked.
                        ' The Picture is disposed in Finally once its bitmap has been handed over.
                        myFile = New RenraRia.Picture.Picture(DirectCast(lstImageDestination.SelectedItem, ReferenceListItem).File, False, False)
                        Try
                            _ViewDestination.SetPicture(myFile.Bitmap(0), "", False, Nothing, Nothing)
                        Finally
                            If myFile IsNot Nothing Then myFile.Dispose()
                        End Try
                    End If

                    ' Show(Me) makes this form the owner; an existing viewer is simply shown
                    ' again.
                    _ViewDestination.Show(Me)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' The field is cleared after disposal, so the next check creates a fresh viewer.
    ''' </summary>
    Private Sub ViewDestination_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _ViewDestination.FormClosed
        Try
            _ViewDestination.Dispose()
        Catch

        End Try

        _ViewDestination = Nothing
    End Sub

    ''' <summary>
    ''' The bounds are saved in FormClosing, while the form still exists, so the next viewer opens
    ''' at the same place and size. Unchecking keeps the button in step with the closed window.
    ''' </summary>
    Private Sub ViewDestination_Closing(sender As Object, e As FormClosingEventArgs) Handles _ViewDestination.FormClosing
        _ViewRectangleDestination.Location = _ViewDestination.Location
        _ViewRectangleDestination.Size = _ViewDestination.Size
        btnViewDestination.Checked = False
    End Sub
#End Region

#Region "ILocalizationResource"
#End Region
End Class
