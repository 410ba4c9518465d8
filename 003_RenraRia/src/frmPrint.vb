' Defines the print dialog form: its controls, its page list and current-page index, the
' print-range and printing flags, and two 100 ms timers. Every millimetre, inch and micrometre
' conversion to page pixels goes through GetDPI. GetDPI prefers the resolution of the preview's
' base figure, then the printer's resolution, then a fixed 300 DPI, so results change once a page
' is shown. ResManager maps fixed keys to the file names and template suffixes of the dialog's
' settings. The margin and borderless frames are recognised only by comparing a rectangle's pen
' colour with the paper's margin colours.
Imports PD = System.Drawing.Printing
Imports System.ComponentModel
Imports System.Text
Imports RenraRia
Imports RenraRia.Computer
Imports RenraRia.Localization
Imports RenraRia.Initialization
Imports RenraRia.FileFunctions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Controls"
    ''' <summary>
    ''' Container of the designer components; Dispose releases it together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tscPage As ToolStripWPComboBox
    Friend WithEvents tsbNextPage As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPageAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPageDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssPrint1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbPrintLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents tssPrint3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbPrintGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents tableRectangle As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labForeColor As System.Windows.Forms.Label
    Friend WithEvents labFillColor As System.Windows.Forms.Label
    Friend WithEvents tablePicture As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbForeColor As WPColorComboBox
    Friend WithEvents cmbBackColor As WPColorComboBox
    Friend WithEvents tssPrint4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbDrawRectangle As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbRectangleFrameType As WPComboBox
    Friend WithEvents labRectanlgeThickness As System.Windows.Forms.Label
    Friend WithEvents numRectanlgeThickness As System.Windows.Forms.NumericUpDown
    Friend WithEvents labRectangleFrameType As System.Windows.Forms.Label
    Friend WithEvents tableCoordinates As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbUnit As WPComboBox
    Friend WithEvents cmbFormat As WPComboBox
    Friend WithEvents labFormat As System.Windows.Forms.Label
    Friend WithEvents labVerlauf As System.Windows.Forms.Label
    Friend WithEvents cmbGradientType As WPComboBox
    Friend WithEvents labSchraffur As System.Windows.Forms.Label
    Friend WithEvents cmbHatchType As WPComboBox
    Friend WithEvents labBackColor As System.Windows.Forms.Label
    Friend WithEvents cmbFillColor As WPColorComboBox
    Friend WithEvents chkReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnFigureEdit As ColorButton
    Friend WithEvents tsbDrawText As System.Windows.Forms.ToolStripButton
    Friend WithEvents labPictureRotate As System.Windows.Forms.Label
    Friend WithEvents trkRotate As System.Windows.Forms.TrackBar
    Friend WithEvents chkRectangleTemplate As System.Windows.Forms.CheckBox
    Friend WithEvents btnPictureDelete As ColorButton
    Friend WithEvents treeElements As WPCheckTreeView
    Friend WithEvents splitData As WPSplitContainer
    Friend WithEvents tableBasic As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labPosX As System.Windows.Forms.Label
    Friend WithEvents numPosX As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnFigureDn As ColorButton
    Friend WithEvents imgElements As System.Windows.Forms.ImageList
    Friend WithEvents btnTextBold As ColorButton
    Friend WithEvents btnTextItalic As ColorButton
    Friend WithEvents btnTextUnderline As ColorButton
    Friend WithEvents tsbClone As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDrawPicture As System.Windows.Forms.ToolStripButton
    Friend WithEvents staPrinter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbRotateLeft As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbRotateRight As System.Windows.Forms.ToolStripButton
    Friend WithEvents labRectangleAngle As System.Windows.Forms.Label
    Friend WithEvents trkRectangleRotate As System.Windows.Forms.TrackBar
    Friend WithEvents tsbAssistance As System.Windows.Forms.ToolStripButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents staProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tssbCompatibleText As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsbTemplateSave As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tsmSaveTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmDefaultTemplateSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents grpGroup As WPGroupControl
    Friend WithEvents tableGroup As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labPerform As System.Windows.Forms.Label
    Friend WithEvents cmbPrimaryElement As WPComboBox
    Friend WithEvents chkPrintByEmptyElement As System.Windows.Forms.CheckBox
#End Region
    '##########################################################################
#Region "Declarations"
    Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Pages of the document shown in the dialog.
    ''' </summary>
    Protected _Pages As New List(Of WPImage.Page)
    Protected _WinInit As InitClasses
    Protected _DefaultPrintController As PD.PrintController
    Public ToolStripManager As New MyToolStripManager
    ''' <summary>
    ''' Starts at -1, which is not a valid index into _Pages, before any page is chosen.
    ''' </summary>
    Protected _CurrentPage As Integer = -1
    Protected _BoundType As BoundType = BoundType.Origin
    ''' <summary>
    ''' Created during field initialisation with Document set to this form, so the server is bound
    ''' to this instance from construction on.
    ''' </summary>
    Protected WithEvents DocumentTextServer As New DocumentServer With {.Document = Me}
    Private _PageLabelEdit As Boolean = False
    Private _PageLabelNode As TreeNode
