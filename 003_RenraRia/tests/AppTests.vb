Imports System.Windows.Forms

' Tests of the main program's start and main window (area 7-APP): licence, trial, about box.
Public Class AppTests

    ' Works the next form of type T once it is shown (a timer ticks inside its modal loop); it is
    ' closed afterwards in any case, so a failing step cannot leave the test waiting.
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T))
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

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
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

    ' About box: it tells that the program is not registered, and its licence button opens the key dialog.
    <Fact>
    Public Sub AboutBoxShowsUnregisteredAndOpensTheKeyDialog()
        Dim keyDialogShown As Boolean = False
        Using about As New AboutBox()
            about.Show()
            Assert.Contains(AboutBox.ResourceString(AboutBox.ResourceIndex.Unregistered), Find(Of TextBox)(about, "TextBoxDescription").Text)
            WhenShown(Of dlgLizenz)(Sub(dialog) keyDialogShown = True)
            Find(Of Button)(about, "btnLizenz").PerformClick()
        End Using
        Assert.True(keyDialogShown)
    End Sub

End Class
