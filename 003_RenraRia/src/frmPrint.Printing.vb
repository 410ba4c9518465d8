Imports System.IO
Imports System.Drawing.Printing
Imports System.Security.AccessControl
Imports WPImage
Imports RenraRia

Partial Public Class frmPrint
    Inherits Form
    Implements Localization.ILocalizationResource

#Region "Objects"

#Region "Control Box Definitions"

#End Region

#End Region

#Region "Properties"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Loads a template.
    ''' </summary>
    ''' <param name="TemplateFile">Path and filename of template file. If omitted, the file is chosen in a dialog; "default.tmpl" loads the default template.</param>
    Public Function LoadTemplate(Optional TemplateFile As String = Nothing) As Boolean
        ' The print directory is used below as the dialog's starting folder. If it is missing and
        ' cannot be created, _PrintDirectory is switched to the user's desktop for this call and
        ' later ones, and the load goes on.
        If Not Directory.Exists(Me._PrintDirectory) Then
            Try
                Directory.CreateDirectory(Me._PrintDirectory)
            Catch ex As Exception
                Me._PrintDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
            End Try
        End If

        Dim bf As Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim selectFile As OpenFileDialog
        Dim stm As Stream
        Dim pd As PrinterDoc

        ' Loading replaces every page, so a preview that already holds figures asks for
        ' confirmation first. Only an explicit No stops the load, returning False with nothing
        ' changed; any other answer continues.
        If Me.PrintPreview.Figures.Count > 0 Then
            Select Case MessageBox.Message.Show(Me, Me._Resources(3) & vbCr & vbCr & Me._Resources(4), Me._Resources(5), MessageBox.eIcon.Question, MessageBox.eButton.YesNo, MessageBox.eButton.None, "")
                Case MessageBox.eButton.No
                    Return False
            End Select
        End If

        stm = Nothing
        ' The name is compared without regard to case, so "DEFAULT.TMPL" also maps to
        ' _DefaultTemplatePath. That is the value OnLoad reads from the DefaultTemplate key of the
        ' Print section.
        If Not String.IsNullOrEmpty(TemplateFile) AndAlso TemplateFile.ToLower = "default.tmpl" Then TemplateFile = Me._DefaultTemplatePath

        Try
            ' A named file that exists is opened read-only and shared for reading, with a
            ' 4096-byte buffer and a sequential-scan hint. An empty name, Nothing, or a path that
            ' does not exist falls through to the file dialog instead of failing.
            If Not String.IsNullOrEmpty(TemplateFile) AndAlso File.Exists(TemplateFile) = True Then
                stm = New FileStream(TemplateFile, FileMode.Open, FileSystemRights.Read, FileShare.Read, &H1000, FileOptions.SequentialScan)
            Else
                selectFile = New OpenFileDialog
                Using selectFile
                    With selectFile
                        .Title = Me._Resources(5)
                        .AddExtension = True
                        .AutoUpgradeEnabled = True
                        .CheckFileExists = True
                        .CheckPathExists = True
                        ' The default extension and the filter both use the resource string
                        ' prVal_12, so the two always name the same extension.
                        .DefaultExt = "*" & ResManager.RStr("prVal_12")
                        .DereferenceLinks = True
                        .FileName = ""
                        .Filter = Me._Resources(6) & " (*" & ResManager.RStr("prVal_12") & ")|*" & ResManager.RStr("prVal_12")
                        .InitialDirectory = Me._PrintDirectory
                        .FilterIndex = 1
                        .Multiselect = False
                        .RestoreDirectory = True
                        .SupportMultiDottedExtensions = True
                        .ValidateNames = True
                        ' Cancelling returns False before any stream is opened; the outer Finally
                        ' still runs but finds stm as Nothing.
                        Select Case .ShowDialog(Me)
                            Case Windows.Forms.DialogResult.OK
                                stm = .OpenFile()
                            Case Else
                                Return False
                        End Select
                    End With
                End Using
            End If

            ' NewFormatter registers the PrinterSettings surrogate, so printer settings stored in
            ' the template are rebuilt through it while the object graph is read.
            bf = NewFormatter()
            Try
                ' The untyped result of Deserialize is converted implicitly to PrinterDoc, so a
                ' file holding another type also lands in this Catch. Every failure is reported
                ' with its message and exception type, and the method returns False with the
                ' current pages untouched.
                pd = bf.Deserialize(stm)
            Catch e As Exception
                MessageBox.Message.Show(Me, Me._Resources(8) & vbNewLine & vbNewLine & e.Message & vbNewLine & vbNewLine & e.GetType().ToString, Me._Resources(7), MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                Return False
            Finally
                stm.Close()
            End Try
        Finally
            ' This runs on every exit from the block above, including the early Returns. Close and
            ' Dispose errors are swallowed here so they cannot replace the method's result.
            If stm IsNot Nothing Then
                Try : stm.Close() : Catch : End Try
                Try : stm.Dispose() : Catch : End Try
                stm = Nothing
            End If
        End Try

        Try
            ' Each loaded page is made visible again and bound to this form's DocumentTextServer
            ' before ConvertToTwips changes the units of the whole document.
            For Each o As Page In pd.Pages
                o.RestoreVisible()
                o.SetDocumentServer(Me.DocumentTextServer)
            Next
            ' Units are converted in two steps: to twips here, then to pixels further down, once
            ' the new document's page settings supply the target resolution.
            pd.ConvertToTwips()
            Try
                Me.PrintPreview.BeginUpdate()
                Me.PrintPreview.BaseFigure = Nothing
                ' The old document is disposed before CreateDocument builds a new one. Because
                ' _Document is declared WithEvents, the print handlers follow the new instance.
                If Me._Document IsNot Nothing Then Me._Document.Dispose() : Me._Document = Nothing
                Me.CreateDocument(IO.Path.GetFileNameWithoutExtension(TemplateFile))

                Dim prn As String = pd.PrinterSettings.PrinterName
                ' Saved settings are applied only when a printer with exactly the same name is
                ' installed; otherwise the new document keeps what CreateDocument gave it. Paper
                ' size and source are matched by name because the saved objects are not items of
                ' this printer's lists. A name with no match leaves the current value.
                For Each prn_inst As String In PrinterSettings.InstalledPrinters
                    If prn_inst = prn Then
                        Me._Document.PrinterSettings.PrinterName = prn_inst
                        For Each pA In Me._Document.PrinterSettings.PaperSizes
                            If DirectCast(pA, PaperSize).PaperName = pd.PrinterSettings.DefaultPageSettings.PaperSize.PaperName Then
                                Me._Document.PrinterSettings.DefaultPageSettings.PaperSize = pA
                                Exit For
                            End If
                        Next
                        For Each pI In Me._Document.PrinterSettings.PaperSources
                            If DirectCast(pI, PaperSource).SourceName = pd.PrinterSettings.DefaultPageSettings.PaperSource.SourceName Then
                                Me._Document.PrinterSettings.DefaultPageSettings.PaperSource = pI
                                Exit For
                            End If
                        Next
                        ' Duplex is copied only if the chosen printer can print both sides. A
                        ' failure while setting Collate is ignored.
                        If Me._Document.PrinterSettings.CanDuplex Then Me._Document.PrinterSettings.Duplex = pd.PrinterSettings.Duplex
                        Try
                            Me._Document.PrinterSettings.Collate = pd.PrinterSettings.Collate
                        Catch
                        End Try

                        Exit For ' hier ist ENDE
                    End If
                Next

                ' Page settings from the template replace the document's defaults as a whole; if
                ' the assignment fails, the defaults set above stay.
                Try : Me._Document.DefaultPageSettings = pd.PageSettings : Catch : End Try

                ' Every page in _Pages gets a fresh PaperFigure built from the new default page
                ' settings. The first page's resolution is then what ConvertToPixel uses, so the
                ' template is scaled to the current printer's resolution.
                For i As Integer = 0 To Me._Pages.Count - 1
                    Dim p As Page = Me._Pages(i)
                    p.PageItem = New PaperFigure(Me._Document.DefaultPageSettings)
                Next
                Dim x As Double = Me._Pages(0).PageItem.HorizontalResolution
                Dim y As Double = Me._Pages(0).PageItem.VerticalResolution
                pd.ConvertToPixel(x, y)

                ' Paging state is reset to no current page and the whole-document range before the
                ' loaded pages replace the old ones.
                Me._Pages.Clear()
                Me._CurrentPage = -1
                Me._FromPage = 0
                Me._ToPage = -1
                Me._PrintRange = PrintRange.AllPages

                Me._Pages.AddRange(pd.Pages)
                Me.tscPage.Items.Clear()
                ' PageNames fills the page selector. If that throws and leaves the selector empty,
                ' the numbers 1 to n are added instead, e.g. 1, 2, 3 for three pages.
                Try
                    Me.tscPage.Items.AddRange(pd.PageNames)
                Catch
                    If Me.tscPage.Items.Count = 0 Then
                        For i As Integer = 0 To Me._Pages.Count - 1
                            Me.tscPage.Items.Add(i + 1).ToString()
                        Next
                    End If
                End Try
                Me.RefreshElementsItems()
                ' Page is one-based, so 1 selects _Pages(0); with no pages, nothing is selected.
                If Me._Pages.Count > 0 Then Me.Page = 1
            Finally
                ' This Finally pairs BeginUpdate with EndUpdate even when an exception leaves the
                ' load half done.
                Me.PrintPreview.UpdateOriginPosition()
                Me.PrintPreview.EndUpdate(True)
            End Try

            ' An invalid printer setup opens the printer properties through the toolbar button
            ' before UpdatePrinter applies the printer name.
            If Me._Document.PrinterSettings.IsValid = False Then Me.tsbPrintProperties.PerformClick()
            Me.UpdatePrinter(Me._Document.PrinterSettings.PrinterName)

        Catch ipe As InvalidPrinterException
            ' Only InvalidPrinterException is caught here; other errors from the page setup
            ' propagate to the caller.
            MessageBox.Message.Show(ipe.Message, Me.tsbPrintLoad.Text, MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Normalizes an angle into 0..359 by adding or subtracting whole turns, e.g. -90 gives 270 and
    ''' 450 gives 90.
    ''' </summary>
    Private Function _degreeMod(Value As Integer) As Integer
        While Value < 0 : Value += 360 : End While
        While Value >= 360 : Value -= 360 : End While
        Return Value
    End Function

#Region "PrintHandler"

    ''' <summary>
    ''' Wird aufgerufen, bevor ein Dokument zu drucken beginnt. Legt den Druckbereich fest
    ''' und protokolliert den Druckbeginn.
    ''' </summary>
    ''' <param name="sender">Die Quelle des Ereignisses.</param>
    ''' <param name="e">Ein <see cref="PrintEventArgs" /> mit den Ereignisdaten.</param>
    Private Sub _Document_BeginPrint(sender As Object, e As PrintEventArgs) Handles _Document.BeginPrint
        ' _Printing stays True until EndPrint resets it.
        Me._Printing = True

        ' The range becomes zero-based _FromPage/_ToPage indexes, where _ToPage -1 means up to the
        ' last page. SomePages clamps both to the page count: with 5 pages, 7..9 becomes 4..4 and
        ' -2..3 becomes 0..3. Selection and CurrentPage print the shown page. With no current page
        ' (-1), _ToPage is -1, so printing starts at page 0 and runs to the end.
        Select Case Me._PrintRange
            Case Drawing.Printing.PrintRange.AllPages
                Me._FromPage = 0
                Me._ToPage = -1

            Case Drawing.Printing.PrintRange.SomePages
                Me._FromPage = Math.Max(Math.Min(Me._FromPage, Me._Pages.Count - 1), 0)
                Me._ToPage = Math.Min(Me._ToPage, Me._Pages.Count - 1)

            Case Drawing.Printing.PrintRange.Selection, Drawing.Printing.PrintRange.CurrentPage
                Me._FromPage = Me._CurrentPage
                Me._ToPage = Me._CurrentPage

        End Select
        Me._PrintPage = Math.Max(Me._FromPage, 0)

        ' Preview rendering always sets the shared FigureItem.IsPreviewPrint flag; a real print
        ' sets it only when compatible printing is off. Because the flag affects all figures,
        ' EndPrint sets it back.
        Select Case e.PrintAction
            Case Drawing.Printing.PrintAction.PrintToPreview : Me._IsPreview = True : FigureItem.IsPreviewPrint = True
            Case Else : Me._IsPreview = False : FigureItem.IsPreviewPrint = Not Me._CompatiblePrint
        End Select

        ' Writes the document name and time to the log. EndPrint writes the same format, so the
        ' start and end of a job look alike in the log.
        AppFunctions.ProtokollAppendText(String.Empty & Me._Document.DocumentName & " - " & Now.ToString)

    End Sub

    ''' <summary>
    ''' Wird nach dem Drucken aufgerufen. Setzt den Druckstatus zurück und protokolliert das Druckende.
    ''' </summary>
    ''' <param name="sender">Die Quelle des Ereignisses.</param>
    ''' <param name="e">Ein <see cref="PrintEventArgs" /> mit den Ereignisdaten.</param>
    Private Sub _Document_EndPrint(sender As Object, e As PrintEventArgs) Handles _Document.EndPrint
        ' Restores the state BeginPrint changed, so the next job, preview or real, starts from
        ' page 0.
        Me._Printing = False
        Me._PrintPage = 0
        Me._IsPreview = False
        FigureItem.IsPreviewPrint = Not Me._CompatiblePrint

        AppFunctions.ProtokollAppendText(String.Empty & Me._Document.DocumentName & " - " & Now.ToString)

    End Sub

    ''' <summary>
    ''' Druckt eine einzelne Seite.
    ''' </summary>
    ''' <param name="sender">Die Quelle des Ereignisses.</param>
    ''' <param name="e">Ein <see cref="PrintPageEventArgs" />, das die Seite beschreibt, 
    ''' die gedruckt werden soll, sowie die Seiteneinstellungen.</param>
    Private Sub _Document_PrintPage(sender As Object, e As PrintPageEventArgs) Handles _Document.PrintPage
        ' Figures draw in device pixels rather than the default hundredths of an inch.
        e.Graphics.PageUnit = GraphicsUnit.Pixel

        ' Logs the one-based page number, e.g. "3 - time" for _PrintPage 2.
        AppFunctions.ProtokollAppendText(String.Empty & Me._PrintPage + 1 & " - " & Now.ToString)

        With Me._Pages(Me._PrintPage)
            ' A rotated page is printed upright. Figures and the paper figure are first turned by
            ' the opposite angle, e.g. 90 becomes _degreeMod(-90) = 270, and are turned back by
            ' the original angle after printing so the preview keeps its rotation. A failure while
            ' rotating is logged, and printing continues from whatever state was reached.
            Dim degree As Integer = .PageItem.Degrees
            Try
                If degree <> 0 Then
                    Dim _Degree As Integer = Me._degreeMod(-degree)
                    For nr As Integer = 0 To .Figures.GetUpperBound(0)
                        .Figures(nr).Rotate(.PageItem.Dimensions, _Degree)
                    Next
                    .PageItem.Rotate(.PageItem.Dimensions, _Degree)
                End If
            Catch ex As Exception
                AppFunctions.ProtokollAppendText(String.Empty & Me._PrintPage.ToString & ": " & ex.Message & String.Empty)
            End Try

            Try
                ' Each figure is printed on its own, so a failing figure is logged and the rest of
                ' the page still prints; an ArgumentException is logged by its parameter name.
                ' After each figure, its memory is cleared and a full garbage collection runs
                ' before the next one.
                For nr As Integer = 0 To .Figures.GetUpperBound(0)
                    Dim fig As FigureItem = .Figures(nr)
                    Try
                        fig.PrintFigure(e.PageSettings, e.Graphics)
                    Catch aex As ArgumentException
                        AppFunctions.ProtokollAppendText(String.Empty & fig.Name & ": " & aex.ParamName)
                    Catch ex As Exception
                        AppFunctions.ProtokollAppendText(String.Empty & fig.Name & ": " & ex.Message)
                    End Try
                    fig.ClearMemory()
                    GC.Collect()
                Next 'fig
            Catch ex As Exception
                AppFunctions.ProtokollAppendText(String.Empty & Me._PrintPage.ToString & ": " & ex.Message & String.Empty)
            End Try

            Try
                If degree <> 0 Then
                    For nr As Integer = 0 To .Figures.GetUpperBound(0)
                        .Figures(nr).Rotate(.PageItem.Dimensions, degree)
                    Next
                    .PageItem.Rotate(.PageItem.Dimensions, degree)
                End If
            Catch ex As Exception
                AppFunctions.ProtokollAppendText(String.Empty & Me._PrintPage.ToString & ": " & ex.Message & String.Empty)
            End Try
        End With

        ' Decides whether another page is requested. Printing continues while _PrintPage is below
        ' _ToPage, or, with _ToPage -1, below the last index. With 3 pages and all pages selected,
        ' indexes 0 and 1 set HasMorePages and index 2 ends the job. The page just printed
        ' releases its memory before the index advances; the last page keeps it.
        Try
            If Me._PrintPage < Me._ToPage _
                OrElse (Me._ToPage = -1 AndAlso Me._PrintPage < Me._Pages.Count - 1) Then
                Me._Pages(Me._PrintPage).ClearMemory()
                Me._PrintPage += 1
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch ex As Exception
            AppFunctions.ProtokollAppendText(String.Empty & Me._PrintPage.ToString & ": " & ex.Message & String.Empty)
        End Try

    End Sub

#End Region 'PrintHandler

#Region "ConvertUnits"

    ''' <summary>
    ''' ConvertUnits divides by GetDPI and multiplies by 25.4 (2.54 * 10); with a DPI of 100, a
    ''' value of 200 gives 50.8. X values use DPI.X and Y values use DPI.Y, while the scalar
    ''' overloads use DPI.X only.
    ''' </summary>
    Private Function ConvertUnits(Point As Point) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / DPI.X * 2.54 * 10, Point.Y / DPI.Y * 2.54 * 10)
    End Function
    Private Function ConvertUnits(X_Value As Integer) As Single
        Dim DPI As PointF = Me.GetDPI
        Return X_Value / DPI.X * 2.54 * 10
    End Function
    Private Function ConvertUnits(X_Value As Double) As Single
        Dim DPI As PointF = Me.GetDPI
        Return X_Value / DPI.X * 2.54 * 10
    End Function
    Private Function ConvertUnits(Point As PointF) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / DPI.X * 2.54 * 10, Point.Y / DPI.Y * 2.54 * 10)
    End Function
    Private Function ConvertUnits(Size As Size) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / DPI.X * 2.54 * 10, Size.Height / DPI.Y * 2.54 * 10)
    End Function
    Private Function ConvertUnits(Size As SizeF) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / DPI.X * 2.54 * 10, Size.Height / DPI.Y * 2.54 * 10)
    End Function

    ''' <summary>
    ''' Convert2Pixel only divides by GetDPI, e.g. 300 with DPI.X 100 gives 3; the scalar overloads
    ''' use DPI.X.
    ''' </summary>
    Private Function Convert2Pixel(Point As Point) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / DPI.X, Point.Y / DPI.Y)
    End Function
    Private Function Convert2Pixel(Point As PointF) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / DPI.X, Point.Y / DPI.Y)
    End Function
    Private Function Convert2Pixel(Size As Size) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / DPI.X, Size.Height / DPI.Y)
    End Function
    Private Function Convert2Pixel(Size As SizeF) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / DPI.X, Size.Height / DPI.Y)
    End Function
    Private Function Convert2Pixel(X_Value As Integer) As Single
        Dim DPI As PointF = Me.GetDPI
        Return X_Value / DPI.X
    End Function
    Private Function Convert2Pixel(X_Value As Double) As Single
        Dim DPI As PointF = Me.GetDPI
        Return X_Value / DPI.X
    End Function

    ''' <summary>
    ''' Convert2Unit multiplies by GetDPI, the inverse of Convert2Pixel, e.g. 3 with DPI.X 100 gives
    ''' 300.
    ''' </summary>
    Private Function Convert2Unit(Point As Point) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X * DPI.X, Point.Y * DPI.Y)
    End Function
    Private Function Convert2Unit(Point As PointF) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X * DPI.X, Point.Y * DPI.Y)
    End Function
    Private Function Convert2Unit(Size As Size) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width * DPI.X, Size.Height * DPI.Y)
    End Function
    Private Function Convert2Unit(Size As SizeF) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width * DPI.X, Size.Height * DPI.Y)
    End Function
    Private Function Convert2Unit(X_Value As Double) As Single
        Dim DPI As PointF = Me.GetDPI
        Return X_Value * DPI.X
    End Function

    ''' <summary>
    ''' Swaps the axes: X trades places with Y and width with height, so (10, 20, 30, 40) gives (20,
    ''' 10, 40, 30).
    ''' </summary>
    Private Function ConvertPixelToMeasureCoordinate(r As Drawing.Rectangle) As Rectangle
        Return New Rectangle(r.Y, r.X, r.Height, r.Width)
    End Function

    ''' <summary>
    ''' Treats the input as hundredths of an inch and scales it by GetDPI, so 850 with DPI.X 96
    ''' gives 816. In the Rectangle overload, the Double results are converted implicitly to
    ''' Integer, rounding to the nearest value and to the even one on ties.
    ''' </summary>
    Private Function convertInch100ToPixel(r As Rectangle) As Rectangle
        Dim DPI As PointF = Me.GetDPI
        Return New Rectangle(New Point(r.X / 100 * DPI.X, r.Y / 100 * DPI.Y), New Size(r.Width / 100 * DPI.X, r.Height / 100 * DPI.Y))
    End Function
    Private Function convertInch100ToPixel(Point As Point) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / 100 * DPI.X, Point.Y / 100 * DPI.Y)
    End Function
    Private Function convertInch100ToPixel(Point As PointF) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X / 100 * DPI.X, Point.Y / 100 * DPI.Y)
    End Function
    Private Function convertInch100ToPixel(Size As Size) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / 100 * DPI.X, Size.Height / 100 * DPI.Y)
    End Function
    Private Function convertInch100ToPixel(Size As SizeF) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width / 100 * DPI.X, Size.Height / 100 * DPI.Y)
    End Function

    ''' <summary>
    ''' Inverse of ConvertUnits: multiplies by GetDPI and divides by 25.4, e.g. 50.8 with DPI.X 100
    ''' gives 200. The scalar overload uses DPI.X.
    ''' </summary>
    Private Function convertPixelTo40cmUnit(Point As Point) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X * DPI.X / 2.54 / 10, Point.Y * DPI.Y / 2.54 / 10)
    End Function
    Private Function convertPixelTo40cmUnit(Point As PointF) As PointF
        Dim DPI As PointF = Me.GetDPI
        Return New PointF(Point.X * DPI.X / 2.54 / 10, Point.Y * DPI.Y / 2.54 / 10)
    End Function
    Private Function convertPixelTo40cmUnit(Size As Size) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width * DPI.X / 2.54 / 10, Size.Height * DPI.Y / 2.54 / 10)
    End Function
    Private Function convertPixelTo40cmUnit(Size As SizeF) As SizeF
        Dim DPI As PointF = Me.GetDPI
        Return New SizeF(Size.Width * DPI.X / 2.54 / 10, Size.Height * DPI.Y / 2.54 / 10)
    End Function
    Private Function convertPixelTo40cmUnit(Value As Double) As Single
        Dim DPI As PointF = Me.GetDPI
        Return Value * DPI.X / 2.54 / 10
    End Function

#End Region

#End Region

End Class 'frmPrint
