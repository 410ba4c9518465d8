Imports System.Windows.Forms

' Tests of the main window's settings jobs (area 7-APP): language, picture type registration, options.
Public Class AppOptionsTests

    Private Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim p As Reflection.PropertyInfo = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return DirectCast(p.GetValue(owner), T)
        Return DirectCast(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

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
                Dim menu As ToolStripMenuItem = Field(Of ToolStripMenuItem)(main, "tsmCountryStrings")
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
