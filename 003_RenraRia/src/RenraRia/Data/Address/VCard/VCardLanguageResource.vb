' Supplies the display strings for vCard fields, gender values and vCard error messages, indexed
' by the ResourceIndex enum. On first use the shared initializer loads them from a localization
' section for the application culture when one exists, otherwise from the built-in arrays in
' GetLocalResources. Callers read a single string through GetString. A localization editor works
' through the ILocalizationResource members: GetCultureData exports name/value pairs,
' SetCultureData imports edited ones, and SetCurrentCultureName switches language. All of these
' replace the one shared _Resources array, so every instance and caller sees the same strings.
Imports RenraRia.Localization

Namespace RenraRia.Data.Address.VCard
Public Class VCardLanguageResource : Implements ILocalizationResource

    ''' <summary>
    ''' Each member's integer value is its position in every resource array, so members 0 to 55 must
    ''' stay in step with the 56 slots filled by GetLocalResources; the member names also serve as
    ''' the keys used when loading a section or importing values.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        ExceptionDownloadFailed = 0
        ExceptionWrongVCardType
        MessageNoActiveSupport
        ExceptionNoValidValue
        ViewName_Description
        Name_Description
        NickName_Description
        Photo_Description
        Birthday_Description
        Gender_Description
        Gender_Female
        Gender_Male
        Gender_NotApplicable
        Gender_Other
        Gender_Unknown
        Anniversary_Description
        Address_Home_Description
        Address_Work_Description
        Address_Description
        Preferred
        Label_Home_Description
        Label_Work_Description
        Label_Description
        Telephone_BBS_Description
        Telephone_Car_Description
        Telephone_Cell_Description
        Telephone_ISDN_Description
        Telephone_Modem_Description
        Telephone_Pager_Description
        Telephone_PCS_Description
        Telephone_Video_Description
        Telephone_PhoneFaximile_Description
        Telephone_Faximile_Description
        Telephone_Phone_Description
        Telephone_Number_Description
        EMail_Description
        MailClient_Description
        TimeZone_Description
        GEO_Description
        JobTitle_Description
        JobRole_Description
        Logo_Description
        Agent_Description
        Organization_Description
        Categories_Description
        Note_Description
        ProgID_Description
        UpdateTime_Description
        Sort_Description
        Sound_Description
        UID_Description
        Url_Description
        Version_Description
        SecurityClass_Description
        Key_Description
        Sound_NotPlayAble
    End Enum

    ''' <summary>
    ''' Set only inside Init; when it is Nothing, both loading paths skip sections and fall back to
    ''' the built-in arrays.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Culture whose strings are loaded, or Nothing before any load succeeds; GetCurrentCultureName
    ''' prefers it over the application culture.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Shared fields initialize in declaration order, so this must stay above _Resources, because
    ''' Init reads it while _Resources is being initialized.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "Language_VCard_"
    ''' <summary>
    ''' Filled by Init during type initialization, before any GetString call can run.
    ''' </summary>
    Private Shared _Resources() As String = Init()

    ''' <summary>
    ''' Chooses a built-in set by the first two letters of the culture, so "de-AT" takes the first
    ''' branch and "en-US" falls through to Case Else. Each call builds a new array, which lets
    ''' callers overwrite entries without touching the built-in data. It also assigns
    ''' ResourceClassName on every path, so any field passed ByRef is overwritten.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef ResourceClassName As String) As String()
        Select Case Left(CultureName, 2)
            Case "de"
                Dim NameArray(55) As String
                NameArray(0) = ""
                NameArray(1) = ""
                NameArray(2) = ""
                NameArray(3) = ""
                NameArray(4) = ""
                NameArray(5) = ""
                NameArray(6) = ""
                NameArray(7) = ""
                NameArray(8) = ""
                NameArray(9) = ""
                NameArray(10) = ""
                NameArray(11) = ""
                NameArray(12) = ""
                NameArray(13) = ""
                NameArray(14) = ""
                NameArray(15) = ""
                NameArray(16) = ""
                NameArray(17) = ""
                NameArray(18) = ""
                NameArray(19) = ""
                NameArray(20) = ""
                NameArray(21) = ""
                NameArray(22) = ""
                NameArray(23) = ""
                NameArray(24) = ""
                NameArray(25) = ""
                NameArray(26) = ""
                NameArray(27) = ""
                NameArray(28) = ""
                NameArray(29) = ""
                NameArray(30) = ""
                NameArray(31) = ""
                NameArray(32) = ""
                NameArray(33) = ""
                NameArray(34) = ""
                NameArray(35) = ""
                NameArray(36) = ""
                NameArray(37) = ""
                NameArray(38) = ""
                NameArray(39) = ""
                NameArray(40) = ""
                NameArray(41) = ""
                NameArray(42) = ""
                NameArray(43) = ""
                NameArray(44) = ""
                NameArray(45) = ""
                NameArray(46) = ""
                NameArray(47) = ""
                NameArray(48) = ""
                NameArray(49) = ""
                NameArray(50) = ""
                NameArray(51) = ""
                NameArray(52) = ""
                NameArray(53) = ""
                NameArray(54) = ""
                NameArray(55) = ""
                ResourceClassName = ""
                Return NameArray
            Case Else
                ' Default is Englich
                Dim NameArray(55) As String
                NameArray(0) = "A failure processing this request is reported by the server."
                NameArray(1) = "Trying to read the vCard of an unknown type."
                NameArray(2) = "Currently no support is active."
                NameArray(3) = "No valid value"
                NameArray(4) = "View"
                NameArray(5) = "Name"
                NameArray(6) = "NickName"
                NameArray(7) = "Photo"
                NameArray(8) = "Birthday"
                NameArray(9) = "Gender"
                NameArray(10) = "Female"
                NameArray(11) = "Male"
                NameArray(12) = "Not Applicable"
                NameArray(13) = "Other"
                NameArray(14) = "Unknown"
                NameArray(15) = "Anniversary"
                NameArray(16) = "Home Address"
                NameArray(17) = "Work Address"
                NameArray(18) = "Address"
                NameArray(19) = "Preferred"
                NameArray(20) = "Home Label"
                NameArray(21) = "Work Label"
                NameArray(22) = "Label"
                NameArray(23) = "BBS"
                NameArray(24) = "Car"
                NameArray(25) = "Cell"
                NameArray(26) = "ISDN"
                NameArray(27) = "Modem"
                NameArray(28) = "Pager"
                NameArray(29) = "PCS"
                NameArray(30) = "Video"
                NameArray(31) = "Phone Fax"
                NameArray(32) = "Fax"
                NameArray(33) = "Phone"
                NameArray(34) = "Number"
                NameArray(35) = "EMail"
                NameArray(36) = "Mail Client"
                NameArray(37) = "Time Zone"
                NameArray(38) = "Geo"
                NameArray(39) = "Title"
                NameArray(40) = "Role"
                NameArray(41) = "Logo"
                NameArray(42) = "Agent"
                NameArray(43) = "Organization"
                NameArray(44) = "Categories"
                NameArray(45) = "Note"
                NameArray(46) = "Product ID"
                NameArray(47) = "Update"
                NameArray(48) = "String"
                NameArray(49) = "Sound"
                NameArray(50) = "UID"
                NameArray(51) = "URL"
                NameArray(52) = "Version"
                NameArray(53) = "Security Class"
                NameArray(54) = "Key"
                NameArray(55) = "Windows Phones does not support to play an audio."
                ResourceClassName = ""
                Return NameArray
        End Select
    End Function

    ''' <summary>
    ''' Tries the localization section for the application culture first, passing the enum names and
    ''' this culture's built-in array to LoadLocalizationFromSection. The culture is recorded only
    ''' when a section was found. Otherwise it returns the built-in array, and passing
    ''' _CurrentCultureName ByRef lets GetLocalResources overwrite that field.
    ''' </summary>
    Private Shared Function Init() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim LocSection As INI.Section
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            LocSection = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If LocSection IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(LocSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Exposes the same enum names that serve as keys throughout, in ResourceIndex order.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The two entries correspond to the two branches of GetLocalResources, and
    ''' GetCurrentCultureName returns one of them when no culture has been recorded.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"", "de"}
    End Function

    ''' <summary>
    ''' Without a recorded culture, maps the application culture onto those two entries, so "de-CH"
    ''' gives "de" and any other culture gives the remaining entry.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then Return "de"
        Return ""
    End Function

    ''' <summary>
    ''' Ignores CultureName and always reports the strings currently in use. It returns a copy of
    ''' the shared array, so edits a caller makes to Values do not change what GetString returns.
    ''' The result is always True.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in array for CultureName and overlays each supplied pair by parsing
    ''' the name into its enum index. For example, Names {"Gender_Male"} with Values {"M"} sets slot
    ''' 11 to "M". Unknown names, out-of-range indexes and a Values array shorter than Names are
    ''' swallowed by the empty Catch, so those slots keep their built-in text.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim IndexNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim NewValues() As String = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Try : NewValues(CType([Enum].Parse(GetType(ResourceIndex), Names(i)), Integer)) = Values(i) : Catch : End Try
        Next
        ' The culture and strings are replaced only after the loop, so GetString keeps returning
        ' the old set until the import is complete.
        _CurrentCultureName = CultureName
        _Resources = NewValues
        Return True
    End Function

    ''' <summary>
    ''' Prefers a localization section for the requested culture. For that section, the built-in
    ''' defaults always come from the Case Else branch, whatever the culture. The culture is
    ''' recorded only when the load returned an array.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim LocSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If LocSection IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(LocSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Return
                End If
            End If
        End If
        ' Fallback when no base, no section or no loaded array is available; as in Init, the ByRef
        ' argument lets GetLocalResources overwrite _CurrentCultureName.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' Indexes the shared array directly by enum value. An enum value outside 0 to 55 therefore
    ''' raises an index exception rather than returning a default.
    ''' </summary>
    Public Shared ReadOnly Property GetString(ByVal Index As ResourceIndex) As String
        Get
            Return _Resources(Index)
        End Get
    End Property

End Class
End Namespace
