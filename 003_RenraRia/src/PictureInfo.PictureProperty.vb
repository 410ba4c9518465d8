Imports Accord.Vision.Detection
Imports Accord.Vision.Detection.Cascades
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports IxteRio
Imports RenraRia
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types

Partial Public Class PictureInfo
    Inherits UserControl

#Region "Interne Objekte"

    ''' <summary>
    ''' Das zugeordnete Bild
    ''' </summary>
    Public Property Picture As RenraRia.Picture.Picture
        Get
            Return _Picture
        End Get
        Set(value As RenraRia.Picture.Picture)
            'Das Formular suchen
            If _Form Is Nothing Then
                ' Looks up the owning form only once and caches it for later use.
                _Form = FindForm()
            End If
            _Dirty = False
            Try
                ' Fields that were marked earlier get the default font back. The old font is
                ' disposed only after it has been replaced, so the control never holds a disposed
                ' font.
                If _DPIDirty Then
                    Dim fDPI As Font = staDPI.Font
                    staDPI.Font = Control.DefaultFont
                    fDPI.Dispose()
                    _DPIDirty = False
                End If
                If _DateTimeOriginalDirty Then
                    Dim fDate As Font = staDateTimeOriginal.Font
                    staDateTimeOriginal.Font = Control.DefaultFont
                    fDate.Dispose()
                    _DateTimeOriginalDirty = False
                End If
                If _FlashDirty Then
                    Dim fFlash As Font = staFlash.Font
                    staFlash.Font = Control.DefaultFont
                    fFlash.Dispose()
                    _FlashDirty = False
                End If
                ' Layout of the info table stays suspended during the bulk update. The Finally
                ' block resumes it even if an exception escapes.
                tlpInfo.SuspendLayout()
                _Picture = value
                ' Tooltips are cleared first, so a stale path never stays visible when the new
                ' picture has no file name.
                ToolTip.SetToolTip(staFilePath, "")
                ToolTip.SetToolTip(staFileName, "")
                _ExifGrid.Clear()
                _IPTCGrid.Clear()
                If value Is Nothing Then
                    'Keine Bilddatei ausgewählt
                    _FileName = Nothing
                    _Tiff = Nothing
                    _IPTC = Nothing
                    staFileName.Text = ""
                    staFilePath.Text = ""
                    staFileSize.Text = ""
                    staFileTime.Text = ""
                    staSize.Text = ""
                    staPrintSize.Text = ""
                    _DPIIntern = True
                    staDPI.Text = ""
                    _DPIDirty = False
                    staDPI.ForeColor = SystemColors.WindowText
                    staDPI.ReadOnly = True
                    ClearExifFields()
                    staFlash.ForeColor = SystemColors.WindowText
                    staExif.BackgroundImage = Nothing
                    staIPTC.BackgroundImage = Nothing
                    Rating.Enabled = False
                    Rating.Rating = 0
                    pbThumbnail.Image = Nothing
                    ' Saves the selected row indices and the current cell of both grids, so the
                    ' selection can be reapplied after the grids are refilled at the end of this
                    ' setter. If no rows are selected, ReDim(-1) gives an empty array and the copy
                    ' loop does not run.
                    Dim sc As DataGridViewSelectedRowCollection = grdLeft.SelectedRows
                    ReDim _LeftSelectedIndex(sc.Count - 1)
                    _LeftCurrentCell = grdLeft.CurrentCellAddress
                    For Index As Int32 = 0 To _LeftSelectedIndex.GetUpperBound(0)
                        _LeftSelectedIndex(Index) = sc.Item(Index).Index
                    Next
                    sc = Nothing
                    sc = grdRight.SelectedRows
                    ReDim _RightSelectedIndex(sc.Count - 1)
                    _RightCurrentCell = grdRight.CurrentCellAddress
                    For Index As Int32 = 0 To _RightSelectedIndex.GetUpperBound(0)
                        _RightSelectedIndex(Index) = sc.Item(Index).Index
                    Next
                    sc = Nothing
                Else
                    _Tiff = Nothing
                    _IPTC = Nothing
                    _FileName = _Picture.FileName
                    If Not String.IsNullOrEmpty(_FileName) Then
                        staFileName.Text = System.IO.Path.GetFileName(_FileName)
                        staFilePath.Text = System.IO.Path.GetDirectoryName(_FileName)
                    Else
                        staFileName.Text = ""
                        staFilePath.Text = ""
                    End If
                    ToolTip.SetToolTip(staFilePath, staFilePath.Text)
                    ToolTip.SetToolTip(staFileName, staFileName.Text)
                    ' Errors from FileInfo, such as a missing file or an invalid path, are
                    ' swallowed. In that case the size and time fields keep the text they had
                    ' before.
                    Try
                        Dim fi As New FileInfo(_Picture.FileName)
                        staFileSize.Text = FormatBytes(fi.Length)
                        staFileTime.Text = fi.LastWriteTime.ToString("")
                        fi = Nothing
                    Catch
                    End Try
                    With value
                        ' Shows the pixel dimensions, for example "4000×3000".
                        staSize.Text = .Width() & "×" & .Height()
                        showDPI()
                        _Tiff = .ExifObject
                        'XMP-Erweiterung prüfen, evt. Exif-Daten einbinden
                        If XMP.ConvertData.ImportExif AndAlso value.HasXMP AndAlso (_Tiff Is Nothing OrElse _Tiff.IDName <> "") Then
                            Dim xDoc As XMP.Document = value.XMPDocument
                            Dim cte As New XMP.ConvertToExif(xDoc)
                            If _Tiff Is Nothing Then
                                _Tiff = cte.Export()
                                _XMPOnly = True
                            Else
                                _Tiff.ImportLazyTags(cte.Export())
                            End If
                            cte = Nothing
                        End If
                        If _Tiff IsNot Nothing Then
                            Dim ro As Boolean = value.IsReadOnly
                            Dim dto As IFDTag = Nothing
                            ' Page 0 holds the base tags: DateTime, Make, Model, Rating, and the
                            ' pointer to the Exif sub-IFD.
                            Dim tiff0IFD As IFD = _Tiff.Page(0)

                            'Standard-Tags auslesen
                            Dim d As IFDTag = tiff0IFD.Tag(ExifTag.DateTime)
                            If d IsNot Nothing Then
                                ' If the Exif IFD has an OffsetTime tag, the date is shown with
                                ' its offset through UTCDateTime. If conversion fails, the raw tag
                                ' value is shown instead.
                                Try
                                    If _Tiff.ExifExists Then
                                        dto = _Tiff.GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.OffsetTime)
                                        If dto IsNot Nothing Then
                                            staDateTime.Text = New RenraRia.Types.UTCDateTime(Picture.ConvertExifDateTimeToDate(d.Value),
                                                                                                dto.Value.ToString).ToString
                                        Else
                                            staDateTime.Text = Picture.ConvertExifDateTimeToDate(d.Value).ToString("")
                                        End If
                                    Else
                                        staDateTime.Text = Picture.ConvertExifDateTimeToDate(d.Value).ToString("")
                                    End If
                                Catch ex As Exception
                                    staDateTime.Text = CStr(d.Value)
                                    staDateTimeOriginal.ForeColor = Color.DarkRed
                                End Try
                            Else
                                staDateTime.Text = ""
                            End If

                            staModel.ExifInfo = _Tiff
                            ' The Or only ever adds read-only. A field that was already read-only
                            ' stays so, and a read-only picture makes every bound field read-only.
                            staModel.ReadOnly = staModel.ReadOnly Or ro

                            staMake.ExifInfo = _Tiff
                            staMake.ReadOnly = staMake.ReadOnly Or ro

                            ' Rating precedence: the Rating tag first, then RatingPercent, and 0
                            ' if neither exists.
                            d = tiff0IFD.Tag(ExifTag.Rating)
                            If d Is Nothing Then
                                d = tiff0IFD.Tag(ExifTag.RatingPercent)
                                If d Is Nothing Then
                                    Rating.Rating = 0
                                Else
                                    Rating.RatingPercent = d.Value
                                End If
                            Else
                                Rating.Rating = d.Value
                            End If
                            If ro Then
                                Rating.Enabled = False
                            Else
                                Rating.Enabled = True
                            End If

                            ' Dates, exposure values and flash come from the Exif sub-IFD reached
                            ' through the pointer tag. If the tag is missing, or its value is not
                            ' an IFD, exifIFD stays Nothing and those fields are cleared.
                            d = tiff0IFD.Tag(ExifTag.ExifIFDPointer)
                            tiff0IFD = Nothing
                            Dim exifIFD As IFD = Nothing
                            If d IsNot Nothing Then
                                exifIFD = TryCast(d.Value, IFD)
                            End If
                            If exifIFD IsNot Nothing Then
                                staExif.BackgroundImage = _ExifPicture

                                ' Colour rules: green when the original date is present and the
                                ' picture is writable, red when it is missing, and dark red when
                                ' conversion throws ApplicationException. Any other exception
                                ' propagates out of the setter.
                                d = exifIFD.Tag(ExifTag.DateTimeOriginal)
                                If d IsNot Nothing Then
                                    Try
                                        dto = exifIFD.Tag(ExifTag.OffsetTimeOriginal)
                                        If dto Is Nothing Then
                                            staDateTimeOriginal.Text = Picture.ConvertExifDateTimeToDate(d.Value).ToString("")
                                        Else
                                            staDateTimeOriginal.Text = New RenraRia.Types.UTCDateTime(Picture.ConvertExifDateTimeToDate(d.Value),
                                                                                                        dto.Value.ToString).ToString
                                        End If
                                        If ro Then
                                            staDateTimeOriginal.ForeColor = SystemColors.WindowText
                                        Else
                                            staDateTimeOriginal.ForeColor = Color.Green
                                        End If
                                    Catch ex As ApplicationException
                                        staDateTimeOriginal.Text = CStr(d.Value)
                                        staDateTimeOriginal.ForeColor = Color.DarkRed
                                    End Try
                                Else
                                    staDateTimeOriginal.Text = ""
                                    staDateTimeOriginal.ForeColor = Color.Red
                                End If

                                staExposure.ExifInfo = _Tiff
                                staExposure.ReadOnly = staExposure.ReadOnly Or ro

                                staFocalLength.ExifInfo = _Tiff
                                staFocalLength.ReadOnly = staFocalLength.ReadOnly Or ro

                                staFNumber.ExifInfo = _Tiff
                                staFNumber.ReadOnly = staFNumber.ReadOnly Or ro

                                staISO.ExifInfo = _Tiff
                                staISO.ReadOnly = staISO.ReadOnly Or ro

                                staProgram.ExifInfo = _Tiff
                                staProgram.ReadOnly = staProgram.ReadOnly Or ro

                                ' A missing flash tag turns red only when the picture is writable.
                                ' A read-only picture keeps the normal text colour.
                                d = exifIFD.Tag(ExifTag.Flash)
                                If d Is Nothing Then
                                    staFlash.Text = ""
                                    If ro Then
                                        staFlash.ForeColor = SystemColors.WindowText
                                    Else
                                        staFlash.ForeColor = Color.Red
                                    End If
                                Else
                                    staFlash.Text = Me.Flash(d.Value)
                                    If ro Then
                                        staFlash.ForeColor = SystemColors.WindowText
                                    Else
                                        staFlash.ForeColor = Color.Green
                                    End If
                                End If

                                staEV.ExifInfo = _Tiff
                                staEV.ReadOnly = staEV.ReadOnly Or ro
                            Else
                                ' Only the fields from the sub-IFD are cleared here. Make, Model
                                ' and DateTime stay bound to the base tags.
                                staExif.BackgroundImage = Nothing

                                staDateTimeOriginal.Text = ""

                                staFocalLength.ExifInfo = Nothing
                                staExposure.ExifInfo = Nothing
                                staFNumber.ExifInfo = Nothing
                                staISO.ExifInfo = Nothing
                                staEV.ExifInfo = Nothing
                                staProgram.ExifInfo = Nothing
                                staFlash.Text = ""
                                staFlash.ForeColor = SystemColors.WindowText
                            End If
                        Else
                            'Bild enthält keine Exif-Daten
                            Rating.Rating = 0
                            Rating.Enabled = False
                            ClearExifFields()
                            staExif.BackgroundImage = Nothing
                        End If

                        'Das Thumbnail laden
                        Dim tb As Bitmap = Nothing
                        ' Thumbnail fallback chain: the stored thumbnail, then the Exif thumbnail
                        ' of page 0, then decoding the file itself. A decode failure leaves the
                        ' image empty.
                        If tb Is Nothing Then
                            tb = .Thumbnail
                        End If
                        If tb Is Nothing Then
                            tb = .GetExifThumbnail(0)
                        End If
                        If tb Is Nothing Then
                            Try
                                'Verkleinertes Bild laden
                                tb = New Bitmap(.FileName)
                            Catch
                            End Try
                        End If
                        btnAFShow.Text = "C Ň"
                        If tb IsNot Nothing Then
                            ' The thumbnail is resized to 160×160 before the AF overlay is drawn.
                            ' The overlay is drawn only while the toggle button is checked.
                            tb = Picture.FastResize(tb, New Size(160, 160))
                            If btnAFShow.Checked Then
                                tb = DrawAFInfoOnExif(tb)
                            End If
                        End If
                        If tb Is Nothing Then
                            pbThumbnail.Image = Nothing
                        Else
                            pbThumbnail.Image = tb
                        End If

                        _IPTC = New IPTC(value.IPTCObject, _EscapeSequences)
                        ' The IPTC indicator icon is shown only when the wrapper holds at least
                        ' one entry.
                        If _IPTC Is Nothing OrElse _IPTC.Count = 0 Then
                            staIPTC.BackgroundImage = Nothing
                        Else
                            staIPTC.BackgroundImage = _IPTCPicture
                        End If
                    End With
                End If
            Finally
                tlpInfo.ResumeLayout()
            End Try

            ' Runs after layout resumes and is also reached with _Tiff set to Nothing, so the
            ' translation set always matches the current picture.
            _ExifTranslate.MakeSet(_Tiff)

            'EXIF / IPTC füllen
            If tsbExif.Checked Then
                _ExifGrid.SetExif(_Tiff)
            Else
                If grdLeft.ReadOnly OrElse (_LeftFilter IsNot Nothing AndAlso _LeftFilter.Active) Then
                    ReplaceTags(grdLeft, _Tiff, _IPTC, _FileName)
                    If _LeftFilter IsNot Nothing Then
                        _LeftFilter.Filter()
                    End If
                End If
            End If
            If tsbIPTC.Checked Then
                _IPTCGrid.SetIPTC(_IPTC)
            Else
                If grdRight.ReadOnly OrElse (_RightFilter IsNot Nothing AndAlso _RightFilter.Active) Then
                    ReplaceTags(grdRight, _Tiff, _IPTC, _FileName)
                    If _RightFilter IsNot Nothing Then
                        _RightFilter.Filter()
                    End If
                End If
            End If

            With grdLeft.SelectedRows
                Try
                    grdLeft.SuspendLayout()
                    'Ursprünglich selektierte Zeilen wiederherstellen
                    grdLeft.ClearSelection()
                    Try
                        If _LeftCurrentCell.X > -1 AndAlso _LeftCurrentCell.Y > -1 Then
                            With grdLeft.Rows(_LeftCurrentCell.Y)
                                If .Visible Then
                                    grdLeft.CurrentCell = .Cells(_LeftCurrentCell.X)
                                End If
                            End With
                        End If
                    Catch ex As Exception
                    End Try
                    For Index As Int32 = 0 To _LeftSelectedIndex.GetUpperBound(0)
                        Try
                            grdLeft.Rows(_LeftSelectedIndex(Index)).Selected = True
                        Catch
                        End Try
                    Next
                Finally
                    grdLeft.ResumeLayout()
                End Try
            End With
            With grdRight.SelectedRows
                Try
                    grdRight.SuspendLayout()
                    'Ursprünglich selektierte Zeilen wiederherstellen
                    grdRight.ClearSelection()
                    Try
                        If _RightCurrentCell.X > -1 AndAlso _RightCurrentCell.Y > -1 Then
                            With grdRight.Rows(_RightCurrentCell.Y)
                                If .Visible Then
                                    grdRight.CurrentCell = .Cells(_RightCurrentCell.X)
                                End If
                            End With
                        End If
                    Catch ex As Exception
                    End Try
                    For Index As Int32 = 0 To _RightSelectedIndex.GetUpperBound(0)
                        Try
                            grdRight.Rows(_RightSelectedIndex(Index)).Selected = True
                        Catch
                        End Try
                    Next
                Finally
                    grdRight.ResumeLayout()
                End Try
            End With
        End Set
    End Property
#End Region

    <Category("Behavior"), DefaultValue(GetType(Boolean), "False"),
        Description("Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten.")>
    Public Overridable Property ToggleFullRowClick As Boolean
        Get
            Return _ToggleFullRowClick
        End Get
        Set(value As Boolean)
            ' The value is forwarded to both grids, so the Exif and IPTC views always behave
            ' alike. HotTracking below is forwarded the same way.
            _ToggleFullRowClick = value
            _ExifGrid.ToggleFullRowClick = value
            _IPTCGrid.ToggleFullRowClick = value
        End Set
    End Property

    <Category("Behavior"), Description("Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird."),
        DefaultValue(GetType(Boolean), "True")>
    Public Overridable Property HotTracking As Boolean
        Get
            Return _HotTracking
        End Get
        Set(value As Boolean)
            _HotTracking = value
            _ExifGrid.HotTracking = value
            _IPTCGrid.HotTracking = value
        End Set
    End Property

    ''' <summary>
    ''' Leert die Exif-Felder (kein Bild, kein Exif)
    ''' </summary>
    Private Sub ClearExifFields()
        ' Used both when there is no picture and when there is no Exif data. Colours, the rating
        ' and the indicator icons are reset by the callers, not here.
        staDateTimeOriginal.Text = ""
        staDateTime.Text = ""
        staModel.ExifInfo = Nothing
        staMake.ExifInfo = Nothing
        staExposure.ExifInfo = Nothing
        staFNumber.ExifInfo = Nothing
        staISO.ExifInfo = Nothing
        staProgram.ExifInfo = Nothing
        staFlash.Text = ""
        staEV.ExifInfo = Nothing
        staFocalLength.ExifInfo = Nothing
    End Sub

End Class
