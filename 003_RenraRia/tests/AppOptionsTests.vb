Imports System.Windows.Forms

' Tests of the main window's settings jobs (area 7-APP): the language dialog.
Public Class AppOptionsTests

    ''' <summary>
    ''' Language: the culture chosen in the language dialog (Help menu) is stored in the settings, and the dialog opened
    ''' again takes it up and loads its column of texts.
    ''' </summary>
    <Fact>
    Public Sub ChosenLanguageIsStoredAndTakenUpAgain()
        Dim french As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("fr-FR")
        Dim settings As INI.FileBase = AppFunctions.PropertyFile()
        If settings.SectionExists("dlgLanguage") Then settings.Item("dlgLanguage", True).KeyDelete("LanguageCulture")
        AppTests.StartMainWindow({},
            Sub(main)
                Dim menu As ToolStripMenuItem = AppJobTests.Field(Of ToolStripMenuItem)(main, "tsmCountryStrings")
                AppTests.WhenShown(Of dlgLanguage)(Sub(dialog) AppTests.Find(Of ComboBox)(dialog, "cmbCulture").SelectedItem = french)
                menu.PerformClick()
                Assert.Equal("fr-FR", settings.Item("dlgLanguage", True).KeyExt("LanguageCulture", ""))
                Dim shown As Object = Nothing
                Dim column As String = ""
                AppTests.WhenShown(Of dlgLanguage)(
                    Sub(dialog)
                        shown = AppTests.Find(Of ComboBox)(dialog, "cmbCulture").SelectedItem
                        column = AppTests.Find(Of DataGridView)(dialog, "grdLanguage").Columns("colUser").HeaderText
                    End Sub)
                menu.PerformClick()
                Assert.Equal(french, shown)
                Assert.Equal(french.DisplayName, column)
            End Sub)
    End Sub

End Class
