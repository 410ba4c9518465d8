' Provides the editor dialog for the sections and variables of an INI-based replace table, with
' this form's message texts localised through the RenraRia localization interface. The constructor
' takes the INI object and a start section and fills the section combo box. Picking a section
' loads its keys into the key list, and picking a key shows its value. Add, rename and delete
' actions first validate names, then change the INI object and the lists together. Value edits are
' written back when the value box loses focus or the form closes, and closing also saves the INI
' object. Message texts come from the shared _Resources array, indexed by ResourceIndex.
Imports RenraRia.Localization
Imports RenraRia.MessageBox


Partial Public Class frmReplaceEdit
    Implements ILocalizationResource

    ''' <summary>
    ''' Name under which this form's strings are looked up in the language resource. NameOf yields
    ''' just "ResourceIndex", so the value ends in "+ResourceIndex". It must stay declared above
    ''' _Resources, because shared initializers run in textual order and InitResources reads it.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "IxteRio.Dialogs.frmReplaceEdit+" & NameOf(ResourceIndex)
    ''' <summary>
    ''' Filled once when the type initialises, and replaced later by SetCultureData and
    ''' SetCurrentCultureName. Every message box in the form indexes this array with ResourceIndex.
    ''' </summary>
    Private Shared _Resources As String() = InitResources()
    ''' <summary>
    ''' Has no initializer, so the value InitResources assigns during _Resources' initialisation is
    ''' not overwritten afterwards. The same holds for _CurrentCultureName below.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Either the full culture name when strings came from a language resource section (for example
    ''' "de-DE"), or "de"/"en" when built-in texts were used.
    ''' </summary>
    Private Shared _CurrentCultureName As String
#Region "Localization of Form"
    ''' <summary>
    ''' Each member's numeric value is its slot in the resource arrays, and Enum.GetNames returns
    ''' the names in that same order. Adding a member means raising both ReDim bounds in
    ''' GetLocalResources.
    ''' </summary>
    Public Enum ResourceIndex
        MsgBoxReplaceSectionAddTitle
        MsgBoxReplaceININotInit
        MsgBoxSectionAlreadyExists
        MsgBoxSectionNameInvalidChars
        MsgBoxReplaceSectionRenameTitle
        MsgBoxSectionNotSelected
        MsgBoxAskRenameSection
        MsgBoxErrorSectionNotFound
        MsgBoxSectionDeleteTitle
        MsgBoxAskDeleteSection
        MsgBoxAddVariableTitle
        MsgBoxNoSectionActive
        MsgBoxVariableAlreadyExists
        MsgBoxVariableInvalidChars
        MsgBoxRenameVariableTitle
        MsgBoxAskRenameVariable
        MsgBoxVariableNotFound
        MsgBoxDeleteVariableTitle
    End Enum

    ''' <summary>
    ''' Builds the built-in text table from the first two letters of cultureName only. "de-AT" gives
    ''' the German texts, while "fr-FR", or any name not starting with "de", gives English. The
    ''' chosen short name goes back through CurrentCulturename. Callers that pass the literal
    ''' Nothing there discard that output.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef CurrentCulturename As String) As String()
        Dim resources As String()
        Dim current As String = Microsoft.VisualBasic.Strings.Left(cultureName, 2)
        Select Case current
            Case "de"
                ' Bound 17 gives 18 slots, one per ResourceIndex member.
                ReDim resources(17)
                resources(ResourceIndex.MsgBoxReplaceSectionAddTitle) = "Neuen Bereich zum Ersetzen anlegen"
                resources(ResourceIndex.MsgBoxReplaceININotInit) = "Das Ersetzen Ini-Objekt ist nicht initialisiert, daher kann es nicht angezeigt werden!"
                resources(ResourceIndex.MsgBoxSectionAlreadyExists) = "Der Bereich [{0}] existiert bereits. Bitte wählen Sie einen anderen Bereichsnamen."
                resources(ResourceIndex.MsgBoxSectionNameInvalidChars) = "Der Bereichsname darf {0}folgende Zeichen NICHT enthalten: []#;=~{0}Der Name [{1}] wurde daher nicht hinzugefügt!"
                resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle) = "Zu ersetzenden Bereich umbennen"
                resources(ResourceIndex.MsgBoxSectionNotSelected) = "Es ist kein Bereich ausgewählt der umbenannt werden kann."
                resources(ResourceIndex.MsgBoxAskRenameSection) = "Soll der Bereich [{0}] in den neuen Namen {1}[{2}] umbenannt werden?"
                resources(ResourceIndex.MsgBoxErrorSectionNotFound) = "Der Bereich [{0}] konnte nicht umbenannt werden, da er nicht existiert!"
                resources(ResourceIndex.MsgBoxSectionDeleteTitle) = "Bereich löschen"
                resources(ResourceIndex.MsgBoxAskDeleteSection) = "Soll der komplette Bereich [{0}] mit allen Einträgen entfernt werden?"
                resources(ResourceIndex.MsgBoxAddVariableTitle) = "Neue Variable zum Ersetzen hinzufügen"
                resources(ResourceIndex.MsgBoxNoSectionActive) = "Es ist kein Bereich ausgewählt zu dem die Variable hinzugefügt werden kann. Bitte wählen Sie zuerst einen Bereich aus."
                resources(ResourceIndex.MsgBoxVariableAlreadyExists) = "Die Variable [{0}] existiert in diesem Bereich bereits. Bitte vergeben Sie einen anderen Namen."
                resources(ResourceIndex.MsgBoxVariableInvalidChars) = "Der Variablenname darf {0}folgende Zeichen NICHT enthalten: =~{0}Der Namen [{1}] wurde daher nicht hinzugefügt!"
                resources(ResourceIndex.MsgBoxRenameVariableTitle) = "Variable umbenennen"
                resources(ResourceIndex.MsgBoxAskRenameVariable) = "Soll die Variable [{0}] in den neuen Namen [{1}] umbenannt werden?"
                resources(ResourceIndex.MsgBoxVariableNotFound) = "Die Variable [{0}] existiert nicht, es kann daher kein Kommentar gespeichert werden."
                resources(ResourceIndex.MsgBoxDeleteVariableTitle) = "Variable löschen"
                CurrentCulturename = "de"
            Case Else
                ReDim resources(17)
                resources(ResourceIndex.MsgBoxReplaceSectionAddTitle) = "Add new replace section"
                resources(ResourceIndex.MsgBoxReplaceININotInit) = "The replace ini object is not initialized, therefor it cant show the data!"
                resources(ResourceIndex.MsgBoxSectionAlreadyExists) = "The section [{0}] already exists. Please enter an other section name!"
                resources(ResourceIndex.MsgBoxSectionNameInvalidChars) = "The section name must NOT contain the following chars: []#;=~{0}The name [{1}] will not be added!"
                resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle) = "Rename replace section"
                resources(ResourceIndex.MsgBoxSectionNotSelected) = "Please select a section to rename it."
                resources(ResourceIndex.MsgBoxAskRenameSection) = "Do you want to rename the section [{0}] {1}to {1}the new name [{2}]?"
                resources(ResourceIndex.MsgBoxErrorSectionNotFound) = "The desired section [{0}] could NOT be found. Please make sure the section exists and try again."
                resources(ResourceIndex.MsgBoxSectionDeleteTitle) = "Delete section"
                resources(ResourceIndex.MsgBoxAskDeleteSection) = "Do you want to delete the section [{0}] with all of its entries?"
                resources(ResourceIndex.MsgBoxAddVariableTitle) = "Add new variable to replace"
                resources(ResourceIndex.MsgBoxNoSectionActive) = "There is no section active to add a variable to it. Please select a section first."
                resources(ResourceIndex.MsgBoxVariableAlreadyExists) = "The variable [{0}] already exists in this section. Please choose a different name."
                resources(ResourceIndex.MsgBoxVariableInvalidChars) = "The variable name must NOT contain the following chars: =~{0}The name [{1}] will not be added!"
                resources(ResourceIndex.MsgBoxRenameVariableTitle) = "Rename variable"
                resources(ResourceIndex.MsgBoxAskRenameVariable) = "Do you want to rename the variable [{0}] to the new name [{1}]?"
                resources(ResourceIndex.MsgBoxVariableNotFound) = "The variable [{0}] could NOT be found, make sure the variable exists. Unable to continue."
                resources(ResourceIndex.MsgBoxDeleteVariableTitle) = "Delete variable"
                CurrentCulturename = "en"
        End Select

        Return resources
    End Function

    ''' <summary>
    ''' Returns the resource key names in enum order, which is the same order as the value arrays.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Used as the shared initializer of _Resources and also called by the constructor. If the
    ''' language resource holds a section for the current culture, its entries are merged over the
    ''' built-in texts by enum name, and the full culture name is recorded. Otherwise the built-in
    ''' table is returned, and GetLocalResources sets _CurrentCultureName to "de" or "en".
    ''' </summary>
    Private Shared Function InitResources() As String()

        _LocalizationBase = LocalizationBase.LanguageResource

        Dim current As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then
            Dim resources = _LocalizationBase.LoadResourceDataSection(current, _ResourceClassName)

            If resources IsNot Nothing Then
                _CurrentCultureName = current
                ' Built-in texts are passed as the base, so entries the section lacks keep their
                ' local wording.
                Return LanguageResourceBase.LoadLocalizationFromSection(resources, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(current, Nothing))
            End If
        End If

        Return GetLocalResources(current, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Exposes the lookup name used for this form's section in the language resource.
    ''' </summary>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Lists the two cultures that GetLocalResources has its own branches for.
    ''' </summary>
    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String(1) {"en", "de"}
    End Function

    ''' <summary>
    ''' Falls back to "de" when the application culture starts with "de", and otherwise to an empty
    ''' name, if no culture has been recorded yet.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        Return If(_CurrentCultureName IsNot Nothing, _CurrentCultureName, If(My.Application.Culture.Name.StartsWith("de"), "de", ""))
    End Function

    ''' <summary>
    ''' Ignores cultureName and always reports the texts currently in use. The values are a clone,
    ''' so a caller editing its copy cannot change the live _Resources array. When _Resources is
    ''' unset, it reports the built-in texts for the current culture name instead.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef resourceNames As String(), ByRef Values As String()) _
        As Boolean Implements ILocalizationResource.GetCultureData

        resourceNames = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts for cultureName and overlays every value whose name parses as
    ''' a ResourceIndex member. Names that don't parse are skipped, so those slots keep their
    ''' built-in wording. Values must have at least as many entries as resourceNames. The result
    ''' becomes the live table, and cultureName is recorded as the current culture.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, resourceNames As String(), Values As String()) As Boolean _
        Implements ILocalizationResource.SetCultureData

        Dim _Names As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim resources As String() = GetLocalResources(cultureName, Nothing)

        For i = 0 To resourceNames.GetUpperBound(0)
            Dim resourceEnum As ResourceIndex

            If [Enum].TryParse(resourceNames(i), resourceEnum) Then
                ' The parsed enum value is used directly as the array slot.
                resources(resourceEnum) = Values(i)
            End If
        Next i

        _CurrentCultureName = cultureName
        _Resources = resources
        Return True
    End Function

    ''' <summary>
    ''' Switches the live texts to CultureName. Strings come from the language resource section when
    ''' it exists and yields a table, merged over the built-in texts as in InitResources. Otherwise
    ''' the built-in texts are used, with the short culture name recorded through the ByRef
    ''' argument.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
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


