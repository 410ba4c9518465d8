' Models the pages and printer documents of the WPImage control, and declares the delegates, enums
' and interfaces its figures share. A Page keeps a top-level figure array, and a private recursive
' walk flattens it into one list that also holds figures nested in FigureContainer objects. Server
' rewiring, cloning and memory release all work on that flat list. Clone deep-copies the figures,
' then points each cloned text client at the cloned server whose CloneFrom matches its current
' server. PrinterDoc converts every page's top-level figures between pixel and world units for a
' given resolution.
Imports Accord.Vision
Imports Accord.Imaging
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports System.Windows.Forms.VisualStyles
Imports System.Net.Mime.MediaTypeNames
Imports System.ComponentModel

Partial Public Class WPImage
    Inherits UserControl

    Partial Public Class Page
        ''' <summary>
        ''' Page.Clone calls Clone on this field without a check, so it must be set before a page is
        ''' cloned.
        ''' </summary>
        Public PageItem As BaseItem

        ''' <summary>
        ''' Touches only the top-level entries of Figures, not figures inside containers, and
        ''' expects Figures to be set.
        ''' </summary>
        Public Sub RestoreVisible()
            For fi As Integer = 0 To Figures.GetUpperBound(0)
                Figures(fi).Visible = True
            Next
        End Sub

        ''' <summary>
        ''' Reaches nested figures through GetAllFigures. A client's server is replaced only when it
        ''' is currently a frmPrint.DocumentServer; clients bound to any other server keep it. When
        ''' Figures is Nothing, nothing changes.
        ''' </summary>
        Public Sub SetDocumentServer(ByVal server As frmPrint.DocumentServer)
            If (Figures IsNot Nothing) Then
                Dim allFigures As List(Of FigureItem) = GetAllFigures(Figures)
                Dim client As FigureTextClient
                For fi As Integer = 0 To allFigures.Count - 1
                    client = TryCast(allFigures(fi), FigureTextClient)
                    If (client Is Nothing) Then
                        'nop
                    Else
                        If TypeOf client.TextServer Is frmPrint.DocumentServer Then
                            client.TextServer = server
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies figures first and fixes text links afterwards. The match uses reference identity:
        ''' if a client's server is S and a cloned server's CloneFrom returns S, the client is
        ''' relinked to that cloned server. The first match wins, and a client with no match keeps
        ''' its server.
        ''' </summary>
        Public Function Clone() As Page
            Dim ret As New Page
            ret.PageItem = DirectCast(PageItem.Clone(), BaseItem)
            ' An empty Figures array gives an upper bound of -1, so the copy is empty and both
            ' loops below run zero times.
            Dim clonedFigures(Figures.Length - 1) As FigureItem
            For fi As Integer = 0 To Figures.GetUpperBound(0)
                clonedFigures(fi) = Figures(fi).Clone()
            Next
            ' Flattening the cloned array lets clients and servers nested inside containers be
            ' relinked too. Each client is checked against the whole list.
            Dim allFigures As List(Of FigureItem) = GetAllFigures(clonedFigures)
            For ci As Integer = 0 To allFigures.Count - 1
                If TypeOf allFigures(ci) Is FigureTextClient Then
                    Dim client As FigureTextClient = DirectCast(allFigures(ci), FigureTextClient)
                    For si As Integer = 0 To allFigures.Count - 1
                        If TypeOf allFigures(si) Is FigureTextServer Then
                            Dim server As FigureTextServer = DirectCast(allFigures(si), FigureTextServer)
                            If client.TextServer Is server.CloneFrom() Then
                                client.TextServer = server
                                Exit For
                            End If
                        End If
                    Next
                    client = Nothing
                End If
            Next
            ' Runs as a separate pass after all matching, so no server loses its clone info while
            ' later clients may still be matched against it.
            For si As Integer = 0 To allFigures.Count - 1
                If TypeOf allFigures(si) Is FigureTextServer Then
                    DirectCast(allFigures(si), FigureTextServer).ClearCloneInfo()
                End If
            Next
            allFigures.Clear()
            ' Only the top-level array is stored; nested clones are reached through their
            ' containers.
            ret.Figures = clonedFigures
            Return ret
        End Function

        ''' <summary>
        ''' Returns an empty list for Nothing. Otherwise it concatenates each element's subtree in
        ''' array order.
        ''' </summary>
        Private Shared Function GetAllFigures(ByVal figureArray As FigureItem()) As List(Of FigureItem)
            Dim ret_val As New List(Of FigureItem)
            If (figureArray Is Nothing) Then
                'nop
            Else
                For figurei As Integer = 0 To figureArray.GetUpperBound(0)
                    ret_val.AddRange(GetAllFigures(figureArray(figurei)))
                Next
            End If
            GetAllFigures = ret_val
        End Function

        ''' <summary>
        ''' Lists the figure first, then its children, and recurses into child containers. For
        ''' example, container A holding B and container C, where C holds D, yields A, B, C, D.
        ''' </summary>
        Private Shared Function GetAllFigures(ByVal figure As FigureItem) As List(Of FigureItem)
            Dim ret_val As New List(Of FigureItem)
            If (figure Is Nothing) Then
                'nop
            Else
                ret_val.Add(figure)
                If TypeOf figure Is FigureContainer Then
                    Dim fc As FigureContainer = figure
                    For figures_i As Integer = 0 To fc.Figures.Count - 1
                        Dim figure_i As FigureItem = fc.Figures(figures_i)
                        If TypeOf figure_i Is FigureContainer Then
                            ret_val.AddRange(GetAllFigures(figure_i))
                        Else
                            ret_val.Add(figure_i)
                        End If
                    Next
                    fc = Nothing
                End If
            End If
            GetAllFigures = ret_val
        End Function

        ''' <summary>
        ''' Clears the memory of the underling Figure objects if they are PictureFigure and have set SaveImagesInMemory=False
        ''' </summary>
        Public Sub ClearMemory()
            ' When Figures is Nothing the flat list is empty, so only the collection below runs.
            Dim allFigures As List(Of FigureItem) = GetAllFigures(Figures)
            Dim pictureFigure As PictureFigure
            For fi As Integer = 0 To allFigures.Count - 1
                pictureFigure = TryCast(allFigures(fi), PictureFigure)
                If (pictureFigure Is Nothing) Then
                    'nop
                Else
                    pictureFigure.ClearMemory()
                End If
            Next
            ' Forces a full collection so the image memory released above is reclaimed now, not at
            ' the next automatic collection.
            GC.Collect()
        End Sub

    End Class

    ''' <summary>
    ''' Pages and PageNames start as empty arrays rather than Nothing, so GetUpperBound(0) returns
    ''' -1 and the conversion loops run zero times on a new document.
    ''' </summary>
    <Serializable()>
    Public Class PrinterDoc
        Public PrinterSettings As Drawing.Printing.PrinterSettings
        Public PageSettings As Drawing.Printing.PageSettings
        Public PageNames As String() = New String() {}
        Public Pages As Page() = New Page() {}
        ''' <summary>
        ''' Uses 300 by 300 dpi when PageSettings is missing. Otherwise it takes the printer's
        ''' reported resolution. If either axis reports below 1, it falls back to the DPI of a
        ''' measurement Graphics made from the same settings. Only each page's top-level figures
        ''' receive ConvertToWorld.
        ''' </summary>
        Public Sub ConvertToTwips()
            Dim dpiX As Double = 300
            Dim dpiY As Double = 300
            If (PageSettings IsNot Nothing) Then
                dpiX = PageSettings.PrinterResolution.X 'try to read the exact resolution of the connected printer
                dpiY = PageSettings.PrinterResolution.Y 'try to read the exact resolution of the connected printer
                If (dpiX < 1) OrElse (dpiY < 1) Then
                    ' The Using block disposes the measurement Graphics once both DPI values are
                    ' read.
                    Using graph As Drawing.Graphics = PageSettings.PrinterSettings.CreateMeasurementGraphics(PageSettings)
                        dpiX = graph.DpiX
                        dpiY = graph.DpiY
                    End Using
                End If
            End If
            For pi As Integer = 0 To Pages.GetUpperBound(0)
                Dim currentPage As Page = Pages(pi)
                ' A page with Nothing figures is skipped, but each entry in Pages must itself be
                ' set.
                If (currentPage.Figures IsNot Nothing) Then
                    Dim figures As FigureItem() = currentPage.Figures
                    For qi As Integer = 0 To figures.GetUpperBound(0)
                        figures(qi).ConvertToWorld(dpiX, dpiY)
                    Next
                End If
                currentPage = Nothing
            Next
        End Sub
        ''' <summary>
        ''' The counterpart of ConvertToTwips, with the resolution supplied by the caller and no
        ''' defaults. Only top-level figures are converted.
        ''' </summary>
        Public Sub ConvertToPixel(ByVal dpiX As Double, ByVal dpiY As Double)
            For pi As Integer = 0 To Pages.GetUpperBound(0)
                Dim currentPage As Page = Pages(pi)
                If (currentPage.Figures IsNot Nothing) Then
                    Dim figures As FigureItem() = currentPage.Figures
                    For qi As Integer = 0 To figures.GetUpperBound(0)
                        figures(qi).ConvertToPixel(dpiX, dpiY)
                    Next
                End If
                currentPage = Nothing
            Next
        End Sub
    End Class

    Private Delegate Sub SimpleCallback()
    Private Delegate Sub SimpleCallback2()

    Public Delegate Sub BaseItemChangedEventHandler(ByVal sender As Object, ByVal e As WPImageEventArgs)

    Public Enum ChangeFigureMode As Integer
        None = 0
        Resize = 1
        ResizeHorizontal = 2
        ResizeVertical = 3
        Move = 4
    End Enum

    ''' <summary>
    ''' Each member is a distinct power of two, so sources combine with Or; for example, User Or
    ''' MouseClick = 66. No member has the value zero.
    ''' </summary>
    <Flags()>
    Public Enum EventSource As Integer
        WPImage = 1
        User = 2
        RemoveFigure = 4
        SelectFigure = 8
        EndFrameWork = 16
        KeyDown = 32
        MouseClick = 64
        FigureDrawed = 128
    End Enum

    Public Delegate Sub FigureClickedEventHandler(ByVal sender As Object, ByVal figure As FigureItem, ByVal e As MouseEventArgs)

    ''' <summary>
    ''' Page.GetAllFigures descends through Figures, whose entries may be containers themselves, so
    ''' nesting can be any depth.
    ''' </summary>
    Public Interface FigureContainer
        ReadOnly Property Figures As List(Of FigureItem)
        ReadOnly Property Figure As FigureItem
        ''' <summary>
        ''' Clears the memory of the underlying Figure objects if they are PictureFigures and have set SaveImagesInMemory=False
        ''' </summary>
        Sub ClearMemory()
    End Interface

    Public Delegate Sub FigureDeSelectedEventHandler(ByVal sender As Object, ByVal figure As FigureItem, ByVal source As EventSource)
    Public Delegate Sub FigureDoubleClickedEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureDrawedEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureModifyEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureMoveEventHandler(ByVal sender As Object, ByVal figure As FigureItem, ByVal value As Boolean)
    Public Delegate Sub FigureOriginChangedEventHandler(ByVal sender As Object, ByVal origin As System.Drawing.ContentAlignment)
    Public Delegate Sub FigureReadyEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureResizeEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureScaledEventHandler(ByVal sender As Object, ByVal figure As FigureItem)
    Public Delegate Sub FigureSelectedEventHandler(ByVal sender As Object, ByVal figure As FigureItem, ByVal previousFigure As FigureItem, ByVal source As EventSource)

    ''' <summary>
    ''' Page.Clone and Page.SetDocumentServer both reassign TextServer, so implementers must accept
    ''' a new server after construction.
    ''' </summary>
    Public Interface FigureTextClient
        ''' <summary>
        ''' Pure pointer to a TextServer object 
        ''' </summary>
        ''' <remarks>should never return nothing but access will not ensured in this case</remarks>
        Property TextServer As FigureTextServer
        Sub ClearMemory()
    End Interface

    ''' <summary>
    ''' Page.Clone needs CloneFrom on a cloned server to return, by reference, the server its
    ''' clients pointed to before cloning. ClearCloneInfo is called only after all clients have been
    ''' relinked.
    ''' </summary>
    Public Interface FigureTextServer
        ''' <summary>
        ''' Returns for the given TextFigure text the formatted text.
        ''' </summary>
        ''' <param name="text">The definition of the visible TextFigure object</param>
        ''' <returns>If the server does not act as an intermediary than it should return the same text as the text parameter, otherwise the text which should be displayed on the document</returns>
        Function FormattedText(ByVal text As String) As String
        ''' <summary>internal Name, may not unique for all instances, but it should recognize instances in the same code </summary>
        ReadOnly Property Name As String
        ''' <summary>
        ''' Readonly case-insensitive. Should return 'Text', 'Field' or 'Script'
        ''' </summary>
        ReadOnly Property Type As String
        ''' <summary>
        ''' Clones the current object. The cloned object does not have to be the same as the source object
        ''' </summary>
        Function CloneFrom() As FigureTextServer
        Sub ClearCloneInfo()
        Function CreationTime() As Date
        ''' <summary>
        ''' Clears the memory of the underlying object.
        ''' </summary>
        Sub ClearMemory()
    End Interface

    ''' <summary>
    ''' The members are powers of two with None as zero, so modes such as Fit Or Crop can be
    ''' combined and tested bit by bit.
    ''' </summary>
    <Flags()>
    Public Enum FrameFlags As Integer
        None = 0
        Fit = 1
        Fill = 2
        Crop = 4
        Scale = 8
    End Enum

    Public Delegate Sub ImageChangedEventHandler(ByVal sender As Object, ByVal e As WPImageEventArgs)

    ''' <summary>
    ''' Pairs a number with its unit, so a length carries its own scale.
    ''' </summary>
    Public Structure Measure
        Public Value As Double
        Public Unit As Unit
    End Structure

    Public Enum MouseActionType As Integer
        None = 0
        Move = 1
        FrameDraw = 2
        FrameResize = 3
    End Enum

    Public Delegate Sub MousePositionAtPictureEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Enum Unit As Integer
        Pixel = 0
        mm = 1
        cm = 2
        dm = 3
        m = 4
        inch = 5
        inchDivide100 = 6
        inchDivide1000 = 7
        pt = 8
        Twips = 9
    End Enum

    Public Enum ZOrder As Integer
        None = 0
        Top = 1
        Up = 2
        Down = 3
        Bottom = 4
    End Enum

    Public Delegate Sub ZoomFactorChangedEventHandler(ByVal sender As Object, ByVal e As WPImageEventArgs)
End Class
