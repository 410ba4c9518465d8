' Supplies the options dialog's translated strings, keyed by ResourceIndex enum names, and
' exchanges them with the shared localization base through ILocalizationResource. Strings come
' from the INI section for a culture and this class's resource name when one exists, and built-in
' strings fill the gaps. _Resources holds the active strings and _CurrentCultureName their
' culture, while GetCultureData hands out copies. Button tags and grid error handling are set up
' here too.
Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource


#Region "Returns a list of resource names for translating dialogs."

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

#End Region

#Region "Localization Code"

    ''' <summary>
    ''' Caches the shared language resource and reads the app's culture. Built-in strings for that
    ''' culture are the defaults for missing INI entries, and _CurrentCultureName is set only when a
    ''' section is found.
    ''' </summary>
    Private Shared Function GetLocalResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim Data As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Data IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, Nothing)
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {lngfrFrench, lngluxLuxembourgish}
    End Function
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        ' Before any culture is loaded, names starting with the French code report French and all
        ' others report British English.
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith(lngfrFrench) Then
                Return lngfrFrench
            Else
                Return lngenGB
            End If
        End If
        Return _CurrentCultureName
    End Function

    Private Function GetCultureData(Name As String, ByRef Keys() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Keys = [Enum].GetNames(GetType(ResourceIndex))
        ' The cache is reused only for the active culture, and it is cloned so callers cannot
        ' alter _Resources.
        If _Resources Is Nothing OrElse Name <> GetCurrentCultureName() Then
            Values = GetLocalResources(Name)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function
    Private Function SetCultureData(Name As String, Keys() As String, Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim resourceKeys() As String = [Enum].GetNames(GetType(ResourceIndex))
        ' Starting from the built-ins for Name means keys absent from Keys keep their default
        ' text.
        Dim NewData() As String = GetLocalResources(Name)
        Dim dx As Integer
        Dim ResourceID As ResourceIndex
        For dx = 0 To Keys.GetUpperBound(0)
            ' Keys that are not ResourceIndex names are skipped. A matching key's value, read from
            ' Values at the same index, goes into the slot numbered by the enum value.
            If [Enum].TryParse(Keys(dx), ResourceID) Then
                NewData(ResourceID) = Values(dx)
            End If
        Next
        _CurrentCultureName = Name
        _Resources = NewData
        Return True
    End Function
    Private Sub SetCurrentCultureName(Name As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim Data As INI.Section = _LocalizationBase.LoadResourceDataSection(Name, GetResourceClassName())
            If Data IsNot Nothing Then
                ' Gaps in the section are filled from the British English built-ins, not from
                ' Name's.
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Data, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lngenGB))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = Name
                    Exit Sub
                End If
            End If
        End If
        ' Without a usable section, Name's built-ins are used and _CurrentCultureName keeps its
        ' old value.
        _Resources = GetLocalResources(Name, Nothing)
    End Sub

#End Region

    Private Sub SetControlTagParent()
        ' Each button's Tag holds the controls it is tied to. For example, the add button refers
        ' to both the favourites list and its text box.
        btnFavoriteAdd.Tag = New Control() {lstFavorite, txtFavorite}
        btnPathDialog.Tag = New Control() {txtFavorite}
        btnFavoriteDel.Tag = New Control() {lstFavorite}
        btnFavoriteDown.Tag = New Control() {lstFavorite}
        btnFavoriteUp.Tag = New Control() {lstFavorite}
        btnFavoriteAddFromHistory.Tag = New Control() {lstHistory, lstFavorite}
        btnHistoryDel.Tag = New Control() {lstHistory}
        btnHistoryUp.Tag = New Control() {lstHistory}
        btnHistoryDn.Tag = New Control() {lstHistory}
    End Sub

    Private Sub GridErrorHandler(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataMisc.DataError
        Dim ArgumentException As ArgumentException = TryCast(e.Exception, ArgumentException)
        ' Header positions report -1. Other exception types and header errors keep the grid's
        ' default handling.
        If Not ArgumentException Is Nothing AndAlso Not e.ColumnIndex = -1 AndAlso Not e.RowIndex = -1 Then
            Dim Grid As DataGridView = DirectCast(sender, DataGridView), Row As DataGridViewRow = Grid.Rows(e.RowIndex)
            Dim Cell As DataGridViewCell = Row.Cells(e.ColumnIndex)
            ' An invalid combo value is reset to the text held in the Tag of the row's first cell.
            If TypeOf Cell Is DataGridViewComboBoxCell Then Cell.Value = CStr(Row.Cells(0).Tag)
            e.ThrowException = False
            e.Cancel = True
        End If
    End Sub

End Class
