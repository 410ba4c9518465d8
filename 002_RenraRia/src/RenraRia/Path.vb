' Resolves path strings whose first segment is a placeholder into real folder locations, and
' builds absolute paths and unused temporary file names. Normalize decides whether the first
' segment is wrapped in one of the delimiter pairs in _aPlaceHolder, and resolves the name inside
' through GetSpecialFolderPath, a fallback Select and registry lookups via EvaluatePath. NormPath
' runs Normalize first and then anchors any path without a colon to a drive or a base folder.
' Error text comes from the nested LocalizedResources class, whose string table is loaded once
' when the class is first used and can be replaced through SetCultureData. Failures are raised as
' PathException with an ErrCode.
Imports System.Runtime.Serialization
Imports RenraRia.Localization

Namespace RenraRia
Public Module Path
    ''' <summary>
    ''' Holds the names of the available placeholder
    ''' </summary>
    Private _aPlaceHolder() As String = {"", "", "", ""}
    ''' <summary>
    ''' Substitutes the placeholder with their values.
    ''' </summary>
    ''' <param name="strPath">A string that may contains the placeholders</param>
    ''' <returns>A string with substituted placeholder with their values.</returns>
    ''' <exception cref="PathException">Possible error is: <see cref="PathException.ErrCode.PlaceHolderNotFound"/></exception>
    ''' <remarks></remarks>
    Public Function Normalize(strPath As String) As String
        ' Null and empty input both give Nothing, so NormPath also returns Nothing for them.
        If String.IsNullOrEmpty(strPath) Then Return Nothing
        ' With a limit of 2, Split cuts only at the first separator, so aPathRest(0) is the
        ' candidate placeholder and aPathRest(1), if present, keeps the rest of the path
        ' untouched.
        Dim aPathRest() As String = Split(strPath, System.IO.Path.DirectorySeparatorChar, 2)
        ' The array's four entries are read as two opening/closing delimiter pairs (iIndex 0 and
        ' 2), and the first pair that encloses the segment wins.
        For iIndex As Integer = 0 To _aPlaceHolder.GetUpperBound(0) Step 2
            If aPathRest(0).StartsWith(_aPlaceHolder(iIndex)) AndAlso aPathRest(0).EndsWith(_aPlaceHolder(iIndex + 1)) Then
                ' CChar keeps only the first character of each delimiter, and TrimStart/TrimEnd
                ' strip every repeated copy of it from the ends of the segment.
                aPathRest(0) = aPathRest(0).TrimStart(CChar(_aPlaceHolder(iIndex))).TrimEnd(CChar(_aPlaceHolder(iIndex + 1)))
                ' A segment that was nothing but delimiters is not a placeholder name, so the
                ' input is returned unchanged.
                If aPathRest(0).Length = 0 Then Return strPath
                'Obtain the string
                Dim strCropPath As String = GetSpecialFolderPath(aPathRest(0))
                ' The special-folder table is tried first; only an empty result reaches the
                ' additional names below.
                If String.IsNullOrEmpty(strCropPath) Then
                    'No path found, check the additional placeholders
                    Select Case aPathRest(0).ToLower
                        Case "", ""
                            strCropPath = Environment.SystemDirectory
                        Case "", "", ""
                            strCropPath = Environment.ExpandEnvironmentVariables("")
                        Case ""
                            strCropPath = Environment.ExpandEnvironmentVariables("")
                        Case ""
                            strCropPath = Environment.ExpandEnvironmentVariables("")
                        Case ""
                            strCropPath = Environment.ExpandEnvironmentVariables("")
                        Case ""
                            strCropPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                        Case ""
                            strCropPath = EvaluatePath("", "", "")
                            ' Registry-based names are the only fallback cases that throw inside
                            ' the Select, with a message that adds the registry-key text to the
                            ' general one.
                            If String.IsNullOrEmpty(strCropPath) Then _
                                Throw New PathException(LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorPlaceholderCantDetermined) & " " & LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorRegistryKeyNotExists), PathException.ErrCode.PlaceHolderNotFound, "", aPathRest(0))
                        Case ""
                            strCropPath = Environment.ExpandEnvironmentVariables("") & ""
                        Case ""
                            strCropPath = EvaluatePath("", "", "")
                            If String.IsNullOrEmpty(strCropPath) Then _
                                Throw New PathException(LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorPlaceholderCantDetermined) & " " & LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorRegistryKeyNotExists), PathException.ErrCode.PlaceHolderNotFound, "", aPathRest(0))
                        Case Else
                            ' An unknown name is not an error here: the original string,
                            ' delimiters included, is returned as it was.
                            Return strPath
                    End Select
                End If
                'Save the sub path
                If String.IsNullOrEmpty(strCropPath) Then _
                    Throw New PathException(LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorPlaceholderCantDetermined), PathException.ErrCode.PlaceHolderNotFound, "", aPathRest(0))
                ' This guard catches any branch that produced an empty folder, including empty or
                ' failed lookups in GetSpecialFolderPath, which report failure as an empty string.
                aPathRest(0) = strCropPath
                ' The resolved folder takes the place of the first segment. For example, a wrapped
                ' name followed by \a\b gives the resolved folder plus \a\b; with no separator in
                ' the input, only the folder is returned.
                Return String.Join(System.IO.Path.DirectorySeparatorChar, aPathRest)
            End If
        Next
        ' No delimiter pair enclosed the first segment, so the string is passed through unchanged.
        Return strPath
    End Function

    ''' <summary>
    ''' Queries the firefox file system path from the registry. The function simply wraps the EvaluatePath Function.
    ''' </summary>
    ''' <returns>The firefox file system path found in the registry.</returns>
    ''' <remarks></remarks>
    Public Function FFPath() As String
        ' Six registry lookups are tried in order, and each later one runs only when every earlier
        ' one gave Nothing or an empty string, so the first non-empty value is returned.
        Dim strValue As String = EvaluatePath("", "", "")
        If String.IsNullOrEmpty(strValue) Then
            strValue = EvaluatePath("", "", "")
            If String.IsNullOrEmpty(strValue) Then
                strValue = EvaluatePath("", "", "")
                If String.IsNullOrEmpty(strValue) Then
                    strValue = EvaluatePath("", "", "")
                    If String.IsNullOrEmpty(strValue) Then
                        strValue = EvaluatePath("", "", "")
                        If String.IsNullOrEmpty(strValue) Then
                            strValue = EvaluatePath("", "", "")
                            ' For the last lookup, Left keeps the text up to two characters before
                            ' the first match of the marker, using a case-insensitive search; a
                            ' match at position 20 keeps 18 characters.
                            If Not String.IsNullOrEmpty(strValue) Then strValue = Left(strValue, InStr(1, strValue, "", CompareMethod.Text) - 2)
                        End If
                    Else
                        ' The fourth lookup is cut the same way as the last one.
                        strValue = Left(strValue, InStr(1, strValue, "", CompareMethod.Text) - 2)
                    End If
                End If
            End If
        End If

        ' Nothing or an empty string means no lookup produced a value.
        Return strValue
    End Function

    ''' <summary>
    ''' Queries the firefox data file system path from the registry. The function simply wraps the <see cref="FFPath"/> function.
    ''' </summary>
    ''' <returns>The firefox path found in the registry.</returns>
    ''' <remarks></remarks>
    Public Function FFDataPath() As String
        ' If this single lookup is empty, the result is whatever FFPath finds, so an empty result
        ' here means both failed.
        Dim strValue As String = EvaluatePath("", "", "")
        If String.IsNullOrEmpty(strValue) Then
            'Assume same path as firefox installation path
            strValue = FFPath()
        End If
        Return strValue
    End Function

    ''' <summary>
    ''' Reads one registry value through My.Computer.Registry.GetValue and turns any exception into
    ''' Nothing; callers therefore test the result with String.IsNullOrEmpty.
    ''' </summary>
    Private Function EvaluatePath(ByVal strKey As String, ByVal strValueName As String, ByVal strDefaultValue As String) As String
        Try
            ' GetValue gives Nothing when the key does not exist, and calling ToString on that
            ' throws, which the Catch turns into Nothing as well.
            Return My.Computer.Registry.GetValue(strKey, strValueName, strDefaultValue).ToString
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps a folder name, compared in lower case, to a path taken from Environment.GetFolderPath,
    ''' an expanded environment variable, FFPath/FFDataPath or a registry value. Failed registry
    ''' reads end in an empty string rather than an exception, which Normalize treats as unknown.
    ''' </summary>
    Public Function GetSpecialFolderPath(ByVal Path As String) As String
        Select Case Path.ToLower()
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Case "", ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.System)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
            Case ""
                Return Environment.ExpandEnvironmentVariables("")
            Case ""
                Return FFPath()
            Case ""
                Return FFDataPath()
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Case ""
                ' As in EvaluatePath, a missing key or any other registry error is caught, but
                ' here the result is an empty string instead of Nothing.
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Cookies)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.History)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Programs)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Recent)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.Templates)
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "", ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "", ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "", ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case "", ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Try : Return My.Computer.Registry.GetValue("", "", "").ToString : Catch ex As Exception : Return "" : End Try
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Case ""
                Return Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
            Case ""
                ' Unlike the other registry cases, the value returned by GetValue is assigned
                ' without ToString, and only an exception changes it to the empty string.
                Dim strTemp As String
                Try
                    strTemp = My.Computer.Registry.GetValue("", "", "")
                Catch ex As Exception
                    strTemp = ""
                End Try
                Return strTemp
            Case Else
                ' Any other name is looked up as an environment variable; VB's Environ returns an
                ' empty string for an undefined variable.
                Return Environ(Path)

        End Select
    End Function

    ''' <summary>
    ''' Determines whether a path is relative
    ''' </summary>
    ''' <param name="strPath">The path to check.</param>
    ''' <returns>True if the path is some way relative, False if it absolute and error codes on error.</returns>
    ''' <remarks></remarks>
    Public Function IsPathRelativ(ByVal strPath As String) As PathRelativResult
        ' Only the position of the first colon is checked. "C:\x" gives False, "\x" gives
        ' TrueWithOutDrive, "x\y" gives True, and ":x" or "ab:c" gives Error.
        If String.IsNullOrEmpty(strPath) Then Return PathRelativResult.Empty

        If strPath.IndexOf(":") = 0 Then Return PathRelativResult.Error
        Select Case strPath.IndexOf(":")
            Case -1
                'If no drive letter or colon detected, a path that begins with the separator is relative to the current drive, otherwise relative to the working dir
                If strPath.Substring(0, 1) <> System.IO.Path.DirectorySeparatorChar Then Return PathRelativResult.True
                Return PathRelativResult.TrueWithOutDrive
            Case 1
                'Drive letter and colon, absolute
                Return PathRelativResult.False
            Case Else
                'Only more than one letter before the colon is undefined
                Return PathRelativResult.Error
        End Select
    End Function
    ''' <summary>
    ''' Normalized and repairs a relative path to absolute (get fully qualified path). The path, if relative, can be relative to the user's documents folder or to another folder specified in the strBasePath parameter.
    ''' </summary>
    ''' <param name="strPath">A file or folder path to get the canonicalized path for.</param>
    ''' <param name="strBasePath">Optional folder name used if the given path is relative. If not given the default value is the user's documents folder.</param>
    ''' <returns>A normalized absolute (fully qualified) path or Nothing on error.</returns>
    ''' <remarks></remarks>
    Public Function NormPath(ByVal strPath As String, Optional ByVal strBasePath As String = Nothing, Optional ByVal strError As String = Nothing) As String
        ' Placeholders are resolved first, so a PathException from Normalize passes through to the
        ' caller.
        strPath = Normalize(strPath)
        If String.IsNullOrEmpty(strPath) Then Return Nothing

        ' A leading colon can't be made absolute; the caller gets an empty string, which differs
        ' from the Nothing returned for empty input.
        If strPath.IndexOf(":") = 0 Then
            strError = LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorSpecialShellFolder) + String.Format(LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorPathCantResolved), strPath)
            Return ""
        End If
        ' A path rooted at the separator but with no drive gets the drive root name from
        ' GetDriveInfo, and Substring(1) drops the leading backslash so the root's own separator
        ' is not doubled.
        If Not strPath.Contains(":") AndAlso strPath.StartsWith("\") Then strPath = My.Computer.FileSystem.GetDriveInfo(strPath).Name + strPath.Substring(1)
        ' An absent base folder falls back to the user's documents folder.
        If String.IsNullOrEmpty(strBasePath) Then strBasePath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' Trailing backslashes and spaces are trimmed from the base before joining: base "D:\Data\
        ' " and path "sub\f.txt" give "D:\Data\sub\f.txt".
        If Not strPath.Contains(":") Then strPath = System.IO.Path.Combine(strBasePath.TrimEnd("\"c, " "c), strPath)
        ' GetFullPath collapses "." and ".." segments: "..\x" with base "C:\Users\A\Documents"
        ' gives "C:\Users\A\x".
        Return System.IO.Path.GetFullPath(strPath)
    End Function

    ''' <summary>
    ''' Returns a unique temporary file name in the system temporary file directory.
    ''' </summary>
    ''' <returns>Full path of the file.</returns>
    Public Function GetTemporaryFileName() As String
        ' Get the path of the Temporary directory.
        Dim tempFolder As String = System.IO.Path.GetTempPath() + ""
        ' The name comes from the current time as hex, and the loop tries again while that file
        ' exists, counting on Date.Now having moved on. The file is only named, not created.
        Do
            Dim tempFileName As String = tempFolder + Hex(Date.Now.ToBinary()) + ".tmp"
            If System.IO.File.Exists(tempFileName) Then Continue Do
            Return tempFileName
        Loop
    End Function

    ''' <summary>
    ''' Returns a unique temporary file name.
    ''' </summary>
    ''' <param name="sPath">The local path that should be used for the temporary file.</param>
    ''' <param name="bCreateFile">If True, the path must exist, otherwise a <see cref="PathException"/> is thrown. Defaults to True.</param>
    ''' <param name="sPrefix">Optional file name prefix that can be used to identify the file name as a temporary file. Defaults to "".</param>
    ''' <returns>Full local path of the file.</returns>
    ''' <remarks></remarks>
    Public Function GetTemporaryFileName(ByVal sPath As String, Optional bCreateFile As Boolean = True, Optional sPrefix As String = "") As String
        Dim sTempFile As String
        ' Trailing separators are trimmed so exactly one separator is added below: "C:\Work\\"
        ' becomes "C:\Work".
        sPath = sPath.TrimEnd(System.IO.Path.DirectorySeparatorChar)
        ' The flag only decides whether the folder's existence is checked; no file is created
        ' either way.
        If bCreateFile Then
            ' The missing folder is passed as Cause, and Creator is set to the fixed text shown.
            If Not IO.Directory.Exists(sPath) Then Throw New PathException(String.Format(LocalizedResources.ResourceString(LocalizedResources.ResourceIndex.ErrorTempNameCantCreate), sPath), PathException.ErrCode.FolderNotFound, "", sPath)
        End If
        ' A prefix passed as Nothing is treated like an empty one, so the concatenation below
        ' stays well-defined.
        If sPrefix Is Nothing Then sPrefix = ""
        ' The fixed part (folder, separator, fixed text, prefix) is built once, and only the
        ' time-based hex part changes on each attempt.
        sPath = sPath + System.IO.Path.DirectorySeparatorChar + "" + sPrefix
        Do
            sTempFile = sPath + Hex(Date.Now.ToBinary()) + ".tmp"
            If System.IO.File.Exists(sTempFile) Then Continue Do
            Return sTempFile
        Loop
    End Function

    ''' <summary>
    ''' Provides the localized resource strings of this module.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class LocalizedResources
        Implements ILocalizationResource
#Region "Microsoft LocalizableStrings Pattern"
        ''' <summary>
        ''' The resources of the current language
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared WithEvents _LocalizationBase As LanguageResourceBase

        ''' <summary>
        ''' Holds the culture whose strings are in _Resources; it stays Nothing until LoadResources
        ''' or SetCultureData sets it.
        ''' </summary>
        Private Shared _CurrentCultureName As String

        ''' <summary>
        ''' The same class name is used to find this module's section in the language resource and
        ''' is returned through ILocalizationResource.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = ""

        ''' <summary>
        ''' The member order must match the order of the strings in GetLocalResources, because
        ''' ResourceString uses each member's integer value as an array index.
        ''' </summary>
        Public Enum ResourceIndex
            ErrorSpecialShellFolder
            ErrorPathCantResolved
            ErrorPlaceholderCantDetermined
            ErrorRegistryKeyNotExists
            ErrorTempNameCantCreate
        End Enum

        ''' <summary>
        ''' The shared initializer runs LoadResources once, before the class is first used, so
        ''' ResourceString never sees an unloaded table.
        ''' </summary>
        Private Shared _Resources() As String = LoadResources()

        Public Shared Function ResourceString(ByVal resource As ResourceIndex) As String
            ' The index is the enum's position, so ErrorTempNameCantCreate reads element 4 of the
            ' five-entry table.
            Return _Resources(CInt(resource))
        End Function

        Public Shared Function GetLocalResources(ByVal Culture As String, ByRef CultureFullName As String) As String()
            ' Only the first two characters of the culture name select the built-in table; both
            ' branches return five entries, one per ResourceIndex member.
            Select Case Left(Culture, 2)
                Case ""
                    Dim aNames() As String = {"", "", "", "", ""}
                    CultureFullName = ""
                    Return aNames
                Case Else
                    Dim aNames() As String = {"", "", "", "", ""}
                    CultureFullName = ""
                    Return aNames
            End Select
        End Function

        ''' <summary>
        ''' Prefers strings from the shared language resource for the current culture and class
        ''' name; when there is no resource or no matching section, it falls back to the built-in
        ''' table and records its culture name through the ByRef argument.
        ''' </summary>
        Private Shared Function LoadResources() As String()
            _LocalizationBase = LocalizationBase.LanguageResource

            Dim Sec As INI.Section
            'Look in current culture, try to load resources for current culture
            Dim strCulture As String = My.Application.Culture.Name
            If _LocalizationBase IsNot Nothing Then
                Sec = _LocalizationBase.LoadResourceDataSection(strCulture, _ResourceClassName)
                If Sec IsNot Nothing Then
                    _CurrentCultureName = strCulture
                    ' The enum names are the keys to read from the section, and the built-in
                    ' strings for the culture are passed as the third argument.
                    Return LanguageResourceBase.LoadLocalizationFromSection(Sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(strCulture, Nothing))
                End If
            End If

            ' _CurrentCultureName is passed ByRef, so GetLocalResources sets it along with
            ' returning the strings.
            Return GetLocalResources(strCulture, _CurrentCultureName)
        End Function

        ''' <summary>
        ''' Returns the keys in the same order as the resource table.
        ''' </summary>
        Public Shared Function ResourceNames() As String()
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function
        Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
            Return {"", ""}
        End Function

        ''' <summary>
        ''' Uses the culture of the loaded strings if one was recorded; otherwise it picks one of
        ''' two fixed names from the application culture's prefix.
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
            'Return the current resource culture otherwise the Culture Name (Not the Code Name) in the current Thread 
            If _CurrentCultureName IsNot Nothing Then
                Return _CurrentCultureName
            ElseIf My.Application.Culture.Name.StartsWith("") Then
                Return ""
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns a copy of the current table, or the built-in strings if none is loaded, so
        ''' callers can't change _Resources through the array; it reports success in every case.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
            ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                Values = _Resources.Clone
            End If
            Return True
        End Function

        ''' <summary>
        ''' Starts from the built-in strings for the requested culture and overwrites only the
        ''' entries whose names parse to a ResourceIndex member. Names that do not parse are
        ''' skipped, so untouched entries keep their built-in text.
        ''' </summary>
        Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceNames() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
            Dim aNames() As String = [Enum].GetNames(GetType(ResourceIndex))
            Dim aValues() As String = GetLocalResources(CultureName, Nothing)
            Dim iIndex As ResourceIndex
            ' ResourceNames and Values are parallel arrays: Values(i) must exist for each name
            ' that parses.
            For i = 0 To ResourceNames.GetUpperBound(0)
                ' Enum.TryParse compares names case-sensitively here, so a name that differs only
                ' in case is skipped.
                If [Enum].TryParse(ResourceNames(i), iIndex) Then
                    aValues(iIndex) = Values(i)
                End If
            Next
            ' The culture and the table are replaced together, so GetCurrentCultureName and
            ' ResourceString stay consistent.
            _CurrentCultureName = CultureName
            _Resources = aValues
            Return True
        End Function
#End Region
    End Class

    ''' <summary>
    ''' A data type that all the fixed names for the special (shortcut) folders.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SpecialFolderNames
        ''' <summary>
        ''' Each shared read-only field holds exactly its own name as its value.
        ''' </summary>
        Public Shared ReadOnly MyDocuments As String = "MyDocuments"
        Public Shared ReadOnly Desktop As String = "Desktop"
        Public Shared ReadOnly DesktopDirectory As String = "DesktopDirectory"
        Public Shared ReadOnly MyPictures As String = "MyPictures"
        Public Shared ReadOnly Personal As String = "Personal"
        Public Shared ReadOnly MyMusic As String = "MyMusic"
        Public Shared ReadOnly System As String = "System"
        Public Shared ReadOnly ProgramFiles As String = "ProgramFiles"
        Public Shared ReadOnly Temp As String = "Temp"
        Public Shared ReadOnly Favorites As String = "Favorites"
        Public Shared ReadOnly NetHood As String = "NetHood"
        Public Shared ReadOnly PrintHood As String = "PrintHood"

        Public Shared ReadOnly ApplicationData As String = "ApplicationData"
        Public Shared ReadOnly Cookies As String = "Cookies"
        Public Shared ReadOnly History As String = "History"
        Public Shared ReadOnly InternetCache As String = "InternetCache"
        Public Shared ReadOnly LocalApplicationData As String = "LocalApplicationData"
        Public Shared ReadOnly Programs As String = "Programs"
        Public Shared ReadOnly Recent As String = "Recent"
        Public Shared ReadOnly SendTo As String = "SendTo"
        Public Shared ReadOnly StartMenu As String = "StartMenu"
        Public Shared ReadOnly StartUp As String = "StartUp"
        Public Shared ReadOnly Templates As String = "Templates"
        Public Shared ReadOnly MyVideo As String = "MyVideo"
        Public Shared ReadOnly MyContacts As String = "MyContacts"
        Public Shared ReadOnly MyDownloads As String = "MyDownloads"

        Public Shared ReadOnly AllUsersDesktop As String = "AllUsersDesktop"
        Public Shared ReadOnly CommonDesktop As String = "CommonDesktop"
        Public Shared ReadOnly AllUsersStartMenu As String = "AllUsersStartMenu"
        Public Shared ReadOnly CommonStartMenu As String = "CommonStartMenu"
        Public Shared ReadOnly AllUsersPrograms As String = "AllUsersPrograms"
        Public Shared ReadOnly CommonPrograms As String = "CommonPrograms"
        Public Shared ReadOnly AllUsersStartUp As String = "AllUsersStartUp"
        Public Shared ReadOnly CommonStartUp As String = "CommonStartUp"
        Public Shared ReadOnly CommonDocuments As String = "CommonDocuments"
        Public Shared ReadOnly CommonTemplates As String = "CommonTemplates"
        Public Shared ReadOnly CommonMusic As String = "CommonMusic"
        Public Shared ReadOnly CommonPictures As String = "CommonPictures"
        Public Shared ReadOnly CommonVideo As String = "CommonVideo"
        Public Shared ReadOnly CommonDownloads As String = "CommonDownloads"
        Public Shared ReadOnly CommonApplicationData As String = "CommonApplicationData"
        Public Shared ReadOnly CommonProgramFiles As String = "CommonProgramFiles"
        Public Shared ReadOnly MyLinks As String = "MyLinks"
    End Class

    ''' <summary>
    ''' The exception type that is thrown by a error in this module.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PathException : Inherits Exception
        ''' <summary>
        ''' Negative codes are set by the constructors themselves: InnerException by the
        ''' message/inner-exception constructor and SerializationInfo by the deserialization
        ''' constructor.
        ''' </summary>
        Public Enum ErrCode
            SerializationInfo = -3
            InnerException = -2
            UnKnown = -1
            [Nothing] = 0
            FileNotFound = 1
            PlaceHolderNotFound = 2
            FolderNotFound = 3
        End Enum

        ''' <summary>
        ''' Stays Nothing (0) for the constructors that take no code.
        ''' </summary>
        Private _Error As ErrCode = ErrCode.Nothing
        Private _Creator As String = ""
        ''' <summary>
        ''' Holds the object the error is about; Normalize passes the placeholder name and
        ''' GetTemporaryFileName passes the folder path.
        ''' </summary>
        Private _Cause As Object = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(strMessage As String)
            MyBase.New(strMessage)
        End Sub

        Public Sub New(strMessage As String, eErrCode As ErrCode, Optional strCreator As String = "", Optional oCause As Object = Nothing)
            MyBase.New(strMessage)
            _Error = eErrCode
            _Creator = strCreator
            _Cause = oCause
        End Sub

        Public Sub New(strMessage As String, oInnerException As Exception)
            MyBase.New(strMessage, oInnerException)
            _Error = ErrCode.InnerException
        End Sub

        Public Sub New(strMessage As String, oInnerException As Exception, eErrCode As ErrCode, Optional strCreator As String = "", Optional oCause As Object = Nothing)
            MyBase.New(strMessage, oInnerException)
            _Error = eErrCode
            _Creator = strCreator
            _Cause = oCause
        End Sub

        ''' <summary>
        ''' Only the base Exception data is restored: the code becomes SerializationInfo, while
        ''' Creator and Cause keep their defaults of "" and Nothing.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            _Error = ErrCode.SerializationInfo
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

    ''' <summary>
    ''' True and False use VB's integer values of the Boolean literals (-1 and 0), and
    ''' TrueWithOutDrive marks a path rooted at the current drive rather than the working folder.
    ''' </summary>
    Public Enum PathRelativResult
        TrueWithOutDrive = -2
        [True] = -1
        [False] = 0
        [Empty] = 1
        [Error] = 2
    End Enum
End Module
End Namespace
