Imports System.Windows.Forms

' Tests of the main window's command-line switches (frmWPIPTC.Constructor.vb, area 7-APP), each from the program's start.
' -4 and -6 end the program with End (Environment.Exit), which would end the test run too: these two start the
' program in a process of its own, with its settings in a fresh folder (Mono's application data is XDG_CONFIG_HOME).
Public Class AppSwitchTests

    ' Starts RenraRia.exe beside the tests under Mono (same display and locale) with its settings under config.
    Private Shared Function StartProgram(ByVal config As String, ParamArray args As String()) As Process
        ' the code base, not the location: the runner may run a shadow copy without the program's own assemblies beside it
        Dim exe As String = New Uri(GetType(frmWPIPTC).Assembly.CodeBase).LocalPath
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(exe)}
        info.EnvironmentVariables("XDG_CONFIG_HOME") = config
        Return Process.Start(info)
    End Function

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "sw-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' -4 with fresh settings (no [frmWPIPTC] section yet): the main window's section is written empty, then its
    ' message comes up (nobody answers it in that process; it is ended once the settings are saved).
    <Fact>
    Public Sub SwitchFourEmptiesTheWindowSettings()
        Dim config As String = TempDir()
        Dim settings As String = Path.Combine(config, "RenraRia", "Test.wpm")
        Using program As Process = StartProgram(config, "-4")
            Try
                Dim saved = Function() File.Exists(settings) AndAlso File.ReadAllText(settings).Contains("[frmWPIPTC]")
                Assert.True(CardTests.WaitFor(Function() saved() OrElse program.HasExited, 60000))
                Assert.True(saved(), "settings not saved, the program ended with " & If(program.HasExited, program.ExitCode.ToString, "-"))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        Assert.EndsWith("[frmWPIPTC]", File.ReadAllText(settings).TrimEnd())
    End Sub

    ' -6:<section> with a list file: the batch list of Batch.ini sets the value in every picture of the list, and the
    ' program ends. The list-file argument's prefix is hidden (StringDecoder, "" in the code): any 11 characters stand
    ' for it, as the code cuts 11 off.
    <Fact>
    Public Sub SwitchSixRunsTheBatchUnattendedAndEnds()
        Dim config As String = TempDir()
        Dim folder As String = Path.Combine(CardTests.MakeCard(Nothing, "a.jpg", "b.jpg"), "DCIM", "100TEST")
        Directory.CreateDirectory(Path.Combine(config, "RenraRia"))
        ' Batch.View reads PropertyPath() & "Batch.ini"
        Dim batchFile As String = Path.Combine(config, "RenraRia") & "Batch.ini"
        Call New INI.FileBase().Create(batchFile)
        Dim batchLists As New INI.FileBase(batchFile)
        batchLists.SectionAddIfNotExist("Unattended", True)
        batchLists.Item("Unattended", True).Key("0") = New Batch.ValueSet With {.MetaType = Batch.MetaType.IPTC, .Variable = "City", .Value = "Berlin"}.Save()
        batchLists.Save(False)
        Dim list As String = Path.Combine(config, "list.txt")
        File.WriteAllLines(list, Directory.GetFiles(folder))
        Using program As Process = StartProgram(config, "-6:Unattended", New String("#"c, 11) & list)
            Try
                Assert.True(program.WaitForExit(90000), "the program did not end")
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
            Assert.Equal(0, program.ExitCode)
        End Using
        Assert.Equal({"Berlin", "Berlin"}, Directory.GetFiles(folder).OrderBy(Function(f) f).Select(Function(f) CardTests.City(f)))
    End Sub

    ' + with files: the fast dialog comes up on them before the main window; its OK lets the start go on.
    <Fact>
    Public Sub SwitchPlusOpensTheFastDialogOnTheFiles()
        Dim folder As String = Path.Combine(CardTests.MakeCard(Nothing, "a.jpg", "b.jpg"), "DCIM", "100TEST")
        Dim state As String = Nothing
        AppTests.WhenShown(Of FastDialog)(
            Sub(dialog)
                state = AppTests.Find(Of TextBox)(dialog, "Status").Text
                AppTests.Find(Of Button)(dialog, "btnIxteRio").PerformClick()
            End Sub)
        AppTests.StartMainWindow({"+", Path.Combine(folder, "a.jpg"), Path.Combine(folder, "b.jpg")}, Sub(main) Assert.True(main.Visible))
        Assert.Equal("1 of 2", state)
    End Sub

End Class
