' Connects an Exif viewing tab to controls already laid out on a TabPage: a section grid and a
' detail grid inside nested split containers, a tree view, and buttons on the shared application
' tool strip. The constructor finds each control by its position or name and detaches the tree's
' context menu while keeping references to its clipboard items. It then reads saved view settings
' from the ini section named after the hosting form. Without a definition file, no tag translator
' or detail grid is created and only the tree panel is shown, with the view buttons locked. The
' tree is built last, after all controls and settings are in place.
Option Strict Off
Option Explicit On
Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.EXIF
Imports RenraRia.Dialog.Picture
Imports RenraRia.Dialog.Routinen

Partial Public Class ExifView

    Implements RenraRia.Localization.ILocalizationResource

#Region "Private declarations"

    Private Const _cMaxData As Integer = 256

    Private Const ES_NUMBER As Long = 8192
    Private Const GWL_STYLE As Long = -16

#End Region

#Region "Private declarations for the tree control"

#Enable Warning EV0001 ' long names

    Private WithEvents mv_TreeView As System.Windows.Forms.TreeView
    Private _TreeViewExtension As RenraRia.Dialog.Routinen.TreeView.WPTreeViewExtensions
    Private mv_Status As ToolStripStatusLabel = Nothing
    Private mv_ExifTranslate As ExifTranslateTags
    Private WithEvents mv_Grid As System.Windows.Forms.DataGridView = Nothing
    Private WithEvents mv_MainGrid As WPSectionGrid = Nothing
    Private WithEvents mv_cmdExifMainView As System.Windows.Forms.ToolStripButton = Nothing
    Private WithEvents mv_cmdExifTreeView As System.Windows.Forms.ToolStripButton = Nothing
    Private WithEvents mv_cmdExifDetailView As System.Windows.Forms.ToolStripButton = Nothing
    Private WithEvents mv_ToolStrip As ToolStrip = Nothing
    Private WithEvents mv_DetailContainer As WPSplitContainer = Nothing
    Private WithEvents mv_MainContainer As WPSplitContainer = Nothing
    Private WithEvents mv_TreeContainer As WPSplitContainer = Nothing
    Private WithEvents _ExifTagEdit As EditTiffTags
    Private WithEvents mv_ContextMenu As ContextMenuStrip
    Private WithEvents mv_ContextClipboardMenu As ToolStripMenuItem
    Private WithEvents mv_ContextClpBrdInsertMenu As ToolStripMenuItem

    Private mv_Node As System.Windows.Forms.TreeNode
    Private mv_TreeOpen As Boolean = False

#Enable Warning EV0001 ' long names

    Private mv_bExifInitial As Boolean = False

#End Region

#Region "Private declarations for picture"

    Private _Picture As RenraRia.Picture.Picture = Nothing

    Private _Page As Integer = 0
    Private _XMPFullImport As Boolean = False

#End Region

#Region "Private declarations for IPTC, Exif, Platform and MakerNote"

    Private _XMP As RenraRia.Picture.XMP.Document

#End Region

#Region "Private declarations for the views"

    Private mv_bDrawedMain As Boolean = False
    Private mv_bDrawedTree As Boolean = False
    Private mv_bDrawedDetail As Boolean = False
    Private mv_ExifTreeKey As String
    Private mv_Dirty As Boolean = False
    Private mv_Edit As Boolean = False
    Private mv_DetailGrid As ExifDetailGrid
    ' Name der Detail-Liste (Präfix ihrer Einstellungen) und Schlüssel für die Hauptansicht in den Einstellungen
    Private Const GAR_DETAILVIEW As String = "ExifDetailView"
    Private Const FI_EXIFMAIN As String = "ExifMainView"

#End Region

#Region "Private declarations for Borland TIFF - Tag Editor"

    Private WithEvents _CurrentTiffObject As RenraRia.Picture.Tiff

#End Region

#Region "Implements ILocalizationResource"

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase

    Private Shared _CurrentCultureName As String

#End Region

