Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports RenraRia.Roots.Microsoft.WindowsAPICodePack.Shell
Imports System.Windows.Threading
Imports RenraRia.IO.Compression
Imports RenraRia.Initialization
Imports RenraRia.Localization

Namespace Thumbnail
    Partial Public Class View : Implements IDisposable, Initable, RenraRia.Localization.ILocalizationResource

#Region "Class Member"
#Region "Public Member"

#Region "Events"

#End Region

#End Region


#Region "Private Member"

        ' GUID des ThumbnailViews, damit keine alten Daten hineinpfuschen!
        ' Wird bei jedem Füllen des Views (dem Befüllen mit Verzeichnisinhalt) neu generiert


        ' der Thumbmanager ist evtl. noch nicht geladen
        ' Wird 1x ausgeführt, wenn der ThumbnailManager geladen ist

#End Region
#End Region


#Region "Public Methods"

        ''' <summary>WatcherFS ist Aktiv</summary>
        ''' <remarks>Während des Lesen und File´s löschen erfolgt folgende Eigenschaft für 
        ''' sämtliche mit der DirView verbundenen Controls deaktiviert</remarks>
        Public Property FileSystemAction() As Boolean
            Get
                Return mv_SuspendRefresh
            End Get
            Set(ByVal value As Boolean)

                mv_SuspendRefresh = value

                If mv_SuspendRefresh = True Then

                    Select Case mv_Mode

                        Case ViewMode.DirectoryList

                            Try
                                mv_IOWatcher.EnableRaisingEvents = True
                            Catch

                            End Try

                    End Select

                Else
                    Select Case mv_Mode

                        Case ViewMode.DirectoryList

                            Try
                                mv_IOWatcher.EnableRaisingEvents = False
                            Catch

                            End Try

                    End Select
                End If

            End Set
        End Property


        Public ReadOnly Property FilePattern() As PatternInfo()
            Get

                Return mv_SearchPattern
            End Get
        End Property


        Public Function SelectedFiles() As RenraRia.File.FileInfo()

            Try
                If Not mv_FileView Is Nothing AndAlso
                  mv_FileView.IsHandleCreated = True Then

                    Return DirectCast(mv_FileView.Invoke(New FuncWithReturn(AddressOf _SelectedFiles)),
                                      Global.RenraRia.File.FileInfo())

                Else
                    Return _SelectedFiles()

                End If

            Catch
                Return New RenraRia.File.FileInfo() {}

            End Try

        End Function

        Private Function _SelectedFiles() As RenraRia.File.FileInfo()

            Dim iCount As Integer
            Dim Files() As RenraRia.File.FileInfo
            Dim SelectedIndex As Integer
            Dim oSelectedIndices As ListView.SelectedIndexCollection = mv_FileView.SelectedIndices

            ReDim Files(oSelectedIndices.Count - 1)

            Try

                mv_FileView.UseWaitCursor = True

                iCount = 0
                For Each SelectedIndex In mv_FileView.SelectedIndices

                    Files(iCount) = TryCast(_ListViewItems(SelectedIndex).Tag, PictureInfo).FileInfo
                    iCount += 1

                Next

                Return Files

            Catch ex As NullReferenceException
                Return New RenraRia.File.FileInfo() {}

            Catch ex As ArgumentException
                Return New RenraRia.File.FileInfo() {}

            Finally
                mv_FileView.UseWaitCursor = False

            End Try

        End Function

        Public Function SelectedFilesCount() As Integer

            Return CInt(mv_FileView.Invoke(New FuncWithReturnInterlocked(AddressOf _SelectedFilesCount)))

        End Function

        Private Function _SelectedFilesCount() As Integer

            Return mv_FileView.SelectedIndices.Count

        End Function


        Public Function ItemCount() As Integer

            Return CInt(mv_FileView.Invoke(New FuncWithReturnInterlocked(AddressOf _ItemCount)))

        End Function

        Private Function _ItemCount() As Integer

            Return mv_FileView.Items.Count

        End Function


        Public Function Files() As RenraRia.File.FileInfo()

            Return DirectCast(mv_FileView.Invoke(New FuncWithReturn(AddressOf _Files)),
                              Global.RenraRia.File.FileInfo())

        End Function

        Private Overloads Function _Files() As RenraRia.File.FileInfo()

            Dim oList As ListView

            Dim bEnabled As Boolean
            Dim bUseWaitCursor As Boolean


            oList = mv_FileView

            bEnabled = oList.Enabled
            bUseWaitCursor = oList.UseWaitCursor

            oList.UseWaitCursor = True

            Try

                Dim oFiles As List(Of RenraRia.File.FileInfo)

                mv_FileView.Enabled = False

                oFiles = New List(Of RenraRia.File.FileInfo)

                For Each oListItem As ListViewItem In _ListViewItems

                    If Not oListItem Is Nothing Then

                        Dim oPicture As PictureInfo

                        oPicture = TryCast(oListItem.Tag, PictureInfo)

                        If Not oPicture Is Nothing Then

                            oFiles.Add(oPicture.FileInfo)
                        End If

                    End If

                Next

                Return oFiles.ToArray

            Finally
                oList.Enabled = bEnabled
                oList.UseWaitCursor = bUseWaitCursor

            End Try

        End Function


        ''' <summary>Settings all Item´s selected</summary>
        Public Sub SelectAll()

            mv_FileView.Invoke(New DelegateSubWithNoParam(AddressOf _SelectAll))

        End Sub

        Private Sub _SelectAll()

            Dim iCount As Integer

            ' Alle selection anzeigen
            mv_FileView.SuspendLayout()

            For iCount = 0 To mv_FileView.Items.Count - 1
                mv_FileView.SelectedIndices.Add(iCount)
            Next

            mv_FileView.ResumeLayout()

        End Sub

        Private Sub _DeselectAll()
            With mv_FileView
                .SuspendLayout()
                Try
                    .SelectedIndices.Clear()
                Catch
                Finally
                    .ResumeLayout()
                End Try
            End With
        End Sub


        ''' <summary>Setting Focus to named File if exists</summary>
        ''' <param name="Path">Folder where to Select the next File</param>
        Public Sub ViewPath(Optional ByVal Path As String = "")

            If mv_DirView Is Nothing Then

                If String.IsNullOrEmpty(Path) Then Return

                InitializeProc(Path, Nothing)

            Else

                Try

                    ' Aus irgendeinem Grund bekommt das DirView-Control kein
                    ' ChangeFolder-Signal weitergeleitet, das wir aber zur Aktualisierung
                    ' brauchen
                    ' Wir übergeben somit parallel direkt aus Handle_ChangeFolder Sender auf mv_DirView
                    ' als Parameter an LoadFiles(sender)

                    RemoveHandler mv_DirView.ChangeFolder, AddressOf InitializeProc

                    If String.IsNullOrEmpty(Path) Then
                        Path = mv_DirView.Path()
                    End If
                    mv_DirView.SelectPath(Path, False)
                    InitializeProc(Path, mv_DirView.PathNode())

                Finally

                    AddHandler mv_DirView.ChangeFolder, AddressOf InitializeProc

                End Try

            End If

        End Sub

