Imports RenraRia.Localization

Namespace Batch
Partial Public Class View
    Implements IDisposable, ILocalizationResource

    ''' <summary>
    ''' Returns the built-in strings for a language as a new array on every call, so callers such as
    ''' SetCultureData can overwrite entries without changing the next result. Only the first two
    ''' characters of lngcode pick the branch, so a full culture name and its bare language code
    ''' give the same table, and any code that matches no case falls through to Case Else.
    ''' </summary>
    Public Shared Function GetLocalResources(lngcode As String, ByRef fontname As String) As String()

        'switch based on language code
        Select Case Strings.Left(lngcode, 2)
            Case qi.gdo("") 'german
                ' Entries are read by position: SetCultureData writes slot CInt(ResourceIndex) and
                ' the loaders pair them with Enum.GetNames(ResourceIndex). A new string must
                ' therefore go in the same position in both arrays and in the enum.
                Dim s As String() = {
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
                }
                ' The font name goes back through the ByRef argument; callers that pass a literal
                ' Nothing get a temporary, so the value is dropped.
                fontname = qi.gdo("")
                Return s
            Case Else
                'english
                Dim s As String() = {
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
                }
                ' Same contract as the first branch: the font name is assigned before the table is
                ' returned, so each path sets fontname.
                fontname = qi.gdo("")
                Return s
        End Select
    End Function

    ''' <summary>
    ''' Builds the shared string table at start-up: strings from the language resource data if a
    ''' section exists for the current culture, otherwise the built-in table.
    ''' </summary>
    Private Shared Function GetResources() As String()
        ' The shared _LocalizationBase is refreshed here, so SetCurrentCultureName later uses the
        ' same source this call used.
        _LocalizationBase = LocalizationBase.LanguageResource

        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            ' The section is looked up by the culture and this class's resource name; Nothing
            ' means no translation data is stored for that pair.
            Dim ClassSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If ClassSection IsNot Nothing Then
                ' The culture is recorded only when section data was found, so
                ' GetCurrentCultureName reports it from then on.
                _CurrentCultureName = CultureName
                ' The section loader gets the enum names as keys and the built-in table for the
                ' same culture, so the result keeps the ResourceIndex order.
                Return LanguageResourceBase.LoadLocalizationFromSection(ClassSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' Reached when there is no localization base or no matching section; the built-in table
        ' for the culture is returned instead.
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Gives the keys used to read and write resource entries; Enum.GetNames lists them in order of
    ''' their underlying values, which matches the array positions.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Reports the two cultures that have built-in tables in GetLocalResources.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {qi.gdo(""), ""}
    End Function

    ''' <summary>
    ''' A culture chosen through SetCultureData or found in resource data wins. Otherwise the
    ''' application culture's prefix decides, and an empty name is returned when it does not match.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith(qi.gdo("")) Then Return qi.gdo("")
        Return ""
    End Function

    ''' <summary>
    ''' CultureName is not read. The data always describes the table now in use, or the built-in
    ''' table for the current culture if none has been set yet.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' Cloned so a caller editing the returned array cannot change the live _Resources; the
            ' strings inside are shared but immutable.
            Values = CType(_Resources.Clone(), String())
        End If
        ' Always reports success; none of the paths above signals failure.
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for CultureName and overlays each supplied value by name.
    ''' Slots with no matching entry keep their built-in text.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim LocalResources As String() = GetLocalResources(CultureName, Nothing)
        ' Values must have at least as many entries as Names, or Values(i) throws. A Nothing Names
        ' array also throws here.
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim Index As ResourceIndex
            ' A name that is not a ResourceIndex member fails TryParse, and its value is skipped.
            ' For example, with Names = {member, "Unknown"}, only the first value is applied.
            ' TryParse also accepts numeric text, so "3" writes slot 3, and a number past the
            ' array end throws.
            If [Enum].TryParse(Names(i), Index) Then LocalResources(CInt(Index)) = Values(i)
        Next
        ' The table and culture are replaced together only after the overlay succeeds, so an
        ' exception above leaves the old state intact.
        _CurrentCultureName = CultureName
        _Resources = LocalResources
        Return True
    End Function

    ''' <summary>
    ''' Tries the resource data for CultureName first, as GetResources does. It falls back to the
    ''' built-in table only when there is no base or no section.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim ClassSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If ClassSection IsNot Nothing Then
                ' The defaults handed to the loader come from an empty language code, not from
                ' CultureName, so the Case Else table backs any entries the section lacks.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(ClassSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                ' The culture is recorded only on this path; the fallback below does not assign
                ' CultureName to _CurrentCultureName.
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        ' Built-in strings for the requested culture replace the table when no resource data
        ' exists for it.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' Sets only the public Disposed flag declared with the _Dirty mark state. No controls, handles
    ''' or tables are released here, and a repeated call just sets the flag again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Disposed = True
    End Sub

End Class
End Namespace
