Option Explicit On
Option Strict On

Imports System.IO
Imports System.Drawing.Printing
Imports RenraRia.Localization
Imports RenraRia.Initialization
Imports RenraRia.Picture

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' WithEvents binds the BeginPrint, EndPrint and PrintPage handlers to whatever PrintDocument
    ''' is assigned here, so replacing the document moves the handlers with it.
    ''' </summary>
    Protected WithEvents _Document As PrintDocument

#Region "ILocalizationResource"

    ''' <summary>
    ''' Runs from the shared initializer of _Resources. It prefers the global section for the
    ''' application culture, merged over the local defaults for that culture, and records the
    ''' culture name only when that section exists. Otherwise it falls back to local resources,
    ''' passing the previously recorded culture name.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim Name As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(Name, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = Name
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Name, Nothing))
            End If
        End If
        Return GetLocalResources(Name, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Enum.GetNames returns the names ordered by value, the same headers GetCultureData reports.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        ' Local tables exist for Italian and the neutral culture.
        Return {"it", ""}
    End Function

    ''' <summary>
    ''' An explicitly recorded culture wins. Otherwise any culture name beginning with "it", such as
    ''' "it-CH", maps to "it", and everything else maps to the neutral table.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        Else
            Return If(My.Application.Culture.Name.StartsWith("it"), "it", "")
        End If
    End Function

    ''' <summary>
    ''' Item is not used; the headers are always the enum names. Values is a clone of the live
    ''' table, so a caller editing it cannot change the strings the form shows. If no table is
    ''' loaded yet, local resources for the current culture are returned instead.
    ''' </summary>
    Private Function GetCultureData(ByVal Item As String, ByRef Headers() As String,
                                    ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        'Get Headers
        Headers = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the local table for Item and overwrites only the entries whose header parses as
    ''' a ResourceIndex, so a partial set keeps the local defaults for the rest. Values is read at
    ''' the same position as Headers and must be at least as long. The result becomes the live table
    ''' and Item the current culture.
    ''' </summary>
    Private Function SetCultureData(ByVal Item As String, ByVal Headers() As String,
                                    ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        'Build Header index
        Dim Names() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim Data() As String = GetLocalResources(Item, Nothing)
        'Set Locale values
        For i As Integer = 0 To Headers.GetUpperBound(0)
            Dim Index As ResourceIndex
            ' Enum.TryParse also accepts a numeric string, so a header "3" writes the entry with
            ' value 3. Headers that do not parse are skipped.
            If [Enum].TryParse(Headers(i), Index) Then Data(CInt(Index)) = Values(i)
        Next
        _CurrentCultureName = Item
        _Resources = Data
        Return True
    End Function

    ''' <summary>
    ''' With a global section for Item, its strings are merged over the local Italian table whatever
    ''' Item is, and Item becomes the current culture. With no global source or section, or when the
    ''' merge returns Nothing, local resources for Item are loaded with the previous culture name as
    ''' fallback, and _CurrentCultureName stays unchanged.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal Item As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            'We need to modify the existing data
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(Item, GetResourceClassName())
            If Section IsNot Nothing Then
                Dim Names() As String = [Enum].GetNames(GetType(ResourceIndex))
                _Resources =
                    LanguageResourceBase.LoadLocalizationFromSection(Section, Names, GetLocalResources("it", Nothing))
                'We set the correct name so that in the next cycle we will return this culture name
                'since we now have global and local resources defined.
                If (_Resources IsNot Nothing) Then
                    _CurrentCultureName = Item
                    Return
                End If
            End If
        End If
        'We fallback to the local resource data
        _Resources = GetLocalResources(Item, _CurrentCultureName)
    End Sub

#End Region

    ''' <summary>
    ''' UseWaitCursor covers the form and all its child controls; the message is then sent
    ''' synchronously to the form's own window.
    ''' </summary>
    Private Sub SetWaitCursor(ByVal Wait As Boolean)
        Me.UseWaitCursor = Wait
        SendMessage(Me.Handle, &H20, Me.Handle.ToInt32, 1)
    End Sub

