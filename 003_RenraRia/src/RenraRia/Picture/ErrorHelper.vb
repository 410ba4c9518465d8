' Turns the integer error numbers of the Picture code into localized message text, with built-in
' Dutch and English strings and optional overrides from a loaded language resource. Shared state
' holds one string array indexed by ResourceIndex and the culture it was loaded for. The array is
' filled when the class is first used, by trying the localization base's INI section for the
' application culture before falling back to the built-in strings. The interface methods let the
' localization system read that array, replace it with values loaded by name, or switch culture.
' Because these methods write shared fields, every instance and the shared Description property
' see the same texts.
Namespace RenraRia.Picture
''' <summary>Provides information and text about specified error numbers.</summary>
<HideModuleName()>
Public Class ErrorHelper

    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Gives each message's slot in the resource arrays (0 to 9); its member names are also the
    ''' keys used to match INI entries and loaded values, so reordering it moves texts between
    ''' slots.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        NoError
        DriveNotFound
        DirectoryNotFound
        FileNotFound
        IOError
        SecurityError
        DiskFull
        UnSpecificError
        FileInterpretingError
        UnknownError
    End Enum

    ''' <summary>Defines the possible error numbers.</summary>
    Public Enum Number As Integer
        ''' <summary>
        ''' Public error codes; their order differs from ResourceIndex (DriveNotFound is 2 here but
        ''' slot 1), so Description maps each code to its slot explicitly.
        ''' </summary>
        NoError = 0
        UnSpecificError = &H1
        DriveNotFound = &H2
        DirectoryNotFound = &H3
        FileNotFound = &H4
        IOError = &H5
        SecurityError = &H6
        DiskFull = &H7
        FileInterpretingError = &H8
    End Enum

    ''' <summary>The localization base for this module to get currently loaded language resources.</summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase

    ''' <summary>
    ''' Stays Nothing until a load succeeds; GetCurrentCultureName then guesses from the application
    ''' culture.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Declared above _Resources on purpose, because shared fields are initialized in textual order
    ''' and GetResources reads this name while _Resources is being initialized.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ("ErrorHelper")

    ''' <summary>
    ''' Filled once during shared initialization, and replaced later by SetCultureData or
    ''' SetCurrentCultureName.
    ''' </summary>
    Private Shared _Resources() As String = GetResources()

    ''' <summary>
    ''' Returns the built-in texts for a culture and reports through LocalCultureName which language
    ''' was actually used; callers pass Nothing to discard it.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalCultureName As String) As String()
        ' Only the first two letters count, so "nl-BE" gets Dutch, and any other culture, an empty
        ' name included, gets English.
        Select Case Left(CultureName, 2)
            Case ("nl")
                ' Ten slots, 0 to 9, one per ResourceIndex member. Most texts keep a {0}
                ' placeholder followed by their error code, which nothing in this class fills in.
                Dim ret(9) As String
                ret(ResourceIndex.NoError) = ("Geen fout: (0)")
                ret(ResourceIndex.DriveNotFound) = ("De schijf kon niet gevonden worden: ({0}, 2)")
                ret(ResourceIndex.DirectoryNotFound) = ("De map kon niet gevonden worden: ({0}, 3)")
                ret(ResourceIndex.FileNotFound) = ("Het bestand kon niet gevonden worden: ({0}, 4)")
                ret(ResourceIndex.IOError) = ("De bewerking kon niet uitgevoerd worden door een fout: ({0}, 5)")
                ret(ResourceIndex.SecurityError) = ("De actie is niet toegestaan vanwege de toegangsrechten: ({0}, 6)")
                ret(ResourceIndex.DiskFull) = ("De schijf is vol: ({0}, 7)")
                ret(ResourceIndex.UnSpecificError) = ("Er is een onbekende fout opgetreden: ({0}, 1)")
                ret(ResourceIndex.FileInterpretingError) = ("Het bestand kon niet geïnterpreteerd worden: ({0}, 8)")
                ret(ResourceIndex.UnknownError) = ("Onbekend foutnummer: ")
                LocalCultureName = ("nl")
                Return ret
            Case Else
                Dim ret(9) As String
                ret(ResourceIndex.NoError) = ("No error: (0)")
                ret(ResourceIndex.DriveNotFound) = ("The drive could not be found: ({0}, 2)")
                ret(ResourceIndex.DirectoryNotFound) = ("The directory could not be found: ({0}, 3)")
                ret(ResourceIndex.FileNotFound) = ("The file could not be found: ({0}, 4)")
                ret(ResourceIndex.IOError) = ("The file could not be accessed: ({0}, 5)")
                ret(ResourceIndex.SecurityError) = ("The action is not allowed because of security: ({0}, 6)")
                ret(ResourceIndex.DiskFull) = ("The disk is full: ({0}, 7)")
                ret(ResourceIndex.UnSpecificError) = ("An unspecific error occurred: ({0}, 1)")
                ret(ResourceIndex.FileInterpretingError) = ("The file is interpreted in a wrong way: ({0}, 8)")
                ret(ResourceIndex.UnknownError) = ("Unknown error number: ")
                LocalCultureName = ("en")
                Return ret
        End Select
    End Function

    ''' <summary>Gets all resources for this class.</summary>
    Private Shared Function GetResources() As String()
        ' Reads the language resource afresh on each load, and may get Nothing, in which case only
        ' the built-in strings are used.
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim culture As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            ' This sets the current culture:
            Dim LanguageSection As INI.Section = _LocalizationBase.LoadResourceDataSection(culture, _ResourceClassName)
            If LanguageSection IsNot Nothing Then
                _CurrentCultureName = culture
                ' The built-in texts for the culture are passed as defaults, presumably so that
                ' entries missing from the section keep their built-in text. Here the full culture
                ' name, such as "nl-BE", is recorded.
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(LanguageSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(culture, Nothing))
            End If
        End If
        ' Fallback: with no localization base or section, _CurrentCultureName becomes the
        ' two-letter "nl" or "en" chosen by GetLocalResources.
        Return GetLocalResources(culture, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Names come in ResourceIndex order, so position i in this list matches slot i of the resource
    ''' arrays.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ' Part of the RenraRia.Localization.ILocalizationResource interface:
    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return (_ResourceClassName)
    End Function

    ' Part of the RenraRia.Localization.ILocalizationResource interface:
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        ' The languages GetLocalResources has built-in texts for.
        Return New String() {("en"), ("nl")}
    End Function

    ' Part of the RenraRia.Localization.ILocalizationResource interface:
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("nl") Then Return ("nl")
        Return ("en")
    End Function

    ' Part of the RenraRia.Localization.ILocalizationResource interface:
    Private Function GetCultureData(CultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        ' This procedure is used when saving the data
        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
        ' Hands out a clone of the current texts so the caller cannot change the shared array by
        ' editing the result; the built-in set is used only if nothing was loaded.
        If _Resources Is Nothing Then
            ' Load for current language:
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' return the 'pending' values:
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ' Part of the RenraRia.Localization.ILocalizationResource interface:
    Private Function SetCultureData(CultureName As String, ResourceNames() As String, Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        ' This procedure is used when loading the data
        Dim indexes() As String = [Enum].GetNames(GetType(ResourceIndex))
        ' Starts from the built-in texts of the target culture, so any slot the loaded data does
        ' not name keeps its default. Values must have at least as many entries as ResourceNames.
        Dim tmp() As String = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To ResourceNames.GetUpperBound(0)
            Dim IndexOfProperty As ResourceIndex
            ' Names that do not parse as a ResourceIndex member are skipped. For example, names
            ' {"DiskFull"} with values {"X"} set slot 6 to "X" and leave the rest built-in.
            If [Enum].TryParse(ResourceNames(i), IndexOfProperty) Then
                tmp(CInt(IndexOfProperty)) = Values(i)
            End If
        Next i
        ' The culture and texts are replaced together only after the whole array is built, so
        ' Description never reads a half-filled array.
        _CurrentCultureName = CultureName
        _Resources = tmp
        Return True
    End Function

    ''' <summary>
    ''' Returns the raw stored text for an error code; for example, 2 (DriveNotFound) reads slot 1.
    ''' </summary>
    Public Shared ReadOnly Property Description(ByVal Number As Integer) As String
        Get
            '<get_Description>
            Select Case Number
                Case CInt(RenraRia.Picture.ErrorHelper.Number.NoError) : Return _Resources(ResourceIndex.NoError)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.FileNotFound) : Return _Resources(ResourceIndex.FileNotFound)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.DiskFull) : Return _Resources(ResourceIndex.DiskFull)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.DirectoryNotFound) : Return _Resources(ResourceIndex.DirectoryNotFound)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.UnSpecificError) : Return _Resources(ResourceIndex.UnSpecificError)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.IOError) : Return _Resources(ResourceIndex.IOError)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.DriveNotFound) : Return _Resources(ResourceIndex.DriveNotFound)
                Case CInt(RenraRia.Picture.ErrorHelper.Number.SecurityError) : Return _Resources(ResourceIndex.SecurityError)
                ' Codes outside the Number enum fall through to the UnknownError text with the
                ' number appended, so 42 gives "Unknown error number: 42" in English.
                Case CInt(RenraRia.Picture.ErrorHelper.Number.FileInterpretingError) : Return _Resources(ResourceIndex.FileInterpretingError)
            End Select
            '</get_Description>
            Return _Resources(ResourceIndex.UnknownError) & Number.ToString
        End Get
    End Property

    ''' <summary>
    ''' Switches all shared texts to the culture lc, preferring the INI section and otherwise using
    ''' the built-in strings.
    ''' </summary>
    Private Sub SetCurrentCultureName(lc As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim sec As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then sec = _LocalizationBase.LoadResourceDataSection(lc, GetResourceClassName())
        If sec IsNot Nothing Then
            ' If this load returns Nothing, the code goes on to the built-in fallback below rather
            ' than leaving _Resources empty.
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lc, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = lc
                Exit Sub
            End If
        End If
        ' In the fallback the recorded culture is the two-letter language actually used, so
        ' "nl-BE" without a section is recorded as "nl".
        _Resources = GetLocalResources(lc, _CurrentCultureName)
    End Sub
End Class
End Namespace
