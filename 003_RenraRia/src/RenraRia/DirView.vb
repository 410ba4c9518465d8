' Designer half of a user control that puts a favorites row (an edit toggle button and an
' owner-drawn combo box) above a folder tree that fills the rest, with a keyed image list for
' folder and device icons. It also holds the control's events, the shared text-drawing flags and
' localized resources, the context menus and the tree's root nodes. Disposal releases the designer
' components, then stops and drops _DirChangeHandler.
Option Strict Off
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Management
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.WindowsAPICodePack

Imports Microsoft.WindowsAPICodePack.Shell

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DirView
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

    Private Declare Ansi Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' This sits in Finally so it runs even if disposing the components throws. Event
            ' raising is switched off before Dispose, and clearing the field makes a second
            ' Dispose call skip this block.
            If disposing AndAlso Not _DirChangeHandler Is Nothing Then
                _DirChangeHandler.EnableRaisingEvents = False
                _DirChangeHandler.Dispose()
                _DirChangeHandler = Nothing
            End If
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DirView))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.EditFavorites = New ColorButton()
        Me.Favorites = New RenraRia.Dialog.WPComboBox()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.ImageListFolder = New System.Windows.Forms.ImageList(Me.components)
        Me.tlpMaster.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        Me.tlpMaster.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpMaster.ColumnCount = 2
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.Controls.Add(Me.EditFavorites, 0, 0)
        Me.tlpMaster.Controls.Add(Me.Favorites, 1, 0)
        Me.tlpMaster.Controls.Add(Me.TreeView, 0, 1)
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.Location = New System.Drawing.Point(0, 0)
        Me.tlpMaster.Margin = New System.Windows.Forms.Padding(1)
        Me.tlpMaster.Name = "tlpMaster"
        Me.tlpMaster.RowCount = 2
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.Size = New System.Drawing.Size(200, 300)
        Me.tlpMaster.TabIndex = 0
        '
        'EditFavorites
        '
        Me.EditFavorites.BackColor = System.Drawing.Color.White
        Me.EditFavorites.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.EditFavorites.CheckOnClick = True
        Me.EditFavorites.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.EditFavorites.Image = CType(resources.GetObject("EditFavorites.Image"), System.Drawing.Image)
        Me.EditFavorites.Location = New System.Drawing.Point(1, 1)
        Me.EditFavorites.Margin = New System.Windows.Forms.Padding(0)
        Me.EditFavorites.Name = "EditFavorites"
        Me.EditFavorites.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.EditFavorites.Size = New System.Drawing.Size(22, 22)
        Me.EditFavorites.TabIndex = 2
        Me.EditFavorites.UserOffset = New System.Drawing.Size(0, 0)
        Me.EditFavorites.UserResize = New System.Drawing.Size(0, 0)
        Me.EditFavorites.UseVisualStyleBackColor = False
        '
        'Favorites
        '
        Me.Favorites.BackColor = System.Drawing.Color.White
        Me.Favorites.ButtonStyle = RenraRia.Dialog.Routinen.Graphics.ColorButtonStyle.UserControl
        Me.Favorites.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Favorites.DrawBorder = RenraRia.Dialog.WPComboBox.BorderDraw.DrawNoBorder
        Me.Favorites.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.Favorites.DrawSelectedSeparateLines = True
        Me.Favorites.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Favorites.ForeColor = System.Drawing.Color.Black
        Me.Favorites.FormattingEnabled = True
        Me.Favorites.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Favorites.ImagePlaceWidth = 19
        Me.Favorites.ImageSize = New System.Drawing.Size(16, 16)
        Me.Favorites.ItemHeight = 18
        Me.Favorites.Location = New System.Drawing.Point(24, 1)
        Me.Favorites.Margin = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.Favorites.Name = "Favorites"
        Me.Favorites.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Favorites.Size = New System.Drawing.Size(174, 22)
        Me.Favorites.TabIndex = 1
        Me.Favorites.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'TreeView
        '
        Me.TreeView.AllowDrop = True
        Me.TreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlpMaster.SetColumnSpan(Me.TreeView, 2)
        Me.TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TreeView.FullRowSelect = True
        Me.TreeView.HideSelection = False
        Me.TreeView.HotTracking = True
        Me.TreeView.ImageIndex = 1
        Me.TreeView.ImageList = Me.ImageListFolder
        Me.TreeView.ItemHeight = 18
        Me.TreeView.Location = New System.Drawing.Point(3, 24)
        Me.TreeView.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.SelectedImageIndex = 1
        Me.TreeView.ShowNodeToolTips = True
        Me.TreeView.Size = New System.Drawing.Size(194, 275)
        Me.TreeView.TabIndex = 0
        '
        'ImageListFolder
        '
        Me.ImageListFolder.ImageStream = CType(resources.GetObject("ImageListFolder.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListFolder.TransparentColor = System.Drawing.Color.Empty
        Me.ImageListFolder.Images.SetKeyName(0, "FolderCD")
        Me.ImageListFolder.Images.SetKeyName(1, "Folder")
        Me.ImageListFolder.Images.SetKeyName(2, "FolderFloppy")
        Me.ImageListFolder.Images.SetKeyName(3, "FolderHD")
        Me.ImageListFolder.Images.SetKeyName(4, "FolderNet")
        Me.ImageListFolder.Images.SetKeyName(5, "FolderNetHD")
        Me.ImageListFolder.Images.SetKeyName(6, "FolderOCD")
        Me.ImageListFolder.Images.SetKeyName(7, "Desktop")
        Me.ImageListFolder.Images.SetKeyName(8, "PC")
        Me.ImageListFolder.Images.SetKeyName(9, "FolderNetPC")
        Me.ImageListFolder.Images.SetKeyName(10, "ZIP")
        Me.ImageListFolder.Images.SetKeyName(11, "Favorites")
        Me.ImageListFolder.Images.SetKeyName(12, "YourDocument")
        Me.ImageListFolder.Images.SetKeyName(13, "Picuters")
        Me.ImageListFolder.Images.SetKeyName(14, "Musik")
        Me.ImageListFolder.Images.SetKeyName(15, "Film")
        Me.ImageListFolder.Images.SetKeyName(16, "WS3")
        Me.ImageListFolder.Images.SetKeyName(17, "Device")
        Me.ImageListFolder.Images.SetKeyName(18, "Device2")
        Me.ImageListFolder.Images.SetKeyName(19, "Mutifunktionssensor")
        Me.ImageListFolder.Images.SetKeyName(20, "Folder3")
        Me.ImageListFolder.Images.SetKeyName(21, "Hardware")
        Me.ImageListFolder.Images.SetKeyName(22, "Fotoapparat")
        Me.ImageListFolder.Images.SetKeyName(23, "Scanner")
        Me.ImageListFolder.Images.SetKeyName(24, "Erweitern")
        Me.ImageListFolder.Images.SetKeyName(25, "Reduzieren")
        Me.ImageListFolder.Images.SetKeyName(26, "NoAccess")
        Me.ImageListFolder.Images.SetKeyName(27, "Questionmark")
        Me.ImageListFolder.Images.SetKeyName(28, "NetWorkComputer")
        Me.ImageListFolder.Images.SetKeyName(29, "NetWorkServer")
        Me.ImageListFolder.Images.SetKeyName(30, "NetWorkPrinter")
        Me.ImageListFolder.Images.SetKeyName(31, "Blank")
        Me.ImageListFolder.Images.SetKeyName(32, "OpenFolder")
        Me.ImageListFolder.Images.SetKeyName(33, "Error")
        Me.ImageListFolder.Images.SetKeyName(34, "PseudoFolder")
        Me.ImageListFolder.Images.SetKeyName(35, "BlueQuest")
        Me.ImageListFolder.Images.SetKeyName(36, "BriefcaseCoud")
        Me.ImageListFolder.Images.SetKeyName(37, "CloudWPS")
        '
        'DirView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.tlpMaster)
        Me.Name = ""
        Me.Size = New System.Drawing.Size(200, 300)
        Me.tlpMaster.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents Favorites As RenraRia.Dialog.WPComboBox
    Public WithEvents EditFavorites As ColorButton
    Private WithEvents TreeView As System.Windows.Forms.TreeView
    Public WithEvents ImageListFolder As System.Windows.Forms.ImageList
    Private WithEvents tlpMaster As TableLayoutPanel

    Public Event ChangeFolder As ChangeFolderEventHandler
    Public Event NoFolder As NoFolderEventHandler
    ''' <summary>
    ''' The flags center the text on a single line with no padding and draw "&amp;" literally
    ''' instead of as a mnemonic prefix.
    ''' </summary>
    Private Shared _TextFormatFlags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding
    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Shared initializers run in declaration order, so _ResourceClassName is already set when
    ''' LoadLocalCultureResources fills this array once for the type.
    ''' </summary>
    Private Shared _Resources As String() = LoadLocalCultureResources()
    Protected Shared __ProtokollAppendText As New Action(Of String)(AddressOf ProtokollAppendText)







    ''' <summary>
    ''' A Nothing argument is ignored, so no null entry reaches _DropHandler.
    ''' </summary>
    Public Sub DropHandlerAdd(di As RenraRia.DragAndDrop.DragAndDropInterface)
        If di IsNot Nothing Then
            _DropHandler.Add(di)
        End If
    End Sub

    Private WithEvents _MenuContext As ContextMenuStrip
    Private WithEvents _MenuSubContext As ToolStripMenuItem


    Private _NodeDesktop As TreeNode
    Private _NodeComputer As TreeNode
    Private _NodeUser As TreeNode
    Private _NodePublic As TreeNode
    Private _NodeNetWork As TreeNode
    Private _NodeLibrary As TreeNode
    Private _Node As TreeNode







End Class