#Region "Create Items"

        Public Sub CreateItems(ByVal Files() As RenraRia.File.FileInfo)
            CreateItems(Files, Nothing)
        End Sub


        Public Sub CreateItems(ByVal Files() As RenraRia.File.FileInfo,
                               ByVal PathInfo As String)

            Dim exc As Exception

            If Disposed = True Then Return

            If PathInfo Is Nothing Then

                PathInfo = _Resources(110)
            End If

            ' Beim Start von IxteRio wird dieses Control schon viel früher geladen als alle anderen Controls
            ' Der Style-Manager (der die ThumbnailData zeichnet) wird jedoch erst später geladen
            ' Daher muss die Methode Me.Initialize() blockierend in einer Dauerschleife warten
            '  bis alles für diese Methode von Control geladen ist.
            If _InitReady = False Then
                Do

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(50)

                    If _InitReady = True Then

                        Exit Do

                    End If

                Loop

            End If

            If _LoadDefault4ThumbNailManagerDelayed = True Then

                _LoadDefault4ThumbNailManagerDelayed = False
                mv_ThumbManager.LoadProperties(_LoadDefaultsPropertySection)
            End If

            ' All seems ok, let's go and read

            ' Setze GUID durch Datum
            Me._GUID = Now()

            ResetFileQueue()

            ' Entfernen alle Items; Backgroundbild, es sei denn GUI
            ' default Item mit Text
            RemoveAllFileItems(True)

            ' Clear all storedfileinfo's
            ClearStoredFileInfo(True, _Resources(ResourceIndex.StateNoHit))

            RaiseEvent NoFocus()

            ' settings active Pane , to need Action for File-Infos
            ActivatePane()

            Mode = ViewMode.PictureList

            ' Aktuelle und schon in der Queue stehende Daten löschen
            '  und zusätzlich alle Cover löschen, die sonst noch ausgeführt
            '  werden würden
            ' ThumbManger hat ein GUID im Queue, und das darf nicht gelöscht 
            '  werden, das wird dann schon zur Darstellung von File-Infos verwendet
            ' Für mv_ThumbManager zuständig die Files abzulesen und Thumbnails zu 
            '  erstellen
            mv_StopAction = True
            mv_ThumbManager.StopAction()

            If Not mv_DirView Is Nothing Then

                ' Direktanzeigen direkt aufrufen ohne Warten auf einen MouseKlick
                mv_DirView.RefreshOnNextMouseClick()

            End If

            RaiseEvent ModeChanged(Thumbnail.View.ViewMode.PictureList)

            Try
                If Not mv_DirView Is Nothing Then
                    mv_DirView.StatusSet(PathInfo, Color.Blue)
                End If
            Catch ex As Exception
                exc = ex
            End Try


            Try

                mv_IOWatcher.BeginInit()
                mv_IOWatcher.EnableRaisingEvents = False

            Finally

                mv_IOWatcher.EndInit()

            End Try

            mv_FileView.VirtualListSize = 0

            Me.mv_VirtualListCount = 0

            SyncLock _SyncListViewItems

                _ListViewItems.Clear()
            End SyncLock


            mv_VirtualAdd = False

            LoadFiles(Files, mv_SearchPattern, Me._GUID, True)


            If Not mv_Status Is Nothing AndAlso
              (Files Is Nothing OrElse
              Files.Length = 0) Then

                mv_Status.Text = _Resources(ResourceIndex.StateNoHit)
            End If

        End Sub


        Public Sub CreateItems(ByVal oPictures() As PictureInfo, Optional ByVal PathInfo As String = Nothing)

            Dim exc As Exception

            If Disposed = True Then Return

            If PathInfo Is Nothing Then

                PathInfo = _Resources(110)
            End If


            ' Beim Start von IxteRio wird dieses Control schon viel früher geladen als alle anderen Controls
            ' Der Style-Manager (der die ThumbnailData zeichnet) wird jedoch erst später geladen
            ' Daher muss die Methode Me.Initialize() blockierend in einer Dauerschleife warten
            '  bis alles für diese Methode von Control geladen ist.
            If _InitReady = False Then
                Do

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(50)

                    If _InitReady = True Then

                        Exit Do

                    End If

                Loop

            End If

            If _LoadDefault4ThumbNailManagerDelayed = True Then

                _LoadDefault4ThumbNailManagerDelayed = False
                mv_ThumbManager.LoadProperties(_LoadDefaultsPropertySection)
            End If

            ' All seems ok, let's go and read

            ' Setze GUID durch Datum
            Me._GUID = Now()

            ResetFileQueue()

            ' Entfernen alle Items; Backgroundbild, es sei denn GUI
            ' default Item mit Text
            RemoveAllFileItems(True)

            ' Clear all storedfileinfo's
            ClearStoredFileInfo(True, _Resources(ResourceIndex.StateNoHit))

            RaiseEvent NoFocus()

            ' settings active Pane , to need Action for File-Infos
            ActivatePane()

            Mode = ViewMode.PictureList

            ' Aktuelle und schon in der Queue stehende Daten löschen
            '  und zusätzlich alle Cover löschen, die sonst noch ausgeführt
            '  werden würden
            ' ThumbManger hat ein GUID im Queue, und das darf nicht gelöscht 
            '  werden, das wird dann schon zur Darstellung von File-Infos verwendet
            ' Für mv_ThumbManager zuständig die Files abzulesen und Thumbnails zu 
            '  erstellen
            mv_StopAction = True
            mv_ThumbManager.StopAction()

            If Not mv_DirView Is Nothing Then

                ' Direktanzeigen direkt aufrufen ohne Warten auf einen MouseKlick
                mv_DirView.RefreshOnNextMouseClick()

            End If

            RaiseEvent ModeChanged(Thumbnail.View.ViewMode.PictureList)

            Try
                If Not mv_DirView Is Nothing Then
                    mv_DirView.StatusSet(PathInfo, Color.Blue)
                End If
            Catch ex As Exception
                exc = ex
            End Try


            Try

                mv_IOWatcher.BeginInit()
                mv_IOWatcher.EnableRaisingEvents = False

            Finally

                mv_IOWatcher.EndInit()

            End Try

            mv_FileView.VirtualListSize = 0

            Me.mv_VirtualListCount = 0

            SyncLock _SyncListViewItems

                _ListViewItems.Clear()
            End SyncLock


            mv_VirtualAdd = False

            LoadFiles(PictureInfo.FileInfoJoin(oPictures), mv_SearchPattern, Me._GUID, True)


            If Not mv_Status Is Nothing AndAlso
              (oPictures Is Nothing OrElse
              oPictures.Length = 0) Then

                mv_Status.Text = _Resources(ResourceIndex.StateNoHit)
            End If


        End Sub


        Public Sub CreateItems(ByVal Files() As String, Optional ByVal PathInfo As String = Nothing)

            Dim exc1 As Exception
            Dim exc2 As Exception

            If Disposed = True Then Return

            If PathInfo Is Nothing Then

                PathInfo = _Resources(110)
            End If


            ' Beim Start von IxteRio wird dieses Control schon viel früher geladen als alle anderen Controls
            ' Der Style-Manager (der die ThumbnailData zeichnet) wird jedoch erst später geladen
            ' Daher muss die Methode Me.Initialize() blockierend in einer Dauerschleife warten
            '  bis alles für diese Methode von Control geladen ist.
            If _InitReady = False Then
                Do

                    Application.DoEvents()
                    System.Threading.Thread.Sleep(50)

                    If _InitReady = True Then

                        Exit Do

                    End If

                Loop

            End If

            If _LoadDefault4ThumbNailManagerDelayed = True Then

                _LoadDefault4ThumbNailManagerDelayed = False
                mv_ThumbManager.LoadProperties(_LoadDefaultsPropertySection)
            End If

            ' All seems ok, let's go and read

            ' Setze GUID durch Datum
            Me._GUID = Now()

            ResetFileQueue()

            ' Entfernen alle Items; Background_Bild, es sei denn GUI
            ' default Item mit Text
            RemoveAllFileItems(True)


            ' Clear all storedfileinfo's
            ClearStoredFileInfo(True, _Resources(ResourceIndex.StateNoHit))

            RaiseEvent NoFocus()

            ActivatePane()

            ' Aktuelle und schon in der Queue stehende Daten löschen
            '  und zusätzlich alle Cover löschen, die sonst noch ausgeführt
            '  werden würden
            ' ThumbManger hat ein GUID im Queue, und das darf nicht gelöscht 
            '  werden, das wird dann schon zur Darstellung von File-Infos verwendet
            ' Für mv_ThumbManager zuständig die Files abzulesen und Thumbnails zu 
            '  erstellen

            Mode = ViewMode.PictureList
            mv_StopAction = True
            mv_ThumbManager.StopAction()

            If Not mv_DirView Is Nothing Then

                ' Direktanzeigen direkt aufrufen ohne Warten auf einen MouseKlick
                mv_DirView.RefreshOnNextMouseClick()

            End If

            RaiseEvent ModeChanged(Thumbnail.View.ViewMode.PictureList)

            Try
                If Not mv_DirView Is Nothing Then
                    mv_DirView.StatusSet(PathInfo, Color.Blue)
                End If
            Catch ex As Exception
                exc1 = ex
            End Try


            Try

                mv_IOWatcher.BeginInit()
                mv_IOWatcher.EnableRaisingEvents = False

            Finally

                mv_IOWatcher.EndInit()

            End Try


            mv_FileView.VirtualListSize = 0

            Me.mv_VirtualListCount = 0

            SyncLock _SyncListViewItems

                _ListViewItems.Clear()
            End SyncLock

            mv_VirtualAdd = False

            StartSearch(Files, mv_SearchPattern, Me._GUID, True)


            If mv_Mode <> ViewMode.PictureList Then

                Mode = ViewMode.PictureList

                Try
                    If Not mv_DirView Is Nothing Then
                        mv_DirView.StatusSet(PathInfo, Color.Blue)
                    End If
                Catch ex As Exception
                    exc2 = ex
                End Try

            End If

            If Not mv_Status Is Nothing AndAlso
              (Files Is Nothing OrElse
              Files.Length = 0) Then

                mv_Status.Text = _Resources(ResourceIndex.StateNoHit)

            End If


        End Sub
