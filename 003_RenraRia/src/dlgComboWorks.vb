Imports RenraRia.Localization

Public Class dlgComboWorks
    Implements ILocalizationResource
    Shared ReadOnly _ResourceClassName As String = "IxteRio.dlgComboWorks"
    ''' <summary>
    ''' Shared initializers run in textual order, so _ResourceClassName is already set when
    ''' _ProvideLocalization runs here and passes it to LoadResourceDataSection.
    ''' </summary>
    Shared _Resources As String() = _ProvideLocalization()

    ''' <summary>
    ''' Each member's position is its index into _Resources and into the arrays built by
    ''' GetLocalResources, so all of them must keep the same five entries in this order.
    ''' </summary>
    Enum ResourceIndex
        TitleNewTextKeyword
        TextKeywordExists
        AskOverride
        TitleDeleteTextKeyword
        AskTextKeywordDelete
    End Enum

    'Variables for sending events to parent object
    Event SetCombobox_Text(ByVal strText As String)
    Event ReplaceText(ByVal strText As String)
    Event AppendText(ByVal strText As String)
    Event ChangeInsert(ByVal bIsInserted As Boolean)

    'INI File
    Dim mv_INISection As INI.Section

    Dim mv_oComboBox As ComboBox
    Dim mv_oTextBox As TextBox

    Dim mv_bInsert As Boolean

    ''' <summary>
    ''' If any argument is Nothing the form closes at once and the fields below stay unset.
    ''' </summary>
    Public Sub New(ByVal comboBox As ComboBox, ByVal textBox As TextBox, ByVal IniSection As INI.Section, ByVal bInsert As Boolean)

        InitializeComponent()

        Me.HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        If comboBox Is Nothing Then Me.Close() : Exit Sub
        If textBox Is Nothing Then Me.Close() : Exit Sub
        If IniSection Is Nothing Then Me.Close() : Exit Sub

        mv_INISection = IniSection

        mv_oComboBox = comboBox
        mv_oTextBox = textBox

        mv_bInsert = bInsert

        ' Every key of the section becomes a list entry, and the keyword box starts with the
        ' caller's combobox text.
        txtcmbKeyWord.Items.AddRange(mv_INISection.KeyNames())
        txtcmbKeyWord.Text = comboBox.Text

        ' FindStringExact returns -1 when the text is not one of the keys, which leaves nothing
        ' selected and skips loading a value.
        If comboBox.SelectedIndex > -1 Then
            txtcmbKeyWord.SelectedIndex = txtcmbKeyWord.FindStringExact(comboBox.SelectedItem)
        Else
            txtcmbKeyWord.SelectedIndex = txtcmbKeyWord.FindStringExact(comboBox.Text)
        End If

        If (txtcmbKeyWord.SelectedIndex > -1) Then
            ' Stored values hold line breaks as the two-character marker Chr(255) & Chr(254),
            ' written by btnKeyNew and btnKeyReplace; here the marker is removed before the value
            ' is shown.
            txtTextValue.Text = mv_INISection.KeyExt(txtcmbKeyWord.SelectedItem, "").Replace(Chr(255) & Chr(254), "")
        End If

        chkInsert.Checked = bInsert

    End Sub

    ''' <summary>
    ''' When the dialog is disposed, the parent receives the last keyword text so it can update its
    ''' own combobox.
    ''' </summary>
    Private Sub disposedEVH(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        RaiseEvent SetCombobox_Text(txtcmbKeyWord.Text)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

#Region "Interface Implementation"

    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    Public Shared Function GetLocalResources(Optional cultureName As String = "", Optional ByRef currentCultureName As String = Nothing) As String()
        Dim res As String()

        ' Only the first two letters of the culture name are compared, so "de-DE" and "de-AT" both
        ' give German, and an empty name falls to English.
        Select Case Microsoft.VisualBasic.Strings.Left(cultureName, 2)
            Case "de"
                ' Only TitleNewTextKeyword has built-in text; the other four entries are empty
                ' strings.
                res = {"Neuen Text-Platzhalter festlegen", "", "", "", ""}
                currentCultureName = "de"
            Case Else
                res = {"Assign new text keyword", "", "", "", ""}
                currentCultureName = "en"
        End Select

        Return res
    End Function

    Private Shared Shadows Function _ProvideLocalization() As String()

        _LocalizationBase = LocalizationBase.LanguageResource

        ' The null-conditional call leaves Data as Nothing when no language resource base is set,
        ' which leads to the built-in strings below.
        Dim Data As INI.Section = _LocalizationBase?.LoadResourceDataSection(My.Application.Culture.Name, _ResourceClassName)

        If Data IsNot Nothing Then

            _CurrentCultureName = My.Application.Culture.Name

            ' The built-in strings for the current culture are passed as defaults for the names
            ' looked up in the section.
            Return LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(My.Application.Culture.Name))

        End If

        ' If the application is build in localized mode no data section will be found in the current assembly.
        Return GetLocalResources(My.Application.Culture.Name, _CurrentCultureName)

    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Shared _CurrentCultureName As String

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Dim res As String() = {"de", "en"}

        Return res
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' A culture name set by loading or by SetCultureData wins; otherwise "de" or "en" is
        ' derived from the application culture.
        If Not _CurrentCultureName Is Nothing Then Return _CurrentCultureName

        If My.Application.Culture.Name.StartsWith("de") Then
            Return "de"
        Else
            Return "en"
        End If
    End Function

    Private Function GetCultureData(cultureName As String, ByRef ResourceList As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData

        ResourceList = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName())
        Else
            ' A copy is handed out so that the caller cannot change the shared array through
            ' Values.
            Values = CType(_Resources.Clone(), String())
        End If

        Return True

    End Function

    Private Function SetCultureData(cultureName As String, ResourceList As String(), Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim resNames As String() = [Enum].GetNames(GetType(ResourceIndex))
        ' Starts from the built-in strings of the requested culture and overwrites only the
        ' entries named in ResourceList; names that are not ResourceIndex members are skipped. For
        ' example, ResourceList {"AskOverride"} with Values {"Proceed?"} sets myVals(2). Values
        ' needs at least as many entries as ResourceList.
        Dim myVals As String() = GetLocalResources(cultureName)

        For i As Integer = 0 To ResourceList.GetUpperBound(0)
            Dim indx As ResourceIndex

            If Not [Enum].TryParse(ResourceList(i), indx) Then Continue For

            myVals(indx) = Values(i)
        Next

        _CurrentCultureName = cultureName
        _Resources = myVals

        Return True
    End Function

    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim Section As INI.Section = Nothing
        ' Section data for the culture is preferred; if there is none, or it yields Nothing, the
        ' built-in strings are used and GetLocalResources stores "de" or "en" in
        ' _CurrentCultureName.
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
    ' end of Interface Implementation

    Private Sub txtcmbKeyWord_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcmbKeyWord.SelectedIndexChanged

        ' Clearing the keyword text when nothing is selected keeps the box from showing a stale
        ' key.
        If (txtcmbKeyWord.SelectedIndex = -1) Then
            txtcmbKeyWord.Text = ""
        Else
            txtTextValue.Text = mv_INISection.KeyExt(txtcmbKeyWord.SelectedItem, "").Replace(Chr(255) & Chr(254), "")
        End If
    End Sub

    Private Sub btnKeyNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyNew.Click

        Dim intTextLen As Integer = txtcmbKeyWord.Text.Length
        Dim intLoop As Integer = 0
        Dim strKey As String

        ' intLoop is always 0, so this only checks that the text is not empty; text made only of
        ' spaces or tabs passes and trims to an empty key.
        If (intTextLen <> intLoop) Then

            strKey = txtcmbKeyWord.Text.Trim({" "c, ControlChars.Tab})

            ' An existing key is overwritten only after the user answers Yes; a new key is also
            ' added to the list.
            If mv_INISection.KeyExists(strKey) = True Then

                If RenraRia.MessageBox.Message.Show(Me, String.Concat(_Resources(ResourceIndex.TextKeywordExists), vbCrLf & vbCrLf, _Resources(ResourceIndex.AskOverride)), _Resources(ResourceIndex.TitleNewTextKeyword), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "") = RenraRia.MessageBox.eButton.No Then Exit Sub

            Else
                txtcmbKeyWord.Items.Add(strKey)
            End If

            ' Line breaks are encoded before storing, e.g. "A" & vbCrLf & "B" is stored as "A" &
            ' Chr(255) & Chr(254) & "B".
            mv_INISection.Key(strKey) = Replace(txtTextValue.Text, vbCrLf, Chr(255) & Chr(254))

        End If

    End Sub

    Private Sub btnKeyDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyDelete.Click

        Dim intTextLen As Integer = txtcmbKeyWord.Text.Length
        Dim intLoop As Integer = 0
        Dim strKey As String

        ' Both branches leave the loop, so the body runs at most once and acts as an If.
        While (intTextLen <> intLoop)

            strKey = txtcmbKeyWord.Text.Trim({" "c, ControlChars.Tab})

            If mv_INISection.KeyExists(strKey) = True Then

                ' Any answer other than Yes, including closing the message box, keeps the key.
                If RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.AskTextKeywordDelete), _Resources(ResourceIndex.TitleDeleteTextKeyword), RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "") <> RenraRia.MessageBox.eButton.Yes Then Exit Sub

                ' The list entry is removed before the key is deleted from the section, which
                ' keeps the list and the section in step.
                txtcmbKeyWord.Items.RemoveAt(txtcmbKeyWord.FindStringExact(strKey))
                mv_INISection.KeyDelete(strKey)

                Exit While
            Else
                Exit While
            End If

        End While
    End Sub

    Private Sub btnKeyReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyReplace.Click

        Dim strKey As String

        ' Unlike btnKeyNew, whitespace-only text is rejected, and an existing key is overwritten
        ' without asking.
        If String.IsNullOrWhiteSpace(txtcmbKeyWord.Text) Then Exit Sub

        strKey = txtcmbKeyWord.Text.Trim({" "c, ControlChars.Tab})
        If Not mv_INISection.KeyExists(strKey) Then txtcmbKeyWord.Items.Add(strKey)
        mv_INISection.Key(strKey) = txtTextValue.Text.Replace(vbCrLf, Chr(255) & Chr(254))

    End Sub

    Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        ' The parent decides how the text is used; the dialog itself only raises the event.
        RaiseEvent ReplaceText(txtTextValue.Text)
    End Sub

    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        RaiseEvent AppendText(txtTextValue.Text)
    End Sub

    Private Sub chkInsert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInsert.CheckedChanged
        ' The parent is told about each change of the insert option, and the constructor's initial
        ' setting can raise this as well.
        RaiseEvent ChangeInsert(chkInsert.Checked)
    End Sub
End Class
