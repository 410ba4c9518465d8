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
    Protected _Pages As New List(Of WPImage.Page)
    Protected _WinInit As InitClasses
    Protected _DefaultPrintController As PD.PrintController
    Public ToolStripManager As New MyToolStripManager
    Protected _CurrentPage As Integer = -1
    Protected _BoundType As BoundType = BoundType.Origin
    Protected WithEvents DocumentTextServer As New DocumentServer With {.Document = Me}
    Private _PageLabelEdit As Boolean = False
    Private _PageLabelNode As TreeNode
#End Region
    '##########################################################################
#Region "File Paths"
    ' Directory for printing
    Protected _PrintDirectory As String = AppFunctions.DocumentPath() & StringDecoder.Decode("]") & My.Application.Info.AssemblyName & StringDecoder.Decode("")
    Protected _LastTemplate As String
#End Region
#Region "Print load"
    Private _ElementsIntern As Boolean = False
#End Region

    Private WithEvents _NumTimer As New System.Windows.Forms.Timer With {.Interval = 100}
    Protected _DefaultTemplatePath As String = Nothing

    Protected _PrintPage As Integer = 0
    Protected _FromPage As Integer = 0
    Protected _ToPage As Integer = -1
    Protected _PrintRange As PD.PrintRange = PD.PrintRange.AllPages
    Protected _Printing As Boolean = False
    Protected _IsPreview As Boolean = False
    Private WithEvents _FigureDeSelectTimer As New System.Windows.Forms.Timer With {.Interval = 100}
    Private _FigureDeSelectPage As TreeNode
    Protected _CompatiblePrint As Boolean = True

    '##########################################################################
    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As StringBuilder) As Integer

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
