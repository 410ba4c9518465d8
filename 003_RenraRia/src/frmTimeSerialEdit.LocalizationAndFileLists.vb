Imports System.Threading
Imports Metadata.Exif.Editing.DateTimeEditor
Imports Thumbnail
Imports RenraRia.File

Partial Public Class frmTimeSerialEdit
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "#Region Localization"


    ''' <summary>
    ''' Name under which this form's strings are looked up in the language resource data. It is
    ''' returned by GetResourceClassName and passed to LoadResourceDataSection.
    ''' </summary>
    Private Shared _ResourceClassName As String = "frmTimeSerialEdit"

    ''' <summary>
    ''' Indexed string table for the whole form, filled by LoadResources when the class is first
    ''' used and replaced later by SetCultureData or SetCurrentCultureName. Entry 0 is the format
    ''' for the status bar counts. Entries 1 and 2 are the two captions of btnDialogSize, and the
    ''' current caption records which layout ExpertMode last applied.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>Functions to load default local resource-strings</summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef newCultureName As String) As String()
        ' Only the first two letters of the culture name decide. For example, "ru-RU" and "ru"
        ' both give the Russian table and set newCultureName to "ru", while "de-DE" falls to the
        ' English table and sets "en".
        Select Case Strings.Left(cultureName, 2)
            Case "ru"
                newCultureName = "ru"
                ' SetCultureData indexes these tables by the integer value of a ResourceIndex
                ' member, so both tables keep the same length and order.
                Return New String() {
                   "", _
                   "дисков выбрано дисков", _
                   "", _
                   "Настройка интеллектуальной программы подсчета дисков... [2 сек]"}
            Case Else
                newCultureName = "en"
                Return New String() {
                   "", _
                   "Disks selected", _
                   "between", _
                   "Smart disk counting software setup... [2 sec]"}
        End Select
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Member names of ResourceIndex in declaration order. They are the keys read from and written
    ''' to the resource data section.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Tries the shared language resource first. If it has a section for the current application
    ''' culture and this class, the values are read from that section, with the built-in table for
    ''' that culture as defaults. Otherwise the built-in table itself is returned. Because it runs
    ''' from the initializer of _Resources, it also sets _LocalizationBase and _CurrentCultureName.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        ' Kept in a shared field so SetCurrentCultureName can load other cultures from the same
        ' source later.
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource

        Dim SettingsSection As INI.Section
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            SettingsSection = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If SettingsSection IsNot Nothing Then
                ' Recorded before loading, so GetCurrentCultureName reports the culture whose
                ' section was found.
                _CurrentCultureName = cultureName

                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(SettingsSection, _
                        System.Enum.GetNames(GetType(ResourceIndex)), _
                        GetLocalResources(cultureName, Nothing))
            End If
        End If
        ' In this fallback, GetLocalResources writes the short code "ru" or "en" into
        ' _CurrentCultureName through its ByRef parameter.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"ru", ""}
    End Function

    ''' <summary>
    ''' Prefers the culture recorded by the last load. Without one, it derives the culture from the
    ''' application culture: "ru" for any culture starting with "ru", otherwise String.Empty.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("ru") Then Return "ru"
        Return String.Empty
    End Function

    ''' <summary>
    ''' Hands out the names and a copy of the active table, so the caller can edit the values
    ''' without touching _Resources. cultureName is not read. When no table is loaded, the built-in
    ''' table for the current culture is given instead. The result is always True.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef names() As String, ByRef values() As String) _
        As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for cultureName and overwrites only those slots whose name
    ''' parses as a ResourceIndex member. Unknown names are skipped, and slots not supplied keep
    ''' their built-in text. values is read at the positions of names, so it needs at least as many
    ''' entries. The result becomes the active table and cultureName the current culture.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, names() As String, values() As String) As Boolean _
        Implements RenraRia.Localization.ILocalizationResource.SetCultureData

        Dim _Names = [Enum].GetNames(GetType(ResourceIndex))
        Dim _values() As String = GetLocalResources(cultureName, Nothing)
        Dim idx As Integer
        Dim resIndex As ResourceIndex
        For idx = 0 To names.GetUpperBound(0)
            If [Enum].TryParse(names(idx), resIndex) Then
                _values(resIndex) = values(idx)
            End If
        Next

        _CurrentCultureName = cultureName
        _Resources = _values
        Return True
    End Function

    ''' <summary>
    ''' Loads the section for cultureName from the shared language resource. The defaults come from
    ''' the English (Case Else) built-in table whatever cultureName is. The culture is recorded only
    ''' when a table results. Otherwise the built-in table for cultureName is used, and
    ''' GetLocalResources sets the short culture code.
    ''' </summary>
    Private Sub SetCurrentCultureName(cultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim SettingsSection As INI.Section = _
                _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If SettingsSection IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection( _
                    SettingsSection, [Enum].GetNames(GetType(ResourceIndex)), _
                    GetLocalResources(String.Empty, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub


#End Region

#Region "Base forms support"
    '' Base Form

#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Time offset handed to RunTimeEdit in btnOK_Click. It starts as a zero TimeSpan.
    ''' </summary>
    Private _DiffTime As New TimeSpan()
