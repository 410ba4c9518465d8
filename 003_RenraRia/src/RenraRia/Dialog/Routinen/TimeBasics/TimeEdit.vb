Imports RenraRia

Namespace RenraRia.Dialog.Routinen.TimeBasics
Partial Friend Module TimeEdit
    ''' <summary>
    ''' A module-level TimeStrings instance. Its default property returns the localized text for a
    ''' ResourceIndex, and every message, title and result text of RunTimeEdit comes from it.
    ''' </summary>
    Private _TimeResources As New TimeStrings()

    ''' <summary>
    ''' Entry point on the calling thread. It packs the arguments into an EditParam and lets
    ''' PrepareProgress create a thread on the worker overload of RunTimeEdit. It then shows a
    ''' non-modal dlgProgress with that parameter and returns without waiting for any file to be
    ''' processed.
    ''' </summary>
    Public Sub RunTimeEdit(Parent As Form, Files() As File.FileInfo, ChangeTimeType As ChangeDateTimeTags, FixTime As Date, DiffTime As TimeSpan, RelativeTime As Boolean, Optional FileView As Thumbnail.View = Nothing)
        Dim oParam As New EditParam
        ' Both are filled through the ByRef X and Y parameters of PrepareProgress. Each stays -1
        ' unless the parent form is in normal state and leaves more than 64 pixels below it within
        ' the screen's working area.
        Dim iMaximum As Integer, iStep As Integer
        With oParam
            .Parent = Parent
            .Files = Files
            .ChangeTimeType = ChangeTimeType
            .FixTime = FixTime
            .DiffTime = DiffTime
            .RelativeTime = RelativeTime
            .FileView = FileView
        End With

        ' Arguments are evaluated left to right, so PrepareProgress runs first and iMaximum and
        ' iStep already hold its outputs when they are passed as later arguments.
        Dim oDlg As New dlgProgress(PrepareProgress(oParam, iMaximum, iStep), _TimeResources(TimeStrings.ResourceIndex.AdjustRecordTime), iMaximum, iStep, Nothing)
        ' Show is non-modal, so this method returns at once. Progress, stop requests and closing
        ' are handled from the worker through the ThreadingSave_ members.
        oDlg.Show()
    End Sub

    ''' <summary>
    ''' Worker overload run on the thread from PrepareProgress. h must be a ProgressBarParameter
    ''' whose Parameter is the EditParam and whose ProgressDialog is the progress dialog. Each
    ''' selected Exif time tag of each file is either set to FixTime or shifted by DiffTime. Errors
    ''' and warnings are collected in sError, and then the error list and a count summary are shown.
    ''' </summary>
    Public Sub RunTimeEdit(h As Object)
        Dim oDlg As dlgProgress = Nothing
        Dim oParam As EditParam = Nothing

        ' Counts files for which a save was attempted in the code paths below. It selects the
        ' summary text and is written back to oParam.Count.
        Dim iCount As Integer = 0
        ' Errors and warnings for all files are collected here. Nothing is shown per file; the
        ' list is shown once after the loop.
        Dim sError As New List(Of String)
        Dim iIndex As Integer = -1

        Dim oFileview As Thumbnail.View = Nothing
        ' Tells the Finally block whether to resume the view's watcher and refresh its thumbnails.
        Dim bIsSuspended As Boolean = False
        Try
            Dim pbn As Dialoge.Progress.ProgressBar.ProgressBarParameter = TryCast(h, Dialoge.Progress.ProgressBar.ProgressBarParameter)
            ' Any other argument type ends the thread at once. Finally still runs, but
            ' bIsSuspended and oDlg are still at their initial values, so it does nothing.
            If (pbn Is Nothing) Then Exit Sub
            With pbn
                oParam = TryCast(.Parameter, EditParam)
                oDlg = .ProgressDialog

                oFileview = oParam.FileView
                ' This only marks the view for suspension. The SuspendWatcher call itself comes
                ' after the empty-list check.
                If (oFileview IsNot Nothing) Then
                    bIsSuspended = True
                End If

                ' With no files the method exits here. Because bIsSuspended is already set,
                ' Finally still calls ResumeWatcher and refreshes the empty list, and it also
                ' closes the dialog.
                If (oParam.Files.Length = 0) Then
                    Exit Sub
                End If

                Dim oThd As System.Threading.Thread = .Thread
            End With

            ' The watcher stays suspended for the whole loop. The matching ResumeWatcher and one
            ' refresh of all files run in Finally, whatever way the method ends.
            If (bIsSuspended = True) Then oFileview.SuspendWatcher()

            ' Zuerst Fixtime bearbeiten
            If (oParam.ChangeTimeType > 0) Then
                ' The loop runs only when ChangeTimeType has at least one flag set. Files are
                ' handled one by one, and a failure caught inside the loop adds a line to sError
                ' and moves on with Continue For.
                For Each oFI In oParam.Files
                    iIndex += 1

                    ' The stop flag is checked before each file. Stopping finishes the current
                    ' file, leaves the loop and still goes on to the error list and the summary.
                    If (oDlg.IsStopped = True) Then
                        Exit For
                    End If

                    ' Progress and status text are updated before the existence and type checks.
                    ' The bar therefore also advances for missing files and unsupported types,
                    ' which are skipped without a message.
                    oDlg.ThreadingSave_PerformProgress()
                    oDlg.ThreadingSave_SetStatusText(oFI.DisplayName)

                    ' Nur wenn Dateien existiert, bearbeiten, sonst überspringen...
                    If (oFI.Exists()) Then
                        ' Überprüfen ob in der Datei nur das Exif-Tag angepasst werden kann
                        '   Es wird sowohl DigitizeTIme und Time geprüft, da das bei allen Formaten so
                        '   zu unterscheidung zum reinen Write oder DB-Write ermöglicht.
                        If (Picture.Picture.IsFileTypeMetaWriteable(oFI.DisplayName) = True) Then
                            ' These locals have no initializer. VB keeps their values from the
                            ' previous pass of the loop, which is why they are reset explicitly at
                            ' the start of the Using block.
                            Dim bFromOriginal As Boolean, bFromDigitized As Boolean
                            Dim bFromDateTime As Boolean, bFromChange As Boolean
                            Dim bIsExifSet As Boolean
                            Dim dtDateTime As DateTime
                            Dim dtDateTimeOriginal As Date
                            Dim dtDateTimeDigitized As Date
                            Try
                                ' Jede Datei einzeln bearbeiten
                                Using oImg As New RenraRia.Picture.Picture(oFI, False, False)
                                    ' Any exception while the picture is open is reported for this
                                    ' file and leads to the next file. Leaving the Using block,
                                    ' also through Continue For, disposes oImg.
                                    Try
                                        Dim bIsChanged As Boolean = False
                                        bFromOriginal = False
                                        bFromDigitized = False
                                        bFromDateTime = False
                                        bFromChange = False
                                        bIsExifSet = False

                                        Dim oExif As Picture.IFD = Nothing
                                        ' With no Exif in the picture, an empty Exif structure is
                                        ' built in a new Tiff object and imported, so that the
                                        ' Exif page read below exists.
                                        If (oImg.HasExif(True) = False) Then
                                            ' Wenn kein Exif im Bild enthalten so hinzufügen
                                            Dim oTif As New Picture.Tiff()

                                            oTif.ExifCreate()

                                            oImg.ExifImport(oTif)
                                        End If

                                        ' Page 0 of the Exif object is used as IFD0. If it has no
                                        ' Exif IFD pointer tag, ExifCreate is called on its root
                                        ' before that tag's value is read.
                                        Dim oIfd0 As Picture.IFD = oImg.ExifObject.Page(0)
                                        If (oIfd0.TagExists(Picture.ExifTag.ExifIFDPointer) = False) Then
                                            oIfd0.Root.ExifCreate()
                                        End If

                                        ' The pointer tag's value is taken as the Exif sub-IFD.
                                        ' TryCast yields Nothing for any other value type, and
                                        ' that case is treated as missing Exif.
                                        oExif = TryCast(oIfd0.Tag(Picture.ExifTag.ExifIFDPointer).Value, Picture.IFD)
                                        If (oExif IsNot Nothing) Then
                                            bIsExifSet = True
                                        End If

                                        If (bIsExifSet = False) Then
                                            ' Reported as an error with the file name, and the
                                            ' file is skipped without saving.
                                            sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossibleNoExif), oFI.FullName, vbNullString))
                                            Continue For
                                        End If

                                        ' Relative mode: each selected tag gets an existing time
                                        ' plus DiffTime. The base time is looked up as
                                        ' DateTimeOriginal and DateTimeDigitized in the Exif IFD.
                                        ' Only when neither of them parsed is DateTime from IFD0
                                        ' tried, and only when that tag is absent is the file's
                                        ' LastWriteTime used.
                                        If (oParam.RelativeTime = True) Then
                                            ' Hier müssen die von DateTime, Original, Digitized beruecksichtigt werden
                                            ' Reihenfolge, erst Original vor Digitized, danach normale Time

                                            ' Wert aus ExifDateTimeOriginal auslesen
                                            If (oExif.TagExists(Picture.ExifTag.DateTimeOriginal) = True) Then
                                                Try
                                                    ' A value that ConvertExifDateTimeToDate cannot
                                                    ' parse is dropped silently. The flag stays False,
                                                    ' and a lower-priority source may take its place.
                                                    dtDateTimeOriginal = Picture.Picture.ConvertExifDateTimeToDate(CStr(oExif.Tag(Picture.ExifTag.DateTimeOriginal).Value))
                                                    bFromOriginal = True
                                                Catch ex As Exception
                                                End Try
                                            End If

                                            ' Wert aus ExifDateTimeDigitized auslesen
                                            If (oExif.TagExists(Picture.ExifTag.DateTimeDigitized) = True) Then
                                                Try
                                                    dtDateTimeDigitized = Picture.Picture.ConvertExifDateTimeToDate(CStr(oExif.Tag(Picture.ExifTag.DateTimeDigitized).Value))
                                                    bFromDigitized = True
                                                Catch ex As Exception
                                                End Try
                                            End If

                                            ' If DateTime exists but does not parse, none of the
                                            ' four flags gets set and LastWriteTime is not used.
                                            ' Every selected tag then ends in the
                                            ' ErrorRelativeUpdateNotPossible branch.
                                            If (bFromOriginal = False AndAlso bFromDigitized = False) Then
                                                ' Wert aus DateTime
                                                If (oIfd0.TagExists(Picture.ExifTag.DateTime) = True) Then
                                                    Try
                                                        dtDateTime = Picture.Picture.ConvertExifDateTimeToDate(CStr(oIfd0.Tag(Picture.ExifTag.DateTime).Value))
                                                        bFromDateTime = True
                                                    Catch ex As Exception
                                                    End Try
                                                Else
                                                    ' Wert Fileinfo.LastWriteTime
                                                    dtDateTime = oFI.LastWriteTime
                                                    ' LastWriteTime is taken as is, with no parsing, so
                                                    ' this source always sets its flag.
                                                    bFromChange = True
                                                End If
                                            End If

                                            ' For the DateTimeOriginal target the bases are tried
                                            ' as Original, Digitized, DateTime, file change time.
                                            ' Example: with no Original, Digitized at 10:00 and
                                            ' DiffTime of one hour, Original is written as 11:00.
                                            ' A WarningTimeFrom line then names Digitized as the
                                            ' base.
                                            If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeOriginal) <> 0) Then
                                                ' Exif.DateTimeOriginal anpassen
                                                If (bFromOriginal = True) Then
                                                    ' wenn aus DatTimeOriginal ausgelesen dann verändern
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeOriginal, Picture.Picture.ConvertDateToExifDateTime(dtDateTimeOriginal.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                ElseIf (bFromDigitized = True) Then
                                                    ' Es wird aus Digitized ausgelesen, Time soll aber Original werden
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeOriginal, Picture.Picture.ConvertDateToExifDateTime(dtDateTimeDigitized.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    ' The tag is still written. The sError line only
                                                    ' records, as arguments, the target tag name and the
                                                    ' tag that served as base.
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal), _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized)))
                                                ElseIf (bFromDateTime = True) Then
                                                    ' Nur Exif.DateTime war vorhanden
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeOriginal, Picture.Picture.ConvertDateToExifDateTime(dtDateTime.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal), _TimeResources(TimeStrings.ResourceIndex.StringDateTime)))
                                                ElseIf (bFromChange = True) Then
                                                    ' Es wird aus Change ausgelesen, Original sollte sich daran ausrichten. Also von Datei an Original angeglichen
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeOriginal, Picture.Picture.ConvertDateToExifDateTime(dtDateTime.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal), _TimeResources(TimeStrings.ResourceIndex.StringFileChangeTime)))
                                                Else
                                                    ' Unmöglich
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossible), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal)))
                                                End If

                                            End If

                                            ' The Digitized target mirrors the Original case but
                                            ' prefers its own old value, then Original. When both
                                            ' tags exist, each is shifted from its own previous
                                            ' value.
                                            If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeDigitized) <> 0) Then
                                                ' Exif.DateTimeDigited anpassen
                                                If (bFromDigitized = True) Then
                                                    ' wenn aus DigitedTimeOriginal ausgelesen dann verändern
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeDigitized, Picture.Picture.ConvertDateToExifDateTime(dtDateTimeDigitized.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                ElseIf (bFromOriginal = True) Then
                                                    ' Es wird aus Original ausgelesen, Digitized soll aber so werden
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeDigitized, Picture.Picture.ConvertDateToExifDateTime(dtDateTimeOriginal.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized), _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal)))
                                                ElseIf (bFromDateTime = True) Then
                                                    ' Nur Exif.DateTime war vorhanden
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeDigitized, Picture.Picture.ConvertDateToExifDateTime(dtDateTime.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized), _TimeResources(TimeStrings.ResourceIndex.StringDateTime)))
                                                ElseIf (bFromChange = True) Then
                                                    ' Es wird aus Change ausgelesen, Original sollte sich daran ausrichten. Also von Datei an Original angeglichen
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeDigitized, Picture.Picture.ConvertDateToExifDateTime(dtDateTime.Add(oParam.DiffTime)), Picture.TIFF_IFDType.ASCIIZ)

                                                    bIsChanged = True
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningTimeFrom), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized), _TimeResources(TimeStrings.ResourceIndex.StringFileChangeTime)))
                                                Else
                                                    ' Unmöglich
                                                    ' Example.jpg von Zeit digitaliert Wert kann nicht relativ verändert werden, da kein vorhanderer Wert auf den verglichen werden kann.
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossible), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized)))
                                                End If
                                            End If

                                        Else
                                            ' Absolute mode: each selected tag is set to FixTime
                                            ' whatever it held before. Each write has its own Try,
                                            ' so a failure on Original does not stop Digitized,
                                            ' and bIsChanged is set only after a TagAdd that did
                                            ' not throw.
                                            If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeOriginal) <> 0) Then
                                                ' Exif.DateTimeOriginal anpassen
                                                Try
                                                    ' Tag verändern
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeOriginal, Picture.Picture.ConvertDateToExifDateTime(oParam.FixTime), Picture.TIFF_IFDType.ASCIIZ)
                                                    bIsChanged = True
                                                Catch ex As Exception
                                                    ' Fehlermeldung
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal), ex.Message))
                                                End Try
                                            End If

                                            If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeDigitized) <> 0) Then
                                                ' Exif.DateTimeDigitized anpassen
                                                Try
                                                    ' Tag verändern
                                                    oExif.TagAdd(Picture.ExifTag.DateTimeDigitized, Picture.Picture.ConvertDateToExifDateTime(oParam.FixTime), Picture.TIFF_IFDType.ASCIIZ)
                                                    bIsChanged = True
                                                Catch ex As Exception
                                                    ' Fehlermeldung
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized), ex.Message))
                                                End Try
                                            End If
                                        End If

                                        ' Saving with a backup: the file is first renamed to sBk,
                                        ' the full path with a fixed suffix appended. The picture
                                        ' is then saved under the original name through oFI. The
                                        ' backup gives back the old attributes and access rules
                                        ' and is deleted at the end.
                                        If (bIsChanged = True) Then
                                            Dim sBk As String = String.Concat(oFI.FullName, "*šɣͪ")
                                            ' Only oBk is renamed below. oFI is still used as the
                                            ' save target and for the attribute transfer.
                                            Dim oBk As File.FileInfo = oFI.Clone(Nothing)

                                            Try
                                                oBk.Rename(sBk)
                                            Catch ex As Exception
                                                ' Kein weiter Vorgehen, bild kann NIE gespeichert werden.
                                                sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceBackupNotCreated), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceAbortProcessFile))))
                                                ' Without a backup the file is not saved and not
                                                ' counted. The error text tells that processing of
                                                ' this file is aborted.
                                                Continue For
                                            End Try

                                            Try
                                                ' A False result counts as a failed save. The backup
                                                ' is then renamed back to the original name, but
                                                ' only for local access types.
                                                If (oImg.SaveWithXMP(oFI) = False) Then
                                                    ' Speichern der Metadaten schlug fehl
                                                    '				Alten Dateinamen wieder herstellen
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceImageNotCorrectlySaveable), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceBackupRestores))))

                                                    Try
                                                        If (oFI.AccessType = File.AccessType.Local) Then
                                                            oBk.Rename(oFI.FullName)
                                                        End If
                                                    Catch ex As Exception
                                                        ' If renaming back fails, the heavy-error line
                                                        ' includes the backup's name sBk and the exception
                                                        ' message, and the file is skipped.
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorHeavyItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceAbortProcessFile), vbNullString & "!", String.Format(_TimeResources(TimeStrings.ResourceIndex.SentenceBackupFileNameIs), sBk), vbNullString & Chr(8), ex.Message)))
                                                        Continue For
                                                    End Try
                                                End If
                                            Catch ex As Exception
                                                ' Fehlermeldung
                                                sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, vbNullString,
                                                                                 String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceImageNotSaveable), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceBackupRestores))))
                                                ' After an exception during the save, the backup is
                                                ' renamed back for any access type. The file is
                                                ' skipped whether or not that rename succeeds.
                                                Try
                                                    oBk.Rename(oFI.FullName)
                                                Catch ex2 As Exception
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorHeavyItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceBackupNotRestorable), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceAbortProcessFile), vbNullString & "!", String.Format(_TimeResources(TimeStrings.ResourceIndex.SentenceBackupFileNameIs), sBk), vbNullString & Chr(8), ex2.Message)))
                                                    Continue For
                                                End Try
                                                Continue For
                                            End Try

                                            ' Reached after SaveWithXMP returned without an
                                            ' exception.
                                            iCount += 1

                                            Try
                                                ' Attribute auf neues Bild übertragen
                                                With oFI
                                                    ' The rewritten file gets the backup's creation time
                                                    ' and attributes plus the Archive bit. For
                                                    ' IOFileInfo objects it also gets the backup's
                                                    ' access control rules, taken through the wrapped
                                                    ' System.IO.FileInfo.
                                                    .CreationTime = oBk.CreationTime
                                                    .Attributes = oBk.Attributes Or IO.FileAttributes.Archive

                                                    Dim oIFI As File.IOFileInfo = TryCast(oFI, File.IOFileInfo)
                                                    If (oIFI IsNot Nothing) Then
                                                        CType(oFI, File.IOFileInfo).SystemIOFileInfo.SetAccessControl(CType(oBk, File.IOFileInfo).SystemIOFileInfo.GetAccessControl())
                                                    End If

                                                    ' The backup's attributes are cleared before the
                                                    ' delete below, because File.Delete refuses
                                                    ' read-only files.
                                                    oBk.Attributes = 0
                                                End With
                                            Catch exFI As Exception
                                                ' Only a warning: the file stays counted and the
                                                ' backup delete is still attempted.
                                                sError.Add(String.Concat(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningAttributesNotTransferable), oFI.FullName), Environment.NewLine, vbNullString & Chr(8), exFI.Message))
                                            End Try

                                            ' The backup is deleted by its path sBk. If that fails
                                            ' it stays on disk, and the warning names the file.
                                            Try
                                                ' Backup löschen
                                                IO.File.Delete(sBk)
                                            Catch exFI As Exception
                                                sError.Add(String.Concat(String.Format(_TimeResources(TimeStrings.ResourceIndex.WarningBackupNotDeletable), oFI.FullName), Environment.NewLine, vbNullString & Chr(8), exFI.Message))
                                            End Try
                                        End If

                                        ' Errors the picture object recorded without throwing are
                                        ' joined into one text, one line per entry, and added as a
                                        ' single sError entry. Clear empties the picture's error
                                        ' list afterwards.
                                        If (oImg.Error.Count() > 0) Then
                                            Dim sMsg As String = vbNullString
                                            For i As Integer = 0 To oImg.Error.Count() - 1
                                                With oImg.Error.Item(i)
                                                    sMsg = String.Concat(sMsg, Environment.NewLine, vbNullString & Chr(8), CStr(.Number), "#įȡ", .Description, "#įȡ", .Creator, ")", .Cause.ToString(), "(")
                                                End With
                                            Next

                                            oImg.Error.Clear()

                                            sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, sMsg))
                                        End If
                                    Catch ex As Exception
                                        ' Fehlermeldung
                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, ex.Message))
                                        Continue For
                                    End Try
                                End Using

                            Catch ex As Exception
                                ' Fehlermeldung
                                sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, ex.Message))
                                ' Reached for exceptions outside the inner Try, for example from
                                ' opening the picture. The file is skipped.
                                Continue For
                            End Try

                        ElseIf (Picture.Picture.IsFileRestrictedWritable(oFI.DisplayName) = True) Then
                            ' This path runs only for local files. Restricted-writable files with
                            ' any other access type are skipped without a message.
                            If (oFI.AccessType = File.AccessType.Local) Then
                                ' Im Embedded-Modus arbeiten
                                Try
                                    ' The picture is opened by full path and worked on through
                                    ' FastExifObject. Unlike the first branch there is no backup,
                                    ' and no Exif is created when it is missing.
                                    Using oImg As New RenraRia.Picture.Picture(oFI.FullName, True, True)
                                        Try
                                            ' These locals have initializers, so each pass starts
                                            ' from False without extra resets.
                                            Dim bIsExifSet As Boolean = False
                                            Dim bIsChanged As Boolean = False
                                            Dim bFromOriginal As Boolean = False
                                            Dim bFromDigitized As Boolean = False
                                            Dim bFromDateTime As Boolean = False
                                            Dim bFromChange As Boolean = False
                                            Dim dtDateTime As DateTime
                                            Dim dtDateTimeOriginal As DateTime
                                            Dim dtDateTimeDigitized As DateTime
                                            Dim oExif As Picture.FastIFD = Nothing

                                            Dim oIfd0 As Picture.FastIFD = oImg.FastExifObject.Page(0)

                                            ' The Exif IFD is fetched from the root by
                                            ' IFDPos.ExifIFD. If there is none, the file is
                                            ' reported and skipped.
                                            oExif = CType(oIfd0.Root.GetIFDByDef(Picture.IFDPos.ExifIFD), Picture.FastIFD)
                                            If (oExif IsNot Nothing) Then
                                                bIsExifSet = True
                                            End If

                                            If (bIsExifSet = False) Then
                                                sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossibleNoExif), oFI.FullName, vbNullString))
                                                Continue For
                                            End If

                                            ' The bases are read in the same order as in the first
                                            ' branch, but here only a tag's own old value is
                                            ' shifted. Every other case, including a base found in
                                            ' DateTime or the file change time, ends in
                                            ' ErrorRelativeUpdateNotPossible for that tag.
                                            If (oParam.RelativeTime = True) Then
                                                ' Hier müssen die von DateTime, Original, Digitized beruecksichtigt werden
                                                ' Reihenfolge, erst Original vor Digitized, danach normale Time

                                                ' Wert aus ExifDateTimeOriginal auslesen
                                                If (oExif.TagExists(Picture.ExifTag.DateTimeOriginal) = True) Then
                                                    Try
                                                        dtDateTimeOriginal = Picture.Picture.ConvertExifDateTimeToDate(CStr(oExif.Value(Picture.ExifTag.DateTimeOriginal)))
                                                        bFromOriginal = True
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                                ' Wert aus ExifDateTimeDigitized auslesen
                                                If (oExif.TagExists(Picture.ExifTag.DateTimeDigitized) = True) Then
                                                    Try
                                                        dtDateTimeDigitized = Picture.Picture.ConvertExifDateTimeToDate(CStr(oExif.Value(Picture.ExifTag.DateTimeDigitized)))
                                                        bFromDigitized = True
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                                If (bFromOriginal = False AndAlso bFromDigitized = False) Then
                                                    ' Wert aus DateTime
                                                    If (oIfd0.TagExists(Picture.ExifTag.DateTime) = True) Then
                                                        Try
                                                            dtDateTime = Picture.Picture.ConvertExifDateTimeToDate(CStr(oIfd0.Value(Picture.ExifTag.DateTime)))
                                                            bFromDateTime = True
                                                        Catch ex As Exception
                                                        End Try
                                                    Else
                                                        ' Wert Fileinfo.LastWriteTime
                                                        dtDateTime = oFI.LastWriteTime
                                                        bFromChange = True
                                                    End If
                                                End If

                                                ' The new value is stored as DateTime.ToString(),
                                                ' not through ConvertDateToExifDateTime. Its text
                                                ' follows the thread culture, which PrepareProgress
                                                ' sets to My.Application.Culture.
                                                If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeOriginal) <> 0) Then
                                                    ' Exif.DateTimeOriginal anpassen
                                                    If (bFromOriginal = True) Then
                                                        ' wenn aus DatTimeOriginal ausgelesen dann verändern
                                                        oExif(Picture.ExifTag.DateTimeOriginal, 0, False) = dtDateTimeOriginal.Add(oParam.DiffTime).ToString()

                                                        bIsChanged = True
                                                    Else
                                                        ' Unmöglich
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossible), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal)))
                                                    End If
                                                End If

                                                If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeDigitized) <> 0) Then
                                                    ' Exif.DateTimeDigited anpassen
                                                    If (bFromDigitized = True) Then
                                                        ' wenn aus DigitedTimeOriginal ausgelesen dann verändern
                                                        oExif(Picture.ExifTag.DateTimeDigitized, 0, False) = dtDateTimeDigitized.Add(oParam.DiffTime).ToString()

                                                        bIsChanged = True
                                                    Else
                                                        ' Unmöglich
                                                        ' Example.jpg von Zeit digitaliert Wert kann nicht relativ verändert werden, da kein vorhanderer Wert auf den verglichen werden kann.
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorRelativeUpdateNotPossible), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized)))
                                                    End If
                                                End If

                                            Else
                                                ' Absolute mode writes FixTime.ToString() into each
                                                ' selected tag, each in its own Try, and bIsChanged
                                                ' is set only after a write that did not throw.
                                                If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeOriginal) <> 0) Then
                                                    ' Exif.DateTimeOriginal anpassen
                                                    Try
                                                        ' Tag verändern
                                                        oExif(Picture.ExifTag.DateTimeOriginal, 0, False) = oParam.FixTime.ToString()
                                                        bIsChanged = True
                                                    Catch ex As Exception
                                                        ' Fehlermeldung
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeOriginal), ex.Message))
                                                    End Try
                                                End If

                                                If ((oParam.ChangeTimeType And ChangeDateTimeTags.DateTimeDigitized) <> 0) Then
                                                    ' Exif.DateTimeDigitized anpassen
                                                    Try
                                                        ' Tag verändern
                                                        oExif(Picture.ExifTag.DateTimeDigitized, 0, False) = oParam.FixTime.ToString()
                                                        bIsChanged = True
                                                    Catch ex As Exception
                                                        ' Fehlermeldung
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, _TimeResources(TimeStrings.ResourceIndex.StringDateTimeDigitized), ex.Message))
                                                    End Try
                                                End If
                                            End If

                                            ' Bild sichern
                                            If (bIsChanged = True) Then
                                                ' The file is saved in place by full path, with no
                                                ' backup and no restore. A False result is reported,
                                                ' and the file is then skipped uncounted.
                                                Try
                                                    If (oImg.SaveWithXMP(oFI.FullName) = False) Then
                                                        ' Speichern fehlgeschlagen
                                                        sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceImageNotCorrectlySaveable), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceBackupRestores))))
                                                        Continue For
                                                    End If
                                                Catch ex As Exception
                                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI.FullName, vbNullString, String.Concat(_TimeResources(TimeStrings.ResourceIndex.SentenceImageNotSaveable), vbNullString & "!", _TimeResources(TimeStrings.ResourceIndex.SentenceBackupRestores))))
                                                End Try

                                                ' The count is raised after the Try. It is reached
                                                ' when SaveWithXMP returned True and also after the
                                                ' Catch above.
                                                iCount += 1
                                            End If

                                            ' Same gathering of the picture's recorded errors as
                                            ' in the first branch, added as one sError entry.
                                            If (oImg.Error.Count() > 0) Then
                                                Dim sMsg As String = vbNullString
                                                For i As Integer = 0 To oImg.Error.Count() - 1
                                                    With oImg.Error.Item(i)
                                                        sMsg = String.Concat(sMsg, Environment.NewLine, vbNullString & Chr(8), CStr(.Number), "#įȡ", .Description, "#įȡ", .Creator, ")", .Cause.ToString(), "(")
                                                    End With
                                                Next

                                                oImg.Error.Clear()

                                                sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, sMsg))
                                            End If
                                        Catch ex As Exception
                                            ' Fehlermeldung
                                            sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, ex.Message))
                                            Continue For
                                        End Try
                                    End Using
                                Catch ex As Exception
                                    ' Fehlermeldung
                                    sError.Add(String.Format(_TimeResources(TimeStrings.ResourceIndex.ErrorItemException), oFI, ex.Message))
                                    Continue For
                                End Try
                            End If
                        End If
                    End If

                Next
            End If

            ' Errormeldungen nachbearbeiten
            '   -> Alle current gefundenen Errors zu einem Text machen und anzeigen lassen
            If (sError.Count > 0) Then
                ' All collected lines are shown together in one edit-list dialog for the parent
                ' form, before the summary message.
                Dialog.EditDialog.EditListThreadSave(oParam.Parent, sError.ToArray(), _TimeResources(TimeStrings.ResourceIndex.TimeCorrectionErrorList), Nothing, False, -1, False, True)
            End If
            sError = Nothing

            ' Rückmeldung über durchgeführte Tätigkeiten / Ergebnis
            Dim sResult As String
            ' The text depends only on iCount. Example: 3 of 5 files saved gives
            ' ResultMoreImageProcessed with {0}=3 and {1}=5, while 0 gives
            ' ResultNoImagesProcessed.
            Select Case iCount
                Case 0
                    sResult = _TimeResources(TimeStrings.ResourceIndex.ResultNoImagesProcessed)
                Case 1
                    sResult = String.Format(_TimeResources(TimeStrings.ResourceIndex.ResultOneImageProcessed), oParam.Files.Length)
                Case Else
                    sResult = String.Format(_TimeResources(TimeStrings.ResourceIndex.ResultMoreImageProcessed), iCount, oParam.Files.Length)
            End Select

            ' Overwrites the file count that PrepareProgress stored, so after the run Count holds
            ' the number of processed files.
            oParam.Count = iCount

            If (oDlg IsNot Nothing) Then
                ' The dialog is closed before the message box, and oDlg is cleared so that Finally
                ' does not close it again.
                oDlg.ThreadingSave_Close()
                oDlg = Nothing
            End If

            ' Shown from the worker thread after the progress dialog has been closed.
            RenraRia.MessageBox.Message.Show(sResult, _TimeResources(TimeStrings.ResourceIndex.AdjustTime), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.Ok, vbNullString)

        Finally
            ' Finally runs on every exit: early Exit Sub, normal end or exception. The watcher is
            ' resumed and the thumbnails of every file in the list are refreshed, processed or
            ' not.
            If (bIsSuspended = True) Then
                oFileview.ResumeWatcher()
                oFileview.ThreadSaveRefreshThumbnails(oParam.Files)
            End If

            ' Non-null here only when the normal path did not reach its close, for example after
            ' an exception or an early exit.
            If (oDlg IsNot Nothing) Then
                oDlg.ThreadingSave_Close()
            End If
        End Try
    End Sub