#Region "Variables"
    ''' <summary>
    ''' The whole INI object being edited, which the caller passes in. FormClosing saves it.
    ''' </summary>
    Private mv_oINIReplace As INI.FileBase = Nothing
    ''' <summary>
    ''' The section whose keys lstKey shows. It is Nothing when no section is selected, which
    ''' KeyAdd, KeyRename, KeyDelete and SectionRename check before acting.
    ''' </summary>
    Private mv_oINISection As INI.Section = Nothing
    ''' <summary>
    ''' The deleted section's name, kept by SectionDelete so that lstBereich_TextChanged can spot
    ''' the combo text reverting to it.
    ''' </summary>
    Private mv_OldSection As String
    ''' <summary>
    ''' The section shown after a delete, which lstBereich_TextChanged puts back into the combo
    ''' text.
    ''' </summary>
    Private mv_NewSection As String
    ''' <summary>
    ''' Set by SectionDelete and cleared by lstBereich_TextChanged after it has replaced the text
    ''' once.
    ''' </summary>
    Private mv_bDrawAfterDelete As Boolean = False
#End Region

#Region "Init"

    Public Sub New()
        InitializeComponent()
        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
    End Sub

    ''' <summary>
    ''' The list keeps every section name from the INI object except the first two entries that
    ''' Sections returns. Setting SelectedItem to sSection raises SelectedIndexChanged, which loads
    ''' that section's keys. sSection must not be Nothing when an INI object is given, because its
    ''' Length is read.
    ''' </summary>
    Public Sub New(ByRef oINIReplace As INI.FileBase, ByRef sSection As String)
        ' Refreshes the shared _LocalizationBase and, on the built-in path, the recorded culture
        ' name. _Resources keeps the table set when the type initialised.
        InitResources()
        InitializeComponent()
        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        mv_oINIReplace = oINIReplace

        If mv_oINIReplace IsNot Nothing Then
            ' The active section is set from the caller's name before the lists exist, so key
            ' actions have a target even if nothing gets selected below.
            mv_oINISection = mv_oINIReplace.Item(sSection, True)

            Dim sSections As String() = mv_oINIReplace.Sections(VariantType.Array Or VariantType.String)
            Me.lstBereich.Items.AddRange(sSections)

            ' With a single section nothing is removed, so that one entry stays listed.
            If sSections.Length > 1 Then
                Me.lstBereich.Items.Remove(sSections(0))
                Me.lstBereich.Items.Remove(sSections(1))
            End If

            If sSection.Length > 0 Then
                Me.lstBereich.SelectedItem = sSection
            End If
        End If
    End Sub

#End Region

#Region "Sectionhandling"

    ''' <summary>
    ''' Enter in the combo box adds a section with the typed text. Suppressing the key press stops
    ''' the Enter from also reaching the control.
    ''' </summary>
    Private Sub lstBereich_KeyDown(sender As Object, e As KeyEventArgs) Handles lstBereich.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                SectionAdd(Me.lstBereich.Text)
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' A cleared selection drops the active section and empties the key list. A selected name that
    ''' the INI object does not hold leaves both the active section and the key list unchanged.
    ''' </summary>
    Private Sub lstBereich_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstBereich.SelectedIndexChanged
        If Me.lstBereich.SelectedItem Is Nothing Then
            mv_oINISection = Nothing
            Me.lstKey.Items.Clear()
        Else
            If mv_oINIReplace.SectionExists(DirectCast(Me.lstBereich.SelectedItem, String)) Then
                With mv_oINIReplace
                    mv_oINISection = .Item(DirectCast(Me.lstBereich.SelectedItem, String), True)
                    Me.lstKey.Items.Clear()
                    Me.lstKey.Items.AddRange(mv_oINISection.KeyNames)
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both Delete and Ctrl+D remove the selected key from the key list.
    ''' </summary>
    Private Sub lstKey_KeyDown(sender As Object, e As KeyEventArgs) Handles lstKey.KeyDown
        Select Case e.KeyData
            Case Keys.Delete, Keys.Control + Keys.D
                KeyDelete(CStr(Me.lstKey.SelectedItem))
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Enter adds the typed name as a new key, and Ctrl+D deletes the key selected in the list, not
    ''' the typed name.
    ''' </summary>
    Private Sub txtKey_KeyDown(sender As Object, e As KeyEventArgs) Handles txtKey.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                KeyAdd(Me.txtKey.Text)
                e.Handled = True
                e.SuppressKeyPress = True
            Case Keys.Control + Keys.D
                KeyDelete(CStr(Me.lstKey.SelectedItem))
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Each change of the key selection, including those caused by add, rename and delete,
    ''' refreshes the value and name boxes.
    ''' </summary>
    Private Sub lstKey_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstKey.SelectedIndexChanged
        ReplaceKeySet(CStr(Me.lstKey.SelectedItem))
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the edited value back into the selected key as soon as focus leaves the value box, so
    ''' switching keys does not lose the edit. This is the inverse of the replacement that
    ''' ReplaceKeySet makes when it shows the value.
    ''' </summary>
    Private Sub txtValue_Leave(sender As Object, e As EventArgs) Handles txtValue.Leave
        If Me.lstKey.SelectedIndex <> -1 Then
            If DirectCast(Me.lstKey.SelectedItem, String).Length > 0 Then
                mv_oINISection.Item(DirectCast(Me.lstKey.SelectedItem, String)).Value = Replace(txtValue.Text, "", Chr(255) & Chr(254))
            End If
        End If
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        SectionAdd(Me.lstBereich.Text)
    End Sub

    Private Sub btnDel_Click(sender As Object, e As EventArgs) Handles btnDel.Click
        SectionDelete(Me.lstBereich.Text)
    End Sub

    Private Sub btnRen_Click(sender As Object, e As EventArgs) Handles btnRen.Click
        SectionRename(Me.lstBereich.Text)
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: INI object present, name not already in use, then no '[', ']',
    ''' '=' or '~' in the name. Only a name that passes all three is added to the INI object and the
    ''' combo box.
    ''' </summary>
    Private Sub SectionAdd(ByRef sSection As String)
        If mv_oINIReplace Is Nothing Then
            Message.ShowPopup(10, _Resources(ResourceIndex.MsgBoxReplaceININotInit), _Resources(ResourceIndex.MsgBoxReplaceSectionAddTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return
        Else
            Select Case mv_oINIReplace.SectionExists(sSection)
                Case True
                    ' No Return here, so an existing name falls through to the selection below and
                    ' that section becomes the active one.
                    Message.ShowPopup(10, String.Format(_Resources(ResourceIndex.MsgBoxSectionAlreadyExists), sSection), _Resources(ResourceIndex.MsgBoxReplaceSectionAddTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                Case Else
                    Select Case True
                        Case sSection.Contains("["), sSection.Contains("]"), sSection.Contains("="), sSection.Contains("~")
                            Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxSectionNameInvalidChars), Environment.NewLine, sSection), _Resources(ResourceIndex.MsgBoxReplaceSectionAddTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                            Return
                        Case Else
                            With mv_oINIReplace
                                .SectionAdd(sSection, True)
                                Me.lstBereich.Items.Add(sSection)
                            End With
                    End Select
            End Select
        End If

        ' Selecting the name raises SelectedIndexChanged, which makes the new or existing section
        ' active and loads its keys.
        Me.lstBereich.SelectedItem = sSection
    End Sub

    ''' <summary>
    ''' Renames the active section, not the one the typed text names: sSection is the new name.
    ''' After the INI and character checks, the user confirms with Yes as the default. The combo
    ''' entry at the old name's position and the section object are then renamed together, so the
    ''' list and the INI object stay in step.
    ''' </summary>
    Private Sub SectionRename(ByRef sSection As String)
        If mv_oINIReplace Is Nothing Then
            Message.ShowPopup(10, _Resources(ResourceIndex.MsgBoxReplaceININotInit), _Resources(ResourceIndex.MsgBoxReplaceSectionAddTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return
        Else
            If mv_oINISection Is Nothing Then
                Message.Show(_Resources(ResourceIndex.MsgBoxSectionNotSelected), _Resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                Return
            Else
                Select Case True
                    Case sSection.Contains("["), sSection.Contains("]"), sSection.Contains("="), sSection.Contains("~")
                        Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxSectionNameInvalidChars), Environment.NewLine, sSection), _Resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                        Return
                    Case Else
                        Dim sIndex As Integer
                        Dim dlg As eButton = Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxAskRenameSection), mv_oINISection.Name, Environment.NewLine, sSection), _Resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle), eIcon.Question, eButton.YesNo, eButton.Yes, "")
                        Select Case True
                            Case dlg = eButton.Yes
                                ' The old name is only looked up when the INI object still holds
                                ' it. Otherwise nothing is renamed and no message is shown.
                                If mv_oINIReplace.SectionExists(mv_oINISection.Name) Then
                                    sIndex = lstBereich.Items.IndexOf(mv_oINISection.Name)
                                    If sIndex > -1 Then
                                        With lstBereich.Items
                                            .Item(sIndex) = sSection
                                            mv_oINISection.Name = sSection
                                        End With
                                    Else
                                        Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxErrorSectionNotFound), Environment.NewLine, mv_oINISection.Name), _Resources(ResourceIndex.MsgBoxReplaceSectionRenameTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                                    End If
                                End If
                        End Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the section named by the combo text after a confirmation whose default button is No.
    ''' A name that the INI object does not hold does nothing.
    ''' </summary>
    Private Sub SectionDelete(ByRef sSection As String)
        If mv_oINIReplace.SectionExists(sSection) Then
            Dim i As Integer
            Dim dlg As eButton = Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxAskDeleteSection), sSection), _Resources(ResourceIndex.MsgBoxSectionDeleteTitle), eIcon.Question, eButton.YesNo, eButton.No, "")
            Select Case dlg
                Case eButton.Yes
                    If mv_oINIReplace Is Nothing Then
                        Message.Show(_Resources(ResourceIndex.MsgBoxReplaceININotInit), _Resources(ResourceIndex.MsgBoxSectionDeleteTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        Return
                    End If

                    ' The combo entry is only removed when the INI object reports that the delete
                    ' succeeded, so the list never drops a section that is still stored.
                    If mv_oINIReplace.SectionDelete(sSection) Then
                        i = 0
                        With Me.lstBereich.Items
                            Try
                                ' A name missing from the list gives -1, so RemoveAt throws and
                                ' the Catch ends the method.
                                i = .IndexOf(sSection)

                                Me.lstBereich.BeginUpdate()
                                .RemoveAt(i)
                                Me.lstBereich.EndUpdate()
                            Catch
                                Me.lstBereich.EndUpdate()
                                Return
                            End Try

                            Select Case i
                                Case -1
                                    Return
                            End Select

                            Select Case .Count
                                Case 0
                                    Return
                            End Select

                            ' Selects the entry that moved into the deleted slot, or the new last
                            ' entry. For example, deleting C from A, B, C gives i = 2 and Count =
                            ' 2, so i becomes 1 and B is selected. Deleting A gives i = 0, so B is
                            ' selected.
                            If i >= .Count Then : i = .Count - 1
                            End If

                            ' I = Index of Item
                            Me.lstBereich.Text = Me.lstBereich.Items(i)
                            Me.lstBereich.SelectedIndex = i
                            ' Arms lstBereich_TextChanged: if the combo text later shows the
                            ' deleted name again, it is replaced once by the neighbour chosen
                            ' here.
                            mv_OldSection = sSection
                            mv_NewSection = Me.lstBereich.Items(i)

                            mv_bDrawAfterDelete = True

                            Me.lstBereich.EndUpdate()
                        End With
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Acts only once after a delete. The first time the combo text equals the deleted name, the
    ''' flag is cleared and the text is set to the section picked by SectionDelete.
    ''' </summary>
    Private Sub lstBereich_TextChanged(sender As Object, e As EventArgs) Handles lstBereich.TextChanged
        If mv_bDrawAfterDelete = True Then
            If CType(sender, ComboBox).Text = mv_OldSection Then
                mv_bDrawAfterDelete = False
                CType(sender, ComboBox).Text = mv_NewSection
            End If
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves the section group, the combo text is reset to the active section's name,
    ''' discarding any half-typed name. With no active section, the NullReferenceException is
    ''' swallowed and the text stays as it is.
    ''' </summary>
    Private Sub lstBereich_Leave(sender As Object, e As EventArgs) Handles grpBereich.Leave
        Try
            Me.lstBereich.Text = mv_oINISection.Name
        Catch exc As NullReferenceException
            'nop
        End Try
    End Sub

#End Region

#Region "KeyHandling"
    Private Sub btnAddKey_Click(sender As Object, e As EventArgs) Handles btnAddKey.Click
        KeyAdd(Me.txtKey.Text)
    End Sub
    ''' <summary>
    ''' Adds the typed name as a key with an empty value to the active section. It refuses when no
    ''' section is active, when the name already exists, or when the name contains '[', ']', '=' or
    ''' '~'. Selecting the new list entry raises SelectedIndexChanged, so the value box is refreshed
    ''' for it.
    ''' </summary>
    Private Sub KeyAdd(ByRef sKey As String)
        If mv_oINISection Is Nothing Then
            Message.Show(_Resources(ResourceIndex.MsgBoxNoSectionActive), _Resources(ResourceIndex.MsgBoxAddVariableTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return
        Else
            Select Case mv_oINISection.KeyExists(sKey)
                Case True
                    Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxVariableAlreadyExists), sKey), _Resources(ResourceIndex.MsgBoxAddVariableTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                Case Else
                    Select Case True
                        Case sKey.Contains("["), sKey.Contains("]"), sKey.Contains("="), sKey.Contains("~")
                            Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxVariableInvalidChars), Environment.NewLine, sKey), _Resources(ResourceIndex.MsgBoxAddVariableTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                            Return
                        Case Else
                            With mv_oINISection
                                .Key(sKey) = ""
                                Me.lstKey.Items.Add(sKey)
                                Me.lstKey.SelectedItem = sKey
                            End With
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Renames the key selected in the list to sKey, which btnRenKey passes from the name box. The
    ''' new name must not already exist in the active section and must pass the character check. The
    ''' confirmation defaults to No. The list entry and the INI key are then renamed together.
    ''' </summary>
    Private Sub KeyRename(ByRef sKey As String)
        If mv_oINISection Is Nothing Then
            Message.Show(_Resources(ResourceIndex.MsgBoxNoSectionActive), _Resources(ResourceIndex.MsgBoxRenameVariableTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return
        Else
            Select Case mv_oINISection.KeyExists(sKey)
                Case True
                    Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxVariableAlreadyExists), sKey), _Resources(ResourceIndex.MsgBoxRenameVariableTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                    Return
                Case Else
                    Select Case True
                        Case sKey.Contains("["), sKey.Contains("]"), sKey.Contains("="), sKey.Contains("~")
                            Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxVariableInvalidChars), Environment.NewLine, sKey), _Resources(ResourceIndex.MsgBoxRenameVariableTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                            Return
                        Case Else
                            Dim I As Integer
                            Dim item As String
                            Dim dlg As eButton = Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxAskRenameVariable), CType(Me.lstKey.SelectedItem, String), sKey), _Resources(ResourceIndex.MsgBoxRenameVariableTitle), eIcon.Question, eButton.YesNo, eButton.No, "")
                            Select Case True
                                Case dlg = eButton.Yes
                                    ' The selected key must still exist in the section. Otherwise
                                    ' the rename is dropped without a message.
                                    If mv_oINISection.KeyExists(CStr(Me.lstKey.SelectedItem)) Then
                                        item = CStr(Me.lstKey.SelectedItem)
                                        I = Me.lstKey.SelectedIndex
                                        If I > -1 Then
                                            With lstKey.Items
                                                .Item(I) = sKey
                                                mv_oINISection.Item(item).Name = sKey
                                                ' Setting Sorted to True again while it is already
                                                ' True does nothing, so it is switched off and on to
                                                ' re-sort the renamed entry into place.
                                                Me.lstKey.Sorted = False
                                                Me.lstKey.Sorted = True
                                                ' Refreshes the value and name boxes, because the
                                                ' list's own selection events may not fire for an
                                                ' in-place rename.
                                                ReplaceKeySet(sKey)
                                            End With
                                        Else
                                            Message.Show(String.Format(_Resources(ResourceIndex.MsgBoxVariableNotFound), Environment.NewLine, CStr(Me.lstKey.SelectedItem)), _Resources(ResourceIndex.MsgBoxRenameVariableTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                                        End If
                                    End If
                            End Select
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Deletes a key from the active section, and then from the list only if the INI object reports
    ''' success. A name the section does not hold does nothing. The following selection uses the
    ''' same neighbour rule as SectionDelete: the entry that moved into the freed slot, or the new
    ''' last entry.
    ''' </summary>
    Private Sub KeyDelete(ByRef sKey As String)
        If mv_oINISection Is Nothing Then
            Message.Show(_Resources(ResourceIndex.MsgBoxNoSectionActive), _Resources(ResourceIndex.MsgBoxDeleteVariableTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Return
        Else
            If mv_oINISection.KeyExists(sKey) Then
                If mv_oINISection.KeyDelete(sKey) Then
                    Dim i As Integer = 0
                    With Me.lstKey.Items
                        Try
                            ' A key missing from the list gives -1, so RemoveAt throws and the
                            ' Catch ends the method.
                            i = .IndexOf(sKey)

                            Me.lstKey.BeginUpdate()
                            .RemoveAt(i)
                            Me.lstKey.EndUpdate()
                        Catch
                            Me.lstKey.EndUpdate()
                            Return
                        End Try

                        Select Case i
                            Case -1
                                Return
                        End Select

                        Select Case .Count
                            Case 0
                                Return
                        End Select

                        If i >= .Count Then : i = .Count - 1
                        End If

                        Me.lstKey.Text = Me.lstKey.Items(i)
                        ' Selecting the neighbour raises SelectedIndexChanged, so its value is
                        ' shown straight away.
                        Me.lstKey.SelectedIndex = i
                    End With
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With no key selected, only the value box is cleared and the name box keeps its text.
    ''' Otherwise the value is read with an empty default, so a missing key shows as blank. The name
    ''' box is set from sKey rather than from the list.
    ''' </summary>
    Private Sub ReplaceKeySet(ByRef sKey As String)
        Select Case Me.lstKey.SelectedIndex
            Case -1
                Me.txtValue.Text = ""
            Case Else
                'Replace extended keys
                Me.txtValue.Text = Replace(mv_oINISection.KeyExt(DirectCast(Me.lstKey.SelectedItem, String), ""), Chr(255) & Chr(254), "")
                Me.txtKey.Text = sKey
        End Select
    End Sub

    Private Sub btnDelKey_Click(sender As Object, e As EventArgs) Handles btnDelKey.Click
        KeyDelete(CStr(Me.lstKey.SelectedItem))
    End Sub

    Private Sub btnRenKey_Click(sender As Object, e As EventArgs) Handles btnRenKey.Click
        KeyRename(Me.txtKey.Text)
    End Sub

    ''' <summary>
    ''' Commits a pending value edit and records the selected section's name in the INI object
    ''' before saving, so edits reach storage even when focus never left the value box.
    ''' </summary>
    Private Sub frmVarUeber_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.lstKey.SelectedIndex > -1 Then
            mv_oINISection.Item(DirectCast(Me.lstKey.SelectedItem, String)).Value = Replace(txtValue.Text, "", Chr(255) & Chr(254))
        End If
        If Me.lstBereich.SelectedIndex > -1 Then
            mv_oINIReplace.Item("", True).Key("") = CStr(Me.lstBereich.SelectedItem)
        End If
        mv_oINIReplace.Save(False)
    End Sub

    ''' <summary>
    ''' Runs the import dialog on the INI object and then rebuilds both lists from scratch. The
    ''' first two section entries are removed here even when fewer than two exist. The previously
    ''' selected section is re-selected by exact name if it survived the import; otherwise the first
    ''' entry is selected, or none if the list is empty.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Dim sSections As String()
        Dim sectionName As String = Nothing
        If Me.lstBereich.SelectedItem IsNot Nothing Then
            sectionName = Me.lstBereich.SelectedItem.ToString()
        End If
        Import2INI.Dialog(mv_oINIReplace, {"[REPLACE]"}, Me)
        sSections = mv_oINIReplace.Sections(VariantType.Array Or VariantType.String)
        Me.lstBereich.Items.Clear()
        ' The key list is cleared here, because the re-selection below refills it through
        ' SelectedIndexChanged.
        Me.lstKey.Items.Clear()
        Me.lstBereich.Items.AddRange(sSections)

        Me.lstBereich.Items.Remove(sSections(0))
        Me.lstBereich.Items.Remove(sSections(1))

        If sectionName IsNot Nothing AndAlso mv_oINIReplace.SectionExists(sectionName) Then
            Me.lstBereich.SelectedIndex = Me.lstBereich.FindStringExact(sectionName)
        Else
            Try
                If Me.lstBereich.Items.Count > 0 Then
                    Me.lstBereich.SelectedIndex = 0
                Else
                    Me.lstBereich.SelectedIndex = -1
                End If
            Catch
            End Try
        End If
    End Sub

#End Region
End Class
