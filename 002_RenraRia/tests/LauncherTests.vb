Imports System.Diagnostics

''' <summary>
''' The launcher's jobs, each run from its own Sub Main in a host process (LauncherHost.exe) that answers its
''' dialogs, with a settings folder of its own (XDG_CONFIG_HOME, where Mono puts ApplicationData).
''' </summary>
Public Class LauncherTests
    Implements IDisposable

    Private ReadOnly _Config As String = Path.Combine(Path.GetTempPath(), "launcher-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Card As String = Path.Combine(Path.GetTempPath(), "launcher-card-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_Config)
        Directory.CreateDirectory(_Card)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Config, True)
        Directory.Delete(_Card, True)
    End Sub

    ''' <summary>Starts the launcher with <paramref name="args"/>, answering its dialogs with <paramref name="answers"/>.</summary>
    Private Function RunLauncher(ByVal answers As String, ByVal ParamArray args As String()) As String()
        Dim host As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(LauncherTests).Assembly.CodeBase).LocalPath), "LauncherHost.exe")
        Dim info As New ProcessStartInfo("mono", """" & host & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("XDG_CONFIG_HOME") = _Config
        info.EnvironmentVariables("LANG") = "en_US.UTF-8"
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("LAUNCHER_ANSWERS") = answers
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000), "the launcher did not end")
            Assert.Equal(0, p.ExitCode)
            Return output.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    <Fact>
    Public Sub NoArgument_ShowsTheNoDrivePathMessageAndEnds()
        Assert.Equal({"FORM dlgMessage"}, RunLauncher(""))
    End Sub

    ''' <summary>
    ''' With a drive path the launcher first asks SettingsLocator.PropertyPath for its settings folder. Off a
    ''' removable drive that reads an environment variable whose name is hidden (StringDecoder), so the stand-in
    ''' hands Environ an empty name, which Visual Basic's Environ refuses; the launcher ends there.
    ''' </summary>
    <Fact>
    Public Sub DrivePath_AsksSettingsLocatorForTheSettingsFolder()
        Assert.Equal({"EXCEPTION ArgumentException", "AT SettingsLocator.PropertyPath"}, RunLauncher("Cancel", _Card))
    End Sub

    <Fact>
    Public Sub ProgramChoice_FileManager_IsStartedByShellOnThePath()
        Using choice As New frmProgrammChoice("", _Card)
            choice.Show()
            Dim fileManager As Button = DirectCast(choice.Controls.Find("cmdWindowsExplorer", True).Single(), Button)
            Assert.Throws(Of FileNotFoundException)(Sub() fileManager.PerformClick())
        End Using
    End Sub

    ''' <summary>"" is the invariant culture: the name GetLocalCultureNames lists, and Mono's in a locale such as C.UTF-8.</summary>
    <Theory>
    <InlineData("en-US")>
    <InlineData("")>
    Public Sub LocalResources_HoldATextForEachMessageKey(ByVal cultureName As String)
        Assert.Equal(App.Launcher.ResourceNames().Length, App.Launcher.GetLocalResources(cultureName, Nothing).Length)
    End Sub
End Class