#Region "Sub-Klassen"
    ''' <summary>
    ''' Localized text table for this module. The strings are held in a shared array indexed by
    ''' ResourceIndex, built once when the class is first used and replaced through the
    ''' ILocalizationResource members when the language changes.
    ''' </summary>
    Public Class TimeStrings
        Implements Localization.ILocalizationResource

        ''' <summary>
        ''' Member order is the index into every string array. GetLocalResources returns its German
        ''' texts in exactly this order, so a new member needs a text at the same position.
        ''' </summary>
        Public Enum ResourceIndex As Integer
            StringFileChangeTime
            StringDateTimeOriginal
            StringDateTimeDigitized
            StringDateTime

            AdjustRecordTime
            ErrorRelativeUpdateNotPossibleNoExif
            WarningTimeFrom
            ErrorRelativeUpdateNotPossible
            ErrorItemException
            ErrorHeavyItemException
            SentenceAbortProcessFile
            SentenceBackupNotCreated
            SentenceImageNotCorrectlySaveable
            SentenceImageNotSaveable
            SentenceBackupRestores
            SentenceBackupFileNameIs
            SentenceBackupNotRestorable
            WarningAttributesNotTransferable
            WarningBackupNotDeletable
            TimeCorrectionErrorList

            AdjustTime
            ResultNoImagesProcessed
            ResultOneImageProcessed
            ResultMoreImageProcessed
        End Enum

        Public Shared Function GetLocalResources(Language As String, ByRef CultureName As String) As String()
            ' Only the first two letters are compared, so any culture starting with "de", such as
            ' de-AT, selects the German texts.
            Select Case Strings.Left(Language, 2)
                Case "de"
                    ' German
                    CultureName = "de"
                    Return {
                            "Änderungsdatum", ' StringFileChangeTime 
                            "Zeitpunkt der Original Aufnahme", ' StringDateTimeOriginal 
                            "Zeitpunkt der Digitalisierung", ' StringDateTimeDigitized
                            "Aufnahmezeit", ' StringDateTime
                            "Aufnahmezeit einstellen", ' AdjustRecordTime
                            "Relatives Aktualisieren der Aufnahmezeit aufgrund mangelnder Exif-Daten nicht möglich.", ' ErrorRelativeUpdateNotPossibleNoExif
                            "Zeit wird relativ zu {0} verändert.", ' WarningTimeFrom
                            "Relatives Aktualisieren der Aufnahmezeit für {0} nicht möglich.", ' ErrorRelativeUpdateNotPossible 
                            "Fehler bei der Verarbeitung von {0} aufgrund folgender Meldung:{1}{2}", ' ErrorItemException 
                            "Es trat ein kritischer Fehler bei der Verarbeitung von {0} mit folgender Meldung auf:{1}{2}.", ' ErrorHeavyItemException 
                            "Verarbeiten der Datei wird geschliffen.", ' SentenceAbortProcessFile
                            "Backup konnte nicht erzeugt werden.", ' SentenceBackupNotCreated
                            "Das Bild konnte nicht korrekt gespeichert werden.", ' SentenceImageNotCorrectlySaveable
                            "Das Bild konnte nicht gespeichert werden.", ' SentenceImageNotSaveable
                            "Das Backup wird rücksichtlich wieder zurückgesichert.", ' SentenceBackupRestores
                            "Das Backup hat den Namen: {0}", ' SentenceBackupFileNameIs
                            "Rücksichernen des Backups ist nicht möglich.Die Bearbeitung wird abgebrochen", ' SentenceBackupNotRestorable
                            "Die Attribute der Datei {0} konnten nicht übertragen werden.", ' WarningAttributesNotTransferable
                            "Temporäres Backup der Datei {0} konnte nicht gelöscht werden.", ' WarningBackupNotDeletable
                            "Fehlerliste inkorrekte Zeitanpassung", ' TimeCorrectionErrorList
                            "Zeit anpassen", ' AdjustTime
                            "Keine Bilder verarbeitet.", ' ResultNoImagesProcessed
                            "Es wurde eine Datei bearbeitet.", ' ResultOneImageProcessed
                            "Es wurden {0} Dateien von {1} verarbeitet." ' ResultMoreImageProcessed
                    }
                ' For every other language the array holds one empty string per ResourceIndex
                ' member, and CultureName becomes Nothing. Keeping the same length keeps indexing
                ' by ResourceIndex in range.
                Case Else
                    ' English (Default-Language), do not use the suit localization
                    CultureName = vbNullString
                    Return Enumerable.Repeat(String.Empty, System.Enum.GetNames(GetType(ResourceIndex)).Length).ToArray()
            End Select
        End Function

        ''' <summary>
        ''' Member names in declaration order, used as the keys when reading and writing
        ''' localization sections.
        ''' </summary>
        Public Shared Function ResourceNames() As String()
            Return System.Enum.GetNames(GetType(ResourceIndex))
        End Function

        ''' <summary>
        ''' Builds the startup strings. If a language resource base exists and has a section for the
        ''' application culture under _ResourceClassName, values are loaded from that section, with
        ''' the built-in strings for the culture passed along, and that culture is recorded.
        ''' Otherwise the built-in strings are used, and GetLocalResources writes the chosen culture
        ''' name into _CurrentCultureName.
        ''' </summary>
        Private Shared Function CreateResources() As String()
            _LocalizationBase = Localization.LocalizationBase.LanguageResource
            Dim oSection As INI.Section
            Dim culture As String = My.Application.Culture.Name
            If _LocalizationBase IsNot Nothing Then
                oSection = _LocalizationBase.LoadResourceDataSection(culture, _ResourceClassName)
                If (oSection IsNot Nothing) Then
                    _CurrentCultureName = culture
                    Return Localization.LanguageResourceBase.LoadLocalizationFromSection(oSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(culture, Nothing))
                End If
            End If

            Return GetLocalResources(culture, _CurrentCultureName)
        End Function

        Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase
        Private Shared _CurrentCultureName As String
        ''' <summary>
        ''' The section name for lookups in the resource base, also returned by
        ''' GetResourceClassName.
        ''' </summary>
        Private Shared _ResourceClassName As String = "TimeStrings" ' Don't change this line
        ''' <summary>
        ''' Must stay after _ResourceClassName: shared field initializers run in textual order, and
        ''' CreateResources reads that name.
        ''' </summary>
        Private Shared _Resources As String() = CreateResources()

        ''' <summary>
        ''' Default property, so callers write _TimeResources(ResourceIndex.X). The enum value is
        ''' used directly as the array index.
        ''' </summary>
        Default Public ReadOnly Property GetString(index As ResourceIndex) As String
            Get
                Return _Resources(index)
            End Get
        End Property

        Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        ''' <summary>
        ''' Returns the available cultures for which localization is available.
        ''' </summary>
        ''' <returns>An array of localization cultures.</returns>
        Public Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
            ' These are the same two cases GetLocalResources distinguishes.
            Return {"de", ""}
        End Function

        ''' <summary>
        ''' A recorded culture name wins. Otherwise the application culture decides: "de" for any
        ''' culture starting with "de", Nothing for all others.
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName IsNot Nothing Then
                Return _CurrentCultureName
            ElseIf My.Application.Culture.Name.StartsWith("de") = True Then
                Return "de"
            Else
                Return vbNullString
            End If
        End Function

        ''' <summary>
        ''' Keys and values are returned in ResourceIndex order. Values is a clone of the active
        ''' array, so a caller that edits it does not change the strings in use.
        ''' </summary>
        Private Function GetCultureData(Language As String, ByRef Keys() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
            Keys = System.Enum.GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                ' Try again to load localization resources
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                Values = CType(_Resources.Clone(), String())
            End If

            Return True
        End Function

        ''' <summary>
        ''' Starts from the built-in strings for Language and overwrites each entry whose key parses
        ''' as a ResourceIndex name. Keys that do not parse are ignored. Values must have at least
        ''' as many entries as Keys. Example: Keys {"AdjustTime"} with Values {"X"} changes only
        ''' index 20.
        ''' </summary>
        Private Function SetCultureData(Language As String, Keys() As String, Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
            Dim oEnum() As String = System.Enum.GetNames(GetType(ResourceIndex))
            Dim newResources As String() = GetLocalResources(Language, Nothing)
            Dim e As ResourceIndex
            For x As Integer = 0 To Keys.GetUpperBound(0)
                If (System.Enum.TryParse(Of ResourceIndex)(Keys(x), e) = True) Then
                    newResources(e) = Values(x)
                End If
            Next

            ' The new array replaces the active one only after it is complete.
            _CurrentCultureName = Language
            _Resources = newResources

            Return True
        End Function

        ''' <summary>
        ''' If the resource base has a section for Language, the strings are loaded from it, with
        ''' the empty array of GetLocalResources' default case passed along, and Language is
        ''' recorded. Otherwise the built-in strings for Language are used.
        ''' </summary>
        Private Sub SetCurrentCultureName(Language As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
            If _LocalizationBase IsNot Nothing Then
                ' The section is requested twice, once for this test and once for the load.
                If (If(_LocalizationBase.LoadResourceDataSection(Language, GetResourceClassName()), Nothing) IsNot Nothing) Then
                    _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(_LocalizationBase.LoadResourceDataSection(Language, GetResourceClassName()), System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(vbNullString, Nothing))
                    If (_Resources IsNot Nothing) Then
                        _CurrentCultureName = Language
                        Exit Sub
                    End If
                End If
            End If

            ' Through ByRef, GetLocalResources also stores its chosen culture in
            ' _CurrentCultureName: "de" for German, Nothing otherwise.
            _Resources = GetLocalResources(Language, _CurrentCultureName)
        End Sub
    End Class

    ''' <summary>
    ''' Carries one job from the calling thread to the worker. The worker reads all fields and
    ''' writes back Count.
    ''' </summary>
    Public Class EditParam
        Public Files() As File.FileInfo
        Public Parent As Form
        Public ChangeTimeType As ChangeDateTimeTags
        ''' <summary>
        ''' FixTime is used only when RelativeTime is False, and DiffTime only when it is True.
        ''' </summary>
        Public FixTime As Date
        Public DiffTime As TimeSpan
        Public RelativeTime As Boolean = False
        ''' <summary>
        ''' Set to the file count by PrepareProgress, then overwritten with the number of processed
        ''' files at the end of the worker.
        ''' </summary>
        Public Count As Integer

        ''' <summary>
        ''' Optional. When set, its watcher is suspended during the run, and its thumbnails are
        ''' refreshed for all files afterwards.
        ''' </summary>
        Public FileView As Thumbnail.View
    End Class

    ''' <summary>
    ''' Bit flags: 1 selects DateTimeOriginal, 2 selects DateTimeDigitized, 3 selects both. The
    ''' worker tests each bit with And and skips the whole loop for 0.
    ''' </summary>
    <Flags()> Public Enum ChangeDateTimeTags As Integer
        DateTimeOriginal = &H1
        DateTimeDigitized = &H2
    End Enum
#End Region

End Module
End Namespace
