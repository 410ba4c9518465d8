Imports System.DirectoryServices
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports Accord
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports PicturePresentation
Imports TTTLib
Imports RenraRia
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports WPX.CAM_RAW
Imports WPX.IRBManaged
Imports WPX.JPEGLib
Imports WPX.JPEGLibCommDialog
Imports TD = WPX.TiffDirEntryLib.TiffDirEntryArrayLib
Imports ED = WPX.ExifTiffEnumDefLib.ExifTiffEnumDefArrayLib
Imports BCAU = WPX.BitmapCoordinateArrayUtilsLib.BitmapCoordinateArrayUtils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Controls"

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that methods of this class can handle the control's events through
    ''' Handles clauses; the same holds for every WithEvents control declared below.
    ''' </summary>
    Friend WithEvents tsbPrintEx As ToolStripSplitButton
    Friend WithEvents tsbPrintSimple As ToolStripMenuItem
    Friend WithEvents tsmPrintFavoriteTemplate As ToolStripMenuItem
    Friend WithEvents tsmPrintTemplate As ToolStripMenuItem
    Friend WithEvents mnuExpertMode As ToolStripMenuItem
    Friend WithEvents tsmImageInfoDump As ToolStripMenuItem
    Friend WithEvents sepImageInfo As ToolStripSeparator
    Friend WithEvents tsmHistogram As ToolStripMenuItem
    Friend WithEvents tsmWorkImage As ToolStripMenuItem
    Friend WithEvents tsbWorkPicture As ToolStripButton

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' TaskbarManager and JumpList come from the Windows API Code Pack taskbar library; neither
    ''' field has an initializer, so both hold Nothing until assigned.
    ''' </summary>
    Private _tbm As TaskbarManager
    Private _JumpList As JumpList

    Private mv_Font As Font
    ''' <summary>
    ''' Kept as a field rather than a local, so the thread reference stays reachable after the
    ''' method that set it returns.
    ''' </summary>
    Private mv_Thread As Thread
    Private mv_SplitterShiftKey As Boolean
    Private mv_WindowsINIT As InitClasses
    Private mv_ContextMenu As RenraRia.ContextMenu.EditContextMenu
    ''' <summary>
    ''' Public, so code outside the form can read or replace this manager directly.
    ''' </summary>
    Public ToolStripManager As MyToolStripManager

    Private mv_Action As Boolean
    ''' <summary>
    ''' Unlike the private flags around it, this one is public and writable from outside the form,
    ''' and it starts as False.
    ''' </summary>
    Public Abort As Boolean
    Private _bEraseToRecycleBin As Boolean
    Private _MyRenderer As RenraRia.ToolStripRenderer.Vista
    Private _tsPrograms As ToolStrip
    Private _FastDialog As Boolean
    Private _FastDirectory As Boolean
    Private _FastNoParam As Boolean
    Private bFTP As Boolean
    Private _OnlyFilesCollapse As Boolean
    Public sHandle As String
    Protected _FTPControl As FTPControl

#End Region

#Region "Protected Fields"

    Private _NoSave As Boolean
    ''' <summary>
    ''' Shared, so a single value serves every frmWPIPTC instance, and WithEvents allows its events
    ''' to be handled through Handles clauses.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Das aktuell eingestellte iCulture Verzeichnis mit dem Dateiinhalt des Resourcefiles
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _CurrentCultureName As String
    Private _AbortGarbageCollection As Boolean
    Private _ProcAction As Boolean
    Private _CopyrightSelStart As Integer
    Private _CopyrightSelLen As Integer
    Private _CreditSelStart As Integer
    Private _CreditSelLen As Integer
    Private _NewStart As Boolean
    Private _ConvertQuality As Integer

    ''' <summary>
    ''' Zentrale Routine die eine weitere Funktion über einen anderen Thread starten kann lassen.
    ''' </summary>
    ''' <remarks></remarks>
    Private _SubInfoMessage As SubInfoDelegate
    ''' <summary>
    ''' A second thread field next to mv_Thread, so two thread references can be held at the same
    ''' time.
    ''' </summary>
    Private _ThreadDirectoryThread As Thread
    Private _StartPos As Integer

    'Für die Bewegung der Dateiliste
    Private mv_MoveStarted As Boolean
    ''' <summary>
    ''' If PictureListView is in use all Action Routines must change all Actions on the whole List
    ''' instead of all selected elements. 
    ''' </summary>
    Private _PictureListView As List(Of PictureListEntry)
    Private _PictureListChangeSync As Object

#End Region

#Region "Private / protected Fiedls Constructors"

    ''' <summary>
    ''' Starts at 0, like every Integer field here without an initializer.
    ''' </summary>
    Private _LastProgressValue As Integer
    ''' <summary>
    ''' Deklaration eines Dialogs für das Drucken.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _PrintDialog As frmPrint

#End Region

End Class
