Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports WPCheckTreeView
Imports RenraRia.Dialog.Routinen.Controls.Hack
Imports RenraRia.Picture

Partial Public Class frmPrint
    Inherits Form

    ''' <summary>
    ''' The values are distinct bits, so they can be combined with Or and tested with And.
    ''' PrintPicture sets AutoSize by default, and its Print only draws when that bit is present.
    ''' </summary>
    <Flags>
    Public Enum PrintFlags
        AutoSize = 1
        Scale = 2
    End Enum

    ''' <summary>
    ''' Selects which rectangle _ShowFigureBounds reports. Origin reads Origin and Dimensions,
    ''' Bounds reads OriginOfBounds and Bounds.Size, and Client reads ClientOrigin and
    ''' ClientRectangle.Size.
    ''' </summary>
    Public Enum BoundType
        Client
        Origin
        Bounds
    End Enum

    Partial Public Class DocumentServer
        Implements WPImage.FigureTextServer

        ''' <summary>
        ''' Splitting on '%' puts literal text at even indices and the tokens enclosed by percent
        ''' pairs at odd indices. For example, "a%x%b" gives {"a","x","b"}, and only "x" at index 1
        ''' is replaced. Tokens are compared in lower case. Any token that matches no case is
        ''' replaced with the Case Else value. Text without a '%' gives a single part, so the loop
        ''' body never runs and the text is rejoined unchanged.
        ''' </summary>
        Public Function FormattedText(text As String) As String Implements WPImage.FigureTextServer.FormattedText
            If String.IsNullOrEmpty(text) Then Return qi.gdo("")
            Dim parts() As String = text.Split("%"c)
            ' Document._Printing chooses where the current page number comes from: the print
            ' counter while printing, or the page shown in the preview otherwise.
            Dim printing As Boolean = Document._Printing
            If printing Then
                ' Starting at 1 and stepping by 2 visits only the token positions. With an odd
                ' number of '%' characters, the text after the last one is still treated as a
                ' token.
                For i As Integer = 1 To parts.GetUpperBound(0) Step 2
                    Select Case parts(i).ToLower()
                        Case qi.gdo("")
                            parts(i) = qi.gdo("$")
                        Case qi.gdo("+")
                            parts(i) = qi.gdo("")
                        Case qi.gdo("tŢɥͤ")
                            ' During printing the zero-based print counter is shifted by one, so
                            ' _PrintPage 0 is shown as "1". The preview branch uses Document.Page
                            ' without any offset.
                            parts(i) = (Document._PrintPage + 1).ToString()
                        Case qi.gdo("uťɤͧѲ")
                            parts(i) = Document._Pages.Count.ToString()
                        Case qi.gdo("")
                            parts(i) = Document._Document.DocumentName
                        Case Else
                            parts(i) = qi.gdo("")
                    End Select
                Next
            Else
                For i As Integer = 1 To parts.GetUpperBound(0) Step 2
                    Select Case parts(i).ToLower()
                        Case qi.gdo("")
                            parts(i) = qi.gdo("$")
                        Case qi.gdo("+")
                            parts(i) = qi.gdo("")
                        Case qi.gdo("tŢɥͤ")
                            parts(i) = Document.Page.ToString()
                        Case qi.gdo("uťɤͧѲ")
                            parts(i) = Document._Pages.Count.ToString()
                        Case qi.gdo("")
                            parts(i) = Document._Document.DocumentName
                        Case Else
                            parts(i) = qi.gdo("")
                    End Select
                Next
            End If
            ' The parts are reassembled in their original order. The percent separators are not
            ' restored, because the substituted values take the place of the tokens.
            Return String.Join(qi.gdo(""), parts)
        End Function

        Public ReadOnly Property Name As String Implements WPImage.FigureTextServer.Name
            Get
                Return Document._Document.DocumentName
            End Get
        End Property
        ''' <summary>
        ''' Reads the entry at index 86, which is the last position of an 87-element resource array.
        ''' </summary>
        Public ReadOnly Property Type As String Implements WPImage.FigureTextServer.Type
            Get
                Return _Resources(86)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Tree node that mirrors one figure. For container figures it builds the whole subtree of
    ''' child nodes recursively when it is constructed. Figure gives back the wrapped item, and
    ''' ContainerTreeNode lets page nodes and figure nodes be rebuilt the same way.
    ''' </summary>
    Public Class FigureTreeNode
        Inherits WPTreeNodeCheckEx
        Implements ContainerTreeNode

        Protected _FigureItem As WPImage.FigureItem
        Protected _IsContainer As Boolean = False

        ''' <summary>
        ''' Select Case True returns at the first matching type test, so the order of the cases
        ''' decides the icon when a figure matches more than one type. Any other figure type gets
        ''' -1.
        ''' </summary>
        Private Shared Function GetImageIndex(item As WPImage.FigureItem) As Integer
            Select Case True
                Case TypeOf item Is WPImage.PictureFigure
                    Return 6
                Case TypeOf item Is WPImage.RectangleFigure
                    Return 7
                Case TypeOf item Is WPImage.TextFigure
                    Return 8
                Case TypeOf item Is WPImage.GroupFigure
                    Return 9
                Case Else
                    Return -1
            End Select
        End Function 'GetImageIndex

        ''' <summary>
        ''' Each child figure becomes a nested FigureTreeNode, and that constructor recurses in
        ''' turn. The result is a tree whose depth follows the container nesting. Non-container
        ''' items keep _IsContainer False, so Figures and Update do nothing for them.
        ''' </summary>
        Public Sub New(item As WPImage.FigureItem)
            MyBase.New(item.Name, GetImageIndex(item))
            Name = item.Name
            _FigureItem = item
            Dim container As WPImage.FigureContainer = TryCast(item, WPImage.FigureContainer)
            If container IsNot Nothing Then
                If String.IsNullOrEmpty(item.Name) Then
                    ' An unnamed container is labelled with resource 0, a separator, its child
                    ' count and resource 1. For example, a container with 3 children gets the
                    ' count "3" placed between the two resource texts.
                    Text = String.Concat(_Resources(0), qi.gdo("8ġ"), container.Figures.Count.ToString(), qi.gdo("!"), _Resources(1))
                End If
                _IsContainer = True
                Dim items As List(Of WPImage.FigureItem) = container.Figures
                If items IsNot Nothing Then
                    ' Children are added from the last index down to 0, so the last figure in the
                    ' list appears as the first node.
                    For i As Integer = items.Count - 1 To 0 Step -1
                        Nodes.Add(New FigureTreeNode(items(i)))
                    Next
                End If
                container = Nothing
            End If
        End Sub

        Public ReadOnly Property Figure As WPImage.FigureItem
            Get
                Return _FigureItem
            End Get
        End Property

        ''' <summary>
        ''' Keeps three things in step: the node key (Name), the figure's own name and the visible
        ''' label. Changing only one of them would make lookups by name and the displayed text
        ''' disagree.
        ''' </summary>
        Public Sub Rename(newName As String)
            Name = newName
            _FigureItem.SetName(newName)
            Text = newName
        End Sub

        ''' <summary>
        ''' The getter returns a new array built from the container's list, so changing that array
        ''' does not change the container. For a figure that is not a container it returns Nothing.
        ''' </summary>
        Public Property Figures As WPImage.FigureItem() Implements ContainerTreeNode.Figures
            Get
                If Not _IsContainer Then Return Nothing
                Dim container As WPImage.FigureContainer = DirectCast(_FigureItem, WPImage.FigureContainer)
                Return container.Figures.ToArray()
            End Get
            Set(value As WPImage.FigureItem())
                ' BeginUpdate and EndUpdate are paired through Finally, so the tree is unlocked
                ' even after an early Return or an exception. Exceptions are caught and discarded.
                Try
                    If Not _IsContainer Then Return
                    If TreeView IsNot Nothing Then
                        TreeView.BeginUpdate()
                    End If
                    Nodes.Clear()
                    If String.IsNullOrEmpty(_FigureItem.Name) Then
                        Text = String.Concat(_Resources(0), qi.gdo("8ġ"), value.Length.ToString(), qi.gdo("!"), _Resources(1))
                    End If
                    Dim container As WPImage.FigureContainer = DirectCast(_FigureItem, WPImage.FigureContainer)
                    ' The container's list is cleared before the new items are added, so the value
                    ' replaces the children rather than being appended. A Nothing value leaves the
                    ' container empty.
                    container.Figures.Clear()
                    If value Is Nothing Then Return
                    container.Figures.AddRange(value)
                    ' Reverse order matches the constructor, so the nodes rebuilt here stay in the
                    ' same order as the nodes first created for the tree.
                    For i As Integer = value.GetUpperBound(0) To 0 Step -1
                        Nodes.Add(New FigureTreeNode(value(i)))
                    Next
                    container = Nothing
                Catch ex As Exception
                Finally
                    If TreeView IsNot Nothing Then
                        TreeView.EndUpdate()
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the child nodes and the unnamed-container label from the container's current
        ''' list. It is used after figures have been changed outside the tree. Like the setter, it
        ''' locks the tree for the duration and discards exceptions.
        ''' </summary>
        Public Sub Update() Implements ContainerTreeNode.Update
            Try
                If Not _IsContainer Then Return
                If TreeView IsNot Nothing Then
                    TreeView.BeginUpdate()
                End If
                Nodes.Clear()
                Dim container As WPImage.FigureContainer = DirectCast(_FigureItem, WPImage.FigureContainer)
                If String.IsNullOrEmpty(_FigureItem.Name) Then
                    Text = String.Concat(_Resources(0), qi.gdo("8ġ"), container.Figures.Count.ToString(), qi.gdo("!"), _Resources(1))
                End If
                Dim items As List(Of WPImage.FigureItem) = container.Figures
                If items Is Nothing Then Return
                For i As Integer = container.Figures.Count - 1 To 0 Step -1
                    Nodes.Add(New FigureTreeNode(container.Figures(i)))
                Next
                container = Nothing
            Catch ex As Exception
            Finally
                If TreeView IsNot Nothing Then
                    TreeView.EndUpdate()
                End If
            End Try
        End Sub
        Public ReadOnly Property Node As TreeNode Implements ContainerTreeNode.Node
            Get
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Root tree node for one page, shown with image index 5. Its children are FigureTreeNodes for
    ''' the page's top-level figures, and each of those expands its own containers.
    ''' </summary>
    Public Class PageTreeNode
        Inherits WPTreeNodeCheckEx
        Implements ContainerTreeNode

        Protected _Page As WPImage.Page

        Public Sub New(pageName As String, source As WPImage.Page)
            ' The label is resource 2, a separator and the page name. Rename rebuilds the label in
            ' the same format.
            MyBase.New(String.Concat(_Resources(2), qi.gdo("8ġ"), pageName), 5)
            _Page = source
            Name = pageName
            Dim target As WPImage.Page = _Page
            ' A page passed as Nothing gets no children and is not expanded. Expand is only called
            ' once child nodes exist.
            If target IsNot Nothing Then
                For i As Integer = target.Figures.GetUpperBound(0) To 0 Step -1
                    Nodes.Add(New FigureTreeNode(target.Figures(i)))
                Next
                target = Nothing
                MyBase.Expand()
            End If
        End Sub

        Public Sub Rename(newName As String)
            Name = newName
            Text = _Resources(2) & qi.gdo("8ġ") & newName
        End Sub

        Public ReadOnly Property Page As WPImage.Page
            Get
                Return _Page
            End Get
        End Property

        ''' <summary>
        ''' The getter returns the page's own array, so callers see the same array the page holds.
        ''' The setter assigns the array to the page first and then rebuilds the nodes in reverse
        ''' order, as the constructor does.
        ''' </summary>
        Public Property Figures As WPImage.FigureItem() Implements ContainerTreeNode.Figures
            Get
                Return _Page.Figures
            End Get
            Set(value As WPImage.FigureItem())
                Try
                    If TreeView IsNot Nothing Then
                        TreeView.BeginUpdate()
                    End If
                    Nodes.Clear()
                    _Page.Figures = value
                    For i As Integer = value.GetUpperBound(0) To 0 Step -1
                        Nodes.Add(New FigureTreeNode(value(i)))
                    Next
                Catch ex As Exception
                Finally
                    If TreeView IsNot Nothing Then
                        TreeView.EndUpdate()
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the child nodes from _Page.Figures. The form calls this after it writes the
        ''' current preview figures back into the page.
        ''' </summary>
        Public Sub Update() Implements ContainerTreeNode.Update
            Try
                If TreeView IsNot Nothing Then
                    TreeView.BeginUpdate()
                End If
                Nodes.Clear()
                Dim target As WPImage.Page = _Page
                For i As Integer = target.Figures.GetUpperBound(0) To 0 Step -1
                    Nodes.Add(New FigureTreeNode(target.Figures(i)))
                Next
                target = Nothing
            Catch ex As Exception
            Finally
                If TreeView IsNot Nothing Then
                    TreeView.EndUpdate()
                End If
            End Try
        End Sub
        Public ReadOnly Property Node As TreeNode Implements ContainerTreeNode.Node
            Get
                Return Me
            End Get
        End Property
    End Class

    Partial Public MustInherit Class PrintElement

        ''' <summary>
        ''' PrintWindow is held in millimetres. PrintPicture fills its size using the 25.4 or 10
        ''' factors, Print draws with PageUnit set to Millimeter, and PrintWindowToPixel divides by
        ''' 25.4 to get inches.
        ''' </summary>
        Public PrintWindow As RectangleF
        Public Origin As System.Drawing.PointF
        Public Scale As Double

        Private _Flags As PrintFlags
        Public Property Flags As PrintFlags
            Get
                Return _Flags
            End Get
            Set(value As PrintFlags)
                _Flags = value
            End Set
        End Property

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Set by the derived class's constructor. When it is still Nothing, PrintWindowToPixel
        ''' returns the millimetre rectangle truncated to integers instead of converting it.
        ''' </summary>
        Protected _Document As PrintDocument = Nothing

        Public MustOverride Sub Print(e As PrintPageEventArgs)

        ''' <summary>
        ''' Auflösung des Druckers (Punkte je Zoll).
        ''' </summary>
        Protected Function GetPrinterDpi() As PointF
            ' A resolution is accepted only when both axes are positive. Anything else falls back
            ' to 300 dots per inch on both axes.
            With _Document.DefaultPageSettings.PrinterResolution
                If .X > 0 AndAlso .Y > 0 Then Return New PointF(.X, .Y)
            End With
            Return New PointF(300.0F, 300.0F)
        End Function

        ''' <summary>
        ''' Each value is converted from millimetres to inches and then multiplied by the printer
        ''' dpi. For example, a width of 210 mm at 300 dpi gives 210 / 25.4 * 300 = 2480.3, and CInt
        ''' rounds that to 2480 pixels.
        ''' </summary>
        Public Function PrintWindowToPixel() As Rectangle
            If _Document Is Nothing Then Return Rectangle.Truncate(PrintWindow)
            Dim pixels As New Rectangle
            Dim resolution As PointF = GetPrinterDpi()
            With PrintWindow
                pixels.X = CInt(.X / 25.4 * resolution.X)
                pixels.Y = CInt(.Y / 25.4 * resolution.Y)
                pixels.Width = CInt(.Width / 25.4 * resolution.X)
                pixels.Height = CInt(.Height / 25.4 * resolution.Y)
                Return pixels
            End With
        End Function

    End Class

    ''' <summary>
    ''' Prints one picture scaled to fit inside PrintWindow. The constructor takes the bitmap and
    ''' works out the picture's physical size in millimetres from its resolution.
    ''' </summary>
    Public Class PrintPicture
        Inherits PrintElement

        Protected _Picture As Picture
        Protected _Bitmap As Bitmap

        Public Sub New(document As PrintDocument, picture As Picture)
            _Picture = picture
            Dim state As UInteger = 0
            _Bitmap = picture.Bitmap(state)
            _Document = document
            Dim resolution As DPI = picture.DPI
            ' If the picture has no DPI object, the null-propagated unit matches none of the cases
            ' and the code falls to Case Else, which assumes 300 dpi. With dots per centimetre,
            ' 1000 px at 40 gives 25 cm, which is 250 mm. With the inch-based branches, 3000 px at
            ' 300 gives 10 inches, which is 254 mm.
            Select Case resolution?.Unit
                Case DPIUnit.DPCM
                    PrintWindow.Size = New SizeF(picture.Width() / resolution.XResolution.ToDouble() * 10.0, picture.Height() / resolution.YResolution.ToDouble() * 10.0)
                Case DPIUnit.DPI
                    PrintWindow.Size = New SizeF(picture.Width() / resolution.XResolution.ToDouble() * 25.4, picture.Height() / resolution.YResolution.ToDouble() * 25.4)
                Case DPIUnit.Unit
                    PrintWindow.Size = New SizeF(picture.Width() / resolution.XResolution.ToDouble() * 25.4, picture.Height() / resolution.YResolution.ToDouble() * 25.4)
                Case DPIUnit.Unknown
                    PrintWindow.Size = New SizeF(picture.Width() / resolution.XResolution.ToDouble() * 25.4, picture.Height() / resolution.YResolution.ToDouble() * 25.4)
                Case Else
                    PrintWindow.Size = New SizeF(picture.Width() / 300.0 * 25.4, picture.Height() / 300.0 * 25.4)
            End Select
            Flags = PrintFlags.AutoSize
        End Sub

        ''' <summary>
        ''' Drawing only happens when AutoSize is set. The bitmap is fitted inside PrintWindow with
        ''' its aspect ratio kept and centred on the shorter axis. For example, a 4000×3000 image
        ''' (ratio 1.333) in a 200×100 mm window (ratio 2) gets a width of 133.3 mm, shifted right
        ''' by 33.3 mm.
        ''' </summary>
        Public Overrides Sub Print(e As PrintPageEventArgs)
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            e.Graphics.CompositingQuality = CompositingQuality.HighQuality
            e.Graphics.PageUnit = GraphicsUnit.Millimeter
            If (Flags And PrintFlags.AutoSize) <> 0 Then
                Dim imageRatio As Double = _Bitmap.Width / _Bitmap.Height
                Dim bounds As RectangleF = PrintWindow
                Dim windowRatio As Double = bounds.Width / bounds.Height
                ' The ratios are compared after rounding to three decimals, so tiny floating-point
                ' differences do not trigger a resize that would have no visible effect.
                If System.Math.Round(imageRatio, 3) <> System.Math.Round(windowRatio, 3) Then
                    If imageRatio > windowRatio Then
                        Dim windowWidth As Double = bounds.Width
                        Dim newHeight As Single = CSng(windowWidth / imageRatio)
                        bounds.Y += (bounds.Height - newHeight) / 2.0F
                        bounds.Height = newHeight
                    Else
                        Dim windowHeight As Double = bounds.Height
                        Dim newWidth As Single = CSng(windowHeight * imageRatio)
                        bounds.X += (bounds.Width - newWidth) / 2.0F
                        bounds.Width = newWidth
                    End If
                End If
                e.Graphics.DrawImage(_Bitmap, bounds)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Preview controller that renders each page into its own bitmap at printer resolution instead
    ''' of a metafile. It hands each finished bitmap to subscribers through PageReady.
    ''' </summary>
    Public Class WPPrintController
        Inherits PreviewPrintController

        Private _PageNr As Integer = 0

        Private _Image As Bitmap

        Public Event PageReady(Sender As WPPrintController, Document As PrintDocument, Image As Image)

        ''' <summary>
        ''' Reads a member of the PreviewPrintController base through FullObjectWork, casts it to
        ''' IList and clears it. It also resets the page counter, so pages from an earlier run are
        ''' not kept.
        ''' </summary>
        Public Overrides Sub OnStartPrint(document As PrintDocument, e As PrintEventArgs)
            Dim worker As New FullObjectWork(Me)
            Dim pages As IList = CType(worker(qi.gdo("hŪɱ͵"), GetType(PreviewPrintController)), IList)
            pages.Clear()
            _PageNr = 0
            MyBase.OnStartPrint(document, e)
        End Sub

        Public Overrides Sub OnEndPrint(document As PrintDocument, e As PrintEventArgs)
            MyBase.OnEndPrint(document, e)
            Dim pageInfos As PreviewPageInfo() = GetPreviewPageInfo()
        End Sub

        ''' <summary>
        ''' Paper sizes and margins are in hundredths of an inch. Multiplying by dpi/100 therefore
        ''' gives pixels: Letter (850×1100) at 300 dpi becomes a 2550×3300 bitmap. In landscape the
        ''' width and height are swapped before the margins are subtracted to get the client
        ''' rectangle.
        ''' </summary>
        Public Overrides Function OnStartPage(document As PrintDocument, e As PrintPageEventArgs) As Graphics
            _PageNr += 1
            Dim bounds As New Rectangle(0, 0, document.DefaultPageSettings.PaperSize.Width, document.DefaultPageSettings.PaperSize.Height)
            If document.DefaultPageSettings.Landscape Then
                bounds = New Rectangle(0, 0, document.DefaultPageSettings.PaperSize.Height, document.DefaultPageSettings.PaperSize.Width)
            End If
            Dim clientBounds As Rectangle = bounds
            Dim pageMargins As Margins = document.DefaultPageSettings.Margins
            clientBounds.X += pageMargins.Left
            clientBounds.Y += pageMargins.Top
            clientBounds.Width -= pageMargins.Left + pageMargins.Right
            clientBounds.Height -= pageMargins.Top + pageMargins.Bottom
            pageMargins = Nothing
            Dim format As PixelFormat
            ' Both branches choose 24-bit RGB, so the printer's colour support does not change the
            ' bitmap format.
            Select Case document.PrinterSettings.SupportsColor
                Case True
                    format = PixelFormat.Format24bppRgb
                Case Else
                    format = PixelFormat.Format24bppRgb
            End Select
            Dim width As Integer = bounds.Width
            Dim height As Integer = bounds.Height
            Dim res As PointF = PrinterResolutionToDpi(document)
            _Image = New Bitmap(CInt(width * (res.X / 100.0F)), CInt(height * (res.Y / 100.0F)), format)
            _Image.SetResolution(res.X, res.Y)
            Dim g As Graphics = Graphics.FromImage(_Image)
            ' The bitmap is cleared to white first, because a new bitmap's pixels otherwise start
            ' out transparent black.
            g.Clear(Color.White)
            ' The base class is notified with event arguments that wrap the bitmap's Graphics. Its
            ' return value is discarded, and the bitmap Graphics is returned instead, so the
            ' PrintPage handlers draw into the bitmap.
            MyBase.OnStartPage(document, New PrintPageEventArgs(g, clientBounds, bounds, New PageSettings(document.PrinterSettings)))
            ' Millimetre units are set after the base call, so page handlers such as
            ' PrintPicture.Print work in the same units as PrintWindow.
            g.PageUnit = GraphicsUnit.Millimeter
            Return g
        End Function

        ''' <summary>
        ''' Unlike GetPrinterDpi, this accepts zero and only falls back for negative values. The
        ''' fallback is the dpi of a measurement Graphics created for the document's page settings,
        ''' and that Graphics is disposed by Using.
        ''' </summary>
        Private Function PrinterResolutionToDpi(document As PrintDocument) As System.Drawing.PointF
            Dim resolution As PrinterResolution = document.DefaultPageSettings.PrinterResolution
            Dim result As New System.Drawing.PointF(CSng(resolution.X), CSng(resolution.Y))
            If result.X >= 0.0F AndAlso result.Y >= 0.0F Then Return result
            Using measure As Graphics = document.PrinterSettings.CreateMeasurementGraphics(document.DefaultPageSettings)
                Return New System.Drawing.PointF(measure.DpiX, measure.DpiY)
            End Using
        End Function

        ''' <summary>
        ''' The page Graphics is disposed before PageReady is raised, so drawing is finished when
        ''' subscribers get the bitmap. Each page gets a new bitmap in OnStartPage, so subscribers
        ''' can keep the image they receive.
        ''' </summary>
        Public Overrides Sub OnEndPage(document As PrintDocument, e As PrintPageEventArgs)
            MyBase.OnEndPage(document, e)
            e.Graphics.Dispose()
            RaiseEvent PageReady(Me, document, _Image)
        End Sub

    End Class
    ''' <summary>
    ''' Common shape of PageTreeNode and FigureTreeNode, so form code can replace or rebuild the
    ''' children of either kind of node without knowing which it is.
    ''' </summary>
    Public Interface ContainerTreeNode
        Property Figures As WPImage.FigureItem()
        Sub Update()
        ReadOnly Property Node As TreeNode
    End Interface

    Private Delegate Sub Offset(value As Boolean)

End Class