#Region "Window's Code"

    ''' <summary>
    ''' cmbUnit is set to index 0 before _WinInit.Load runs. tsPrint and staStrip are made visible
    ''' after it, so those two bars show whatever Load applied.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        cmbUnit.SelectedIndex = 0
        ToolStripManager.RegisterContainer(tscMaster)
        ' InitClasses is tied to the application property file. Every control is registered before
        ' Load, and OnFormClosing writes them back through _WinInit.Save.
        _WinInit = New InitClasses(Me, AppFunctions.PropertyFile, "", ToolStripManager)
        _WinInit.Add(tscMaster)
        _WinInit.Add(tsPrint)
        _WinInit.Add(tsTools)
        _WinInit.Add(staStrip)
        _WinInit.Add(cmbUnit)
        _WinInit.Load()
        tsPrint.Visible = True
        staStrip.Visible = True

        ' cmbRectangleFrameType receives the brush types and cmbGradientType the rectangle frame
        ' types; the items are enum values, not text. Each fill sits in Try/Finally so EndUpdate
        ' runs even if adding fails.
        With cmbRectangleFrameType
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(New Object() {WPImage.PenSerializeable.BrushType.None,
                                              WPImage.PenSerializeable.BrushType.SolidBrush,
                                              WPImage.PenSerializeable.BrushType.LinearGradientBrush,
                                              WPImage.PenSerializeable.BrushType.HatchBrush})
            Finally
                .EndUpdate()
            End Try
        End With

        With cmbGradientType
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(New Object() {WPImage.RectangleFigure.RectangleFrameType.Flat,
                                              WPImage.RectangleFigure.RectangleFrameType.Window,
                                              WPImage.RectangleFigure.RectangleFrameType.Symmetric})
            Finally
                .EndUpdate()
            End Try
        End With

        With cmbHatchType
            Try
                .BeginUpdate()
                .Items.Clear()
                ' Hatch styles are added as name strings, ordered by their numeric values.
                .Items.AddRange([Enum].GetNames(GetType(Drawing2D.HatchStyle)))
            Finally
                .EndUpdate()
            End Try
        End With

        With cmbTextFont
            Try
                .BeginUpdate()
                .Items.Clear()
                ' The items are the installed FontFamily objects themselves, not strings.
                .Items.AddRange(Drawing.FontFamily.Families)
            Finally
                .EndUpdate()
            End Try
        End With

        'Add Element Icons to Images
        With treeElements.ImageList.Images
            ' The element icons are copied into the tree's image list under their original keys,
            ' so nodes can use the same keys. btnGroup then takes the icon stored under "Image2".
            For i As Integer = 0 To imgElements.Images.Count - 1
                .Add(imgElements.Images.Keys(i), imgElements.Images(i))
            Next
        End With

        btnGroup.Image = imgElements.Images("Image2")

        ' Creates the Print section if it is missing and reads its keys with defaults: compatible
        ' printing on, and an empty path for the template that LoadTemplate uses for
        ' "default.tmpl". OnFormClosing writes both keys back.
        With AppFunctions.PropertyFile
            .SectionAddIfNotExist("Print", True)
            With .Item("Print", True)
                CompatiblePrint = .KeyExt("CompatiblePrint", True)
                _DefaultTemplatePath = .KeyExt("DefaultTemplate", "")
            End With
        End With

        ' The base call comes last, so Load handlers see the filled lists and the settings read
        ' above.
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Settings and layout are saved first. The Finally below always calls the base handler,
        ' including after the early Return when the preview folder cannot be created.
        Try
            With AppFunctions.PropertyFile
                .SectionAddIfNotExist("Print", True)
                With .Item("Print", True)
                    .Key("CompatiblePrint") = CompatiblePrint
                    .Key("DefaultTemplate") = _DefaultTemplatePath
                End With
            End With
            _WinInit.Save()

            ' Printer settings and page settings go to two separate files in the Preview folder
            ' under the property path. FileMode.Create overwrites earlier files, and a failed
            ' write is ignored without affecting the other file.
            Dim Doc = _Document
            If Doc IsNot Nothing Then
                Dim PreviewPath As String,
                    PreviewPropertyFile As String,
                    DocumentPropertyFile As String
                PreviewPath = AppFunctions.PropertyPath & "Preview"
                If Not Directory.Exists(PreviewPath) Then
                    Try
                        Directory.CreateDirectory(PreviewPath)
                    Catch ex As Exception
                        Return
                    End Try
                End If
                PreviewPropertyFile = PreviewPath & "\" & "PrintPreview.prop"
                DocumentPropertyFile = PreviewPath & "\" & "PrintDocument.prop"
                Try
                    Using PrinterStream As FileStream = File.Open(PreviewPropertyFile, FileMode.Create)
                        Dim BinaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = NewFormatter()
                        ' Through the surrogate, only printer name, copies, collate, duplex,
                        ' from/to page and print range are written. Reading rebuilds the object
                        ' for the default printer before applying those values.
                        BinaryFormatter.Serialize(PrinterStream, _Document.PrinterSettings)
                        PrinterStream.Flush()
                        PrinterStream.Close()
                    End Using
                Catch
                End Try
                Try
                    Using PagesStream As FileStream = File.Open(DocumentPropertyFile, FileMode.Create)
                        Dim BinaryFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = NewFormatter()
                        BinaryFormatter.Serialize(PagesStream, _Document.DefaultPageSettings)
                        PagesStream.Flush()
                        PagesStream.Close()
                    End Using
                Catch
                End Try
            End If
        Finally
            MyBase.OnFormClosing(e)
        End Try
    End Sub

#End Region

#Region "DocumentPictures"

    ''' <summary>
    ''' The pixel size is first turned into millimetres from the picture's own resolution, then into
    ''' the form's units through GetDPI; the location stays at 0,0. For example, 3000 by 1500 pixels
    ''' at 300 DPI gives 254 by 127 mm, and a GetDPI of 100 turns that into 1000 by 500.
    ''' </summary>
    Private Function GetPictureFigureRectangle(ByVal Pic As Picture) As RectangleF
        Dim R As RectangleF
        Dim Resolution As DPI = Pic.DPI
        If Resolution IsNot Nothing Then
            With Resolution
                ' DPI, Unit and Unknown are all read as dots per inch (times 25.4), and DPCM as
                ' dots per centimetre (times 10). A unit not listed leaves the size empty.
                Select Case .Unit
                    Case DPIUnit.Unit
                        R.Size = New SizeF(CType(Pic.Width / .XResolution.ToDouble() * 25.4, Single),
                                           CType(Pic.Height / .YResolution.ToDouble() * 25.4, Single))
                    Case DPIUnit.DPI
                        R.Size = New SizeF(CType(Pic.Width / .XResolution.ToDouble() * 25.4, Single),
                                           CType(Pic.Height / .YResolution.ToDouble() * 25.4, Single))
                    Case DPIUnit.DPCM
                        R.Size = New SizeF(CType(Pic.Width / .XResolution.ToDouble() * 10.0, Single),
                                           CType(Pic.Height / .YResolution.ToDouble() * 10.0, Single))
                    Case DPIUnit.Unknown
                        R.Size = New SizeF(CType(Pic.Width / .XResolution.ToDouble() * 25.4, Single),
                                           CType(Pic.Height / .YResolution.ToDouble() * 25.4, Single))
                End Select
            End With
        Else
            ' Without resolution data, 300 DPI is assumed, so 600 pixels become 50.8 mm.
            R.Size = New SizeF(CType(Pic.Width / 300.0 * 25.4, Single),
                               CType(Pic.Height / 300.0 * 25.4, Single))
        End If
        Dim multiplicator As PointF = GetDPI()
        R.Size = New SizeF(CType(R.Width * multiplicator.X / 25.4, Single),
                           CType(R.Height * multiplicator.Y / 25.4, Single))
        Return R
    End Function

    Public Sub AddPicture(ByVal Pic As Picture)

        ' Each picture starts a new document named after the picture file, and the figure goes
        ' onto that document's current page.
        CreateDocument(Path.GetFileName(Pic.FileName))

        Dim location As Rectangle = Rectangle.Round(GetPictureFigureRectangle(Pic))
        Dim multiplicator As PointF
        ' PaperSize is in hundredths of an inch, so dividing by 200 gives half the paper size
        ' scaled by GetDPI; landscape swaps width and height. For example, 827 by 1169 at DPI 100
        ' gives 413.5 and 584.5, which CType rounds to 414 and 584 (ties go to the even number).
        With _Document.DefaultPageSettings.PaperSize
            multiplicator = GetDPI()
            If _Document.DefaultPageSettings.Landscape Then
                location.X = CType(.Height * multiplicator.X / 200.0F, Integer)
                location.Y = CType(.Width * multiplicator.Y / 200.0F, Integer)
            Else
                location.X = CType(.Width * multiplicator.X / 200.0F, Integer)
                location.Y = CType(.Height * multiplicator.Y / 200.0F, Integer)
            End If
        End With
        ' The figure name carries the total number of figures on all pages, e.g. "photo.jpg)4("
        ' when four already exist.
        Dim count As Integer = 0
        For pageNumber As Integer = 0 To _Pages.Count - 1
            count += _Pages(pageNumber).Figures.Length
        Next
        With CType(PrintPreview.AddFigure(New WPImage.PictureFigure(location.Location, location.Size,
                                                Pens.Transparent,
                                                Path.GetFileName(Pic.FileName) &
                                                ")" & CStr(count) & "(",
                                                False
            )
        ), WPImage.PictureFigure)
            .Picture = Pic
        End With
        ' The preview's list is written back to the current page, so _CurrentPage must point at a
        ' valid page after CreateDocument.
        _Pages(_CurrentPage).Figures = PrintPreview.Figures.ToArray()
        RefreshElementsItems()
    End Sub

