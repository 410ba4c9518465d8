' Declares the shared and per-instance state of the thumbnail view class, which implements
' IDisposable, Initable and a localization resource interface. Shared fields hold localization
' data that is set up once for the type, not once per view. Instance fields hold per-format
' display colors, search patterns, pending-event bookkeeping, background-thread handles, list and
' sort state, and default settings. The public events let subscribers react to focus, selection,
' rename, delete, mode and dialog changes.
#Region " Imports "

Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Security.Permissions
Imports System.Threading
Imports System.Windows.Forms
Imports IxteRio.MiscFunctions
Imports RenraRia
Imports RenraRia.Initialization

#End Region ' Imports

Namespace Thumbnail
Partial Public Class View
  Implements IDisposable
  Implements Initable
  Implements RenraRia.Localization.ILocalizationResource

#Region " Private Shared Members "

  Private Shared ReadOnly _ResourceClassName As String = qi.gdo("")

  ''' <summary>
  ''' Shared field initializers run in declaration order, so _ResourceClassName is already assigned
  ''' when ReloadResources runs here. Moving this line above it would change what ReloadResources
  ''' sees.
  ''' </summary>
  Private Shared _Resources As String() = ReloadResources()

  ''' <summary>
  ''' Declared WithEvents so shared methods can attach to this object's events with Handles clauses.
  ''' Because the field is shared, one instance serves every view.
  ''' </summary>
  Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
  Private Shared _CurrentCultureName As String

#End Region ' Private Shared Members

#Region " Events "

  Public Event FileFocused As FileFocusedEventHandler
  Public Event FileDeFocused As FileDeFocusedEventHandler
  Public Event NoFocus As NoFocusEventHandler
  Public Event FileSelected As FileSelectedEventHandler
  Public Event FileDeSelected As FileDeSelectedEventHandler
  Public Event FilesSelected As FilesSelectedEventHandler
  Public Event FilesDeSelected As FilesDeSelectedEventHandler
  Public Event UnSelect As UnSelectEventHandler
  Public Event FocusedFileRenamed As FocusedFileRenamedEventHandler
  Public Event FocusedFileDeleted As FocusedFileDeletedEventHandler
  Public Event FocusedFileChanged As FocusedFileChangedEventHandler
  Public Event ModeChanged As ModeChangedEventHandler
  Public Event FileDelete As FileDeleteEventHandler
  Public Event ListUserChanged As ListUserChangedEventHandler
  Public Event StartDialogAction As StartDialogActionEventHandler
  Public Event EndDialogAction As EndDialogActionEventHandler

#End Region ' Events

#Region " Private Members "

  ''' <summary>
  ''' Typed as DateTime despite its name, so it holds a point in time rather than a Guid value.
  ''' </summary>
  Private _GUID As DateTime

  ''' <summary>
  ''' Color is a structure, so each of these background colors is Color.Empty until it is assigned.
  ''' </summary>
  Private bg_col_JPEG As Color
  Private bg_col_TIFF As Color
  Private bg_col_EPTiff As Color
  Private bg_col_RAWTiff As Color
  Private bg_col_RAWTiffSpecial As Color
  Private bg_col_RAWNonTiff As Color
  Private bg_col_RAWNoThumb As Color
  Private bg_col_PPM As Color
  Private bg_col_THM As Color
  Private bg_col_JPS As Color
  Private bg_col_MPO As Color
  Private bg_col_PNG As Color
  Private bg_col_BMP As Color
  Private bg_col_WebP As Color
  Private bg_col_PCX As Color
  Private bg_col_PCD As Color

  Private mv_SearchPattern As PatternInfo()
  Protected _TestFullPatternString As String
  ''' <summary>
  ''' Brush implements IDisposable, so brushes stored in this array hold GDI+ resources until they
  ''' are disposed.
  ''' </summary>
  Private mv_Brushes As Brush()

  Private mv_Status As ToolStripLabel
  Private _bDirStatusLine As Boolean
  Private mv_Progressbar As ToolStripProgressBar
  Private mv_ProgressInit As Boolean
  Private mv_SuspendRefresh As Boolean
  Private mv_Mode As ViewMode
  Private mv_lKeyDown As Integer
  Private mv_lMouseDown As Integer
  Private mv_bEvents As Boolean() = New Boolean(6) {}   ' pending events (0 to 6) and the picture each is for
  ''' <summary>
  ''' This array runs parallel to mv_bEvents. In VB, New PictureInfo(6) sets the upper bound, giving
  ''' seven slots (0 to 6). Both arrays must keep the same bound so one index is valid in each.
  ''' </summary>
  Private mv_oEventParamPicInfo As PictureInfo() = New PictureInfo(6) {}
  Private mv_Font As Font
  Private mv_ThumbPadding As Integer

  Private _bEraseToRecycleBin As Boolean

  Private mv_ClipboardIPTCData As Binary
  Private mv_DetailMenusWithHandles As List(Of ToolStripMenuItem)
  ''' <summary>
  ''' Held as a plain Object, so it can serve as a lock target for _ListViewItems independent of the
  ''' list instance itself.
  ''' </summary>
  Private _SyncListViewItems As Object
  Private _ListViewItems As List(Of ListViewItem)
  Private _DropHandler As List(Of RenraRia.DragAndDrop.DragAndDropInterface)
  Private _MenuHandler As List(Of ToolStripItem)

  ''' <summary>
  ''' _InitThread and the fields after it keep initialization state for a separate thread.
  ''' _InitReady, _InitSort and _InitSortIndex are plain fields without volatile access.
  ''' </summary>
  Private _InitThread As Thread
  Private _InitReady As Boolean
  Private _InitSort As Boolean
  Private _InitSortIndex As Manager.Sort
  Private _InitThreadObject As Object
  Private mv_Shown As Boolean
  Private mv_aColumn As List(Of ColumnHeader)
  Private mv_ThumbEnum As Integer
  Private mv_StopAction As Boolean
  Private _SyncReadVirtualDir As Object
  Private mv_oFoundFiles As List(Of RenraRia.File.FileInfo)
  Private _oAudioFiles As List(Of RenraRia.File.FileInfo)
  Private mv_oFinEntryThread As Thread
  Private _FocusOnEnabled As Boolean
  ''' <summary>
  ''' mv_VirtualListCount and the three fields after it keep virtual-list state: the item count, a
  ''' time point and delay for redraws, and an add flag.
  ''' </summary>
  Private mv_VirtualListCount As Integer
  Private mv_VirtualRedrawTimePoint As DateTime
  Private mv_VirtualRedrawDelay As Double
  Private mv_VirtualAdd As Boolean

  Private _WatchOldRenamedList As List(Of String)
  Private _WatchNewRenamedList As List(Of String)
  Private _WatchSync As Object
  Private _Intern As Boolean
  Private _bBasicReady As Boolean
  Private mv_SortName As String
  Private mv_SortDirection As Direction
  Private mv_ColumnHoverIndex As Integer
  ''' <summary>
  ''' GraphicsPath is IDisposable, like the brushes above, so the stored path holds a GDI+ resource.
  ''' </summary>
  Private _SortArrowDrawPath As GraphicsPath
  Private _SortArrowRectangle As Rectangle
  Private _SortArrowDirection As Direction
  Private _NoFocusAction As Boolean
  Private _NoSelectionAction As Boolean
  Private mv_SetFocusAfterRefresh As RenraRia.File.FileInfo
  Private mv_bOk_DragDrop As Boolean
  Private mv_bDragLink As Boolean
  Private mv_bDragFolder As Boolean
  Private mv_dragBoxFromMouseDown As Rectangle
  Private _SortNameSave As String
  Private mv_ListViewIndexCompare As ListViewItemComparer
  Private _OwnPropertyDialog As Boolean
  Private _SubInfoMessage As DelegateWithParamString
  Private _DelegateRefreshHelper As DelegateWithParamInteger
  Private _IOWatcherStateSave As Boolean
  ''' <summary>
  ''' Kept as a count rather than a flag so nested suspend requests can be tracked.
  ''' _IOWatcherStateSave holds a separate Boolean alongside it.
  ''' </summary>
  Private _IOWatcherSuspendCount As Integer
  ''' <summary>
  ''' Standard IDisposable-pattern flag; False until disposal has run.
  ''' </summary>
  Private disposedValue As Boolean

  ''' <summary>
  ''' These fields hold the view's default columns, sort name, thumbnail size, list view mode and
  ''' property-dialog choice, plus an INI section and flags for loading them.
  ''' </summary>
  Private _DefaultColumns As String()
  Private _DefaultSortName As String
  Private _DefaultThumbNailSize As Integer
  Private _DefaultView As System.Windows.Forms.View
  Private _DefaultOwnPropertyDialog As Boolean
  Private _LoadDefault4ThumbNailManagerDelayed As Boolean
  Private _LoadDefaultsPropertySection As INI.Section
  Private _DoInit As Boolean

#End Region ' Private Members

End Class
End Namespace
