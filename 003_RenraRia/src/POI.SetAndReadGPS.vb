Imports System.Globalization
Imports RenraRia
Imports RenraRia.MessageBox

Partial Public Class POI
    Inherits System.Windows.Forms.Form

#Region "POI Setzen"

    Private Sub MetaFileSetPOI(ByVal Handler As Object, ByVal Args As System.EventArgs) Handles btnSetGPS.Click
        ' Handler for btnSetGPS. It writes the coordinates and altitude of the current POI grid
        ' row into the GPS IFD of each file selected in _FileView. Before overwriting existing GPS
        ' data it asks the user, unless the user has already answered All. Afterwards it refreshes
        ' the thumbnails and reports how many files were saved.
        If _FileView Is Nothing Then Exit Sub

        ' CurrentCellAddress.Y is -1 when the grid has no current cell. That case is reported with
        ' a message instead of indexing Rows.
        Dim iRow As Integer = grdPOIList.CurrentCellAddress.Y

        If iRow = -1 Then
            Message.Show(_Resources(66), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        Dim Row As DataGridViewRow = grdPOIList.Rows(grdPOIList.CurrentCellAddress.Y)
        ' Section rows are group header rows in the grid and carry no coordinates, so they are
        ' rejected with their own message.
        If TypeOf Row Is RenraRia.Dialog.Routinen.Controls.Grid.SectionRow Then
            Message.Show(_Resources(67), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        Dim _lat As Types.Latitude, _lon As Types.Longitude
        Dim _alt As Double
        ' Cells 1 to 3 hold latitude, longitude and altitude. If a cell holds an incompatible
        ' type, the implicit conversion throws. The error is shown and the operation ends before
        ' any file is touched.
        Try
            _lat = Row.Cells(1).Value
            _lon = Row.Cells(2).Value
            _alt = Row.Cells(3).Value
        Catch ex As Exception
            Message.Show(ex.Message, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Exit Sub
        End Try

        ' Both coordinates must be present and non-empty. Altitude is not checked here, because a
        ' value of zero is handled below by deleting the altitude tags.
        If _lat Is Nothing OrElse _lat.IsEmpty OrElse _lon Is Nothing OrElse _lon.IsEmpty Then
            Message.Show(_Resources(68), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub
        End If

        ' The rational arrays and hemisphere strings are built once, outside the file loop,
        ' because the same values are written to every file.
        Dim latRational() As Types.Bruch = _lat.toRational
        Dim lonRational() As Types.Bruch = _lon.toRational

        Dim latSphere As String = _lat.Sphere
        Dim lonSphere As String = _lon.Sphere

        ' Altitude is stored as an unsigned rational, and its sign goes into a separate reference
        ' byte. For example, -12.5 becomes Bruch_UINT(12.5) with altRefValue 1, while 340 becomes
        ' Bruch_UINT(340) with altRefValue 0.
        Dim altRef As Types.Bruch = New Types.Bruch_UINT(Math.Abs(_alt))
        Dim altRefValue As Byte = 0
        If _alt < 0 Then altRefValue = 1

        Dim SelectedFiles() As File.FileInfo = _FileView.SelectedFiles()

        Dim SelectedFilesCount As Integer = SelectedFiles.Length
        ' ProgressStart returns nTot, the threshold used below to decide when the status bar is
        ' refreshed. ProgressText is the suffix shown after the running row number.
        Dim nTot As Integer = ProgressStart(SelectedFilesCount)
        Dim ProgressText As String = ";" & SelectedFilesCount.ToString & "#įȡ"

        Dim nRow As Integer = 0
        ' nCurrent starts at -1, so the first increment makes it 0. It counts files since the last
        ' status-bar refresh.
        Dim nCurrent As Integer = -1

        Dim nExifWrite As Integer = 0

        ' Set once the user answers All, which suppresses the overwrite prompt for all remaining
        ' files.
        Dim bNoShow As Boolean = False

        Try
            ' The watcher stays suspended while files are saved. It is resumed in the outer
            ' Finally even when the user cancels or an exception escapes.
            _FileView.SuspendWatcher()

            For Each file As File.FileInfo In SelectedFiles
                nRow += 1

                nCurrent += 1
                Try
                    ' Three kinds of file are skipped silently: types that cannot take metadata,
                    ' images with ImageType below 1, and read-only files. Continue For still runs
                    ' the inner Finally, so progress keeps advancing.
                    If Not Picture.Picture.IsFileTypeMetaWriteable(file.DisplayName) Then Continue For
                    Using Tmp As New Picture.Picture(file, False, False)
                        If Tmp.ImageType < 1 Then Continue For

                        If Tmp.IsReadOnly Then Continue For

                        Dim Exif As Picture.Tiff = Tmp.ExifObject
                        ' A file without Exif gets a fresh Tiff imported. ExifObject is read again
                        ' after the import, and the file is skipped if it is still Nothing.
                        If Exif Is Nothing Then
                            Exif = New Picture.Tiff
                            Tmp.ExifImport(Exif)
                            Exif = Tmp.ExifObject
                            If Exif Is Nothing Then Continue For
                        End If

                        Dim Index As Picture.IFD = Exif.GetIFDByDef(Picture.IFDPos.GPSIFD)
                        ' When the GPS IFD is missing, it is created if needed and looked up
                        ' again. The With block below relies on this second lookup returning an
                        ' IFD.
                        If Index Is Nothing Then
                            If Not Exif.GPSExists Then
                                Exif.GPSCreate()
                            End If
                            Index = Exif.GetIFDByDef(Picture.IFDPos.GPSIFD)
                        End If

                        With Index
                            ' When both latitude and longitude tags already exist, the old values
                            ' are decoded and shown beside the new ones for confirmation. Any
                            ' exception while reading the old tags is swallowed, and the new
                            ' values are then written without asking.
                            Try
                                If Not bNoShow Then
                                    Dim latData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLatitude)
                                    Dim lonData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLongitude)
                                    If Not lonData Is Nothing AndAlso Not latData Is Nothing Then
                                        Dim latRef As String = "O"
                                        Dim lonRef As String = "D"

                                        Dim XAlt As Double = 0

                                        Dim latRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLatitudeRef)
                                        Dim lonRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLongitudeRef)
                                        ' Stored reference strings may carry trailing NUL padding,
                                        ' which is trimmed before parsing. The initial defaults
                                        ' apply only when the tag is absent.
                                        If Not latRefTagData Is Nothing Then latRef = CStr(latRefTagData.Value).TrimEnd(New Char() {Char.MinValue})
                                        If Not lonRefTagData Is Nothing Then lonRef = CStr(lonRefTagData.Value).TrimEnd(New Char() {Char.MinValue})

                                        Dim Lat As Types.Latitude = CType(Types.GeoCoordinate.FromValues(latData.Value, latRef), Types.Latitude)
                                        Dim Lon As Types.Longitude = CType(Types.GeoCoordinate.FromValues(lonData.Value, lonRef), Types.Longitude)

                                        Dim altData As Picture.IFDTag = Index.Tag(Picture.GPSTag.Altitude)
                                        Dim altRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.AltitudeRef)
                                        If Not altData Is Nothing Then
                                            XAlt = DirectCast(altData.Value, Types.Bruch).ToDouble
                                        End If
                                        ' A non-zero AltitudeRef marks the stored altitude as
                                        ' below the reference, so the old value shown in the
                                        ' prompt is negated.
                                        If Not altRefTagData Is Nothing AndAlso CInt(altRefTagData.Value) <> 0 Then XAlt *= -1

                                        ' Each answer has its own effect. Cancel leaves the method
                                        ' at once: the outer Finally still stops progress and
                                        ' resumes the watcher, but there is no thumbnail refresh
                                        ' and no summary. No skips only this file. All writes this
                                        ' file and stops further prompts. Yes writes this file.
                                        Select Case Message.Show(String.Format(_Resources(70), Environment.NewLine, ControlChars.Tab,
                                                                               Lat.ToString(Types.GeoCoordinate.ViewFormat.German),
                                                                               Lon.ToString(Types.GeoCoordinate.ViewFormat.German),
                                                                               _lat.ToString(Types.GeoCoordinate.ViewFormat.German),
                                                                               _lon.ToString(Types.GeoCoordinate.ViewFormat.German),
                                                                               XAlt, _alt),
                                                                 _Resources(69), eIcon.Question, eButton.YesNoAllCancel, eButton.All, "")
                                            Case eButton.Cancel : Exit Sub
                                            Case eButton.No : Continue For
                                            Case eButton.All : bNoShow = True
                                            Case eButton.Yes
                                        End Select
                                    End If
                                End If
                            Catch

                            End Try

                            ' Latitude and longitude are each written as a pair: the hemisphere
                            ' reference string and the rational degree values.
                            .TagAdd(Picture.GPSTag.GPSLatitudeRef, latSphere)
                            .TagAdd(Picture.GPSTag.GPSLatitude, latRational)

                            .TagAdd(Picture.GPSTag.GPSLongitudeRef, lonSphere)
                            .TagAdd(Picture.GPSTag.GPSLongitude, lonRational)

                            ' An altitude of exactly 0 removes any existing altitude tags instead
                            ' of storing zero. Any other value writes the reference byte and the
                            ' unsigned magnitude.
                            Select Case _alt
                                Case 0
                                    .TagDelete(Picture.GPSTag.AltitudeRef)
                                    .TagDelete(Picture.GPSTag.Altitude)
                                Case Else
                                    .TagAdd(Picture.GPSTag.AltitudeRef, altRefValue)
                                    .TagAdd(Picture.GPSTag.Altitude, altRef)
                            End Select
                        End With

                        ' Save returns whether the file was written. Only successful saves are
                        ' counted in the summary.
                        If Tmp.Save("") Then
                            nExifWrite += 1
                        End If
                    End Using
                Finally
                    ' The status bar is updated when nCurrent reaches nTot, and the counter is
                    ' then reset to 0. With nTot = 3, the first update comes at the 4th file
                    ' (counter 0,1,2,3) and later ones every 3 files. With nTot = 0, every file
                    ' updates.
                    If nCurrent >= nTot Then
                        nCurrent = 0
                        Me.staProgress.PerformStep()
                        Me.Status.Text = nRow.ToString & ProgressText & file.DisplayName
                        Me.StatusStrip.Update()
                    End If
                End Try
            Next

            ' After the loop the bar is forced to the full count, because stepping happens only at
            ' intervals.
            _FileView.RefreshThumbnails(SelectedFiles)
            Me.staProgress.Value = SelectedFilesCount
            Me.Status.Text = SelectedFilesCount.ToString + ProgressText
            Me.StatusStrip.Update()

            ' The popup compares the number of saved files with the number of selected files.
            ' Skipped or failed files make up the difference.
            Message.ShowPopup(Me, 2.5F, String.Format(_Resources(63), nExifWrite, SelectedFiles.Length), _Resources(62), eIcon.Information, eButton.Ok, eButton.Ok, "")
        Finally
            ProgressStop()
            _FileView.ResumeWatcher()
        End Try
    End Sub

    ''' <summary>
    ''' Handler for btnReadGPS. It reads GPS latitude, longitude and altitude from the focused file
    ''' and fills the editor fields, so a new POI can be created from the image.
    ''' </summary>
    Private Sub MetaFileGetPOI(ByVal Handler As Object, ByVal Args As System.EventArgs) Handles btnReadGPS.Click
        If _FileView Is Nothing Then Exit Sub
        With _FileView
            Dim PictureInfo As Thumbnail.PictureInfo = Nothing
            Dim file As File.FileInfo = .GetFileFocus(PictureInfo)

            If file Is Nothing Then
                Message.Show(Me, _Resources(71), "", eIcon.Information, eButton.Ok, eButton.None, "")
                Exit Sub
            End If

            ' Each expected failure throws ApplicationException with a resource text, which is
            ' shown as information. Any other exception is shown as a warning, wrapped in resource
            ' 79.
            Using Pic As New Picture.Picture(file, False, False)
                Try
                    ' ImageType -1 and 0 are reported with different messages. Any other value
                    ' continues.
                    If Pic.ImageType = -1 Then Throw New ApplicationException(_Resources(72))
                    If Pic.ImageType = 0 Then Throw New ApplicationException(_Resources(73))

                    Dim Exif As Picture.Tiff = Pic.ExifObject
                    If Exif Is Nothing Then Throw New ApplicationException(_Resources(74))

                    Dim Index As Picture.IFD = Exif.GetIFDByDef(Picture.IFDPos.GPSIFD)
                    If Index Is Nothing Then Throw New ApplicationException(_Resources(75))

                    Dim latRef As String = "O"

                    Dim latRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLatitudeRef)
                    If Not latRefTagData Is Nothing Then latRef = CStr(latRefTagData.Value).TrimEnd(New Char() {Char.MinValue})

                    Dim latData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLatitude)
                    If latData Is Nothing Then Throw New ApplicationException(_Resources(76))
                    ' FromValues returning Nothing means the tag data could not be decoded.
                    ' Latitude and longitude share message 78 for this case.
                    Dim Lat As Types.GeoCoordinate = Types.GeoCoordinate.FromValues(latData.Value, latRef)

                    If Lat Is Nothing Then Throw New ApplicationException(_Resources(78))

                    ' Latitude is stored in its control before longitude is read. If the longitude
                    ' step fails, geoLatitude keeps the newly read value.
                    geoLatitude.Value = Lat

                    Dim lonRef As String = "D"

                    Dim lonRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLongitudeRef)
                    If Not lonRefTagData Is Nothing Then lonRef = CStr(lonRefTagData.Value).TrimEnd(New Char() {Char.MinValue})

                    Dim lonData As Picture.IFDTag = Index.Tag(Picture.GPSTag.GPSLongitude)
                    If lonData Is Nothing Then Throw New ApplicationException(_Resources(77))
                    Dim Lon As Types.GeoCoordinate = Types.GeoCoordinate.FromValues(lonData.Value, lonRef)

                    If Lon Is Nothing Then Throw New ApplicationException(_Resources(78))

                    geoLongitude.Value = Lon

                    Dim altData As Picture.IFDTag = Index.Tag(Picture.GPSTag.Altitude)
                    ' A missing altitude tag sets the height to 0. Only an AltitudeRef of exactly
                    ' 1 negates the stored magnitude.
                    If altData Is Nothing Then
                        numHeight.Value = 0
                    Else
                        Dim xAltitude As Double = DirectCast(altData.Value, Types.Bruch).ToDouble

                        Dim altRefTagData As Picture.IFDTag = Index.Tag(Picture.GPSTag.AltitudeRef)
                        If Not altRefTagData Is Nothing AndAlso CInt(altRefTagData.Value) = 1 Then xAltitude *= -1
                        numHeight.Value = xAltitude
                    End If

                    ' Radius, priority and name are reset for a new POI. The priority combo
                    ' selects the item whose Value is 10000, and falls back to a fixed text when
                    ' no such item exists.
                    numRadius.Value = 0.1

                    Dim bfound As Boolean = False
                    For Each com As ComboboxItem In cmbPriority.Items
                        If com.Value = 10000 Then
                            cmbPriority.Text = com.Text
                            cmbPriority.SelectedItem = com
                            bfound = True
                            Exit For
                        End If
                    Next
                    If Not bfound Then cmbPriority.Text = "4Ĵȳ̲б"

                    txtPOI.Text = ""

                    ' Both coordinate controls are flagged Dirty only after every field has been
                    ' filled successfully.
                    geoLatitude.Dirty = True
                    geoLongitude.Dirty = True
                Catch ex As ApplicationException
                    Message.Show(Me, ex.Message, "", eIcon.Information, eButton.Ok, eButton.None, "")
                Catch ex As Exception
                    Message.Show(Me, String.Format(_Resources(79), ex.Message), "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
                End Try
            End Using
        End With
    End Sub

    ''' <summary>
    ''' A Ctrl+click on a section header row opens the header editor. Plain clicks, clicks on data
    ''' rows and clicks on the column header row (RowIndex -1) do nothing here.
    ''' </summary>
    Private Sub grdPOIList_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdPOIList.CellClick
        If e.RowIndex = -1 Then Exit Sub

        If My.Computer.Keyboard.CtrlKeyDown Then
            If TypeOf grdPOIList.Rows(e.RowIndex) Is RenraRia.Dialog.Routinen.Controls.Grid.SectionRow Then
                With DirectCast(grdPOIList.Rows(e.RowIndex), RenraRia.Dialog.Routinen.Controls.Grid.SectionRow).Section
                    Using dlg As New DlgGridSectionHeaderEdit(grdPOIList, grdPOIList.Rows(e.RowIndex), .Name, .HeaderRow.ForeColor, .HeaderRow.BackColor)
                        Try
                            ' The Result handler is attached only while the dialog is shown. The
                            ' Finally removes it even if ShowDialog throws.
                            AddHandler dlg.Result, AddressOf SectionHeaderEdit_Result
                            dlg.ShowDialog(Me)
                        Finally
                            RemoveHandler dlg.Result, AddressOf SectionHeaderEdit_Result
                        End Try
                    End Using
                End With
            End If
        End If
    End Sub

#End Region

#Region "Batch"

    Public Property BatchView() As Batch.View
        Get
            Return _BatchView
        End Get
        Set(value As Batch.View)
            _BatchView = value
        End Set
    End Property

    ''' <summary>
    ''' Adds three EXIF value sets to the batch view, in order: latitude, longitude and altitude of
    ''' the current row. Unlike the file handler, a missing current row or a section row returns
    ''' silently. DirectCast throws if a cell holds a different type.
    ''' </summary>
    Private Sub MetaBatchSetPOI(ByVal Handler As Object, ByVal Args As System.EventArgs) Handles btnSerialSet.Click
        If _BatchView Is Nothing Then Exit Sub
        With grdPOIList.CurrentCellAddress
            Dim iRow As Integer = .Y

            If iRow = -1 Then Exit Sub

            Dim Row As DataGridViewRow = grdPOIList.Rows(.Y)

            If TypeOf Row Is RenraRia.Dialog.Routinen.Controls.Grid.SectionRow Then Exit Sub

            _BatchView.AddValueSet(Batch.MetaType.EXIF, "", DirectCast(Row.Cells(1).Value, Types.Latitude).ToString(Types.GeoCoordinate.ViewFormat.Double))
            _BatchView.AddValueSet(Batch.MetaType.EXIF, "", DirectCast(Row.Cells(2).Value, Types.Longitude).ToString(Types.GeoCoordinate.ViewFormat.Double))
            ' Altitude is formatted with a fixed specific culture, so the number text does not
            ' depend on the UI culture.
            _BatchView.AddValueSet(Batch.MetaType.EXIF, "", DirectCast(Row.Cells(3).Value, Double).ToString(CultureInfo.CreateSpecificCulture("`ŪȮ͗ђ")))
        End With
    End Sub

#End Region

#Region "Suche"

    Public Property SearchView() As Search.Formular
        Get
            Return _SearchView
        End Get
        Set(value As Search.Formular)
            _SearchView = value
        End Set
    End Property

    ''' <summary>
    ''' If the whole row is selected, two criteria are added: an area criterion from latitude,
    ''' longitude and the radius in cell 4, and an IPTC criterion on the name in cell 0. Otherwise
    ''' the column of the current cell picks a single criterion. Every criterion is linked with OR.
    ''' </summary>
    Private Sub SearchLink(ByVal Handler As Object, ByVal Args As System.EventArgs) Handles btnSearchSet.Click
        If _SearchView Is Nothing Then Exit Sub
        With grdPOIList.CurrentCellAddress
            Dim iRow As Integer = .Y

            If iRow = -1 Then Exit Sub

            Dim Row As DataGridViewRow = grdPOIList.Rows(.Y)

            If TypeOf Row Is RenraRia.Dialog.Routinen.Controls.Grid.SectionRow Then Exit Sub

            If Row.Selected Then
                Dim Misc As New Search.SearchMisc
                Misc.Compare = CompareMethod.Binary
                Misc.FindIt = Search.SearchFind.True
                Misc.Link = Search.SearchBoolean.OR
                Misc.Variable = ""
                ' Value is a parameterised property: the two coordinates select the point, and the
                ' assigned Double from cell 4 is the radius.
                Misc.Value(CType(Row.Cells(1).Value, Types.Latitude), CType(Row.Cells(2).Value, Types.Longitude)) = CDbl(Row.Cells(4).Value)
                _SearchView.SearchAdd(Misc)
                _SearchView.SearchAdd(New Search.SearchIPTC With {.Compare = CompareMethod.Binary, .FindIt = Search.SearchFind.True, .Link = Search.SearchBoolean.OR, .Variable = "", .Value = CStr(Row.Cells(0).Value)})
            Else
                ' Each column maps to one criterion. Column 0 gives an IPTC name criterion.
                ' Columns 1 and 2 give GPS Exif criteria as double-format text. Column 3 gives the
                ' altitude as unsigned rational text. Columns 4 and 5 give the same area criterion
                ' as a full-row selection. Any other column adds nothing.
                Select Case .X
                    Case 0 : _SearchView.SearchAdd(New Search.SearchIPTC With {.Compare = CompareMethod.Binary, .FindIt = Search.SearchFind.True, .Link = Search.SearchBoolean.OR, .Variable = "", .Value = CStr(Row.Cells(0).Value)})
                    Case 1 : _SearchView.SearchAdd(New Search.SearchExif With {.Compare = CompareMethod.Binary, .FindIt = Search.SearchFind.True, .IfDType = Search.SearchTiffLocation.GPS, .Link = Search.SearchBoolean.OR, .Variable = "", .Value = CType(Row.Cells(1).Value, Types.Latitude).ToString(Types.GeoCoordinate.ViewFormat.Double)})
                    Case 2 : _SearchView.SearchAdd(New Search.SearchExif With {.Compare = CompareMethod.Binary, .FindIt = Search.SearchFind.True, .IfDType = Search.SearchTiffLocation.GPS, .Link = Search.SearchBoolean.OR, .Variable = "", .Value = CType(Row.Cells(2).Value, Types.Longitude).ToString(Types.GeoCoordinate.ViewFormat.Double)})
                    ' The altitude is converted through Bruch_UINT, which is the same conversion
                    ' the writer applies to the absolute altitude.
                    Case 3 : _SearchView.SearchAdd(New Search.SearchExif With {.Compare = CompareMethod.Binary, .FindIt = Search.SearchFind.True, .IfDType = Search.SearchTiffLocation.GPS, .Link = Search.SearchBoolean.OR, .Variable = "", .Value = New Types.Bruch_UINT(CDbl(Row.Cells(3).Value)).ToString(True)})
                    Case 4, 5
                        Dim Misc As New Search.SearchMisc
                        Misc.Compare = CompareMethod.Binary
                        Misc.FindIt = Search.SearchFind.True
                        Misc.Link = Search.SearchBoolean.OR
                        Misc.Variable = ""
                        Misc.Value(CType(Row.Cells(1).Value, Types.Latitude), CType(Row.Cells(2).Value, Types.Longitude)) = CDbl(Row.Cells(4).Value)
                        _SearchView.SearchAdd(Misc)
                End Select
            End If
        End With
    End Sub

#End Region
End Class