#End Region

#Region "Print Toolsbar Buttons"

    ''' <summary>
    ''' Gleicher Ursprung: die im Baum markierten Figuren bekommen den Ursprung der ersten markierten Figur,
    ''' an dem Bezugspunkt, der unter Ursprung gewählt ist (oben links, Mitte, ...), so stehen sie dort bündig.
    ''' </summary>
    Private Sub tsbEqualOrigin_Click(sender As Object, e As EventArgs) Handles tsbEqualOrigin.Click
        ' Needs a document and at least two selected nodes. After sorting with SortNodes, the
        ' first figure node supplies the origin; page nodes in the selection are ignored.
        If _Document Is Nothing Then Return
        Dim treeElementsSelectedNodes As TreeNode() = Me.treeElements.SelectedNodes
        If treeElementsSelectedNodes Is Nothing OrElse treeElementsSelectedNodes.Length < 2 Then Return
        Array.Sort(Of TreeNode)(treeElementsSelectedNodes, AddressOf Me.SortNodes)
        Dim figures As List(Of WPImage.FigureItem) = treeElementsSelectedNodes.OfType(Of FigureTreeNode)().Select(Function(n) n.Figure).ToList()
        For i As Integer = 1 To figures.Count - 1
            figures(i).Origin = figures(0).Origin
        Next
        _ShowFigureBounds(PrintPreview.SelectedFigure())
        PrintPreview.Invalidate()
        PrintPreview.Update()
    End Sub

    Private Sub tsbClone_Click(sender As Object, e As EventArgs) Handles tsbClone.Click
        If _Document Is Nothing Then Return
        Dim treeElementsSelectedNodes As TreeNode() = Me.treeElements.SelectedNodes
        Dim selectedNodes As TreeNode() = treeElementsSelectedNodes
        ' Sorted nodes are processed from last to first. A page node inserts a clone right after
        ' its page, plus a selector entry with the original's text and a leading "*". A figure
        ' node inserts a clone right after the original in its parent container, prefixed "*"
        ' (unnamed groups stay unnamed) and moved by 100 in X and Y. Nodes without a parent, or
        ' whose figure is no longer in it, are skipped.
        If selectedNodes Is Nothing OrElse treeElementsSelectedNodes.Length = 0 Then Return
        Array.Sort(Of TreeNode)(treeElementsSelectedNodes, AddressOf Me.SortNodes)
        Dim newFigure As WPImage.FigureItem = Nothing
        For i As Integer = treeElementsSelectedNodes.GetUpperBound(0) To 0 Step -1

            Dim pageNode As PageTreeNode = TryCast(treeElementsSelectedNodes(i), PageTreeNode)
            If pageNode IsNot Nothing Then
                Dim tmpNode As PageTreeNode = CType(treeElementsSelectedNodes(i), PageTreeNode)
                Dim pageIndex As Integer = Me._Pages.IndexOf(tmpNode.Page)
                Me._Pages.Insert(pageIndex + 1, tmpNode.Page.Clone)
                Me.tscPage.Items.Insert(pageIndex + 1, "*" & CStr(Me.tscPage.Items(pageIndex)))
                RefreshElementsItems()
            Else
                Dim parentNode As ContainerTreeNode = CType(treeElementsSelectedNodes(i).Parent, ContainerTreeNode)
                If parentNode IsNot Nothing Then
                    newFigure = CType(treeElementsSelectedNodes(i), FigureTreeNode).Figure
                    Dim figs As New List(Of WPImage.FigureItem)
                    figs.AddRange(parentNode.Figures)
                    Dim ind As Integer = figs.IndexOf(newFigure)
                    If ind > -1 Then
                        newFigure = newFigure.Clone
                        Dim group As WPImage.GroupFigure = TryCast(newFigure, WPImage.GroupFigure)
                        If group IsNot Nothing Then
                            If Not String.IsNullOrEmpty(newFigure.Name) Then
                                newFigure.SetName("*" & newFigure.Name)
                            End If
                        Else
                            newFigure.SetName("*" & newFigure.Name)
                        End If
                        newFigure.Origin = New PointF(newFigure.Origin.X + 100.0F, newFigure.Origin.Y + 100.0F)

                        figs.Insert(ind + 1, newFigure)
                        parentNode.Figures = figs.ToArray
                    End If
                End If
            End If
        Next
        ' The preview is reloaded from the current page, and the last clone made is selected: the
        ' clone of the first node in sorted order. When only pages were cloned, newFigure is
        ' Nothing.
        If _CurrentPage > -1 Then
            With PrintPreview
                Try
                    .BeginUpdate()
                    .Figures.Clear()
                    .Figures.AddRange(Me._Pages(Me._CurrentPage).Figures)
                    RefreshElementsItems()
                    .SelectFigure(newFigure, True)
                Finally
                    PrintPreview.EndUpdate(True)
                End Try
            End With
        End If
    End Sub

    Private Sub tsbRotateLeft_Click(sender As Object, e As EventArgs) Handles tsbRotateLeft.Click
        If _Document Is Nothing Then Return
        Dim treeElementsSelectedNodes As TreeNode() = Me.treeElements.SelectedNodes
        Dim selectedNodes As TreeNode() = treeElementsSelectedNodes
        If treeElementsSelectedNodes Is Nothing OrElse treeElementsSelectedNodes.Length = 0 Then Return
        Dim lastSelectedFigureDimensions As SizeF = PrintPreview.BaseFigure.Dimensions
        ' Selected figures are grouped only for the turn. The group rotates 90 degrees about its
        ' centre (OriginPosition MiddleCenter), and its origin is restored so the centre stays in
        ' place. The group's list is then cleared, and the group itself is never added to a page.
        If TryCast(treeElementsSelectedNodes(0), FigureTreeNode) IsNot Nothing Then
            Dim newGroupFigure As List(Of WPImage.FigureItem) = New List(Of WPImage.FigureItem)()
            For Each n As FigureTreeNode In selectedNodes
                newGroupFigure.Add(n.Figure)
            Next
            Dim newGroup As WPImage.GroupFigure = New WPImage.GroupFigure()
            Dim fi As List(Of WPImage.FigureItem) = newGroup.Figures
            fi.AddRange(newGroupFigure)
            Dim alignment As ContentAlignment = PrintPreview.OriginPosition
            newGroup.OriginPosition = ContentAlignment.MiddleCenter
            Dim pt As PointF = newGroup.Origin
            newGroup.Rotate(newGroup.Bounds.Size, 90)
            newGroup.Origin = pt
            newGroup.OriginPosition = alignment
            newGroup.Figures.Clear()
            _ShowFigureBounds(PrintPreview.SelectedFigure)
            PrintPreview.Invalidate()
            PrintPreview.Update()
        ElseIf TryCast(treeElementsSelectedNodes(0), PageTreeNode) IsNot Nothing Then
            Dim selected As Boolean = False
            For Each p As PageTreeNode In selectedNodes
                Dim figure As WPImage.Page = p.Page
                If _CurrentPage >= 0 Then
                    Dim currentFigure As WPImage.Page = _Pages(_CurrentPage)
                    If currentFigure Is p.Page Then
                        selected = True
                    End If
                End If
                Dim groupFigure As New WPImage.GroupFigure
                groupFigure.Figures.AddRange(figure.Figures)
                groupFigure.Rotate(figure.PageItem.Dimensions, 90)
                groupFigure.Figures.Clear()
                figure.PageItem.Rotate(figure.PageItem.Dimensions, 90)
            Next
            If selected Then
                Page = _CurrentPage + 1
                PrintPreview.ZoomFactor = -1.0
            End If
            _ShowFigureBounds(PrintPreview.SelectedFigure)
            PrintPreview.Invalidate()
            PrintPreview.Update()
        End If
    End Sub

#End Region

End Class
