Imports RenraRia.MessageBox
Imports System.IO
Imports RenraRia.Localization
Imports Microsoft.WindowsAPICodePack.Shell
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.ComponentModel

Partial Public Class frmPrint
    Inherits Form
    Implements ILocalizationResource

    'Printing

    Public Sub RefreshElementsItems()
        ' Rebuilds the element tree from scratch with one PageTreeNode per page. Each node is
        ' labelled with the tscPage item at the same index, so tscPage.Items and _Pages must have
        ' the same count and order before this is called.
        Try
            treeElements.BeginUpdate()
            ' While _ElementsIntern is True, the handlers that check it ignore the tree and combo
            ' changes made below. The Finally block clears it even if rebuilding throws.
            _ElementsIntern = True
            ' The figure behind the selected node is captured before Nodes.Clear discards the old
            ' nodes, so it can be found again in the new tree. A selected page node is not
            ' restored.
            Dim figure As WPImage.FigureItem = Nothing
            Dim node = TryCast(treeElements.SelectedNode, FigureTreeNode)
            If node IsNot Nothing Then
                figure = node.Figure
            End If

            treeElements.Nodes.Clear()
            For i As Integer = 0 To _Pages.Count - 1
                ' The same index i reads both lists. If tscPage has fewer items than _Pages,
                ' Items(i) throws, and the Finally still resets the flag and ends the tree update.
                treeElements.Nodes.Add(New PageTreeNode(CStr(tscPage.Items(i)), _Pages(i)))
            Next

            'Re-selezione degli elementi precedentemente selezionati.
            If figure IsNot Nothing Then
                ' The figure is looked up again in the rebuilt nodes. It is reselected only if it
                ' still exists, for example after it was removed it is skipped.
                Dim fnode = FindTreeNodeOfFigure(figure)
                If fnode IsNot Nothing Then
                    treeElements.SelectedNode = fnode
                    ' The figure is also selected on the preview canvas, so the tree and the
                    ' canvas show the same selection.
                    PrintPreview.SelectFigure(figure, True)
                End If
            End If
        Finally
            _ElementsIntern = False
            treeElements.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' On the first call this builds a new PrintDocument with one page. On every later call it only
    ''' appends Name to the existing document name and refreshes the form title.
    ''' </summary>
    Public Sub CreateDocument(Optional ByVal Name As String = Nothing)
        If _Document Is Nothing Then
            Dim docPrinterSettings As PrinterSettings
            Dim docPageSettings As PageSettings

            Try
                _ElementsIntern = True

                _Document = New PrintDocument
                If Name Is Nothing Then
                    ' The caption is the assembly name plus a localized resource text. When a Name
                    ' is given, a different resource text is placed between the assembly name and
                    ' the name.
                    Name = My.Application.Info.AssemblyName & ResManager.RStr("CaptionDocument", 1)
                Else
                    Name = My.Application.Info.AssemblyName & ResManager.RStr("CaptionDocument", 2) & Name
                End If

                'Apertura impostazioni della stampante.
                Dim sPrinterFile As String = AppFunctions.PropertyPath() & ResManager.RStr("prVal_1")
                ' Both paths are the property directory plus a resource file name. Each file is
                ' read only if it exists; otherwise the PrintDocument keeps its default printer
                ' and page settings.
                Dim sPageFile As String = AppFunctions.PropertyPath() & ResManager.RStr("prVal_2")

                'Recupera l'ultima stampante utilizzata.
                If File.Exists(sPrinterFile) Then
                    Using fs As FileStream = File.Open(sPrinterFile, FileMode.Open)
                        Dim bf As BinaryFormatter = NewFormatter()
                        ' The file must contain a binary-serialized PrinterSettings. Any other
                        ' type makes DirectCast throw; this Try has no Catch, so the exception
                        ' reaches the caller after the Finally resets _ElementsIntern.
                        docPrinterSettings = DirectCast(bf.Deserialize(fs), PrinterSettings)
                        fs.Close()
                    End Using

                    _Document.PrinterSettings = docPrinterSettings
                End If

                'Recupera le impostazioni della pagina.
                If File.Exists(sPageFile) Then
                    Using fs As FileStream = File.Open(sPageFile, FileMode.Open)
                        Dim bf As BinaryFormatter = NewFormatter()
                        docPageSettings = DirectCast(bf.Deserialize(fs), PageSettings)
                        fs.Close()
                    End Using

                    ' The page file is applied after the printer file, so its page defaults
                    ' replace the ones that came with the restored printer.
                    _Document.DefaultPageSettings = docPageSettings
                End If

                _Document.DocumentName = Name
                ' The first page's paper is sized from the final DefaultPageSettings, so any
                ' restored page settings are reflected in it.
                Dim docPage As New WPImage.Page() With {
                    .PageItem = New WPImage.PaperFigure(_Document.DefaultPageSettings)
                }
                _Pages.Add(docPage)

                _CurrentPage = 0
                ' Page 0 is shown at once: its paper becomes the preview's base figure and its
                ' figures are added to the preview.
                PrintPreview.BaseFigure = _Pages(_CurrentPage).PageItem
                PrintPreview.Figures.AddRange(_Pages(_CurrentPage).Figures)
                PrintPreview.UpdateOriginPosition()
                ' tscPage items are 1-based page numbers stored as text, so the item count follows
                ' _Pages.Count.
                tscPage.Items.Add(_Pages.Count.ToString)
                RefreshElementsItems()
                ' UpdatePrinter stores the CompatiblePrint value of the previously shown printer
                ' and then loads the value for this document's printer.
                UpdatePrinter(_Document.PrinterSettings.PrinterName)
                ' Setting SelectedIndex raises tscPage_SelectedIndexChanged. Because
                ' _ElementsIntern is still True, that handler only updates the navigation buttons
                ' and does not switch pages.
                tscPage.SelectedIndex = _CurrentPage
            Finally
                _ElementsIntern = False
            End Try
        Else
            'Ridenominazione documento.
            _Document.DocumentName &= ResManager.RStr("CaptionDocument", 3) & Name
            ' Each later call appends a resource separator and the name. A 90-character result is
            ' cut to its first 77 characters, and the prVal_32 resource text is added to the end.
            If _Document.DocumentName.Length > 80 Then
                _Document.DocumentName = _Document.DocumentName.Substring(0, 77) & ResManager.RStr("prVal_32")
            End If
        End If

        'Aggiornamento titolo modulo.
        Text = _Document.DocumentName
    End Sub

    ''' <summary>
    ''' Keeps one CompatiblePrint value per printer in an INI section. The value for the printer
    ''' currently shown in staPrinter is written under that printer's name, then the value for the
    ''' new printer is read back.
    ''' </summary>
    Private Sub UpdatePrinter(ByVal value As String)
        Dim inifile = AppFunctions.PropertyFile

        ' The section is created if it is missing, so the indexer below can always find it.
        inifile.SectionAddIfNotExist(ResManager.RStr("prVal_3"), True)

        With inifile(ResManager.RStr("prVal_3"), True)

            'Salvataggio impostazioni stampante (solo se è già stata impostata almeno una stampante).
            If Not String.IsNullOrWhiteSpace(staPrinter.Text) Then
                ' The key is the printer name from before the switch. On the first call staPrinter
                ' is empty, so nothing is written.
                .Key(staPrinter.Text) = CompatiblePrint
            End If

            staPrinter.Text = value

            If Not String.IsNullOrWhiteSpace(value) Then
                ' For an empty or blank printer name, CompatiblePrint keeps its previous value.
                CompatiblePrint = .KeyExt(value, True)
            End If
        End With

    End Sub

    Public Sub PageAdd()
        Try
            _ElementsIntern = True

            ' If no document exists, CreateDocument builds it with page 1 and the method returns,
            ' so the first call never adds a second page.
            If _Document Is Nothing Then
                CreateDocument(Nothing)
                Return
            End If

            'Salvataggio settings pagina precedente.
            If _CurrentPage >= 0 AndAlso _CurrentPage < _Pages.Count Then
                ' The preview holds the live figures of the displayed page. They are copied back
                ' into that page before the preview switches, otherwise edits made on it would be
                ' lost.
                _Pages(_CurrentPage).PageItem = PrintPreview.BaseFigure
                _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray
            End If

            Dim newPage As New WPImage.Page() With {
                .PageItem = New WPImage.PaperFigure(_Document.DefaultPageSettings)
            }

            _Pages.Add(newPage)

            With PrintPreview
                Try
                    ' BeginUpdate and EndUpdate group the base-figure and figure changes into a
                    ' single redraw.
                    .BeginUpdate()
                    .BaseFigure = newPage.PageItem
                    .Figures.AddRange(newPage.Figures)
                Finally
                    .EndUpdate(True)
                End Try
            End With

            ' The new page is last in _Pages, so it becomes the current page. _CurrentPage is set
            ' before SelectedIndex, so the combo handler sees the updated index.
            _CurrentPage = _Pages.Count - 1
            tscPage.Items.Add(_Pages.Count.ToString)
            tscPage.SelectedIndex = _CurrentPage
            RefreshElementsItems()
            ' RefreshElementsItems builds the nodes in page order, so the last node belongs to the
            ' page just added.
            treeElements.SelectedNode = treeElements.Nodes(treeElements.Nodes.Count - 1)
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Elimina una pagina.
    ''' </summary>
    ''' <param name="Page">Pagina da eliminare.</param>
    ''' <returns>True se la pagina è stata eliminata, altrimenti false.</returns>
    ''' <remarks>Eliminando l'ultima pagina viene automaticamente chiuso il documento corrente.</remarks>
    Public Function PageDelete(ByVal Page As Integer) As Boolean
        ' Page is 1-based. tsbPageDelete_Click passes SelectedIndex + 1, so when nothing is
        ' selected it passes 0, which returns False here.
        If Page = 0 Then
            Return False
        End If

        Dim pageIndex As Integer = Page - 1

        Try
            _ElementsIntern = True

            ' _Pages is read before anything is removed, so an out-of-range number throws first.
            ' The Catch then returns False and nothing is changed.
            Dim currentRemovedPage = _Pages(pageIndex)

            Try
                ' A failure removing the combo item is ignored; the page and its tree node are
                ' still removed.
                tscPage.Items.RemoveAt(pageIndex)
            Catch
            End Try

            _Pages.RemoveAt(pageIndex)
            treeElements.Nodes(pageIndex).Remove()

            If pageIndex = _CurrentPage Then
                If _Pages.Count = 0 Then
                    ' Deleting the displayed page when it is the last one left closes the
                    ' document. The next PageAdd, CreatePrint or PageSetup call creates a new one
                    ' through CreateDocument.
                    _Document = Nothing
                    PrintPreview.Image = Nothing
                    _CurrentPage = -1
                    Return True
                ElseIf pageIndex >= _Pages.Count Then
                    pageIndex = _Pages.Count - 1
                End If
            End If

            Page = pageIndex + 1
            Return True
        Catch
            Return False
        Finally
            _ElementsIntern = False
        End Try
    End Function

    Public Property Page As Integer
        Get
            ' Page is the 1-based number of the displayed page; 0 means no page is shown
            ' (_CurrentPage = -1).
            Return _CurrentPage + 1
        End Get
        Set(ByVal value As Integer)

            PrintPreview.DeselectFigure(True)

            ' Values above the page count are clamped to the last page. For example, 7 with 5
            ' pages shows page 5.
            If value > _Pages.Count Then
                value = _Pages.Count
            End If

            If value < 1 Then
                ' A value below 1 does nothing when there are no pages; otherwise it leads to the
                ' first page.
                If _Pages.Count = 0 Then
                    Exit Property
                End If
                _CurrentPage = 0
            End If

            ' Asking for the page that is already shown returns early, so its figures are not
            ' saved or reloaded.
            If _CurrentPage = value - 1 Then
                Exit Property
            End If

            If _CurrentPage >= 0 AndAlso _CurrentPage < _Pages.Count Then
                ' The outgoing page stores the preview's live paper and figures before
                ' _CurrentPage changes.
                _Pages(_CurrentPage).PageItem = PrintPreview.BaseFigure
                _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray
            End If

            Dim prevPage As Integer = _CurrentPage

            _CurrentPage = value - 1

            If _CurrentPage < 0 Then
                _CurrentPage = 0
            End If

            With PrintPreview
                Try
                    .BeginUpdate()
                    .BaseFigure = _Pages(_CurrentPage).PageItem
                    .Figures.AddRange(_Pages(_CurrentPage).Figures)
                Finally
                    .EndUpdate(True)
                End Try
            End With

            'Libera la memoria dei dati della pagina precedente.
            If prevPage >= 0 AndAlso prevPage < _Pages.Count Then
                ' The previous page's data is released only after its figures were saved above and
                ' the preview switched to the new page.
                _Pages(prevPage).ClearMemory()
            End If

            Try
                ' The flag stops the tree and combo handlers from calling back into this property
                ' while the selection is synced.
                _ElementsIntern = True
                treeElements.SelectedNode = treeElements.Nodes(_CurrentPage)
                tscPage.SelectedIndex = _CurrentPage
            Finally
                _ElementsIntern = False
            End Try
        End Set
    End Property

    Private Sub Print(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPrint.Click
        Try
            ' PrinterSettings uses 1-based page numbers; they are stored as 0-based indices. For
            ' example, pages 2 to 4 become 1 to 3. _PrintPage restarts at 0 for each print run.
            _FromPage = _Document.PrinterSettings.FromPage - 1
            _ToPage = _Document.PrinterSettings.ToPage - 1

            _PrintPage = 0
            _Document.Print()
        Catch ex As Win32Exception
            ' A Win32Exception shows a fixed localized text built from two resources. Every other
            ' error shows the exception's own message.
            Message.Show(Me, _Resources(84) & ":" & _Resources(85), Text, eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Catch ex2 As InvalidPrinterException
            Message.Show(Me, ex2.Message, Text, eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Catch ex As Exception
            Message.Show(Me, ex.Message, Text, eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Finally

        End Try
    End Sub

    Private Sub RemoveSelectedFigures(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemoveElement.Click
        ' Every selected node is handled. Page nodes delete their page, and figure nodes remove
        ' their figure from the preview.
        Dim treenodes As TreeNode() = treeElements.SelectedNodes

        If treenodes Is Nothing Then
            Return
        End If

        Try
            _ElementsIntern = True

            For Each tn As TreeNode In treenodes
                If tn Is Nothing Then
                    Continue For
                End If

                Select Case True
                    'Rimozione pagina.
                    Case TypeOf tn Is PageTreeNode
                        Dim ptn = DirectCast(tn, PageTreeNode)
                        ' The page's position is looked up again for each node, because earlier
                        ' deletions in this loop shift the indices.
                        Dim index As Integer = _Pages.IndexOf(ptn.Page)

                        If index >= 0 Then
                            Me.PageDelete(index + 1)
                        End If

                        'Rimozione figura.
                    Case TypeOf tn Is FigureTreeNode
                        Dim ftn = DirectCast(tn, FigureTreeNode)
                        PrintPreview.RemoveFigure(ftn.Figure, True)
                        ' After each removal, the displayed page's stored figures are rewritten
                        ' from the preview.
                        _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray
                        tn.Remove()

                End Select
            Next
        Finally
            _ElementsIntern = False
        End Try
    End Sub

    Private Sub CreatePrint(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPrintProperties.Click
        If _Document Is Nothing Then
            ' Makes sure a document exists so the dialog has settings to edit.
            CreateDocument(Nothing)
        End If

#Region "Proprieta' di stampa"
        Dim pD As PrintDialog = New PrintDialog

        Try
            ' The dialog edits the document's PrinterSettings object itself. The page range is
            ' reset to 1 through the page count each time the dialog opens.
            pD.PrinterSettings = _Document.PrinterSettings
            pD.AllowSomePages = True
            pD.PrinterSettings.FromPage = 1
            pD.PrinterSettings.ToPage = _Pages.Count
            pD.AllowCurrentPage = True
            pD.UseEXDialog = True
            pD.PrinterSettings.PrintRange = _PrintRange

            Select Case pD.ShowDialog(Me)
                Case DialogResult.OK
                    'Converte pixel in coordinate mondo.
                    Dim hresol, vresol As Double
                    ' Figures on every page are first converted to world units using the old
                    ' paper's resolution, then converted back using the new paper's resolution.
                    ' This keeps their placement on the sheet when the printer changes. The old
                    ' resolution is taken from the displayed page's paper.
                    hresol = PrintPreview.BaseFigure.HorizontalResolution
                    vresol = PrintPreview.BaseFigure.VerticalResolution

                    For index As Integer = 0 To _Pages.Count - 1
                        With _Pages(index)
                            If .Figures IsNot Nothing Then
                                For Esploratore As Integer = 0 To .Figures.GetUpperBound(0)
                                    .Figures(Esploratore).ConvertToWorld(hresol, vresol)
                                Next
                            End If
                        End With
                    Next

                    ' The printer's default page settings become the document's page settings,
                    ' replacing any earlier page setup.
                    _Document.PrinterSettings = pD.PrinterSettings
                    _Document.DefaultPageSettings = pD.PrinterSettings.DefaultPageSettings


                    _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray

                    'Ridimensiona il foglio di tutte le pagine.
                    For i As Integer = 0 To _Pages.Count - 1
                        With _Pages(i)
                            ' Every page gets new paper built from the new default page settings,
                            ' and that paper's resolution is used for the conversion back to
                            ' pixels.
                            .PageItem = New WPImage.PaperFigure(_Document.DefaultPageSettings)
                            'Converte coordinate mondo in pixel.
                            hresol = .PageItem.HorizontalResolution
                            vresol = .PageItem.VerticalResolution

                            If .Figures IsNot Nothing Then
                                For Esploratore As Integer = 0 To .Figures.GetUpperBound(0)
                                    .Figures(Esploratore).ConvertToPixel(hresol, vresol)
                                Next
                            End If
                        End With
                    Next

                    With PrintPreview
                        Try
                            .BeginUpdate()
                            .BaseFigure = _Pages(_CurrentPage).PageItem
                            .Figures.AddRange(_Pages(_CurrentPage).Figures)
                        Finally
                            .Invalidate()
                            .Update()
                            .EndUpdate(True)
                        End Try
                    End With

                    ' The per-printer CompatiblePrint value is saved and reloaded for the printer
                    ' chosen in the dialog.
                    UpdatePrinter(_Document.PrinterSettings.PrinterName)

#Region "Impostazioni di stampa"
                    ' The range is kept for the next time the dialog opens and mapped to 0-based
                    ' indices. All pages is stored as _FromPage 0 and _ToPage -1.
                    _PrintRange = pD.PrinterSettings.PrintRange
                    Select Case pD.PrinterSettings.PrintRange
                        Case PrintRange.SomePages 'Some Pages
                            _FromPage = pD.PrinterSettings.FromPage - 1
                            _ToPage = pD.PrinterSettings.ToPage - 1
                        Case PrintRange.CurrentPage, PrintRange.Selection 'Current Page - Selection
                            ' Current page and selection both limit printing to the displayed
                            ' page. For example, on page 3 both indices are 2.
                            _FromPage = Me.Page - 1
                            _ToPage = Me.Page - 1
                        Case PrintRange.AllPages 'All Pages
                            _FromPage = 0
                            _ToPage = -1
                    End Select
#End Region

            End Select

        Finally
            If pD IsNot Nothing Then
                pD.Dispose()
            End If
        End Try
#End Region
    End Sub

    Private Sub PrintPreview_Control(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPreview.Click
        Dim preview As New PrintPreviewDialog

        Try
            ' The preview dialog renders the current _Document. Out-of-memory, printer and other
            ' errors are shown as a message box.
            preview.Document = _Document

            preview.ShowDialog(Me)
        Catch ex As OutOfMemoryException
            Message.Show(ex.Message, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Catch ex As InvalidPrinterException
            Message.Show(ex.Message, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Catch ex As Exception
            Message.Show(ex.Message, "", eIcon.Exclamation, eButton.Ok, eButton.None, "")
        Finally
            If preview IsNot Nothing Then
                preview.Dispose()
            End If
        End Try
    End Sub

    Private Sub PageSetup(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPageSetup.Click
        If _Document Is Nothing Then
            ' Makes sure a document exists before its page settings are edited.
            CreateDocument(Nothing)
        End If

        Dim pD As PageSetupDialog = New PageSetupDialog

        Try
            pD.EnableMetric = True
            pD.PageSettings = _Document.DefaultPageSettings

            Select Case pD.ShowDialog(Me)
                Case DialogResult.OK
                    ' The edited page settings become the new default for the document.
                    _Document.DefaultPageSettings = pD.PageSettings

                    ' The displayed page's figures are saved, then every page gets new paper.
                    ' Unlike CreatePrint, figures are not converted between resolutions here.
                    _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray

                    For i As Integer = 0 To _Pages.Count - 1
                        With _Pages(i)
                            .PageItem = New WPImage.PaperFigure(_Document.DefaultPageSettings)
                        End With
                    Next

                    With PrintPreview
                        Try
                            .BeginUpdate()
                            .BaseFigure = _Pages(_CurrentPage).PageItem
                            .Figures.AddRange(_Pages(_CurrentPage).Figures)
                        Finally
                            .Invalidate()
                            .Update()
                            .EndUpdate(True)
                        End Try
                    End With
            End Select

        Finally
            If pD IsNot Nothing Then
                pD.Dispose()
            End If
        End Try
    End Sub


    Private Sub TemplateLoad(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPrintLoad.Click
        LoadTemplate(Nothing)
    End Sub

    Private Sub SetTemplate(ByVal sender As Object, ByVal e As EventArgs) Handles tsmDefaultTemplateSave.Click
        ' PerformClick runs TemplateSave at once. If the user cancels that save dialog,
        ' _LastTemplate keeps its earlier value, and that value becomes the default template path.
        tsmSaveTemplate.PerformClick()

        _DefaultTemplatePath = _LastTemplate
    End Sub

    Private Sub TemplateSave(ByVal sender As Object, ByVal e As EventArgs) Handles tsbTemplateSave.ButtonClick, tsmSaveTemplate.Click
        ' Without a document there is nothing to save.
        If _Document Is Nothing Then
            Return
        End If

        If Not Directory.Exists(_PrintDirectory) Then
            Try
                ' If the template folder cannot be created, the dialog starts on the desktop
                ' instead.
                Directory.CreateDirectory(_PrintDirectory)
            Catch ex As Exception
                _PrintDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
            End Try
        End If

        Using save = New SaveFileDialog()

            With save
                .Title = _Resources(9)
                .AddExtension = True
                .AutoUpgradeEnabled = True
                .CheckPathExists = True
                .DefaultExt = "*" & ResManager.RStr("prVal_12")
                .DereferenceLinks = True
                .FileName = ""
                .Filter = _Resources(6) & "|" & ResManager.RStr("prVal_13")
                .InitialDirectory = _PrintDirectory
                .FilterIndex = 1
                .RestoreDirectory = True
                .SupportMultiDottedExtensions = True
                .ValidateNames = True

                Select Case .ShowDialog(Me)
                    Case DialogResult.OK
                        ' PageNames is sized from the tscPage item count, so it matches _Pages
                        ' when the two lists are in step.
                        Dim template = New WPImage.PrinterDoc With {
                            .PageNames = New String(tscPage.Items.Count - 1) {}
                        }

                        If _CurrentPage >= 0 Then
                            ' The live figures of the displayed page are copied into it before the
                            ' page list is written, so unsaved edits are included.
                            _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray
                        End If

                        template.Pages = _Pages.ToArray
                        template.PageSettings = _Document.DefaultPageSettings
                        template.PrinterSettings = _Document.PrinterSettings

                        For i As Integer = 0 To tscPage.Items.Count - 1
                            template.PageNames(i) = CStr(tscPage.Items(i))
                        Next

                        Using stream As Stream = .OpenFile()
                            Dim formatter As BinaryFormatter = NewFormatter()
                            ' Pages, page settings, printer settings and page names are written as
                            ' one binary-serialized object, using the same NewFormatter that
                            ' CreateDocument uses to read settings files.
                            formatter.Serialize(stream, template)
                            stream.Flush()
                            stream.Close()
                        End Using

                        ' _LastTemplate changes only after the file has been written.
                        _LastTemplate = .FileName
                End Select
            End With
        End Using
    End Sub
End Class
