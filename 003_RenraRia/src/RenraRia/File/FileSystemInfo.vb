' Copies or moves sets of files and directories between storage back ends, and keeps a shared
' registry of handler delegates keyed by Type. Copy and Move first flatten their inputs into
' parallel source and destination FileInfo arrays. A helper thread then finds name clashes and
' fills a FileActionList. A FileActionDialog is shown modally while a worker thread walks that
' list, deleting, skipping or transferring each pair. The worker chooses the transfer path per
' pair: a shared StreamHelper, System.IO for two local paths, or a stream copy. The worker reports
' progress through the dialog and closes it at the end, which returns control and the Success flag
' to the caller.
Imports RenraRia.File
Imports RenraRia.MessageBox

Namespace RenraRia.File
    ''' <summary>
    ''' Shows the access type and full path of an instance in the debugger.
    ''' </summary>
    <DebuggerDisplay("FileSystemInfo({_AccessType}): {FullName}")>
    Public MustInherit Class FileSystemInfo
        ''' <summary>
        ''' Nothing means "not set"; in that case DisplayName derives the name from FullName.
        ''' </summary>
        Protected _DisplayName As String
        Protected _FullName As String
        ''' <summary>
        ''' Exposed only through the read-only AccessType property, so only this class and derived
        ''' classes assign it.
        ''' </summary>
        Protected _AccessType As AccessType
        Private _CreationTime As DateTime
        Private _LastWriteTime As DateTime
        Private _Attributes As IO.FileAttributes

        ''' <summary>
        ''' Registry shared by every FileSystemInfo: one FileInfoConnection per Type, added by
        ''' AddFileInfoHandler and removed by RemoveFileInfoHandler.
        ''' </summary>
        Protected Shared _ConnectionTypeHandlers As New List(Of FileInfoConnection)
        ''' <summary>
        ''' Default chunk size in bytes for CopyStream when the caller passes -1.
        ''' </summary>
        Public Shared BufferLength As Integer = 512

        '---------------------------------------------------
        '- Delegate for generating a FileInfo instance for 
        '- the specified file.
        Public Delegate Function CreateFileInfo(Path As String) As FileInfo
        '---------------------------------------------------
        '- Delegate for testing a path for whether it is 
        '- supported in the FileInfo handler.
        '- Returns true if it is, otherwise there's no 
        '- guarantee.
        Public Delegate Function TestForCreateInfo(Path As String) As Boolean
        '---------------------------------------------------
        '- Delegate for generating a DirectoryInfo instance 
        '- for the specified directory.
        Public Delegate Function CreateDirectoryInfo(Path As String) As DirectoryInfo

        ''' <summary>
        ''' One registry record. It pairs a Type with its factory and test delegates for files and
        ''' for directories.
        ''' </summary>
        Class FileInfoConnection
            Public Type As Type
            Public CreateFileInfo As CreateFileInfo
            Public TestForFileInfo As TestForCreateInfo
            Public CreateDirectoryInfo As CreateDirectoryInfo
            Public TestForDirectoryInfo As TestForCreateInfo
        End Class

        ''' <summary>
        ''' State shared by three threads in Copy and Move. The calling thread builds it,
        ''' _FindEqualDestinations fills Action and ActionCount, and the worker reads Action and
        ''' writes Success. Source and Destination are parallel arrays, and index x pairs Source(x)
        ''' with Destination(x).
        ''' </summary>
        Class FileActionList
            Public Source(), Destination() As FileInfo
            ''' <summary>
            ''' One entry per source index, sized in the constructor.
            ''' </summary>
            Public Action() As DoAction
            ''' <summary>
            ''' Number of entries marked Exists by _FindEqualDestinations; Copy and Move only ask
            ''' the user about clashes when it is above zero.
            ''' </summary>
            Public ActionCount As Integer = 0
            ''' <summary>
            ''' Assigned by Copy or Move before the worker thread starts, because the worker reads
            ''' it at once.
            ''' </summary>
            Public Dialog As FileActionDialog
            ''' <summary>
            ''' Stays False unless the worker finishes its loop without an Abort.
            ''' </summary>
            Public Success As Boolean = False

            ''' <summary>
            ''' Run is the default, as the first member is 0, and means transfer normally. Exists
            ''' marks a destination that is already present. Ignore skips the pair. Override deletes
            ''' the destination before the transfer.
            ''' </summary>
            Enum DoAction
                Run
                Exists
                Ignore
                [Override]
            End Enum

            Sub New(ByVal Source() As FileInfo, ByVal Destination() As FileInfo)
                Me.Source = Source : Me.Destination = Destination
                ' Sizes Action to match Source, so every entry starts as Run. An empty Source
                ' gives an empty Action array.
                ReDim Action(Source.GetUpperBound(0))
            End Sub

            ''' <summary>
            ''' Handles the dialog's FileHandling event while clashes are unresolved. Override and
            ''' Ignore convert every Exists entry at once and then unsubscribe, so later events do
            ''' not reach this list. Choice opens a per-file comparison dialog instead.
            ''' </summary>
            Public Sub FileHandling(ByVal Sender As FileActionDialog, ByVal Action As FileActionDialog.FileAction, ByRef Abort As Boolean)
                ' An aborted dialog only detaches this handler; Action entries are left unchanged.
                If Abort Then RemoveHandler Sender.FileHandling, AddressOf FileHandling : Return
                Select Case Action
                    Case FileActionDialog.FileAction.Override
                        RemoveHandler Sender.FileHandling, AddressOf FileHandling
                        For x As Integer = 0 To Me.Action.GetUpperBound(0)
                            If Me.Action(x) = DoAction.Exists Then Me.Action(x) = DoAction.Override
                        Next
                    Case FileActionDialog.FileAction.Ignore
                        RemoveHandler Sender.FileHandling, AddressOf FileHandling
                        For x As Integer = 0 To Me.Action.GetUpperBound(0)
                            If Me.Action(x) = DoAction.Exists Then Me.Action(x) = DoAction.Ignore
                        Next
                    Case FileActionDialog.FileAction.Choice
                        Using fcod As New FileCompareOverrideDialog(Me)
                            ' Abort returns with the subscription kept, so the user can be asked
                            ' again. OK detaches the handler. Cancel passes Abort back to the
                            ' dialog through the ByRef argument.
                            Select Case fcod.ShowDialog(Sender)
                                Case DialogResult.Abort
                                    Return
                                Case DialogResult.OK
                                    RemoveHandler Sender.FileHandling, AddressOf FileHandling
                                Case DialogResult.Cancel
                                    Abort = True
                            End Select
                        End Using
                End Select
            End Sub
        End Class

        ''' <summary>
        ''' Protected so that only derived classes can create instances.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public Overridable Property CreationTime As Date
            Get
                Return _CreationTime
            End Get
            Set
                _CreationTime = Value
            End Set
        End Property

        Public Overridable Property LastWriteTime As Date
            Get
                Return _LastWriteTime
            End Get
            Set
                _LastWriteTime = Value
            End Set
        End Property

        Public Overridable Property Attributes As IO.FileAttributes
            Get
                Return _Attributes
            End Get
            Set(value As IO.FileAttributes)
                _Attributes = value
            End Set
        End Property

        Public Overridable ReadOnly Property AccessType As AccessType
            Get
                Return _AccessType
            End Get
        End Property

        Public Overridable ReadOnly Property FullName As String
            Get
                Return _FullName
            End Get
        End Property

        ''' <summary>
        ''' When no display name is set, returns the last path segment of FullName; for example, a
        ''' FullName of C:\a\b.txt gives b.txt.
        ''' </summary>
        Public Overridable Property DisplayName As String
            Get
                If _DisplayName Is Nothing Then Return IO.Path.GetFileName(FullName)
                Return _DisplayName
            End Get
            Set(value As String)
                _DisplayName = value
            End Set
        End Property

        ''' <summary>
        ''' Delegates to DisplayName, so a derived class that overrides DisplayName also changes
        ''' Name.
        ''' </summary>
        Public Overridable ReadOnly Property Name As String
            Get
                Return DisplayName
            End Get
        End Property

        ''' <summary>
        ''' Maps each item to its FullName in enumeration order; a Nothing input gives an empty
        ''' array instead of Nothing.
        ''' </summary>
        Public Shared Function toStringArray(Input As IEnumerable(Of FileSystemInfo)) As String()
            If Input Is Nothing Then Return {}
            Dim lst As New List(Of String)
            For Each fi In Input
                lst.Add(fi.FullName)
            Next
            Return lst.ToArray
        End Function

        ''' <summary>
        ''' Builds a string of FullName values separated by Delimiter. Nothing input returns
        ''' Nothing, and a Nothing delimiter is treated as an empty one.
        ''' </summary>
        Public Shared Function Join(Delimiter As String, Input As IEnumerable(Of FileSystemInfo)) As String
            If Input Is Nothing Then Return Nothing
            If Delimiter Is Nothing Then Delimiter = ""
            Dim ret As New System.Text.StringBuilder
            For Each fsi In Input
                ret.Append(fsi.FullName)
                ret.Append(Delimiter)
            Next
            ' Each item is followed by a delimiter, so the last one is cut off here. For example,
            ' two names a and b with ", " build "a, b, " (6 chars), and 6 - 2 keeps "a, b". For
            ' empty input, Math.Max keeps the length at 0.
            Return ret.ToString(0, Math.Max(0, ret.Length - Delimiter.Length))
        End Function

        ''' <summary>
        ''' Same as Join, but uses DisplayName, so the result is meant for showing to the user
        ''' rather than for opening paths.
        ''' </summary>
        Public Shared Function DisplayJoin(Delimiter As String, Input As IEnumerable(Of FileSystemInfo)) As String
            If Input Is Nothing Then Return Nothing
            If Delimiter Is Nothing Then Delimiter = ""
            Dim ret As New System.Text.StringBuilder
            For Each fsi In Input
                ret.Append(fsi.DisplayName)
                ret.Append(Delimiter)
            Next
            ' Drops the trailing delimiter in the same way as Join, for example "x; y; " becoming
            ' "x; y" with "; ".
            Return ret.ToString(0, Math.Max(0, ret.Length - Delimiter.Length))
        End Function

        ''' <summary>
        ''' Classifies a path by its prefix. Select Case on a True value runs the first Case whose
        ''' condition is True. Path must not be Nothing, because Length is read first. Anything that
        ''' no case matches is treated as Local.
        ''' </summary>
        Public Shared Function PathType(Path As String) As AccessType
            Dim local As Boolean = True
            Select Case local
                Case Path.Length >= 2 AndAlso Path.Substring(1, 1) = ";" : Return AccessType.Local
                ' UNC paths starting with two backslashes count as Local, which lets System.IO
                ' handle them in the workers.
                Case Path.StartsWith("\\") : Return AccessType.Local
                Case Path.StartsWith("http://", StringComparison.OrdinalIgnoreCase), Path.StartsWith("https://", StringComparison.OrdinalIgnoreCase) : Return AccessType.WebDAVCollection
                Case Path.StartsWith("ftp://", StringComparison.OrdinalIgnoreCase) : Return AccessType.FTP
                Case Path.StartsWith("ftps://", StringComparison.OrdinalIgnoreCase) : Return AccessType.FTPS
                Case Path.StartsWith("sftp://", StringComparison.OrdinalIgnoreCase) : Return AccessType.SFTP
            End Select
            Return AccessType.Local
        End Function

        ''' <summary>
        ''' Registers one set of delegates per Type. It returns False without changing anything if
        ''' the Type is already registered, so each Type appears in the registry at most once.
        ''' </summary>
        Public Shared Function AddFileInfoHandler(Type As Type, CreateFileInfoDelegate As CreateFileInfo, TestForFileInfoDelegate As TestForCreateInfo, CreateDirectoryInfoDelegate As CreateDirectoryInfo, TestForDirectoryInfoDelegate As TestForCreateInfo) As Boolean
            If TestForFileInfoHandler(Type) Then Return False
            With _ConnectionTypeHandlers
                Dim FIC = New FileInfoConnection
                FIC.Type = Type : FIC.CreateFileInfo = CreateFileInfoDelegate : FIC.TestForFileInfo = TestForFileInfoDelegate
                FIC.CreateDirectoryInfo = CreateDirectoryInfoDelegate : FIC.TestForDirectoryInfo = TestForDirectoryInfoDelegate
                .Add(FIC)
            End With
            Return True
        End Function

        ''' <summary>
        ''' Removes the registration for Type if there is one; unknown types are ignored. Add
        ''' rejects duplicates, so removing the first match removes them all.
        ''' </summary>
        Public Shared Sub RemoveFileInfoHandler(Type As Type)
            Dim idx As Integer = _ConnectionTypeHandlers.FindIndex(Function(x As FileInfoConnection) x.Type.Equals(Type))
            If idx = -1 Then Return
            _ConnectionTypeHandlers.RemoveAt(idx)
        End Sub

        ''' <summary>
        ''' Checks the registry by Type equality only; the delegates are not compared.
        ''' </summary>
        Public Shared Function TestForFileInfoHandler(Type As Type) As Boolean
            Return _ConnectionTypeHandlers.FindIndex(Function(x As FileInfoConnection) x.Type.Equals(Type)) <> -1
        End Function

        ''' <summary>
        ''' Copies from Stream to Target in BufferLength chunks and returns True on completion. Both
        ''' streams are closed and disposed on every path, including the early returns, so a caller
        ''' must not use either stream afterwards.
        ''' </summary>
        Protected Shared Function CopyStream(ByVal Stream As IO.Stream, ByVal Size As Long, ByVal Target As IO.Stream, Optional ByVal BufferLength As Integer = -1) As Boolean
            ' -1 selects the shared FileSystemInfo.BufferLength; any other value is used as the
            ' chunk size.
            If BufferLength = -1 Then BufferLength = FileSystemInfo.BufferLength
            ' A missing source still releases the target, so an opened output handle is not left
            ' behind.
            If Stream Is Nothing Then
                If Target IsNot Nothing Then
                    Target.Close()
                    Try
                        Target.Dispose()
                    Catch
                    End Try
                End If
                Return False
            End If
            ' A missing target releases the source for the same reason.
            If Target Is Nothing Then
                Stream.Close()
                Try
                    Stream.Dispose()
                Catch
                End Try
                Return False
            End If
            Dim Buffer(BufferLength - 1) As Byte, Read As Integer = 0
            Try
                ' A positive Size copies at most Size bytes. With Size 1300 and a 512 buffer, the
                ' reads are 512, 512 and 276, and Size reaches 0, which ends the loop. A Read of 0
                ' also ends it early if the stream is shorter.
                If Size > 0 Then
                    Do
                        Read = Stream.Read(Buffer, 0, CInt(Math.Min(BufferLength, Size)))
                        Target.Write(Buffer, 0, Read) : Size -= Read
                        If Size <= 0 Then Exit Do
                    Loop Until Read = 0
                ElseIf Size = -1 Then
                    ' Size -1 means copy until Read returns 0. Size 0, or any other negative
                    ' value, copies nothing and still returns True.
                    Do
                        Read = Stream.Read(Buffer, 0, BufferLength) : Target.Write(Buffer, 0, Read)
                    Loop Until Read = 0
                End If
                Return True
            Catch
                ' Any read or write exception becomes False; the Finally block still closes both
                ' streams.
                Return False
            Finally
                Try
                    Stream.Close() : Stream.Dispose()
                Catch
                End Try
                Try
                    Target.Close() : Target.Dispose()
                Catch
                End Try
                Buffer = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Copies files, or the files of directories, to matching destinations. Flattening, clash
        ''' detection, the user's decision and the threaded copy run in that order. It returns False
        ''' on invalid input, on an empty set or when the worker did not finish without an abort.
        ''' </summary>
        Public Shared Function Copy(ByVal Files() As FileSystemInfo, ByVal Destinations() As FileSystemInfo, ByVal Form As System.Windows.Forms.Control) As Boolean
            Dim InfoFiles(), InfoDirectory() As FileInfo : InfoFiles = Nothing : InfoDirectory = Nothing
            Try
                ' Invalid input, such as unequal lengths or unsupported pairs, raises an exception
                ' here, and the exception is turned into a message box and False.
                If Not _FindEqualDestinations_FileList_Dist(Files, Destinations, InfoFiles, InfoDirectory) Then Return False
            Catch Ex As Exception
                MessageBox.Message.Show(Form, Ex.Message, "", MessageBox.eIcon.Error, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                Return False
            End Try
            ' Source directories with no files produce no pairs; nothing is shown in that case.
            If InfoFiles.Length = 0 Then Return False
            Dim fal As New FileActionList(InfoFiles, InfoDirectory)
            Dim thr As New System.Threading.Thread(AddressOf _FindEqualDestinations) With {.Priority = System.Threading.ThreadPriority.Highest, .Name = "Find equal destinations"}
            'get equal names and set fal.Action
            thr.Start(fal) : thr.Join()
            Using fadf As New FileActionDialog
                'fal must have its Action()() set on this stage
                fal.Dialog = fadf
                ' Clashes exist: the dialog opens on its replace-or-ignore page and uses the
                ' directories of the first clashing pair as labels. FileHandling then updates
                ' Action as the user decides.
                If fal.ActionCount > 0 Then
                    Dim Dest As String = "", Src As String = ""
                    For x As Integer = 0 To fal.Source.GetUpperBound(0)
                        If fal.Action(x) = FileActionList.DoAction.Exists Then Src = fal.Source(x).Directory.DisplayName : Dest = fal.Destination(x).Directory.DisplayName : Exit For
                    Next
                    fadf.ShowCheckForOverride(fal.ActionCount, InfoFiles.Length, Src, Dest)
                    AddHandler fadf.FileHandling, AddressOf fal.FileHandling
                End If
                thr = New System.Threading.Thread(AddressOf _Copy_Worker) With {.Priority = System.Threading.ThreadPriority.Highest, .Name = "Copy worker thread"}
                ' The worker starts before the modal ShowDialog blocks this thread. The worker
                ' waits until the dialog is visible and closes it when done. After that Join makes
                ' sure Success has been written before it is returned.
                thr.Start(fal) : fadf.ShowDialog(Form) : thr.Join() : Return fal.Success
            End Using
        End Function

        ''' <summary>
        ''' Moves each source to its destination on a worker thread and drives the dialog's progress
        ''' display. The structure is the same as _Copy_Worker, except that sources are moved or
        ''' deleted after transfer.
        ''' </summary>
        Protected Shared Sub _Move_Worker(o As Object)
            If o Is Nothing Then Return
            Dim fal As FileActionList = TryCast(o, FileActionList)
            If fal Is Nothing Then Return
            ' fal and fal_ refer to the same FileActionList.
            Dim fal_ As FileActionList = o, fadf As FileActionDialog = fal_.Dialog, TotalSize As Long = 0, Abort As Boolean = False
            ' Waits, polling every 500 ms, while the user is still deciding about clashes. If the
            ' dialog is disposed or loses its handle, the worker returns without setting Success,
            ' so the caller gets False.
            Do While fadf.Page = FileActionDialog.ePage.ReplaceOrIgnore
                System.Threading.Thread.Sleep(500)
                If fadf.IsDisposed Then Return
                If Not fadf.IsHandleCreated Then Return
            Loop
            ' The progress total is the sum of all source lengths, including pairs that will be
            ' skipped. For this reason every skip path calls IncrementProgress with the file's
            ' length.
            For x As Integer = 0 To fal.Source.GetUpperBound(0) : TotalSize += fal.Source(x).Length : Next
            While Not fadf.Visible OrElse Not fadf.IsHandleCreated : System.Threading.Thread.Sleep(50) : End While
            fadf.ThreadSaveRefresh() : fadf.StartAction(fal.Source.Length, TotalSize)
            For x As Integer = 0 To fal_.Source.GetUpperBound(0)
                ' Waits while the dialog reports Wait, which pauses between files.
                Do Until Not fadf.CurrentAction = WPProgress.ProgressAction.Wait : System.Threading.Thread.Sleep(50) : Loop
                ' Stop ends the loop without setting Abort, so Success can still be True.
                If fadf.CurrentAction = WPProgress.ProgressAction.Stop OrElse Not fadf.IsHandleCreated Then Exit For
                Dim src As FileInfo = fal_.Source(x), dest As FileInfo = fal_.Destination(x) : fadf.StartNewElement(src, dest.Directory.DisplayName)
                ' Override deletes the existing destination first, then falls through to the
                ' transfer below. Ignore counts the bytes and skips the pair. Run and Exists go
                ' straight to the transfer.
                Select Case fal_.Action(x)
                    Case FileActionList.DoAction.Override
                        Do
                            dest.Refresh()
                            Try
                                ' A False return from Delete and a thrown exception get the same
                                ' Abort/Retry/Ignore prompt. Retry re-runs the Refresh and Delete,
                                ' and the Finally blocks reset the dialog to Run even when Exit
                                ' For or Continue leaves the block.
                                If Not dest.Delete Then
                                    Try
                                        fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                        Select Case MessageBox.Message.Show(fadf, "", src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                            Case MessageBox.eButton.Abort : Abort = True : Exit For
                                            Case MessageBox.eButton.Retry : Continue Do
                                            Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        End Select
                                    Finally
                                        fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                    End Try
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    Case FileActionList.DoAction.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                    Case FileActionList.DoAction.Run, FileActionList.DoAction.Exists
                End Select
                ' Both sides share the same non-null StreamHelper, so the move is done through the
                ' source directory's MoveFile. On success the source object is renamed to the
                ' destination path.
                If src.StreamHelper Is dest.StreamHelper AndAlso src.StreamHelper IsNot Nothing Then
                    Dim dir As DirectoryInfo = src.Directory
                    ' With no source directory the move cannot be done this way, so only Abort or
                    ' Ignore is offered.
                    If dir Is Nothing Then
                        Try
                            fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                            Select Case MessageBox.Message.Show(fadf, "", src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.Abort Or MessageBox.eButton.Ignore, MessageBox.eButton.None, "")
                                Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                Case MessageBox.eButton.Abort : Abort = True : Exit For
                            End Select
                        Finally
                            fadf.ChangeAction(WPProgress.ProgressAction.Run)
                        End Try
                    Else
                        Do
                            Try
                                If dir.MoveFile(src.FullName, dest.FullName) Then
                                    src.UpdateFileName(dest.FullName) : src.DisplayName = dest.DisplayName : dest.Refresh()
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    End If
                    fadf.IncrementProgress(src.Length) : Continue For
                Else
                    Dim ainf As IO.FileInfo
                    ' Two local paths use System.IO.FileInfo.MoveTo. MoveTo raises an exception if
                    ' the destination exists, and this is why Override deletes the destination
                    ' beforehand.
                    If src.AccessType = AccessType.Local AndAlso dest.AccessType = AccessType.Local Then
                        Do
                            ainf = New IO.FileInfo(src.FullName)
                            Try
                                ainf.MoveTo(dest.FullName) : dest.Refresh()
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                        fadf.IncrementProgress(src.Length) : Continue For
                    Else
                        Do
                            Try
                                Dim SZ As Long = src.Length
                                ' Any other combination copies the bytes through the dialog's
                                ' CopyStream from the opened source to the destination's write
                                ' stream, then deletes the source. The source stays in place if
                                ' the copy reports False.
                                If fadf.CopyStream(src.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, SZ), src.Length, dest.OpenWrite, -1) Then
                                    dest.Refresh()
                                    Try
                                        Do
                                            Try
                                                ' Exit Do leaves only this delete retry loop; Retry
                                                ' repeats the delete alone, without copying again.
                                                src.Delete() : Exit Do
                                            Catch ex As Exception
                                                fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                                Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                                    Case MessageBox.eButton.Retry : Continue Do
                                                    Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                                    Case MessageBox.eButton.Abort : Abort = True : Exit For
                                                End Select
                                                Exit Do
                                            End Try
                                        Loop
                                    Finally
                                        fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                    End Try
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    End If
                End If
            Next
            ' Success reflects only whether Abort was chosen. ThreadSaveClose closes the dialog,
            ' which lets the caller's ShowDialog return.
            fal_.Success = Not Abort : fadf.ThreadSaveClose()
        End Sub

        ''' <summary>
        ''' Copies each source to its destination on a worker thread, with the same waiting,
        ''' pausing, stop and Abort/Retry/Ignore handling as _Move_Worker. Sources are left in
        ''' place.
        ''' </summary>
        Protected Shared Sub _Copy_Worker(o As Object)
            If o Is Nothing Then Return
            Dim fal As FileActionList = TryCast(o, FileActionList)
            If fal Is Nothing Then Return
            Dim fal_ As FileActionList = o, fadf As FileActionDialog = fal_.Dialog, TotalSize As Long = 0, Abort As Boolean = False
            ' Runs while the user resolves clashes. If the dialog goes away first, the worker
            ' returns with Success still False.
            Do While fadf.Page = FileActionDialog.ePage.ReplaceOrIgnore
                System.Threading.Thread.Sleep(500)
                If fadf.IsDisposed Then Return
                If Not fadf.IsHandleCreated Then Return
            Loop
            ' Sums every source length so that completed and skipped pairs together fill the
            ' progress range.
            For x As Integer = 0 To fal.Source.GetUpperBound(0) : TotalSize += fal.Source(x).Length : Next
            While Not fadf.Visible OrElse Not fadf.IsHandleCreated : System.Threading.Thread.Sleep(50) : End While
            fadf.ThreadSaveRefresh() : fadf.StartAction(fal.Source.Length, TotalSize)
            For x As Integer = 0 To fal_.Source.GetUpperBound(0)
                Do Until Not fadf.CurrentAction = WPProgress.ProgressAction.Wait : System.Threading.Thread.Sleep(50) : Loop
                ' Stops cleanly on a user Stop or a lost window handle; Abort stays False.
                If fadf.CurrentAction = WPProgress.ProgressAction.Stop OrElse Not fadf.IsHandleCreated Then Exit For
                Dim src As FileInfo = fal_.Source(x), dest As FileInfo = fal_.Destination(x) : fadf.StartNewElement(src, dest.Directory.DisplayName)
                ' Override has to delete the destination first, because the copy paths below do
                ' not overwrite. The loop then falls through to the copy.
                Select Case fal_.Action(x)
                    Case FileActionList.DoAction.Override
                        Do
                            dest.Refresh()
                            Try
                                ' Abort leaves the For loop through the Finally block, so the
                                ' dialog is switched back to Run even when aborting.
                                If Not dest.Delete Then
                                    Try
                                        fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                        Select Case MessageBox.Message.Show(fadf, "", src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                            Case MessageBox.eButton.Abort : Abort = True : Exit For
                                            Case MessageBox.eButton.Retry : Continue Do
                                            Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        End Select
                                    Finally
                                        fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                    End Try
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    Case FileActionList.DoAction.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                    Case FileActionList.DoAction.Run, FileActionList.DoAction.Exists
                End Select
                ' Shared, non-null StreamHelper: the source directory's CopyFile performs the
                ' copy. On success the source object is given the destination's path and display
                ' name.
                If src.StreamHelper Is dest.StreamHelper AndAlso src.StreamHelper IsNot Nothing Then
                    Dim dir As DirectoryInfo = src.Directory
                    ' Without a source directory no copy is attempted; the user can only skip the
                    ' pair or abort.
                    If dir Is Nothing Then
                        Try
                            fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                            Select Case MessageBox.Message.Show(fadf, "", src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.Abort Or MessageBox.eButton.Ignore, MessageBox.eButton.None, "")
                                Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                Case MessageBox.eButton.Abort : Abort = True : Exit For
                            End Select
                        Finally
                            fadf.ChangeAction(WPProgress.ProgressAction.Run)
                        End Try
                    Else
                        Do
                            Try
                                If dir.CopyFile(src.FullName, dest.FullName) Then
                                    src.UpdateFileName(dest.FullName) : src.DisplayName = dest.DisplayName : dest.Refresh()
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    End If
                    fadf.IncrementProgress(src.Length) : Continue For
                Else
                    Dim ainf As IO.FileInfo
                    ' Two local paths use System.IO.FileInfo.CopyTo without overwrite, which
                    ' raises an exception if the destination still exists.
                    If src.AccessType = AccessType.Local AndAlso dest.AccessType = AccessType.Local Then
                        Do
                            ainf = New IO.FileInfo(src.FullName)
                            Try
                                ainf.CopyTo(dest.FullName) : dest.Refresh()
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                        fadf.IncrementProgress(src.Length) : Continue For
                    Else
                        Do
                            Try
                                Dim SZ As Long = src.Length
                                ' Mixed or remote back ends copy through the dialog's CopyStream.
                                ' dest is refreshed only when the copy reports success.
                                If fadf.CopyStream(src.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, SZ), src.Length, dest.OpenWrite, -1) Then
                                    dest.Refresh()
                                End If
                            Catch ex As Exception
                                Try
                                    fadf.ChangeAction(WPProgress.ProgressAction.[Error])
                                    Select Case MessageBox.Message.Show(fadf, "" & ex.Message, src.DisplayName & "=>" & dest.DisplayName, MessageBox.eIcon.Error, MessageBox.eButton.AbortRetryIgnore, MessageBox.eButton.None, "")
                                        Case MessageBox.eButton.Retry : Continue Do
                                        Case MessageBox.eButton.Ignore : fadf.IncrementProgress(src.Length) : Continue For
                                        Case MessageBox.eButton.Abort : Abort = True : Exit For
                                    End Select
                                Finally
                                    fadf.ChangeAction(WPProgress.ProgressAction.Run)
                                End Try
                            End Try
                            Exit Do
                        Loop
                    End If
                End If
            Next
            ' Reports the outcome to the caller and closes the dialog from the worker thread.
            fal_.Success = Not Abort : fadf.ThreadSaveClose()
        End Sub

        ''' <summary>
        ''' Fills Action and ActionCount before the dialog opens. A pair whose destination equals
        ''' its source under FileInfo's = operator gets a new, unused destination name. Any other
        ''' pair whose destination already exists is marked Exists and counted.
        ''' </summary>
        Public Shared Sub _FindEqualDestinations(ByVal o As Object)
            If o Is Nothing Then Return
            Dim fal As FileActionList = TryCast(o, FileActionList) : If fal Is Nothing Then Return
            Dim Hits As Integer = 0
            With fal
                For x As Integer = 0 To fal.Destination.GetUpperBound(0)
                    If .Destination(x) = .Source(x) Then
                        ' Works on a clone so that candidate names can be tried without changing
                        ' the real destination until a free one is found.
                        Dim tmpCopy As FileInfo = .Destination(x).Clone(Nothing)
                        ' a is the bare file name plus a space and b is the extension; every
                        ' candidate is built from these two parts.
                        Dim a As String = System.IO.Path.GetFileNameWithoutExtension(.Destination(x).DisplayName) & " ", b As String = .Destination(x).Extension
                        tmpCopy.DisplayName = a & b : tmpCopy.Refresh()
                        Dim y As Integer = 2, RelatedFile As Integer = -1, found As Boolean
                        Do
                            ' Tries numbered names with y starting at 2, so a taken first
                            ' candidate leads to 2, then 3, and so on, until Exists is False.
                            Do While tmpCopy.Exists
                                tmpCopy.DisplayName = a & ")" & y & "(" & b : tmpCopy.Refresh()
                                y += 1
                            Loop
                            found = False
                            ' A name that is free on disk may still be the target of another pair
                            ' in this batch. Each such collision bumps y, and the outer loop then
                            ' checks the new name on disk again.
                            Do
                                RelatedFile = Array.FindIndex(.Destination, Function(z As FileInfo) z = tmpCopy)
                                If RelatedFile = -1 Then Exit Do
                                found = True : tmpCopy.DisplayName = a & ")" & y & "(" & b : y += 1
                            Loop
                            If Not found Then Exit Do
                            tmpCopy.Refresh()
                        Loop
                        ' Renames the real destination to the free name. Its Action stays Run, so
                        ' it is not counted as a clash.
                        .Destination(x).UpdateFileName(tmpCopy.FullName)
                    ElseIf .Destination(x).Exists Then
                        .Action(x) = FileActionList.DoAction.Exists : Hits += 1
                    End If
                Next : .ActionCount = Hits
            End With
        End Sub

        ''' <summary>
        ''' Turns arbitrary file and directory pairs into two parallel FileInfo arrays. File to file
        ''' is used as given. File to directory targets a file of the same display name inside that
        ''' directory. Directory to directory pairs each entry of GetFiles with a same-named file in
        ''' the destination directory. The outputs are assigned only when the function returns True.
        ''' </summary>
        Protected Shared Function _FindEqualDestinations_FileList_Dist(<Runtime.InteropServices.In> ByVal Files() As FileSystemInfo, <Runtime.InteropServices.In> ByVal Destinations() As FileSystemInfo, <Runtime.InteropServices.Out> ByRef FileList() As FileInfo, <Runtime.InteropServices.Out> ByRef OtherSplit() As FileInfo) As Boolean
            Dim FI_Src, FI_Dest As New List(Of FileInfo)
            If Files Is Nothing Then Throw New ArgumentNullException("")
            If Destinations Is Nothing Then Throw New ArgumentNullException("")
            ' An empty Files array returns False without raising an exception; Nothing arrays and
            ' unequal lengths do raise one.
            If Files.Length = 0 Then Return False
            If Destinations.Length <> Files.Length Then Throw New ArgumentException("", "")
            For x As Integer = 0 To Files.GetUpperBound(0)
                If TryCast(Files(x), FileInfo) IsNot Nothing Then
                    If TryCast(Destinations(x), FileInfo) IsNot Nothing Then
                        FI_Src.Add(DirectCast(Files(x), FileInfo)) : FI_Dest.Add(DirectCast(Destinations(x), FileInfo))
                    ElseIf TryCast(Destinations(x), DirectoryInfo) IsNot Nothing Then
                        With DirectCast(Destinations(x), DirectoryInfo)
                            Dim ni As FileInfo = .GenerateFileInfoForThisDirectory(Files(x).DisplayName)
                            ' The destination directory could not produce a FileInfo for this
                            ' name; the whole operation stops.
                            If ni Is Nothing Then Throw New ArgumentException("" & .DisplayName)
                            FI_Src.Add(DirectCast(Files(x), FileInfo)) : FI_Dest.Add(ni)
                        End With
                    Else
                        Throw New ArgumentException("" & x & "" & Destinations(x).GetType.Name, "")
                    End If
                ElseIf TryCast(Files(x), DirectoryInfo) IsNot Nothing Then
                    If TryCast(Destinations(x), DirectoryInfo) IsNot Nothing Then
                        Dim fis() As FileInfo = DirectCast(Files(x), DirectoryInfo).GetFiles
                        ' An empty or Nothing file list adds no pairs, so a batch of empty
                        ' directories gives empty arrays and the caller's length check returns
                        ' False.
                        If fis IsNot Nothing AndAlso fis.Length <> 0 Then
                            With DirectCast(Destinations(x), DirectoryInfo)
                                For y As Integer = 0 To fis.GetUpperBound(0)
                                    FI_Src.Add(fis(y))
                                    Dim ni As FileInfo = .GenerateFileInfoForThisDirectory(fis(y).DisplayName)
                                    If ni Is Nothing Then Throw New ArgumentException("" & .DisplayName)
                                    FI_Dest.Add(ni)
                                Next
                            End With
                        End If
                    Else
                        ' A directory source needs a directory destination; directory to file is
                        ' rejected.
                        Throw New ArgumentException("" & x & "" & Destinations(x).GetType.Name, "")
                    End If
                Else
                    ' Sources that are neither FileInfo nor DirectoryInfo are rejected with their
                    ' index and type name.
                    Throw New ArgumentException("" & x & "" & Files(x).GetType.Name, "")
                End If
            Next
            FileList = FI_Src.ToArray
            OtherSplit = FI_Dest.ToArray
            Return True
        End Function

        ''' <summary>
        ''' Same sequence as Copy, but starts _Move_Worker. The Files and Destinations arrays must
        ''' have the same length and correspond by index.
        ''' </summary>
        Public Shared Function Move(ByVal Files() As FileSystemInfo, ByVal Destinations() As FileSystemInfo, ByVal Form As System.Windows.Forms.Control) As Boolean
            Dim InfoFiles(), InfoDirectory() As FileInfo : InfoFiles = Nothing : InfoDirectory = Nothing
            Try
                ' Validation errors are shown in a message box and give False before any thread
                ' starts.
                If Not _FindEqualDestinations_FileList_Dist(Files, Destinations, InfoFiles, InfoDirectory) Then Return False
            Catch Ex As Exception
                MessageBox.Message.Show(Form, Ex.Message, "", MessageBox.eIcon.Error, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
                Return False
            End Try
            If InfoFiles.Length = 0 Then Return False
            Dim fal As New FileActionList(InfoFiles, InfoDirectory)
            Dim thr As New System.Threading.Thread(AddressOf _FindEqualDestinations) With {.Priority = System.Threading.ThreadPriority.Highest, .Name = "Find equal destinations"}
            'get equal names and set fal.Action
            thr.Start(fal) : thr.Join()
            Using fadf As New FileActionDialog
                'fal must have its Action()() set on this stage
                fal.Dialog = fadf
                ' Only a batch with existing destinations opens the dialog on the clash page and
                ' subscribes FileHandling.
                If fal.ActionCount > 0 Then
                    Dim Dest As String = "", Src As String = ""
                    For x As Integer = 0 To fal.Source.GetUpperBound(0)
                        If fal.Action(x) = FileActionList.DoAction.Exists Then Src = fal.Source(x).Directory.DisplayName : Dest = fal.Destination(x).Directory.DisplayName : Exit For
                    Next
                    fadf.ShowCheckForOverride(fal.ActionCount, InfoFiles.Length, Src, Dest)
                    AddHandler fadf.FileHandling, AddressOf fal.FileHandling
                End If
                thr = New System.Threading.Thread(AddressOf _Move_Worker) With {.Priority = System.Threading.ThreadPriority.Highest, .Name = "Move worker thread"}
                ' The modal dialog runs on this thread while the worker moves files; Join waits
                ' for the worker before Success is read.
                thr.Start(fal) : fadf.ShowDialog(Form) : thr.Join() : Return fal.Success
            End Using
        End Function

        ''' <summary>
        ''' Divides a byte count by 1024 up to three times, each step only while the value is still
        ''' at least 1024. For example, 5,242,880 becomes 5120 and then 5.
        ''' </summary>
        Public Shared Function FormatBytes(ByVal Size As Long) As String
            Dim SValue As Double, SSize As String = ""
            SValue = Size
            SSize = ""
            If SValue >= 1024 Then
                SValue /= 1024
                SSize = ""
            End If
            If SValue >= 1024 Then
                SValue = SValue / 1024
                SSize = ""
            End If
            If SValue >= 1024 Then
                Dim tmpValue As Double = SValue / 1024
                SValue = tmpValue
                SSize = ""
            End If
            ' Formats the scaled value with either two fixed decimals or up to three optional
            ' decimals, depending on SSize.
            If SSize = "" Then Return SValue.ToString("0.00") & SSize Else Return SValue.ToString("0.### ") & SSize
        End Function
    End Class
End Namespace
