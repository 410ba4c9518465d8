' Runs a background thread that takes files one at a time from a caller-supplied cache, reads each
' picture, and fills its PictureInfo with size, metadata flags and a thumbnail. It reports each
' result through InfoReady or Error. The constructor's four delegates connect it to its owner:
' CacheGetFile yields the next file with its index and GUID, GetPictureInfo and PictureInfoAdd
' look up or register the info record, and CacheRemove drops the file once it has been handled.
' Start launches StartTask, which polls the cache until it stays empty for EmptyTimeAlive seconds
' and then raises IsReady, unless Stop ended it first.
Namespace Thumbnail
Public Class ThreadPipe_PictureInfo
    Inherits RenraRia.Threading.ThreadWrapperBase
    Implements IDisposable

    Public Delegate Sub AbortEventHandler(FileInfo As RenraRia.File.FileInfo, GUID As Date)
    ''' <summary>
    ''' Raised after a successful read, carrying the index and GUID that CacheGetFile returned for
    ''' this file.
    ''' </summary>
    Public Event InfoReady(FileInfo As RenraRia.File.FileInfo, Index As Integer, GUID As Date, Info As PictureInfo)
    Public Event Abort As AbortEventHandler
    ''' <summary>
    ''' The Info passed here has FileError set to True for read failures, but not for
    ''' FileNotSupported, which is raised before any read.
    ''' </summary>
    Public Delegate Sub ErrorEventHandler(FileName As String, Index As Integer, GUID As Date, ErrorCode As ErrCode, Info As PictureInfo)
    Public Event [Error] As ErrorEventHandler
    Public Delegate Sub IsReadyEventHandler()
    Public Event IsReady As IsReadyEventHandler

    Public Property FileInfo As RenraRia.File.FileInfo

    Public Property Index As Integer

    ''' <summary>
    ''' Filled ByRef by CacheGetFile together with Index, then passed back to CacheRemove and to
    ''' every event for the same file.
    ''' </summary>
    Public Property oGUID As Date

#Disable Warning BC42105 ' Funktion leitet nicht alle Codepfade ab
    ''' <summary>
    ''' StartTask treats a Nothing result as an empty cache and keeps polling until the idle
    ''' deadline passes.
    ''' </summary>
    Public Delegate Function CacheGetFile(ByRef Index As Integer, ByRef GUID As Date) As RenraRia.File.FileInfo
    Public Delegate Sub CacheRemove(FileName As String, GUID As Date)
