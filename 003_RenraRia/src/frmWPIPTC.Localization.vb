' Supplies the form's localized strings, keyed by the names of the ResourceIndex enum and stored
' in the shared _Resources array indexed by enum value. Values come from an INI section served by
' the shared localization base when one exists, otherwise from the built-in local resources for
' the culture. _LocalizationBase is assigned only in LoadResources, so SetCurrentCultureName reads
' INI data only after LoadResources has run. GetCultureData and SetCultureData let a caller read
' the table and replace entries by name.
Imports Accord.Imaging
Imports Accord.Imaging.Filters
Imports System.ComponentModel
Imports RenraRia.Localization
Imports RenraRia

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Localization"

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Shared Function LoadResources() As String()

        Dim iniSect As INI.Section
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim langCultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then

            ' The local resources for the same culture are passed along with the enum names, so a
            ' section that lacks some keys can still yield a complete table.
            iniSect = _LocalizationBase.LoadResourceDataSection(langCultureName, _ResourceClassName)
            If iniSect IsNot Nothing Then

                ' The culture is recorded only when a section was found; otherwise
                ' _CurrentCultureName keeps its previous value and GetCurrentCultureName falls
                ' back to the application culture.
                _CurrentCultureName = langCultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(iniSect, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(langCultureName, Nothing))

            End If

        End If

        Return GetLocalResources(langCultureName, Nothing)

    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {qi.gdo("fŤ"), qi.gdo(18)}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        Else
            ' Prefix match: any application culture whose name starts with the first local culture
            ' name maps to that name, and every other culture maps to the second.
            If My.Application.Culture.Name.StartsWith(qi.gdo("fŤ")) Then
                Return qi.gdo("fŤ")
            Else
                Return qi.gdo(18)
            End If
        End If

    End Function

    Private Function GetCultureData(cultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        ' Get the culture data.
        Names = [Enum].GetNames(GetType(ResourceIndex))

        ' The cultureName argument is not used here; the current culture decides the fallback, and
        ' the clone keeps callers from changing the live table.
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            ' Return the data portion of resources.
            Values = _Resources.Clone
        End If

        Return True
    End Function

    Private Function SetCultureData(cultureName As String, Names() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData

        Dim resNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim enumType As ResourceIndex
        ' Starting from the local defaults means entries absent from Names keep built-in text, and
        ' names that do not parse as ResourceIndex are skipped.
        Dim newResources() As String = GetLocalResources(cultureName, Nothing)

        For loopNo As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(loopNo), enumType) Then
                newResources(enumType) = Values(loopNo)
            End If
        Next

        ' Everything is OK to apply the culture changes, so apply it to the currently loaded resources.
        _CurrentCultureName = cultureName
        _Resources = newResources
        Return True
    End Function

    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName

        Dim iniSect As INI.Section
        If _LocalizationBase IsNot Nothing Then

            iniSect = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName)
            If iniSect IsNot Nothing Then

                _Resources = LanguageResourceBase.LoadLocalizationFromSection(iniSect, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If

            End If

        End If

        ' Fallback path: _CurrentCultureName is left unchanged, unlike the INI path above.
        _Resources = GetLocalResources(cultureName, Nothing)
    End Sub

#End Region

End Class
