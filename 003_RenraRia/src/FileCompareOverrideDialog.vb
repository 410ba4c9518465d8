' Shows a dialog that lists the files whose copy target already exists, one owner-drawn row per
' conflict with the source on the left and the existing destination on the right, and writes the
' user's choices back into the FileActionList it was given. The constructor stores the list, saves
' the designer texts as templates in InitForm, then fills the ListBox in InitList; toggling the
' ignore-equal checkbox runs InitList again. Each row is a FileInfoListEqualItem that paints
' itself, hit-tests mouse events the form forwards in row-relative coordinates, toggles its
' CopyAction bits and reports back through CheckAction, which sets the two header checkboxes.
' Thumbnail events are matched to rows by FileInfo object identity. On Continue, CalcList maps
' each row's bits to a DoAction and searches for a free destination name when both files are kept.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Globalization
Imports System.Drawing.Imaging
Imports RenraRia
Imports RenraRia.File

''' <summary>
''' OwnerDraw Listbox.
''' </summary>
Public Class FileCompareOverrideDialog
    Inherits Windows.Forms.Form
    Implements Localization.ILocalizationResource

#Region "ResourceIDs"
    ''' <summary>
    ''' Resource-IDs / LanguageResource Index.
    ''' </summary>
    Enum ResourceIndex

        ''' <summary>
        ''' Single member at position 0; GetNames on this enum supplies the key names for INI lookup
        ''' and SetCultureData, and its order indexes the resource string arrays.
        ''' </summary>
        DateAndSizeAreIdentical

    End Enum
#End Region 'ResourceIDs

    ''' <summary>
    ''' Zu benutzende FileInfo Liste.
    ''' </summary>
    Protected _List As FileSystemInfo.FileActionList

    ''' <summary>
    ''' Titel-Format-Text für dieses Problem.
    ''' </summary>
    Protected _FormatTitle As String
    ''' <summary>
    ''' Auswahlbox-Text Format für dieses Problem.
    ''' </summary>
    Protected _FormatCheckEqualFiles As String
    ''' <summary>
    ''' Haupttext für Verzeichnis der Herkunftsdateien aus InitForm.
    ''' </summary>
    Protected _TextSaveSourceDir As String
    ''' <summary>
    ''' Haupttext für Verzeichnis der Zieldateien aus InitForm.
    ''' </summary>
    Protected _TextSaveDestDir As String
    ''' <summary>
    ''' Anzeigen des Formular-Hinweistextes wenn die Liste leer ist.
    ''' </summary>
    Protected _UseNoteText As Boolean = True

    ''' <summary>
    ''' Wird angezeigt wenn die Liste leer ist (Destruktion des Arbeitsbereiches für die FileInfoListEqualItems).
    ''' </summary>
    Protected _ListBoxLabel As Label = Nothing

    ''' <summary>
    ''' Name der Thumbnail-Manager-Instanz dieses Dialogs.
    ''' </summary>
    Private Const ApplicationID As String = NameOf(FileCompareOverrideDialog)

    ''' <summary>
    ''' Created by the field initializer, so it exists before the constructor body calls InitList
    ''' and requests thumbnails; its two ready events are handled by
    ''' _ThumbManager_PictureInfoTemporaryReady.
    ''' </summary>
    Protected WithEvents _ThumbManager As Thumbnail.Manager = Thumbnail.Manager.CreateInstance(Me, False, ApplicationID, Nothing)

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    ''' <param name="List">Liste.</param>
    Public Sub New(List As FileSystemInfo.FileActionList)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _List = List
        ' InitForm must run before InitList, because InitList overwrites the title and checkbox
        ' text with formatted counts; without the saved templates, later runs of InitList would
        ' find no placeholder left to fill.
        InitForm()
        InitList()

    End Sub