#End Region

#Region "Construction & Destruction"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Closes the two helper windows if they are still open. Each close has its own Try, so a
    ''' failure on the first does not skip the second, and each field is cleared either way.
    ''' </summary>
    Private Sub frmTimeSerialEdit_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If _ViewReference IsNot Nothing AndAlso Not _ViewReference.IsDisposed Then _ViewReference.Close()
        Catch
        Finally
            _ViewReference = Nothing
        End Try
        Try
            If _ViewDestination IsNot Nothing AndAlso Not _ViewDestination.IsDisposed Then _ViewDestination.Close()
        Catch
        Finally
            _ViewDestination = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gets or sets the reference to a File-browser object
    ''' </summary>
    Public Property FileSource As Thumbnail.View
        Get
            Return _FileSource
        End Get
        Set(value As Thumbnail.View)
            ' Binds the thumbnail manager whose events this form handles, then reloads the
            ' destination list from the source's current selection. value is dereferenced at once,
            ' so the property cannot be set to Nothing.
            _FileSource = value
            _ThumbManager = _FileSource.ThumbnailManager
            LoadFileList(lstImageDestination, _FileSource.SelectedFiles(), True)

            ' The reference list is filled only in the expanded layout, which is recognised by the
            ' button caption equal to entry 1.
            If btnDialogSize.Text = _Resources(1) Then
                LoadFileList(lstImageReference, _FileSource.SelectedFiles(), False)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the Form that will be parent of this form
    ''' </summary>
    Public Property FormParent As Form = Nothing

