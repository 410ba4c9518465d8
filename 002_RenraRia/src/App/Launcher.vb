' Starts a Windows Forms application, loads its localized message texts, and acts on the
' command-line argument during Startup. Startup first fills the shared _Resources array, indexed
' by MessageKey, and every message text shown later is read from it. With one argument, the code
' either writes and opens a registry file (two switch values) or checks whether the argument's
' drive root is a ready removable drive holding a configured folder, then logs, asks, or launches
' another program through Shell. The ILocalizationResource members let a localization layer read
' and replace the same shared arrays. Every path through Startup ends the process with End.
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices
Imports RenraRia.Localization
Imports RenraRia.MessageBox

Namespace App
Friend Class Launcher
    Inherits WindowsFormsApplicationBase
    Implements ILocalizationResource

    ''' <summary>
    ''' Active message texts in MessageKey order. Set by Startup, SetCultureData and
    ''' SetCurrentCultureName, and handed out only as a clone by GetCultureData.
    ''' </summary>
    Private Shared _Resources As String()
    ''' <summary>
    ''' Comes from LocalizationBase.LanguageResource in GetCultureResourceValues. When it is
    ''' Nothing, only the built-in tables from GetLocalResources are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Stays Nothing until a culture is resolved. GetCurrentCultureName derives a name from the
    ''' application culture while it is Nothing.
    ''' </summary>
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Section key passed to LoadResourceDataSection, both directly and through
    ''' GetResourceClassName.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = StringDecoder.DecodeString("")

    <STAThread()>
    Friend Shared Sub Main(ByVal Args As String())
        ' Must run before any window is created, so it comes before Run.
        Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering)
        AppServices.Application.Run(Args)
    End Sub

    ''' <summary>
    ''' Chooses a built-in table by the first two characters of cultureName. One prefix has its own
    ''' table and reports itself through foundCulture; any other culture gets the default table.
    ''' Each table has 18 entries, one per MessageKey member in enum order, so
    ''' _Resources(MessageKey.X) indexes correctly. A new array is built on every call, so callers
    ''' may modify it freely.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultureName As String, ByRef foundCulture As String) As String()
        Dim values As String()
        Select Case Left(cultureName, 2)
            Case StringDecoder.DecodeString("fŤ")
                values = New String() {
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString("")
                }
                ' foundCulture is ByRef. Callers that pass Nothing simply discard it.
                foundCulture = StringDecoder.DecodeString("fŤ")
            Case Else
                values = New String() {
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString(""),
                    StringDecoder.DecodeString("")
                }
                foundCulture = StringDecoder.DecodeString("")
        End Select
        Return values
    End Function

    ''' <summary>
    ''' Key names come back in the same order as the value arrays.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(MessageKey))
    End Function

    ''' <summary>
    ''' Loads the texts for the application culture. If the localization base has a section for that
    ''' culture, the section is read against the MessageKey names, with that culture's built-in
    ''' table also supplied. Otherwise the built-in table is returned.
    ''' </summary>
    Private Shared Function GetCultureResourceValues() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim section As INI.Section
        Dim cultureName As String = AppServices.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = cultureName
                ' The culture is recorded only when a section was actually found.
                Return LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(MessageKey)), GetLocalResources(cultureName, Nothing))
            End If
        End If
        ' Fallback path. The ByRef argument writes the matched prefix or the default culture name
        ' into _CurrentCultureName.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Lists the two cultures that have built-in tables, matching the two branches of
    ''' GetLocalResources.
    ''' </summary>
    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {StringDecoder.DecodeString("fŤ"), StringDecoder.DecodeString("")}
    End Function

    ''' <summary>
    ''' Before any culture is recorded, returns the known prefix when the application culture starts
    ''' with it, and the default name otherwise. After that, returns the recorded name unchanged.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If AppServices.Application.Culture.Name.StartsWith(StringDecoder.DecodeString("fŤ")) Then
                Return StringDecoder.DecodeString("fŤ")
            End If
            Return StringDecoder.DecodeString("")
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' cultureName is ignored. The caller gets a copy of the active texts, or the built-in table
    ''' for the current culture if none are loaded yet. Always returns True.
    ''' </summary>
    Private Function GetCultureData(ByVal cultureName As String, ByRef names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(MessageKey))
        If _Resources IsNot Nothing Then
            Values = DirectCast(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for cultureName and overwrites entries by name, so any key
    ''' the caller omits keeps its built-in text. Names that do not parse as MessageKey are skipped.
    ''' Values is read at the same index as names, so it needs at least as many entries. Example:
    ''' names = {"NoDrivePath"} and Values = {"x"} parse to key 17, so resources(17) becomes "x".
    ''' </summary>
    Private Function SetCultureData(ByVal cultureName As String, ByVal names As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim key As MessageKey
        Dim resources As String() = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To names.GetUpperBound(0)
            If [Enum].TryParse(Of MessageKey)(names(i), key) Then
                resources(key) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = resources
        Return True
    End Function

    ''' <summary>
    ''' Tries the localization section for cultureName first, using the table from a fixed decoded
    ''' culture alongside it. If that yields texts, the culture is recorded. Otherwise the built-in
    ''' table is used, and the ByRef argument sets _CurrentCultureName to the matched culture.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal cultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(MessageKey)), GetLocalResources(StringDecoder.DecodeString(""), Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' Runs before the main form. With no argument, it reports NoDrivePath and ends.
    ''' </summary>
    Private Sub IxviNor_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        Dim strDriv As String
        Dim strCardPath As String

        ' The skin style is set before any message box or form can appear.
        RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Auto
        ' Must come before any Message.Show call, because every message text is looked up in
        ' _Resources.
        _Resources = GetCultureResourceValues()
        If Me.CommandLineArgs.Count > 0 Then

            ' Log file in the settings folder. ntf records whether it already existed, and that
            ' decides below whether a running process is handled silently or by asking the user.
            strCardPath = SettingsLocator.PropertyPath() & Path.DirectorySeparatorChar & StringDecoder.DecodeString("")
            Dim cardPathLog As INI.FileBase = Nothing
            Dim ntf As Boolean = False
            If File.Exists(strCardPath) Then
                cardPathLog = New INI.FileBase(strCardPath)
                ntf = True
            End If

            ' If PropertyFile returns Nothing, all handling is skipped and the process ends at the
            ' final End.
            Dim CardProperty As INI.FileBase = SettingsLocator.PropertyFile()
            If CardProperty IsNot Nothing Then
                ' A missing settings section is reported to the user and then added, so the lookup
                ' below can find it.
                If Not CardProperty.SectionExists(StringDecoder.DecodeString("")) Then
                    Message.Show(_Resources(MessageKey.NoCopyCardSection) & Environment.NewLine & _Resources(MessageKey.DefaultParameters), StringDecoder.DecodeString(""), eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                    CardProperty.SectionAdd(StringDecoder.DecodeString(""), True)
                End If
                If CardProperty.SectionExists(StringDecoder.DecodeString("")) Then
                    Dim secCart As INI.Section = CardProperty.Item(StringDecoder.DecodeString(""), True)
                    ' A decoded default applies when the key is absent. An empty MemoryPath skips
                    ' drive handling and goes straight to the choice form.
                    Dim MemoryPath As String = secCart.KeyExt(StringDecoder.DecodeString(""), StringDecoder.DecodeString("Yŀɀ͋ь"))

                    If MemoryPath.Length > 0 Then
                        Dim hasDrive As Boolean = False
                        ' Only a single argument is interpreted. With more arguments hasDrive
                        ' stays False, and the NoDrivePath message is shown.
                        If e.CommandLine.Count = 1 Then
                            Try
                                Select Case e.CommandLine(0)
                                    ' The two switch values write and open a registry file, then
                                    ' end the process. Errors in either are swallowed.
                                    Case StringDecoder.DecodeString("-ų")
                                        Try
                                            RegisterDefaultPath()
                                        Catch
                                        End Try
                                        End
                                    Case StringDecoder.DecodeString("-Ŵ")
                                        Try
                                            UnregisterDefaultPath()
                                        Catch
                                        End Try
                                        End
                                    Case Else
                                        ' Any other argument is treated as a path. For example,
                                        ' "E:\photos\a.jpg" gives "E:\". If GetPathRoot throws,
                                        ' hasDrive stays False.
                                        strDriv = Path.GetPathRoot(e.CommandLine(0))
                                        hasDrive = True
                                End Select
                            Catch
                            End Try
                        End If

                        If hasDrive Then
                            ' A drive qualifies only if its root equals strDriv exactly, it is
                            ' ready, it is removable, and the configured folder exists on it. If
                            ' no drive qualifies, the loop ends and control reaches the choice
                            ' form.
                            For Each dr As DriveInfo In AppServices.Computer.FileSystem.Drives
                                If Not dr.RootDirectory.FullName.Equals(strDriv) Then
                                    Continue For
                                End If
                                If Not dr.IsReady Then
                                    Continue For
                                End If
                                If dr.DriveType <> DriveType.Removable Then
                                    Continue For
                                End If
                                ' The leading backslash is trimmed because Path.Combine("E:\",
                                ' "\X") would return "\X" and drop the drive; after trimming the
                                ' result is "E:\X".
                                If Not Directory.Exists(Path.Combine(dr.RootDirectory.FullName, MemoryPath.TrimStart("\"c))) Then
                                    Continue For
                                End If
                                Dim i As Integer
                                ' GetUpperBound is -1 when no process matches. The second process
                                ' name is checked only when the first one is not running.
                                i = Process.GetProcessesByName(StringDecoder.DecodeString("")).GetUpperBound(0)
                                If i < 0 Then
                                    i = Process.GetProcessesByName(StringDecoder.DecodeString("")).GetUpperBound(0)
                                End If
                                ' A matching process is running. If the log file existed, the
                                ' drive root is stamped with the current time and the process ends
                                ' without asking.
                                If i >= 0 Then
                                    If ntf Then
                                        cardPathLog.SectionAddIfNotExist(StringDecoder.DecodeString("Hūɶͬѵ"), True)
                                        Dim j As INI.Section = cardPathLog.Item(StringDecoder.DecodeString("Hūɶͬѵ"), True)
                                        j.Key(strDriv) = Now.ToString
                                        j = Nothing
                                        cardPathLog.Save(False)
                                        cardPathLog = Nothing
                                        End
                                    End If

                                    ' Yes launches the program, No creates the log so later
                                    ' launches take the silent branch above, and Cancel just ends.
                                    Select Case Message.Show(_Resources(MessageKey.MsgBoxQuestionOfNewInstance), _Resources(MessageKey.MsgBoxQuestionOfNewInstanceTitle), eIcon.Question, eButton.YesNoCancel, eButton.None, StringDecoder.DecodeString(""))
                                        Case eButton.Yes
                                            Try
                                                ' Command line: application folder, decoded prefix,
                                                ' the raw first argument, then a decoded suffix. A
                                                ' launch failure only shows the Register hint.
                                                Shell(PropertyPath() & StringDecoder.DecodeString("&Īɧ͠Тԣ") & Me.CommandLineArgs(0) & StringDecoder.DecodeString("#"), AppWinStyle.NormalFocus)
                                            Catch ex As Exception
                                                Register(Nothing)
                                            End Try
                                            End
                                        Case eButton.No
                                            ' Create is called first so the file exists before it
                                            ' is reopened for editing.
                                            cardPathLog = New INI.FileBase()
                                            cardPathLog.Create(strCardPath)
                                            cardPathLog = Nothing
                                            cardPathLog = New INI.FileBase(strCardPath)
                                            cardPathLog.SectionAddIfNotExist(StringDecoder.DecodeString(""), True)
                                            Dim j As INI.Section = cardPathLog.Item(StringDecoder.DecodeString(""), True)
                                            j.Key(StringDecoder.DecodeString("")) = Now.ToString
                                            j = Nothing
                                            cardPathLog.Save(False)
                                            cardPathLog = Nothing
                                            End
                                        Case eButton.Cancel
                                            End
                                    End Select
                                Else
                                    ' No matching process is running, so the program is launched
                                    ' without asking.
                                    Try
                                        Shell(PropertyPath() & StringDecoder.DecodeString("&Īɧ͠Тԣ") & Me.CommandLineArgs(0) & StringDecoder.DecodeString("#"), AppWinStyle.NormalFocus)
                                    Catch ex As Exception
                                        Register(Nothing)
                                    End Try
                                    End
                                End If
                            Next
                        Else
                            ' Reached when there was not exactly one argument or no root could be
                            ' taken from it.
                            Message.Show(_Resources(MessageKey.NoDrivePath), StringDecoder.DecodeString(""), eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                        End If
                    End If
                    secCart = Nothing
                End If
                ' Reached when MemoryPath is empty or no drive qualified. The choice form gets the
                ' first argument. Cancel ends; any other result launches with a different decoded
                ' prefix. Finally disposes the form on every exit from the Try.
                If Me.CommandLineArgs.Count > 0 Then
                    Dim fm As New frmProgrammChoice(_Resources(MessageKey.MsgBoxChoiceActionIfNoMemoryCard), e.CommandLine(0))
                    Try
                        fm.TopMost = True
                        fm.BringToFront()

                        Select Case fm.ShowDialog
                            Case DialogResult.Cancel
                                End
                            Case Else
                                Try
                                    Shell(PropertyPath() & StringDecoder.DecodeString("""ģ") & Me.CommandLineArgs(0) & StringDecoder.DecodeString("#"), AppWinStyle.NormalFocus)
                                Catch ex As Exception
                                    Register(Nothing)
                                End Try
                        End Select
                    Finally
                        If fm IsNot Nothing Then
                            fm.Dispose()
                        End If
                    End Try
                End If
            End If
            End
        Else
            Message.Show(_Resources(MessageKey.NoDrivePath), StringDecoder.DecodeString(""), eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
            End
        End If
    End Sub

    ''' <summary>
    ''' Application folder with a trailing backslash, so a decoded command text can be appended
    ''' directly. This differs from SettingsLocator.PropertyPath.
    ''' </summary>
    Private Function PropertyPath() As String
        Return AppServices.Application.Info.DirectoryPath & "\"
    End Function

    ''' <summary>
    ''' Only shows a message naming the registry file. strTitle is Nothing when it is called after a
    ''' failed Shell.
    ''' </summary>
    Private Sub Register(Optional ByVal strTitle As String = Nothing)

        Message.Show(String.Format(_Resources(MessageKey.IxteRioNotFound), "IxviNor.reg"), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))

    End Sub

    ''' <summary>
    ''' Creates a folder whose path ends in DefaultPath.reg, replaces IxviNor.reg inside it, writes
    ''' lines embedding the executable and application paths, and opens the file through the shell.
    ''' Each failing step shows a message and returns, leaving later steps undone.
    ''' </summary>
    Private Sub RegisterDefaultPath()
        Dim strRegFile As String = SettingsLocator.PropertyPath() & "DefaultPath.reg"
        Dim strTitle As String = _Resources(MessageKey.MessageRegisterTitle)
        Dim strErr As String
        strErr = _Resources(MessageKey.MessageRegisterErrorMsg)

        If Not Directory.Exists(strRegFile) Then
            Try
                Directory.CreateDirectory(strRegFile)
            Catch
                ' strErr is formatted with {0} as a line break and {1} as the path.
                Message.Show(_Resources(MessageKey.MessageRegisterPathCouldNotGenerated) & String.Format(strErr, Environment.NewLine, strRegFile), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                Return
            End Try
        End If

        ' strRegFile changes from the folder path to the file path here, so later messages show
        ' the file.
        strRegFile &= "\IxviNor.reg"
        If File.Exists(strRegFile) Then
            Try
                File.Delete(strRegFile)
            Catch ex As Exception
                Register(strTitle)
                Return
            End Try
        End If

        Try
            ' Both paths are rewritten by replacing one decoded sequence with another before they
            ' are embedded in the written lines.
            Dim strPath As String = Application.ExecutablePath.Replace(StringDecoder.DecodeString("]"), StringDecoder.DecodeString("^ŝ"))
            Dim strCardPath As String = PropertyPath().Replace(StringDecoder.DecodeString("]"), StringDecoder.DecodeString("^ŝ"))

            ' The rewritten application folder is checked before anything is written. If it is
            ' missing, no file is created.
            If Not Directory.Exists(strCardPath) Then
                Message.Show(String.Format(_Resources(MessageKey.IxteRioNotFound), StringDecoder.DecodeString("")), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                Return
            End If

            ' False truncates any existing file. Encoding.Default writes in the system ANSI code
            ' page.
            Using sw As New System.IO.StreamWriter(strRegFile, False, System.Text.Encoding.Default)
                With sw
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString("CĿȣ") & strCardPath & StringDecoder.DecodeString("/Ĳȣ"))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString("CĿȣ") & strPath & StringDecoder.DecodeString("$Ħỵ̄"))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString("") & strCardPath & StringDecoder.DecodeString("/Ĳȣ"))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Message.Show(_Resources(MessageKey.MessageRegisterCouldNotCreateRegFile) & String.Format(strErr, Environment.NewLine, strRegFile), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
            Return
        End Try

        ' UseShellExecute must be True for a non-executable file to open with the program
        ' associated with its extension. ErrorDialog shows the system dialog if that fails. Start
        ' does not wait, and the caller ends the process right after.
        Try
            Dim myRegProc As New Process
            With myRegProc.StartInfo
                .UseShellExecute = True
                .FileName = strRegFile
                .CreateNoWindow = False
                .ErrorDialog = True
            End With
            myRegProc.Start()
        Catch ex As Exception
            Message.Show(ex.Message, strTitle, eIcon.Exclamation, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
        End Try

    End Sub

    ''' <summary>
    ''' Same folder, delete, write and open steps as RegisterDefaultPath, but with decoded folder
    ''' and file names and fixed lines that contain no paths. A failed delete shows its own message
    ''' instead of the Register hint.
    ''' </summary>
    Private Sub UnregisterDefaultPath()
        Dim strRegFile As String = SettingsLocator.PropertyPath() & StringDecoder.DecodeString("")
        Dim strTitle As String = _Resources(MessageKey.MessageRegisterRemoveTitle)
        Dim strErr As String
        strErr = _Resources(MessageKey.MessageRegisterRemoveErrorMsg)

        ' As in RegisterDefaultPath, a missing folder is created, and a failure ends the method
        ' with a message.
        If Not Directory.Exists(strRegFile) Then
            Try
                Directory.CreateDirectory(strRegFile)
            Catch
                Message.Show(_Resources(MessageKey.MessageRegisterPathCouldNotGenerated) & String.Format(strErr, Environment.NewLine, strRegFile), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                Return
            End Try
        End If

        strRegFile &= StringDecoder.DecodeString("")
        If File.Exists(strRegFile) Then
            Try
                File.Delete(strRegFile)
            Catch ex As Exception
                Message.Show(_Resources(MessageKey.MessageRegisterOldRegFileCouldNotRemoved) & String.Format(strErr, Environment.NewLine, strRegFile), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
                Return
            End Try
        End If

        Try
            ' Overwrites the file in the system ANSI code page, like the register variant.
            Using sw As New System.IO.StreamWriter(strRegFile, False, System.Text.Encoding.Default)
                With sw
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .WriteLine(StringDecoder.DecodeString(""))
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Message.Show(_Resources(MessageKey.MessageRegisterCouldNotCreateRegFile) & String.Format(strErr, Environment.NewLine, strRegFile), strTitle, eIcon.Information, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
            Return
        End Try

        ' Opened through the shell association, like the register variant. Start does not wait.
        Try
            Dim myRegProc As New Process
            With myRegProc.StartInfo
                .UseShellExecute = True
                .FileName = strRegFile
                .CreateNoWindow = False
                .ErrorDialog = True
            End With
            myRegProc.Start()
        Catch ex As Exception
            Message.Show(ex.Message, strTitle, eIcon.Exclamation, eButton.Ok, eButton.None, StringDecoder.DecodeString(""))
        End Try

    End Sub

    ''' <summary>
    ''' Single-instance mode is off, so each launch runs its own Startup with its own arguments.
    ''' Settings are saved on exit, and the application stays alive until every form has closed.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New()
        MyBase.New(AuthenticationMode.Windows)
        Me.IsSingleInstance = False
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        Me.ShutdownStyle = ShutdownMode.AfterAllFormsClose
    End Sub

    <DebuggerStepThrough()>
    Protected Overrides Sub OnCreateMainForm()
        ' Called by the application framework to obtain the main form.
        Me.MainForm = AppServices.Forms.Card
    End Sub

    ''' <summary>
    ''' Member order fixes the array indexes, so each built-in table in GetLocalResources must hold
    ''' one entry per member at the same position. The names also serve as keys for ResourceNames,
    ''' SetCultureData and the localization sections.
    ''' </summary>
    Private Enum MessageKey
        MsgBoxQuestionOfNewInstanceTitle
        MsgBoxQuestionOfNewInstance
        MsgBoxChoiceActionIfNoMemoryCard
        LanguageNotSet
        NoCopyCardSection
        DefaultParameters
        UnhandledErrorOccurred
        InfoStoredAt
        AskContinue
        MessageRegisterTitle
        MessageRegisterErrorMsg
        MessageRegisterPathCouldNotGenerated
        MessageRegisterOldRegFileCouldNotRemoved
        MessageRegisterCouldNotCreateRegFile
        MessageRegisterRemoveTitle
        MessageRegisterRemoveErrorMsg
        IxteRioNotFound
        NoDrivePath
    End Enum

End Class
End Namespace