#End Region

    ''' <summary>
    ''' Namen und Dateinamen des Druckdialogs (Dateien der Einstellungen, Abschnitt, Vorlagen).
    ''' </summary>
    Private NotInheritable Class ResManager
        ''' <summary>
        ''' Any name not listed returns an empty string, so a mistyped key gives "" instead of an
        ''' error.
        ''' </summary>
        Public Shared Function RStr(ByVal Name As String, Optional ByVal Index As Integer = 0) As String
            Select Case Name
                ' With Index 1 the separator is empty, and with any other index it is " - ".
                Case "CaptionDocument" : Return If(Index = 1, "", " - ")
                ' Relative paths with a backslash separator; callers join them with a base
                ' directory.
                Case "prVal_1" : Return "Preview\PrintPreview.prop"
                Case "prVal_2" : Return "Preview\PrintDocument.prop"
                Case "prVal_3" : Return "Print"
                Case "prVal_12" : Return ".tmpl"
                ' The search pattern for template files, while prVal_12 gives the bare extension
                ' for appending to a file name.
                Case "prVal_13" : Return "*.tmpl"
                Case "prVal_32" : Return "..."
            End Select
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Auflösung der angezeigten Seite in Punkten je Zoll; ohne Seite die des Druckers.
    ''' </summary>
    Private Function GetDPI() As PointF
        ' Example: a page at 600 DPI yields (600, 600) whatever the printer reports.
        Dim Paper As WPImage.BaseItem = PrintPreview.BaseFigure
        ' Only the horizontal resolution is tested for a positive value; the vertical one is taken
        ' as it stands.
        If Paper IsNot Nothing AndAlso Paper.HorizontalResolution > 0 Then Return New PointF(CSng(Paper.HorizontalResolution), CSng(Paper.VerticalResolution))
        If _Document IsNot Nothing Then
            With _Document.DefaultPageSettings.PrinterResolution
                ' Both printer values must be positive, otherwise the fixed default is used.
                If .X > 0 AndAlso .Y > 0 Then Return New PointF(.X, .Y)
            End With
        End If
        ' Fallback when neither a page nor usable printer settings exist.
        Return New PointF(300.0F, 300.0F)
    End Function

    ' Umrechnungen zwischen Millimeter, Zoll, Punkt (1/72 Zoll) und Bildpunkten der Seite.
    Private Function CalcMmToPixel(ByVal Value As PointF) As PointF
        ' Example at 300 DPI: 25.4 mm gives 300 px, and 10 mm gives 10 / 25.4 * 300 ≈ 118.1 px on
        ' each axis.
        Dim DPI As PointF = GetDPI()
        Return New PointF(CSng(Value.X / 25.4 * DPI.X), CSng(Value.Y / 25.4 * DPI.Y))
    End Function
    Private Function CalcMmToPixel(ByVal Value As SizeF) As SizeF
        Dim DPI As PointF = GetDPI()
        Return New SizeF(CSng(Value.Width / 25.4 * DPI.X), CSng(Value.Height / 25.4 * DPI.Y))
    End Function
    ''' <summary>
    ''' Inches are multiplied directly by the DPI per axis, so 2 in at 300 DPI gives 600 px.
    ''' </summary>
    Private Function CalcInchToPixel(ByVal Value As PointF) As PointF
        Dim DPI As PointF = GetDPI()
        Return New PointF(Value.X * DPI.X, Value.Y * DPI.Y)
    End Function
    Private Function CalcInchToPixel(ByVal Value As SizeF) As SizeF
        Dim DPI As PointF = GetDPI()
        Return New SizeF(Value.Width * DPI.X, Value.Height * DPI.Y)
    End Function
    ''' <summary>
    ''' 25.4 mm per inch, so 50.8 mm gives 2 in.
    ''' </summary>
    Private Shared Function MillimeterToInch(ByVal Value As Double) As Double
        Return Value / 25.4
    End Function
    Private Shared Function MillimeterToInch(ByVal Value As PointF) As PointF
        Return New PointF(CSng(Value.X / 25.4), CSng(Value.Y / 25.4))
    End Function
    Private Shared Function MillimeterToInch(ByVal Value As SizeF) As SizeF
        Return New SizeF(CSng(Value.Width / 25.4), CSng(Value.Height / 25.4))
    End Function
    ''' <summary>
    ''' A point is 1/72 inch, so 25.4 mm gives 72 pt and 10 mm gives about 28.35 pt.
    ''' </summary>
    Private Shared Function MillimeterToPoint(ByVal Value As Double) As Double
        Return Value / 25.4 * 72.0
    End Function
    Private Shared Function MillimeterToPoint(ByVal Value As PointF) As PointF
        Return New PointF(CSng(Value.X / 25.4 * 72.0), CSng(Value.Y / 25.4 * 72.0))
    End Function
    Private Shared Function MillimeterToPoint(ByVal Value As SizeF) As SizeF
        Return New SizeF(CSng(Value.Width / 25.4 * 72.0), CSng(Value.Height / 25.4 * 72.0))
    End Function
    ''' <summary>
    ''' Inverse of MillimeterToPoint, narrowed to Single: 72 pt gives 25.4 mm.
    ''' </summary>
    Private Shared Function PointToMillimeter(ByVal Value As Double) As Single
        Return CSng(Value / 72.0 * 25.4)
    End Function
    ''' <summary>
    ''' Uses only the horizontal DPI, so the same scale applies to values meant for either axis; 1
    ''' mm at 300 DPI gives about 11.81.
    ''' </summary>
    Private Function GetWorldPointFromMillimeter(ByVal Value As Double) As Single
        Return CSng(Value / 25.4 * GetDPI().X)
    End Function
    ''' <summary>
    ''' Divides by 1000 first, so 2540 µm becomes 2.54 mm and 30 px at 300 DPI.
    ''' </summary>
    Private Function GetWorldPointFromMicrometer(ByVal Value As Double) As Single
        Return GetWorldPointFromMillimeter(Value / 1000.0)
    End Function

    ''' <summary>
    ''' Rahmen der Seitenränder (Druckbereich) und des druckbaren Bereichs (randlos) der Seite.
    ''' </summary>
    Private Function IsPrintAreaFigure(ByVal Figure As WPImage.FigureItem) As Boolean
        ' False whenever the base figure is not a PaperFigure. Colours are compared by ARGB value,
        ' so a named colour and an equal unnamed colour still match.
        Dim Paper As WPImage.PaperFigure = TryCast(PrintPreview.BaseFigure, WPImage.PaperFigure)
        Return Paper IsNot Nothing AndAlso TypeOf Figure Is WPImage.RectangleFigure AndAlso Figure.Pen IsNot Nothing AndAlso Figure.Pen.Color.ToArgb = Paper.MarginColor.ToArgb
    End Function
    ''' <summary>
    ''' Same test against HardMarginColor; if both paper colours are equal, a rectangle counts as
    ''' both frames.
    ''' </summary>
    Private Function IsBorderlessAreaFigure(ByVal Figure As WPImage.FigureItem) As Boolean
        Dim Paper As WPImage.PaperFigure = TryCast(PrintPreview.BaseFigure, WPImage.PaperFigure)
        Return Paper IsNot Nothing AndAlso TypeOf Figure Is WPImage.RectangleFigure AndAlso Figure.Pen IsNot Nothing AndAlso Figure.Pen.Color.ToArgb = Paper.HardMarginColor.ToArgb
    End Function

    ''' <summary>
    ''' Reihenfolge der Knoten im Baum der Elemente.
    ''' </summary>
    Private Function SortNodes(ByVal x As TreeNode, ByVal y As TreeNode) As Integer
        ' Comparison for sorting by position within the parent; nodes under different parents are
        ' compared only by their local index.
        Return x.Index.CompareTo(y.Index)
    End Function

    ''' <summary>
    ''' Bildlauflage der Vorschau.
    ''' </summary>
    Private Function GetScrollPosition() As PointF
        ' AutoScrollPosition turns negative once the preview is scrolled, and the Point widens to
        ' PointF here.
        Return PrintPreview.AutoScrollPosition
    End Function
    '##########################################################################
