Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Types

Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "File modifier routines"
    ''' <summary>
    ''' Adds, as IPTC keywords, the names of waypoints whose radius contains each selected picture's
    ''' GPS position. Pictures are handled one at a time. Only pictures that are writeable, of a
    ''' supported type, not read-only and carrying Exif GPS data with a readable coordinate are
    ''' touched. The routine returns at once when there is no file view or no waypoint is chosen.
    ''' </summary>
    Private Sub _RoutineIPTCExif(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._FileView Is Nothing Then Return
        Dim WayPoints3 As List(Of WayPointEx) = SelectWayPoints(_Resources(64))
        Dim WayPointsCount3 As Integer = WayPoints3.Count
        If WayPointsCount3 = 0 Then Return
        'Get selected files
        Dim SelFiles As RenraRia.File.FileInfo() = _FileView.SelectedFiles
        Dim AllFilesCount As Integer = SelFiles.Length
        ' ProgressStart returns the number of files per progress-bar step, which the Finally block
        ' below uses together with ModifiedSteps.
        Dim Steps As Integer = ProgressStart(AllFilesCount)
        Dim lngProgressBarTitles As String = ";" & AllFilesCount.ToString & _Resources(10)
        Dim CounterFiles, ModifiedSteps, Counter As Integer
        CounterFiles = 0
        ' Starts at -1 so that the first file brings it to 0; see the throttling rule in the
        ' Finally block.
        ModifiedSteps = -1
        Counter = 0
        Dim AddWithDistance As Boolean = chkAddWithDistance.Checked
        Try
            ' The file watcher stays suspended while pictures are saved, and the outer Finally
            ' resumes it even when the loop throws.
            _FileView.SuspendWatcher()
            ' Holds the position of the last picture whose POI names were computed, so consecutive
            ' pictures at the same latitude and longitude reuse ListOfPOINames without scanning
            ' the waypoints again.
            Dim GPSC As New GPSCoordinate
            Dim ListOfPOINames As New List(Of String)
            'Loop all selected files
            For Each sfi As RenraRia.File.FileInfo In SelFiles
                Counter += 1
                ModifiedSteps += 1
                Try
                    ' Every Continue For inside this Try still runs the Finally block, so skipped
                    ' files also advance the progress counter.
                    If Not Picture.IsFileTypeMetaWriteable(sfi.DisplayName) Then Continue For
                    'Initialize the image
                    Using ImageP3 As New RenraRia.Picture.Picture(sfi)
                        'Make sure we are dealing with a supported image type
                        Select Case ImageP3.ImageType
                            ' The empty Case body lets image types at or above JPEG in the
                            ' enumeration go on with the loop; every other type is skipped.
                            Case Is >= Type.JPEG
                            Case Else : Continue For
                        End Select
                        'Make sure we are allowed to modifiy this image
                        If ImageP3.IsReadOnly Then Continue For
                        'Check for proper Exif data and add points
                        If Not ImageP3.HasExif Then Continue For
                        'Get the actual Tiff object
                        Dim ExifImage As Tiff = ImageP3.ExifObject
                        Dim ExifGPSIFD As IFD = ExifImage.GetIFDByDef(IFDPos.GPSIFD)
                        If ExifGPSIFD Is Nothing Then Continue For
                        ' A Nothing result means the GPS block could not be turned into a
                        ' coordinate, and the picture is skipped.
                        Dim TagValueGPS As GPSCoordinate = AdressZuWGS84(ExifGPSIFD)
                        If TagValueGPS Is Nothing Then Continue For
                        ' Only longitude and latitude are compared, so a different altitude does
                        ' not force a rescan. For example, three pictures at one spot followed by
                        ' one elsewhere cause two scans: one for the first picture and one for the
                        ' fourth.
                        If Not GPSC.Equals(TagValueGPS, GPSCoordinate.Equality.Longitude Or GPSCoordinate.Equality.Latitude) Then
                            ListOfPOINames.Clear()
                            GPSC = TagValueGPS
                            Dim dMeters As Double
                            ' A waypoint matches when its distance to the picture is at most its
                            ' Radius: at 120 m, a radius of 150 matches and a radius of 100 does
                            ' not. With the check box set, the distance is appended to the name,
                            ' so the keyword also carries it.
                            If AddWithDistance Then
                                For i As Integer = 0 To WayPoints3.Count - 1
                                    Dim WayPoint3 As WayPointEx = WayPoints3.Item(i)
                                    dMeters = GPSCoordinate.Distance(WayPoint3.GPS, TagValueGPS)
                                    If dMeters <= WayPoint3.Radius Then ListOfPOINames.Add(String.Concat(WayPoint3.Name, dMeters.ToString("")))
                                Next
                            Else
                                For i As Integer = 0 To WayPoints3.Count - 1
                                    Dim WayPoint3 As WayPointEx = WayPoints3.Item(i)
                                    dMeters = GPSCoordinate.Distance(WayPoint3.GPS, TagValueGPS)
                                    If dMeters <= WayPoint3.Radius Then ListOfPOINames.Add(WayPoint3.Name)
                                Next
                            End If
                            ' Spaces and tabs are trimmed from both ends so that padding cannot
                            ' defeat the case-insensitive comparison with existing keywords below.
                            For i As Integer = 0 To ListOfPOINames.Count - 1
                                ListOfPOINames.Item(i) = ListOfPOINames.Item(i).Trim(" "c, ControlChars.Tab)
                            Next
                        End If

                        ' This line is also reached when the list cached from an earlier picture
                        ' at the same position is empty.
                        If ListOfPOINames.Count <= 0 Then Continue For

                        Dim POI_CurrentItem As String

                        'Extract Meta-Data
                        Dim IptcMeta As IPTC
                        Dim ListOfWantedItems As New List(Of String)
                        Dim bMetaDataChanged As Boolean = False
                        ' Without an IPTC block, a new one is started using the code page of the
                        ' active escape sequence, so the keywords are written in that encoding.
                        If ImageP3.HasIPTC Then
                            IptcMeta = New IPTC(ImageP3.IPTCObject(), _EscapeSequences)
                        Else
                            IptcMeta = New IPTC(_EscapeSequences)
                            IptcMeta.CodePageNumber = _ActiveEscapeSequence.CodePage
                        End If
                        '---Keyword
                        For Each iptcItem In IptcMeta.Tag(2, 25)
                            ListOfWantedItems.Add(CType(iptcItem.Value, Binary).getASCIIZ(0, 0))
                        Next

                        For i As Integer = 0 To ListOfPOINames.Count - 1
                            Try
                                POI_CurrentItem = ListOfPOINames.Item(i)
                                ' The comparison ignores case in the current culture, so "Louvre"
                                ' is not added when "louvre" exists. Each added name joins the
                                ' list, so duplicates among the POI names are dropped as well.
                                ' bMetaDataChanged is set only when at least one name is new.
                                If ListOfWantedItems.FindIndex(Function(s) s.Equals(POI_CurrentItem, StringComparison.CurrentCultureIgnoreCase)) = -1 Then
                                    ListOfWantedItems.Add(POI_CurrentItem)
                                    bMetaDataChanged = True
                                End If
                            Catch
                            End Try
                        Next
                        ' Pictures that would gain no new keyword are neither rewritten nor
                        ' counted.
                        If Not bMetaDataChanged Then Continue For
                        ' All keyword datasets are removed and the merged list is written back in
                        ' full, so the stored order is the existing keywords followed by the new
                        ' names.
                        IptcMeta.TagDelete(IPTCRecord.Application, 25)
                        For Each POI_CurrentItem In ListOfWantedItems
                            IptcMeta.TagAdd(2, 25, POI_CurrentItem)
                        Next

                        ListOfWantedItems.Clear()
                        'Return the MetaData
                        ImageP3.IPTCObject = IptcMeta.Data
                        IptcMeta = Nothing
                        ' A failed save leaves the file out of the modified count shown in the
                        ' popup.
                        If Not ImageP3.Save("") Then Continue For
                        'Mark the file as changed
                        CounterFiles += 1
                    End Using
                Finally
                    ' Throttles status updates. With Steps = 10, ModifiedSteps runs from 0 to 10
                    ' over the first eleven files, so the first step fires on file 11 and then on
                    ' every tenth file after it. Each update shows the running count and the
                    ' current file name.
                    If ModifiedSteps >= Steps Then
                        ModifiedSteps = 0
                        staProgress.PerformStep()
                        Status.Text = Counter.ToString & lngProgressBarTitles & sfi.DisplayName
                        StatusStrip.Update()
                    End If
                End Try
            Next
            ListOfPOINames.Clear()
            'Refresh the thumbnail
            _FileView.RefreshThumbnails(SelFiles)
            'Deactive Statusbar
            staProgress.Value = AllFilesCount
            Status.Text = AllFilesCount.ToString & lngProgressBarTitles
            StatusStrip.Update()
            'Display Popup Message
            Message.ShowPopup(Me, 2.5F, String.Format(_Resources(62), CounterFiles, SelFiles.Length), _Resources(62), eIcon.Information, eButton.Ok, eButton.Ok)
        Finally
            ' ProgressStop and ResumeWatcher run even when the loop or the thumbnail refresh
            ' throws.
            ProgressStop()
            _FileView.ResumeWatcher()
        End Try
    End Sub
    ''' <summary>
    ''' Works the other way round from the keyword routine: for pictures without stored coordinates,
    ''' it looks up the IPTC location, sublocation and keywords among the chosen waypoint lists and
    ''' writes a GPS position into Exif. WayPoints3 is matched against location and sublocation
    ''' names, and WayPoints4 against keywords. Only pictures that already hold an IPTC block are
    ''' considered.
    ''' </summary>
    Private Sub _RoutineLocation(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._FileView Is Nothing Then Return
        Dim WayPoints3 As List(Of WayPointEx) = SelectWayPoints(_Resources(61))
        Dim WayPointsCount3 As Integer = WayPoints3.Count
        Dim WayPoints4 As List(Of WayPointEx) = SelectWayPoints(_Resources(65))
        Dim WayPointsCount4 As Integer = WayPoints4.Count
        ' The routine continues when either list has entries; an empty list simply yields no
        ' matches for its fields.
        If WayPointsCount3 = 0 AndAlso WayPointsCount4 = 0 Then Return

        Dim SelFiles As RenraRia.File.FileInfo() = _FileView.SelectedFiles
        Dim AllFilesCount As Integer = SelFiles.Length
        Dim Counter As Integer
        Dim ModifiedSteps As Integer
        Dim Steps As Integer = ProgressStart(AllFilesCount)
        Dim lngProgressBarTitles As String = ";" & AllFilesCount.ToString & _Resources(10)
        Dim CounterFiles As Integer
        Counter = 0
        CounterFiles = 0
        ModifiedSteps = -1
        Dim newGPSC As GPSCoordinate
        Try
            _FileView.SuspendWatcher()
            For Each sfi As RenraRia.File.FileInfo In SelFiles
                Counter += 1
                ModifiedSteps += 1
                Try
                    If Not Picture.IsFileTypeMetaWriteable(sfi.DisplayName) Then Continue For
                    'Initialize the image
                    Using ImageP3 As New RenraRia.Picture.Picture(sfi)

                        'Make sure we are dealing with a supported image type
                        Select Case ImageP3.ImageType
                            Case Is >= Type.JPEG
                            Case Else : Continue For
                        End Select
                        'Make sure we are allowed to modifiy this image
                        If ImageP3.IsReadOnly Then Continue For

                        'Handle the GPS/IFD
                        'Get the actual Tiff object
                        Dim ExifImage As Tiff = ImageP3.ExifObject
                        Dim ExifGPSIFD As IFD = Nothing
                        If ExifImage IsNot Nothing Then
                            ExifGPSIFD = ExifImage.GetIFDByDef(IFDPos.GPSIFD)
                            If ExifGPSIFD IsNot Nothing Then
                                'Skip images which already hold coordinates
                                If ExifGPSIFD.Count > 2 AndAlso
                                    ExifGPSIFD.TagExists(GPSTag.GPSLatitude) AndAlso
                                    ExifGPSIFD.TagExists(GPSTag.GPSLongitude) Then Continue For
                            End If
                        End If
                        If ImageP3.HasIPTC Then
                            Dim SearchLocation As String = Nothing
                            Dim SearchSubLocation As String = Nothing
                            Dim FullLocations As New List(Of String)
                            Dim IptcMeta As IPTC
                            Try
                                IptcMeta = New IPTC(ImageP3.IPTCObject(), _EscapeSequences)

                                '---Location
                                Dim IptcTags() As IPTCTag = IptcMeta.Tag(2, 90)
                                If IptcTags.Length > 0 Then
                                    ' Only the first location dataset (2, 90) is used, and
                                    ' likewise only the first sublocation dataset (2, 92) below.
                                    SearchLocation = CType(IptcTags(0).Value, Binary).getASCIIZ(0, 0)
                                End If
                                '---Sublocation
                                IptcTags = IptcMeta.Tag(2, 92)
                                If IptcTags.Length > 0 Then
                                    SearchSubLocation = CType(IptcTags(0).Value, Binary).getASCIIZ(0, 0)
                                End If
                                '---Keyword
                                IptcTags = IptcMeta.Tag(2, 25)
                                If IptcTags.Length > 0 Then
                                    For KeywordCounter As Integer = 0 To IptcTags.GetUpperBound(0)
                                        FullLocations.Add(CType(IptcTags(KeywordCounter).Value, Binary).getASCIIZ(0, 0))
                                    Next
                                End If

                                ' A picture with no location, sublocation or keyword has nothing
                                ' to look up.
                                If String.IsNullOrEmpty(SearchLocation) AndAlso
                                    String.IsNullOrEmpty(SearchSubLocation) AndAlso
                                    FullLocations.Count = 0 Then Continue For

                                Dim PoisFound As List(Of WayPointEx)
                                Dim PoisFound2 As List(Of WayPointEx)
                                ' Name matches ignore case in the current culture, and one name
                                ' can match several waypoints that share it.
                                If WayPointsCount3 > 0 Then
                                    If String.IsNullOrEmpty(SearchLocation) Then
                                        PoisFound = New List(Of WayPointEx)
                                    Else
                                        PoisFound = WayPoints3.FindAll(Function(item) item.Name.Equals(SearchLocation, StringComparison.CurrentCultureIgnoreCase))
                                    End If
                                    If String.IsNullOrEmpty(SearchSubLocation) Then
                                        PoisFound2 = New List(Of WayPointEx)
                                    Else
                                        PoisFound2 = WayPoints3.FindAll(Function(item) item.Name.Equals(SearchSubLocation, StringComparison.CurrentCultureIgnoreCase))
                                    End If
                                Else
                                    PoisFound = New List(Of WayPointEx)
                                    PoisFound2 = New List(Of WayPointEx)
                                End If

                                Dim PoisFound3 As List(Of WayPointEx)
                                If WayPointsCount4 > 0 AndAlso
                                    FullLocations.Count > 0 Then
                                    PoisFound3 = WayPoints4.FindAll(Function(item) FullLocations.Contains(item.Name, StringComparer.CurrentCultureIgnoreCase))
                                Else
                                    PoisFound3 = New List(Of WayPointEx)
                                End If

                                If PoisFound.Count = 0 AndAlso
                                    PoisFound2.Count = 0 AndAlso
                                    PoisFound3.Count = 0 Then Continue For

                                Dim FoundPoi As WayPointEx = Nothing
                                Dim NearestPoi As WayPointEx = Nothing
                                newGPSC = Nothing
                                ' Chooses a single waypoint. One matching sublocation is taken as
                                ' it is. With several, the one nearest to any matching location
                                ' wins: for location A and sublocations X at 1 km and Y at 5 km
                                ' from A, X is chosen. With several sublocations but no location
                                ' match, none is chosen here.
                                Select Case PoisFound2.Count
                                    Case 0
                                    Case 1
                                        NearestPoi = PoisFound2(0)
                                        FoundPoi = NearestPoi
                                    Case Else
                                        'Take the sublocation closest to any of the locations
                                        Dim ClosestPoi As WayPointEx = Nothing
                                        Dim MinMeters As Double = Double.MaxValue
                                        For i As Integer = 0 To PoisFound.Count - 1
                                            For j As Integer = 0 To PoisFound2.Count - 1
                                                Dim dMeters As Double = GPSCoordinate.Distance(PoisFound(i).GPS, PoisFound2(j).GPS)
                                                If dMeters < MinMeters Then
                                                    MinMeters = dMeters
                                                    ClosestPoi = PoisFound2(j)
                                                End If
                                            Next
                                        Next
                                        If ClosestPoi IsNot Nothing Then
                                            NearestPoi = ClosestPoi
                                            FoundPoi = ClosestPoi
                                        End If
                                End Select
                                ' Falls back to the location only when it matched exactly one
                                ' waypoint.
                                If FoundPoi Is Nothing AndAlso PoisFound.Count = 1 Then
                                    FoundPoi = PoisFound(0)
                                    NearestPoi = FoundPoi
                                End If

                                ' When keywords matched, the position is the statistical logical
                                ' center of the points that FindPointsInWayPoints returns for the
                                ' chosen waypoint among the keyword matches, with the chosen
                                ' waypoint itself added when there is one.
                                If PoisFound3.Count > 0 Then
                                    Dim CenterPoi As WayPointEx = NearestPoi
                                    If CenterPoi Is Nothing Then CenterPoi = FoundPoi
                                    Dim PoisAround As List(Of WayPointEx) = GPSCoordinate.FindPointsInWayPoints(CenterPoi, PoisFound3)
                                    If CenterPoi IsNot Nothing Then PoisAround.Add(CenterPoi)
                                    If PoisAround.Count = 0 Then Continue For
                                    newGPSC = GPSCoordinate.FindStatisticLogicalCenter(PoisAround)
                                Else
                                    ' Without keyword matches, the chosen waypoint's position is
                                    ' used. If none was chosen but several locations matched,
                                    ' their statistical logical center is used instead; for
                                    ' example, two matching locations and no sublocation give the
                                    ' center of both. If only several sublocations matched and no
                                    ' location, the picture is skipped.
                                    If NearestPoi IsNot Nothing Then newGPSC = NearestPoi.GPS
                                    If newGPSC Is Nothing AndAlso FoundPoi IsNot Nothing Then newGPSC = FoundPoi.GPS
                                    If newGPSC Is Nothing Then
                                        If PoisFound.Count > 0 Then
                                            newGPSC = GPSCoordinate.FindStatisticLogicalCenter(PoisFound)
                                        Else
                                            Continue For
                                        End If
                                    End If
                                End If

                                If newGPSC IsNot Nothing Then
                                    ' A picture without an Exif block gets a new one, which is
                                    ' then read back from the picture, because the tags below are
                                    ' written through the picture's own Exif object. The GPS block
                                    ' is created if it is absent.
                                    If ExifGPSIFD Is Nothing Then
                                        If ExifImage Is Nothing Then
                                            ExifImage = New Tiff
                                            ImageP3.ExifImport(ExifImage)
                                            ExifImage = ImageP3.ExifObject
                                            If ExifImage Is Nothing Then Continue For
                                        End If
                                        If Not ExifImage.GPSExists Then ExifImage.GPSCreate()
                                        ExifGPSIFD = ExifImage.GetIFDByDef(IFDPos.GPSIFD)
                                    End If
                                    With ExifGPSIFD
                                        .TagAdd(GPSTag.GPSLatitudeRef, newGPSC.Latitude.Sphere)
                                        .TagAdd(GPSTag.GPSLatitude, newGPSC.Latitude.toRational)
                                        .TagAdd(GPSTag.GPSLongitudeRef, newGPSC.Longitude.Sphere)
                                        .TagAdd(GPSTag.GPSLongitude, newGPSC.Longitude.toRational)
                                        ' Following Exif, AltitudeRef 0 means above sea level and
                                        ' 1 means below, with the magnitude stored as an unsigned
                                        ' rational: an altitude of -12 is written as reference 1
                                        ' and value 12. An altitude of exactly 0 removes both
                                        ' altitude tags.
                                        Select Case newGPSC.Altitude
                                            Case 0
                                                .TagDelete(GPSTag.AltitudeRef)
                                                .TagDelete(GPSTag.Altitude)
                                            Case Is > 0
                                                .TagAdd(GPSTag.AltitudeRef, 0)
                                                .TagAdd(GPSTag.Altitude, New Bruch_UINT(newGPSC.Altitude))
                                            Case Is < 0
                                                .TagAdd(GPSTag.AltitudeRef, 1)
                                                .TagAdd(GPSTag.Altitude, New Bruch_UINT(Math.Abs(newGPSC.Altitude)))
                                        End Select
                                    End With
                                    'Mark the file as changed
                                    If ImageP3.Save("") Then CounterFiles += 1
                                End If
                            Finally
                                IptcMeta = Nothing
                            End Try
                        End If
                    End Using
                Finally
                    ' Same throttling as in the keyword routine: the first step fires after Steps
                    ' + 1 files, then every Steps files, skipped files included.
                    If ModifiedSteps >= Steps Then
                        ModifiedSteps = 0
                        staProgress.PerformStep()
                        Status.Text = Counter.ToString & lngProgressBarTitles & sfi.DisplayName
                        StatusStrip.Update()
                    End If
                End Try
            Next
            'Refresh the thumbnail
            _FileView.RefreshThumbnails(SelFiles)
            'Deactive Statusbar
            staProgress.Value = AllFilesCount
            Status.Text = AllFilesCount.ToString & lngProgressBarTitles
            StatusStrip.Update()
            'Display Popup Message
            Message.ShowPopup(Me, 2.5F, String.Format(_Resources(63), CounterFiles, SelFiles.Length), _Resources(62), eIcon.Information, eButton.Ok, eButton.Ok)
        Finally
            ProgressStop()
            _FileView.ResumeWatcher()
        End Try
    End Sub
#End Region

End Class
