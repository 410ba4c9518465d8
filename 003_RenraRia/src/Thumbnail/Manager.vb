' Builds and caches picture details and thumbnails for files, and hands the slow work to a pool of
' ThreadPipe_PictureInfo workers. Callers queue a file with ApplyPictureInfo, which stores a
' FileInfoIndex in _CacheFileNames through CacheTest and starts an idle pipe. Each pipe calls back
' through the delegates given at construction to take files from the queue, read and store
' PictureInfo entries in the _PictureInfo table, and remove finished entries. Pipe results come
' back as events and are raised again as this class's events. When the queue runs empty,
' CacheEmpty starts a delayed background pass that compresses or evicts thumbnails; CacheInUse
' cancels it. A shared registry maps requesting objects to instances, and the thread count is
' saved and loaded through Initable.
Imports System.Threading
Imports RenraRia.File

Namespace Thumbnail
Partial Public Class Manager
	Implements IDisposable
	Implements RenraRia.Initialization.Initable

#Region "Declaration"

#Region "Class Events"

	''' <summary>
	''' Raised from p_InfoReady when a pipe has finished a file; the GUID identifies the request
	''' batch and Index the caller's position.
	''' </summary>
	Public Event PictureInfoReady(PictureInfo As PictureInfo, Index As Integer, GUID As DateTime)
	''' <summary>
	''' Raised from BasicPictureInfo with cached or freshly created data before any thumbnail work
	''' is done.
	''' </summary>
	Public Event PictureInfoTemporaryReady(PictureInfo As PictureInfo, Index As Integer, GUID As DateTime)
	Public Event PictureInfoError(PictureInfo As PictureInfo, Index As Integer, GUID As DateTime)
	Public Event PictureInfoNotReady(PictureInfo As PictureInfo, Index As Integer, GUID As DateTime)
	''' <summary>
	''' Raised by BasicPictureInfo(State) only when the whole batch ran to the end without being
	''' stopped.
	''' </summary>
	Public Event PictureBasicReady(GUID As DateTime)
	''' <summary>
	''' Handled by _CacheCompression in this class, which schedules the delayed compression pass.
	''' </summary>
	Public Event CacheEmpty()
	''' <summary>
	''' Handled by ThreadsStopped, which tells a pending or running compression pass to cancel.
	''' </summary>
	Public Event CacheInUse()

#End Region

