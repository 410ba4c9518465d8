Imports System.Runtime.InteropServices
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class ExifView
    Implements ILocalizationResource

    '''<summary> The ExifView draw the Main-Grid. This is depends from the ExifTranslate.
    ''' So before the Main-Grid draw, we must initialise the ExifTranslaes.
    ''' This Variable hold the status, that the translate-field is set. If it set once then like the double start or if we Draw the Main-Grid by another place.
    '''</summary>

    Private Sub DrawMainGrid(ByVal Tiff As RenraRia.Picture.Tiff)
        ' Nothing is drawn when no picture is loaded. The main-grid flag is set before any other
        ' work, so a second call returns at once. This holds even when this run stops early
        ' (translator missing or Tiff Nothing), which leaves the grid undrawn until something
        ' resets mv_bDrawedMain.
        If _Picture Is Nothing Then Return
        If mv_bDrawedMain Then Return
        mv_bDrawedMain = True

        ' mv_bExifInitial is shared with DrawDetailGrid. Whichever grid is drawn first runs
        ' MakeSet once, and its Tiff feeds every later GetStrValue and GetList lookup in this
        ' method. If no translator exists the method returns here, with mv_bDrawedMain already
        ' True.
        If Not (Me.mv_bExifInitial) Then
            If mv_ExifTranslate Is Nothing Then Return
            mv_ExifTranslate.MakeSet(Tiff)
            mv_bExifInitial = True
        End If

        ' All section work runs between SuspendLayout and the Finally block. Because of that,
        ' Filter and ResumeLayout run on every path, including the early Return for a missing
        ' Tiff.
        With Me.mv_MainGrid
            Try
                .SuspendLayout()
                ' Every section is hidden and emptied first. Each section below is then shown only
                ' when the code reaches it, so a Nothing Tiff leaves the grid empty with all
                ' sections hidden.
                .HideAllSection()
                .ClearAllSection()

                If Tiff Is Nothing Then Return
                ' Only the first page of the Tiff is read. The Exif sub-directory comes from the
                ' pointer tag's Value through TryCast, so ExifPage stays Nothing when the tag is
                ' absent or its value is not an IFD.
                Dim Page As RenraRia.Picture.IFD = Tiff.Page(0)
                Dim ExifPage As RenraRia.Picture.IFD = Nothing
                If Page.TagExists(ExifTag.ExifIFDPointer) Then ExifPage = TryCast(Page.Tag(ExifTag.ExifIFDPointer).Value, RenraRia.Picture.IFD)

                Dim w As RenraRia.Dialog.Routinen.Controls.Grid.Section

                ' Sections are looked up by the localized resource text. The same resource index
                ' must be used wherever a section is addressed.
                w = Me.mv_MainGrid.Sections(_Resources(35))
                w.Show()

                ' The date row exists only when an Exif sub-directory was found. Any exception
                ' while building it is swallowed by the surrounding Try, so a failed date row
                ' never stops the rest of the grid.
                If ExifPage IsNot Nothing Then
                    'this information are the most important information for the photographie !!!!!!!!!!!!
                    Try
                        Dim infos As New List(Of IFDTag)
                        With ExifPage
                            ' Select Case True runs the first case whose tag exists. With both
                            ' date tags present, infos holds Original then Digitized and label 36
                            ' is used. With only Digitized, infos holds that one tag and label 37
                            ' is used. With neither, infos stays empty and Draw_Row_DateTime still
                            ' builds an editable row from the two tag ids.
                            Select Case True
                                Case .TagExists(ExifTag.DateTimeOriginal)
                                    infos.Add(.Tag(ExifTag.DateTimeOriginal))
                                    If .TagExists(ExifTag.DateTimeDigitized) Then infos.Add(.Tag(ExifTag.DateTimeDigitized))
                                    Dim R As DataGridViewRow = Draw_Row_DateTime(w, _Resources(36), infos, ExifPage, ExifTag.DateTimeOriginal, ExifTag.DateTimeDigitized)
                                    ' If Draw_Row_DateTime returned Nothing, reading R.Cells
                                    ' raises a NullReferenceException, and the outer Catch ends
                                    ' the date block quietly. In edit mode the row is tinted green
                                    ' because a date tag exists.
                                    For i As Integer = 0 To R.Cells.Count - 1
                                        Dim C As DataGridViewCellStyle = R.Cells(i).Style
                                        If mv_Edit Then
                                            C.ForeColor = Color.Green
                                            C.SelectionBackColor = Color.Green
                                            C.SelectionForeColor = Color.White
                                        End If
                                        C = Nothing
                                    Next
                                    R = Nothing
                                ' Only the digitized date exists here, so infos holds a single
                                ' tag. Draw_Row_DateTime still receives both tag ids and creates a
                                ' placeholder node for the missing original date.
                                Case .TagExists(ExifTag.DateTimeDigitized)
                                    infos.Add(.Tag(ExifTag.DateTimeDigitized))
                                    Dim R As DataGridViewRow = Draw_Row_DateTime(w, _Resources(37), infos, ExifPage, ExifTag.DateTimeOriginal, ExifTag.DateTimeDigitized)
                                    For i As Integer = 0 To R.Cells.Count - 1
                                        Dim C As DataGridViewCellStyle = R.Cells(i).Style
                                        If mv_Edit Then
                                            C.ForeColor = Color.Green
                                            C.SelectionBackColor = Color.Green
                                            C.SelectionForeColor = Color.White
                                        End If
                                        C = Nothing
                                    Next
                                    R = Nothing
                                ' No date tag exists, so infos is empty. The row is drawn red in
                                ' edit mode, marking a date the user can fill in. The inner Try
                                ' keeps a failure here from escaping.
                                Case Else
                                    Try
                                        Dim R As DataGridViewRow = Draw_Row_DateTime(w, _Resources(36), infos, ExifPage, ExifTag.DateTimeOriginal, ExifTag.DateTimeDigitized)
                                        For i As Integer = 0 To R.Cells.Count - 1
                                            Dim C As DataGridViewCellStyle = R.Cells(i).Style
                                            If mv_Edit Then
                                                C.ForeColor = Color.Red
                                                C.SelectionBackColor = Color.Red
                                                C.SelectionForeColor = Color.White
                                            End If
                                            C = Nothing
                                        Next
                                        R = Nothing
                                    Catch
                                    End Try
                            End Select
                        End With
                    Catch
                    End Try
                End If

                'Description - Comment - UserComment
                w = Me.mv_MainGrid.Sections(_Resources(37))
                w.Show()
                ' The rating row takes both rating tags of the main page. The page is passed along
                ' so the row can write back to it.
                Me.CreateRatingRow(w, _Resources(38), Page.Tag(RenraRia.Picture.ExifTag.Rating), Page.Tag(RenraRia.Picture.ExifTag.RatingPercent), Page)
                Me.AddTextRow(w, _Resources(39), Page.Tag(RenraRia.Picture.ExifTag.ImageDescription), Page, RenraRia.Picture.ExifTag.ImageDescription, True, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                ' Only NullReferenceException is caught around the UserComment row, so a failure
                ' there skips just this row. It is the only text row here created with the UNICODE
                ' comment type.
                Try
                    If ExifPage IsNot Nothing Then
                        Me.AddTextRow(w, _Resources(40), ExifPage.Tag(RenraRia.Picture.ExifTag.UserComment), ExifPage, RenraRia.Picture.ExifTag.UserComment, True, ExifView.IFDTreeNodeEXIF.UserCommentType.UNICODE, 0)
                    End If
                Catch ex As NullReferenceException
                End Try
                ' The Exif-only text rows are skipped entirely when there is no Exif
                ' sub-directory.
                If ExifPage IsNot Nothing Then Me.AddTextRow(w, _Resources(98), ExifPage.Tag(RenraRia.Picture.ExifTag.ImageTitle), ExifPage, RenraRia.Picture.ExifTag.ImageTitle, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(41), Page.Tag(RenraRia.Picture.ExifTag.Artist), Page, RenraRia.Picture.ExifTag.Artist, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                If ExifPage IsNot Nothing Then
                    Me.AddTextRow(w, _Resources(99), ExifPage.Tag(RenraRia.Picture.ExifTag.Photographer), ExifPage, RenraRia.Picture.ExifTag.Photographer, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.AddTextRow(w, _Resources(100), ExifPage.Tag(RenraRia.Picture.ExifTag.ImageEditor), ExifPage, RenraRia.Picture.ExifTag.ImageEditor, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                End If
                Me.AddTextRow(w, _Resources(42), Page.Tag(RenraRia.Picture.ExifTag.Copyright), Page, RenraRia.Picture.ExifTag.Copyright, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(43), Page.Tag(RenraRia.Picture.ExifTag.Copyright), Page, RenraRia.Picture.ExifTag.Copyright, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 1)
                Me.AddTextRow(w, _Resources(44), Page.Tag(RenraRia.Picture.ExifTag.Software), Page, RenraRia.Picture.ExifTag.Software, True, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                If ExifPage IsNot Nothing Then
                    Me.AddTextRow(w, _Resources(101), ExifPage.Tag(RenraRia.Picture.ExifTag.CameraFirmware), ExifPage, RenraRia.Picture.ExifTag.CameraFirmware, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.AddTextRow(w, _Resources(102), ExifPage.Tag(RenraRia.Picture.ExifTag.RAWDevelopingSoftware), ExifPage, RenraRia.Picture.ExifTag.RAWDevelopingSoftware, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.AddTextRow(w, _Resources(103), ExifPage.Tag(RenraRia.Picture.ExifTag.ImageEditingSoftware), ExifPage, RenraRia.Picture.ExifTag.ImageEditingSoftware, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.AddTextRow(w, _Resources(104), ExifPage.Tag(RenraRia.Picture.ExifTag.MetadataEditingSoftware), ExifPage, RenraRia.Picture.ExifTag.MetadataEditingSoftware, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                End If

                ' XP
                w = Me.mv_MainGrid.Sections(_Resources(45))
                w.Show()
                Me.AddTextRow(w, _Resources(45), Page.Tag(RenraRia.Picture.ExifTag.XPTitle), Page, RenraRia.Picture.ExifTag.XPTitle, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(40), Page.Tag(RenraRia.Picture.ExifTag.XPComment), Page, RenraRia.Picture.ExifTag.XPComment, True, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(46), Page.Tag(RenraRia.Picture.ExifTag.XPTheme), Page, RenraRia.Picture.ExifTag.XPTheme, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(41), Page.Tag(RenraRia.Picture.ExifTag.XPAuthor), Page, RenraRia.Picture.ExifTag.XPAuthor, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                Me.AddTextRow(w, _Resources(47), Page.Tag(RenraRia.Picture.ExifTag.XPKeyWord), Page, RenraRia.Picture.ExifTag.XPKeyWord, True, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)

                w = Me.mv_MainGrid.Sections(_Resources(48))
                w.Show()
                If ExifPage IsNot Nothing Then
                    Me.AddTextRow(w, _Resources(48), ExifPage.Tag(RenraRia.Picture.ExifTag.CameraOwnerName), ExifPage, RenraRia.Picture.ExifTag.CameraOwnerName, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                End If
                ' Draw_Row_String returns without adding a row when the lookup yields Nothing, so
                ' absent values produce no row. An empty string still produces a row with a blank
                ' value.
                Me.Draw_Row_String(w, _Resources(49), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ExifTag.ExposureProgram.ToString(), 0, True))
                Me.Draw_Row_String(w, _Resources(50), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ExifTag.SensingMethod.ToString(), 0, True))
                If ExifPage IsNot Nothing Then
                    Me.AddTextRow(w, _Resources(51), ExifPage.Tag(RenraRia.Picture.ExifTag.BodySerialNumber), ExifPage, RenraRia.Picture.ExifTag.BodySerialNumber, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                End If

                Me.Draw_Row_String(w, _Resources(52), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.MeteringMode.ToString(), 0, True))
                Me.Draw_Row_String(w, _Resources(53), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.Flash.ToString(), 0, True))
                Me.Draw_Row_String(w, _Resources(54), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.LightSource.ToString(), 0, True))
                Me.Draw_Row_String(w, _Resources(55), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, "CustomImageProcessing", 0, True))
                ' If the first WhiteBalance lookup yields Nothing or an empty string, the same
                ' lookup is made once more and that result is used. It can still be Nothing, in
                ' which case no row is drawn.
                Dim Value As String = Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.WhiteBalance.ToString(), 0, True)
                If String.IsNullOrEmpty(Value) Then Value = Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.WhiteBalance.ToString(), 0, True)
                Me.Draw_Row_String(w, _Resources(56), Value)
                ' SceneCaptureType follows the same lookup-then-repeat pattern as WhiteBalance
                ' above.
                Value = Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.SceneCaptureType.ToString(), 0, True)
                If String.IsNullOrEmpty(Value) Then Value = Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.SceneCaptureType.ToString(), 0, True)
                Me.Draw_Row_String(w, _Resources(57), Value)
                Me.Draw_Row_String(w, _Resources(58), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.BrightnessValue.ToString(), 0, True))
                Me.Draw_Row_String(w, _Resources(59), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ExifTag.Gamma.ToString(), 0, True))
                ' The lens rows need the Exif sub-directory for their tags. LensSpecification is
                ' read through the translator rather than from a tag.
                If ExifPage IsNot Nothing Then
                    Me.AddTextRow(w, _Resources(60), ExifPage.Tag(RenraRia.Picture.ExifTag.LensMake), ExifPage, RenraRia.Picture.ExifTag.LensMake, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.AddTextRow(w, _Resources(61), ExifPage.Tag(RenraRia.Picture.ExifTag.LensModel), ExifPage, RenraRia.Picture.ExifTag.LensModel, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                    Me.Draw_Row_String(w, _Resources(62), Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, RenraRia.Picture.ExifTag.LensSpecification.ToString(), 0, True))
                    Me.AddTextRow(w, _Resources(63), ExifPage.Tag(RenraRia.Picture.ExifTag.LensSerialNumber), ExifPage, RenraRia.Picture.ExifTag.LensSerialNumber, False, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
                End If

                Dim workerArr() As String
                ' Filter with Include True and text comparison keeps only the maker-note names
                ' that contain resource 105, ignoring case. When nothing matches, it returns an
                ' empty array whose upper bound is -1, so both loops below run zero times.
                workerArr = Me.mv_ExifTranslate.GetList(ExifInfoBook.DefinitionList.MakerNotes)
                workerArr = Filter(workerArr, _Resources(105), True, CompareMethod.Text)
                For j As Integer = 0 To workerArr.GetUpperBound(0)
                    ' Only names that passed the filter are checked. A name qualifies when its
                    ' last four characters equal resource 105, or when it contains resource 106.
                    ' Each match adds a row labelled with resource 61.
                    If StrComp(Right(workerArr(j), 4), _Resources(105), CompareMethod.Text) = 0 OrElse _
                                InStr(workerArr(j), _Resources(106), CompareMethod.Text) > 0 Then
                        Me.Draw_Row_String(w, _Resources(61), _
                                           Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, workerArr(j), 0, True))
                    End If
                Next
                For j As Integer = 0 To workerArr.GetUpperBound(0)
                    ' Names whose last eight characters equal resource 107 get a row labelled with
                    ' resource 62. Right returns the whole string when the name is shorter than
                    ' eight characters.
                    If StrComp(Right(workerArr(j), 8), _Resources(107), CompareMethod.Text) = 0 Then
                        Me.Draw_Row_String(w, _Resources(62), _
                                           Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, workerArr(j), 0, True))
                    End If
                Next
                ' Only Nothing is tested here, so an empty LensInfo value still adds a row.
                Value = Me.mv_ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, "LensInfo", 0, True)
                If Value IsNot Nothing Then
                    Me.Draw_Row_String(w, _Resources(62), Value)
                End If

                w = Me.mv_MainGrid.Sections(_Resources(64))
                ' In edit mode the GPS section is always visible so coordinates can be entered.
                ' Otherwise it becomes visible only when the main page has a GPS pointer.
                If Me.mv_Edit Then w.Show()

                If Page.TagExists(ExifTag.GPSIFDPointer) Then
                    w.Show()
                    Try
                        ' The GPS sub-directory is taken from the pointer tag's Value. Each row is
                        ' built from two lookups in that directory, a reference tag and a value
                        ' tag. The main Page and the GPSTag ids are also passed to each row.
                        Dim GPSPage As RenraRia.Picture.IFD = CType(Page.Tag(RenraRia.Picture.ExifTag.GPSIFDPointer).Value,
                                                                      RenraRia.Picture.IFD)
                        Me.AddGpsCoordinateRow(w, _Resources(64), GPSPage.Tag(RenraRia.Picture.GPSTag.GPSLatitudeRef), GPSPage.Tag(RenraRia.Picture.GPSTag.GPSLatitude), Page, _
                                        RenraRia.Picture.GPSTag.LatitudeRef, RenraRia.Picture.GPSTag.Latitude, ExifView.GPSInfo.GPSType.Latitude)
                        Me.AddGpsCoordinateRow(w, _Resources(65), GPSPage.Tag(RenraRia.Picture.GPSTag.GPSLongitudeRef), GPSPage.Tag(RenraRia.Picture.GPSTag.GPSLongitude), Page, _
                                        RenraRia.Picture.GPSTag.LongitudeRef, RenraRia.Picture.GPSTag.Longitude, ExifView.GPSInfo.GPSType.Longitude)
                        ' The altitude row uses the masked variant with the Height type and the
                        ' extra argument 99999.
                        Me.AddGpsMaskedRow(w, _Resources(66), GPSPage.Tag(RenraRia.Picture.GPSTag.AltitudeRef), GPSPage.Tag(RenraRia.Picture.GPSTag.Altitude),
                                               Page,
                                               RenraRia.Picture.GPSTag.AltitudeRef,
                                               RenraRia.Picture.GPSTag.Altitude,
                                               ExifView.GPSInfo.GPSType.Height,
                                               99999)
                        GPSPage = Nothing
                    Catch ex As NullReferenceException
                        ' On a NullReferenceException the three GPS rows are drawn again with
                        ' Nothing tag values. They are still bound to Page and the tag ids, so the
                        ' user can enter values. Rows added before the exception remain in the
                        ' section.
                        Me.AddGpsCoordinateRow(w, _Resources(64), Nothing, Nothing, Page, _
                                        RenraRia.Picture.GPSTag.LatitudeRef, RenraRia.Picture.GPSTag.Latitude, ExifView.GPSInfo.GPSType.Latitude)
                        Me.AddGpsCoordinateRow(w, _Resources(65), Nothing, Nothing, Page, _
                                        RenraRia.Picture.GPSTag.LongitudeRef, RenraRia.Picture.GPSTag.Longitude, ExifView.GPSInfo.GPSType.Longitude)
                        Me.AddGpsMaskedRow(w, _Resources(66), Nothing, Nothing, Page, _
                                               RenraRia.Picture.GPSTag.AltitudeRef, RenraRia.Picture.GPSTag.Altitude, ExifView.GPSInfo.GPSType.Height, 99999)
                    End Try
                Else
                    ' Without a GPS pointer, empty GPS rows are still created. In view mode they
                    ' stay hidden because the section was not shown.
                    Me.AddGpsCoordinateRow(w, _Resources(64), Nothing, Nothing, Page, _
                                    RenraRia.Picture.GPSTag.LatitudeRef, RenraRia.Picture.GPSTag.Latitude, ExifView.GPSInfo.GPSType.Latitude)
                    Me.AddGpsCoordinateRow(w, _Resources(65), Nothing, Nothing, Page, _
                                    RenraRia.Picture.GPSTag.LongitudeRef, RenraRia.Picture.GPSTag.Longitude, ExifView.GPSInfo.GPSType.Longitude)
                    Me.AddGpsMaskedRow(w, _Resources(66), Nothing, Nothing, Page, _
                                           RenraRia.Picture.GPSTag.AltitudeRef, RenraRia.Picture.GPSTag.Altitude, ExifView.GPSInfo.GPSType.Height, 99999)
                End If

                'refresh the row height
                For i As Integer = 0 To .Rows.Count - 1
                    With .Rows(i)
                        ' Heights are recomputed only after every row exists. GetPreferredHeight
                        ' with AllCells measures all cells of the row, and the True argument asks
                        ' for a fixed height, so multi-line text values fit their rows.
                        .Height = .GetPreferredHeight(.Index, DataGridViewAutoSizeRowMode.AllCells, True)
                    End With
                Next

            Finally
                ' Filter is applied to the finished grid before layout resumes. Both run even when
                ' the Try block returned early or threw.
                .Filter()
                .ResumeLayout()
            End Try
        End With

    End Sub


    ''' <summary>
    ''' The detail grid uses the same once-only guard with its own flag. It shares mv_bExifInitial
    ''' with the main grid, so the translator is built from the first Tiff either grid receives. The
    ''' Tiff is then handed to the detail grid's SetExif.
    ''' </summary>
    Private Sub DrawDetailGrid(ByVal Tiff As RenraRia.Picture.Tiff)
        If _Picture Is Nothing Then Return
        If mv_bDrawedDetail Then Return
        mv_bDrawedDetail = True

        If Not (Me.mv_bExifInitial) Then
            If mv_ExifTranslate Is Nothing Then Return
            mv_ExifTranslate.MakeSet(Tiff)
            mv_bExifInitial = True
        End If

        With mv_DetailGrid
            .SetExif(Tiff)
        End With
    End Sub

    ''' <summary>
    ''' The translator is returned as it is. It is Nothing when none was assigned, and unprepared
    ''' until one of the draw methods has run MakeSet.
    ''' </summary>
    Public ReadOnly Property ExifTransLateTags As ExifTranslateTags
        Get
            Return Me.mv_ExifTranslate
        End Get
    End Property

#Region " "
#Region "Draw_Row_String"
    ''' <summary>
    ''' Builds a read-only two-cell row: the label with ";" appended, then the value. A Nothing
    ''' value returns Nothing without touching the section, so callers can pass lookup results
    ''' directly. Any exception returns Nothing. The row may already be in the section if the
    ''' failure came after Rows.Add.
    ''' </summary>
    Private Function Draw_Row_String(ByVal Section As RenraRia.Dialog.Routinen.Controls.Grid.Section, ByVal FieldName As String, ByVal Value As String) As System.Windows.Forms.DataGridViewRow
        If Value Is Nothing Then Return Nothing
        Dim Result As System.Windows.Forms.DataGridViewRow
        With Section
            Try
                Dim R As New System.Windows.Forms.DataGridViewRow

                Dim C As New System.Windows.Forms.DataGridViewTextBoxCell
                C.Value = FieldName & ";"
                R.Cells.Add(C)

                C = New System.Windows.Forms.DataGridViewTextBoxCell
                C.Value = Value
                R.Cells.Add(C)
                ' The row is added to the section before its cells are made read-only, because the
                ' read-only settings are applied to the row after Rows.Add.
                .Rows.Add(R)

                With R
                    .Cells(0).ReadOnly = True
                    .Cells(1).ReadOnly = True
                End With
                Result = R
            Catch ex As System.Exception
                Return Nothing
            End Try
        End With
        Return Result
    End Function
#End Region

#Region "Draw_Row_DateTime"
    Private Function Draw_Row_DateTime(ByVal Section As RenraRia.Dialog.Routinen.Controls.Grid.Section, ByVal FieldName As String, ByVal Info As List(Of IFDTag), ByVal Page As IFD, ByVal ParamArray Tags() As ExifTag) As System.Windows.Forms.DataGridViewRow
        ' Nothing is returned only when Info is Nothing or empty and no tag ids were given. An
        ' empty Info with tag ids still yields an editable date row.
        If Info Is Nothing OrElse Info.Count = 0 Then
            If Tags Is Nothing OrElse Tags.Length = 0 Then Return Nothing
        End If
        Dim Result As System.Windows.Forms.DataGridViewRow
        With Section
            Try
                Dim R As New System.Windows.Forms.DataGridViewRow
                Dim C As System.Windows.Forms.DataGridViewCell
                C = New System.Windows.Forms.DataGridViewTextBoxCell
                C.Value = FieldName & ";"
                R.Cells.Add(C)

                ' The second cell is a date-time picker in the ExifDateTime0231 format. It starts
                ' with the raw Value of the first info tag, if there is one.
                C = New RenraRia.Grid.WPDateTimePickerCell(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.ExifDateTime0231)
                If Not (Info.Count <= 0) Then
                    C.Value = Info(0).Value
                End If
                ' A placeholder node without an IFDTag is created for every requested tag id, each
                ' bound to Page, in the order the ids were passed.
                Dim IInfoCollection As New List(Of ExifView.IFDTreeNodeEXIF)
                For Each T As ExifTag In Tags
                    IInfoCollection.Add(New ExifView.IFDTreeNodeEXIF(Nothing, Page, T, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0))
                Next
                Dim Found As Boolean = False
                ' Each info tag is attached to the placeholder with the same tag id. The first
                ' match replaces the cell value with that node's ReadInfo. Example: Info =
                ' [Digitized] with Tags = [Original, Digitized] leaves Original empty, fills
                ' Digitized, and shows its value. Info tags that match no placeholder are added as
                ' extra nodes.
                For Each Info1 As IFDTag In Info
                    Dim IsAdded As Boolean = False
                    For ix As Integer = 0 To IInfoCollection.Count - 1
                        Dim Info2 As ExifView.IFDTreeNodeEXIF = IInfoCollection(ix)
                        If Info2.ExifTag = Info1.Tag Then
                            Info2.IFDTag = Info1
                            If Not (Found) Then
                                C.Value = Info2.ReadInfo()
                                Found = True
                            End If
                            IsAdded = True
                        End If
                        Info2 = Nothing
                    Next
                    If IsAdded Then Continue For
                    IInfoCollection.Add(New ExifView.IFDTreeNodeEXIF(Info1, Page, Info1.Tag, ExifView.IFDTreeNodeEXIF.UserCommentType.Unknown, 0))
                Next
                ' The cell's Tag holds every node, placeholders included. The example above
                ' therefore stores two nodes even though only one tag exists.
                C.Tag = IInfoCollection.ToArray
                R.Cells.Add(C)
                .Rows.Add(R)

                With R
                    .Cells(0).ReadOnly = True
                    ' The label cell is always read-only. The date cell can be edited only when
                    ' the view is in edit mode.
                    If Me.mv_Edit Then
                        .Cells(1).ReadOnly = False
                    Else
                        .Cells(1).ReadOnly = True
                    End If
                End With
                Result = R
            Catch ex As System.Exception
                Return Nothing
            End Try
        End With
        Return Result
    End Function
#End Region

#End Region

End Class