#End Region


        Public Function AddItems(ByVal oFiles() As String) As Boolean


            If mv_Mode <> ViewMode.PictureList Then Mode = ViewMode.PictureList

            If Not mv_DirView Is Nothing Then

                ' Direktanzeigen direkt aufrufen ohne Warten auf einen MouseKlick
                mv_DirView.RefreshOnNextMouseClick()

            End If


            RaiseEvent ModeChanged(Thumbnail.View.ViewMode.PictureList)


            If mv_oFoundFiles.Count > 0 Then Return False

            Try

                mv_FileView.SuspendLayout()

                If Not mv_Status Is Nothing Then

                    mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_VirtualListCount

                End If

                Return StartSearch(oFiles, mv_SearchPattern, Me._GUID, True)

            Finally
                mv_FileView.ResumeLayout()

            End Try

        End Function


        Public Function AddItems(ByVal Files() As RenraRia.File.FileInfo) As Boolean

            If mv_Mode <> ViewMode.PictureList Then Mode = ViewMode.PictureList


            If Not mv_DirView Is Nothing Then

                ' Direktanzeigen direkt aufrufen ohne Warten auf einen MouseKlick
                mv_DirView.RefreshOnNextMouseClick()

            End If


            RaiseEvent ModeChanged(Thumbnail.View.ViewMode.PictureList)


            If mv_oFoundFiles.Count > 0 Then Return False

            Try

                mv_FileView.SuspendLayout()

                If Not mv_Status Is Nothing Then

                    mv_Status.Text = mv_FileView.SelectedIndices.Count & ";" & mv_VirtualListCount

                End If

                Return LoadFiles(Files, mv_SearchPattern, Me._GUID, True)

            Finally
                mv_FileView.ResumeLayout()

            End Try

        End Function


        Public Function RemoveItems() As RenraRia.File.FileInfo()

            Return DirectCast(mv_FileView.Invoke(New FuncWithReturn(AddressOf _RemoveItems)),
                              Global.RenraRia.File.FileInfo())

        End Function

        Private Function _RemoveItems() As RenraRia.File.FileInfo()
            Dim oPictures As List(Of RenraRia.File.FileInfo)
            Dim iIndexToStore As List(Of Integer)

            oPictures = New List(Of RenraRia.File.FileInfo)
            iIndexToStore = New List(Of Integer)

            ' Alle Indexer sammeln zum Löschen
            With mv_FileView

                Try

                    If .IsDisposed Then
                        Return oPictures.ToArray
                    End If

                    .UseWaitCursor = True
                    .SuspendLayout()

                    Dim iIndex As Integer
                    Dim oPicture As PictureInfo

                    For Each iIndex In .SelectedIndices

                        oPicture = TryCast(_ListViewItems.Item(iIndex).Tag,
                                           PictureInfo)

                        If Not oPicture Is Nothing Then


                            oPictures.Add(oPicture.FileInfo)
                            iIndexToStore.Add(iIndex)
                        End If

                    Next

                    ' Sortieren aufwärts der Indexer
                    iIndexToStore.Sort()

                    mv_VirtualListCount = mv_VirtualListCount - iIndexToStore.Count

                    .VirtualListSize = mv_VirtualListCount

                    For iDecr As Integer = iIndexToStore.Count - 1 To 0 Step -1
                        SyncLock _SyncListViewItems
                            _ListViewItems.RemoveAt(iIndexToStore.Item(iDecr))
                        End SyncLock
                    Next

                    .Refresh()

                    .SelectedIndices.Clear()

                    Dim oFocusedItem As ListViewItem

                    oFocusedItem = mv_FileView.FocusedItem


                    If Not oFocusedItem Is Nothing Then

                        .SelectedIndices.Add(oFocusedItem.Index)

                        ' Fokus setzen
                        SetFileFocus(oFocusedItem.Name, True, False)

                    End If

                    ' Info und UserChangedEvent an Public-Klasse rufen 
                    UpdateStatusInfo()
                    RaiseEvent ListUserChanged()

                    Return oPictures.ToArray

                Catch ex As NullReferenceException
                    Return oPictures.ToArray

                Catch ex As ArgumentException
                    Return oPictures.ToArray

                Finally
                    oPictures.Clear()
                    iIndexToStore.Clear()
                    .Update()
                    .ResumeLayout()
                    .UseWaitCursor = False

                End Try

            End With

        End Function