#Region "File Paths"
    ' Directory for printing
    Protected _PrintDirectory As String = AppFunctions.DocumentPath() & StringDecoder.Decode("]") & My.Application.Info.AssemblyName & StringDecoder.Decode("")
    Protected _LastTemplate As String
#End Region
#Region "Print load"
    Private _ElementsIntern As Boolean = False
#End Region

    ''' <summary>
    ''' Fires every 100 ms while enabled; being WithEvents, any handler declared with Handles
    ''' receives its Tick.
    ''' </summary>
    Private WithEvents _NumTimer As New System.Windows.Forms.Timer With {.Interval = 100}
    Protected _DefaultTemplatePath As String = Nothing

    ''' <summary>
    ''' Print state defaults: the range covers all pages from index 0, and _ToPage starts at -1.
    ''' </summary>
    Protected _PrintPage As Integer = 0
    Protected _FromPage As Integer = 0
    Protected _ToPage As Integer = -1
    Protected _PrintRange As PD.PrintRange = PD.PrintRange.AllPages
    Protected _Printing As Boolean = False
    Protected _IsPreview As Boolean = False
    ''' <summary>
    ''' Runs at the same 100 ms interval and is paired with _FigureDeSelectPage, the tree node kept
    ''' for it.
    ''' </summary>
    Private WithEvents _FigureDeSelectTimer As New System.Windows.Forms.Timer With {.Interval = 100}
    Private _FigureDeSelectPage As TreeNode
    Protected _CompatiblePrint As Boolean = True

    '##########################################################################
    ' SendMessage (user32) with an Integer lParam: stubs/User32.frmPrint.vb
    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As StringBuilder) As Integer

    ''' <summary>
    ''' Builds every control through InitializeComponent before the instance can be used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '##########################################################################

End Class