#Region "Const"

    ''' <summary>
    ''' Declared before _Resources because shared field initializers run in declaration order, so
    ''' LoadResources already sees this value.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ""

    Private Shared _Resources As String() = LoadResources()

#End Region

#Region "Events"

    Public Event IsDirty As IsDirtyEventHandler
    Public Event ClearDirty As ClearDirtyEventHandler
    Public Event ExifDelete As ExifDeleteEventHandler
    Public Event ExifCreate As ExifCreateEventHandler

#End Region

#Region "Constructor"

#Enable Warning EV0001 ' long names

    Public Sub New(tabPage As TabPage, ini As INI.FileBase)

        Dim frm As Form

        Me._MenuExifView = New System.Windows.Forms.ToolStripMenuItem() With {.Name = "ContextMenuExif", .Text = "Exif"}

        ' Assumes a fixed layout: the page's first control is a ToolStripContainer whose content
        ' panel holds the main split container as its first control; CType throws if any of these
        ' positions holds another control type.
        Dim l_ToolstripContainer As ToolStripContainer = CType(tabPage.Controls(0), ToolStripContainer)
        With l_ToolstripContainer.ContentPanel

            mv_MainContainer = CType(.Controls(0), WPSplitContainer)

            With mv_MainContainer

                ' The main split's Panel1 holds a nested split with the section grid above the
                ' detail grid; its Panel2 holds the tree container.
                mv_DetailContainer = CType(.Panel1.Controls(0), WPSplitContainer)

                With mv_DetailContainer

                    mv_MainGrid = CType(.Panel1.Controls(0), WPSectionGrid)
                    ' The section grid is initialized as soon as it is found, before the detail
                    ' grid and the tree are located.
                    InitMainGrid()

                    mv_Grid = CType(.Panel2.Controls(0), System.Windows.Forms.DataGridView)

                End With

                mv_TreeContainer = CType(.Panel2.Controls(0), WPSplitContainer)

                With mv_TreeContainer

                    mv_TreeView = CType(.Panel2.Controls(0), System.Windows.Forms.TreeView)
                    _TreeViewExtension = New RenraRia.Dialog.Routinen.TreeView.WPTreeViewExtensions(mv_TreeView)
                    ' Removes any existing nodes so that CreateTreeView at the end of the
                    ' constructor starts from an empty tree.
                    mv_TreeView.Nodes.Clear()

                    'Context Menu holen
                    mv_ContextMenu = mv_TreeView.ContextMenuStrip
                    ' Both menu items are looked up by keys defined on ExifTranslateTags; the
                    ' insert item is a drop-down child of the clipboard item, not a top-level
                    ' entry.
                    mv_ContextClipboardMenu = CType(mv_ContextMenu.Items(ExifTranslateTags.ClipboardMenuKey), ToolStripMenuItem)
                    mv_ContextClpBrdInsertMenu = CType(mv_ContextClipboardMenu.DropDownItems(ExifTranslateTags.ClpBrdInsertMenuKey), ToolStripMenuItem)

                    'Standard-ContextMenu entfernen
                    mv_TreeView.ContextMenuStrip = Nothing

                End With

            End With

        End With

        mv_ToolStrip = ToolStripManager.FindToolStrip(AppFunctions.TOOLSTRIPNAME)

        With mv_ToolStrip

            ' Find with False searches only top-level items; indexing (0) throws if a button name
            ' is absent from the shared tool strip.
            mv_cmdExifMainView = CType(.Items.Find("cmdExifMainView", False)(0), ToolStripButton)
            mv_cmdExifTreeView = CType(.Items.Find("cmdExifTreeView", False)(0), ToolStripButton)
            mv_cmdExifDetailView = CType(.Items.Find("cmdExifDetailView", False)(0), ToolStripButton)
            ' The create button only forwards its click as the ExifCreate event; creation is left
            ' to whoever handles that event.
            AddHandler .Items("cmdExifCreate").Click, Sub() RaiseEvent ExifCreate()

        End With

        Dim ini_def As INI.File = AppFunctions.DefinitionFile()

        ' With no definition file, mv_ExifTranslate and mv_DetailGrid stay Nothing, so the view is
        ' fixed to the tree: the grid panel is collapsed, the tree panel is shown, and all three
        ' view buttons are disabled, with only the tree button checked.
        If ini_def Is Nothing Then

            mv_cmdExifMainView.Enabled = False
            mv_cmdExifMainView.Checked = False
            mv_cmdExifDetailView.Enabled = False
            mv_cmdExifDetailView.Checked = False
            mv_cmdExifTreeView.Checked = True
            mv_cmdExifTreeView.Enabled = False
            mv_MainContainer.Panel1Collapsed = True
            mv_MainContainer.Panel2Collapsed = False

        Else

            mv_ExifTranslate = New ExifTranslateTags(ini_def)

            ' GAR_DETAILVIEW is passed as the prefix under which the detail grid keeps its own
            ' settings.
            mv_DetailGrid = New ExifDetailGrid(GAR_DETAILVIEW, mv_Grid, mv_ExifTranslate, False)
            mv_DetailGrid.AttachMouseWheelRedirector = True

            If ini IsNot Nothing Then

                ' Settings live in a section named after the form that hosts the tab, so each form
                ' restores its own view state.
                frm = tabPage.FindForm
                Dim sKey As String = frm.Name

                If ini.SectionExists(sKey) Then

                    Dim section As INI.Section = ini.Item(sKey, True)

                    With section

                        ' Only the main-view button's checked state is restored here; it defaults
                        ' to False when the key is missing.
                        CType(mv_ToolStrip.Items("cmdExifMainView"), ToolStripButton).Checked = .KeyExt(FI_EXIFMAIN, False)

                    End With

                    ' The detail grid reads its own prefixed keys from the same form section.
                    mv_DetailGrid.LoadProperties(section)

                End If

            End If

        End If

        ' The status label comes from the same named tool strip that supplied the view buttons.
        mv_Status = CType(ToolStripManager.FindToolStrip(AppFunctions.TOOLSTRIPNAME).Items("tsProgramState"), ToolStripStatusLabel)

        ' Called last, so the tree is built after the grids, the translator (which is Nothing
        ' without a definition file) and the restored button states are in place.
        CreateTreeView()

    End Sub

#End Region

End Class