#Region "Class Variables"

	Private mv_SaveBaseName As String

	Private mv_SavePath As String

	''' <summary>
	''' Filled from CPUCount for each new instance, so each construction also writes the CPU check
	''' to the log.
	''' </summary>
	Private mv_CPUCount As Integer = CPUCount()

	''' <summary>
	''' Upper bound of the _Pipes array, which is one less than the number of pipes.
	''' </summary>
	Private mv_CPUsUsed As Integer = 0

	''' <summary>
	''' True while the pipe count comes from the CPU count; the Threads getter then returns -1.
	''' </summary>
	Private mv_bThreadsAuto As Boolean = True

	''' <summary>
	''' Closed and released in Dispose when set.
	''' </summary>
	Private mv_IODBIndex As IO.FileStream

	Private mv_IODBThumb As IO.FileStream

	''' <summary>
	''' Starts as an empty array, so GetUpperBound(0) is -1 and loops over it do nothing until the
	''' constructor sizes it.
	''' </summary>
	Private _Pipes() As ThreadPipe_PictureInfo = New ThreadPipe_PictureInfo() {}

	Private mv_ThreadRunPos As Integer

	''' <summary>
	''' Lock for writes to _PictureInfo; reads through PictureInfoGet and the Item lookups do not
	''' take it.
	''' </summary>
	Private mv_PictureInfoSyncLoc As New Object

	''' <summary>
	''' True only for the moment the Threads setter swaps arrays; ApplyPictureInfo returns Abort
	''' while it is set.
	''' </summary>
	Private mv_bThreadChange As Boolean = False

	''' <summary>
	''' StopAction sets mv_StopAction only while this is True, which BasicPictureInfo(State)
	''' arranges for the length of its batch.
	''' </summary>
	Private mv_AcceptStopAction As Boolean = False

	Private mv_StopAction As Boolean = False

	''' <summary>
	''' Ticks every 500 ms and runs _Cycle on a thread-pool thread.
	''' </summary>
	Dim WithEvents _Timer As New Timers.Timer(500)

	''' <summary>
	''' Maps a file's full path to its PictureInfo.
	''' </summary>
	Private _PictureInfo As New Hashtable

	Private mv_SortName As String

	''' <summary>
	''' Queue of files waiting for a pipe; guarded by mv_CacheThreadSynchronize, and CacheGetFile
	''' takes entries from its end.
	''' </summary>
	Private _CacheFileNames As New List(Of FileInfoIndex)

	Private mv_Sort As Sort = Sort.DetailName

	Private _SynchronizeReady As New Object

	Private mv_CacheThreadSynchronize As New Object

	Private mv_CacheStringSynchronize As New Object

	''' <summary>
	''' Volume label or host found by StartPictureInfoFromVolume, copied into DBInfo.VolumeName by
	''' Rename, Update and ValidatePicInfo.
	''' </summary>
	Private mv_TestDriveVolume As String

	''' <summary>
	''' Path root seen last by StartPictureInfoFromVolume; the same root again returns IsReady
	''' without a new drive check.
	''' </summary>
	Private mv_TestDrive As String

	''' <summary>
	''' Serializes starting and stopping of pipes in ApplyPictureInfo, _ThreadStop and _ThreadClose.
	''' </summary>
	Private SyncStart As New Object

	Private mv_Disposed As Boolean = False

	''' <summary>
	''' Each tuple holds a manager and the object that asked for it. The constructor adds an entry
	''' with Nothing, and CreateInstance adds a second one with its requester, so one manager can
	''' appear more than once; Dispose removes all of them.
	''' </summary>
	Protected Shared __ThumbManagers As New List(Of Tuple(Of Manager, Object))

	''' <summary>
	''' Shared by all instances; CacheTest holds the name here while it works and returns True at
	''' once if the same name comes in again meanwhile.
	''' </summary>
	Private Shared _CacheTestLastFileName As String = ""

	Private WithEvents _oThumbCompressWork As System.ComponentModel.BackgroundWorker = Nothing

	Private _StopCompressWork As Boolean

	''' <summary>
	''' Time after which the compression worker may start; each CacheEmpty pushes it forward by
	''' _CompressWorkDelay seconds.
	''' </summary>
	Private _StartCompressWork As DateTime

	Private _CompressWorkDelay As Integer = 30

	''' <summary>
	''' Minutes, compared by DateDiff with the time a thumbnail image was last read; easy and empty
	''' thumbnails older than this are evicted.
	''' </summary>
	Private _CacheClearEasyDelay As Integer = 10

	''' <summary>
	''' Minutes for normal difficulty thumbnails before eviction.
	''' </summary>
	Private _CacheClearNormalDelay As Integer = 60

	''' <summary>
	''' Minutes for extreme difficulty thumbnails before eviction.
	''' </summary>
	Private _CacheClearHeavyDelay As Integer = 120

	''' <summary>
	''' Thread count captured by InitDefaults; it is -1 when the pipe count was automatic at that
	''' time.
	''' </summary>
	Private _DefaultThreadCounts As Integer = 1

	Private _DefaultsLoaded As Boolean = False

	Private _DoInit As Boolean

#End Region

#End Region

#Region "Constructor"

	''' <summary>
	''' Keeps the log line readable when a name or path is Nothing, for which it writes "-".
	''' </summary>
	Private Function _SafeText(Text As String) As String
		If Text IsNot Nothing Then Return Text
		Return "-"
	End Function

	''' <summary>
	''' Builds one pipe per slot, each wired to this instance's queue and table callbacks and
	''' events. The timer starts before the pipes exist, which is harmless because _Pipes is still
	''' an empty array and _Cycle then finds an empty queue.
	''' </summary>
	Public Sub New(Name As String, Path As String)
		MyBase.New()

		DoInit = False

		AppFunctions.ProtokollAppendText("New ThumbnailManager Created. Name: " & _SafeText(Name) & " Path: " & _SafeText(Path))

		mv_SaveBaseName = Name
		mv_SavePath = Path

		' Leaves two cores free: 8 cores give an upper bound of 6 and so 7 pipes; one core gives
		' -1, raised to 0, so one pipe.
		mv_CPUsUsed = mv_CPUCount - 2
		If mv_CPUsUsed = -1 Then mv_CPUsUsed = 0

		_Timer.Start()
		' Logs the number of pipes about to be built, which is the upper bound plus one.
		AppFunctions.ProtokollAppendText("CPUs Found: " & (mv_CPUsUsed + 1).ToString)
		ReDim _Pipes(mv_CPUsUsed)
		For l_Loop1 As Integer = 0 To _Pipes.GetUpperBound(0)
			_Pipes(l_Loop1) = New ThreadPipe_PictureInfo(AddressOf PictureInfoAdded, AddressOf PictureInfoGet, AddressOf CacheGetFile, AddressOf CacheRemove)
			AddPipeEvents(_Pipes(l_Loop1))
		Next

		AppFunctions.ProtokollAppendText("")

		Load()

		' Registers the instance with no requester; CreateInstance adds its own entry on top.
		__ThumbManagers.Add(New Tuple(Of Manager, Object)(Me, Nothing))
	End Sub

#End Region

#Region "Static Functions"

	''' <summary>
	''' With more than one registry entry and no force, an existing manager is reused: first one
	''' tied to the same requester, then one with the same name and path, else the first in the
	''' list. Example: the first call finds an empty list, builds a manager and leaves two entries
	''' (the constructor's and this one), so every later unforced call returns an existing instance.
	''' </summary>
	Public Shared Function CreateInstance(_Initer As Object, Optional bForce As Boolean = False, Optional Name As String = "Base", Optional Path As String = Nothing) As Manager
		Dim _CurInstance As Manager

		If __ThumbManagers.Count > 1 AndAlso bForce = False Then
			Dim pos As Integer = __ThumbManagers.FindIndex(Function(tIter) tIter.Item2 Is _Initer)
			If pos > -1 Then
				Return __ThumbManagers.Item(pos).Item1
			End If

			pos = __ThumbManagers.FindIndex(Function(tIter) tIter.Item1.mv_SaveBaseName = Name AndAlso tIter.Item1.mv_SavePath = Path)
			If pos > -1 Then
				Return __ThumbManagers.Item(pos).Item1
			End If

			Return __ThumbManagers(0).Item1
		End If

		_CurInstance = New Manager(Name, Path)
		__ThumbManagers.Add(New Tuple(Of Manager, Object)(_CurInstance, _Initer))
		Return _CurInstance
	End Function

	''' <summary>
	''' Removes only the entry pairing this manager with this requester; the manager is stopped and
	''' disposed even if other entries still point to it.
	''' </summary>
	Public Shared Function DestroyInstance(_ThumbManager As Manager, _Initer As Object) As Boolean
		Dim pos As Integer = __ThumbManagers.FindIndex(Function(tIter) tIter.Item1 Is _ThumbManager AndAlso tIter.Item2 Is _Initer)
		If pos = -1 Then Return False
		__ThumbManagers.RemoveAt(pos)
		If _ThumbManager.Disposed = False Then
			_ThumbManager.StopAction()
			_ThumbManager.Dispose()
		End If
		Return True
	End Function

	''' <summary>
	''' Same as the requester overload, but matches on the manager's saved name and path.
	''' </summary>
	Public Shared Function DestroyInstance(_ThumbManager As Manager, Name As String, Path As String) As Boolean
		Dim pos As Integer = __ThumbManagers.FindIndex(Function(tIter) tIter.Item1 Is _ThumbManager AndAlso tIter.Item1.mv_SaveBaseName = Name AndAlso tIter.Item1.mv_SavePath = Path)
		If pos = -1 Then Return False
		__ThumbManagers.RemoveAt(pos)
		If _ThumbManager.Disposed = False Then
			_ThumbManager.StopAction()
			_ThumbManager.Dispose()
		End If
		Return True
	End Function

#End Region

#Region "Properties"

	''' <summary>
	''' Reading gives the pipe count in manual mode and -1 in automatic mode, so a saved -1 restores
	''' automatic mode when set again.
	''' </summary>
	Public Property Threads As Integer
		Get
			If mv_bThreadsAuto = False Then
				Return _Pipes.Length
			End If
			Return -1
		End Get
		Set(value As Integer)
			' Negative values return to the CPU-based count; otherwise value 4 gives upper bound
			' 3, and value 0 is raised to one pipe.
			If value < 0 Then
				mv_bThreadsAuto = True
				mv_CPUsUsed = mv_CPUCount - 2
				If mv_CPUsUsed = -1 Then mv_CPUsUsed = 0
			Else
				mv_bThreadsAuto = False
				mv_CPUsUsed = value - 1
				If mv_CPUsUsed < 0 Then mv_CPUsUsed = 0
			End If

			' The new pipes are complete and wired before the swap, so ApplyPictureInfo never sees
			' a half-built array.
			Dim l_Pipes(mv_CPUsUsed) As ThreadPipe_PictureInfo

			For l_Loop1 As Integer = 0 To l_Pipes.GetUpperBound(0)
				l_Pipes(l_Loop1) = New ThreadPipe_PictureInfo(AddressOf PictureInfoAdded, AddressOf PictureInfoGet, AddressOf CacheGetFile, AddressOf CacheRemove)
				AddPipeEvents(l_Pipes(l_Loop1))
			Next

			mv_bThreadChange = True
			Dim l_Pipes_old() As ThreadPipe_PictureInfo = _Pipes
			_Pipes = l_Pipes
			mv_bThreadChange = False

			Threading.Thread.Sleep(50)

			' Each old pipe loses its handlers first so it can no longer raise into this manager,
			' then gets up to 50 waits of 10 ms to finish before it is disposed.
			For l_Loop1 As Integer = 0 To l_Pipes_old.GetUpperBound(0)
				Dim p_Loop As ThreadPipe_PictureInfo = l_Pipes_old(l_Loop1)
				If p_Loop IsNot Nothing Then
					If l_Pipes_old(l_Loop1).Disposed = False Then
						RemovePipeEvents(l_Pipes_old(l_Loop1))
						p_Loop = l_Pipes_old(l_Loop1)
						p_Loop.Stop()
						Dim i As Integer = 0
						While p_Loop.IsCompleted = False AndAlso i < 50
							Threading.Thread.Sleep(10)
							i += 1
						End While
						p_Loop.Dispose()
						p_Loop = Nothing
					End If
				End If
			Next

		End Set
	End Property

	Public ReadOnly Property Name As String
		Get
			Return mv_SaveBaseName
		End Get
	End Property

	Public Function Load() As Boolean
		Return False
	End Function

#End Region

#Region "Private Functions"

	''' <summary>
	''' Must be matched by RemovePipeEvents before a pipe is thrown away, or the pipe keeps calling
	''' into this manager.
	''' </summary>
	Private Sub AddPipeEvents(_pipe As ThreadPipe_PictureInfo)
		AddHandler _pipe.InfoReady, AddressOf p_InfoReady
		AddHandler _pipe.IsReady, AddressOf p_IsReady
		AddHandler _pipe.Error, AddressOf p_Error
		AddHandler _pipe.Abort, AddressOf p_Abort
	End Sub

	Private Sub RemovePipeEvents(_pipe As ThreadPipe_PictureInfo)
		RemoveHandler _pipe.InfoReady, AddressOf p_InfoReady
		RemoveHandler _pipe.IsReady, AddressOf p_IsReady
		RemoveHandler _pipe.Error, AddressOf p_Error
		RemoveHandler _pipe.Abort, AddressOf p_Abort
	End Sub

#End Region

#Region "Synchronized Events"

	''' <summary>
	''' Passes on the pipe's PictureInfo; the FileInfo argument is not used.
	''' </summary>
	Private Sub p_InfoReady(FileInfo As FileInfo, Index As Integer, GUID As DateTime, ByVal KeyValue As PictureInfo)
		RaiseEvent PictureInfoReady(KeyValue, Index, GUID)
	End Sub

	Private Sub p_Abort(FileInfo As FileInfo, GUID As DateTime)
	End Sub

	''' <summary>
	''' Only Error is reported to callers. FileInUse clears the InUse flag of the matching queue
	''' entry so a later pass can take it again; since FileInfoIndex is a structure, the changed
	''' copy must be written back into the list. The match uses the GUID and the hash of the full
	''' path that the entry stores.
	''' </summary>
	Private Sub p_Error(FileName As String, Index As Integer, GUID As DateTime, errCode As ThreadPipe_PictureInfo.ErrCode, KeyValue As PictureInfo)
		Dim pos As Integer
		Dim p_Loop As FileInfoIndex
		Select Case errCode
			Case ThreadPipe_PictureInfo.ErrCode.Error
				RaiseEvent PictureInfoError(KeyValue, Index, GUID)
			Case ThreadPipe_PictureInfo.ErrCode.FileInUse
				SyncLock mv_CacheThreadSynchronize
					Dim hash As Integer
					If _CacheFileNames.Count > 0 Then
						hash = FileName.GetHashCode
						pos = _CacheFileNames.FindIndex(Function(entry) entry.GUID = GUID AndAlso entry.GetHashCode = hash)
						p_Loop = _CacheFileNames.Item(pos)
						If p_Loop.FileInfo IsNot Nothing Then
							p_Loop.InUse = False
							_CacheFileNames.Item(pos) = p_Loop
						End If
					End If
				End SyncLock
			Case ThreadPipe_PictureInfo.ErrCode.FileNotNamed
				Exit Sub
		End Select

	End Sub

	''' <summary>
	''' Called when a pipe reports it is idle. CacheEmpty is raised whether or not entries remain.
	''' If every pipe has completed and no stop is pending, all InUse flags are cleared and the last
	''' queued file is submitted again to restart work.
	''' </summary>
	Private Sub p_IsReady()
		If _CacheFileNames.Count = 0 Then
			RaiseEvent CacheEmpty()
			Exit Sub
		End If

		RaiseEvent CacheEmpty()

		If mv_StopAction = True Then Exit Sub

		If ThreadsWorking() = False Then
			Dim i As Integer
			SyncLock mv_CacheThreadSynchronize
				i = _CacheFileNames.Count - 1
				Do While i >= 0
					If _CacheFileNames(i).InUse = True Then
						Dim p_Loop As FileInfoIndex = _CacheFileNames(i)
						p_Loop.InUse = False
						_CacheFileNames(i) = p_Loop
					End If
					i -= 1
				Loop
			End SyncLock
			' The queue may be emptied by another thread after the lock is released, making the
			' index -1; that case is caught and ignored.
			Try
				Dim c_Loop As FileInfoIndex = _CacheFileNames(_CacheFileNames.Count - 1)
				ApplyPictureInfo(c_Loop.FileInfo, c_Loop.Index, c_Loop.GUID)
			Catch ex As ArgumentOutOfRangeException

			End Try
		End If
	End Sub

#End Region

#Region "Private Functions"

	''' <summary>
	''' TryCast gives Nothing both for a missing key and for a value of another type.
	''' </summary>
	Private Function PictureInfoGet(FileName As String) As PictureInfo
		Return TryCast(_PictureInfo.Item(FileName), PictureInfo)
	End Function

	''' <summary>
	''' The first entry stored for a file name wins; a later one for the same name is dropped, not
	''' swapped in.
	''' </summary>
	Private Sub PictureInfoAdded(FileName As String, Info As PictureInfo)
		If String.IsNullOrEmpty(FileName) Then Exit Sub
		SyncLock mv_PictureInfoSyncLoc
			Try
				If _PictureInfo.ContainsKey(FileName) = False Then
					_PictureInfo.Add(FileName, Info)
				End If
			Catch ex As ArgumentException

			End Try
		End SyncLock
	End Sub
#End Region

#Region "Private Functions"

	''' <summary>
	''' Scans from the end of the queue. loop1 counts the in-use entries already skipped at the
	''' tail, so llen is the next index to look at. Example: five entries with 4 and 3 in use gives
	''' loop1 1, 2, 3 and returns entry 2. Entries without FileInfo are removed without moving
	''' loop1. Index is -1 and the result Nothing when no free entry is found.
	''' </summary>
	Private Function CacheGetFile(ByRef Index As Integer, ByRef GUID As DateTime) As FileInfo
		If _CacheFileNames.Count = 0 Then
			Index = -1
			Return Nothing
		End If
		Dim l As FileInfoIndex
		Dim loop1 As Integer
		Dim llen As Integer
		SyncLock mv_CacheThreadSynchronize
			loop1 = 1
			Do While _CacheFileNames.Count > 0
				llen = _CacheFileNames.Count - loop1
				If llen < 0 Then Exit Do

				l = _CacheFileNames.Item(llen)
				If l.FileInfo Is Nothing Then
					_CacheFileNames.RemoveAt(llen)
					Continue Do
				End If

				If l.InUse = True Then
					loop1 += 1
					Continue Do
				End If

				l.InUse = True

				Index = l.Index
				GUID = l.GUID
				Return l.FileInfo
			Loop
		End SyncLock
		Index = -1
		Return Nothing
	End Function

	''' <summary>
	''' Removes the queue entry matching the GUID and the hash of the file name. The Finally block
	''' runs on every exit, including the early ones, so CacheEmpty is raised whenever the queue
	''' ends up empty.
	''' </summary>
	Private Sub CacheRemove(FileName As String, GUID As DateTime)
		Try
			If String.IsNullOrEmpty(FileName) Then Exit Sub
			'Prüfen ob Cache bereits leer ist
			If _CacheFileNames.Count = 0 Then Exit Sub
			Try
				Dim hash As Integer = FileName.GetHashCode
				Dim f_Loop As Integer = _CacheFileNames.FindIndex(Function(entry) entry.GUID = GUID AndAlso entry.GetHashCode = hash)

				SyncLock mv_CacheThreadSynchronize
					If f_Loop > -1 And f_Loop < _CacheFileNames.Count Then _CacheFileNames.RemoveAt(f_Loop)
				End SyncLock

				' Shrinks the list's storage whenever the count is a multiple of 50, including
				' zero.
				If _CacheFileNames.Count Mod 50 = 0 Then
					_CacheFileNames.TrimExcess()
				End If
			Catch ex As ArgumentOutOfRangeException

			Catch ex As Exception

			End Try
		Finally
			If _CacheFileNames.Count = 0 Then
				RaiseEvent CacheEmpty()
			End If
		End Try
	End Sub

#End Region

#Region "CPU Count"
	''' <summary>
	''' Prefers the NUMBER_OF_PROCESSORS environment variable, returning at least 1. Otherwise asks
	''' WMI for every Win32_Processor and adds up NumberOfCores, so two processors with four cores
	''' each give 8. If WMI fails, the environment variable is read again, and 1 is returned when it
	''' is empty.
	''' </summary>
	Public Shared Function CPUCount() As Integer

		AppFunctions.ProtokollAppendText("Check CPU Count")

		Dim iCount As Integer
		Dim cc As String = Environ("NUMBER_OF_PROCESSORS")
		If String.IsNullOrEmpty(cc) = False Then
			If IsNumeric(cc) Then Return Math.Max(CInt(cc), 1)
		End If

		'WMI query
		Try
			Dim mc As System.Management.ManagementClass
			Dim moc As System.Management.ManagementObjectCollection

			mc = New System.Management.ManagementClass("Win32_Processor")
			moc = mc.GetInstances()
			iCount = 0
			For Each mo As System.Management.ManagementObject In moc
				iCount += CInt(mo.Properties("NumberOfCores").Value)
			Next

			mc.Dispose()
			moc.Dispose()
			mc = Nothing
			moc = Nothing

			AppFunctions.ProtokollAppendText("CPU Count: " & iCount)

			Return iCount

		Catch ex As Exception

			AppFunctions.ProtokollAppendText("Check CPU Count")

			cc = Environ("NUMBER_OF_PROCESSORS")

			If String.IsNullOrEmpty(cc) Then
				AppFunctions.ProtokollAppendText("Check CPU Count failed! Returned 1")
				Return 1
			Else
				AppFunctions.ProtokollAppendText("Check CPU Count failed! Environ() returned " & cc)
				Return CInt(cc)
			End If

		End Try

	End Function
#End Region

#Region "Stop Functions"

	''' <summary>
	''' Asks every pipe to stop without waiting for it; the pipes stay in the array and can be
	''' started again.
	''' </summary>
	Private Sub _ThreadStop()
		SyncLock SyncStart
			For l_Loop As Integer = 0 To _Pipes.GetUpperBound(0)
				Try
					If _Pipes(l_Loop) IsNot Nothing Then
						_Pipes(l_Loop).Stop()
					End If
				Catch ex As Threading.ThreadAbortException

				End Try
			Next
		End SyncLock
	End Sub

	''' <summary>
	''' Stops each live pipe, waits up to five seconds for it to complete, disposes it and clears
	''' its slot. The array itself is then set to Nothing, so nothing that walks _Pipes may run
	''' afterwards; Dispose stops the timer before calling this.
	''' </summary>
	Private Sub _ThreadClose()
		Dim limit As DateTime
		SyncLock SyncStart
			For l_Loop As Integer = 0 To _Pipes.GetUpperBound(0)
				If _Pipes(l_Loop) Is Nothing Then Continue For
				If _Pipes(l_Loop).Disposed = True Then Continue For
				Try
					With _Pipes(l_Loop)
						.Stop()
						limit = Now.AddSeconds(5)
						While .IsCompleted = False AndAlso Now <= limit
							Threading.Thread.Sleep(5)
						End While
						.Dispose()
					End With
				Catch ex As AccessViolationException
				Catch ex As Exception

				Finally
					_Pipes(l_Loop) = Nothing
				End Try
			Next
		End SyncLock
		_Pipes = Nothing
	End Sub

#End Region

#Region "Set Thread Priority"

	''' <summary>
	''' Sets the lowest thread priority on every pipe that exists and is not disposed.
	''' </summary>
	Private Sub _PipeThreadPriorityLow()

		For l_Loop As Integer = 0 To _Pipes.GetUpperBound(0)
			If _Pipes(l_Loop) IsNot Nothing AndAlso _Pipes(l_Loop).Disposed = False Then
				_Pipes(l_Loop).Priority = ThreadPriority.Lowest
			End If
		Next

	End Sub

	''' <summary>
	''' Sets the highest thread priority on every pipe that exists and is not disposed.
	''' </summary>
	Private Sub _PipeThreadPriorityHigh()

		For l_Loop As Integer = 0 To _Pipes.GetUpperBound(0)
			If _Pipes(l_Loop) IsNot Nothing AndAlso _Pipes(l_Loop).Disposed = False Then
				_Pipes(l_Loop).Priority = ThreadPriority.Highest
			End If
		Next

	End Sub

#End Region

#Region "Thread States"

	''' <summary>
	''' True as soon as any pipe has not completed; every slot must hold a pipe here.
	''' </summary>
	Private Function ThreadsWorking() As Boolean
		For l_Loop As Integer = 0 To _Pipes.GetUpperBound(0)
			If _Pipes(l_Loop).IsCompleted = False Then
				Return True
			End If
		Next
		Return False
	End Function

#End Region

	Public ReadOnly Property SortType As PictureInfo.EnumSortType
		Get
			Return Me.GetSortType(mv_Sort)
		End Get
	End Property

	''' <summary>
	''' Maps the current sort key to the kind of value SortValue stores: names, paths, types and
	''' Exif text give String, sizes and counts Long, times Date, and exposure, f-number and focal
	''' length Double.
	''' </summary>
	Private Function GetSortType(_Sort As Sort) As PictureInfo.EnumSortType

		Select Case mv_Sort
			Case Manager.Sort.DetailName : Return PictureInfo.EnumSortType.String
			Case Manager.Sort.DetailFilePath : Return PictureInfo.EnumSortType.String
			Case Manager.Sort.DetailFileSize : Return PictureInfo.EnumSortType.Long
			Case Manager.Sort.DetailFileChangeTime : Return PictureInfo.EnumSortType.Date
			Case Manager.Sort.DetailFileType : Return PictureInfo.EnumSortType.String

			Case Manager.Sort.DetailPictureSize : Return PictureInfo.EnumSortType.Long
			Case Manager.Sort.DetailPictureSizeMP : Return PictureInfo.EnumSortType.Long
			Case Manager.Sort.DetailPictureWidth : Return PictureInfo.EnumSortType.Long
			Case Manager.Sort.DetailPictureHeight : Return PictureInfo.EnumSortType.Long

			Case Manager.Sort.DetailExifDateTimeOriginal : Return PictureInfo.EnumSortType.Date
			Case Manager.Sort.DetailExifMake : Return PictureInfo.EnumSortType.String
			Case Manager.Sort.DetailExifModel : Return PictureInfo.EnumSortType.String
			Case Manager.Sort.DetailExifArtist : Return PictureInfo.EnumSortType.String
			Case Manager.Sort.DetailExposureTime : Return PictureInfo.EnumSortType.Double
			Case Manager.Sort.DetailFNumber : Return PictureInfo.EnumSortType.Double
			Case Manager.Sort.DetailFocalLength : Return PictureInfo.EnumSortType.Double
			Case Manager.Sort.DetailISOSpeedRating : Return PictureInfo.EnumSortType.Long
		End Select

		Return PictureInfo.EnumSortType.Empty
	End Function

	''' <summary>
	''' Stores the sort key and its kind on the PictureInfo. File-level keys come from FileInfo or
	''' DBInfo; picture and Exif keys first load metadata through FillMetaData when PixelCount is
	''' still 0. DetailPictureSizeMP uses the same pixel count as DetailPictureSize, so both give
	''' the same order.
	''' </summary>
	Private Sub SortValue(_PictureInfo As PictureInfo)

		Select Case mv_Sort
			Case Manager.Sort.DetailName
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				_PictureInfo.SortValue = _PictureInfo.FileInfo.FullName

			Case Manager.Sort.DetailFilePath
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				_PictureInfo.SortValue = _PictureInfo.DBInfo.Folder
			Case Manager.Sort.DetailFileSize 'DBinfo.ImageDataLength
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				_PictureInfo.SortValue = _PictureInfo.DBInfo.ImageDataLength
			Case Manager.Sort.DetailFileChangeTime 'DBinfo.LastWriteTime
				_PictureInfo.SortType = PictureInfo.EnumSortType.Date
				_PictureInfo.SortValue = _PictureInfo.DBInfo.LastWriteTime
			Case Manager.Sort.DetailFileType
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				_PictureInfo.SortValue = _PictureInfo.FileInfo.Extension

			Case Manager.Sort.DetailPictureSize
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.PixelCount
			Case Manager.Sort.DetailPictureSizeMP
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.PixelCount
			Case Manager.Sort.DetailPictureWidth
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.Width
			Case Manager.Sort.DetailPictureHeight
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.Height

			Case Manager.Sort.DetailExifDateTimeOriginal
				_PictureInfo.SortType = PictureInfo.EnumSortType.Date
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifDateTimeOriginal
			Case Manager.Sort.DetailExifMake
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifMake
			Case Manager.Sort.DetailExifModel
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifModel
			Case Manager.Sort.DetailExifArtist
				_PictureInfo.SortType = PictureInfo.EnumSortType.String
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifArtist
			Case Manager.Sort.DetailExposureTime
				_PictureInfo.SortType = PictureInfo.EnumSortType.Double
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				Try
					_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifExposureTime.ToDouble
				Catch ex As NullReferenceException
					_PictureInfo.SortValue = 0.0
				End Try

			Case Manager.Sort.DetailFNumber
				_PictureInfo.SortType = PictureInfo.EnumSortType.Double
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				Try
					_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifFNumber.ToDouble
				Catch ex As NullReferenceException
					_PictureInfo.SortValue = 0.0
				End Try
			Case Manager.Sort.DetailFocalLength
				_PictureInfo.SortType = PictureInfo.EnumSortType.Double
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				Try
					_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifFocalLength.ToDouble
				Catch ex As NullReferenceException
					_PictureInfo.SortValue = 0.0
				End Try

			Case Manager.Sort.DetailISOSpeedRating
				_PictureInfo.SortType = PictureInfo.EnumSortType.Long
				If _PictureInfo.DBThumb.PixelCount = 0 Then
					FillMetaData(_PictureInfo)
				End If

				_PictureInfo.SortValue = _PictureInfo.DBThumb.ExifISOSpeedRating
			Case Else
				_PictureInfo.SortType = PictureInfo.EnumSortType.Empty
				_PictureInfo.SortValue = Nothing
		End Select
	End Sub 'SortValue

#Region "Public Properties"

	''' <summary>
	''' Changing the key does not redo existing entries; SortValue uses it the next time a picture
	''' passes through BasicPictureInfo.
	''' </summary>
	Public Property SortIndex As Sort
		Get
			Return mv_Sort
		End Get
		Set(value As Sort)
			mv_Sort = value
		End Set
	End Property

#End Region

#Region "Public Functions"

	''' <summary>
	''' Safety net against a stalled queue: when every pipe is missing or stopped but files are
	''' still queued, the first queued file is submitted again. Exceptions are swallowed because
	''' this runs on a timer thread.
	''' </summary>
	Private Sub _Cycle(sender As Object, e As Timers.ElapsedEventArgs) Handles _Timer.Elapsed
		Dim allStopped As Boolean = True
		For loop1 As Integer = 0 To _Pipes.GetUpperBound(0)
			allStopped = allStopped And (_Pipes(loop1) Is Nothing OrElse _Pipes(loop1).IsStopped)
		Next

		Try
			If allStopped Then
				If _CacheFileNames.Count > 0 Then
					Dim first As FileInfoIndex = _CacheFileNames(0)
					ApplyPictureInfo(first.FileInfo, first.Index, first.GUID)
				End If
			End If
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' The argument is a file hash; returns True only if a pipe that is not stopped currently holds
	''' a file with that hash.
	''' </summary>
	Private Function _CacheCheckThread(TheThread As Int32) As Boolean

		For loop1 As Integer = 0 To _Pipes.GetUpperBound(0)
			If _Pipes(loop1) Is Nothing Then Continue For
			Dim p_Loop As ThreadPipe_PictureInfo = _Pipes(loop1)
			If p_Loop.Disposed = True Then Continue For
			If p_Loop.FileInfo Is Nothing Then Continue For
			If p_Loop.FileInfo.GetHashCode = TheThread Then
				If p_Loop.IsStopped = False Then Return True
				Return False
			End If
			p_Loop = Nothing
		Next

		Return False
	End Function

	''' <summary>
	''' Returns True when nothing new was queued: .tmp files, a name already being handled, or an
	''' existing entry with the same GUID and hash when addItem is False. With addItem True the old
	''' entry is removed and a new one added at the end, where CacheGetFile looks first. A new entry
	''' returns False and raises CacheInUse.
	''' </summary>
	Public Function CacheTest(ByVal FileInfo As FileInfo, ByVal Index As Integer, ByVal GUID As DateTime, ByVal addItem As Boolean) As Boolean
		'Prüfen ob es eine .tmp Datei ist
		If FileInfo.Extension.Equals(".tmp", StringComparison.OrdinalIgnoreCase) Then Return True

		If _CacheTestLastFileName = FileInfo.FullName Then Return True

		SyncLock mv_CacheThreadSynchronize
			_CacheTestLastFileName = FileInfo.FullName
			Try
				' Exit Try skips the search on an empty queue and goes straight to adding the
				' entry.
				If _CacheFileNames.Count <= 0 Then Exit Try
				Dim hash As Integer = FileInfo.GetHashCode
				Dim pos As Integer = _CacheFileNames.FindIndex(Function(tIter) tIter.GUID = GUID AndAlso tIter.GetHashCode = hash)
				If pos >= 0 Then
					If addItem Then
						_CacheFileNames.RemoveAt(pos)
					Else
						_CacheTestLastFileName = ""
						Return True
					End If
				End If
			Catch ex As ArgumentOutOfRangeException
				_CacheTestLastFileName = ""
				Return False
			End Try

			_CacheFileNames.Add(New FileInfoIndex(FileInfo, Index, GUID))

			_CacheTestLastFileName = ""
		End SyncLock
		RaiseEvent CacheInUse()
		Return False
	End Function

	''' <summary>
	''' Unlike StopAction this sets the stop flag itself, so a running ApplyPictureInfo or basic
	''' batch sees it while the pipes stop and the queue is cleared.
	''' </summary>
	Public Sub CacheClear()
		mv_StopAction = True
		_ThreadStop()
		SyncLock mv_CacheThreadSynchronize
			_CacheFileNames.Clear()
		End SyncLock
		_CacheFileNames.TrimExcess()
		mv_StopAction = False
		RaiseEvent CacheEmpty()
	End Sub

	''' <summary>
	''' Setzt die Laufwerksdatenvor dem Zugriff auf die Datei
	''' </summary>
	''' <param name="Path">Der Pfad zur Datei</param>
	Public Function StartPictureInfoFromVolume(Path As String) As DriveMsg

		If String.IsNullOrEmpty(Path) Then
			Return DriveMsg.Error
		End If

		If Path.Contains("\\") Then
			Dim l As New Uri(Path)
			mv_TestDriveVolume = l.Host
		Else
			Dim l As String = System.IO.Path.GetPathRoot(Path)
			If l = mv_TestDrive Then Return DriveMsg.IsReady
			mv_TestDrive = l

			Dim found As Boolean = True

			' Select Case True: the first Case whose condition is True runs.
			Select Case found
				Case l.Length = 3
					'Falls Laufwerk = Devicename
					Dim d As New IO.DriveInfo(l)
					If d IsNot Nothing Then
						If d.IsReady = False Then
							Return DriveMsg.NotReady
						Else
							mv_TestDriveVolume = d.VolumeLabel
						End If
					End If
				Case l.StartsWith("\\")
					mv_TestDriveVolume = l
			End Select
		End If

		Return DriveMsg.IsReady
	End Function 'SetDrive

	''' <summary>
	''' Returns False only when the path contains a double backslash that does not start it; every
	''' other path, including UNC paths, counts as local.
	''' </summary>
	Public Shared Function IsLocalPath(Path As String) As Boolean
		If Path.Contains("\\") Then
			If Path.StartsWith("\\", StringComparison.OrdinalIgnoreCase) = False Then
				Return False
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' Returns NotExist for missing local files, and Cache when a running pipe already holds the
	''' file or the file is queued and at least one pipe is still running. Otherwise it starts the
	''' first completed pipe among the first min(pipe count, queue length) slots, so with 4 pipes
	''' and 2 queued files only slots 0 and 1 are tried. RedoPipe moves an already queued file to
	''' the end of the queue.
	''' </summary>
	Public Function ApplyPictureInfo(FileInfo As FileInfo, ByVal Index As Integer, ByVal GUID As DateTime, Optional ByVal RedoPipe As Boolean = False) As ApplyInfo
		If mv_StopAction Then Return ApplyInfo.Abort

		If FileInfo.AccessType = AccessType.Local AndAlso FileInfo.Exists() = False Then Return ApplyInfo.NotExist

		If _CacheCheckThread(FileInfo.GetHashCode) = True Then Return ApplyInfo.Cache

		'Speichert die Datei unwiderruflich in das Array
		If CacheTest(FileInfo, Index, GUID, RedoPipe) Then
			Dim bCache As Boolean = True
			For l_Loop1 As Integer = 0 To _Pipes.GetUpperBound(0)
				bCache = bCache And _Pipes(l_Loop1).IsStopped
			Next
			If bCache = False Then Return ApplyInfo.Cache
		End If

		If mv_bThreadChange Then
			Return ApplyInfo.Abort
		End If

		Dim lower As Integer = _Pipes.GetUpperBound(0)
		Dim idx As Integer = _CacheFileNames.Count - 1

		If idx < lower Then lower = idx

		For l_Loop1 As Integer = 0 To lower
			If mv_bThreadChange Then
				Return ApplyInfo.Abort
			End If

			SyncLock SyncStart
				If _Pipes(l_Loop1).IsCompleted = True Then
					_Pipes(l_Loop1).Start(Threading.ThreadPriority.Highest)
					Exit For
				End If
			End SyncLock
		Next

		Return ApplyInfo.Cache
	End Function 'ApplyPictureInfo
#End Region

#Region "Stops"

	''' <summary>
	''' The stop flag is set only during a basic batch, but the pipes are always stopped and the
	''' queue cleared, and CacheEmpty is always raised.
	''' </summary>
	Public Sub StopAction()
		If mv_AcceptStopAction Then mv_StopAction = True

		_ThreadStop()

		SyncLock mv_CacheThreadSynchronize
			_CacheFileNames.Clear()
		End SyncLock

		_CacheFileNames.TrimExcess()

		RaiseEvent CacheEmpty()
	End Sub

#End Region

#Region "PictureInfo Creation"

	''' <summary>
	''' Runs one batch of basic info over the files in a BasicInfoThreadingStructure; its Object
	''' parameter fits a thread-pool callback. Errors on single files are ignored. A stop or a wrong
	''' State leaves the method inside Try, so PictureBasicReady is raised only when the loop
	''' completes, while the Finally block always resets both stop flags.
	''' </summary>
	Public Sub BasicPictureInfo(ByVal State As Object)
		mv_AcceptStopAction = True
		mv_StopAction = False
		Dim lGUID As DateTime
		Try
			Dim Bpi As BasicInfoThreadingStructure = TryCast(State, BasicInfoThreadingStructure)
			If Bpi Is Nothing Then Exit Sub
			lGUID = Bpi.GUID
			Dim Path() As FileInfo = Bpi.Files
			For l_Loop1 As Integer = 0 To Path.GetUpperBound(0)
				Try
					BasicPictureInfo(Path(l_Loop1), l_Loop1, lGUID)
				Catch ex As Exception

				End Try
				If mv_StopAction = True Then Exit Sub
			Next
		Finally
			mv_StopAction = False
			mv_AcceptStopAction = False
		End Try

		RaiseEvent PictureBasicReady(lGUID)
	End Sub

	''' <summary>
	''' Reuses the stored entry when its recorded write time equals the file's: ToDraw gives Basic,
	''' and drawn, stored or no-draw states give Ready. A missing entry is created and stored; a
	''' stale one is kept. Either way it gets a new sort value, is marked ToDraw and reported as
	''' Basic. InProgress means another thread added the same name between the check and the Add.
	''' </summary>
	Public Function BasicPictureInfo(ByVal FileName As String, Index As Integer, GUID As DateTime) As ApplyInfo

		If String.IsNullOrEmpty(FileName) Then Return ApplyInfo.NotExist

		Dim p_Loop As PictureInfo = TryCast(_PictureInfo(FileName), PictureInfo)

		p_Loop = ValidatePicInfo(FileName, p_Loop)

		If p_Loop IsNot Nothing Then
			If p_Loop.DBInfo.LastWriteTime = New IO.FileInfo(FileName).LastWriteTime Then
				SortValue(p_Loop)
				Select Case p_Loop.DrawInfo
					Case Redraw.ToDraw
						RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
						Return ApplyInfo.Basic
					Case Redraw.NoDraw, Redraw.IsDrawed, Redraw.Stored
						RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
						Return ApplyInfo.Ready
				End Select
				Return ApplyInfo.Basic
			End If
		End If

		If p_Loop Is Nothing Then
			p_Loop = New PictureInfo(FileName)
			SyncLock mv_PictureInfoSyncLoc
				Try
					If _PictureInfo.ContainsKey(FileName) = False Then _PictureInfo.Add(FileName, p_Loop)
				Catch ex As ArgumentException
					Return ApplyInfo.InProgress
				End Try
			End SyncLock
		End If
		If mv_StopAction Then Return ApplyInfo.Abort

		SortValue(p_Loop)

		Try
			p_Loop.DrawInfo = Redraw.ToDraw

			RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
		Catch ex As Exception
			Return ApplyInfo.Error
		End Try

		Return ApplyInfo.Basic

	End Function

	''' <summary>
	''' Same flow as the name overload, but takes the write time from the given FileInfo and, for a
	''' new or stale entry, also releases the old thumbnail image so it is rebuilt.
	''' </summary>
	Public Function BasicPictureInfo(ByVal FileInfo As FileInfo, Index As Integer, GUID As DateTime) As ApplyInfo

		If FileInfo Is Nothing Then Return ApplyInfo.NotExist

		Dim p_Loop As PictureInfo = TryCast(_PictureInfo(FileInfo.FullName), PictureInfo)

		p_Loop = ValidatePicInfo(FileInfo.FullName, p_Loop)

		If p_Loop IsNot Nothing Then
			If p_Loop.DBInfo.LastWriteTime = FileInfo.LastWriteTime Then
				SortValue(p_Loop)
				Select Case p_Loop.DrawInfo
					Case Redraw.ToDraw
						RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
						Return ApplyInfo.Basic
					Case Redraw.NoDraw, Redraw.IsDrawed, Redraw.Stored
						RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
						Return ApplyInfo.Ready
				End Select
				Return ApplyInfo.Basic
			End If
		End If

		If p_Loop Is Nothing Then
			p_Loop = New PictureInfo(FileInfo)
			SyncLock mv_PictureInfoSyncLoc
				Try
					If _PictureInfo.ContainsKey(FileInfo.FullName) = False Then _PictureInfo.Add(FileInfo.FullName, p_Loop)
				Catch ex As ArgumentException
					Return ApplyInfo.InProgress
				End Try
			End SyncLock
		End If
		If mv_StopAction Then Return ApplyInfo.Abort

		SortValue(p_Loop)

		Try
			p_Loop.DrawInfo = Redraw.ToDraw
			' The image is detached before it is disposed, so no reader gets a disposed image from
			' DBThumb.
			Dim l1 As Drawing.Image = p_Loop.DBThumb.Image
			p_Loop.DBThumb.Image = Nothing
			If l1 IsNot Nothing Then
				l1.Dispose()
			End If
			RaiseEvent PictureInfoTemporaryReady(p_Loop, Index, GUID)
		Catch ex As Exception
			Return ApplyInfo.Error
		End Try

		Return ApplyInfo.Basic

	End Function

#End Region

#Region "Rename"

	''' <summary>
	''' Hashtable.Remove does nothing for a key that is not present.
	''' </summary>
	Public Sub Remove(_PictureInfo As PictureInfo)
		If _PictureInfo Is Nothing Then Exit Sub
		If _PictureInfo.FileInfo Is Nothing Then Exit Sub
		SyncLock mv_PictureInfoSyncLoc
			Me._PictureInfo.Remove(_PictureInfo.FileInfo.FullName)
		End SyncLock
	End Sub

	Public Sub Remove(PathName As String)
		If String.IsNullOrEmpty(PathName) Then Exit Sub
		SyncLock mv_PictureInfoSyncLoc
			_PictureInfo.Remove(PathName)
		End SyncLock
	End Sub

	''' <summary>
	''' Errors while refreshing the name and DBInfo are ignored; the entry is still moved from the
	''' old path to NewName and queued again with RedoPipe. GenerateHashCode runs before the entry
	''' is re-added. The result is True whenever PictureInfo and its FileInfo are present.
	''' </summary>
	Public Function Rename(ByVal PictureInfo As PictureInfo, ByVal NewName As String, GUID As DateTime, Optional ByVal Index As Integer = -1) As Boolean

		If PictureInfo Is Nothing Then Return False
		If PictureInfo.FileInfo Is Nothing Then Return False
		Dim OldPath As String = PictureInfo.FileInfo.FullName

		Try
			With PictureInfo
				If .FileInfo.FullName <> NewName Then
					.FileInfo.UpdateFileName(NewName)
				End If
				.DBInfo.FileName = .FileInfo.Name
				.DBInfo.Folder = .FileInfo.DirectoryName
				.DBInfo.LastWriteTime = .FileInfo.LastWriteTime
				If .FileInfo.AccessType = AccessType.Local Then
					' The volume label is looked up only when the second character of the path is
					' a backslash.
					If .FileInfo.FullName.Substring(1, 1) = "\" Then
						Dim d As New IO.DriveInfo(NewName)
						If d.IsReady Then
							PictureInfo.DBInfo.VolumeName = d.VolumeLabel
						End If
						d = Nothing
					End If
				End If
			End With
		Catch ex As Exception

		End Try

		SyncLock mv_PictureInfoSyncLoc
			_PictureInfo.Remove(OldPath)
			PictureInfo.GenerateHashCode()
			If _PictureInfo.Contains(NewName) = False Then _PictureInfo.Add(NewName, PictureInfo)
		End SyncLock

		ApplyPictureInfo(PictureInfo.FileInfo, Index, GUID, True)

		Return True
	End Function

	''' <summary>
	''' An untracked old name gets a new PictureInfo whose FileInfo depends on the path type; FTP
	''' returns False. SFTP and FTPS build no FileInfo, so the reads below throw and the method
	''' returns False. An existing entry under NewName makes Add throw, which also returns False.
	''' </summary>
	Public Function Rename(ByVal OldName As String, ByVal NewName As String, GUID As DateTime) As Boolean
		StartPictureInfoFromVolume(OldName)
		Dim p_Loop As PictureInfo = TryCast(_PictureInfo(OldName), PictureInfo)
		Dim l As FileInfo = Nothing
		If p_Loop Is Nothing Then
			p_Loop = New PictureInfo()
			Select Case FileSystemInfo.PathType(OldName)
				Case AccessType.Local
					l = New IOFileInfo(OldName)
				Case AccessType.WebDAVCollection
					l = WebDAV.FileInfoFromUri(OldName)
				Case AccessType.FTP
					Return False
				Case AccessType.SFTP, AccessType.FTPS
			End Select
		Else
			l = p_Loop.FileInfo
		End If
		With p_Loop
			Try
				.FileInfo = l
				.DBInfo.FileName = l.Name
				.DBInfo.Folder = l.DirectoryName
				.DBInfo.LastWriteTime = l.LastWriteTime
				.DBInfo.VolumeName = mv_TestDriveVolume
				SyncLock mv_PictureInfoSyncLoc
					_PictureInfo.Remove(OldName)
					p_Loop.GenerateHashCode()
					_PictureInfo.Add(NewName, p_Loop)
				End SyncLock
				ApplyPictureInfo(l, -1, GUID, True)
				Return True
			Catch
				Return False
			End Try
		End With
	End Function

	''' <summary>
	''' An entry whose full path already equals FileName is returned as is. Otherwise DBInfo is
	''' rebuilt from FileName, WebDAV style for names with a double backslash and as a local file
	''' for the rest, and the entry is stored again under FileName. On any error the entry is
	''' returned without further change.
	''' </summary>
	Public Function ValidatePicInfo(FileName As String, PictureInfo As PictureInfo) As PictureInfo
		If PictureInfo Is Nothing Then Return Nothing
		If PictureInfo.FileInfo.FullName.Equals(FileName) Then Return PictureInfo

		With PictureInfo
			Try
				If FileName.Contains("\\") Then
					If PictureInfo.FileInfo IsNot Nothing Then
						.DBInfo.FileName = .FileInfo.DisplayName
						.DBInfo.Folder = .FileInfo.DirectoryName
						.DBInfo.LastWriteTime = .FileInfo.LastWriteTime
						.DBInfo.VolumeName = ""
					Else
						.FileInfo = WebDAV.FileInfoFromUri(FileName)
						.DBInfo.FileName = WebDAV.FileNameFromUri(FileName)
						.DBInfo.Folder = WebDAV.DirectoryPathFromUri(FileName)
						.DBInfo.LastWriteTime = .FileInfo.LastWriteTime
					End If
				Else
					.FileInfo = New IOFileInfo(FileName)
					.DBInfo.FileName = .FileInfo.Name
					.DBInfo.Folder = .FileInfo.DirectoryName
					.DBInfo.LastWriteTime = .FileInfo.LastWriteTime
					.DBInfo.VolumeName = mv_TestDriveVolume
				End If

				SyncLock mv_PictureInfoSyncLoc
					Try
						_PictureInfo.Remove(FileName)
					Catch
					End Try
					PictureInfo.GenerateHashCode()
					_PictureInfo.Add(FileName, PictureInfo)
				End SyncLock
				Return PictureInfo
			Catch
				Return PictureInfo
			End Try
		End With

	End Function

	''' <summary>
	''' Makes sure an entry exists under FileName, then resets PixelCount, the image and the draw
	''' state so FillMetaData and the next draw read the file again. Returns False if any step
	''' throws.
	''' </summary>
	Public Function Update(FileName As String, GUID As DateTime) As Boolean
		StartPictureInfoFromVolume(FileName)
		Dim p_Loop As PictureInfo = TryCast(_PictureInfo(FileName), PictureInfo)
		Dim l As FileInfo = Nothing
		If p_Loop Is Nothing Then
			p_Loop = New PictureInfo
			l = FileInfo.Create(FileName)
		Else
			l = p_Loop.FileInfo
		End If
		With p_Loop
			Try
				.FileInfo = l
				.DBInfo.LastWriteTime = l.LastWriteTime
				.DBInfo.VolumeName = mv_TestDriveVolume
				SyncLock mv_PictureInfoSyncLoc
					_PictureInfo.Remove(FileName)
					p_Loop.GenerateHashCode()
					_PictureInfo.Add(FileName, p_Loop)
				End SyncLock
				p_Loop.DBThumb.PixelCount = 0UL
				p_Loop.DrawInfo = Redraw.ToDraw
				p_Loop.DBThumb.Image = Nothing
				FillMetaData(p_Loop)
				Return True
			Catch
				Return False
			End Try
		End With
	End Function

	''' <summary>
	''' Same as the name overload, but uses the given FileInfo for a file that has no entry yet.
	''' </summary>
	Public Function Update(FileInfo As FileInfo, GUID As DateTime) As Boolean
		StartPictureInfoFromVolume(FileInfo.FullName)
		Dim p_Loop As PictureInfo = TryCast(_PictureInfo(FileInfo.FullName), PictureInfo)
		Dim l As FileInfo = Nothing
		If p_Loop Is Nothing Then
			p_Loop = New PictureInfo
			l = FileInfo
		Else
			l = p_Loop.FileInfo
		End If
		With p_Loop
			Try
				.FileInfo = l
				.DBInfo.LastWriteTime = l.LastWriteTime
				.DBInfo.VolumeName = mv_TestDriveVolume
				SyncLock mv_PictureInfoSyncLoc
					_PictureInfo.Remove(FileInfo.FullName)
					p_Loop.GenerateHashCode()
					_PictureInfo.Add(FileInfo.FullName, p_Loop)
				End SyncLock
				p_Loop.DBThumb.PixelCount = 0UL
				p_Loop.DrawInfo = Redraw.ToDraw
				p_Loop.DBThumb.Image = Nothing
				FillMetaData(p_Loop)
				Return True
			Catch
				Return False
			End Try
		End With
	End Function

	''' <summary>
	''' Works only for pictures already in the table; an untracked one returns False with nothing
	''' changed.
	''' </summary>
	Public Function Update(PictureInfo As PictureInfo, GUID As DateTime) As Boolean
		If PictureInfo Is Nothing Then Return False
		StartPictureInfoFromVolume(PictureInfo.FileInfo.FullName)
		If _PictureInfo.ContainsKey(PictureInfo.FileInfo.FullName) = False Then Return False
		Dim l As FileInfo = PictureInfo.FileInfo
		With PictureInfo
			Try
				.FileInfo = l
				.DBInfo.LastWriteTime = l.LastWriteTime
				.DBInfo.VolumeName = mv_TestDriveVolume
				SyncLock mv_PictureInfoSyncLoc
					_PictureInfo.Remove(PictureInfo.FileInfo.FullName)
					PictureInfo.GenerateHashCode()
					_PictureInfo.Add(PictureInfo.FileInfo.FullName, PictureInfo)
				End SyncLock
				PictureInfo.DBThumb.PixelCount = 0UL
				PictureInfo.DrawInfo = Redraw.ToDraw
				PictureInfo.DBThumb.Image = Nothing
				FillMetaData(PictureInfo)
				Return True
			Catch
				Return False
			End Try
		End With
	End Function

#End Region

#Region "IDisposed Support"

	' IDisposable
	Protected Overridable Sub Dispose(_disposing As Boolean)
		' Order matters: the registry entries go first, then work is stopped, then the timer is
		' stopped so _Cycle cannot resubmit files, and only then are the pipes closed and the
		' table cleared. mv_Disposed is set even when called without disposing.
		If mv_Disposed = True Then Exit Sub
		If _disposing = True Then
			Dim s As List(Of Tuple(Of Manager, Object)) = __ThumbManagers.FindAll(Function(entry) entry.Item1 Is Me)
			For l As Integer = 0 To s.Count - 1
				__ThumbManagers.Remove(s(l))
			Next
			s.Clear()

			StopAction()

			If _Timer IsNot Nothing Then
				Try
					_Timer.Stop()
					_Timer.Dispose()
				Catch
				Finally
					_Timer = Nothing
				End Try
			End If

			_StopCompressWork = True

			mv_SaveBaseName = ""
			mv_SavePath = ""

			_ThreadClose()

			Try
				If _oThumbCompressWork IsNot Nothing Then
					' Gives a busy compression worker at most 50 ms.
					Dim limit As DateTime = Now.AddMilliseconds(50)
					Do Until Not _oThumbCompressWork.IsBusy Or Now > limit
						_oThumbCompressWork.Dispose()
					Loop
				End If
			Catch ex As Exception

			End Try

			_PictureInfo.Clear()
			_PictureInfo = Nothing

			mv_SortName = ""

			If mv_IODBIndex IsNot Nothing Then
				mv_IODBIndex.Close()
				mv_IODBIndex.Dispose()
				mv_IODBIndex = Nothing
			End If

			If mv_IODBThumb IsNot Nothing Then
				mv_IODBThumb.Close()
				mv_IODBThumb.Dispose()
				mv_IODBThumb = Nothing
			End If

		End If

		mv_Disposed = True
	End Sub

	' Dieser Code fügt hinzu, um das Dispose-Muster richtig zu implementieren.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Setzen Sie diesen Code in Dispose(disposing As Boolean) ein.
		' Bereinigen Sie keine Ressourcen in Finalize().
		Dispose(True)
		' The finalizer is suppressed because Dispose(True) has already released everything.
		GC.SuppressFinalize(Me)
	End Sub

	Public ReadOnly Property Disposed As Boolean
		Get
			Return mv_Disposed
		End Get
	End Property

#End Region

#Region "CacheCompression"

	''' <summary>
	''' Each CacheEmpty pushes the start time back by _CompressWorkDelay seconds. A busy worker is
	''' left alone, because its wait loop reads _StartCompressWork and so waits for the new time as
	''' well. Otherwise a fresh worker is started with the picture table and this manager.
	''' </summary>
	Private Sub _CacheCompression() Handles Me.CacheEmpty
		_StartCompressWork = Now.AddSeconds(_CompressWorkDelay)
		_StopCompressWork = False
		If _oThumbCompressWork IsNot Nothing Then
			If _oThumbCompressWork.IsBusy Then
				Exit Sub
			Else
				Try
					_oThumbCompressWork.Dispose()
				Catch ex As Exception

				Finally
					_oThumbCompressWork = Nothing
				End Try
			End If
		End If

		_oThumbCompressWork = New System.ComponentModel.BackgroundWorker()

		_oThumbCompressWork.RunWorkerAsync(New CompressWorkArgs With {.PicHashTable = _PictureInfo, .Manager = Me})
	End Sub

	''' <summary>
	''' Any new queue entry cancels a pending or running compression pass at its next check.
	''' </summary>
	Private Sub ThreadsStopped() Handles Me.CacheInUse
		_StopCompressWork = True
	End Sub

	''' <summary>
	''' Polls every 10 ms until the start time passes. It then works on a snapshot of the table's
	''' values, so Manager.Remove can change the table during the loop. A thumbnail whose last read
	''' is older than the limit for its difficulty is evicted; the others are compressed. Example: a
	''' Normal thumbnail last read 75 minutes ago is evicted, one read 30 minutes ago is compressed.
	''' </summary>
	Private Sub _oThumbCompressWork_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _oThumbCompressWork.DoWork
		Do
			Threading.Thread.Sleep(10)
			If Now > _StartCompressWork Then Exit Do
		Loop
		If _StopCompressWork Then
			e.Cancel = True
			Exit Sub
		End If

		Dim _Sync As DateTime = Now

		Dim arg As CompressWorkArgs = TryCast(e.Argument, CompressWorkArgs)
		If arg Is Nothing Then Exit Sub

		Dim _ValueCollection As Collections.ICollection = arg.PicHashTable.Values

		Dim values(_ValueCollection.Count - 1) As PictureInfo
		_ValueCollection.CopyTo(values, 0)
		Try
			For loop1 As Integer = 0 To values.GetUpperBound(0)
				If _StopCompressWork = True Then
					e.Cancel = True
					Exit Sub
				End If
				Dim thumb As DBThumbInfo = values(loop1).DBThumb

				Dim _Delete As Boolean = True
				' Select Case True: the first Case whose condition holds decides between eviction
				' and compression.
				Select Case _Delete
					Case (thumb.ThumbDifficulty = ThumbnailDifficulty.Easy OrElse thumb.ThumbDifficulty = ThumbnailDifficulty.Empty) AndAlso DateDiff(DateInterval.Minute, thumb._ImageGet, _Sync) > _CacheClearEasyDelay
						arg.Manager.Remove(values(loop1))
					Case thumb.ThumbDifficulty = ThumbnailDifficulty.Normal AndAlso DateDiff(DateInterval.Minute, thumb._ImageGet, _Sync) > _CacheClearNormalDelay
						arg.Manager.Remove(values(loop1))
					Case thumb.ThumbDifficulty = ThumbnailDifficulty.Extrem AndAlso DateDiff(DateInterval.Minute, thumb._ImageGet, _Sync) > _CacheClearHeavyDelay
						arg.Manager.Remove(values(loop1))
					Case Else
						thumb.CompressImage()
				End Select

				thumb = Nothing
			Next
		Finally
			values = Nothing
		End Try
	End Sub

#End Region

#Region "Initable"

	''' <summary>
	''' Captures the current Threads value, -1 in automatic mode, as the default for reset and load.
	''' </summary>
	Public Sub InitDefaults() Implements RenraRia.Initialization.Initable.InitDefaults
		_DefaultThreadCounts = Me.Threads
		_DefaultsLoaded = True
	End Sub

	''' <summary>
	''' Reads the key "&lt;Name&gt;ThreadCount" only when it exists, using the captured default as
	''' fallback, and a default of 0 is raised to 1 first; errors leave the current pipe count in
	''' place.
	''' </summary>
	Public Sub LoadProperties(Section As INI.Section) Implements RenraRia.Initialization.Initable.LoadProperties
		If _DefaultsLoaded = False Then InitDefaults()

		If _DefaultThreadCounts = 0 Then _DefaultThreadCounts = 1

		Try
			If Section.KeyExists(Name & "ThreadCount") Then Me.Threads = Section.KeyExt(Name & "ThreadCount", _DefaultThreadCounts)
		Catch ex As Exception
		End Try

	End Sub

	Public Sub ResetProperties() Implements RenraRia.Initialization.Initable.ResetProperties
		Try
			Me.Threads = _DefaultThreadCounts
		Catch ex As Exception
		End Try

	End Sub

	''' <summary>
	''' Writes -1 in automatic mode, which Threads turns back into automatic mode when loaded.
	''' </summary>
	Public Sub SaveProperties(Section As INI.Section) Implements RenraRia.Initialization.Initable.SaveProperties
		Try
			Section.Key(Name & "ThreadCount") = CStr(Me.Threads)
		Catch ex As Exception
		End Try
	End Sub

	Public ReadOnly Property SourceType As Type Implements RenraRia.Initialization.Initable.SourceType
		Get
			Return GetType(Manager)
		End Get
	End Property

	Public Property DoInit As Boolean Implements RenraRia.Initialization.Initable.DoInit
		Get
			Return _DoInit
		End Get
		Set(value As Boolean)
			_DoInit = value
		End Set
	End Property

#End Region

#Region "Types"

	''' <summary>
	''' A value type: an element read from the list is a copy, so a change to InUse or FileInfo must
	''' be written back with the list indexer.
	''' </summary>
	Public Structure FileInfoIndex
		Private _FileInfo As FileInfo
		Private _HashCode As Integer
		Private _GUID As DateTime
		Public Index As Integer
		Private _InUse As Boolean

		Public Property InUse As Boolean
			Get
				Return _InUse
			End Get
			Set(value As Boolean)
				_InUse = value
			End Set
		End Property

		''' <summary>
		''' Stores the hash of the full path at construction, or the hash of an empty string when
		''' there is no name, because the queue searches compare against this stored value.
		''' </summary>
		Public Sub New(FileInfo As FileInfo, Index As Integer, GUID As DateTime)
			_FileInfo = FileInfo
			If FileInfo IsNot Nothing AndAlso FileInfo.FullName IsNot Nothing Then
				_HashCode = FileInfo.FullName.GetHashCode
			Else
				_HashCode = "".GetHashCode
			End If
			_GUID = GUID
			Me.Index = Index
		End Sub

		Public Overrides Function ToString() As String
			If _FileInfo IsNot Nothing AndAlso _FileInfo.FullName IsNot Nothing Then
				Return _FileInfo.FullName
			End If
			Return ""
		End Function

		Public Property FileInfo As FileInfo
			Get
				Return _FileInfo
			End Get
			Set(value As FileInfo)
				_FileInfo = value
				If _FileInfo IsNot Nothing AndAlso _FileInfo.FullName IsNot Nothing Then
					_HashCode = _FileInfo.FullName.GetHashCode
				Else
					_HashCode = "".GetHashCode
				End If
			End Set
		End Property

		Public ReadOnly Property FileName As String
			Get
				If _FileInfo IsNot Nothing Then
					Return _FileInfo.FullName
				End If
				Return ""
			End Get
		End Property

		''' <summary>
		''' Shadows, not Overrides: only calls made through a FileInfoIndex variable, as in the
		''' queue lambdas, return the stored path hash.
		''' </summary>
		Public Shadows Function GetHashCode() As Integer
			Return _HashCode
		End Function

		Public ReadOnly Property GUID As DateTime
			Get
				Return _GUID
			End Get
		End Property
	End Structure

	''' <summary>
	''' Carries the picture table and the owning manager into the compression worker.
	''' </summary>
	Friend Class CompressWorkArgs
		Public PicHashTable As Hashtable
		Public Manager As Manager

		Public Sub New()
		End Sub

		Public Sub New(PicHashTable As Hashtable, Manager As Manager)
			Me.Manager = Manager
			Me.PicHashTable = PicHashTable
		End Sub
	End Class

	Public Enum ApplyInfo As Integer
		[Error] = 0
		NotExist = 1
		InProgress = 2
		Busy = 3
		Basic = 4
		Ready = 5
		Cache = 6
		Abort = 7
		''' <summary>
		''' Offline has the same value as NotExist, so the two compare equal.
		''' </summary>
		Offline = 1
	End Enum

	Public Enum DriveMsg As Integer
		IsReady = 0
		NotReady = 1
		[Error] = 2
	End Enum

	''' <summary>
	''' GetSortType and SortValue map these values to sort kinds and sort values.
	''' </summary>
	Public Enum Sort As Integer
		DetailName = 0
		DetailFilePath = 1
		DetailFileSize = 2
		DetailFileChangeTime = 3
		DetailFileType = 4
		DetailPictureSize = 5
		DetailPictureSizeMP = 6
		DetailPictureWidth = 7
		DetailPictureHeight = 8
		DetailExifDateTimeOriginal = 9
		DetailExifMake = 10
		DetailExifModel = 11
		DetailExifArtist = 12
		DetailExposureTime = 13
		DetailFNumber = 14
		DetailFocalLength = 15
		DetailISOSpeedRating = 16
	End Enum

#End Region

End Class

End Namespace