#Enable Warning BC42105 ' Funktion leitet nicht alle Codepfade ab

    Public Enum ErrCode As Integer
        NoError = 0
        [Error] = 1
        FileNotNamed = 2
        FileInUse = 3
        FileNotSupported = 4
    End Enum
    Public Delegate Function GetPictureInfo(FileName As String) As PictureInfo
    Public Delegate Sub PictureInfoAdd(FileName As String, Info As PictureInfo)

    ''' <summary>
    ''' Starts as True so that the first call to Start always creates a thread.
    ''' </summary>
    Public Property IsStopped As Boolean = True

    Private _CacheGetFile As CacheGetFile
    Private _CacheRemove As CacheRemove
    Private _GetPictureInfo As GetPictureInfo
    Private _PictureInfoAdd As PictureInfoAdd

    Private _EmptyTimeAlive As Integer = 2
    Private _Priority As Threading.ThreadPriority = Threading.ThreadPriority.Highest
    ''' <summary>
    ''' Idle deadline for the polling loop; Start pushes it forward when a live thread is reused.
    ''' </summary>
    Private _dLeerlaufEnde As Date
    Private _TimeOutTime As Date

    Private _TimeOut As Integer

    Public ReadOnly Property TimeOutTime As Date
        Get
            Return Me._TimeOutTime
        End Get
    End Property

    Property TimeOut As Integer
        Get
            Return Me._TimeOut
        End Get
        Set(value As Integer)
            Me._TimeOut = value
        End Set
    End Property

    Public Sub New(ByVal PictureInfoAdd As PictureInfoAdd, ByVal GetPictureInfo As GetPictureInfo, ByVal CacheGetFile As CacheGetFile, ByVal CacheRemove As CacheRemove)
        _PictureInfoAdd = PictureInfoAdd
        _GetPictureInfo = GetPictureInfo
        _CacheGetFile = CacheGetFile
        _CacheRemove = CacheRemove
        ' Marks the worker as completed so that Kill does nothing before the first run.
        _IsCompleted = True

    End Sub

    Public Overrides Sub Start()
        ' A live, unstopped thread is reused by extending its idle window, so newly queued files
        ' are picked up without a second thread.
        If Thread Is Nothing OrElse Not (Thread.IsAlive) OrElse IsStopped Then
            Thread = New Threading.Thread(AddressOf StartTask)
            Thread.CurrentCulture = My.Application.Culture
            Thread.Start()
        Else
            _dLeerlaufEnde = Now.AddSeconds(_EmptyTimeAlive)
        End If

    End Sub

    Public Overloads Sub Start(ByVal Priority As Threading.ThreadPriority)
        _Priority = Priority
        If Thread Is Nothing OrElse Not (Thread.IsAlive) OrElse IsStopped Then
            Thread = New Threading.Thread(AddressOf StartTask)
            Thread.CurrentCulture = My.Application.Culture
            Thread.Priority = _Priority
            Thread.Start()
        Else
            _dLeerlaufEnde = Now.AddSeconds(_EmptyTimeAlive)
            ' Setting Priority on a thread that ended after the IsAlive check throws, so the error
            ' is swallowed.
            Try
                Thread.Priority = Priority
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Cooperative only: the current file finishes, the outer loop then exits, and IsReady is not
    ''' raised.
    ''' </summary>
    Public Overrides Sub [Stop]()
        IsStopped = True
    End Sub

    Public Property Priority As Threading.ThreadPriority
        Get
            Return Me._Priority
        End Get
        Set(value As Threading.ThreadPriority)
            Me._Priority = value
            Try
                ' The Try also covers the case where Start has not yet created a thread.
                If Thread.IsAlive Then Thread.Priority = _Priority
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property EmptyTimeAlive As Integer
        Get
            Return Me._EmptyTimeAlive
        End Get
        Set(value As Integer)
            ' Negative values fall back to 5 seconds, not to the default of 2; zero allows a
            ' single poll before the thread exits.
            If value < 0 Then
                _EmptyTimeAlive = 5
            Else
                _EmptyTimeAlive = value
            End If
        End Set
    End Property

    Protected Overrides Sub StartTask()
        _IsCompleted = False
        IsStopped = False
        Try
            _TimeOutTime = Now.AddSeconds(TimeOut)

            Do Until IsStopped
                ' Resetting the deadline for each file measures idle time from the last finished
                ' file, not from the start of the thread.
                _dLeerlaufEnde = Now.AddSeconds(_EmptyTimeAlive)
                Do
                    Try
                        If Disposed Then Exit Sub
                        ' Polls every 50 ms, so with EmptyTimeAlive at 2 an empty cache is checked
                        ' about 40 times before the thread exits.
                        Me._FileInfo = _CacheGetFile(Me._Index, Me._oGUID)

                        ' File exists
                        If Me._FileInfo IsNot Nothing Then Exit Do

                        If Now <= _dLeerlaufEnde Then
                            Threading.Thread.Sleep(50)
                        Else
                            ' Leaving through Finally with IsStopped still False makes the thread
                            ' raise IsReady.
                            Exit Sub
                        End If

                    Catch ex As NullReferenceException
                        ' Dispose sets the delegates to Nothing, so a call made during teardown
                        ' ends the thread here.
                        Exit Sub
                    End Try

                Loop

                Me.DoTask()

            Loop

        Finally
            ' The flag is read before it is overwritten, so IsReady fires only when work ran out,
            ' not after Stop.
            Dim wasStopped As Boolean = IsStopped
            IsStopped = True
            _IsCompleted = True

            If Not wasStopped Then
                RaiseEvent IsReady()

            End If
        End Try

    End Sub

    Public Overrides Sub Kill()
        ' Acts only while a run is in progress and not already stopping; it sets the current
        ' file's DrawInfo to NoDraw before the base Kill.
        If Not _IsCompleted Then
            If IsStopped Then Exit Sub

            If _FileInfo IsNot Nothing Then
                With _GetPictureInfo(_FileInfo.FullName())
                    .DrawInfo = Redraw.NoDraw

                End With
            End If
            MyBase.Kill()

            _IsCompleted = True
            IsStopped = True
        End If
    End Sub

    ''' <summary>
    ''' Liest das Bild der aktuellen Datei, füllt die Miniatur und die Basisdaten der PictureInfo
    ''' und meldet sie mit InfoReady (oder Error); danach wird die Datei aus dem Cache genommen.
    ''' </summary>
    Protected Overrides Sub DoTask()
        Dim fi As RenraRia.File.FileInfo = _FileInfo
        If fi Is Nothing Then Exit Sub
        Dim info As PictureInfo = _GetPictureInfo(fi.FullName)
        ' On first sight of a file, a record is created and registered so that later lookups
        ' return the same instance.
        If info Is Nothing Then
            info = New PictureInfo(fi)
            _PictureInfoAdd(fi.FullName, info)
        End If
        Try
            If Not RenraRia.Picture.Picture.TestFileType(fi.FullName) Then
                RaiseEvent [Error](fi.FullName, _Index, _oGUID, ErrCode.FileNotSupported, info)
                Exit Sub
            End If
            Using pic As New RenraRia.Picture.Picture(fi.FullName, True, False)
                With info.DBThumb
                    .Width = pic.Width
                    .Height = pic.Height
                    ' Multiplying as Long keeps the product from overflowing Integer: 50000 ×
                    ' 50000 gives 2,500,000,000, which fits in UInteger. Negative products are
                    ' clamped to 0.
                    .PixelCount = CUInt(Math.Max(0L, CLng(pic.Width) * pic.Height))
                    .HasExif = pic.HasExif()
                    .HasIPTC = pic.HasIPTC()
                    .HasXMP = pic.HasXMP()
                    .HasICC = pic.HasICC()
                    .HasXMPSideCar = pic.HasXMPSideCar()
                    .Is3D = pic.Is3D
                    Dim thumb As Image = pic.Thumbnail()
                    ' Used only when the file has no embedded thumbnail.
                    If thumb Is Nothing AndAlso pic.Image IsNot Nothing AndAlso pic.Width > 0 AndAlso pic.Height > 0 Then
                        ' Scales the longer side to at most 160. For example, 4000×3000 gives f =
                        ' 0.04 and a 160×120 result; images that are already smaller keep their
                        ' size because f is capped at 1.
                        Dim f As Double = Math.Min(1.0, 160.0 / Math.Max(pic.Width, pic.Height))
                        ' Max(1, …) keeps thin images valid: 4000×10 would give a height of 0,
                        ' which becomes 1.
                        thumb = pic.Image.GetThumbnailImage(Math.Max(1, CInt(pic.Width * f)), Math.Max(1, CInt(pic.Height * f)), _fcallback, _fcallbackData)
                    End If
                    .Image = thumb
                End With
            End Using
            info.FileError = False
            RaiseEvent InfoReady(fi, _Index, _oGUID, info)
        Catch ex As IO.IOException
            info.FileError = True
            RaiseEvent [Error](fi.FullName, _Index, _oGUID, ErrCode.FileInUse, info)
        Catch ex As Exception
            info.FileError = True
            RaiseEvent [Error](fi.FullName, _Index, _oGUID, ErrCode.Error, info)
        Finally
            ' Runs on every path, including the unsupported-type exit, so each fetched file is
            ' handed back to the cache exactly once.
            If _CacheRemove IsNot Nothing Then _CacheRemove(fi.FullName, _oGUID)
        End Try
    End Sub

    Private Function ThumbnailAbortCallback() As Boolean
        Return True

    End Function

    ''' <summary>
    ''' GetThumbnailImage requires an abort callback and data pointer; these are created once and
    ''' reused for every file.
    ''' </summary>
    Private _fcallback As New Image.GetThumbnailImageAbort(AddressOf ThumbnailAbortCallback)

    Private _fcallbackData As New IntPtr()

    Public Property [Disposed] As Boolean = False

    ' The core Dispose method that does the actual work.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

        ' Setting the delegates to Nothing makes a running StartTask fail on its next cache call
        ' and exit. Stop only sets the flag, and the thread is released without being joined.
        If Not Me._Disposed Then
            If disposing Then
                ' Dispose managed resources here.
                _GetPictureInfo = Nothing
                _CacheRemove = Nothing
                _CacheGetFile = Nothing

                Try
                    If Not IsStopped Then [Stop]()
                    Me.Thread = Nothing
                Catch ex As Threading.ThreadAbortException

                End Try
            End If

            ' Release unmanaged resources here.
            ' ( remember that this code is not run inside a Critical Finalizer! )
        End If

        ' Set outside the check, so repeated Dispose calls simply leave the flag True.
        Me._Disposed = True

    End Sub

    ' Add this new Overloads so users of your class can call Dispose
    ' without passing a parameter.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Calls the core Dispose method, passing a 'True' parameter
        Dispose(True)

        ' Tell the garbage collector not to call the finalizer for this
        ' object, because there is nothing left for the finalizer to do
        ' for this object.
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
