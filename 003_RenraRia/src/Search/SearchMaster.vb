Imports RenraRia.Localization

Namespace Search
''' <summary>
''' Basis der Suchkriterien (Zeichenketten, Zahlen, Datum und Zeit): hält die gemeinsamen Sprachressourcen,
''' also die Fehlermeldungen beim Einlesen eines Suchwertes und die Anzeigetexte der Kriterien.
''' </summary>
Public MustInherit Class SearchMaster
    Implements ILocalizationResource

    ''' <summary>
    ''' The integer value of each member is its position in both built-in text arrays of
    ''' GetLocalResources, because ResourceString indexes the array with it. For example,
    ''' ValueMissing is 2 and selects the third text. The member names are also the keys passed with
    ''' a localization section. A new member therefore needs a text at the same position in both
    ''' arrays.
    ''' </summary>
    Public Enum ResourceIndex
        [Error]
        SyntaxError
        ValueMissing
        ValueIsNotNumber
        VariableCasing
        VariableNotExist
        TooLittleValues
        InvalidFormatDPI
        InvalidFormatDPIRange
        Miscellaneous
        TileString
        FullString
        BooleanTrue
        BooleanValue
        NumericArea
        MsgErrorSearchDPI
        MsgErrorSearchDPIRange
        MsgErrorSearchElse
        MsgErrorSearchExifTime
        MsgErrorSearchExifValue
        MsgErrorSearchGPSDistance
        Empty
        WrongGMTFormat
        ValueNotValid
        InValidIPTCTime
        MsgErrorSearchIPTCTime
        MsgErrorSearchIPTCDate
        MsgErrorSearchIPTCSubjectReference
        MsgErrorSearchUrgency
        InvalidIPRLength
        CodeNotNumeric
    End Enum

    ''' <summary>
    ''' Section name used when localization data is loaded for this class.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = NameOf(SearchMaster)
    Private Shared _CurrentCultureName As String
    Private Shared _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Shared fields initialize in declaration order, so _ResourceClassName is already set when
    ''' LoadResources runs here. SetCurrentCultureName and SetCultureData replace the array later.
    ''' </summary>
    Friend Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' Text einer Ressource in der eingestellten Sprache
    ''' </summary>
    Public Shared Function ResourceString(ByVal Index As ResourceIndex) As String
        ' The enum value indexes the array directly, so the array must hold at least as many
        ' entries as ResourceIndex has members.
        Return _Resources(Index)
    End Function

    ''' <summary>
    ''' Culture names starting with "de", such as "de-AT", get the German texts and report "de". Any
    ''' other name, including Nothing, gets English and reports "". A new array is built on every
    ''' call, so a caller may change it, as SetCultureData does.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LoadedCultureName As String) As String()
        If CultureName IsNot Nothing AndAlso CultureName.StartsWith("de") Then
            LoadedCultureName = "de"
            Return New String() {"Fehler", "Syntaxfehler", "Es fehlt ein Wert", "Der Wert ist keine Zahl",
                                 "Groß- und Kleinschreibung der Variablen stimmt nicht", "Die Variable gibt es nicht", "Zu wenige Werte",
                                 "Ungültige Angabe der Auflösung (DPI)", "Ungültiger Bereich der Auflösung (DPI)", "Sonstiges",
                                 "Teil", "Ganz", "Ja", "Ja/Nein", "Bereich",
                                 "Die Auflösung (DPI) kann nicht gesucht werden", "Der Bereich der Auflösung (DPI) kann nicht gesucht werden",
                                 "Der Wert kann nicht gesucht werden", "Die Exif-Zeit kann nicht gesucht werden",
                                 "Der Exif-Wert kann nicht gesucht werden", "Die GPS-Entfernung kann nicht gesucht werden",
                                 "(leer)", "Die GMT-Angabe muss die Form +hh:mm oder -hh:mm haben", "Der Wert ist ungültig",
                                 "Ungültige IPTC-Zeit", "Die IPTC-Zeit kann nicht gesucht werden", "Das IPTC-Datum kann nicht gesucht werden",
                                 "Der IPTC-Themencode kann nicht gesucht werden", "Die Dringlichkeit kann nicht gesucht werden",
                                 "Die Länge des Informationsanbieters ist ungültig", "Der Code ist keine Zahl"}
        End If
        ' The empty name stands for the English default, matching the "" in GetLocalCultureNames.
        LoadedCultureName = ""
        Return New String() {"Error", "Syntax error", "A value is missing", "The value is not a number",
                             "The casing of the variable does not match", "The variable does not exist", "Too few values",
                             "Invalid resolution (DPI)", "Invalid resolution range (DPI)", "Miscellaneous",
                             "Part", "Full", "Yes", "Yes/No", "Range",
                             "The resolution (DPI) cannot be searched", "The resolution range (DPI) cannot be searched",
                             "The value cannot be searched", "The Exif time cannot be searched",
                             "The Exif value cannot be searched", "The GPS distance cannot be searched",
                             "(empty)", "The GMT offset must read +hh:mm or -hh:mm", "The value is not valid",
                             "Invalid IPTC time", "The IPTC time cannot be searched", "The IPTC date cannot be searched",
                             "The IPTC subject code cannot be searched", "The urgency cannot be searched",
                             "The length of the information provider is not valid", "The code is not a number"}
    End Function

    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            ' If a localization base exists and returns a section for the application culture, the
            ' section's texts are used. The enum names and the built-in texts for that culture are
            ' passed along with it.
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                ' Here the full culture name is kept, for example "de-CH", not the shortened "de".
                _CurrentCultureName = CultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' The shared field is passed ByRef, so it receives "de" or "".
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Names come in enum order, which is the order of the text arrays.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' These interface members act only on shared fields, so a call through any instance changes
    ''' the texts for all of them.
    ''' </summary>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' These are the two cultures that have built-in texts.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' The stored name wins. Otherwise the application culture is reduced to "de" or "" the
        ' same way GetLocalResources does.
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        Return If(My.Application.Culture.Name.StartsWith("de"), "de", "")
    End Function

    ''' <summary>
    ''' This follows the same steps as LoadResources but for the requested culture, so
    ''' ResourceString returns the new texts from then on.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        ' The ByRef argument sets _CurrentCultureName to "de" or "".
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' CultureName is not used, so the texts currently loaded are returned, whatever culture was
    ''' asked for.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        ' The copy keeps a caller's edits to Values out of _Resources until they come back through
        ' SetCultureData.
        Values = If(_Resources Is Nothing, GetLocalResources(GetCurrentCultureName(), Nothing), CType(_Resources.Clone(), String()))
        Return True
    End Function

    Private Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        ' Starting from the built-in texts means that entries absent from Names keep their
        ' defaults.
        Dim LocalResources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim Index As ResourceIndex
            ' Names that do not parse as a ResourceIndex member are skipped. Values must be at
            ' least as long as Names.
            If [Enum].TryParse(Names(i), Index) Then LocalResources(Index) = Values(i)
        Next
        ' The culture name is stored as given, without shortening it to "de".
        _CurrentCultureName = CultureName
        _Resources = LocalResources
        Return True
    End Function

End Class
End Namespace
