Imports RenraRia.Initialization

Namespace Thumbnail
  Partial Public Class View

#Region "Konstruktor"

    ''' <summary>
    ''' Verbindet die Dateiansicht mit der Liste, dem Verzeichnisbaum, der Statuszeile und dem Fortschrittsbalken des Hauptfensters
    ''' </summary>
    Public Sub New(ByVal FileView As ListView, ByVal DirView As DirView, ByVal Status As ToolStripLabel, ByVal Progressbar As ToolStripProgressBar)
      ' The lock objects and lists are created first, since IniMenu and Init run at the end of the
      ' constructor.
      _SyncListViewItems = New Object
      _SyncReadVirtualDir = New Object
      _InitThreadObject = New Object
      _WatchSync = New Object
      _ListViewItems = New List(Of ListViewItem)
      _DropHandler = New List(Of RenraRia.DragAndDrop.DragAndDropInterface)
      _MenuHandler = New List(Of ToolStripItem)
      mv_oFoundFiles = New List(Of RenraRia.File.FileInfo)
      _oAudioFiles = New List(Of RenraRia.File.FileInfo)
      _WatchOldRenamedList = New List(Of String)
      _WatchNewRenamedList = New List(Of String)
      mv_aColumn = New List(Of ColumnHeader)
      mv_DetailMenusWithHandles = New List(Of ToolStripMenuItem)
      mv_SearchPattern = DefaultSearchPattern()
      ' An empty sort name means Shown finds no pending sort to apply.
      mv_SortName = ""
      mv_SortDirection = Direction.Asc
      mv_ListViewIndexCompare = New ListViewItemComparer

      _SubInfoMessage = New DelegateWithParamString(AddressOf ShowSubInfo)
      _DelegateRefreshHelper = New DelegateWithParamInteger(AddressOf RefreshHelper)

      ' The controls must be stored before IniMenu, which assigns the context menu to mv_FileView,
      ' and before Init, which makes mv_FileView the watcher's synchronizing object.
      mv_FileView = FileView
      mv_DirView = DirView
      mv_Status = Status
      mv_Progressbar = Progressbar

      IniMenu()
      Init()
    End Sub

    ''' <summary>
    ''' Meldung in der Statuszeile der Dateiansicht
    ''' </summary>
    Private Sub ShowSubInfo(ByVal Text As String)
      ' Without a status label the message is dropped.
      If mv_Status IsNot Nothing Then mv_Status.Text = Text
    End Sub

    ''' <summary>
    ''' Eine Zeile der virtuellen Liste neu zeichnen
    ''' </summary>
    Private Sub RefreshHelper(ByVal Index As Integer)
      ' Indexes outside 0 to VirtualListSize minus 1 are ignored; with a size of 10, index 10 does
      ' nothing. False asks for an immediate repaint rather than only invalidating the row.
      If Index >= 0 AndAlso Index < mv_FileView.VirtualListSize Then mv_FileView.RedrawItems(Index, Index, False)
    End Sub

#End Region

#Region "Initable"

    Public Property DoInit() As Boolean Implements Initable.DoInit
      Get
        Return _DoInit
      End Get
      Set(ByVal Value As Boolean)
        _DoInit = Value
      End Set
    End Property

    Public ReadOnly Property SourceType() As System.Type Implements Initable.SourceType
      Get
        Return Me.GetType()
      End Get
    End Property

    Public Sub InitDefaults() Implements Initable.InitDefaults
      ' Forwards to the manager and does nothing before Init has created it.
      If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.InitDefaults()
    End Sub

    ''' <summary>
    ''' Die Einstellungen des Thumbnail-Managers werden erst beim nächsten Einlesen eines Ordners übernommen
    ''' </summary>
    Public Sub LoadProperties(ByVal Section As INI.Section) Implements Initable.LoadProperties
      ' The section is only stored and a flag raised, so the section object must still be usable
      ' when the delayed load runs.
      _LoadDefaultsPropertySection = Section
      _LoadDefault4ThumbNailManagerDelayed = True
    End Sub

    Public Sub ResetProperties() Implements Initable.ResetProperties
      If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.ResetProperties()
    End Sub

    Public Sub SaveProperties(ByVal Section As INI.Section) Implements Initable.SaveProperties
      If mv_ThumbManager IsNot Nothing Then mv_ThumbManager.SaveProperties(Section)
    End Sub

#End Region

#Region "Dispose"

    Public ReadOnly Property Disposed As Boolean
      Get
        Return disposedValue
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
      ' disposedValue is set first, so a second call returns at once.
      If disposedValue Then Exit Sub
      disposedValue = True
      ' mv_StopAction is raised before anything is released, so work that checks it can stop.
      mv_StopAction = True
      If mv_IOWatcher IsNot Nothing Then
        ' Events are switched off before the watcher is disposed, so no further notifications
        ' arrive.
        mv_IOWatcher.EnableRaisingEvents = False
        mv_IOWatcher.Dispose()
        mv_IOWatcher = Nothing
      End If
      If mv_ThumbManager IsNot Nothing Then
        ' The manager is stopped before it is disposed; the field keeps its reference afterwards.
        mv_ThumbManager.StopAction()
        mv_ThumbManager.Dispose()
      End If
      DisposeDefaultColorMapping(mv_Brushes)
    End Sub

#End Region

    ''' <summary>
    ''' Pinsel aus InitDefaultColorMapping (die LEDs sind LedColor); die Pinsel der Suchmuster folgen danach
    ''' </summary>
    Private Enum ThumbEnum
      ''' <summary>
      ''' Background at 7 is the last fixed entry; per the summary, the search-pattern brushes come
      ''' after it.
      ''' </summary>
      Text = 0
      NoThumb = 1
      Exif = 2
      IPTC = 3
      XMP = 4
      ICC = 5
      Mark = 6
      Background = 7
    End Enum

    ''' <summary>
    ''' Auswahl und Fokus der Liste, im UI-Thread gelesen (SaveSelectInvoke)
    ''' </summary>
    Private Class _ListViewData
      Public Files As RenraRia.File.FileInfo()
      Public FocusedFile As RenraRia.File.FileInfo
      Public FocusedIndex As Integer
    End Class

    ''' <summary>
    ''' Takes the three values a _ListViewData holds and returns one.
    ''' </summary>
    Private Delegate Function _ToInvokeItem(ByVal Files As RenraRia.File.FileInfo(), ByVal FocusedFile As RenraRia.File.FileInfo, ByVal FocusedIndex As Integer) As _ListViewData

    Partial Private Class ListViewItemComparer

      ''' <summary>
      ''' Sortierrichtung; None lässt alle Einträge gleich gelten
      ''' </summary>
      Public Property SortDirection As SortOrder
        Get
          ' mv_SortDirection here is the comparer's own integer: 1 is ascending, -1 descending,
          ' anything else None; setting None, or any other value, stores 0.
          Select Case mv_SortDirection
            Case 1 : Return SortOrder.Ascending
            Case -1 : Return SortOrder.Descending
            Case Else : Return SortOrder.None
          End Select
        End Get
        Set(ByVal value As SortOrder)
          Select Case value
            Case SortOrder.Ascending : mv_SortDirection = 1
            Case SortOrder.Descending : mv_SortDirection = -1
            Case Else : mv_SortDirection = 0
          End Select
        End Set
      End Property

    End Class

  End Class
End Namespace