#End Region

        ''' <summary>Formatieren von INT64 in Volume-Format</summary>
        ''' <param name="Size"></param>
        ''' <returns></returns>
        Public Shared Function FormatBytes(ByVal Size As Int64) As String

            Dim sFormat As String

            sFormat = ""

            Dim fSize As Double
            fSize = CDbl(Size)

            sFormat = ""

            If fSize >= 1024 Then

                fSize = fSize / 1024
                sFormat = " KB"

            End If

            If fSize >= 1024 Then

                fSize = fSize / 1024
                sFormat = " MB"

            End If

            If fSize >= 1024 Then

                fSize = fSize / 1024
                sFormat = " GB"

            End If

            If sFormat = "" Then

                Return FormatNumber(fSize, 0, TriState.True, TriState.False, TriState.UseDefault) & sFormat

            Else

                Return FormatNumber(fSize, 2, TriState.True, TriState.False, TriState.UseDefault) & sFormat

            End If

        End Function


        Public Shared Function FormatPixelSize(ByVal Size As Int64) As String

            Dim sFormat As String

            sFormat = ""

            Dim fSize As Double
            fSize = CDbl(Size)

            sFormat = ""

            If fSize >= 1000 Then

                fSize = fSize / 1000
                sFormat = " K"

            End If

            If fSize >= 1000 Then

                fSize = fSize / 1000
                sFormat = " M"

            End If

            If fSize >= 1000 Then

                fSize = fSize / 1000
                sFormat = " G"

            End If

            If sFormat = "" Then

                Return FormatNumber(fSize, 0, TriState.True, TriState.False, TriState.UseDefault) & sFormat

            Else

                Return FormatNumber(fSize, 1, TriState.True, TriState.False, TriState.UseDefault) & sFormat

            End If


        End Function


    End Class
End Namespace
