Imports Thumbnail.Manager
Imports RenraRia.ControlsEx

Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource


    ''' <summary>
    ''' Loads points of interest into the grid's sections from GPX files, tab-separated text or the
    ''' form's own file format, exports them, and tags selected pictures with the name of the
    ''' nearest point. Long loops are wrapped by ProgressStart and ProgressStop, which share the
    ''' _ActionAbort flag with the abort button and return the step size used to pace status
    ''' updates. SelectWayPoints turns chosen grid sections into waypoints with radius and priority.
    ''' btnSearchMeta_Click compares each picture's EXIF GPS position, decoded by AdressZuWGS84,
    ''' against those waypoints and writes the best match into the picture's IPTC data.
    ''' btnImportNEW_Click saves pending changes only when the form is dirty, reusing a save path
    ''' stored in the property file or creating it on first use.
    ''' </summary>
    Private Sub btnImportNEW_Click(sender As Object, e As EventArgs)
        If _Dirty Then
            Dim prop As INI.FileBase = PropertyFile()
            ' The section must exist before Item is read with the create flag, so the With block
            ' always has a section object to work on.
            prop.SectionAddIfNotExist("global revision info", True)
            Dim sNewRevisionPath As String
            With prop.Item("global revision info", True)
                ' A stored path from an earlier save is reused as is, so the folder below is only
                ' built and checked on the first save.
                sNewRevisionPath = .KeyExt("letzte pois", "")
                If String.IsNullOrEmpty(sNewRevisionPath) Then
                    sNewRevisionPath = DocumentPath() & IO.Path.DirectorySeparatorChar & "" _
                                      & IO.Path.DirectorySeparatorChar & "global revision info" _
                                      & IO.Path.DirectorySeparatorChar & ""
                    ' If the document folder cannot be created, the user sees the path and the
                    ' error, and the method leaves without saving, so Dirty stays set.
                    Try
                        If Not IO.Directory.Exists(DocumentPath()) Then IO.Directory.CreateDirectory(DocumentPath())
                    Catch ex As Exception
                        RenraRia.MessageBox.Message.Show(String.Format(_Resources(53), DocumentPath()) & Environment.NewLine & Environment.NewLine & ex.Message, "", RenraRia.MessageBox.eIcon.Error, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Exit Sub
                    End Try
                    ' The path is stored only after the folder check passed, so a failed attempt
                    ' leaves the key empty and the next call tries again.
                    .Key("letzte pois") = sNewRevisionPath
                End If
            End With
            ' Dirty is cleared only when SavePOIToFile reports success; a failed save keeps the
            ' changes marked as pending.
            If SavePOIToFile(sNewRevisionPath) Then Dirty = False
        End If
    End Sub

    ''' <summary>
    ''' The filter index chosen in the dialog decides the parser: 4 loads a whole file through
    ''' LoadPOIFromFile, 2 reads GPX waypoints and 3 reads tab-separated lines. The static index
    ''' keeps the last choice between clicks.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Static ADImportFilter As Integer = 2             'Letzten gewahlte Filter beim Dialog zum Import von POI-Dateien
        Dim sPoiFileName As String = Nothing

        Using oImportDialog As New OpenFileDialog
            With oImportDialog
                .Title = _Resources(54)
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = "rrr"
                .DereferenceLinks = True
                .FileName = ""
                .Filter = _Resources(55)
                .FilterIndex = ADImportFilter
                .Multiselect = False
                .SupportMultiDottedExtensions = True
                .ValidateNames = True
                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ' The filter is remembered only on OK, so cancelling keeps the previous
                        ' choice for the next dialog.
                        ADImportFilter = .FilterIndex
                        sPoiFileName = .FileName
                    Case Else
                        Exit Sub
                End Select
            End With
        End Using

        ' The outer Catch swallows any error, so a failing parser ends the import silently and
        ' rows already added stay in the section.
        Try
            Select Case ADImportFilter
                Case 4
                    LoadPOIFromFile(sPoiFileName)
                    GenerateSectionColors()
                Case Else
                    Dim abschnitt As RenraRia.Dialog.Routinen.Controls.Grid.Section
                    ' Picks the target section. With no sections, or no current row, a new one is
                    ' added. Otherwise the user chooses: Yes appends to the current row's section,
                    ' No adds a new section, and Cancel stops.
                    If grdPOIList.Sections.Count = 0 Then
                        btnSectionAdd.PerformClick()
                        ' If the add handler produced no section, there is nothing to receive
                        ' rows, so the import stops here.
                        If grdPOIList.Sections.Count = 0 Then Exit Sub
                        abschnitt = grdPOIList.Sections(grdPOIList.Sections.Count - 1)

                    ElseIf grdPOIList.CurrentRow Is Nothing Then
                        btnSectionAdd.PerformClick()
                        abschnitt = grdPOIList.Sections(grdPOIList.Sections.Count - 1)
                    Else
                        abschnitt = grdPOIList.GetSectionOfRow(grdPOIList.CurrentRow)
                        If abschnitt IsNot Nothing Then
                            Select Case RenraRia.MessageBox.Message.Show(String.Format(_Resources(56), abschnitt.Name), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNoCancel, RenraRia.MessageBox.eButton.None, "")
                                Case RenraRia.MessageBox.eButton.Yes
                                Case RenraRia.MessageBox.eButton.No
                                    btnSectionAdd.PerformClick()
                                    abschnitt = grdPOIList.Sections(grdPOIList.Sections.Count - 1)
                                Case RenraRia.MessageBox.eButton.Cancel : Exit Sub
                            End Select
                        Else
                            btnSectionAdd.PerformClick()
                            abschnitt = grdPOIList.Sections(grdPOIList.Sections.Count - 1)
                        End If
                    End If

                    Select Case ADImportFilter
                        Case 2
                            Dim oGpx As New RenraRia.GPS.GPX(sPoiFileName)
                            For Each oWayPoint As RenraRia.Types.WayPoint In oGpx.WayPoints
                                ' The values follow the grid column order: name, latitude,
                                ' longitude, altitude, radius. GPX points get radius 0.05 and
                                ' leave priority empty.
                                abschnitt.Rows.Add(New Object() {oWayPoint.Name, oWayPoint.GPS.Latitude, oWayPoint.GPS.Longitude, oWayPoint.GPS.Altitude, 0.05})
                            Next
                            GenerateSectionColors()
                        Case 3
                            Dim sContent As String
                            Using oReader As IO.StreamReader = IO.File.OpenText(sPoiFileName)
                                sContent = oReader.ReadToEnd()
                                oReader.Close()
                            End Using
                            ' Lines are split on LF only, so a CR from CRLF files stays at the end
                            ' of the line's last field.
                            Dim sLines() As String = sContent.Split(ControlChars.Lf)
                            Dim nLineCount As Integer = sLines.Length
                            Dim sProgressTextDelimiter As String = ";" & nLineCount.ToString() & "§"
                            Dim nProgressIndex As Integer = 0
                            ' The returned step (1, 10 or 100) sets both how far the bar moves per
                            ' PerformStep and how many parsed lines pass between status refreshes.
                            Dim nProgressStep As Integer = ProgressStart(nLineCount)
                            Try
                                grdPOIList.SuspendLayout()
                                Dim bAutoCollapse As Boolean = False
                                ' The section is collapsed during the bulk add. It is reopened
                                ' afterwards only if it was open before.
                                If abschnitt.IsExpanded Then
                                    bAutoCollapse = True
                                    abschnitt.Collapse(True)
                                End If
                                For nLine As Integer = 0 To nLineCount - 1
                                    ' The abort button sets _ActionAbort. It can only be clicked
                                    ' while DoEvents below pumps messages, so an abort takes
                                    ' effect at the next refresh point.
                                    If _ActionAbort Then Exit For
                                    Dim sLine As String = sLines(nLine)
                                    ' Empty lines, including the one after a final LF, are skipped
                                    ' before the counter, so they do not advance the progress.
                                    If String.IsNullOrEmpty(sLine) Then Continue For
                                    Dim sFields() As String = sLine.Split(ControlChars.Tab)
                                    ' With step 100, the status refreshes after every 100
                                    ' non-empty lines. The counter resets to 0 each time.
                                    If nProgressIndex = nProgressStep Then
                                        nProgressIndex = 0
                                        Status.Text = (nLine + 1).ToString() & sProgressTextDelimiter & If(sFields.Length > 2, sFields(2), String.Empty)
                                        staProgress.PerformStep()
                                        Application.DoEvents()
                                    End If
                                    ' The field count selects the layout. With 19 fields, the name
                                    ' is field 3, latitude and longitude are fields 5 and 6,
                                    ' altitude is field 16 when present, and radius is 0.1. With
                                    ' 12 fields, latitude and longitude are fields 10 and 11,
                                    ' altitude is 0 and radius is 3. Lines with any other count
                                    ' are ignored. Val always reads a dot as the decimal separator
                                    ' and yields 0 for non-numeric text.
                                    Select Case sFields.Length
                                        Case 19
                                            Dim dAltitude As Double = 0.0
                                            If Not String.IsNullOrEmpty(sFields(15)) Then dAltitude = Val(sFields(15))
                                            abschnitt.Rows.Add(New Object() {sFields(2), New RenraRia.Types.Latitude(Val(sFields(4))), New RenraRia.Types.Longitude(Val(sFields(5))), dAltitude, 0.1})
                                        Case 12
                                            abschnitt.Rows.Add(New Object() {sFields(2), New RenraRia.Types.Latitude(Val(sFields(9))), New RenraRia.Types.Longitude(Val(sFields(10))), 0, 3})
                                    End Select
                                    nProgressIndex += 1
                                Next
                                ' The bar is forced to full because stepwise updates usually stop
                                ' short of the total.
                                staProgress.Value = nLineCount
                                Status.Text = CStr(nLineCount) & sProgressTextDelimiter & _Resources(57)
                                StatusStrip.Update()
                                Application.DoEvents()
                                If bAutoCollapse Then abschnitt.Expand(True)
                                GenerateSectionColors()
                            Catch
                            Finally
                                grdPOIList.ResumeLayout()
                            End Try
                            ' The inner Catch absorbs loop errors, so this call is reached and the
                            ' import button is re-enabled.
                            ProgressStop()
                    End Select
            End Select
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Only filter indices 1 and 2 write a file, both through SavePOIToFile. Its result is ignored
    ''' here, so Dirty is not changed by an export.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        Static ADExportFilter As Integer = 2
        Dim sPoiFileName As String = Nothing

        Using oExportDialog As New SaveFileDialog
            With oExportDialog
                .Title = _Resources(58)
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .CheckPathExists = True
                .DefaultExt = "tmp"
                .DereferenceLinks = True
                .FileName = "/ALLE POIS EXPORTIERT.lup"
                .Filter = _Resources(59)
                .FilterIndex = ADExportFilter
                .SupportMultiDottedExtensions = True
                .ValidateNames = True
                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ADExportFilter = .FilterIndex
                        sPoiFileName = .FileName
                    Case Else
                        Exit Sub
                End Select
            End With
        End Using

        ' Any other filter index closes the dialog without writing anything.
        Select Case ADExportFilter
            Case 1, 2
                SavePOIToFile(sPoiFileName)
        End Select

    End Sub

    ''' <summary>
    ''' Prepares the status strip for a loop over Count items. It disables import, shows the wait
    ''' cursor and sets the bar range to 0..Count. The step grows with Count: 50 gives 1, 500 gives
    ''' 10 and 5000 gives 100. Every call must be followed by ProgressStop.
    ''' </summary>
    Private Function ProgressStart(Count As Integer) As Integer
        btnImport.Enabled = False
        Me.UseWaitCursor = True
        ' Clears a leftover abort from an earlier run, so the new loop does not stop at once.
        _ActionAbort = False

        With staProgress
            .Value = 0
            Select Case Count
                Case Is < 100 : .Step = 1
                Case Is < 1000 : .Step = 10
                Case Else : .Step = 100
            End Select
            .Minimum = 0
            .Maximum = Count
            .Visible = True
        End With
        Status.Text = ""
        tsbProgressAbort.Visible = True
        StatusStrip.Update()
        StatusStrip.Visible = True

        Return staProgress.[Step]
    End Function

    ''' <summary>
    ''' Reverses ProgressStart: it hides the progress items and the strip, clears the text and
    ''' re-enables import.
    ''' </summary>
    Private Sub ProgressStop()
        StatusStrip.Visible = False
        Status.Text = ""
        Me.UseWaitCursor = False
        staProgress.Visible = False
        tsbProgressAbort.Visible = False
        StatusStrip.Update()
        btnImport.Enabled = True
    End Sub

    Private Sub tsbProgressAbort_Click(sender As Object, e As EventArgs) Handles tsbProgressAbort.Click
        _ActionAbort = True
    End Sub

#Region "StatusStrip"

    ''' <summary>
    ''' Collapses the layout row that holds the sender to zero height while hidden and lets it size
    ''' itself while shown. The sender must be a control placed in tlpMaster.
    ''' </summary>
    Private Sub StatusStrip_VisibleChanged(sender As Object, e As EventArgs)
        Dim nIndex As Integer = tlpMaster.GetCellPosition(DirectCast(sender, Control)).Row
        If StatusStrip.Visible Then
            tlpMaster.RowStyles(nIndex).SizeType = SizeType.AutoSize
        Else
            ' The row height only counts once SizeType is Absolute, so the type is set before the
            ' height.
            Dim rs = tlpMaster.RowStyles(nIndex)
            rs.SizeType = SizeType.Absolute
            tlpMaster.RowStyles(nIndex).Height = 0
        End If
        tlpMaster.PerformLayout()
    End Sub
#End Region

#Region "AUSLESEN DER METADATEN"

    ''' <summary>
    ''' Lets the user choose sections by name and returns every row in them as a waypoint. The list
    ''' is empty when no sections exist or the dialog is cancelled. Radius, priority and altitude
    ''' fall back to 0.01, 0 and 0.0 when their cells cannot be converted.
    ''' </summary>
    Private Function SelectWayPoints(sWindowTitle As String) As List(Of RenraRia.Types.WayPointEx)
        Dim goodness As New List(Of RenraRia.Types.WayPointEx)
        If grdPOIList.Sections.Count = 0 Then
            RenraRia.MessageBox.Message.Show(_Resources(60), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Return goodness
        End If

        Dim SectionList As New List(Of String)
        For Each section In grdPOIList.Sections
            SectionList.Add(section.Name)
        Next

        ' A Nothing result means the dialog was cancelled.
        Dim sSelectedSections As String() = RenraRia.Dialog.Listen.ListenAuswahlMultiResult(Me, SectionList.ToArray, sWindowTitle, Nothing)
        If sSelectedSections Is Nothing Then Return goodness

        For Each sSectionName In sSelectedSections
            Dim section = grdPOIList.Sections(sSectionName)
            For Each row As DataGridViewRow In section.Rows
                Dim dRadius As Double
                Dim nPriority As Integer
                Dim ex As Exception
                Try
                    dRadius = CDbl(row.Cells(4).Value)
                Catch ex
                    dRadius = 0.01
                End Try
                Try
                    nPriority = CInt(row.Cells(5).Value)
                Catch ex
                    nPriority = 0
                End Try
                Dim gps As RenraRia.Types.GPSCoordinate
                Dim dAltitude As Double
                Try
                    dAltitude = CDbl(row.Cells(3).Value)
                Catch
                    dAltitude = 0.0
                End Try
                ' Rows whose coordinate cells do not hold Latitude and Longitude objects fail the
                ' cast and are dropped without notice.
                Try
                    gps = New RenraRia.Types.GPSCoordinate(DirectCast(row.Cells(1).Value, RenraRia.Types.Latitude), DirectCast(row.Cells(2).Value, RenraRia.Types.Longitude), dAltitude)
                    goodness.Add(New RenraRia.Types.WayPointEx With {.Name = CStr(row.Cells(0).Value), .GPS = gps, .Radius = dRadius, .Priority = nPriority})
                Catch
                End Try
            Next
        Next
        Return goodness
    End Function

    ''' <summary>
    ''' Each selected file is skipped unless it can take metadata, is of type JPEG or above, is
    ''' writable, has EXIF GPS data that decodes, and has no IPTC Application tag 90 yet. Otherwise
    ''' the nearest matching waypoint name is written to that tag and the file is saved.
    ''' </summary>
    Private Sub btnSearchMeta_Click(sender As Object, e As EventArgs)
        If _FileView Is Nothing Then Exit Sub

        Dim poiList As List(Of RenraRia.Types.WayPointEx) = SelectWayPoints(_Resources(61))
        If poiList.Count = 0 Then Return    'Abbruch bei keiner Auswahl - ist logisch.

        Dim SelectedFiles() As RenraRia.File.FileInfo = _FileView.SelectedFiles()
        Dim nFileCount As Integer = SelectedFiles.Length
        Dim nProgressStep As Integer = ProgressStart(nFileCount)

        Dim sProgressTextDelimiter As String = ";" & nFileCount.ToString & "§"
        Dim nActualFileIndex As Integer = 0
        ' The index starts at -1. With step 10, the status refreshes after files 11, 21, 31 and so
        ' on.
        Dim nActualProgressIndex As Integer = -1
        Dim nProgressFileCount As Integer = 0

        Try
            ' The watcher is suspended for the whole loop and resumed in the outer Finally, even
            ' when an error escapes.
            _FileView.SuspendWatcher()

            ' Together these cache the last matched position. A following picture with the same
            ' latitude and longitude reuses poiMatchMin without measuring distances again.
            Dim actualGPS As New RenraRia.Types.GPSCoordinate
            Dim poiMatchMin As poiMatch = Nothing

            For Each File As RenraRia.File.FileInfo In SelectedFiles
                nActualFileIndex += 1
                nActualProgressIndex += 1

                Try
                    ' Checking by name first avoids opening files whose type cannot take metadata.
                    If Not RenraRia.Picture.Picture.IsFileTypeMetaWriteable(File.DisplayName) Then Continue For
                    Using pict As New RenraRia.Picture.Picture(File, False, False)
                        Select Case pict.ImageType
                            Case Is < RenraRia.Picture.Type.JPEG : Continue For
                        End Select
                        If pict.IsReadOnly() Then Continue For
                        If Not pict.HasExif() Then Continue For

                        Dim tif As RenraRia.Picture.Tiff = pict.ExifObject
                        Dim exifGpsIfd As RenraRia.Picture.IFD = tif.GetIFDByDef(RenraRia.Picture.IFDPos.GPSIFD)
                        If exifGpsIfd Is Nothing Then Continue For
                        Dim gps As RenraRia.Types.GPSCoordinate = AdressZuWGS84(exifGpsIfd)
                        If gps Is Nothing Then Continue For

                        Dim oIptc As IPTC = Nothing
                        If pict.HasIPTC Then
                            oIptc = New IPTC(pict.IPTCObject, _EscapeSequences)
                            ' An existing tag 90 means the picture already has a location. It is
                            ' left unchanged and not counted.
                            If oIptc.TagExists(IPTCRecord.Application, 90) Then
                                oIptc = Nothing
                                Continue For
                            End If
                        End If

                        'OK, nun die nachbarliegenden POIs suchen.
                        Dim dDistanz As Double
                        Dim hit As New List(Of poiMatch)
                        ' Only latitude and longitude are compared; a different altitude still
                        ' counts as the same spot.
                        If actualGPS.Equals(gps, RenraRia.Types.GPSCoordinate.Equality.Latitude Or RenraRia.Types.GPSCoordinate.Equality.Longitude) Then       'Minimaler Speicher- und CPU-Verbrauch.
                        Else
                            For nIndex As Integer = 0 To poiList.Count - 1
                                Dim poi As RenraRia.Types.WayPointEx = poiList(nIndex)
                                dDistanz = RenraRia.Types.GPSCoordinate.Distance(poi.GPS, gps)
                                ' Each waypoint uses its own radius. With radius 0.05, a distance
                                ' of 0.03 matches and 0.07 does not.
                                If dDistanz <= poi.Radius Then hit.Add(New poiMatch(poi.Name, dDistanz))
                            Next
                            ' If no waypoint matches, the cache is not updated and the file is
                            ' skipped.
                            If hit.Count <= 0 Then Continue For

                            ' After sorting with poiMatch.Compare, the first entry is taken as the
                            ' match for this position.
                            hit.Sort(AddressOf poiMatch.Compare)
                            actualGPS = gps
                            poiMatchMin = hit(0)
                        End If
                        ' Pictures without IPTC get a new block in the active code page, so the
                        ' location text is encoded the same way as in other edits.
                        If oIptc Is Nothing Then
                            oIptc = New IPTC(_EscapeSequences)
                            oIptc.CodePageNumber = _ActiveEscapeSequence.CodePage
                        End If

                        oIptc.TagAdd(IPTCRecord.Application, 90, poiMatchMin.Location)     'IPTC Location
                        ' The new IPTC bytes must be assigned to the picture before Save, or the
                        ' file keeps its old data.
                        pict.IPTCObject = oIptc.Data
                        oIptc = Nothing

                        ' Only successful saves are counted for the summary popup.
                        If pict.Save("") Then nProgressFileCount += 1
                    End Using
                Catch

                Finally
                    ' Continue For inside the Try still runs this Finally, so skipped files also
                    ' advance the progress.
                    If nActualProgressIndex >= nProgressStep Then
                        nActualProgressIndex = 0
                        staProgress.PerformStep()
                        Status.Text = nActualFileIndex.ToString & sProgressTextDelimiter & File.DisplayName
                        StatusStrip.Update()
                    End If
                End Try
            Next

            ' All selected thumbnails are refreshed once after the loop, not per file.
            _FileView.RefreshThumbnails(SelectedFiles)
            staProgress.Value = nFileCount
            Status.Text = nFileCount.ToString & sProgressTextDelimiter
            StatusStrip.Update()
            ' The popup reports saved files against selected files, for example 7 of 20.
            RenraRia.MessageBox.Message.ShowPopup(Me, 2.5F, String.Format(_Resources(63), nProgressFileCount, SelectedFiles.Length), _Resources(62), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.Ok, "")

        Finally
            ' This runs even if an error escapes the loop, so the UI is restored and the watcher
            ' resumed.
            ProgressStop()
            _FileView.ResumeWatcher()
        End Try
    End Sub


    ''' <summary>
    ''' Builds a coordinate from the EXIF GPS directory. It returns Nothing when latitude or
    ''' longitude is missing or any conversion throws. Missing direction tags default to N and E,
    ''' and a missing altitude counts as 0.
    ''' </summary>
    Private Function AdressZuWGS84(GPS As RenraRia.Picture.IFD) As RenraRia.Types.GPSCoordinate
        Dim latitude As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.GPSLatitude)
        Dim latitudeRef As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.GPSLatitudeRef)
        Dim longitude As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.GPSLongitude)
        Dim longitudeRef As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.GPSLongitudeRef)

        Dim altitude As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.Altitude)
        Dim altitudeRef As RenraRia.Picture.IFDTag = GPS.Tag(RenraRia.Picture.GPSTag.AltitudeRef)

        If latitude Is Nothing OrElse longitude Is Nothing Then Return Nothing
        Try
            Dim lat As RenraRia.Types.Latitude
            Dim lng As RenraRia.Types.Longitude
            Dim alt As Double

            Dim sRef As String = "N"
            ' EXIF ASCII values end in a NUL character, which is trimmed, so "S" plus NUL becomes
            ' "S".
            If latitudeRef IsNot Nothing Then sRef = CStr(latitudeRef.Value).TrimEnd(Chr(0))
            lat = DirectCast(RenraRia.Types.GeoCoordinate.FromValues(DirectCast(latitude.Value, RenraRia.Types.Bruch()), sRef), RenraRia.Types.Latitude)

            sRef = "E"
            If longitudeRef IsNot Nothing Then sRef = CStr(longitudeRef.Value).TrimEnd(Chr(0))
            lng = DirectCast(RenraRia.Types.GeoCoordinate.FromValues(DirectCast(longitude.Value, RenraRia.Types.Bruch()), sRef), RenraRia.Types.Longitude)

            alt = 0.0
            If altitude IsNot Nothing Then alt = DirectCast(altitude.Value, RenraRia.Types.Bruch).ToDouble
            If altitudeRef IsNot Nothing Then
                ' EXIF altitude reference 1 means below sea level, so an altitude of 120 with
                ' reference 1 becomes -120.
                If CBool(altitudeRef.Value) Then alt *= -1
            End If

            Return New RenraRia.Types.GPSCoordinate(lat, lng, alt)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
