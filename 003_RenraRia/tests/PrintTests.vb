Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' The print screen frmPrint (area 5-IMG): its jobs go to the print queue, CUPS's PDF printer (cups-pdf), which writes
' each job as a PDF file into the PDF folder of the user's home.
Public Class PrintTests

    Private Shared ReadOnly PdfFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    Public Sub New()
        ' The program runs in the language that its start command sets (frmPrint's texts take the first two letters).
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
    End Sub

    ' A picture the test makes itself: one colour, saved as PNG.
    Private Shared Function MakePicture(ByVal colour As Color) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "printtest_" & Guid.NewGuid().ToString("N") & ".png")
        Using b As New Bitmap(300, 200, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(colour)
            End Using
            b.Save(file, ImageFormat.Png)
        End Using
        Return file
    End Function

    ' The designer leaves the controls without names: they are reached through the form's members.
    Private Shared Function Member(Of T)(ByVal dlg As frmPrint, ByVal name As String) As T
        Return DirectCast(GetType(frmPrint).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dlg), T)
    End Function

    ' Works the next file dialog (Mono's own dialog form) once it shows: it takes the file name and is confirmed.
    Private Shared Sub AnswerFileDialog(ByVal fileName As String)
        Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.GetType().Name <> "DialogForm" OrElse Not f.Visible Then Continue For
                    timer.Stop()
                    timer.Dispose()
                    Dim dialog As Object = f.GetType().GetField("owner", Flags).GetValue(f)
                    DirectCast(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dialog), ComboBox).Text = fileName
                    DirectCast(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dialog), Button).PerformClick()
                    Exit For
                Next
            End Sub
        timer.Start()
    End Sub

    Private Shared Function PdfFiles() As String()
        If Not Directory.Exists(PdfFolder) Then Return New String() {}
        Return Directory.GetFiles(PdfFolder, "*.pdf")
    End Function

    ' Waits for the PDF that the queue writes for the job sent after "before" was taken.
    Private Shared Function WaitForPdf(ByVal before As String()) As String
        Dim until As Date = Now.AddSeconds(60)
        While Now < until
            Dim added = PdfFiles().Except(before).ToArray()
            If added.Length > 0 Then
                Dim f As New FileInfo(added(0))
                Dim size As Long = f.Length
                Threading.Thread.Sleep(500)
                f.Refresh()
                If size > 0 AndAlso f.Length = size Then Return f.FullName
            Else
                Threading.Thread.Sleep(250)
            End If
            Application.DoEvents()
        End While
        Return Nothing
    End Function

    ' The pages of the printed PDF as pictures (Ghostscript, which cups-pdf brings along).
    Private Shared Function Rasterise(ByVal pdf As String) As Bitmap()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "printtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Using p As Process = Process.Start(New ProcessStartInfo("gs", "-q -dNOPAUSE -dBATCH -dSAFER -sDEVICE=png16m -r20 -sOutputFile=""" & Path.Combine(folder, "%d.png") & """ """ & pdf & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Return Directory.GetFiles(folder, "*.png").OrderBy(Function(f) f.Length).ThenBy(Function(f) f).Select(Function(f) New Bitmap(f)).ToArray()
    End Function

    Private Shared Function CountPixels(ByVal page As Bitmap, ByVal colour As Color) As Integer
        Dim n As Integer = 0
        For y As Integer = 0 To page.Height - 1
            For x As Integer = 0 To page.Width - 1
                Dim c As Color = page.GetPixel(x, y)
                If Math.Abs(CInt(c.R) - colour.R) < 40 AndAlso Math.Abs(CInt(c.G) - colour.G) < 40 AndAlso Math.Abs(CInt(c.B) - colour.B) < 40 Then n += 1
            Next
        Next
        Return n
    End Function

    ' Simple print (the main window's Print: AddPicture of the current picture, then the print button): the
    ' picture lands on the page that the queue prints.
    <Fact>
    Public Sub SimplePrintSendsThePictureToTheQueue()
        Dim file As String = MakePicture(Color.Red)
        Using dlg As New frmPrint
            dlg.AddPicture(New RenraRia.Picture.Picture(file, False, False))
            dlg.Show()
            Application.DoEvents()
            Dim before As String() = PdfFiles()
            Member(Of ToolStripButton)(dlg, "tsbPrint").PerformClick()
            Dim pdf As String = WaitForPdf(before)
            Assert.NotNull(pdf)
            Dim pages As Bitmap() = Rasterise(pdf)
            Assert.Single(pages)
            Assert.True(CountPixels(pages(0), Color.Red) > 100)
            dlg.Close()
        End Using
    End Sub


    ' Equal origin (tsbEqualOrigin): the figures marked in the elements tree take the origin of the first one.
    <Fact>
    Public Sub EqualOriginGivesTheMarkedFiguresTheFirstOnesOrigin()
        Using dlg As New frmPrint
            dlg.Show()
            Application.DoEvents()
            dlg.AddPicture(New RenraRia.Picture.Picture(MakePicture(Color.Red), False, False))
            dlg.AddPicture(New RenraRia.Picture.Picture(MakePicture(Color.Blue), False, False))
            Dim figures = Member(Of WPImage)(dlg, "PrintPreview").Figures
            figures(1).Origin = New PointF(100, 200)
            Member(Of WPCheckTreeView)(dlg, "treeElements").AddSelectedNodes = figures.Select(Function(f) dlg.FindTreeNodeOfFigure(f)).ToArray()
            Member(Of ToolStripButton)(dlg, "tsbEqualOrigin").PerformClick()
            Assert.Equal(figures(0).Origin, figures(1).Origin)
            dlg.Close()
        End Using
    End Sub

    ' Group (btnGroup) of the figures marked in the elements tree from the second from top down to the page's first
    ' one, as a Shift-click marks them: the group takes their place under the top figure and keeps their order.
    <Fact>
    Public Sub GroupKeepsTheDrawingOrder()
        Using dlg As New frmPrint
            dlg.Show()
            Application.DoEvents()
            For Each c As Color In {Color.Red, Color.Blue, Color.Lime, Color.Yellow}
                dlg.AddPicture(New RenraRia.Picture.Picture(MakePicture(c), False, False))
            Next
            Dim preview As WPImage = Member(Of WPImage)(dlg, "PrintPreview")
            Dim figures = preview.Figures.ToArray()
            Dim tree As WPCheckTreeView = Member(Of WPCheckTreeView)(dlg, "treeElements")
            tree.SelectedNode = dlg.FindTreeNodeOfFigure(figures(0))
            tree.AddSelectedNodes = {dlg.FindTreeNodeOfFigure(figures(2)), dlg.FindTreeNodeOfFigure(figures(1))}
            Member(Of ColorButton)(dlg, "btnGroup").PerformClick()
            Assert.Equal(2, preview.Figures.Count)
            Assert.Equal(figures.Take(3), Assert.IsType(Of WPImage.GroupFigure)(preview.Figures(0)).Figures)
            Assert.Same(figures(3), preview.Figures(1))
            dlg.Close()
        End Using
    End Sub

    ' Page move in the elements tree: on the last of two pages only Down is enabled, and Down puts that page first.
    <Fact>
    Public Sub LastPageMovesDownToTheFront()
        Using dlg As New frmPrint
            dlg.AddPicture(New RenraRia.Picture.Picture(MakePicture(Color.Red), False, False))
            dlg.Show()
            Application.DoEvents()
            Member(Of ToolStripButton)(dlg, "tsbPageAdd").PerformClick()
            Dim tree As WPCheckTreeView = Member(Of WPCheckTreeView)(dlg, "treeElements")
            Dim added As TreeNode = tree.Nodes(1)
            tree.SelectedNode = added
            Assert.False(Member(Of ColorButton)(dlg, "btnFigureUp").Enabled)
            Assert.True(Member(Of ColorButton)(dlg, "btnFigureDn").Enabled)
            Member(Of ColorButton)(dlg, "btnFigureDn").PerformClick()
            Assert.Same(added, tree.Nodes(0))
            dlg.Close()
        End Using
    End Sub

    ' Favourite template (the main window's "print with favourite template": LoadTemplate of the default template,
    ' then AddPictureToTemplate of the chosen files): a picture made a placeholder and emptied is saved as the
    ' default template; a new print screen loads it and fills the placeholder with the first file, a cloned page
    ' with the second, and both pages are printed.
    <Fact>
    Public Sub FavouriteTemplateTakesThePicturesAndIsPrinted()
        Dim template As String = Path.Combine(Path.GetTempPath(), "printtest_" & Guid.NewGuid().ToString("N") & ".tmpl")
        Using dlg As New frmPrint
            dlg.Show()
            Application.DoEvents()
            dlg.AddPicture(New RenraRia.Picture.Picture(MakePicture(Color.Red), False, False))
            Dim preview As WPImage = Member(Of WPImage)(dlg, "PrintPreview")
            preview.SelectFigure(preview.Figures(0), True)
            Member(Of CheckBox)(dlg, "chkRectangleTemplate").Checked = True
            Member(Of Button)(dlg, "btnPictureDelete").PerformClick()
            AnswerFileDialog(template)
            Member(Of ToolStripMenuItem)(dlg, "tsmDefaultTemplateSave").PerformClick()
            Assert.True(File.Exists(template))
            dlg.Close()
        End Using

        Using dlg As New frmPrint
            dlg.Show()
            Application.DoEvents()
            Assert.True(dlg.LoadTemplate("default.tmpl"))
            Dim files = {New RenraRia.File.FileInfo(MakePicture(Color.Blue)), New RenraRia.File.FileInfo(MakePicture(Color.Lime))}
            Assert.True(dlg.AddPictureToTemplate(files))
            Application.DoEvents()
            Dim before As String() = PdfFiles()
            Member(Of ToolStripButton)(dlg, "tsbPrint").PerformClick()
            Dim pdf As String = WaitForPdf(before)
            Assert.NotNull(pdf)
            Dim pages As Bitmap() = Rasterise(pdf)
            Assert.Equal(2, pages.Length)
            Assert.True(CountPixels(pages(0), Color.Blue) > 100)
            Assert.True(CountPixels(pages(1), Color.Lime) > 100)
            dlg.Close()
        End Using
    End Sub

    ' Print assistant (tsbAssistance, a template made with dlgFigureHelper): three picture places on a page, filled with
    ' the files handed in as the main window hands its selection (AddPictureToTemplate). (Printed here, the page comes
    ' out magnified: libgdiplus's PostScript page takes a pixel for a point, 300/72 of the printer's dots.)
    <Fact>
    Public Sub AssistantTemplateTakesThePictures()
        Dim helper As New Timer With {.Interval = 50}
        AddHandler helper.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If TypeOf f Is dlgFigureHelper AndAlso f.Visible Then
                                            DirectCast(f.Controls.Find("numCount", True)(0), NumericUpDown).Value = 3
                                            DirectCast(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        helper.Start()
        Try
            Using dlg As New frmPrint
                dlg.Show()
                Application.DoEvents()
                Member(Of ToolStripButton)(dlg, "tsbAssistance").PerformClick()
                Dim places = Member(Of WPImage)(dlg, "PrintPreview").Figures.Cast(Of WPImage.GroupFigure).ToArray()
                Assert.Equal(3, places.Length)
                Dim files = {Color.Red, Color.Blue, Color.Lime}.Select(Function(c) New RenraRia.File.FileInfo(MakePicture(c))).ToArray()
                Assert.True(dlg.AddPictureToTemplate(files, Nothing))
                Assert.Equal(files.Select(Function(f) f.FullName), places.Select(Function(g) g.Figures.OfType(Of WPImage.PictureFigure).Single().ImageFile))
                dlg.Close()
            End Using
        Finally
            helper.Stop()
        End Try
    End Sub

End Class
