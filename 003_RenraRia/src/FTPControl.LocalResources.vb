Imports RenraRia.Localization

Imports RenraRia.DragAndDrop

Imports RenraRia.Initialization

Partial Public Class FTPControl
    Inherits UserControl
    Implements ILocalizationResource, DragAndDropInterface, Initable

    ''' <summary>
    ''' Returns a built-in table of 53 strings indexed by ResourceIndex, chosen by the culture's
    ''' first two letters. The matching culture name goes back through ByRef; callers that don't
    ''' need it pass Nothing.
    ''' </summary>
    Public Shared Function GetLocalResources(Culture As String, ByRef CultureName As String) As String()

        Dim Resources As String()

        If Strings.Left(Culture, 2) = "" Then

            Resources = New String() {"", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", ""}

            CultureName = ""

        Else

            Resources = New String() {"", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", "", "", "", "", "", "", "", "",
                                      "", "", ""}

            CultureName = ""

        End If

        Return Resources

    End Function

    Public Shared Function ResourceNames() As String()

        ' These enum names are the keys used to read and write resource values in localization
        ' sections.
        Return [Enum].GetNames(GetType(ResourceIndex))

    End Function

    Private Shared Function LoadResources() As String()

        ' The base and the current culture name are shared by all instances. The built-in table is
        ' used whenever no language resource or no section for the application culture exists.
        _LocalizationBase = LocalizationBase.LanguageResource

        Dim Section As INI.Section
        Dim CultureName As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then

            Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)

            If Section IsNot Nothing Then

                _CurrentCultureName = CultureName

                ' The built-in table for the culture is passed as the defaults, so keys missing
                ' from the section keep their built-in text.
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))

            End If

        End If

        Return GetLocalResources(CultureName, _CurrentCultureName)

    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName

        Return _ResourceClassName

    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

        Return New String() {"", ""}

    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

        ' Until a culture has been loaded, the name is derived from the application culture
        ' instead of returning Nothing.
        If _CurrentCultureName Is Nothing Then

            If My.Application.Culture.Name.StartsWith("") Then
                Return ""
            Else
                Return ""
            End If

        End If

        Return _CurrentCultureName

    End Function

    Private Function GetCultureData(Culture As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData

        Names = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources IsNot Nothing AndAlso Culture = GetCurrentCultureName() Then
            ' A copy is handed out so callers cannot change the live resource table. Other
            ' cultures get their built-in table.
            Values = CType(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(Culture, Nothing)
        End If

        Return True

    End Function

End Class
