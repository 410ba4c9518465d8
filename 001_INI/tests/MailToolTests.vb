Imports System.Diagnostics

' The mail tool's jobs, run as the program itself: MAPIWrapper.exe under Mono, as the README starts it.
Public Class MailToolTests

    Private Shared Function Run(ByVal ParamArray args() As String) As Tuple(Of Integer, String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MAPIWrapper.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """" & String.Concat(args.Select(Function(a) " """ & a & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
            p.WaitForExit()
            Return Tuple.Create(p.ExitCode, output)
        End Using
    End Function

    <Fact>
    Public Sub NoArgumentEndsWith100()
        Dim r = Run()
        Assert.Equal(100, r.Item1)
        Assert.StartsWith("MAPIWrapper", r.Item2)
    End Sub

    <Fact>
    Public Sub MissingFileEndsWith101()
        Assert.Equal(101, Run(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")).Item1)
    End Sub

    ''' <summary>
    ''' INI.File checks its licence key before it reads the mail file. That key is not to be had here,
    ''' so the tool ends at that check, before the mail program is called.
    ''' </summary>
    <Fact>
    Public Sub MailFileEndsAtTheLicenceCheck()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        IO.File.WriteAllText(file, "[To]" & vbCrLf & "jane@example.org=Jane Doe" & vbCrLf & "[Mail]" & vbCrLf & "Subject=Hello" & vbCrLf)
        Try
            Dim r = Run(file)
            Assert.NotEqual(0, r.Item1)
            Assert.Contains("INI.INISecurityException", r.Item2)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
