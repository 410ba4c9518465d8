Imports System.Windows.Forms

' Tests of the main program's start and main window (area 7-APP): licence, trial, about box.
Public Class AppTests

    ' Works the next form of type T once it is shown (a timer ticks inside its modal loop); it is
    ' closed afterwards in any case, so a failing step cannot leave the test waiting.
    Friend Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    Dim dialog As T = TryCast(f, T)
                    If dialog Is Nothing OrElse Not dialog.Visible Then Continue For
                    timer.Stop()
                    timer.Dispose()
                    Try
                        act(dialog)
                    Finally
                        If Not dialog.IsDisposed AndAlso dialog.Visible Then dialog.Close()
                    End Try
                    Exit For
                Next
            End Sub
        timer.Start()
    End Sub

    Friend Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ' Licence key entry: the key dialog takes name, mail and key, and the licence check refuses it.
    <Fact>
    Public Sub LicenceKeyIsRefused()
        WhenShown(Of dlgLizenz)(
            Sub(dialog)
                Find(Of TextBox)(dialog, "txtRegName").Text = "Test User"
                Find(Of TextBox)(dialog, "txtEMail").Text = "test@example.org"
                Find(Of TextBox)(dialog, "txtKey").Text = "ABCD-EFGH-IJKL-MNOP"
                Find(Of Button)(dialog, "OK_Button").PerformClick()
            End Sub)
        Assert.False(AppFunctions.LizenzDialog())
        Assert.Equal(0, AppFunctions.LicVersion)
    End Sub

    ' The trial runs 30 days from the day the settings record at first start, and ends after them.
    <Fact>
    Public Sub TrialRunsThirtyDaysFromTheFirstStart()
        Dim settings As INI.FileBase = AppFunctions.PropertyFile()
        settings.SectionAdd("Lizenz", True)
        Dim section As INI.Section = settings.Item("Lizenz", True)
        Dim before As String = section.KeyExt("Installationsdatum", "")
        Try
            section.KeyDelete("Installationsdatum")
            Assert.True(AppFunctions.CheckForWork(30))
            Assert.Equal(Date.Today, AppFunctions.InstallDate)

            section.Key("Installationsdatum") = Date.Today.AddDays(-30).ToString("yyyy-MM-dd")
            Assert.True(AppFunctions.CheckForWork(30))
            section.Key("Installationsdatum") = Date.Today.AddDays(-31).ToString("yyyy-MM-dd")
            Assert.False(AppFunctions.CheckForWork(30))
        Finally
            If before.Length = 0 Then section.KeyDelete("Installationsdatum") Else section.Key("Installationsdatum") = before
            settings.Save(False)
        End Try
    End Sub

    ' About box: opened as the Help menu opens it (modal), it tells that the program is not registered, and its licence
    ' button shows the key dialog over the box, which is still drawn; the box closes after it.
    <Fact>
    Public Sub AboutBoxShowsUnregisteredAndOpensTheKeyDialog()
        Dim keyDialogShown As Boolean = False
        Dim boxDrawn As Boolean = False
        Dim unregistered As Boolean = False
        Using about As New AboutBox()
            WhenShown(Of AboutBox)(
                Sub(box)
                    unregistered = Find(Of TextBox)(box, "TextBoxDescription").Text.Contains(AboutBox.ResourceString(AboutBox.ResourceIndex.Unregistered))
                    WhenShown(Of dlgLizenz)(
                        Sub(dialog)
                            keyDialogShown = True
                            Using bmp As New Drawing.Bitmap(box.Width, box.Height)
                                box.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
                            End Using
                            boxDrawn = box.Visible
                        End Sub)
                    Find(Of Button)(box, "btnLizenz").PerformClick()
                End Sub)
            about.ShowDialog()
        End Using
        Assert.True(unregistered)
        Assert.True(keyDialogShown)
        Assert.True(boxDrawn)
    End Sub

    ' Start: the main window as the program's start makes it (My.Forms.frmWPIPTC), with a folder on the command line:
    ' its tabs stand, and the file list shows the folder's picture. The message boxes of the start (the FTP tab's
    ' settings file refuses to open without the licence key) are answered as they come.
    <Fact>
    Public Sub MainWindowStartsWithItsTabsAndShowsTheFolderOfTheCommandLine()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Using bmp As New Drawing.Bitmap(40, 30)
            bmp.Save(IO.Path.Combine(folder, "start.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        StartMainWindow({folder},
            Sub(main)
                Dim tabs As TabControl = Find(Of TabControl)(main, "TabControl")
                Assert.Equal({"Suchen", "Exif", "XMP", "Kontakt", "ICCProfil", "Information", "tabBatch", "tabSearch"},
                             tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Name).Take(8).ToArray())
                Dim list As ListView = Find(Of ListView)(main, "ViewList")
                ' the file list is virtual: its items are asked for by index
                Dim names = Function() Enumerable.Range(0, list.VirtualListSize).Select(Function(i) list.Items(i).Text).ToArray()
                Dim until As Date = Date.Now.AddSeconds(20)
                Do While Not names().Contains("start.jpg") AndAlso Date.Now < until
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                Assert.Contains("start.jpg", names())
            End Sub)
    End Sub

    ' The switch -5 starts the main window with its protocol written (the file view protocols its start in it).
    <Fact>
    Public Sub SwitchFiveStartsWithTheProtocol()
        ' the protocol is named after the process's assembly (My.Application.Info)
        Dim protocol As String = IO.Path.Combine(IO.Path.GetTempPath(), (If(Reflection.Assembly.GetEntryAssembly(), GetType(frmWPIPTC).Assembly)).GetName().Name & ".protocol.txt")
        IO.File.Delete(protocol)
        StartMainWindow({"-5"}, Sub(main) Assert.True(main.Visible))
        AppFunctions.ProtocolSwitch(False)
        Assert.Contains("View: Init", IO.File.ReadAllText(protocol))
    End Sub

    ' Starts the main window as My.Forms does, with the command line given, and answers the start's message boxes.
    Friend Shared Sub StartMainWindow(commandLine As String(), act As Action(Of frmWPIPTC))
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf f Is dlgMessage AndAlso f.Visible Then f.Close()
                                    Next
                                End Sub
        answer.Start()
        My.CommandLine.AlternativeCommandLine.Clear()
        My.CommandLine.AlternativeCommandLine.AddRange(commandLine)
        Try
            Using main As New frmWPIPTC()
                main.Show()
                act(main)
                LetTheWelcomeScreenClose()
            End Using
        Finally
            answer.Dispose()
            My.CommandLine.AlternativeCommandLine.Clear()
        End Try
    End Sub

    ' The main window's welcome screen fades out on its timer and closes itself through the messages of the thread that
    ' made it: a test that made a main window lets it close before the test ends. (Left open, its timer goes on calling
    ' into that thread from the thread pool, each call waiting there, and the pool has no thread left for a later test's
    ' work, say the FTP client's callbacks.)
    Friend Shared Sub LetTheWelcomeScreenClose()
        Dim until As Date = Date.Now.AddSeconds(20)
        Do While Application.OpenForms.OfType(Of Begruessung)().Any() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

End Class
