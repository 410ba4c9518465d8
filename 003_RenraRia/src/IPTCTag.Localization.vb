' Maps an IPTC field name to its record and tag numbers, and supplies this class's localized
' resource strings through ILocalizationResource. The shared fields _LocalizationBase, _Resources
' and _CurrentCultureName link the methods. LoadResourceList sets _LocalizationBase, and
' SetCurrentCultureName reads it. Until LoadResourceList has found a localization base,
' SetCurrentCultureName falls back to the built-in local resources. Strings come from an external
' INI section when one exists for the culture and class name, and otherwise from
' GetLocalResources.
Imports RenraRia.Localization

Partial Public Class IPTCTag
    Implements ILocalizationResource

    Public Sub Create(iptcFieldName As String, tagValue As Object)
        Dim Result() As Byte = TagNr(iptcFieldName)
        ' GetUpperBound(0) > 0 needs at least two bytes, the record and then the tag. An unknown
        ' name that gives an empty array (upper bound -1) or a one-byte array leaves Section, Tag
        ' and Value unchanged.
        If Result.GetUpperBound(0) > 0 Then
            Me.Section = CType(Result(0), IPTCRecord)
            Me.Tag = Result(1)
            Me.Value = tagValue
        End If
        Erase Result
    End Sub

#Region "Localization"

    ''' <summary>Load the resources in the current set language.</summary>
    Private Shared Function LoadResourceList() As String()
        ' First try to extract the locales from the used external LocalizationModule
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim currentCultureName As String = My.Application.Culture.Name
        With _LocalizationBase
            If _LocalizationBase IsNot Nothing Then
                ' Then try to extract the resources from our .ini file
                Dim resLoc As INI.Section
                resLoc = _LocalizationBase.LoadResourceDataSection(currentCultureName, _ResourceClassName)
                If resLoc IsNot Nothing Then
                    ' The culture name is recorded only when a section was found; the fallback
                    ' below leaves _CurrentCultureName as it was.
                    _CurrentCultureName = currentCultureName
                    Return LanguageResourceBase.LoadLocalizationFromSection(resLoc, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(currentCultureName, Nothing))
                End If
            End If
        End With

        Return GetLocalResources(currentCultureName, Nothing)
    End Function

    Public Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Dim cultureNames(1) As String
        ' These two entries are the culture names that GetCurrentCultureName can return before any
        ' culture has been set.
        cultureNames(0) = "fŤ"
        cultureNames(1) = ""
        Return cultureNames
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Until a culture has been recorded, the name comes from the application culture: a name
        ' that starts with the first literal maps to it, and any other maps to the second entry.
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("fŤ") Then
                Return "fŤ"
            Else
                Return ""
            End If
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' The cultureName argument is ignored and the result is always True. The clone keeps a
    ''' caller's edits to Values out of _Resources.
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef resourceNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        resourceNames = System.Enum.GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    Private Function SetCultureData(cultureName As String, resourceNames() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim allNames() As String = System.Enum.GetNames(GetType(ResourceIndex))
        Dim index As ResourceIndex
        Dim resources() As String
        Dim i As Integer
        resources = GetLocalResources(cultureName, Nothing)
        ' Names that do not parse as ResourceIndex are skipped. Values must have at least as many
        ' entries as resourceNames.
        For i = 0 To resourceNames.GetUpperBound(0)
            If System.Enum.TryParse(Of ResourceIndex)(resourceNames(i), index) Then
                resources(index) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = resources
        Return True
    End Function

    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        ' This check fails until LoadResourceList has run and found a localization base.
        If _LocalizationBase IsNot Nothing Then
            Dim resLoc As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If resLoc IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(resLoc, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        ' _CurrentCultureName is not updated here, so GetCurrentCultureName keeps returning the
        ' previous name.
        _Resources = GetLocalResources(cultureName, Nothing)
    End Sub

#End Region

End Class
