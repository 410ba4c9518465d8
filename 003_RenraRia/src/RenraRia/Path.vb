' Turns configured path text into absolute file-system paths and supplies unused temporary file
' names. It raises PathException with localized messages when a placeholder or folder cannot be
' resolved. NormPath calls Normalize, which looks up a marker-wrapped first segment through
' GetSpecialFolderPath and then through its own fallback table. GetSpecialFolderPath draws on .NET
' special folders, environment variables, Windows registry shell folders and a registry cascade
' for Firefox locations. NormPath then anchors relative results on a reference folder, and
' IsPathRelativ classifies a path by where its colon sits. Error texts come from PathResource's
' shared array, filled at type initialization and swappable through its localization interface.
Imports System.Runtime.Serialization

Namespace RenraRia
Public Module Path
    ''' <summary>
    ''' Read as consecutive pairs (0,1) and (2,3): for Normalize to treat the first path segment as
    ''' a placeholder, that segment must start with the first entry of a pair and end with the
    ''' second.
    ''' </summary>
    Private ReadOnly _aPlaceHolder As String() = {"<IMG:", "<VID:", "<VDAT:", "<AUD:"}

    ''' <summary>
    ''' Macht aus einer Angegebenen Pfadangabe einen absoluten Pfad
    ''' Platzhalter (%programfiles% etc.) werden aufgelöst
    ''' </summary>
    ''' <param name="Path">Der zu normalisierende Pfad</param>
    ''' <returns>normalisierter Pfad</returns>
    Public Function Normalize(ByVal Path As String) As String
        ' Splits off the first segment and, if it is wrapped in a marker pair, resolves the inner
        ' name through GetSpecialFolderPath and then a fixed table, joining the result back onto
        ' the rest. Input matching no pair, or a name neither lookup knows, comes back unchanged.
        ' Null or empty input returns Nothing. A matched table entry that resolves empty throws
        ' PathException with PlaceHolderNotFound and the name as Cause.
        Dim aPath As String()
        Dim Tmp As String


        If String.IsNullOrEmpty(Path) Then Return Nothing
        ' Limit 2 splits only at the first separator, so aPath has one element when there is none
        ' and two otherwise, and the tail stays intact for the Join below. Example: "a\b\c" gives
        ' {"a", "b\c"}.
        aPath = Split(Path, System.IO.Path.DirectorySeparatorChar, 2)
        For h = 0 To _aPlaceHolder.GetUpperBound(0) Step 2
            If aPath(0).StartsWith(_aPlaceHolder(h)) AndAlso aPath(0).EndsWith(_aPlaceHolder(h + 1)) Then
                ' CChar keeps only the first character of each marker string, so these calls strip
                ' every leading and trailing copy of that single character rather than the whole
                ' marker text.
                aPath(0) = aPath(0).TrimStart(CChar(_aPlaceHolder(h))).TrimEnd(CChar(_aPlaceHolder(h + 1)))
                ' Nothing was left inside the markers, so there is no name to look up and the
                ' input is returned as is.
                If aPath(0).Length = 0 Then Return Path
                ' Tried first; a non-empty answer wins over the table below, which is reached only
                ' when this lookup yields Nothing or an empty string.
                Tmp = GetSpecialFolderPath(aPath(0))
                If Not String.IsNullOrEmpty(Tmp) Then
                    aPath(0) = Tmp
                    Return String.Join(System.IO.Path.DirectorySeparatorChar, aPath)
                End If
                ' The comparison uses the lowered name, so case labels must be lower case to
                ' match.
                Select Case aPath(0).ToLower
                    Case "%system32%", "%windir%\system32"
                        Tmp = Environment.SystemDirectory
                    Case "", "", ""
                        Tmp = Environment.ExpandEnvironmentVariables("")
                    Case ""
                        Tmp = Environment.ExpandEnvironmentVariables("")
                    Case ""
                        Tmp = Environment.ExpandEnvironmentVariables("")
                    Case ""
                        Tmp = Environment.ExpandEnvironmentVariables("")
                    Case ""
                        Tmp = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                    Case ""
                        Dim Value As String = GetRegistryValue("", "", "")
                        ' A missing registry value is reported here with the extra registry text,
                        ' instead of reaching the general empty-result check.
                        If String.IsNullOrEmpty(Value) Then Throw New PathException(PathResource.ResourceString(PathResource.ResourceIndex.ErrorPlaceholderCantDetermined) & " " & PathResource.ResourceString(PathResource.ResourceIndex.ErrorRegistryKeyNotExists), PathException.ErrCode.PlaceHolderNotFound, , aPath(0))
                        Tmp = Value
                    Case ""
                        Tmp = Environment.ExpandEnvironmentVariables("") & ""
                    Case ""
                        Dim Value As String = GetRegistryValue("", "", "")
                        If String.IsNullOrEmpty(Value) Then Throw New PathException(PathResource.ResourceString(PathResource.ResourceIndex.ErrorPlaceholderCantDetermined) & " " & PathResource.ResourceString(PathResource.ResourceIndex.ErrorRegistryKeyNotExists), PathException.ErrCode.PlaceHolderNotFound, , aPath(0))
                        Tmp = Value
                    ' Unknown names are not an error: the original input, markers included, is
                    ' returned.
                    Case Else
                        Return Path
                End Select
                ' Reached after every matched case; an empty resolution is treated as an error
                ' rather than producing an empty first segment.
                If String.IsNullOrEmpty(Tmp) Then Throw New PathException(PathResource.ResourceString(PathResource.ResourceIndex.ErrorPlaceholderCantDetermined), PathException.ErrCode.PlaceHolderNotFound, , aPath(0))
                aPath(0) = Tmp
                Return String.Join(System.IO.Path.DirectorySeparatorChar, aPath)
            End If
        Next
        ' No marker pair matched the first segment.
        Return Path
    End Function


    ''' <summary>
    ''' Tries a chain of registry lookups in order and returns the first non-empty answer, or an
    ''' empty or Nothing result when every step fails. Two steps read an executable path and cut it
    ''' down with Left, while the CurrentVersion step returns the stored value as read.
    ''' </summary>
    Public Function FFPath() As String
        Dim Result As String = GetRegistryValue("", "")
        If String.IsNullOrEmpty(Result) Then
            Result = GetRegistryValue("", "Mozilla Firefox")
            If String.IsNullOrEmpty(Result) Then
                Result = GetRegistryValue("", "Mozilla Firefox")
                If String.IsNullOrEmpty(Result) Then
                    Result = GetRegistryValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Uninstall\Mozilla Firefox", "UninstallString")
                    If Not String.IsNullOrEmpty(Result) Then
                        ' InStr gives the 1-based start of ".exe", and Left keeps that position
                        ' minus 2 characters, dropping the character just before ".exe" as well.
                        ' Example: with ".exe" at position 20, the first 18 characters are kept.
                        ' Without ".exe", InStr returns 0, Left receives -2 and throws
                        ' ArgumentException, which is not caught here.
                        Result = Left(Result, InStr(1, Result, ".exe", CompareMethod.Text) - 2)
                    Else
                        Result = GetRegistryValue("HKEY_LOCAL_MACHINE\SOFTWARE\Mozilla\Mozilla Firefox", "CurrentVersion")
                        If String.IsNullOrEmpty(Result) Then
                            Result = GetRegistryValue("", "")
                            If Not String.IsNullOrEmpty(Result) Then Result = Left(Result, InStr(1, Result, ".exe", CompareMethod.Text) - 2)
                        End If
                    End If
                End If
            End If
        End If
        Return Result
    End Function


    ''' <summary>
    ''' Falls back to FFPath when its own registry lookup yields nothing, so both can return the
    ''' same folder.
    ''' </summary>
    Public Function FFDataPath() As String
        Dim Result As String = GetRegistryValue("", "")
        If String.IsNullOrEmpty(Result) Then Result = FFPath()
        Return Result
    End Function

    ''' <summary>
    ''' Returns def when the key exists but the value name does not. When the key is absent,
    ''' GetValue returns Nothing and ToString throws. That failure and any other, such as an unknown
    ''' root hive, is caught and becomes Nothing, so callers test with String.IsNullOrEmpty.
    ''' </summary>
    Private Function GetRegistryValue(ByVal Path As String, ByVal key As String, Optional ByVal def As String = "") As String
        Try
            Return My.Computer.Registry.GetValue(Path, key, def).ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Gibt zu einen von Platzhalter Fall den dazugehörenden Path/Folder zurück
    ''' Anderenfalls wird Environ() aufgerufen
    ''' </summary>
    Public Function GetSpecialFolderPath(ByVal Placeholder As String) As String
        ' Matches on the lowered placeholder, percent signs included. Registry-backed entries read
        ' the User Shell Folders keys and return an empty string when the key is missing or
        ' unreadable, except %mylinks%, whose CStr yields Nothing without throwing. Unlisted names
        ' go to Environ, which returns an empty string for an undefined variable, so Normalize
        ' moves on to its own table.
        Select Case Placeholder.ToLower
            Case "%userfile%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case "%desktop%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case "%images%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Case "%mydoc%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case "%mymusic%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
            Case "%system32%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.System)
            Case "%programfiles%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            Case "%temp%"
                ' Built from the LOCALAPPDATA variable rather than the TEMP variable.
                Return Environment.ExpandEnvironmentVariables("%LOCALAPPDATA%\Temp")
            Case "%ffpath%"
                ' Registry cascade that may return Nothing, which Normalize treats like an empty
                ' result.
                Return FFPath()
            Case "%ffdatapath%"
                Return FFDataPath()
            Case "%favorites%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Case "%nethood%"
                Try : Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "NetHood", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%printhood%"
                Try : Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "PrintHood", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%applicationdata%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Case "%cookies%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Cookies)
            Case "%history%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.History)
            Case "%internetcache%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
            Case "%localappdata%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Case "%programs%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Programs)
            Case "%recent%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            Case "%sendto%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
            Case "%startmenu%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
            Case "%startup%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            Case "%templates%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.Templates)
            Case "%myvideo%"
                Try : Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "My Video", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%mycontacts%"
                Try : Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "My Contacts", "").ToString : Catch ex As Exception : Return "" : End Try
            ' Both spellings read the same registry value.
            Case "%mydownloads%", "%downloads%"
                Try : Return My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "My Downloads", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "Alluserdesktop", "%alluserdesktop%", "%commondesktop%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Desktop", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "Alluserstartmenu", "%alluserstartmenu%", "%allstartmenu%", "%commonstartmenu%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Start Menu", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "Alluserprograms", "%alluserprograms%", "%allprograms%", "%commonprograms%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Programs", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "Alluserstartup", "%alluserstartup%", "%allstartup%", "%commonstartup%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Startup", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commondocuments%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Documents", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commontemplates%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Templates", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commonmusic%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Music", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commonpictures%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Pictures", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commonvideo%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Video", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commondownloads%"
                Try : Return My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "Common Downloads", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "%commonapplicationdata%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Case "%commonprogramfiles%"
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
            Case "%mylinks%"
                Try : Return CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\microsoft\windows\currentversion\explorer\User Shell Folders", "My Links", "")) : Catch ex As Exception : Return "" : End Try
            Case Else
                Return Environ(Placeholder)
        End Select
    End Function

    ''' <summary>
    ''' Negative members mean relative, zero means absolute with a drive, and positive values mean
    ''' no input or an unsupported form.
    ''' </summary>
    Public Enum PathRelativResult
        TrueWithOutDrive = -2
        [True] = -1
        [False] = 0
        [Empty] = 1
        [Error] = 2
    End Enum

    ''' <summary>
    ''' Classifies by the position of the first colon. Examples: "docs\a.txt" gives True, "\docs"
    ''' gives TrueWithOutDrive, "C:\docs" gives False, ":x" gives Error, and "file:x" (colon at
    ''' index 4) falls past the Select to Error.
    ''' </summary>
    Public Function IsPathRelativ(ByVal Path As String) As PathRelativResult
        If String.IsNullOrEmpty(Path) Then Return PathRelativResult.[Empty]
        If Path.IndexOf(":") = 0 Then Return PathRelativResult.Error
        Select Case Path.IndexOf(":")
            Case -1
                ' With no colon, a leading separator means rooted on the current drive; anything
                ' else is relative to the current folder.
                If Path.Substring(0, 1) <> System.IO.Path.DirectorySeparatorChar Then Return PathRelativResult.True
                Return PathRelativResult.TrueWithOutDrive
            Case 1
                Return PathRelativResult.False
            Case 0
                Return PathRelativResult.Error
        End Select
        Return PathRelativResult.Error
    End Function


    ''' <summary>
    ''' Wandelt den Angegebenen Path relativ zum Referenze-Path in einen absoluten Path um
    ''' </summary>
    ''' <param name="Path">Path der umgewandelt werden soll</param>
    ''' <param name="Reference">Ggf Path der als Referenze benötigt wird</param>
    Public Function NormPath(ByVal Path As String, Optional ByVal Reference As String = Nothing, Optional ByRef Err As String = Nothing) As String
        ' Placeholders are resolved first, so a PathException from Normalize propagates out of
        ' here. A result still starting with "%" is taken as unresolved: Err receives the message
        ' and an empty string is returned. Otherwise the path is combined with Reference, which
        ' defaults to the user's documents folder, and GetFullPath folds "." and ".." segments.
        ' Example: "..\x.txt" with Reference "C:\Data\ " becomes "C:\x.txt".
        Path = Normalize(Path)
        If String.IsNullOrEmpty(Path) Then Return Nothing
        If Path.StartsWith("%") Then Err = PathResource.ResourceString(PathResource.ResourceIndex.ErrorSpecialShellFolder) & String.Format(PathResource.ResourceString(PathResource.ResourceIndex.ErrorPathCantResolved), Path) : Return ""
        If Not Path.Contains("[") Then
            If Path.StartsWith("[http") Then
                Path = My.Computer.FileSystem.GetDriveInfo(Path).Name & Path.Substring(1)
            Else
                If String.IsNullOrEmpty(Reference) Then Reference = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                ' Trailing backslashes and spaces are trimmed from the reference first.
                ' Path.Combine returns Path itself when it is already rooted, so absolute inputs
                ' pass through.
                Path = System.IO.Path.Combine(Reference.TrimEnd("\"c, " "c), Path)
            End If
        End If
        ' A relative path containing "[" skips the combine and is resolved against the process's
        ' current directory.
        Return System.IO.Path.GetFullPath(Path)
    End Function


    ''' <summary>
    ''' Gibt ein Temporären Dateinamen zurück, bei dem garantiert ist, dass diese noch nicht am Zielort vorhanden ist.
    ''' Diese Datei verfügt ubter den neuen Dateinamen über keine Datei-Kennung (z.B. ".png" oder ".ct5")
    ''' </summary>
    Public Function GetTemporaryFileName() As String
        ' Names the file after the hex form of DateTime.ToBinary for the current local time,
        ' appends ".tmp", and loops until no file of that name exists. Because Now advances
        ' between passes, each retry produces a new name. The file itself is not created.
        Dim AbsPath As String = System.IO.Path.GetTempPath() & "\"
        Do
            Dim myPath As String = AbsPath & Hex(Now.ToBinary) & ".tmp"
            If Not System.IO.File.Exists(myPath) Then Return myPath
        Loop
    End Function

    ''' <summary>
    ''' Gibt ein Temporären Dateinamen zurück, bei dem garantiert ist, dass diese noch nicht am Zielort vorhanden ist.
    ''' Diese Datei verfügt ubter den neuen Dateinamen über die angegebene Datei-Kennung (".ext")
    ''' </summary>
    ''' <param name="Extension">Dateikennung die ggf an den Temporären Namen angehangen werden soll. Wenn Datenkennung nicht mdgesetzt ist werden die Standardkennung verwendet.</param>
    Public Function GetTemporaryFileName(ByVal Extension As String) As String
        ' Nothing becomes ".tmp" and a missing dot is prepended, so "png" becomes ".png". An empty
        ' string is not Nothing and turns into ".", giving a name that ends in a dot. The name
        ' loop matches the parameterless overload.
        If Extension Is Nothing Then
            Extension = ".tmp"
        ElseIf Not Extension.StartsWith(".") Then
            Extension = "." & Extension
        End If
        Dim AbsPath As String = System.IO.Path.GetTempPath() & "\"
        Do
            Dim myPath As String = AbsPath & Hex(Now.ToBinary) & Extension
            If Not System.IO.File.Exists(myPath) Then Return myPath
        Loop
    End Function


    ''' <summary>
    ''' Gibt ein noch nicht vorhandenen Dateinamen in <paramref name="Folder"/> zurück.
    ''' </summary>
    ''' <param name="Folder">Zielordner für den zukünftigen Dateinamen</param>
    ''' <param name="Relativ">Falls True, muss <paramref name="Folder"/> vorhanden sein.</param>
    ''' <param name="Extension">Dateikennung für den zukünftigen Dateinamen</param>
    Public Function GetTemporaryFileName(ByVal Folder As String, Optional ByVal Relativ As Boolean = True, Optional ByVal Extension As String = "") As String
        ' Trailing separators are removed so exactly one is added back below; a Nothing Folder
        ' throws NullReferenceException here.
        Dim AbsPath As String = Folder.TrimEnd(System.IO.Path.DirectorySeparatorChar)
        ' Only when Relativ is True must the folder exist; otherwise the name is built without any
        ' directory check.
        If Relativ Then
            If Not System.IO.Directory.Exists(AbsPath) Then Throw New PathException(String.Format(PathResource.ResourceString(PathResource.ResourceIndex.ErrorTempNameCantCreate), AbsPath), PathException.ErrCode.FolderNotFound, , AbsPath)
        End If
        If Extension Is Nothing Then Extension = ""
        ' Extension is placed after the fixed "wpm" prefix, not at the end. Example: Folder
        ' "C:\Work\" with ".png" yields "C:\Work\wpm.png" followed by the hex time stamp and
        ' ".tmp".
        AbsPath &= System.IO.Path.DirectorySeparatorChar & "wpm" & Extension
        Do
            Dim myPath As String = AbsPath & Hex(Now.ToBinary) & ".tmp"
            If Not System.IO.File.Exists(myPath) Then Return myPath
        Loop
    End Function
    ''' <summary>
    ''' Holds the module's error texts in one shared array indexed by ResourceIndex, loaded at type
    ''' initialization and replaceable at runtime through the ILocalizationResource members.
    ''' ResourceString always reads whichever array is current.
    ''' </summary>
    Private Class PathResource
        Implements Localization.ILocalizationResource

#Region "Add support fpr resouce translation"

        ''' <summary>
        ''' Set from LocalizationBase.LanguageResource in GetResources; it may be Nothing, which
        ''' every use here guards with ?.
        ''' </summary>
        Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

        ''' <summary>
        ''' Culture whose texts are in _Resources: Nothing until a load sets it, then "de", an empty
        ''' string or a full culture name, depending on the path taken.
        ''' </summary>
        Private Shared _CurrentCultureName As String

        ''' <summary>
        ''' Must stay declared before _Resources. Shared initializers run in textual order and
        ''' GetResources reads this name, so moving it below would pass Nothing to the section
        ''' lookup.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = "RenraRia.Path"

        ''' <summary>
        ''' The values double as array slots 0 to 4 and the names double as keys in the localization
        ''' section, so renaming or renumbering a member changes both.
        ''' </summary>
        Public Enum ResourceIndex
            ErrorSpecialShellFolder = 0
            ErrorPathCantResolved = 1
            ErrorPlaceholderCantDetermined = 2
            ErrorRegistryKeyNotExists = 3
            ErrorTempNameCantCreate = 4
        End Enum

        ''' <summary>
        ''' Filled at type initialization; ResourceString throws if given an index beyond the array.
        ''' </summary>
        Private Shared _Resources As String() = GetResources()
        Public Shared Function ResourceString(ByVal index As ResourceIndex) As String
            Return _Resources(index)
        End Function

        ''' <summary>
        ''' Built-in texts for five slots matching ResourceIndex. Both branches hold the same German
        ''' strings; the ByRef Culture reports "de" for names starting with "de" and an empty string
        ''' otherwise. Callers passing Nothing for Culture just discard it.
        ''' </summary>
        Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef Culture As String) As String()
            Select Case Left(CultureName, 2)
                Case "de"
                    Dim Resources As String() = New String(4) {}
                    Resources(0) = "Fehler, Unterstützung von Sonderordnern (Shell-Folder) nicht implementiert!"
                    Resources(1) = "Fehler, Pfad '{0}' kann nicht interpretiert werden!"
                    Resources(2) = "Fehler, Platzhalter nicht auflösbar!"
                    Resources(3) = "Fehler, Registry-Key nicht vorhanden"
                    Resources(4) = "Fehler, Temporärer Dateiname bei einem nicht absolutem Path nicht möglich!"
                    Culture = "de"
                    Return Resources
                Case Else
                    Dim Resources As String() = New String(4) {}
                    Resources(0) = "Fehler, Unterstützung von Sonderordnern (Shell-Folder) nicht implementiert!"
                    Resources(1) = "Fehler, Pfad '{0}' kann nicht interpretiert werden!"
                    Resources(2) = "Fehler, Platzhalter nicht auflösbar!"
                    Resources(3) = "Fehler, Registry-Key nicht vorhanden"
                    Resources(4) = "Fehler, Temporärer Dateiname bei einem nicht absolutem Path nicht möglich!"
                    Culture = ""
                    Return Resources
            End Select
        End Function

        ''' <summary>
        ''' With no language resource or no matching section, it falls back to the built-in texts
        ''' and lets GetLocalResources set _CurrentCultureName. Otherwise it records the full
        ''' culture name and loads the section keyed by the enum names, passing the built-in texts
        ''' as the third argument.
        ''' </summary>
        Private Shared Function GetResources() As String()
            _LocalizationBase = Localization.LocalizationBase.LanguageResource
            Dim CurrentCultureName As String = My.Application.Culture.Name
            Dim section As INI.Section = _LocalizationBase?.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            If section Is Nothing Then Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
            _CurrentCultureName = CurrentCultureName
            Return Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
        End Function

        ''' <summary>
        ''' Enum names in declaration order, the same keys used for loading and saving.
        ''' </summary>
        Public Shared Function ResourceNames() As String()
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function

        Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        ''' <summary>
        ''' Fixed two-entry list that does not depend on the loaded state.
        ''' </summary>
        Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
            Return New String(1) {"de", "de-DE"}
        End Function

        ''' <summary>
        ''' Prefers the cached name; before any load it returns "de-DE" for German application
        ''' cultures and "de" for all others.
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
            If My.Application.Culture.Name.StartsWith("de") Then Return "de-DE"
            Return "de"
        End Function

        ''' <summary>
        ''' Names come from the enum, and values are a copy of the current array, so a caller
        ''' editing them does not change the live texts. When nothing is loaded yet, the built-in
        ''' texts are returned instead. Always reports success.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceStringNames As String(), ByRef Values As String()) As Boolean Implements Localization.ILocalizationResource.GetCultureData
            ResourceStringNames = [Enum].GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                Values = CType(_Resources.Clone, String())
            End If
            Return True
        End Function

        ''' <summary>
        ''' Starts from the built-in texts so slots missing from ResourceStringNames keep a value,
        ''' then overrides each name that parses to a ResourceIndex and skips the rest. Values is
        ''' read at the same positions, so it needs at least as many entries as the names. The new
        ''' array replaces _Resources in one assignment after the loop.
        ''' </summary>
        Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceStringNames As String(), ByVal Values As String()) As Boolean Implements Localization.ILocalizationResource.SetCultureData
            Dim ResIndex As ResourceIndex
            Dim enumNames As String() = [Enum].GetNames(GetType(ResourceIndex))
            Dim NewResources As String() = GetLocalResources(CultureName, Nothing)
            For i = 0 To ResourceStringNames.GetUpperBound(0)
                If [Enum].TryParse(ResourceStringNames(i), ResIndex) Then
                    NewResources(ResIndex) = Values(i)
                End If
            Next
            _CurrentCultureName = CultureName
            _Resources = NewResources
            Return True
        End Function

        ''' <summary>
        ''' Loads the section for CultureName if there is one, else the built-in texts. In the
        ''' built-in branch, GetLocalResources first writes "de" or an empty string into
        ''' _CurrentCultureName. Because the array is then non-Nothing, the Else below overwrites
        ''' that with CultureName.
        ''' </summary>
        Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
            Dim section As INI.Section = _LocalizationBase?.LoadResourceDataSection(CultureName, GetResourceClassName())
            If section Is Nothing Then
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            Else
                _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(String.Empty, Nothing))
            End If
            ' Second fallback for when the section load yields Nothing; here _CurrentCultureName
            ' keeps the "de" or empty value that GetLocalResources wrote.
            If _Resources Is Nothing Then
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            Else
                _CurrentCultureName = CultureName
            End If
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Each value is a lowered key that GetSpecialFolderPath matches directly, without Normalize's
    ''' markers. Some share a target: Desktop and DesktopDirectory are the same string, and
    ''' MyDocuments and Personal are different strings that both resolve to SpecialFolder.Personal.
    ''' </summary>
    Public Class SpecialFolderNames
        ' The placeholders GetSpecialFolderPath knows (the names stood empty)
        Public Shared ReadOnly MyDocuments As String = "%mydoc%"
        Public Shared ReadOnly Desktop As String = "%desktop%"
        Public Shared ReadOnly DesktopDirectory As String = "%desktop%"
        Public Shared ReadOnly MyPictures As String = "%images%"
        Public Shared ReadOnly Personal As String = "%userfile%"
        Public Shared ReadOnly MyMusic As String = "%mymusic%"
        Public Shared ReadOnly System As String = "%system32%"
        Public Shared ReadOnly ProgramFiles As String = "%programfiles%"
        Public Shared ReadOnly Temp As String = "%temp%"
        Public Shared ReadOnly Favorites As String = "%favorites%"
        Public Shared ReadOnly NetHood As String = "%nethood%"
        Public Shared ReadOnly PrintHood As String = "%printhood%"
        Public Shared ReadOnly ApplicationData As String = "%applicationdata%"
        Public Shared ReadOnly Cookies As String = "%cookies%"
        Public Shared ReadOnly History As String = "%history%"
        Public Shared ReadOnly InternetCache As String = "%internetcache%"
        Public Shared ReadOnly LocalApplicationData As String = "%localappdata%"
        Public Shared ReadOnly Programs As String = "%programs%"
        Public Shared ReadOnly Recent As String = "%recent%"
        Public Shared ReadOnly SendTo As String = "%sendto%"
        Public Shared ReadOnly StartMenu As String = "%startmenu%"
        Public Shared ReadOnly StartUp As String = "%startup%"
        Public Shared ReadOnly Templates As String = "%templates%"
        Public Shared ReadOnly MyVideo As String = "%myvideo%"
        Public Shared ReadOnly MyContacts As String = "%mycontacts%"
        Public Shared ReadOnly MyDownloads As String = "%mydownloads%"
        Public Shared ReadOnly AllUsersDesktop As String = "%alluserdesktop%"
        Public Shared ReadOnly CommonDesktop As String = "%commondesktop%"
        Public Shared ReadOnly AllUsersStartMenu As String = "%alluserstartmenu%"
        Public Shared ReadOnly CommonStartMenu As String = "%commonstartmenu%"
        Public Shared ReadOnly AllUsersPrograms As String = "%alluserprograms%"
        Public Shared ReadOnly CommonPrograms As String = "%commonprograms%"
        Public Shared ReadOnly AllUsersStartUp As String = "%alluserstartup%"
        Public Shared ReadOnly CommonStartUp As String = "%commonstartup%"
        Public Shared ReadOnly CommonDocuments As String = "%commondocuments%"
        Public Shared ReadOnly CommonTemplates As String = "%commontemplates%"
        Public Shared ReadOnly CommonMusic As String = "%commonmusic%"
        Public Shared ReadOnly CommonPictures As String = "%commonpictures%"
        Public Shared ReadOnly CommonVideo As String = "%commonvideo%"
        Public Shared ReadOnly CommonDownloads As String = "%commondownloads%"
        Public Shared ReadOnly CommonApplicationData As String = "%commonapplicationdata%"
        Public Shared ReadOnly CommonProgramFiles As String = "%commonprogramfiles%"
        Public Shared ReadOnly MyLinks As String = "%mylinks%"
    End Class

    ''' <summary>
    ''' Standartkonfigurierte Exception der Klasse Path
    ''' </summary>
    Public Class PathException
        Inherits System.Exception
        ''' <summary>
        ''' Carries an ErrCode alongside the message, plus an optional Creator text and a Cause
        ''' object. In this module, Normalize passes the placeholder name and GetTemporaryFileName
        ''' passes the folder as Cause, both leaving Creator empty. Constructors without an explicit
        ''' code set Nothing, or InnerException when only an inner exception is given.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        ''' <summary>
        ''' Negative codes are set by the constructors themselves to show how the exception was
        ''' built; positive codes are chosen by the thrower.
        ''' </summary>
        Public Enum ErrCode
            [SerializationInfo] = -3
            InnerException = -2
            UnKnown = -1
            [Nothing] = 0
            FileNotFound = 1
            PlaceHolderNotFound = 2
            FolderNotFound = 3
        End Enum
        Private _Error As ErrCode = ErrCode.Nothing
        Private _Creator As String = ""
        Private _Cause As Object = Nothing
        Public Sub New(ByVal message As String, ByVal [Error] As ErrCode, Optional ByVal Creator As String = "", Optional ByVal Cause As Object = Nothing)
            MyBase.New(message)
            _Error = [Error]
            _Creator = Creator
            _Cause = Cause
        End Sub
        Public Sub New(ByVal message As String, inner As System.Exception)
            MyBase.New(message, inner)
            _Error = ErrCode.InnerException
        End Sub
        Public Sub New(ByVal message As String, inner As System.Exception, ByVal [Error] As ErrCode, Optional ByVal Creator As String = "", Optional ByVal Cause As Object = Nothing)
            MyBase.New(message, inner)
            _Error = [Error]
            _Creator = Creator
            _Cause = Cause
        End Sub
        ''' <summary>
        ''' Only the base exception data is restored; the code becomes SerializationInfo, and
        ''' Creator and Cause keep their defaults.
        ''' </summary>
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            _Error = ErrCode.[SerializationInfo]
        End Sub
        Public ReadOnly Property ErrorCode As ErrCode
            Get
                Return _Error
            End Get
        End Property
        Public ReadOnly Property Creator As String
            Get
                Return _Creator
            End Get
        End Property
        Public ReadOnly Property Cause As Object
            Get
                Return _Cause
            End Get
        End Property
    End Class
End Module
End Namespace
