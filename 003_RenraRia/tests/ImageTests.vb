Imports System.Drawing
Imports System.Windows.Forms

' Tests of viewing, editing, printing and converting pictures (area 5-IMG).
Public Class ImageTests

    ' The viewer's "save with areas" asks dlgWorkFigure for the font of the figure texts; a font handed
    ' in before the dialog has filled its font list is the one selected once it has loaded.
    <Fact>
    Public Sub FigureDialogSelectsTheFontGivenBeforeItLoads()
        Dim family As String = FontFamily.Families.Last().Name
        Using dlg As New dlgWorkFigure
            dlg.FontName = family
            dlg.Show()
            Application.DoEvents()
            Assert.Equal(family, dlg.FontName)
            dlg.Close()
        End Using
    End Sub

End Class
