Imports System.Text
Imports System.Threading

' Tests of the main program's core (area 1-CORE): INI files, language texts, error container,
' dBASE/CSV tables and GPS tracks. Each test writes its own small files into a temp folder.
Public Class CoreTests
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(1252)

    Private Shared Function TempFile(name As String, content As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "core-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, name)
        If content IsNot Nothing Then IO.File.WriteAllText(file, content, Latin1)
        Return file
    End Function

    <Fact>
    Public Sub IniFileIsLoadedChangedAndSavedAgain()
        Dim file As String = TempFile("test.cfg", String.Join(vbCrLf, {
            "; head", "[Zeta]", "b=2", "a=1 ;first", "[Alpha]", "q=""x;y"""}))

        Dim cfg As New INI.FileBase(file)
        Assert.True(cfg.LoadSuccess)
        Dim zeta As INI.Section = cfg.Item("Zeta")
        Assert.Equal("1", zeta.KeyExt("a", ""))
        Assert.Equal("first", zeta("a"))
        Assert.Equal("x;y", cfg.Item("Alpha").KeyExt("q", ""))

        zeta.Key("c") = "3"
        zeta("b") = "second"
        zeta.KeySort()
        cfg.SectionAdd("Mid", True)
        cfg.Key("m") = "with ;semicolon"
        cfg.SectionDelete("Alpha")
        cfg.SectionSort(1)
        Assert.True(cfg.IsChanged)
        Assert.True(cfg.Save(False))
        Assert.False(cfg.IsChanged)

        Dim again As New INI.FileBase(file)
        Assert.Equal(New String() {"", "Mid", "Zeta"}, CType(again.Sections(), String()))
        Assert.Equal(New String() {"a", "b", "c"}, again.Item("Zeta").KeyNames())
        Assert.Equal("second", again.Item("Zeta")("b"))
        Assert.Equal("with ;semicolon", again.Item("Mid").KeyExt("m", ""))
        Assert.Equal("; head", again.SaveToMemory().Split({vbCrLf}, StringSplitOptions.None)(0))
    End Sub

    <Fact>
    Public Sub KeyFindTakesWildcardsOrRegularExpressions()
        Dim cfg As INI.FileBase = INI.FileBase.FromString("[S]" & vbCrLf & "EscSeq.A=1" & vbCrLf & "EscSeq.B=2" & vbCrLf & "Other=3")
        Dim s As INI.Section = cfg.Item("S")
        Assert.Equal(3, s.KeyFind("*", True).Length)
        Assert.Equal(2, s.KeyFind("EscSeq.*", True).Length)
        Assert.Equal(New String() {"Other"}, INI.Key.ConvertToNameArray(s.KeyFind("^O", False)))
    End Sub

    <Fact>
    Public Sub AutoSaveWritesAChangedFile()
        Dim file As String = TempFile("auto.cfg", "[S]" & vbCrLf & "a=1")
        Dim cfg As New INI.FileBase(file)
        Dim modified As Boolean = False
        AddHandler cfg.AutoSaveModified, Sub(s, e) modified = (e.Action = INI.INIEventArgs.EventAction.AutoSaveModified)
        cfg.SaveInterval = 1
        cfg.AutoSave = True
        Assert.True(modified)

        cfg.Item("S").Key("a") = "2"
        Dim waited As Integer = 0
        Do While cfg.IsChanged AndAlso waited < 5000
            Thread.Sleep(100) : waited += 100
        Loop
        cfg.AutoSave = False
        Assert.Contains("a=2", IO.File.ReadAllText(file, Latin1))
    End Sub

    <Fact>
    Public Sub AutoLoadReloadsAFileChangedOutside()
        Dim file As String = TempFile("watch.cfg", "[S]" & vbCrLf & "a=1")
        Dim cfg As New INI.FileBase(file)
        Dim loaded As New ManualResetEvent(False)
        AddHandler cfg.AutoLoaded, Sub(s, e) loaded.Set()
        cfg.AutoLoad = True

        IO.File.WriteAllText(file, "[S]" & vbCrLf & "a=changed", Latin1)
        IO.File.SetLastWriteTime(file, Date.Now.AddMinutes(1))
        Assert.True(loaded.WaitOne(10000))
        cfg.AutoLoad = False
        Assert.Equal("changed", cfg.Item("S").KeyExt("a", ""))
    End Sub
End Class
