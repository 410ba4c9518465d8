Imports RenraRia.Localization

Partial Public Class dlgFileProperties
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Picks one of two built-in text tables by the first two characters of cultureName and returns
    ''' the name of the chosen culture through usedCultureName. Each table holds 75 texts, one per
    ''' ResourceIndex member in declaration order, so code can read data(n) with n As ResourceIndex.
    ''' Callers that pass Nothing for usedCultureName discard that name.
    ''' </summary>
    Public Shared Function GetLocalResources(cultureName As String, ByRef usedCultureName As String) As String()
        Dim result() As String
        ' Only the first two characters are compared, so culture names that share those characters
        ' get the same table.
        If Strings.Left(cultureName, 2) = "" Then
            result = New String() {
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
            usedCultureName = ""
        Else
            result = New String() {
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
            usedCultureName = ""
        End If
        Return result
    End Function

    ''' <summary>
    ''' Loads the texts for the application's current culture. If the shared language resource holds
    ''' a section for this class and culture, that section is read together with the built-in table
    ''' for the same culture. Otherwise the built-in table alone is returned. Both paths set
    ''' _CurrentCultureName: the file path sets it directly, and the fallback sets it through the
    ''' ByRef argument.
    ''' </summary>
    Private Shared Function LoadLocalizedResources() As String()
        ' The shared language resource is read again on every load, so a change to
        ' LocalizationBase.LanguageResource takes effect on the next load.
        _LocalizationBase = LocalizationBase.LanguageResource

        Dim localizedData As INI.Section
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            localizedData = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            ' _CurrentCultureName takes the requested culture only when a section was found for
            ' it. The enum names serve as the keys to look up, so their order fixes the order of
            ' the returned texts.
            If localizedData IsNot Nothing Then _CurrentCultureName = cultureName : Return LanguageResourceBase.LoadLocalizationFromSection(localizedData, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
        End If

        ' Fallback: the ByRef argument writes the culture of the chosen built-in table into
        ' _CurrentCultureName.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' The enum member names are the keys of the texts, both in resource sections and in
    ''' GetCultureData and SetCultureData.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"", ""}
    End Function

    ''' <summary>
    ''' Prefers the culture recorded by the last load or set. Only when none is recorded does it
    ''' answer from the application culture.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("") Then Return ""
        Return ""
    End Function

    ''' <summary>
    ''' Returns names and texts as parallel arrays and ignores cultureName: it always returns the
    ''' texts in use now. The clone keeps edits to Values from reaching the live _Resources array.
    ''' Before any texts are loaded it falls back to the built-in table. The result is always True.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef ValueNames As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        ValueNames = System.Enum.GetNames(GetType(ResourceIndex))
        If _Resources IsNot Nothing Then
            Values = CType(_Resources.Clone, String())
        Else
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the full built-in table for cultureName and overwrites each entry whose name
    ''' parses as a ResourceIndex. For example, ValueNames {"Title", "Foo"} replaces only data(15)
    ''' and skips "Foo". Values must be at least as long as ValueNames. The result then replaces
    ''' _Resources and the current culture.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, ValueNames() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim names() As String = System.Enum.GetNames(GetType(ResourceIndex))
        Dim data() As String = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To ValueNames.GetUpperBound(0)
            Dim n As ResourceIndex
            If [Enum].TryParse(ValueNames(i), n) Then data(n) = Values(i)
        Next
        _CurrentCultureName = cultureName
        _Resources = data
        Return True
    End Function

    ''' <summary>
    ''' Switches the live texts to cultureName, reading them from the resource file section when one
    ''' exists. Unlike LoadLocalizedResources, the built-in table passed here is not chosen by
    ''' cultureName.
    ''' </summary>
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim localizedData As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName)
            If localizedData IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(localizedData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                ' The culture is recorded only when loading produced a table. Otherwise control
                ' falls through to the built-in table, which sets _CurrentCultureName through
                ' ByRef.
                If _Resources IsNot Nothing Then _CurrentCultureName = cultureName : Exit Sub
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' Clicking OK first runs the Apply button's handler through PerformClick, so the changes are
    ''' stored before the dialog closes with an OK result.
    ''' </summary>
    Private Sub btnApplyAndClose_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        btnApply.PerformClick()
        Me.DialogResult = DialogResult.OK : Me.Close()
    End Sub

    ''' <summary>
    ''' Closes with a Cancel result and applies nothing.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel : Me.Close()
    End Sub
End Class
