' Defines a dialog that rewrites EXIF tag values in the pictures selected in a thumbnail view,
' plus the localized texts it shows. The user picks a tag, sees its value in the focused picture,
' and collects find/replace entries in a batch list; named batch lists can be saved to and loaded
' from an INI pool file in the settings folder. OK takes a snapshot of the selected files and
' batch entries and hands it to a progress dialog. That dialog runs Threading_BatchPatch, which
' calls BatchPatch for each file. BatchPatch turns each replacement text into a typed value with
' FindStrToValue and writes it only where the optional find text matches the current value as
' rendered by GetTextData.
Imports RenraRia.Localization
Imports RenraRia.Picture

Partial Public Class PatchExif
    Implements ILocalizationResource

#Region " Localization "
    ''' <summary>
    ''' The order of these members must match the order of the six strings in each array of
    ''' GetLocalResources, because ResourceString indexes the arrays by the enum value. The member
    ''' names also serve as the keys looked up in the language file section.
    ''' </summary>
    Public Enum ResourceIndex
        TitlePatchImages
        StatePatchedImages
        TitleSaveInPool
        NotValidSectionName
        SectionNameExists
        AskOverwrite
    End Enum

    ''' <summary>
    ''' Language resource provider taken from LocalizationBase when the texts are first loaded;
    ''' Nothing means only the built-in texts are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    ''' <summary>
    ''' Either a culture name such as the application culture (when texts came from the language
    ''' file) or "Deutsch"/"English" (when the built-in texts were used).
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Declared before _Resources so it already holds its value when the shared initializer below
    ''' calls GetLocalizedResource; shared fields initialize in textual order.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "PatchExif"

    ''' <summary>
    ''' Filled once when the type is first used and replaced later by SetCultureData or
    ''' SetCurrentCultureName.
    ''' </summary>
    Private Shared _Resources As String() = GetLocalizedResource()

    Public Shared Function ResourceString(index As ResourceIndex) As String
        Return _Resources(index)
    End Function

    ''' <summary>
    ''' Only the first two characters of id are compared, so "de-DE" and "de-AT" both give German
    ''' and every other id, including an empty one, gives English. CultureName receives the display
    ''' name of the chosen set; callers pass Nothing when they do not need it.
    ''' </summary>
    Public Shared Function GetLocalResources(id As String, ByRef CultureName As String) As String()
        Select Case Strings.Left(id, 2)
            Case "de"
                GetLocalResources = New String(5) {"Metadaten Bilder Patchen", _
                                                   "{0} von {1} Bildern wurden gepatcht", _
                                                   "Speichern in die Bibliothek", _
                                                   "Ungültiger Name", _
                                                   "Name bereits vorhanden", _
                                                   "Bereits vorhandenen Vorlage mit neuen Einstellungen überschreiben?"}
                CultureName = "Deutsch"
            Case Else
                GetLocalResources = New String(5) {"Patch meta data of pictures", _
                                                   "{0} of {1} pictures were patched", _
                                                   "Save in pool", _
                                                   "Invalid name", _
                                                   "Name already exists", _
                                                   "Overwrite already existing template with current settings?"}
                CultureName = "English"
        End Select
    End Function

    ''' <summary>
    ''' Tries the section named after this class in the language file for the application culture,
    ''' using the built-in texts as defaults for names the section lacks. Without a provider or
    ''' section it returns the built-in texts and stores "Deutsch" or "English" in
    ''' _CurrentCultureName through the ByRef argument.
    ''' </summary>
    Private Shared Function GetLocalizedResource() As String()
        Dim section As INI.Section
        Dim CurrentCultureName As String

        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        CurrentCultureName = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = CurrentCultureName
                Return _
                    RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section,
                        [Enum].GetNames(GetType(ResourceIndex)),
                        GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If

        Return _
            GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Class name the resources belongs to.
    ''' </summary>
    ''' <returns>System.String.</returns>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Display names of the two built-in text sets, in the same spelling GetLocalResources writes
    ''' to CultureName.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"English", "Deutsch"}
    End Function

    ''' <summary>
    ''' Before any culture is recorded, this falls back to the application culture with the same
    ''' "de" prefix test GetLocalResources uses.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "Deutsch" Else Return "English"
    End Function

    ''' <summary>
    ''' CName is not consulted; the values are always the texts currently in use, or the built-in
    ''' set for the current culture if none are loaded yet. Clone hands out a separate array so the
    ''' caller can edit it without touching _Resources.
    ''' </summary>
    Private Function GetCultureData(CName As String,
                                    ByRef Names As String(),
                                    ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = _Resources.Clone
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts for CName and overwrites each entry whose name parses as a
    ''' ResourceIndex member; unknown names are ignored. Names and Values are treated as parallel
    ''' arrays, so Values needs at least as many items as Names.
    ''' </summary>
    Private Function SetCultureData(CName As String,
                                    Names As String(),
                                    Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim NameValues As String()
        Dim value As ResourceIndex

        Dim NewResourceEntries As String()

        NewResourceEntries = [Enum].GetNames(GetType(ResourceIndex))
        NameValues = GetLocalResources(CName, Nothing)

        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(i), value) Then NameValues(value) = Values(i)
        Next

        _CurrentCultureName = CName
        _Resources = NameValues

        Return True
    End Function

    ' Lädt die Texte der Kultur aus der Sprachdatei, sonst die eingebauten.
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        ' _CurrentCultureName takes the exact CultureName only when the language file section
        ' loads; otherwise GetLocalResources sets it to "Deutsch" or "English".
        Dim Section As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
        If Section IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = CultureName
                Exit Sub
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

    ''' <summary>
    ''' Thumbnail view that supplies the focused and selected files; it is declared WithEvents so
    ''' its FileFocused event refreshes the shown picture.
    ''' </summary>
    Protected WithEvents _Source As Thumbnail.View

    Public Sub New(src As Thumbnail.View)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Source = src

        ' Help file location for the dialog's help provider.
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
    End Sub

    ''' <summary>
    ''' cmbTag is filled before FileInit, but its selection is still -1 after Clear, so
    ''' FileHighlight returns early and the text boxes stay empty until a tag is chosen.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        With cmbTag
            Try
                .BeginUpdate()
                .Items.Clear()

                Dim lst As New List(Of String)
                ' Tag names are sorted alphabetically so that SearchForComboboxEntry can jump to
                ' entries by typed prefix.
                lst.AddRange([Enum].GetNames(GetType(ExifTag)))
                lst.Sort()
                .Items.AddRange(lst.ToArray())
                lst.Clear()

                FileInit()
            Finally
                .EndUpdate()
            End Try
        End With

        ' - Lade die Fensterinitialisierung
        _WinINIT = New RenraRia.Initialization.InitClasses(Me, AppFunctions.PropertyFile, _
                                                             "IxteRio", Nothing)
        ' Restores the saved window settings of this dialog from the application's property file.
        _WinINIT.Load()

        ' The pool file lies in the settings folder below the documents path and its folder is
        ' created on demand.
        Dim poolFile = IO.Path.Combine(AppFunctions.DocumentPath(), INI.FileBase.CNFFolderName, FileName)
        With IO.Path.GetDirectoryName(poolFile)
            Try
                If (Not IO.Directory.Exists(.ToString)) Then IO.Directory.CreateDirectory(.ToString)

                If Not IO.File.Exists(poolFile) Then
                    ' A missing pool file is first created empty through a bare FileBase and then
                    ' opened through the constructor like an existing one.
                    _PoolINI = New INI.FileBase
                    _PoolINI.Create(poolFile)
                    _PoolINI = Nothing
                End If
                _PoolINI = New INI.FileBase(poolFile)

            Catch ex As Exception

            End Try
        End With

        ReloadPool()

        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Window settings and the pool file are written back on closing; this is also where pool
    ''' deletions are persisted, since btnPoolDelete_Click does not save.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        _WinINIT.Save()

        If _PoolINI IsNot Nothing Then _PoolINI.Save(False)

        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Picture whose tag values fill the search box; it stays open until btnOK_Click disposes it or
    ''' the next FileInit replaces it.
    ''' </summary>
    Protected _CurrentPicture As RenraRia.Picture.Picture
    ''' <summary>
    ''' Returns True with nothing loaded when there is no source view. The focused file takes
    ''' priority and the first selected file is the fallback. An image type of zero or less, or any
    ''' exception while opening, leaves _CurrentPicture as Nothing and returns False.
    ''' </summary>
    Private Function FileInit() As Boolean
        If _Source Is Nothing Then Return True

        Dim pi As Thumbnail.PictureInfo = Nothing
        Dim info As RenraRia.File.FileInfo = _Source.GetFileFocus(pi)

        If info Is Nothing Then
            Dim files As RenraRia.File.FileInfo() = _Source.SelectedFiles
            If files Is Nothing OrElse files.Length = 0 Then Return False

            info = files(0)
        End If

        Try
            _CurrentPicture = New RenraRia.Picture.Picture(info,
                                                            True,
                                                            False)
            If CInt(_CurrentPicture.ImageType) <= 0 Then
                _CurrentPicture = Nothing
                Return False
            End If

            FileHighlight()
        Catch ex As System.Exception
            _CurrentPicture = Nothing
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' When the replace box still mirrors the search box, it is cleared so that it gets refilled
    ''' with the new tag's value at the end; replace text the user has edited is kept. A MaxLength
    ''' of 0 removes the length limit from both boxes.
    ''' </summary>
    Private Sub FileHighlight()
        If txtSearch.Text = txtReplace.Text Then
            txtReplace.Clear()
        End If

        txtSearch.Clear()
        txtSearch.MaxLength = 0
        txtReplace.MaxLength = 0

        If _CurrentPicture Is Nothing Then Return
        If cmbTag.SelectedIndex = -1 Then Return

        Dim tag As ExifTag = [Enum].Parse(GetType(ExifTag), cmbTag.SelectedItem)
        Dim ifd As IFDPos = IFDTag.ParentIFD(tag)

        ' ParentIFD returns -1 for tags stored in the first page IFD and -5 or lower for tags
        ' without a known IFD, which cannot be shown.
        If ifd = -1 Then ifd = IFDPos.Page0
        If ifd <= -5 Then Return

        With _CurrentPicture.UNIExifObject.GetIFDByDef(ifd)
            Dim val As Object = .TagValue(tag)
            If val Is Nothing Then Return

            txtSearch.Data = GetTextData(val)
            With .Tag(tag)
                Select Case .ValueType
                    ' An ASCIIZ tag's length includes its terminating null, so the box allows one
                    ' character less when the stored text ends with it; for example, a
                    ' 20-character field holding "Canon" plus nulls gives a limit of 19.
                    Case TIFF_IFDType.ASCIIZ
                        If CStr(val).EndsWith(vbNullChar) Then
                            txtSearch.MaxLength = CInt(.Length) - 1
                        Else
                            txtSearch.MaxLength = CInt(.Length)
                        End If
                    Case Else
                        txtSearch.MaxLength = 0
                End Select
            End With

            txtReplace.MaxLength = txtSearch.MaxLength
        End With

        If txtReplace.TextLength = 0 Then txtReplace.Text = txtSearch.Text
    End Sub

    ''' <summary>
    ''' Typed prefix collected from key presses in cmbTag.
    ''' </summary>
    Private _SearchText As String = ""
    ''' <summary>
    ''' Deadline one second after the last key; a key arriving later starts a new prefix. The
    ''' initial value lies in the past, so the first key always starts fresh.
    ''' </summary>
    Private _KeyTime As Date
    ''' <summary>
    ''' Implements type-ahead in the tag list: letter and digit keys, with Shift masked off, extend
    ''' the prefix; any other key is left to the combo box.
    ''' </summary>
    Private Sub SearchForComboboxEntry(sender As Object, e As KeyEventArgs) Handles cmbTag.KeyDown
        Dim tmpNow As Date
        With DirectCast(sender, ComboBox)
            If .Items.Count = 0 Then Exit Sub

            tmpNow = Now
            If tmpNow > _KeyTime Then _SearchText = ""
            _KeyTime = tmpNow.AddSeconds(1)

            Select Case e.KeyData
                Case Keys.A To Keys.Z, (Keys.Shift Or Keys.A) To (Keys.Shift Or Keys.Z), Keys.D0 To Keys.D9
                    _SearchText &= CType(e.KeyData And (Not Keys.Shift), Keys).ToString()
                Case Else
                    Exit Sub
            End Select

            Dim oldindex As Integer = Math.Max(.SelectedIndex, 0)
            Dim len As Integer = _SearchText.Length

            ' A one-character prefix starts the search after the current item, so pressing the
            ' same letter repeatedly cycles through tags with that initial; a longer prefix starts
            ' at the current item so it stays selected while it still matches. For example, with
            ' "ApertureValue" selected, "A" moves on to "Artist", and a following "R" keeps
            ' "Artist".
            If len = 1 Then oldindex += 1

            For n As Integer = oldindex To .Items.Count - 1
                If .GetItemText(.Items(n)).StartsWith(_SearchText, StringComparison.CurrentCultureIgnoreCase) Then
                    .SelectedIndex = n
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
            Next

            ' Wraps around to search from the top, up to the start point, when nothing matched
            ' below it.
            For m As Integer = 0 To Math.Min(oldindex, .Items.Count - 1)
                If .GetItemText(.Items(m)).StartsWith(_SearchText, StringComparison.CurrentCultureIgnoreCase) Then
                    .SelectedIndex = m
                    e.SuppressKeyPress = True
                    Exit Sub
                End If
            Next
        End With
    End Sub

    Private Sub cmbTag_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTag.SelectedIndexChanged
        FileHighlight()
    End Sub

    ''' <summary>
    ''' Only a single selection loads an entry into the editors. The tag is set first because that
    ''' triggers FileHighlight, and the entry's own find and replace texts then overwrite what
    ''' FileHighlight filled in.
    ''' </summary>
    Private Sub lstBatch_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstBatch.SelectedIndexChanged
        If lstBatch.SelectedIndex <> -1 AndAlso lstBatch.SelectedIndices.Count <= 1 Then
            With DirectCast(lstBatch.SelectedItem, BatchEntry)
                cmbTag.SelectedIndex = cmbTag.FindStringExact(.ExifTag.ToString())
                txtSearch.Data = .Find
                txtReplace.Data = .Replace
            End With
        Else
            cmbTag.SelectedIndex = -1
            txtSearch.Clear()
            txtReplace.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each newly focused file in the source view becomes the picture shown in the search box.
    ''' </summary>
    Private Sub Handles_FileFocused(pi As Thumbnail.PictureInfo) Handles _Source.FileFocused
        FileInit()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' The entry takes the texts exactly as typed; BatchEntry derives the IFD from the tag.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        If cmbTag.SelectedIndex = -1 Then Exit Sub

        Dim entry As New BatchEntry With {.ExifTag = [Enum].Parse(GetType(ExifTag), cmbTag.SelectedItem),
                                          .Find = txtSearch.Text,
                                          .Replace = txtReplace.Text}
        With lstBatch
            Try
                .BeginUpdate()
                .Items.Add(entry)
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Sub btnDel_Click(sender As Object, e As EventArgs) Handles btnDel.Click
        ' Removes every selected batch entry.
        lstBatch.SelectedItemsDelete()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        '- Ermögliche dass die Picture-Klasse die Datei freigeben kann
        If _CurrentPicture IsNot Nothing Then _CurrentPicture.Dispose()
        ' Waits briefly after disposing so the file is released before the batch run opens it
        ' again.
        _CurrentPicture = Nothing
        Threading.Thread.Sleep(100)

        'Parameter für Thread holen
        Dim mdPW, mdCH As Integer
        ' The progress dialog receives the parameter with the unstarted worker thread, the title
        ' and the position computed by GetThreadParameter; this dialog then closes while the batch
        ' run continues.
        With New dlgProgress(GetThreadParameter(AddressOf Threading_BatchPatch,
                                                 mdPW,
                                                 mdCH),
                             _Resources(ResourceIndex.TitlePatchImages), mdPW, mdCH, Nothing)
            .Show()
        End With

        Close()
    End Sub

    ''' <summary>
    ''' Renders a tag value the way the search box shows it and the way BatchPatch compares find
    ''' texts: fractions via their ToString, arrays as items joined by ", ", other values by
    ''' conversion to String.
    ''' </summary>
    Private Function GetTextData(data As Object) As String
        Select Case True
            Case data Is Nothing
                Return String.Empty
            Case TypeOf data Is RenraRia.Types.Bruch
                Return DirectCast(data, RenraRia.Types.Bruch).ToString
            Case TypeOf data Is RenraRia.Types.Bruch()
                Dim arr As System.Array = data
                Dim str(arr.GetUpperBound(0)) As String
                For i = 0 To str.GetUpperBound(0)
                    str(i) = DirectCast(arr.GetValue(i), RenraRia.Types.Bruch).ToString
                Next

                Return String.Join(", ", str)
            Case TypeOf data Is System.Array
                With DirectCast(data, System.Array)
                    Dim str(.GetUpperBound(0)) As String
                    For i = 0 To str.GetUpperBound(0)
                        str(i) = .GetValue(i)
                    Next

                    Return String.Join(", ", str)
                End With
            ' One trailing terminator is removed and any other nulls are stripped, so "Canon"
            ' followed by a null shows as "Canon".
            Case TypeOf data Is String
                With CStr(data)
                    If .ToString.EndsWith(vbNullChar) Then
                        Return .Substring(0, .Length - 1).Replace(vbNullChar, "")
                    Else
                        Return .ToString.Replace(vbNullChar, "")
                    End If
                End With
            Case Else
                Return data
        End Select

    End Function

    ''' <summary>
    ''' Converts replacement text into a value of the tag's TIFF type and count, or Nothing when the
    ''' text does not fit, which makes BatchPatch skip that entry. tag.Length is the element count:
    ''' 0 gives Nothing, 1 gives a single value and more gives an array. Empty text always yields a
    ''' zero value of the right type.
    ''' </summary>
    Private Function FindStrToValue(tag As RenraRia.Picture.FastTag, valueText As String) As Object
        Select Case tag.Length
            Case 0
                Return Nothing
            Case 1
                Try
                    Select Case tag.ValueType
                        ' For a one-character ASCIIZ field, empty text gives a lone null, text
                        ' made only of nulls gives an empty string, and any visible character is
                        ' rejected because it would leave no room for the terminator.
                        Case TIFF_IFDType.ASCIIZ
                            If String.IsNullOrEmpty(valueText) Then
                                Return ControlChars.NullChar
                            End If
                            valueText = valueText.Replace(vbNullChar, "")
                            If valueText = "" Then
                                Return valueText
                            End If
                            Return Nothing
                        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                            If String.IsNullOrEmpty(valueText) Then
                                Return CByte(0)
                            Else
                                ' The numeric conversions throw on text that is not a number or is
                                ' out of range, for example "300" for a BYTE; the Catch below
                                ' turns that into Nothing.
                                Return CByte(valueText)
                            End If
                        Case TIFF_IFDType.SBYTE
                            If String.IsNullOrEmpty(valueText) Then
                                Return CSByte(0)
                            Else
                                Return CSByte(valueText)
                            End If
                        Case TIFF_IFDType.SHORT
                            If String.IsNullOrEmpty(valueText) Then
                                Return CUShort(0)
                            Else
                                Return CUShort(valueText)
                            End If
                        Case TIFF_IFDType.SSHORT
                            If String.IsNullOrEmpty(valueText) Then
                                Return CShort(0)
                            Else
                                Return CShort(valueText)
                            End If
                        Case TIFF_IFDType.LONG
                            If String.IsNullOrEmpty(valueText) Then
                                Return CUInt(0)
                            Else
                                Return CUInt(valueText)
                            End If
                        Case TIFF_IFDType.SLONG
                            If String.IsNullOrEmpty(valueText) Then
                                Return CInt(0)
                            Else
                                Return CInt(valueText)
                            End If
                        Case TIFF_IFDType.RATIONAL
                            If String.IsNullOrEmpty(valueText) Then
                                Return New RenraRia.Types.Bruch_UINT(0UI)
                            ElseIf valueText.Contains(".") OrElse valueText.Contains(",") Then
                                Return New RenraRia.Types.Bruch_UINT(Val(valueText.Replace(",", ".")))
                            Else
                                Dim parts As String() = valueText.Split(New Char() {"/"c})
                                If parts.Length = 1 Then
                                    Return New RenraRia.Types.Bruch_UINT(CUInt(parts(0)))
                                Else
                                    Return New RenraRia.Types.Bruch_UINT(CUInt(parts(0)), CUInt(parts(1)))
                                End If
                            End If
                        Case TIFF_IFDType.SRATIONAL
                            If String.IsNullOrEmpty(valueText) Then
                                Return New RenraRia.Types.Bruch_INT(0)
                            ElseIf valueText.Contains(".") OrElse valueText.Contains(",") Then
                                Return New RenraRia.Types.Bruch_INT(Val(valueText.Replace(",", ".")))
                            Else
                                Dim parts As String() = valueText.Split(New Char() {"/"c})
                                If parts.Length = 1 Then
                                    Return New RenraRia.Types.Bruch_INT(CInt(parts(0)))
                                Else
                                    Return New RenraRia.Types.Bruch_INT(CInt(parts(0)), CInt(parts(1)))
                                End If
                            End If
                    End Select
                    ' Value types not handled above yield Nothing.
                    Return Nothing
                Catch ex As Exception
                    Return Nothing
                End Try
            Case Else
                Select Case tag.ValueType
                    ' Empty text fills the whole field with nulls. Non-empty text must be shorter
                    ' than the field: nulls are already stripped at this point, so text as long as
                    ' tag.Length is rejected along with longer text.
                    Case TIFF_IFDType.ASCIIZ
                        If String.IsNullOrEmpty(valueText) Then
                            Return New String(ControlChars.NullChar, CInt(tag.Length))
                        End If

                        valueText = valueText.Replace(vbNullChar, "")
                        If valueText.Length > CLng(tag.Length) Then Return Nothing
                        If valueText.Length = CLng(tag.Length) AndAlso valueText.EndsWith(vbNullChar) = False Then Return Nothing
                        Return valueText
                        'Text
                End Select

                Try
                    If String.IsNullOrEmpty(valueText) Then
                        Select Case tag.ValueType
                            Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                                Return Array.CreateInstance(GetType(Byte), CInt(tag.Length))
                            Case TIFF_IFDType.SBYTE
                                Return Array.CreateInstance(GetType(SByte), CInt(tag.Length))
                            Case TIFF_IFDType.SHORT
                                Return Array.CreateInstance(GetType(UShort), CInt(tag.Length))
                            Case TIFF_IFDType.SSHORT
                                Return Array.CreateInstance(GetType(Short), CInt(tag.Length))
                            Case TIFF_IFDType.LONG
                                Return Array.CreateInstance(GetType(UInteger), CInt(tag.Length))
                            Case TIFF_IFDType.SLONG
                                Return Array.CreateInstance(GetType(Integer), CInt(tag.Length))
                            Case TIFF_IFDType.RATIONAL
                                Dim Res(tag.Length - 1) As RenraRia.Types.Bruch_UINT
                                For i As Integer = 0 To Res.GetUpperBound(0)
                                    Res(i) = New RenraRia.Types.Bruch_UINT
                                Next
                                Return Res
                            Case TIFF_IFDType.SRATIONAL
                                Dim Res(tag.Length - 1) As RenraRia.Types.Bruch_INT
                                For i As Integer = 0 To Res.GetUpperBound(0)
                                    Res(i) = New RenraRia.Types.Bruch_INT
                                Next
                                Return Res
                            Case TIFF_IFDType.ASCIIZ
                                Return Nothing
                        End Select

                        Return Nothing
                    End If

                    ' Elements are separated by commas, so inside an array a decimal fraction can
                    ' only use a dot. Fewer elements than tag.Length are accepted and give a
                    ' shorter array; more give Nothing. For example, "1,2,3" for a SHORT tag of
                    ' length 4 gives a three-element UShort array.
                    Dim lst As String() = valueText.Split(","c)
                    If lst.Length > CLng(tag.Length) Then Return Nothing

                    Select Case tag.ValueType
                        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                            Dim Res(lst.GetUpperBound(0)) As Byte
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CByte(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.SBYTE
                            Dim Res(lst.GetUpperBound(0)) As SByte
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CSByte(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.SHORT
                            Dim Res(lst.GetUpperBound(0)) As UShort
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CUShort(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.SSHORT
                            Dim Res(lst.GetUpperBound(0)) As Short
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CShort(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.LONG
                            Dim Res(lst.GetUpperBound(0)) As UInteger
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CUInt(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.SLONG
                            Dim Res(lst.GetUpperBound(0)) As Integer
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                Res(i) = CInt(lst(i))
                            Next
                            Return Res
                        Case TIFF_IFDType.RATIONAL
                            Dim Res(lst.GetUpperBound(0)) As RenraRia.Types.Bruch_UINT
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                With lst(i)
                                    If .Contains(".") OrElse .Contains(",") Then
                                        Res(i) = New RenraRia.Types.Bruch_UINT(Val(.Replace(",", ".")))
                                    Else
                                        Dim parts As String() = .Split(New Char() {"/"c})
                                        If parts.Length = 1 Then
                                            Res(i) = New RenraRia.Types.Bruch_UINT(CUInt(parts(0)))
                                        Else
                                            Res(i) = New RenraRia.Types.Bruch_UINT(CUInt(parts(0)), CUInt(parts(1)))
                                        End If
                                    End If
                                End With
                            Next
                            Return Res
                        Case TIFF_IFDType.SRATIONAL
                            Dim Res(lst.GetUpperBound(0)) As RenraRia.Types.Bruch_INT
                            For i As Integer = 0 To lst.GetUpperBound(0)
                                With lst(i)
                                    If .Contains(".") OrElse .Contains(",") Then
                                        Res(i) = New RenraRia.Types.Bruch_INT(Val(.Replace(",", ".")))
                                    Else
                                        Dim parts As String() = .Split(New Char() {"/"c})
                                        If parts.Length = 1 Then
                                            Res(i) = New RenraRia.Types.Bruch_INT(CInt(parts(0)))
                                        Else
                                            Res(i) = New RenraRia.Types.Bruch_INT(CInt(parts(0)), CInt(parts(1)))
                                        End If
                                    End If
                                End With
                            Next
                            Return Res
                    End Select

                    Return Nothing
                Catch ex As Exception
                    Return Nothing
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Builds what the progress dialog needs: an unstarted thread running delFN with the
    ''' application culture, a snapshot of the selected files, and a copy of the batch entries. The
    ''' worker therefore never touches the list box, and edits made after OK do not affect the run.
    ''' </summary>
    Private Function GetThreadParameter(delFN As System.Threading.ParameterizedThreadStart,
                                         ByRef DialogPosX As Integer,
                                         ByRef DialogPosY As Integer) As RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
        Dim Thread As New System.Threading.Thread(delFN)
        Thread.CurrentCulture = My.Application.Culture
        Thread.Priority = System.Threading.ThreadPriority.Highest

        Dim param As New RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
        Dim files As RenraRia.File.FileInfo() = _Source.SelectedFiles
        Dim entries(lstBatch.Items.Count - 1) As BatchEntry
        lstBatch.Items.CopyTo(entries, 0)

        param.Parameter = New ThreadParameter With {.Files = files,
                                                    .BatchEntries = entries}
        param.Thread = Thread
        ' The progress maximum is the number of selected files, matching one PerformProgress call
        ' per file in Threading_BatchPatch.
        param.Count = files.Length

        ' -1 for both coordinates is passed when no explicit position is chosen.
        DialogPosX = -1
        DialogPosY = -1
        '- Dialogposition wegen Resize
        With _Source.Form
            Select Case .WindowState
                Case FormWindowState.Normal
                    ' For a source form in Normal window state, the dialog goes directly below it
                    ' when at least 64 pixels of space remain above the bottom of the working
                    ' area.
                    Dim PosY As Integer = .Top + .Height + 64
                    If PosY < My.Computer.Screen.WorkingArea.Height Then
                        DialogPosX = .Left
                        DialogPosY = .Top + .Height
                    End If
            End Select
        End With

        Return param
    End Function

    ''' <summary>
    ''' Runs on the worker thread. It unpacks the parameter, patches each file while updating the
    ''' progress dialog, and counts the files where at least one entry was written. It stops early
    ''' when the dialog is stopped and finally shows a popup such as "3 of 10 pictures were
    ''' patched".
    ''' </summary>
    Private Sub Threading_BatchPatch(param As Object)
        Dim Files As RenraRia.File.FileInfo()
        Dim BatchEntries As BatchEntry()

        Dim dlg As dlgProgress = Nothing
        Dim ctr As Integer = 0

        Threading.Thread.Sleep(500)

        Try
            If TryCast(param, RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter) Is Nothing Then Return

            ' The progress dialog is read from the parameter here, so the dialog must have been
            ' stored in it before this thread runs.
            With TryCast(param, RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter)
                Dim Thread As System.Threading.Thread

                With TryCast(.Parameter, ThreadParameter)
                    Files = .Files
                    BatchEntries = .BatchEntries
                End With

                dlg = .ProgressDialog

                If Files.Length = 0 Then Return

                Thread = .Thread
            End With

            For i As Integer = 0 To Files.GetUpperBound(0)
                If dlg.IsStopped Then Exit For

                dlg.ThreadingSave_PerformProgress()
                dlg.ThreadingSave_SetStatusText(Files(i).Name)
                If BatchPatch(Files(i), BatchEntries) Then
                    ctr += 1
                End If
            Next

            RenraRia.MessageBox.Message.ShowPopup(_Source.Form,
                                         5,
                                         String.Format(_Resources(ResourceIndex.StatePatchedImages),
                                                       ctr,
                                                       Files.Length),
                                         System.Windows.Forms.Application.ProductName,
                                         RenraRia.MessageBox.eIcon.Information,
                                         RenraRia.MessageBox.eButton.Ok,
                                         RenraRia.MessageBox.eButton.None,
                                         "")
        Finally
            ' The progress dialog is closed on every exit path, including the early returns above.
            dlg.ThreadingSave_Close()
        End Try
    End Sub

    ''' <summary>
    ''' Applies every batch entry to one local file and returns True once any entry was written.
    ''' Files that are not local, or that have no EXIF data or no fast EXIF object, give False.
    ''' </summary>
    Private Function BatchPatch(fi As RenraRia.File.FileInfo, bes As BatchEntry()) As Boolean
        Dim r As Boolean = False
        Dim WarteZaehler As Integer = 0

        If fi Is Nothing Then Return False

        If fi.AccessType <> RenraRia.File.AccessType.Local Then Return False

ReEnter:
        ' While the picture reports no image type, it is reopened every 100 ms for up to 100
        ' attempts, about ten seconds. Jumping back to ReEnter leaves the Using block, so each
        ' failed instance is disposed before the next one is opened.
        Using pic As New RenraRia.Picture.Picture(fi.FullName, True, True)
            Select Case pic.ImageType
                Case RenraRia.Picture.Type.Nothing
                    WarteZaehler += 1
                    Threading.Thread.Sleep(100)
                    If WarteZaehler < 100 Then GoTo ReEnter
            End Select

            If Not pic.HasExif() Then Return False

            Dim exif As FastTIFF = pic.FastExifObject
            If exif Is Nothing Then Return False

            For i As Integer = 0 To bes.GetUpperBound(0)
                With bes(i)
                    ' Entries are skipped when their tag has no known IFD, the picture lacks that
                    ' IFD, or the IFD lacks the tag; no tags are added.
                    If .IFDPos = IFDPos.Unknown Then Continue For

                    Dim ifd As FastIFD = CType(exif.GetIFDByDef(.IFDPos), FastIFD)
                    If ifd Is Nothing Then Continue For

                    Dim fTag As FastTag = ifd.Tag(.ExifTag)
                    If fTag Is Nothing Then Continue For

                    'Suchtext nur überschreiben, wenn übereinstimmt, für wenn angegeben
                    If String.IsNullOrEmpty(.Find) = False AndAlso _
                       .Find.Equals(GetTextData(ifd.Value(.ExifTag))) = False Then Continue For

                    Dim val As Object

                    val = FindStrToValue(fTag, .Replace)
                    If val Is Nothing Then Continue For
                    ' A value the IFD refuses to store only skips this entry; the remaining
                    ' entries still run.
                    Try
                        ifd(.ExifTag, 0, False) = val
                    Catch
                        Continue For
                    End Try

                    r = True
                End With
            Next
        End Using 'pic

        Return r
    End Function

#Region " Batch pool "
    ''' <summary>
    ''' Carries the file snapshot and batch entries from GetThreadParameter to the worker thread.
    ''' </summary>
    Public Class ThreadParameter
        Public Files As RenraRia.File.FileInfo()
        Public BatchEntries As BatchEntry()
    End Class

    ''' <summary>
    ''' One find/replace rule for a single tag. Find and Replace are never Nothing, and IFDPos
    ''' always follows the tag set last.
    ''' </summary>
    Public Class BatchEntry
        Protected _Find As String = String.Empty
        Protected _Replace As String = String.Empty
        Protected _ExifTag As ExifTag
        Protected _IFDPos As IFDPos

        Public ReadOnly Property IFDPos As IFDPos
            Get
                Return _IFDPos
            End Get
        End Property

        Public Property ExifTag As ExifTag
            Get
                Return _ExifTag
            End Get
            Set(value As ExifTag)
                ' -1 from ParentIFD means the first page IFD and -5 means no known IFD; BatchPatch
                ' skips entries with Unknown.
                _ExifTag = value
                _IFDPos = IFDTag.ParentIFD(value)
                If _IFDPos = -1 Then _IFDPos = IFDPos.Page0
                If _IFDPos = -5 Then _IFDPos = IFDPos.Unknown
            End Set
        End Property

        Public Property Find As String
            Get
                Return _Find
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                _Find = value
            End Set
        End Property

        Public Property Replace As String
            Get
                Return _Replace
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                _Replace = value
            End Set
        End Property

        ''' <summary>
        ''' This text is what the batch list box displays for the entry.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ExifTag.ToString() + ";" + _Find + ";" + _Replace
        End Function
    End Class

    ''' <summary>The file of the patch pools, in the settings folder of the documents path.</summary>
    Protected Const FileName As String = "PatchExif.ini"
    Protected _PoolINI As INI.FileBase
    Protected _WinINIT As RenraRia.Initialization.InitClasses
    ''' <summary>
    ''' Refills the pool list from the section names of the pool file, without the first name
    ''' returned, sorted alphabetically. It keeps the previous index, clamped to the new item count:
    ''' with items 0 to 2 and index 2 selected, deleting one item gives index 1. An empty pool gives
    ''' -1 and an empty batch list.
    ''' </summary>
    Private Sub ReloadPool()
        With cmbBatchPool
            Try
                .BeginUpdate()
                Dim idx = cmbBatchPool.SelectedIndex

                .Items.Clear()

                Dim lst As New List(Of String)
                lst.AddRange(DirectCast(_PoolINI.Sections(VariantType.Array Or VariantType.String), String()))
                lst.RemoveAt(0)
                lst.Sort()
                .Items.AddRange(lst.ToArray)
                lst.Clear()

                If idx >= .Items.Count Then idx = .Items.Count - 1

                cmbBatchPool.SelectedIndex = idx
                ' Loaded explicitly because setting an index that does not change raises no
                ' SelectedIndexChanged.
                LoadBatchList(cmbBatchPool.SelectedItem)
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Saves the current batch list under the name typed in the pool combo box. Leading and
    ''' trailing spaces and tabs are removed first, and the name must pass the INI section name
    ''' test. An existing name is replaced only after Yes; No and Cancel leave the pool unchanged.
    ''' </summary>
    Private Sub btnPoolAdd_Click(sender As Object, e As EventArgs) Handles btnPoolAdd.Click
        Dim SecName As String = cmbBatchPool.Text

        If String.IsNullOrWhiteSpace(SecName) Then Return

        '- Entferne vorher Leerzeichen!
        SecName = SecName.Trim(" "c, CType(vbTab, Char))
        If Not INI.FileBase.TestSectionName(SecName) Then
            RenraRia.MessageBox.Message.Show(Me,
                                     _Resources(ResourceIndex.NotValidSectionName),
                                     _Resources(ResourceIndex.TitleSaveInPool),
                                     RenraRia.MessageBox.eIcon.Information,
                                     RenraRia.MessageBox.eButton.Ok,
                                     RenraRia.MessageBox.eButton.None,
                                     "")
            Return
        End If

        If _PoolINI.SectionExists(SecName) Then
            Select Case RenraRia.MessageBox.Message.Show(Me,
                                     _Resources(ResourceIndex.SectionNameExists) + System.Environment.NewLine + _
                                     System.Environment.NewLine + _
                                     _Resources(ResourceIndex.AskOverwrite),
                                     _Resources(ResourceIndex.TitleSaveInPool),
                                     RenraRia.MessageBox.eIcon.Question,
                                     RenraRia.MessageBox.eButton.YesNoCancel,
                                     RenraRia.MessageBox.eButton.None,
                                     "")
                Case RenraRia.MessageBox.eButton.Cancel, RenraRia.MessageBox.eButton.No
                    Return
            End Select
        End If

        _PoolINI.SectionAddIfNotExist(SecName, True)
        With _PoolINI.Item(SecName, True)
            .Clear()
            WriteBatchList(.Self)
        End With

        ReloadPool()
    End Sub

    ''' <summary>
    ''' Writes one key per batch entry, numbered from "0", with the value "Tag|Find|Replace". CR and
    ''' LF are replaced by Chr(255) and Chr(254) so multi-line text fits on one INI line;
    ''' LoadBatchList reverses this. The pool file is saved at once.
    ''' </summary>
    Private Sub WriteBatchList(sec As INI.Section)
        sec.Clear()
        For i As Integer = 0 To lstBatch.Items.Count - 1
            With DirectCast(lstBatch.Items(i), BatchEntry)
                sec.Key(i.ToString) = (.ExifTag.ToString() & "|" & .Find & "|" & .Replace) _
                                    .Replace(ControlChars.Cr, Chr(255)).Replace(ControlChars.Lf, Chr(254))
            End With
        Next

        _PoolINI.Save(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the batch list from a pool section. Empty and comment-only keys are skipped, as are
    ''' values that do not split into exactly three parts on "|" (so a find or replace text
    ''' containing "|" is not loaded) and values with an unknown tag name. EndUpdate runs in Finally
    ''' so the early exits do not leave the list frozen.
    ''' </summary>
    Private Sub LoadBatchList(SecName As String)
        With lstBatch
            .BeginUpdate()
            .Clear()

            Try
                If String.IsNullOrEmpty(SecName) Then Exit Sub

                Dim sec As INI.Section = _PoolINI.Item(SecName, True)
                If sec Is Nothing Then Exit Sub

                Dim k As INI.Key()
                k = sec.Keys
                For i As Integer = 0 To k.GetUpperBound(0)
                    If k(i).IsEmpty = False AndAlso k(i).IsCommentOnly = False Then
                        Dim val As String = k(i).Value
                        If String.IsNullOrWhiteSpace(val) = False Then
                            val = val.Replace(Chr(255), ControlChars.Cr).Replace(Chr(254), ControlChars.Lf)

                            Dim lst As String() = val.Split("|"c)
                            If lst.Length = 3 Then
                                Dim be As New BatchEntry
                                If [Enum].TryParse(lst(0), be.ExifTag) Then
                                    be.Find = lst(1)
                                    be.Replace = lst(2)

                                    lstBatch.Items.Add(be)
                                End If
                            End If
                        End If
                    End If
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Deletes the pool section named in the combo box after the same trimming as btnPoolAdd_Click;
    ''' the file itself is written on closing.
    ''' </summary>
    Private Sub btnPoolDelete_Click(sender As Object, e As EventArgs) Handles btnPoolDelete.Click
        Dim SecName As String = cmbBatchPool.Text

        If String.IsNullOrWhiteSpace(SecName) Then Return

        '- Entferne vorher Leerzeichen!
        SecName = SecName.Trim(" "c, CType(vbTab, Char))

        _PoolINI.SectionDelete(SecName)

        ReloadPool()
    End Sub

    ''' <summary>
    ''' Selecting a pool replaces the current batch list with the stored entries.
    ''' </summary>
    Private Sub cmbBatchPool_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBatchPool.SelectedIndexChanged
        LoadBatchList(cmbBatchPool.SelectedItem)
    End Sub
#End Region

End Class
