Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' Tests of the main window's jobs (area 7-APP): each goes through the classes the main window creates, as it joins them.
Public Class AppJobTests

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        RenraRia.Picture.JPEG.JPEGCodec = RenraRia.Picture.JPEG.eJPEGCodec.DotNet
    End Sub

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "app-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Sub MakeJpeg(ByVal file As String)
        Using b As New Bitmap(40, 30, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Red)
            End Using
            b.Save(file, ImageFormat.Jpeg)
        End Using
    End Sub

    ' Lets the forms work (invokes of the background threads) until the condition holds or the time is up.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ' A file view on a folder with the given pictures, all of them selected (as the main window's file list).
    Private Shared Function FileView(ByVal host As Form, ByVal dir As String, ByVal ParamArray names As String()) As Thumbnail.View
        For Each name As String In names
            MakeJpeg(Path.Combine(dir, name))
        Next
        Dim list As New ListView With {.VirtualMode = True}
        Dim tree As New DirView
        host.Controls.Add(list)
        host.Controls.Add(tree)
        host.Show()
        tree.PropertyFile = AppFunctions.PropertyFile()
        Dim view As New Thumbnail.View(list, tree, New ToolStripLabel, New ToolStripProgressBar)
        tree.SelectPath(dir, True)
        Assert.True(WaitFor(Function() list.Items.Count >= names.Length), "items: " & list.Items.Count)
        view.SelectAll()
        Return view
    End Function

    ''' <summary>
    ''' External programs tool bar: a program set up in the settings gets its button, and the button starts it with the
    ''' selected files.
    ''' </summary>
    <Fact>
    Public Sub ProgramButtonStartsTheProgramWithTheSelectedFiles()
        Dim dir As String = TempDir()
        Dim output As String = Path.Combine(dir, "args.txt")
        Dim program As String = Path.Combine(dir, "prog.sh")
        System.IO.File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$@"" > '" & output & "'" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & program).WaitForExit()

        Dim settings As INI.FileBase = AppFunctions.PropertyFile()
        settings.SectionAdd("ReadProgInfo", True)
        Dim section As INI.Section = settings.Item("ReadProgInfo", True)
        section.Clear()
        section.Key("ProgramName") = program
        section.Key("Name") = "Echo"
        section.Key("Parameter") = "%SelectImagesPaths%"
        section.Key("FileDelimiter") = "FileParameter"
        Try
            Using host As New Form, bar As New ToolStrip
                Dim view As Thumbnail.View = FileView(host, dir, "a.jpg", "b.jpg")
                Dim programs As New clsProgramStart(settings, bar, view)
                Assert.Equal(1, bar.Items.Count)
                bar.Items(0).PerformClick()
                Assert.True(WaitFor(Function() System.IO.File.Exists(output) AndAlso New IO.FileInfo(output).Length > 0), "program not started")
                Dim args As String = System.IO.File.ReadAllText(output)
                Assert.Contains(Path.Combine(dir, "a.jpg"), args)
                Assert.Contains(Path.Combine(dir, "b.jpg"), args)
            End Using
        Finally
            section.Clear()
        End Try
    End Sub

    ' A picture's bytes as text (its Exif segment can be read back here only by the program's own reader, whose
    ' Exif sub-directory is not found: the directory names are hidden strings).
    Private Shared Function Bytes(ByVal file As String) As String
        If Not System.IO.File.Exists(file) Then Return ""
        Return System.Text.Encoding.ASCII.GetString(System.IO.File.ReadAllBytes(file))
    End Function

    ''' <summary>
    ''' Time correction of a series: the pictures selected in the file view come into the dialog, and the recording time
    ''' set in it is written into each of them.
    ''' </summary>
    <Fact>
    Public Sub TimeCorrectionWritesTheRecordingTimeIntoTheSelectedPictures()
        ' in the README's locale: the time correction's texts stand in the code in German only, the English ones are empty
        Dim dir As String = TempDir()
        Dim newTime As New Date(2020, 5, 1, 10, 30, 0)
        ' the list of warnings (file rights can't be copied here) and the closing message are acknowledged
        Dim done As Boolean = False
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms
                                        If (TypeOf open Is dlgListworks OrElse TypeOf open Is dlgMessage) AndAlso open.Visible Then
                                            done = TypeOf open Is dlgMessage
                                            open.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        Try
            Using host As New Form
                Dim view As Thumbnail.View = FileView(host, dir, "a.jpg", "b.jpg")
                Using dlg As New frmTimeSerialEdit
                    dlg.ExpertMode(False)
                    dlg.FileSource = view
                    dlg.FormParent = host
                    dlg.SaveShow()
                    Assert.Equal(2, AppTests.Find(Of ListBox)(dlg, "lstImageDestination").Items.Count)
                    AppTests.Find(Of CheckBox)(dlg, "chkWriteRelativ").Checked = False
                    AppTests.Find(Of RenraRia.WPDateTimePicker)(dlg, "dtpNewExifDateTimeOriginal").Value = newTime
                    AppTests.Find(Of Button)(dlg, "btnOK").PerformClick()
                End Using
                Assert.True(WaitFor(Function() done), "no end message")
                For Each name As String In {"a.jpg", "b.jpg"}
                    Assert.Contains(RenraRia.Picture.Picture.ConvertDateToExifDateTime(newTime), Bytes(Path.Combine(dir, name)))
                Next
            End Using
        Finally
            closer.Dispose()
        End Try
    End Sub

    ' A part of the main window by its field name (its controls are Friend, the parts it makes Private).
    Friend Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim p As Reflection.PropertyInfo = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return DirectCast(p.GetValue(owner), T)
        Return DirectCast(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    ' The main window as the program's start makes it, on a folder given on the command line; the message boxes of
    ' the start are answered as they come.
    Private Shared Sub WithMainWindow(ByVal folder As String, ByVal act As Action(Of frmWPIPTC))
        AppTests.StartMainWindow({folder},
            Sub(main)
                Dim list As ListView = AppTests.Find(Of ListView)(main, "ViewList")
                Assert.True(WaitFor(Function() list.VirtualListSize > 0), "no files")
                act(main)
            End Sub)
    End Sub

    ''' <summary>
    ''' File binding: a picture focused in the file list is opened into the tabs and the recent files; the headline typed
    ''' into the IPTC tab is saved into the picture by the File menu's Save; the next picture focused closes it and is
    ''' opened with the picture commands, which its closing disabled.
    ''' </summary>
    <Fact>
    Public Sub OpenedPictureIsEditedAndSaved()
        Dim dir As String = TempDir()
        Dim file As String = Path.Combine(dir, "a.jpg")
        MakeJpeg(file)
        MakeJpeg(Path.Combine(dir, "b.jpg"))
        WithMainWindow(dir,
            Sub(main)
                Field(Of Thumbnail.View)(main, "mv_FileView").SetFileFocus(file, True, True)
                Dim status As ToolStripStatusLabel = Field(Of ToolStripStatusLabel)(main, "staFile")
                Assert.True(WaitFor(Function() status.Text.StartsWith("a.jpg")), "not opened: " & status.Text)
                ' the field's box ticked: its text goes into the picture
                AppTests.Find(Of CheckBox)(main, "chkHeadline").Checked = True
                AppTests.Find(Of TextBox)(main, "txtHeadline").Text = "Harbour at dawn"
                Field(Of ToolStripMenuItem)(main, "SpeichernToolStripMenuItem").PerformClick()
                Assert.Contains("Harbour at dawn", Bytes(file))
                Dim recent As ToolStripMenuItem = Field(Of ToolStripMenuItem)(main, "tsmRecentList")
                Dim menu As ToolStripMenuItem = Field(Of ToolStripMenuItem)(main, "DateiToolStripMenuItem")
                menu.ShowDropDown()
                recent.ShowDropDown()
                Dim files As String() = recent.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray()
                menu.HideDropDown()
                Assert.Contains(file, files)
                Field(Of Thumbnail.View)(main, "mv_FileView").SetFileFocus(Path.Combine(dir, "b.jpg"), True, True)
                Assert.True(WaitFor(Function() status.Text.StartsWith("b.jpg")), "not opened: " & status.Text)
                Assert.True(Field(Of ToolStripButton)(main, "tsbSaveAs").Enabled, "Save As disabled")
            End Sub)
    End Sub

    ''' <summary>
    ''' Settings: the options dialog, made on the main window's settings as its handler makes it, shows the favourite
    ''' folders stored in the settings. (Its OK and the main window's handler around it write into sections whose
    ''' names are hidden strings: they can't run here.)
    ''' </summary>
    <Fact>
    Public Sub OptionsShowTheStoredFavouriteFolders()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"))
        Dim settings As INI.FileBase = AppFunctions.PropertyFile()
        settings.SectionAdd("Favorites", True)
        settings.Item("Favorites", True).Key("Favorite0") = dir
        ' the value the dialog gives the favourites' Note switch in a fresh settings file is a hidden string (empty
        ' here, which the switch can't read): the settings hold it as an earlier start would have left it
        settings.Item("Favorites", True).Key("Note") = "1"
        Try
            WithMainWindow(dir,
                Sub(main)
                    Using dialog As New dlgOptions(Field(Of RenraRia.Initialization.InitClasses)(main, "mv_WindowsINIT"))
                        dialog.Show(main)
                        Assert.Contains(dir, AppTests.Find(Of ListBox)(dialog, "lstFavorite").Items.Cast(Of Object).Select(Function(i) i.ToString()))
                        AppTests.Find(Of Button)(dialog, "Cancel_Button").PerformClick()
                    End Using
                End Sub)
        Finally
            settings.Item("Favorites", True).KeyDelete("Favorite0")
            settings.Save(False)
        End Try
    End Sub

    ''' <summary>
    ''' Window layout: the View menu's restore, clicked right after a start, keeps the menu bar, the tool bar and the
    ''' status line with their items (and stores them so) and puts a moved splitter and the IPTC tab's columns back where
    ''' the start laid them out; the reset clears the stored layout.
    ''' </summary>
    <Fact>
    Public Sub LayoutResetAndRestoreBringBackTheStartLayout()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"))
        WithMainWindow(dir,
            Sub(main)
                Dim reset As ToolStripMenuItem = Field(Of ToolStripMenuItem)(main, "ResetDialogdarstellungToolStripMenuItem")
                Dim restore As ToolStripMenuItem = Field(Of ToolStripMenuItem)(main, "DialogdarstellungWiederherstellenToolStripMenuItem")
                Dim splitter As SplitContainer = AppTests.Find(Of SplitContainer)(main, "SplitMaster")
                Dim iptc As SplitContainer = Field(Of SplitContainer)(main, "IPTCMaster")
                Dim layout As RenraRia.Initialization.InitClasses = Field(Of RenraRia.Initialization.InitClasses)(main, "mv_WindowsINIT")
                Dim strips As ToolStrip() = {Field(Of ToolStrip)(main, "Menuzeile"), Field(Of ToolStrip)(main, "Toolzeile"), Field(Of ToolStrip)(main, "Statuszeile")}
                Dim shown As Func(Of String) = Function() String.Join(";", strips.Select(Function(t) t.Name & "=" & String.Join(",", t.Items.Cast(Of ToolStripItem).Select(Function(i) CInt(i.Available)))))
                Dim before As String = shown()
                Dim start As Integer = splitter.SplitterDistance
                Dim columns As Double = iptc.SplitterDistance / iptc.Width
                splitter.SplitterDistance = start + 37
                restore.PerformClick()
                Assert.Equal(before, shown())
                Assert.Equal(start, splitter.SplitterDistance)
                Assert.InRange(iptc.SplitterDistance / iptc.Width, columns - 0.05, columns + 0.05)
                layout.Save()
                Assert.Equal(before, String.Join(";", strips.Select(Function(t) t.Name & "=" & layout.PropertySection.KeyExt(t.Name & "_ItemsVisible", ""))))
                reset.PerformClick()
                Assert.Empty(layout.PropertySection.Keys())
            End Sub)
    End Sub

    ''' <summary>
    ''' Licence order: the Help menu's order item shows the order form; the company use asks for the tax number, and the
    ''' order sent leaves the program unlicensed (no key comes of it).
    ''' </summary>
    <Fact>
    Public Sub LicenceOrderFormLeavesTheProgramUnlicensed()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"))
        WithMainWindow(dir,
            Sub(main)
                Dim taxNumberAsked As Boolean = False
                AppTests.WhenShown(Of LizenzBestellFormular)(
                    Sub(order)
                        AppTests.Find(Of ComboBox)(order, "cmbUsing").SelectedIndex = 1
                        taxNumberAsked = AppTests.Find(Of TextBox)(order, "txtUSIDCode").Enabled
                        AppTests.Find(Of Button)(order, "OK_Button").PerformClick()
                    End Sub)
                Field(Of ToolStripMenuItem)(main, "tsmOrderLicense").PerformClick()
                Assert.True(taxNumberAsked)
                Assert.Equal(0, AppFunctions.LicVersion)
            End Sub)
    End Sub

End Class
