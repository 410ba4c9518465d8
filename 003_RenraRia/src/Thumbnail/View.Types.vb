' Holds the helper types of the thumbnail View: a comparer that orders list items by the
' PictureInfo kept in each item's Tag, the resource, mode and event enums, a colour pattern
' structure, delegates and progress parameter classes. Each Compare method reads SortValue from
' both items' Tags, compares it as a date, whole number, floating number, text or file name, and
' scales the result by the stored sort direction. Ties fall back to the item name or the item
' extension. Items whose Tag is Nothing are sorted ahead of tagged ones. Any other failure counts
' as a tie, except an ApplicationException raised in that fallback.
Imports RenraRia.File
Imports SysIO = System.IO

Namespace Thumbnail
Partial Public Class View
  Implements IDisposable, RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

  Partial Private Class ListViewItemComparer
    ''' <summary>
    ''' Ordered results from the main comparisons are multiplied by this value, so 1 keeps ascending
    ''' order and -1 reverses it, matching the Direction values; 0 would make every pair compare
    ''' equal.
    ''' </summary>
    Private mv_SortDirection As Integer

    ''' <summary>
    ''' Orders by SortValue as a date, later dates last when the direction is 1; with direction -1 a
    ''' later x returns -1 and moves ahead of y.
    ''' </summary>
    Public Function CompareDate(ByVal x As ListViewItem, ByVal y As ListViewItem) As Integer
      Try
        ' A missing item compares equal to anything, so this method never reports it as smaller or
        ' larger.
        If x Is Nothing OrElse y Is Nothing Then Return 0
        ' SortValue is converted implicitly for DateTime.Compare; a value that cannot become a
        ' date raises an InvalidCastException, which the outer bare Catch turns into 0.
        If DateTime.Compare(CType(x.Tag, PictureInfo).SortValue, CType(y.Tag, PictureInfo).SortValue) > 0 Then Return 1 * mv_SortDirection
        If DateTime.Compare(CType(x.Tag, PictureInfo).SortValue, CType(y.Tag, PictureInfo).SortValue) < 0 Then Return -1 * mv_SortDirection
        ' Equal dates are ordered by item name through StrComp, so the order among equal keys
        ' still follows the direction.
        Return StrComp(x.Name, y.Name) * mv_SortDirection
      Catch ex As NullReferenceException
        Try
          If x Is Nothing AndAlso y Is Nothing Then Return 0
          If x Is Nothing Then Return -1
          If y Is Nothing Then Return 1
          ' A Tag of Nothing makes the cast yield Nothing and the SortValue access throw; tagless
          ' items come before tagged ones, and these results are not scaled by the direction, so
          ' they stay first in both directions.
          If x.Tag Is Nothing And y.Tag Is Nothing Then Return 0
          If x.Tag Is Nothing Then Return -1
          Return 1
        Catch ex2 As ApplicationException
          ' Only an ApplicationException raised in this fallback leaves the comparer; any other
          ' exception here ends in the final Return 0.
          Throw ex2
        Catch
        End Try
      Catch
      End Try
      ' Reached after any exception other than NullReferenceException, for example a Tag that is
      ' not a PictureInfo, so such pairs count as equal.
      Return 0
    End Function

    ''' <summary>
    ''' Same pattern as CompareDate, with SortValue converted to Long for a numeric comparison.
    ''' </summary>
    Public Function CompareLong(ByVal x As ListViewItem, ByVal y As ListViewItem) As Integer
      Try
        If x Is Nothing OrElse y Is Nothing Then Return 0
        ' CLng rounds to the nearest whole number with ties to even, so SortValues 2.4 and 2.5
        ' both become 2, compare equal and are then ordered by name.
        If CLng(CType(x.Tag, PictureInfo).SortValue) > CLng(CType(y.Tag, PictureInfo).SortValue) Then Return 1 * mv_SortDirection
        If CLng(CType(x.Tag, PictureInfo).SortValue) < CLng(CType(y.Tag, PictureInfo).SortValue) Then Return -1 * mv_SortDirection
        Return StrComp(x.Name, y.Name) * mv_SortDirection
      Catch ex As NullReferenceException
        Try
          If x Is Nothing AndAlso y Is Nothing Then Return 0
          If x Is Nothing Then Return -1
          If y Is Nothing Then Return 1
          If x.Tag Is Nothing And y.Tag Is Nothing Then Return 0
          If x.Tag Is Nothing Then Return -1
          Return 1
        Catch ex2 As ApplicationException
          Throw ex2
        Catch
        End Try
      Catch
      End Try
      Return 0
    End Function

    ''' <summary>
    ''' Same pattern, with SortValue converted to Double, so fractional values keep their order: 2.4
    ''' sorts before 2.5 when the direction is 1.
    ''' </summary>
    Public Function CompareDouble(ByVal x As ListViewItem, ByVal y As ListViewItem) As Integer
      Try
        If x Is Nothing OrElse y Is Nothing Then Return 0
        If CDbl(CType(x.Tag, PictureInfo).SortValue) > CDbl(CType(y.Tag, PictureInfo).SortValue) Then Return 1 * mv_SortDirection
        If CDbl(CType(x.Tag, PictureInfo).SortValue) < CDbl(CType(y.Tag, PictureInfo).SortValue) Then Return -1 * mv_SortDirection
        Return StrComp(x.Name, y.Name) * mv_SortDirection
      Catch ex As NullReferenceException
        Try
          If x Is Nothing AndAlso y Is Nothing Then Return 0
          If x Is Nothing Then Return -1
          If y Is Nothing Then Return 1
          If x.Tag Is Nothing And y.Tag Is Nothing Then Return 0
          If x.Tag Is Nothing Then Return -1
          Return 1
        Catch ex2 As ApplicationException
          Throw ex2
        Catch
        End Try
      Catch
      End Try
      Return 0
    End Function

    Public Function CompareString(ByVal x As ListViewItem, ByVal y As ListViewItem) As Integer
      Dim result As Integer
      Try
        If x Is Nothing OrElse y Is Nothing Then Return 0
        ' CompareMethod.Text ignores case, so "abc" and "ABC" give 0. The direction is applied
        ' before the Select, and multiplying 0 still gives 0, so the tie test below works in both
        ' directions.
        result = StrComp(DirectCast(x.Tag, PictureInfo).SortValue, DirectCast(y.Tag, PictureInfo).SortValue, CompareMethod.Text) * mv_SortDirection
        Select Case result
          ' Equal texts are ordered by item name.
          Case 0 : Return StrComp(x.Name, y.Name) * mv_SortDirection
          Case Else : Return result
        End Select
      Catch ex As NullReferenceException
        Try
          If x Is Nothing AndAlso y Is Nothing Then Return 0
          If x Is Nothing Then Return -1
          If y Is Nothing Then Return 1
          If x.Tag Is Nothing And y.Tag Is Nothing Then Return 0
          If x.Tag Is Nothing Then Return -1
          Return 1
        Catch ex2 As ApplicationException
          Throw ex2
        Catch
        End Try
      Catch
      End Try
      Return 0
    End Function

    ''' <summary>
    ''' Compares the file names in SortValue without their extensions, then uses the extensions of
    ''' the item names to break ties.
    ''' </summary>
    Public Function CompareFileName(ByVal x As ListViewItem, ByVal y As ListViewItem) As Integer
      Dim name1 As String, name2 As String
      Dim result As Integer
      Try
        If x Is Nothing OrElse y Is Nothing Then Return 0
        name1 = SysIO.Path.GetFileNameWithoutExtension(CType(x.Tag, PictureInfo).SortValue)
        name2 = SysIO.Path.GetFileNameWithoutExtension(CType(y.Tag, PictureInfo).SortValue)
        ' String.Compare with ignoreCase False is case-sensitive and culture-aware, unlike the
        ' Text comparison in CompareString.
        result = String.Compare(name1, name2, False) * mv_SortDirection

        Select Case result
          ' For SortValues "IMG_1.jpg" and "IMG_1.raw", the stems "IMG_1" are equal, so the
          ' extensions of x.Name and y.Name decide; ".jpg" against ".raw" gives a negative value,
          ' which the direction then scales.
          Case 0 : Return String.Compare(SysIO.Path.GetExtension(x.Name), SysIO.Path.GetExtension(y.Name), False) * mv_SortDirection
          Case Else : Return result
        End Select
      Catch ex As NullReferenceException
        Try
          If x Is Nothing AndAlso y Is Nothing Then Return 0
          If x Is Nothing Then Return -1
          If y Is Nothing Then Return 1
          If x.Tag Is Nothing And y.Tag Is Nothing Then Return 0
          If x.Tag Is Nothing Then Return -1
          Return 1
        Catch ex2 As ApplicationException
          Throw ex2
        Catch
        End Try
      Catch
      End Try
      Return 0
    End Function
  End Class

  ''' <summary>
  ''' Members have no explicit values and are numbered from 0 in declaration order, so inserting or
  ''' reordering a member changes the number of every member after it.
  ''' </summary>
  Public Enum ResourceIndex
    'View Menu
    mnuViewMenu
    mnuDetailView
    mnuDetailName
    mnuDetailNameToolTipText
    mnuDetailFilePath
    mnuDetailFilePathToolTipText
    mnuDetailFileSize
    mnuDetailFileSizeToolTipText
    mnuDetailFileChangeTime
    mnuDetailFileChangeTimeToolTipText
    mnuDetailFileType
    mnuDetailFileTypeToolTipText
    mnuDetailPictureSize
    mnuDetailPictureSizeToolTipText
    mnuDetailPictureSizeMP
    mnuDetailPictureSizeMPToolTipText
    mnuDetailPictureWidth
    mnuDetailPictureWidthToolTipText
    mnuDetailPictureHeight
    mnuDetailPictureHeightToolTipText
    mnuDetailExifDateTimeOriginal
    mnuDetailExifDateTimeOriginalToolTipText
    mnuDetailExifMake
    mnuDetailExifMakeToolTipText
    mnuDetailExifModel
    mnuDetailExifModelToolTipText
    mnuDetailExifArtist
    mnuDetailExifArtistToolTipText
    mnuDetailExifExposureTime
    mnuDetailExifExposureTimeToolTipText
    mnuDetailFNumber
    mnuDetailFNumberToolTipText
    mnuDetailFocalLength
    mnuDetailFocalLengthToolTipText
    mnuDetailISOSpeedRating
    mnuDetailISOSpeedRatingToolTipText
    mnuViewLargeIcon
    mnuViewSmallIcon
    mnuViewList
    mnuViewDetail
    mnuViewSize

    'Selection Menu
    mnuSelectionMenu
    mnuFilesCopy
    mnuFileCopyToolTipText
    mnuFilesCopyTo
    mnuFileCopyToToolTipText
    mnuFilesMove
    mnuFileMoveToolTipText
    mnuFilesInsert
    mnuFileInsertToolTipText
    mnuFilesDelete
    mnuFileDeleteToolTipText
    mnuFilesRename
    mnuFileRenameToolTipText
    mnuFileRenameDialog
    mnuFileRenameDialogToolTipText
    mnueMail
    mnueMailToolTipText
    mnuRotate270
    mnuRotate90
    mnuFlipHorizontal
    mnuFlipVertical
    mnuAudioPlay
    mnuFileGroup
    mnuMetaDataMenu
    mnuMetaDataToolTipText
    mnuExport
    mnuImport
    mnuImportAndDeleteExport
    mnuExportBigImage
    mnuExportTHM
    mnuMetaDataCopy
    mnuMetaDataInsert
    mnuThumbnailRefresh
    mnuExifRotate
    mnuFileProperties
    mnuUnsort

    'Detail Headers
    DetailName
    DetailFilePath
    DetailFileSize
    DetailFileChangeTime
    DetailFileType
    DetailPictureSize
    DetailPictureSizeMP
    DetailPictureWidth
    DetailPictureHeight
    DetailExifDateTimeOriginal
    DetailExifMake
    DetailExifModel
    DetailExifArtist
    DetailExposureTime
    DetailFNumber
    DetailFocalLength
    DetailISOSpeedRating
    DetailAttributes

    'Errors
    [Error]
    MessagePathDriveNotReady
    MessagePathDriveAskReadAgain
    HelpPathRetry

    'State
    StateReadDir
    TitleDirChange
    StateReadData
    StateSortData
    MessageImageDriveNotReady
    MessageImageDriveAskReadAgain
    HelpImageRetry

    'Goto
    InputGoTo
    TitleGoTo

    'Operation
    MessageCopyFailed
    MessageMovingFailed
    ImageList
    TitleExportBigImage
    MessageExportBigImage
    TitleExportTHM
    MessageExportTHM
    TitleUpdateThumbnails
    MessageThumbnailsCreated
    TitleExportMetaData
    MessageExportMetaData
    TitleImportMetaData
    MessageImportMetaData

    'NEW RESOURCES
    mnuFileCopy
    mnuFileCopyTo
    mnuFileMove
    mnuFileInsert
    mnuFileDelete
    mnuFileRename
    TitleSetFileGroup
    MessageDeleteFailed
    MessageNoPhysicallyInsertInImageList
    TitleInsertFiles

    TitleCopyFilestoClipboard
    DescriptionCopyFilesTo
    DescriptionMoveFilesTo

    'Propertie Changed
    MessageFileTypeCantChange

    'eMail Attachment
    Image
    Images
    SentByIxteRio


    'NEW RESOURCES
    eMailSuccess
    eMailFailed

    'ErrorReturn
    ReturnNoError

    'Rotate
    TitleRotateImages
    MessageRotateImages
    MessageFlipImages

    'PropertyChanged
    MessageSaveFailed
    StateNoHit
    MessageFileAlreadyExists
    MessageAskOverride
  End Enum

  Public Enum ViewMode
    DirectoryList = 0
    PictureList = 1
  End Enum

  Public Enum Direction
    ''' <summary>
    ''' Asc and Dsc are the factors 1 and -1 that the comparer multiplies its ordered results by.
    ''' </summary>
    Asc = 1
    Dsc = -1
  End Enum

  Public Enum FocusChange
    Dn = 0
    Up = 1
  End Enum

  Public Structure PatternInfo
    Public Pattern As String
    Public ForeColor As Color
    Public BackColor As Color
    ''' <summary>Endung des Musters (".jpg"): das Muster ohne den abschließenden "/"</summary>
    Public ReadOnly Property Extension As String
      Get
        ' A Nothing pattern gives an empty string. TrimEnd removes every trailing slash, so
        ' ".JPG//" becomes ".jpg"; ToLower uses the current culture.
        Return If(Pattern, "").TrimEnd("/"c).ToLower
      End Get
    End Property
  End Structure

  ''' <summary>
  ''' The values are fixed explicitly, so adding a member does not renumber the existing ones.
  ''' </summary>
  Private Enum FileEventKind
    FileFocused = 0
    FileDeFocused = 1
    FileSelected = 2
    FileDeSelected = 3
    FilesSelected = 4
    FilesDeSelected = 5
    UnSelect = 6
    FocusedFileRenamed = 7
    FocusedFileDeleted = 8
  End Enum

  ''' <summary>
  ''' Explicit values from 0 to 7, with File_UnKnown last.
  ''' </summary>
  Private Enum MetaDataType
    Text = 0
    Thumb = 1
    Exif = 2
    IPTC = 3
    XMP = 4
    ICC = 5
    Stereo = 6
    File_UnKnown = 7
  End Enum

  Public Delegate Sub FocusedFileChangedEventHandler(ByVal Picture As PictureInfo)
  Public Delegate Sub UnSelectEventHandler()
  Public Delegate Sub NoFocusEventHandler()
  Public Delegate Sub FileFocusedEventHandler(ByVal Picture As PictureInfo)
  Public Delegate Sub FileDeSelectedEventHandler(ByVal File As FileInfo)
  Public Delegate Sub FileDeFocusedEventHandler(ByVal File As FileInfo)
  Public Delegate Sub FileSelectedEventHandler(ByVal Picture As PictureInfo)
  Public Delegate Sub FilesSelectedEventHandler(ByVal Files As FileInfo())
  Public Delegate Sub FilesDeSelectedEventHandler(ByVal Files As FileInfo())
  Public Delegate Sub FocusedFileRenamedEventHandler(ByVal OldFilePath As String, ByVal NewFilePath As String)
  Public Delegate Sub FocusedFileDeletedEventHandler(ByVal OldFilePath As String)
  Public Delegate Sub FileDeleteEventHandler(ByVal Files As String())
  Public Delegate Sub ModeChangedEventHandler(ByVal Modus As ViewMode)
  Public Delegate Sub ListUserChangedEventHandler()
  Public Delegate Sub StartDialogActionEventHandler(ByVal Instance As View, ByVal State As DialogState)
  Public Delegate Sub EndDialogActionEventHandler(ByVal Instance As View, ByVal State As DialogState)
  Public Delegate Sub SubWithNoParam()

  Private Delegate Sub DelegateWithParamInterlocked(ByVal p As Integer)
  Private Delegate Sub DelegateWithParamString(ByVal Text As String)
  Private Delegate Sub DelegateSub()
  Public Delegate Sub DelegateSubWithNoParam()
  Public Delegate Sub DelegateWithParamInteger(ByVal x As Integer)
  Public Delegate Sub DelegateWithParamBoolean(ByVal x As Boolean)
  Private Delegate Sub FileAction(ByVal Picture As PictureInfo, ByVal Index As Integer)
  Private Delegate Function FuncWithReturn() As RenraRia.File.FileInfo()
  Private Delegate Function FuncWithReturnInterlocked() As Integer
  ''' <summary>
  ''' Bundles the file array, the focused file and its index so that a FuncWithParamsAsReturn call
  ''' can return all three as one object.
  ''' </summary>
  Private Class MyComparerFuncWithParamsAsReturn
    Public Files As RenraRia.File.FileInfo()
    Public FocusedFile As RenraRia.File.FileInfo
    Public FocusedIndex As Integer
  End Class
  Private Delegate Function FuncWithParamsAsReturn(ByVal Files() As RenraRia.File.FileInfo,
                                                   ByVal FocusedFile As RenraRia.File.FileInfo,
                                                   ByVal FocusedIndex As Integer) As MyComparerFuncWithParamsAsReturn

  ''' <summary>
  ''' Takes the same three values as FuncWithParamsAsReturn, plus a flag named RemoveOutOfSync.
  ''' </summary>
  Private Delegate Sub ActionWithParams(ByVal Files() As RenraRia.File.FileInfo,
                                        ByVal FocusedFile As RenraRia.File.FileInfo,
                                        ByVal FocusedIndex As Integer,
                                        ByVal RemoveOutOfSync As Boolean)
  Private Delegate Sub FuncWithParam(ByVal Float As Integer)
  Private Delegate Sub ActionWithParamFileArray(ByVal Files() As String)
  Private Delegate Sub DelegateSetSlaveTitle(ByVal Text As String)
  Private Delegate Sub DelegateGoTo()

  ''' <summary>
  ''' Implicitly numbered from 0 like ResourceIndex, so the order of members fixes their values.
  ''' </summary>
  Public Enum FilesCaller
    AddItems
    ChangeFolder
    CreateItems
    DragDrop
    Refresh
    RefreshThumbnailsWithParam
  End Enum

  ''' <summary>
  ''' Extends the progress bar parameter so that the rotation angle travels with the other progress
  ''' settings in one object.
  ''' </summary>
  Private Class MyPictureProgressBarRotateParam : Inherits RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
    Public Degrees As RenraRia.Picture.JPEG.RotateDegrees
  End Class
  ''' <summary>
  ''' Extends the progress bar parameter in the same way, carrying the flip direction instead of an
  ''' angle.
  ''' </summary>
  Private Class MyPictureProgressBarFlipParam : Inherits RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter
    Public Flip As RenraRia.Picture.Flip
  End Class

End Class
End Namespace