#Region "Show Form"
    ''' <summary>
    ''' Held in a field so every call marshalled from the thumbnail events reuses one delegate to
    ''' UpdateListItem.
    ''' </summary>
    Dim _RunDelegate As UpdateListItemDelegate = AddressOf UpdateListItem
    ''' <summary>
    ''' Shows the modeless form in the proper thread.
    ''' </summary>
    Public Sub SaveShow()
        '' Called from multiple threads so make sure it is cross-threaded enabled.
        If Me.IsHandleCreated Then
            ' Invoke runs Show on the thread that owns the form's handle and blocks the caller
            ' until it returns.
            Me.Invoke(New ShowFormDelegate(AddressOf Me.Show), New Object() {})
        Else
            Try
                Me.Show()
            Catch ex As InvalidOperationException
                '' Eat the Window is not open error because it may be opened any time later.
                While Not Me.IsHandleCreated
                    ' Polls every 10 ms until the handle exists, then shows the form through
                    ' Invoke as above.
                    Thread.Sleep(10)
                    '' Waiting for Window to open and then show.. Sleep 10ms and try again
                End While
                Me.Invoke(New ShowFormDelegate(AddressOf Me.Show), New Object() {})
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Switches between the compact layout (reference group hidden, row 2 at height 0) and the
    ''' expanded layout (row 2 at 50 percent, group visible). The button caption records the current
    ''' state, so a repeated call with the same setting returns early. The form height and minimum
    ''' height change by the group height plus 6 each time; for example, a 200-pixel group makes the
    ''' form 206 pixels shorter or taller. Layout stays suspended during the change and resumes in
    ''' Finally, also after an early exit.
    ''' </summary>
    Public Sub ExpertMode(setting As Boolean)
        Try
            Me.SuspendLayout()
            tlpMaster.SuspendLayout()

            ' The Boolean is compared with 0, so False takes this branch and True takes the
            ' ElseIf.
            If setting = 0 Then
                If btnDialogSize.Text <> _Resources(2) Then

                    btnDialogSize.Text = _Resources(2)

                    Dim RowItem As RowStyle = tlpMaster.RowStyles.Item(2)
                    RowItem.Height = 0
                    RowItem = Nothing

                    grpReference.Visible = False

                    ' The minimum is lowered before the height, because the form height cannot go
                    ' below its minimum.
                    Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height - grpReference.Height - 6)
                    Me.Height = Me.Height - (grpReference.Height + 6)
                Else
                    Exit Sub
                End If
            ElseIf setting = True Then

                If btnDialogSize.Text <> _Resources(1) Then

                    btnDialogSize.Text = _Resources(1)

                    Me.Height = Me.Height + (grpReference.Height + 6)
                    Me.MinimumSize = New Size(Me.MinimumSize.Width, Me.MinimumSize.Height + grpReference.Height + 6)

                    Dim RowItem As RowStyle = tlpMaster.RowStyles.Item(2)
                    RowItem.Height = 50
                    RowItem.SizeType = SizeType.Percent
                    RowItem = Nothing

                    grpReference.Visible = True

                Else
                    Exit Sub
                End If
            End If

        Finally

            tlpMaster.ResumeLayout()
            Me.ResumeLayout()


        End Try
    End Sub

#End Region

#Region "File Info Manager"

    ''' <summary>
    ''' Raised on the manager's thread when full info for one picture is ready. GUID is the Date
    ''' stamp of a load job, and each list keeps its current job in Tag. Only a list whose job
    ''' carries this stamp is updated, so results from a job replaced by a newer LoadFileList are
    ''' dropped. The update goes through Invoke when the form has a handle, and any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub _ThumbManager_PictureInfoReady(Picture As Thumbnail.PictureInfo, ThumbnailIndex As Integer, GUID As Date) Handles _ThumbManager.PictureInfoReady

        Try

            If (TryCast(lstImageReference.Tag, Thumbnail.BasicInfoThreadingStructure) IsNot Nothing AndAlso
                DirectCast(lstImageReference.Tag, Thumbnail.BasicInfoThreadingStructure).GUID = GUID) Then

                If Me.IsHandleCreated Then
                    Me.Invoke(_RunDelegate, {lstImageReference, ThumbnailIndex, Picture})
                Else
                    UpdateListItem(lstImageReference, ThumbnailIndex, Picture)

                End If
            End If

            If (TryCast(lstImageDestination.Tag, Thumbnail.BasicInfoThreadingStructure) IsNot Nothing AndAlso
                DirectCast(lstImageDestination.Tag, Thumbnail.BasicInfoThreadingStructure).GUID = GUID) Then

                If Me.IsHandleCreated Then
                    Me.Invoke(_RunDelegate, {lstImageDestination, ThumbnailIndex, Picture})
                Else
                    UpdateListItem(lstImageDestination, ThumbnailIndex, Picture)

                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Routes preliminary info the same way as PictureInfoReady. After the matching list item is
    ''' updated, the file goes back to the manager through ApplyPictureInfo under the same job stamp
    ''' and index.
    ''' </summary>
    Private Sub _ThumbManager_PictureInfoTemporaryReady(Picture As Thumbnail.PictureInfo, ThumbnailIndex As Integer, GUID As Date) Handles _ThumbManager.PictureInfoTemporaryReady

        Try

            If (TryCast(lstImageReference.Tag, Thumbnail.BasicInfoThreadingStructure) IsNot Nothing AndAlso
                DirectCast(lstImageReference.Tag, Thumbnail.BasicInfoThreadingStructure).GUID = GUID) Then

                If Me.IsHandleCreated Then
                    Me.Invoke(_RunDelegate, {lstImageReference, ThumbnailIndex, Picture})
                Else
                    UpdateListItem(lstImageReference, ThumbnailIndex, Picture)

                End If

                _ThumbManager.ApplyPictureInfo(Picture.FileInfo, ThumbnailIndex, GUID, False)
            End If

            If (TryCast(lstImageDestination.Tag, Thumbnail.BasicInfoThreadingStructure) IsNot Nothing AndAlso
                DirectCast(lstImageDestination.Tag, Thumbnail.BasicInfoThreadingStructure).GUID = GUID) Then

                If Me.IsHandleCreated Then
                    Me.Invoke(_RunDelegate, {lstImageDestination, ThumbnailIndex, Picture})
                Else
                    UpdateListItem(lstImageDestination, ThumbnailIndex, Picture)

                End If

                _ThumbManager.ApplyPictureInfo(Picture.FileInfo, ThumbnailIndex, GUID, False)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A list without a job, with a job of another stamp, or without a handle is left alone.
    ''' </summary>
    Private Sub _ThumbManager_PictureBasicReady(GUID As Date) Handles _ThumbManager.PictureBasicReady
        ' Die Grundinformationen aller Bilder des Auftrags liegen vor: die Liste, zu der er gehört, neu zeichnen
        For Each lstImage As VelmeLix In New VelmeLix() {lstImageReference, lstImageDestination}
            Dim Job As Thumbnail.BasicInfoThreadingStructure = TryCast(lstImage.Tag, Thumbnail.BasicInfoThreadingStructure)
            If Job Is Nothing OrElse Job.GUID <> GUID Then Continue For
            If lstImage.IsHandleCreated Then lstImage.Invoke(New RefreshDelegate(AddressOf lstImage.Refresh))
        Next
    End Sub

    ''' <summary>
    ''' Füllt die Bildliste mit den Dateien und lässt den Bildverwalter ihre Grundinformationen in
    ''' einem eigenen Thread lesen; die Liste merkt sich den Auftrag im Tag. Destination: die Liste
    ''' der zu korrigierenden Bilder (sonst die der Referenzbilder).
    ''' </summary>
    Private Sub LoadFileList(lstImage As VelmeLix, Files() As RenraRia.File.FileInfo, Destination As Boolean)
        ' The job stamp is the current time. Both the items and the list's Tag carry it, so later
        ' events can be matched to this load.
        Dim Job As New Thumbnail.BasicInfoThreadingStructure(Files, DateTime.Now)
        ' BeginUpdate keeps the list from redrawing for every added item. EndUpdate sits in
        ' Finally, so drawing resumes even if adding an item fails.
        lstImage.BeginUpdate()
        Try
            lstImage.Items.Clear()
            For Each File As RenraRia.File.FileInfo In Files
                lstImage.Items.Add(New ReferenceListItem With {.File = File, .GUID = Job.GUID, .ThumbManager = _ThumbManager, .Value = File.DisplayName})
            Next
        Finally
            lstImage.EndUpdate()
        End Try
        ' Tag is set after the items exist and before the worker starts, so events of this job
        ' find both. Replacing the Tag also makes events of the list's previous job be ignored.
        lstImage.Tag = Job
        ' Basic info is read on a new background thread, and the results come back through the
        ' manager's events.
        Dim Worker As New Thread(AddressOf _ThumbManager.BasicPictureInfo)
        Worker.Start(Job)
    End Sub

    ''' <summary>
    ''' An event may pass -1 as the index. In that case the item is found by reference equality
    ''' between its File and the picture's FileInfo. An item at a given index is changed only if it
    ''' still holds that same FileInfo object. On a match, the caption becomes the file name from
    ''' the picture's database info, the picture is stored on the item, and only that item's
    ''' rectangle is repainted.
    ''' </summary>
    Private Sub UpdateListItem(lstImage As VelmeLix, tIndex As Integer, Picture As Thumbnail.PictureInfo)
        If tIndex = -1 Then
            Dim Entry As ReferenceListItem
            For index = 0 To lstImage.Items.Count - 1
                Entry = DirectCast(lstImage.Items(index), ReferenceListItem)

                If Entry.File Is Picture.FileInfo Then
                    tIndex = index
                    Exit For
                End If

                Entry = Nothing
            Next
        End If
        If tIndex <> -1 Then
            ' Bounds check, because a reload may have shortened the list since the event was
            ' raised.
            If tIndex <= lstImage.Items.Count - 1 Then
                Dim Thumb As ReferenceListItem = DirectCast(lstImage.Items(tIndex), ReferenceListItem)

                If Thumb.File Is Picture.FileInfo Then
                    Thumb.Value = Picture.DBInfo.FileName
                    Thumb.FileInfo = Picture

                    Try

                        If lstImage.IsHandleCreated Then
                            lstImage.Invalidate(lstImage.GetItemRectangle(tIndex))
                            ' Update paints the invalidated rectangle at once instead of waiting
                            ' for the message loop.
                            lstImage.Update()
                        End If
                    Catch ex As InvalidOperationException
                        '' Eat the Window is not open error because it may be opened any time later.

                    End Try
                End If
                Thumb = Nothing
            End If
        End If

    End Sub

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Re-reads the source browser's current selection into the reference list. The status bar text
    ''' is formatted from entry 0 with the arguments 0 and the item count.
    ''' </summary>
    Private Sub btnUpdateImageSelectionReference_Click(sender As Object, e As EventArgs) Handles btnUpdateImageSelectionReference.Click
        LoadFileList(lstImageReference, _FileSource.SelectedFiles(), False)
        staStatusReference.Text = String.Format(_Resources(0), 0, lstImageReference.Items.Count)
    End Sub

    ''' <summary>
    ''' Same as the reference button, for the list of images to change.
    ''' </summary>
    Private Sub btnUpdateImageSelectionDestination_Click(sender As Object, e As EventArgs) Handles btnUpdateImageSelectionDestination.Click
        LoadFileList(lstImageDestination, _FileSource.SelectedFiles(), True)
        staStatusDestination.Text = String.Format(_Resources(0), 0, lstImageDestination.Items.Count)
    End Sub

    ''' <summary>
    ''' Collects each destination item's FileInfo in list order, builds the tag set from the two
    ''' check boxes, and hands both to RunTimeEdit with the chosen date, _DiffTime, the
    ''' relative-write option and the source browser. The form then closes with OK. With an empty
    ''' list, Files has an upper bound of -1 and no entries.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim Files(lstImageDestination.Items.Count - 1) As FileInfo

        For idx = 0 To lstImageDestination.Items.Count - 1
            Files(idx) = DirectCast(lstImageDestination.Items(idx), ReferenceListItem).File
        Next

        ' Starts at the enum's zero value, and each checked box ORs in its flag. With both boxes
        ' checked, the set is DateTimeOriginal Or DateTimeDigitized; with neither checked, it
        ' stays zero.
        Dim TimeTags As RenraRia.Dialog.Routinen.TimeBasics.TimeEdit.ChangeDateTimeTags

        If chkDateTimeOriginalSet.Checked Then
            TimeTags = RenraRia.Dialog.Routinen.TimeBasics.TimeEdit.ChangeDateTimeTags.DateTimeOriginal
        End If
        If chkDateTimeDigitizedSet.Checked Then
            TimeTags = TimeTags Or RenraRia.Dialog.Routinen.TimeBasics.TimeEdit.ChangeDateTimeTags.DateTimeDigitized
        End If

        RenraRia.Dialog.Routinen.TimeBasics.TimeEdit.RunTimeEdit(Me.FormParent, Files, TimeTags, _
                             dtpNewExifDateTimeOriginal.Value, _DiffTime, chkWriteRelativ.Checked, _FileSource)


        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

End Class