#Region "Language-Resource"
    ''' <summary>
    ''' Language-Resource init status.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

    ''' <summary>
    ''' Current culture-name of default language resource.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Must stay above _Resources: shared initializers run in text order and InitResource reads
    ''' this name, so placed below it the name would still be Nothing.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = GetType(FileCompareOverrideDialog).FullName
    ''' <summary>
    ''' Filled once when the type is first used and replaced by SetCultureData and
    ''' SetCurrentCultureName; being shared, it serves every dialog instance.
    ''' </summary>
    Private Shared _Resources As String() = InitResource()

    ''' <summary>
    ''' Returns all localization base function.
    ''' </summary>
    ''' <param name="RequestedCultureName">String or null.</param>
    ''' <param name="ResolvedCultureName">String or null.</param>
    ''' <returns></returns>
    Public Shared Function GetLocalResources(
                           ByVal RequestedCultureName As String,
                           ByRef ResolvedCultureName As String) As String()
        ' Init resource codes.
        Select Case Strings.Left(RequestedCultureName, 2)
            ' Only the first two letters of the request are compared with the current culture's
            ' two-letter name; with current culture de-DE, the requests de and de-AT both match
            ' and en-US falls to Case Else. For a Nothing request Strings.Left returns an empty
            ' string, which never matches a non-empty name.
            Case CultureInfo.CurrentCulture.TwoLetterISOLanguageName
                ' Built-in strings in ResourceIndex order; a new enum member needs its string
                ' added at the same position.
                Dim resValue As String() = New String() {
                    My.Resources.strDATE_AND_SIZE_ARE_IDENTICAL}

                ' Reports the short name, so a de-AT request resolves to de.
                ResolvedCultureName = CultureInfo.CurrentCulture.TwoLetterISOLanguageName
                Return resValue
            Case Else
                ' Other cultures get an empty resolved name and one empty string, the same length
                ' as ResourceIndex, so lookups by index still succeed.
                ResolvedCultureName = String.Empty
                Return New String() {String.Empty}
        End Select
    End Function
    ''' <summary>
    ''' Returns all resource-names.
    ''' </summary>
    ''' <returns>String array.</returns>
    Public Shared Function ResourceNames() As String()
        ' Design time resources.
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function
    ''' <summary>
    ''' Initialize default resources.
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function InitResource() As String()
        ' May be Nothing; the checks below then fall through to the built-in strings.
        _LocalizationBase = Localization.LocalizationBase.LanguageResource

        ' Can be a full name such as de-DE; GetLocalResources compares only its first two letters.
        Dim uiCulture As String = My.Application.Culture.Name
        Dim Section As INI.Section

        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(uiCulture, _ResourceClassName)

            If Section IsNot Nothing Then
                _CurrentCultureName = uiCulture
                ' Entries are read by their ResourceIndex names, with the built-in strings for
                ' this culture as defaults for missing keys.
                Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(uiCulture, Nothing))
            End If

        End If

        ' The shared field is passed ByRef, so _CurrentCultureName receives the resolved
        ' two-letter name or an empty string.
        Return GetLocalResources(uiCulture, _CurrentCultureName)

    End Function
    ''' <summary>
    ''' For IResource.GetResourceClassName().
    ''' </summary>
    ''' <returns></returns>
    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
        ' The full type name is the key under which this dialog's strings are stored in the
        ' language resource.
        Return _ResourceClassName
    End Function
    ''' <summary>
    ''' Gibt die Namen der Cultures zurück, für die Sprachressourcen bereitstehen.
    ''' </summary>
    ''' <returns>Ein schreibgeschütztes Array von Strings, die die Namen der unterstützen Cultures enthalten.</returns>
    Public Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
        ' The two names match the two branches of GetLocalResources: the current two-letter name
        ' and the empty fallback.
        Return New String() {CultureInfo.CurrentCulture.TwoLetterISOLanguageName, String.Empty}
    End Function
    ''' <summary>
    ''' Gibt den Namen der aktuellen Cultures zurück.
    ''' </summary>
    ''' <returns>Ein String, der den Namen der aktuellen Cultures enthält.</returns>
    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
        ' Before a culture is set, the name is derived: the current two-letter name if the
        ' application culture starts with it, else an empty string; e.g. application culture de-DE
        ' with a German current culture gives de.
        Return If(_CurrentCultureName Is Nothing, If(My.Application.Culture.Name.StartsWith(CultureInfo.CurrentCulture.TwoLetterISOLanguageName), CultureInfo.CurrentCulture.TwoLetterISOLanguageName, String.Empty), _CurrentCultureName)
    End Function
    ''' <summary>
    ''' Ruft die Daten für die angegebene Culture ab.
    ''' </summary>
    ''' <param name="Culture">Name der Cultures, für die die Daten abgerufen werden sollen.</param>
    ''' <param name="Lines">The lines do not contain the return-code.</param>
    ''' <param name="Values">Wenn diese Methode zurückgegeben wird, enthält sie die Namen aller Felder in der Cultures.</param>
    ''' <returns>true, wenn die Daten verfügbar sind, andernfalls false.</returns>
    Private Function GetCultureData(Culture As String, ByRef Lines() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
        Lines = [Enum].GetNames(GetType(ResourceIndex))
        ' Hands out a copy of the cache so the caller's edits don't change _Resources; only when
        ' the cache is Nothing are built-in strings produced.
        Values = If(_Resources Is Nothing, GetLocalResources(GetCurrentCultureName, Nothing), CType(_Resources.Clone, String()))
        Return True
    End Function
    ''' <summary>
    ''' Legt die Daten für die angegebene Culture fest.
    ''' </summary>
    ''' <param name="Culture">Name der Cultures, für die das Feld festgelegt werden soll.</param>
    ''' <param name="Lines">The lines do not contain the return-code.</param>
    ''' <param name="Values">Enthält die Namen aller Felder in der Cultures.</param>
    ''' <returns>true, wenn der Aufruf erfolgreich ist, andernfalls false.</returns>
    Private Function SetCultureData(Culture As String, Lines() As String, Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
        ' Init resource codes. Not need global.
        Dim mainVals As Array = [Enum].GetNames(GetType(ResourceIndex))
        ' Starts from the built-in strings for the target culture, so any key missing from Lines
        ' keeps its default.
        Dim newMainVals As String() = GetLocalResources(Culture, Nothing)
        ' Find local resource Idx.
        For n As Integer = 0 To Lines.GetUpperBound(0)

            ' Lines and Values are paired by position, so Values needs at least as many entries as
            ' Lines. Enum.TryParse maps a name such as DateAndSizeAreIdentical to index 0 and also
            ' accepts numeric text; unknown names are skipped.
            Dim resIdx As ResourceIndex

            ' Prüfe ob der Name Bestandteil der Resource ist.
            If [Enum].TryParse(Lines(n), resIdx) Then

                ' Set resource.
                newMainVals(resIdx) = Values(n)

            End If

        Next

        ' Both fields are shared, so the change applies to all instances; an open dialog's
        ' _EmptyListBoxText keeps the text read at its creation.
        _CurrentCultureName = Culture
        _Resources = newMainVals
        Return True
    End Function
    ''' <summary>
    ''' Legt die native Cultures fest.
    ''' </summary>
    ''' <param name="Culture">String.</param>
    Private Sub SetCurrentCultureName(Culture As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section

        ' Without a language resource or section, the last assignment takes built-in strings and
        ' writes the resolved name into _CurrentCultureName through the ByRef argument.
        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName)

            ' The defaults passed to the section reader come from an empty culture name, which
            ' never matches, so keys absent from the section become empty strings instead of
            ' built-in text.
            If Section IsNot Nothing Then
                ' set temp. resources
                _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(String.Empty, Nothing))
                ' Only a returned array makes the switch; a Nothing result falls through to the
                ' built-in strings.
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = Culture
                    Exit Sub
                End If
            End If

        End If

        ' set temp. resources
        _Resources = GetLocalResources(Culture, _CurrentCultureName)

    End Sub
#End Region 'LanguageResource

    ''' <summary>
    ''' Benutzerdefinierter Hinweistext wenn die Liste leer ist.
    ''' </summary>
    Protected _EmptyListBoxText As String = _Resources(ResourceIndex.DateAndSizeAreIdentical)

    ''' <summary>
    ''' Rückmeldung der Listeneinträge bei Änderung der Auswahl.
    ''' </summary>
    Private _CheckChanged As Action(Of FileInfoListEqualItem.CopyAction, Integer) = AddressOf CheckAction

    ''' <summary>
    ''' Benutzerdefinierter Hinweistext wenn die Liste leer ist.
    ''' </summary>
    ''' <value>Text als String.</value>
    ''' <returns>Text als String.</returns>
    <DefaultValue(GetType(String), Nothing), Localizable(True), Category("Appearance"), Description("Es wird dieser Text in die Listbox angezeigt, wenn die Listbox leer ist.")>
    Public Property EmptyListBoxText As String
        Get
            Return _EmptyListBoxText
        End Get
        Set(Value As String)
            ' Null and empty both turn the note off and any other value turns it on, so
            ' _UseNoteText follows the last assigned text.
            If String.IsNullOrEmpty(Value) Then
                ' Do not show note text.
                _UseNoteText = False
            Else
                ' Zeige Note-Text an.
                _UseNoteText = True
            End If
            _EmptyListBoxText = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Continue.
    ''' </summary>
    Private Sub btnCONTINUE_Click(sender As Object, e As EventArgs) Handles btnCONTINUE.Click
        ' DialogResult is set and CalcList runs before Close, so when ShowDialog returns OK the
        ' caller's FileActionList already holds the final actions.
        Me.DialogResult = DialogResult.OK
        CalcList()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel.
    ''' </summary>
    Private Sub btnCANCEL_Click(sender As Object, e As EventArgs) Handles btnCANCEL.Click
        ' Cancel leaves _List unchanged, since only Continue calls CalcList.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Ignore equal files clicked.
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub chkIgnoreFilesWithEqualSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIgnoreFilesWithEqualSize.CheckedChanged
        ' Rebuilds every row, so equal files are hidden or shown again; earlier row choices are
        ' lost because new items start at None.
        InitList()
    End Sub

    ''' <summary>
    ''' OwnerDraw ListBox-Zeichnung.
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="e">DrawItemEventArgs.</param>
    Private Sub lstFiles_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles lstFiles.DrawItem

        ' DrawItem..
        If e.Index <> -1 Then
            ' Index -1 comes with an empty list; otherwise the row paints itself, which also
            ' stores the check-box rectangles HitTest uses.
            DirectCast(lstFiles.Items(e.Index), FileInfoListEqualItem).OnPaint(DirectCast(sender, ListBox), e)
        End If

    End Sub

    ''' <summary>
    ''' Forwards the click to the row under the pointer in row-relative coordinates, matching how
    ''' the row stores its rectangles. Example: row at (0, 208) and a click at (10, 215) become (10,
    ''' 7), inside the 13 by 13 source check box at (4, 7).
    ''' </summary>
    Private Sub lstFiles_MouseClick(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseClick
        Dim pBrowseCtrl As ListBox = DirectCast(sender, ListBox)

        Dim old_Index As Integer = pBrowseCtrl.IndexFromPoint(e.Location)
        ' Points below the last row give -1 and are ignored.
        If old_Index = -1 Then Return
        Dim r As Rectangle = pBrowseCtrl.GetItemRectangle(old_Index)

        Dim ctrl As FileInfoListEqualItem = DirectCast(pBrowseCtrl.Items(old_Index), FileInfoListEqualItem)
        ' Button, click count and wheel delta pass unchanged; only X and Y are shifted.
        ctrl.OnMouseClick(DirectCast(sender, ListBox), New MouseEventArgs(e.Button, e.Clicks, e.X - r.X, e.Y - r.Y, e.Delta))
        ctrl = Nothing

        pBrowseCtrl = Nothing

    End Sub

    ''' <summary>
    ''' Same translation as the click handler; the row uses it to draw the pressed overlay on the
    ''' check box hit.
    ''' </summary>
    Private Sub lstFiles_MouseDown(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseDown
        Dim pBrowseCtrl As ListBox = DirectCast(sender, ListBox)

        Dim old_Index As Integer = pBrowseCtrl.IndexFromPoint(e.Location)
        If old_Index = -1 Then Return
        Dim r As Rectangle = pBrowseCtrl.GetItemRectangle(old_Index)

        Dim ctrl As FileInfoListEqualItem = DirectCast(pBrowseCtrl.Items(old_Index), FileInfoListEqualItem)
        ctrl.OnMouseDown(DirectCast(sender, ListBox), New MouseEventArgs(e.Button, e.Clicks, e.X - r.X, e.Y - r.Y, e.Delta))
        ctrl = Nothing

        pBrowseCtrl = Nothing

    End Sub

    ''' <summary>
    ''' Entering, hovering and leaving each repaint the whole list at once with Invalidate followed
    ''' by Update.
    ''' </summary>
    Private Sub lstFiles_MouseEnter(sender As Object, e As EventArgs) Handles lstFiles.MouseEnter
        Dim e1 As ListBox = DirectCast(sender, ListBox)

        e1.Invalidate()
        e1.Update()
        e1 = Nothing
    End Sub

    Private Sub lstFiles_MouseHover(sender As Object, e As EventArgs) Handles lstFiles.MouseHover
        Dim e1 As ListBox = DirectCast(sender, ListBox)

        e1.Invalidate()
        e1.Update()
        e1 = Nothing
    End Sub

    Private Sub lstFiles_MouseLeave(sender As Object, e As EventArgs) Handles lstFiles.MouseLeave
        Dim e1 As ListBox = DirectCast(sender, ListBox)

        e1.Invalidate()
        e1.Update()
        e1 = Nothing
    End Sub

    ''' <summary>
    ''' The row clears its pressed state and repaints the affected check box.
    ''' </summary>
    Private Sub lstFiles_MouseUp(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseUp
        Dim pBrowseCtrl As ListBox = DirectCast(sender, ListBox)

        Dim old_Index As Integer = pBrowseCtrl.IndexFromPoint(e.Location)
        If old_Index = -1 Then Return
        Dim r As Rectangle = pBrowseCtrl.GetItemRectangle(old_Index)

        Dim ctrl As FileInfoListEqualItem = DirectCast(pBrowseCtrl.Items(old_Index), FileInfoListEqualItem)
        ctrl.OnMouseUp(DirectCast(sender, ListBox), New MouseEventArgs(e.Button, e.Clicks, e.X - r.X, e.Y - r.Y, e.Delta))
        ctrl = Nothing

        pBrowseCtrl = Nothing

    End Sub

    ''' <summary>
    ''' Scrolling moves the rows, so the list is repainted immediately.
    ''' </summary>
    Private Sub lstFiles_MouseWheel(sender As Object, e As MouseEventArgs) Handles lstFiles.MouseWheel
        Dim control As ListBox = DirectCast(sender, ListBox)
        control.Invalidate()
        control.Update()
        control = Nothing
    End Sub

    ''' <summary>
    ''' Initialisiert das Formular.
    ''' </summary>
    Private Sub InitForm()

        ' Get form format text.
        _FormatTitle = Text
        ' The title and this checkbox text are later used as String.Format templates with a count;
        ' the two directory texts are shown when rows come from several directories.
        _FormatCheckEqualFiles = chkIgnoreFilesWithEqualSize.Text
        _TextSaveSourceDir = staSourceDir.Text
        _TextSaveDestDir = staDestDir.Text

    End Sub

    ''' <summary>
    ''' Ändert die Liste nach den Einstellungen des Dialogs.
    ''' </summary>
    Private Sub CalcList()
        ' When equal files are hidden, each Exists entry with equal length and LastWriteTime
        ' becomes Ignore here; these entries have no row, so the loop below can't reach them.
        If chkIgnoreFilesWithEqualSize.Checked = True Then
            For n = 0 To _List.Action.GetUpperBound(0)
                If _List.Action(n) = FileSystemInfo.FileActionList.DoAction.Exists Then
                    Dim oldFile As FileInfo = _List.Source(n)
                    Dim newFile As FileInfo = _List.Destination(n)
                    ' Date.Compare returns 0 only for identical ticks, so the timestamps must
                    ' match exactly.
                    If oldFile.Length = newFile.Length AndAlso
                       Date.Compare(oldFile.LastWriteTime, newFile.LastWriteTime) = 0 Then
                        _List.Action(n) = FileSystemInfo.FileActionList.DoAction.Ignore
                    End If
                End If
            Next
        End If

        ' Each row writes to _List.Action at the index it was created with, its position in _List
        ' rather than in the ListBox.
        For Each i As FileInfoListEqualItem In lstFiles.Items

            ' Should never be...
            If i Is Nothing Then Continue For

            ' None and Dest keep the existing file (Ignore), Source overwrites it (Override), Both
            ' copies under a new destination name (Run).
            Select Case i.Action

                Case FileInfoListEqualItem.CopyAction.None
                    ' Keine Aktion ist die selbe
                    ' wie wenn keines der Felder gesetzt ist.
                    _List.Action(i.Index) = FileSystemInfo.FileActionList.DoAction.Ignore

                Case FileInfoListEqualItem.CopyAction.Source

                    _List.Action(i.Index) = FileSystemInfo.FileActionList.DoAction.Override

                Case FileInfoListEqualItem.CopyAction.Dest

                    _List.Action(i.Index) = FileSystemInfo.FileActionList.DoAction.Ignore

                Case FileInfoListEqualItem.CopyAction.Both

                    ' Beide behalten: Zieldatei erhält einen freien Namen.
                    _List.Action(i.Index) = FileSystemInfo.FileActionList.DoAction.Run
                    ' Candidate names are tried on the result of Clone; only the final full name
                    ' is applied to the row's destination.
                    Dim newDest As FileInfo = i.Destination.Clone(Nothing)
                    ' Taken once, so each candidate is built from the original name, not from a
                    ' previous candidate.
                    Dim baseName As String = System.IO.Path.GetFileNameWithoutExtension(i.Destination.DisplayName)
                    Dim extension As String = i.Destination.Extension
                    ' Starts at 2 and only grows across both inner loops, so no number is tried
                    ' twice.
                    Dim counter As Integer = 2
                    Dim foundIdx As Integer = -1
                    Dim renamed As Boolean

                    ' Repeats until a name is free on disk and in _List.Destination: the first
                    ' inner loop steps past existing files, the second past list entries, and
                    ' after a list rename the disk is checked again. Example: base a and counter 2
                    ' give a, ")", 2, "(" and the extension; if that file exists, 3 follows.
                    Do
                        Do While newDest.Exists()
                            newDest.DisplayName = baseName & ")" & CStr(counter) & "(" & extension
                            ' Refresh follows each rename so the next Exists check concerns the
                            ' new name.
                            newDest.Refresh()
                            counter += 1
                        Loop

                        renamed = False
                        Do
                            ' FindIndex returns -1 without a match; the test uses Is, so only the
                            ' identical object counts.
                            foundIdx = Array.FindIndex(_List.Destination, Function(f As FileInfo) f Is newDest)
                            If foundIdx = -1 Then Exit Do
                            renamed = True
                            newDest.DisplayName = baseName & ")" & CStr(counter) & "(" & extension
                            counter += 1
                        Loop

                        ' Leaves once the list check renamed nothing, since the name was then last
                        ' checked against the disk.
                        If Not renamed Then Exit Do
                        newDest.Refresh()
                    Loop

                    ' InitList gave the row the same object stored in _List.Destination at
                    ' i.Index, so that entry receives the chosen full name.
                    i.Destination.UpdateFileName(newDest.FullName)

            End Select
        Next

    End Sub

    ' Initialisiert und überschreibt die Liste.
    ''' <summary>
    ''' Initialisiert die Liste und topic-text.
    ''' </summary>
    Private Shadows Sub InitList()
        Try
            ' An empty or missing list clears the ListBox and exits; the outer Finally still runs
            ' and shows the empty-list label.
            If _List Is Nothing OrElse _List.Action Is Nothing OrElse _List.Action.Length = 0 Then
                lstFiles.Items.Clear()
                Exit Sub
            End If

            Try
                ' Suppresses redrawing while rows are added; the inner Finally ensures EndUpdate
                ' even if a step throws.
                lstFiles.BeginUpdate()

                lstFiles.Items.Clear()

                Dim chk As Boolean = chkIgnoreFilesWithEqualSize.Checked
                Dim countFiles As Integer
                Dim countEqual As Integer
                Dim sourceDir, destDir As String
                Dim oldFile, newFile As FileInfo
                Dim difSource, difDest As Boolean
                Dim stamp As DateTime

                ' Entry 0 sets the reference directories even when it isn't Exists, so Source(0)
                ' and Destination(0) must be present.
                sourceDir = _List.Source(0).Directory.DisplayName
                destDir = _List.Destination(0).Directory.DisplayName
                difDest = False
                difSource = False
                ' One timestamp is shared by every thumbnail request of this pass.
                stamp = Now

                For n = 0 To _List.Action.GetUpperBound(0)
                    ' Only Exists entries are counted and shown; all others are skipped.
                    If _List.Action(n) = FileSystemInfo.FileActionList.DoAction.Exists Then
                        ' Reset the listitem for calculations.
                        countFiles += 1

                        oldFile = _List.Source(n)
                        newFile = _List.Destination(n)

                        ' Once any directory differs from the reference, the flag stays set and
                        ' the label shows the saved generic text.
                        If Not difSource AndAlso Not sourceDir.Equals(oldFile.Directory.DisplayName) Then
                            difSource = True
                        End If
                        If Not difDest AndAlso Not destDir.Equals(newFile.Directory.DisplayName) Then
                            difDest = True
                        End If

                        ' Equal entries are counted even when hidden, so the checkbox shows how
                        ' many would be hidden, and countFiles includes them too.
                        If oldFile.Length = newFile.Length AndAlso
                           Date.Compare(oldFile.LastWriteTime, newFile.LastWriteTime) = 0 Then
                            countEqual += 1
                            If chk Then
                                Continue For
                            End If
                        End If

                        ' The row gets its _List index n for CalcList and the shared _CheckChanged
                        ' callback.
                        lstFiles.Items.Add(New FileInfoListEqualItem(oldFile, newFile, n, _CheckChanged))
                        ' Refresh thumbnail.
                        _ThumbManager.BasicPictureInfo(oldFile, n, stamp)
                        ' The ready events find rows by object identity, so passing the same
                        ' FileInfo objects the row holds links each thumbnail to its row.
                        _ThumbManager.BasicPictureInfo(newFile, n, stamp)

                        ' Apply PictureInfo.
                        _ThumbManager.ApplyPictureInfo(oldFile, n, stamp, False)
                        _ThumbManager.ApplyPictureInfo(newFile, n, stamp, False)

                    End If

                Next n

                ' One common directory is shown as its path; mixed directories show the designer
                ' text saved in InitForm.
                If difSource Then
                    staSourceDir.Text = _TextSaveSourceDir
                Else
                    staSourceDir.Text = sourceDir
                End If
                staSourceDir.Update()

                If difDest Then
                    staDestDir.Text = _TextSaveDestDir
                Else
                    staDestDir.Text = destDir
                End If
                staDestDir.Update()

                ' Each template gets its count as the only argument {0}; e.g. 5 Exists entries
                ' with 2 equal give 5 in the title and 2 in the checkbox.
                chkIgnoreFilesWithEqualSize.Text = String.Format(_FormatCheckEqualFiles, countEqual)
                chkIgnoreFilesWithEqualSize.Update()

                Text = String.Format(_FormatTitle, countFiles)

            Finally

                lstFiles.EndUpdate()

            End Try

            ' Scrollbar visible?
            If lstFiles.Items.Count * 104 <= lstFiles.ClientRectangle.Height Then
                ' Column 2 gets scrollbar width only when rows overflow: 3 rows give 3 * 104 =
                ' 312, which fits a 320-pixel client height, so only the list's horizontal margin
                ' remains.
                tlpMaster.ColumnStyles(2).Width = 0 + lstFiles.Margin.Horizontal
                tlpMaster.PerformLayout()
            Else
                tlpMaster.ColumnStyles(2).Width = SystemInformation.VerticalScrollBarWidth + lstFiles.Margin.Horizontal
                tlpMaster.PerformLayout()
            End If

        Finally

            ' In the outer Finally, so the empty state is handled on every path, including the
            ' early exit and when all rows were hidden.
            If lstFiles.Items.Count = 0 Then

                flowLeft.Enabled = False
                flowRight.Enabled = False

                ' Created once; a repeated empty pass keeps the existing label and its text.
                If _ListBoxLabel Is Nothing Then

                    _ListBoxLabel = New Label
                    _ListBoxLabel.Text = _EmptyListBoxText
                    _ListBoxLabel.ForeColor = SystemColors.GrayText
                    _ListBoxLabel.AutoSize = False
                    _ListBoxLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
                    ' Spans the list's client width at a height of 44 and sits at its top-left as
                    ' a child control.
                    _ListBoxLabel.Size = New Drawing.Size(lstFiles.ClientRectangle.Width, 44)

                    lstFiles.Controls.Add(_ListBoxLabel)
                    _ListBoxLabel.Visible = True

                End If


            Else

                flowLeft.Enabled = True
                flowRight.Enabled = True

                ' Removed and disposed once rows exist, so the next empty pass builds a fresh
                ' label with the current _EmptyListBoxText.
                If _ListBoxLabel IsNot Nothing Then

                    lstFiles.Controls.Remove(_ListBoxLabel)
                    _ListBoxLabel.Dispose()
                    _ListBoxLabel = Nothing

                End If

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Aktualisiert den Zustand der Auswahlboxen für Quelle und Ziel.
    ''' </summary>
    ''' <param name="act">Aktion des geänderten Eintrags.</param>
    ''' <param name="id">ListItemID.</param>
    Private Sub CheckAction(ByVal act As FileInfoListEqualItem.CopyAction, ByVal id As Integer)
        ' The first row is the reference; this is called from a row's OnMouseClick, so the list
        ' holds at least one item.
        Dim chkSource As Boolean = (DirectCast(lstFiles.Items(0), FileInfoListEqualItem).Action And FileInfoListEqualItem.CopyAction.Source) <> CByte(FileInfoListEqualItem.CopyAction.None)
        Dim chkDest As Boolean = (DirectCast(lstFiles.Items(0), FileInfoListEqualItem).Action And FileInfoListEqualItem.CopyAction.Dest) <> CByte(FileInfoListEqualItem.CopyAction.None)

        ' A side is indeterminate once any row's bit differs from the first row's. Example: rows
        ' Source and Both give Checked for source and Indeterminate for dest.
        Dim indeterminateSource, indeterminateDest As Boolean

        indeterminateSource = False
        indeterminateDest = False

        For Each i As FileInfoListEqualItem In lstFiles.Items
            If Not indeterminateSource AndAlso
               chkSource <> ((i.Action And FileInfoListEqualItem.CopyAction.Source) <> CByte(FileInfoListEqualItem.CopyAction.None)) Then
                indeterminateSource = True
            End If
            If Not indeterminateDest AndAlso
               chkDest <> ((i.Action And FileInfoListEqualItem.CopyAction.Dest) <> CByte(FileInfoListEqualItem.CopyAction.None)) Then
                indeterminateDest = True
            End If
            ' Stops early once both sides are mixed, since more rows can't change the result.
            If indeterminateSource AndAlso indeterminateDest Then Exit For
        Next

        If indeterminateSource Then
            chkFileSource.CheckState = CheckState.Indeterminate
        ElseIf chkSource Then
            chkFileSource.CheckState = CheckState.Checked
        Else
            chkFileSource.CheckState = CheckState.Unchecked
        End If
        If indeterminateDest Then
            chkFileDest.CheckState = CheckState.Indeterminate
        ElseIf chkDest Then
            chkFileDest.CheckState = CheckState.Checked
        Else
            chkFileDest.CheckState = CheckState.Unchecked
        End If

    End Sub

    ''' <summary>
    ''' Add source overwrite action.
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub chkOverrideSource(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFileSource.Click

        ' On Click, Checked already holds the new state; every row gets the Source bit set or
        ' cleared and its check box repainted, leaving all rows in agreement.
        If chkFileSource.Checked Then
            For Each i As FileInfoListEqualItem In lstFiles.Items
                i.Action = i.Action Or FileInfoListEqualItem.CopyAction.Source

                i.UpdateCheckBox(lstFiles, FileInfoListEqualItem.CopyAction.Source)

            Next
        Else
            For Each i As FileInfoListEqualItem In lstFiles.Items
                ' And Not clears only the Source bit, so Both becomes Dest.
                i.Action = i.Action And Not FileInfoListEqualItem.CopyAction.Source

                i.UpdateCheckBox(lstFiles, FileInfoListEqualItem.CopyAction.Source)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Add dest overwrite action.
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="e">EventArgs.</param>
    Private Sub chkOverrideDest(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFileDest.Click

        ' Or adds only the Dest bit, so Source becomes Both.
        If chkFileDest.Checked Then
            For Each i As FileInfoListEqualItem In lstFiles.Items
                i.Action = i.Action Or FileInfoListEqualItem.CopyAction.Dest

                i.UpdateCheckBox(lstFiles, FileInfoListEqualItem.CopyAction.Dest)

            Next
        Else
            For Each i As FileInfoListEqualItem In lstFiles.Items
                i.Action = i.Action And Not FileInfoListEqualItem.CopyAction.Dest

                i.UpdateCheckBox(lstFiles, FileInfoListEqualItem.CopyAction.Dest)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Thumbnail-Manager: Default Darstellung erstellt.
    ''' </summary>
    ''' <param name="PictureInfo">Liefert PictureInfo, wenn das Objekt alle benötigten Informationen besitzt oder dazulesen konnte.
    ''' Durch Event ist möglich zu prüfen, ob Bildinfos erst asynchron ermittelt oder gelesen wurden und in der Funktion nicht angekommen sind.
    '''  Die Komponente bildet nur temoräre Infos zum Bild erst mal. Es ist möglich ein Icon zu benutzen, wenn die Tabelle noch nicht ersetzt wurde.</param>
    ''' <param name="Index">Listen-Index.</param>
    Private Sub _ThumbManager_PictureInfoTemporaryReady(ByVal PictureInfo As Thumbnail.PictureInfo, ByVal Index As Integer, ByVal State As DateTime) Handles _ThumbManager.PictureInfoTemporaryReady, _ThumbManager.PictureInfoReady

        ' Looks for the row whose source or destination is the very FileInfo object in PictureInfo
        ' and stops at the first match.
        For i = 0 To lstFiles.Items.Count - 1

            Dim lstItem As FileInfoListEqualItem = TryCast(lstFiles.Items(i), FileInfoListEqualItem)

            ' Never should happen.
            If lstItem Is Nothing Then Continue For

            If lstItem.Source Is PictureInfo.FileInfo Then
                ' The image is cloned, so the row holds its own copy apart from the manager's
                ' image.
                If PictureInfo.DBThumb.Image Is Nothing Then
                    lstItem.SourceImage = Nothing
                Else
                    lstItem.SourceImage = DirectCast(PictureInfo.DBThumb.Image.Clone, Image)
                End If

            ElseIf lstItem.Destination Is PictureInfo.FileInfo Then
                ' A missing destination thumbnail clears the row image and sets DrawInfo to
                ' NoDraw.
                If PictureInfo.DBThumb.Image Is Nothing Then
                    lstItem.DestImage = Nothing
                    ' Error-Icon ?
                    PictureInfo.DrawInfo = Thumbnail.Redraw.NoDraw
                Else
                    lstItem.DestImage = DirectCast(PictureInfo.DBThumb.Image.Clone, Image)
                End If

            Else
                Continue For
            End If

            ' Redraw ListItem.
            If lstFiles.Visible Then

                ' Invoke runs the repaint on the ListBox's thread, since the event may come from
                ' another thread; on InvalidOperationException the repaint runs directly. Hidden
                ' lists or lists without a handle aren't redrawn.
                If lstFiles.IsHandleCreated Then
                    Try
                        lstFiles.Invoke(New Action(Of Integer)(AddressOf InvalidateFileInfoItem), i)
                    Catch ex As InvalidOperationException
                        InvalidateFileInfoItem(i)
                    End Try
                End If
            End If

            Exit For
        Next

    End Sub

    Public Sub InvalidateFileInfoItem(idx As Integer)
        ' Only this row's client area is invalidated and painted at once.
        Dim itemB As Rectangle = lstFiles.GetItemRectangle(idx)
        If Not itemB.IsEmpty Then

            lstFiles.Invalidate(itemB)
            lstFiles.Update()

        End If
    End Sub

    ''' <summary>
    ''' Listeneintrag mit Quell- und Zieldatei.
    ''' </summary>
    Partial Public Class FileInfoListEqualItem

        Protected _Source As FileInfo
        Protected _Dest As FileInfo
        ''' <summary>
        ''' Bits of the chosen sides, changed by clicks and by the header checkboxes.
        ''' </summary>
        Protected _Action As CopyAction
        ''' <summary>
        ''' Position in the FileActionList, not in the ListBox.
        ''' </summary>
        Protected _Index As Integer
        ''' <summary>
        ''' Called with the new action and _Index after each check-box click.
        ''' </summary>
        Protected _CheckAction As Action(Of CopyAction, Integer)
        Protected _SourceImage As Image
        Protected _DestImage As Image
        ''' <summary>
        ''' Set as a side effect of CreateCheckBoxFaces when CheckBoxFace is initialized.
        ''' </summary>
        Protected Shared CheckBoxFaceChecked As Bitmap
        Protected Shared CheckBoxFaceIndeterminate As Bitmap
        ''' <summary>
        ''' These three rectangles are row-relative and set only in OnPaint, so before the first
        ''' paint HitTest returns -1.
        ''' </summary>
        Protected _Bounds As Rectangle
        Protected _SourceCheckRect As Rectangle
        Protected _DestCheckRect As Rectangle
        ''' <summary>
        ''' Pressed side; PaintSide overlays it until OnMouseUp resets it to None.
        ''' </summary>
        Protected _CheckDown As CopyAction
        Protected Shared CheckBoxFace As Bitmap = CreateCheckBoxFaces()
        ''' <summary>
        ''' Vertical offsets within a row for the name line and the size and date lines.
        ''' </summary>
        Protected Shared YFileName As Integer = 7
        Protected Shared YInfo As Integer = 30
        Protected Shared MouseDownBrush As Brush = New SolidBrush(Color.FromArgb(64, Color.DarkCyan))

        ''' <summary>
        ''' Kopieraktion.
        ''' </summary>
        <Flags>
        Public Enum CopyAction As Integer
            ''' <summary>
            ''' Source and Dest are separate bits and Both is their union, so And, Or, Xor and And
            ''' Not act on single sides.
            ''' </summary>
            None = 0
            Source = 1
            Dest = 2
            Both = 3
        End Enum

        ''' <summary>
        ''' Eintrag für eine Datei, die am Ziel schon besteht. Zu Beginn ist keine der beiden Seiten gewählt.
        ''' </summary>
        ''' <param name="Source">Die Herkunftsdatei.</param>
        ''' <param name="Dest">Die bestehende Zieldatei.</param>
        ''' <param name="Index">Index der Datei in der FileActionList.</param>
        ''' <param name="CheckAction">Meldet die Auswahl nach jedem Klick auf eine Auswahlbox.</param>
        Public Sub New(Source As FileInfo, Dest As FileInfo, Index As Integer, CheckAction As Action(Of CopyAction, Integer))
            _Source = Source
            _Dest = Dest
            _Index = Index
            _CheckAction = CheckAction
            ' Every row starts with no side chosen, which CalcList maps to Ignore.
            _Action = CopyAction.None
        End Sub

        ''' <summary>
        ''' Zeichnet den Eintrag: links die Herkunftsdatei, rechts die Zieldatei, je mit Auswahlbox, Vorschaubild, Name,
        ''' Größe und Änderungsdatum. Die Bereiche der Auswahlboxen werden relativ zum Eintrag für HitTest gemerkt.
        ''' </summary>
        Public Sub OnPaint(lst As ListBox, e As DrawItemEventArgs)
            Dim g As System.Drawing.Graphics = e.Graphics
            Dim r As Rectangle = e.Bounds
            Using back As New SolidBrush(lst.BackColor)
                g.FillRectangle(back, r)
            End Using
            ' Origin 0,0 because forwarded mouse events arrive in row coordinates.
            _Bounds = New Rectangle(Point.Empty, r.Size)
            ' Each file gets half the row; the dest check box sits 4 pixels into the right half.
            Dim half As Integer = r.Width \ 2
            _SourceCheckRect = New Rectangle(New Point(4, YFileName), CheckBoxFace.Size)
            _DestCheckRect = New Rectangle(New Point(half + 4, YFileName), CheckBoxFace.Size)
            PaintSide(g, lst, r, _SourceCheckRect, half, _Source, _SourceImage, CopyAction.Source)
            PaintSide(g, lst, r, _DestCheckRect, half, _Dest, _DestImage, CopyAction.Dest)
            Using linePen As New Pen(SystemColors.ControlLight)
                g.DrawLine(linePen, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1)
            End Using
        End Sub

        Private Sub PaintSide(g As System.Drawing.Graphics, lst As ListBox, r As Rectangle, check As Rectangle, width As Integer, file As FileInfo, img As Image, side As CopyAction)
            ' Checked face when this side's bit is set, plain face otherwise.
            Dim face As Bitmap = If((_Action And side) <> CopyAction.None, CheckBoxFaceChecked, CheckBoxFace)
            ' The stored rectangle is row-relative, so it is shifted by the row's origin for
            ' drawing.
            Dim checkRect As New Rectangle(r.X + check.X, r.Y + check.Y, check.Width, check.Height)
            g.DrawImage(face, checkRect)
            If _CheckDown = side Then g.FillRectangle(MouseDownBrush, checkRect)
            ' Square of row height minus 8, 4 pixels right of the check box; its position is moved
            ' onto the row by the transform below.
            Dim imgArea As New Rectangle(check.Right + 4, 4, r.Height - 8, r.Height - 8)
            If img IsNot Nothing AndAlso imgArea.Width > 0 AndAlso imgArea.Height > 0 Then
                ' Save and Restore keep the translation from affecting the text and the other
                ' side.
                Dim state As Drawing2D.GraphicsState = g.Save()
                g.TranslateTransform(r.X + imgArea.X, r.Y + imgArea.Y)
                g.DrawImage(img, GetImageBounds(img.Size, New Rectangle(Point.Empty, imgArea.Size)))
                g.Restore(state)
            End If
            If file Is Nothing Then Return
            Dim textLeft As Integer = imgArea.Right + 4
            ' Text fills the rest of this half. Example with half 300 and row height 100: on the
            ' source side the image ends at 21 + 92 = 113, textLeft is 117 and the width 300 - 117
            ' = 183; the dest side also gives 183. Negative widths become 0.
            Dim textWidth As Integer = Math.Max(0, check.X - 4 + width - textLeft)
            ' Long names end in an ellipsis; NoPrefix keeps & literal.
            TextRenderer.DrawText(g, file.DisplayName, lst.Font, New Rectangle(r.X + textLeft, r.Y + YFileName, textWidth, lst.Font.Height), lst.ForeColor, TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            ' Size with N0 digit grouping, then the write time on a second line, in gray.
            TextRenderer.DrawText(g, file.Length.ToString("N0") & " Bytes" & Environment.NewLine & file.LastWriteTime.ToString(), lst.Font, New Rectangle(r.X + textLeft, r.Y + YInfo, textWidth, r.Height - YInfo), SystemColors.GrayText, TextFormatFlags.NoPrefix)
        End Sub

        Public ReadOnly Property Source As FileInfo
            Get
                Return _Source
            End Get
        End Property

        Public ReadOnly Property Destination As FileInfo
            Get
                Return _Dest
            End Get
        End Property

        ''' <summary>
        ''' The setter doesn't repaint; callers follow it with UpdateCheckBox.
        ''' </summary>
        Public Property Action As CopyAction
            Get
                Return _Action
            End Get
            Set(value As CopyAction)
                _Action = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return _Index
            End Get
        End Property

        Public Property SourceImage As Image
            Get
                Return _SourceImage
            End Get
            Set(value As Image)
                _SourceImage = value
            End Set
        End Property

        Public Property DestImage As Image
            Get
                Return _DestImage
            End Get
            Set(value As Image)
                _DestImage = value
            End Set
        End Property

        ''' <summary>
        ''' Erstellt die Bilder der Auswahlboxen.
        ''' </summary>
        Protected Shared Function CreateCheckBoxFaces() As Bitmap
            ' All faces are 13 by 13, drawn from one CheckBox in its unchecked, checked and
            ' indeterminate states.
            Dim faceSize As New Size(13, 13)
            Dim origin As Point = New Point(0, 0)
            Using chk As New CheckBox
                Dim face As Bitmap
                chk.Size = New Size(13, 13)
                face = New Bitmap(faceSize.Width, faceSize.Height, PixelFormat.Format32bppArgb)
                chk.DrawToBitmap(face, New Rectangle(origin, chk.Size))
                ' Assigned here and also returned, so CheckBoxFace is set while the other faces
                ' are drawn; the initializer then stores the same bitmap.
                CheckBoxFace = face

                CheckBoxFaceChecked = New Bitmap(faceSize.Width, faceSize.Height, PixelFormat.Format32bppArgb)
                chk.Checked = True
                chk.DrawToBitmap(CheckBoxFaceChecked, New Rectangle(origin, chk.Size))

                CheckBoxFaceIndeterminate = New Bitmap(faceSize.Width, faceSize.Height, PixelFormat.Format32bppArgb)
                chk.CheckState = CheckState.Indeterminate
                chk.DrawToBitmap(CheckBoxFaceIndeterminate, New Rectangle(origin, chk.Size))

                Return face
            End Using
        End Function

        ''' <summary>
        ''' Passt die Bildgröße seitengerecht in den Rahmen ein.
        ''' </summary>
        Protected Function GetImageBounds(imgSize As Size, bounds As Rectangle) As Rectangle
            ' Keeps the aspect ratio and centers the image along the shorter side; square images
            ' fill the box.
            Dim result As Rectangle = bounds
            If imgSize.Width = imgSize.Height Then Return result

            If imgSize.Width > imgSize.Height Then
                Dim ratio As Double = imgSize.Width / imgSize.Height
                result.Width = bounds.Width
                ' Example: 200 by 100 in an 80 by 80 box gives ratio 2, height 40 and Y = (80 -
                ' 40) >> 1 = 20.
                result.Height = CInt(bounds.Height / ratio)
                result.Y = (bounds.Height - result.Height) >> 1
            Else
                Dim ratio As Double = imgSize.Height / imgSize.Width
                result.Height = bounds.Height
                ' Example: 100 by 200 in the same box gives width 40 and X = 20.
                result.Width = CInt(bounds.Width / ratio)
                result.X = (bounds.Width - result.Width) >> 1
            End If
            Return result
        End Function

        ''' <summary>
        ''' Ermittelt den Bereich unter der Maus: 1 = Quelle, 2 = Ziel, 0 = Eintrag, -1 = außerhalb.
        ''' </summary>
        Protected Function HitTest(e As MouseEventArgs) As Integer
            ' Check boxes are tested before the row area; the point must already be row-relative.
            If _SourceCheckRect.Contains(e.Location) Then Return 1
            If _DestCheckRect.Contains(e.Location) Then Return 2
            If _Bounds.Contains(e.Location) Then Return 0
            Return -1
        End Function

        ''' <summary>
        ''' Zeichnet die Auswahlbox neu.
        ''' </summary>
        Public Sub UpdateCheckBox(lst As ListBox, act As CopyAction)
            ' The row's current rectangle is narrowed to one 13 by 13 check box so only that box
            ' is repainted.
            Dim rect As Rectangle = lst.GetItemRectangle(lst.Items.IndexOf(Me))
            rect.Size = CheckBoxFace.Size
            Select Case act
                Case CopyAction.Source
                    rect.X = rect.X + _SourceCheckRect.X
                    rect.Y = rect.Y + _SourceCheckRect.Y
                Case CopyAction.Dest
                    rect.X = rect.X + _DestCheckRect.X
                    rect.Y = rect.Y + _DestCheckRect.Y
            End Select
            lst.Invalidate(rect)
            lst.Update()
        End Sub

        Public Sub OnMouseClick(lst As ListBox, e As MouseEventArgs)
            Select Case HitTest(e)
                Case 1
                    ' Xor toggles only the clicked side; clicking source on Both leaves Dest.
                    _Action = _Action Xor CopyAction.Source
                    UpdateCheckBox(lst, CopyAction.Source)
                    ' Reports after the repaint so the form can recompute the header checkboxes.
                    _CheckAction.Invoke(_Action, _Index)
                Case 2
                    _Action = _Action Xor CopyAction.Dest
                    UpdateCheckBox(lst, CopyAction.Dest)
                    _CheckAction.Invoke(_Action, _Index)
            End Select
        End Sub

        Public Sub OnMouseDown(lst As ListBox, e As MouseEventArgs)
            Select Case HitTest(e)
                Case 1
                    ' Marks the side for the pressed overlay only; the action changes on click.
                    _CheckDown = CopyAction.Source
                    UpdateCheckBox(lst, CopyAction.Source)
                Case 2
                    _CheckDown = CopyAction.Dest
                    UpdateCheckBox(lst, CopyAction.Dest)
            End Select
        End Sub

        Public Sub OnMouseUp(lst As ListBox, e As MouseEventArgs)
            ' Cleared first so the repaint draws the box without the overlay.
            _CheckDown = CopyAction.None
            Select Case HitTest(e)
                Case 1
                    If _SourceCheckRect.Contains(e.Location) Then
                        UpdateCheckBox(lst, CopyAction.Source)
                    End If
                Case 2
                    If _DestCheckRect.Contains(e.Location) Then
                        UpdateCheckBox(lst, CopyAction.Dest)
                    End If
                ' Released outside both boxes, so both are repainted, as either may have been
                ' pressed.
                Case Else
                    UpdateCheckBox(lst, CopyAction.Source)
                    UpdateCheckBox(lst, CopyAction.Dest)
            End Select
        End Sub

        ''' <summary>
        ''' Repaints the box under the pointer, or both when the pointer is elsewhere.
        ''' </summary>
        Public Sub OnMouseMove(lst As ListBox, e As MouseEventArgs)
            Select Case HitTest(e)
                Case 1
                    If _SourceCheckRect.Contains(e.Location) Then
                        UpdateCheckBox(lst, CopyAction.Source)
                    End If
                Case 2
                    If _DestCheckRect.Contains(e.Location) Then
                        UpdateCheckBox(lst, CopyAction.Dest)
                    End If
                Case Else
                    UpdateCheckBox(lst, CopyAction.Source)
                    UpdateCheckBox(lst, CopyAction.Dest)
            End Select
        End Sub

    End Class

End Class
