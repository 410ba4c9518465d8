' Builds a toolbar of external program launchers from the ReadProgInfo INI section and runs the
' chosen program on its own STA thread. ReadProgramInfos reads each program's path, parameters,
' clipboard text, wait flag and delimiter, gets a cached or shell icon through IconSpace, and
' stores the settings in each button's Tag. NamedThread expands %...% variables against the
' thumbnail view. Before a waited call it can back up the Exif and IPTC data of the focused or
' selected images and write that data back afterwards, then it reports completion through a
' callback that drops it from _Threads. Localized message texts are held in a shared array indexed
' by ResourceIndex and swapped through the ILocalizationResource members.
Partial Public Class clsProgramStart
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Separator placed between paths when %SelectImagesPaths% is expanded; FileParameter joins
    ''' with %SEP% and wraps the whole list in '#' characters.
    ''' </summary>
    Public Enum FileDelimiter
        CR
        LF
        CRLF
        FileParameter
    End Enum
    Private _INI As INI.FileBase
    ''' <summary>
    ''' The ReadProgInfo section, which the constructor creates when it is missing; every program
    ''' key is read from it.
    ''' </summary>
    Private _Section As INI.Section
    ''' <summary>
    ''' Target for the launcher buttons; ReadProgramInfos clears it and shows it only when at least
    ''' one button was added.
    ''' </summary>
    Private WithEvents _ToolStrip As ToolStrip
    ''' <summary>
    ''' Thumbnail view passed to each NamedThread for focus, selection and directory lookups; it
    ''' also supplies the owner form for error messages.
    ''' </summary>
    Private _FileView As Thumbnail.View
    ''' <summary>
    ''' Positions must match the order of both arrays in GetLocalResources and the names read from a
    ''' language section, since _Resources is indexed by these values.
    ''' </summary>
    Public Enum ResourceIndex
        ReadProgInfo
        Icon
        ProgramNotFound
        GivenPath
        ErrorByCalling
        Path
        Parameter

    End Enum
    ''' <summary>
    ''' Settings of one launcher as read from the INI section; a copy travels in the button Tag and
    ''' is handed to NamedThread, which unboxes it on the worker thread.
    ''' </summary>
    Public Structure ProgramParameters
        Public Name As String
        Public Description As String
        Public Path As String
        Public Parameter As String
        ''' <summary>
        ''' Text put on the clipboard, after variable expansion, just before the program starts; if
        ''' the expansion is empty the clipboard is left alone.
        ''' </summary>
        Public Clipboard As String
        Public SaveMetaData As Boolean
        ''' <summary>
        ''' When set, the view selection is saved and restored and a metadata backup is considered;
        ''' only an actual backup makes Shell block until the program exits.
        ''' </summary>
        Public Wait As Boolean
        Public FileDelimiter As FileDelimiter

    End Structure
    ''' <summary>
    ''' Cache of program icons keyed by executable path and stamped with the file's last write time,
    ''' so a changed executable gets a fresh icon; Save and Load persist it to a binary file.
    ''' </summary>
    Public Class IconSpace
        Implements IEnumerable(Of ProgramIcon), IDisposable

        Private _Icons As New List(Of ProgramIcon)
        ''' <summary>
        ''' Set by Add, Remove, Clear and the IconEx fetch, reset only by Load; Save writes nothing
        ''' while it is False.
        ''' </summary>
        Private _Dirty As Boolean = False
        ''' <summary>
        ''' Remembered by Load even when the file does not exist yet, so a later Save without an
        ''' argument writes back to the same place.
        ''' </summary>
        Private _FileName As String = Nothing

        Public Sub New()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of ProgramIcon) Implements IEnumerable(Of ProgramIcon).GetEnumerator
            Return _Icons.GetEnumerator
        End Function
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _Icons.GetEnumerator
        End Function
        ''' <summary>
        ''' Live list, not a copy; changes made through it do not set the dirty flag.
        ''' </summary>
        Public ReadOnly Property Items() As List(Of ProgramIcon)
            Get
                Return _Icons
            End Get
        End Property

        ''' <summary>
        ''' Layout written: an Int32 count, then for each icon a length-prefixed path string, the
        ''' Int64 ToBinary form of the change date, an Int32 byte length and the PNG bytes. Load
        ''' reads in the same order, so both must change together. Returns False without writing
        ''' when no file name is known or nothing changed.
        ''' </summary>
        Public Function Save(Optional ByVal FileName As String = Nothing) As Boolean
            If String.IsNullOrEmpty(FileName) Then FileName = _FileName
            If String.IsNullOrEmpty(FileName) Then Return False
            If _Dirty = False Then Return False
            Using Stream As System.IO.FileStream = System.IO.File.Open(FileName, IO.FileMode.Create)
                Dim Writer As New IO.BinaryWriter(Stream)
                Writer.Write(_Icons.Count)
                For Each Item As ProgramIcon In _Icons
                    ' A null path is written as an empty string because BinaryWriter.Write throws
                    ' on a null string.
                    Writer.Write(If(Item.ProgPath, ""))
                    Writer.Write(Item.FileChangeDate.ToBinary)
                    Using Buffer As New IO.MemoryStream
                        Item.Icon.Save(Buffer, System.Drawing.Imaging.ImageFormat.Png)
                        ' The length prefix lets Load read exactly this many bytes for the image.
                        Writer.Write(CInt(Buffer.Length))
                        Writer.Write(Buffer.ToArray)
                    End Using
                Next
                Writer.Flush()
                Stream.Close()
            End Using
            Return True
        End Function
        ''' <summary>
        ''' Returns False when the name is empty, the file is missing or reading fails, and in each
        ''' of these cases the old list has already been cleared. After a successful read, entries
        ''' whose executable no longer exists are dropped and the cache is marked dirty, so the next
        ''' Save writes the smaller list.
        ''' </summary>
        Public Function Load(ByVal FileName As String) As Boolean

            _Icons.Clear()

            If String.IsNullOrEmpty(FileName) Then Return False
            _FileName = FileName

            If System.IO.File.Exists(FileName) = False Then Return False

            Using Stream As System.IO.FileStream = System.IO.File.Open(FileName, IO.FileMode.Open)
                Try
                    Dim Reader As New IO.BinaryReader(Stream)
                    Dim Count As Integer = Reader.ReadInt32
                    ' Items go into a separate list that replaces _Icons only after the whole file
                    ' was read, so a read error leaves the cache empty rather than half filled.
                    Dim LoadedIcons As New List(Of ProgramIcon)
                    For Entry As Integer = 1 To Count
                        Dim Item As New ProgramIcon
                        Item.ProgPath = Reader.ReadString
                        Item.FileChangeDate = Date.FromBinary(Reader.ReadInt64)
                        ' Reads the Int32 length first, then exactly that many PNG bytes.
                        Using Buffer As New IO.MemoryStream(Reader.ReadBytes(Reader.ReadInt32))
                            Using LoadedImage As Image = Image.FromStream(Buffer)
                                ' Copied into a new Bitmap so the image no longer depends on the
                                ' MemoryStream, which Image.FromStream otherwise needs to keep
                                ' open for the image's lifetime.
                                Item.Icon = New Bitmap(LoadedImage)
                            End Using
                        End Using
                        LoadedIcons.Add(Item)
                    Next
                    _Icons = LoadedIcons
                Catch ex1 As IO.FileLoadException
                    Return False
                Catch ex As Exception
                    Return False
                Finally
                    If Stream Is Nothing = False Then
                        Stream.Close()
                    End If
                End Try
            End Using

            ' Reached only on success, since both Catch blocks return.
            _Dirty = False

            ' Runs backwards so RemoveAt does not shift entries that are still to be checked.
            For n As Integer = _Icons.Count - 1 To 0 Step -1
                Dim Icon As ProgramIcon = _Icons.Item(n)
                If System.IO.File.Exists(Icon.ProgPath) = False Then
                    Icon.Icon.Dispose()
                    Icon.Icon = Nothing
                    _Icons.RemoveAt(n)
                    _Dirty = True
                End If
                Icon = Nothing
            Next

            Return True
        End Function

        ''' <summary>
        ''' Disposes every cached bitmap before emptying the list, so images taken directly from
        ''' Items become unusable; clones handed out by IconEx and Icon are separate images.
        ''' </summary>
        Public Sub Clear()
            For n As Integer = 0 To _Icons.Count - 1
                With _Icons.Item(n)
                    .Icon.Dispose()
                    .Icon = Nothing
                    .ProgPath = Nothing
                End With
            Next
            _Icons.Clear()
            _Dirty = True
        End Sub
        ''' <summary>
        ''' Default property returning a clone of the cached icon. It fetches the icon from the
        ''' shell when the path is not cached or when the file's last write time differs from the
        ''' stored one. A stale entry is removed and the loop runs again, so the second pass takes
        ''' the fetch branch. Returns Nothing for a missing file, a shell error or no icon; the
        ''' caller owns the returned image.
        ''' </summary>
        Default Public ReadOnly Property IconEx(ByVal ProgPath As String) As Image
            Get
                Dim Idx As Integer
                Do
                    Idx = _Icons.FindIndex(Function(s) ProgPath.Equals(s.ProgPath))

                    If Idx = -1 Then
                        If System.IO.File.Exists(ProgPath) = False Then Return Nothing
                        Dim Icon As Drawing.Icon = Nothing
                        Try
                            Icon = (New ShellFileInfo(ProgPath, ShellFileInfo.SHGetFileInfoConstants.Icon)).ShellIcon
                        Catch ex As Exception
                            Return Nothing
                        End Try
                        If Icon Is Nothing Then Return Nothing
                        ' The cache keeps one ToBitmap conversion and the caller gets a clone of a
                        ' second one, so the two never share an image.
                        Dim NewIcon As ProgramIcon = New ProgramIcon With {.ProgPath = ProgPath, .Icon = Icon.ToBitmap}
                        NewIcon.FileChangeDate = New IO.FileInfo(ProgPath).LastWriteTime
                        _Icons.Add(NewIcon)
                        _Dirty = True
                        Return DirectCast(Icon.ToBitmap.Clone(), Image)
                    End If

                    With New IO.FileInfo(ProgPath)
                        If .LastWriteTime = _Icons.Item(Idx).FileChangeDate Then
                            Return DirectCast(_Icons.Item(Idx).Icon.Clone(), Image)
                        End If
                        ' Removing the stale entry makes FindIndex return -1 on the next pass.
                        Remove(ProgPath)
                    End With

                Loop
            End Get
        End Property
        ''' <summary>
        ''' Lookup only: unlike IconEx, it never asks the shell and returns Nothing when the entry
        ''' is missing or out of date.
        ''' </summary>
        Public ReadOnly Property Icon(ByVal ProgPath As String) As Image
            Get
                Dim Idx As Integer = _Icons.FindIndex(Function(s) ProgPath.Equals(s.ProgPath))
                If Idx <> -1 Then
                    With New IO.FileInfo(ProgPath)
                        If .LastWriteTime = _Icons.Item(Idx).FileChangeDate Then
                            With _Icons.Item(Idx)
                                Return DirectCast(.Icon.Clone(), Image)
                            End With
                        End If
                    End With
                End If
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Stores the given image under the path together with the file's current write time. When
        ''' the entry is already up to date, it returns False and keeps the existing entry, and the
        ''' passed image is not taken over. Otherwise the old bitmap is disposed and replaced, and
        ''' the cache is marked dirty.
        ''' </summary>
        Public Function Add(ByVal ProgPath As String, ByVal Icon As Image) As Boolean
            Dim Idx As Integer = _Icons.FindIndex(Function(s) ProgPath.Equals(s.ProgPath))
            If Idx <> -1 Then
                With _Icons.Item(Idx)
                    Dim tmpDate As Date = New IO.FileInfo(ProgPath).LastWriteTime
                    If tmpDate = .FileChangeDate Then Return False
                    .FileChangeDate = tmpDate
                    If .Icon Is Nothing = False Then
                        .Icon.Dispose()
                    End If
                    .Icon = Icon
                End With
            Else
                Dim NewIcon As ProgramIcon = New ProgramIcon With {.ProgPath = ProgPath, .Icon = Icon}
                NewIcon.FileChangeDate = New IO.FileInfo(ProgPath).LastWriteTime
                _Icons.Add(NewIcon)
            End If
            _Dirty = True
            Return True
        End Function
        ''' <summary>
        ''' Disposes the cached bitmap and drops the entry; returns False when the path is not
        ''' cached.
        ''' </summary>
        Public Function Remove(ByVal ProgPath As String) As Boolean
            Dim Idx As Integer = _Icons.FindIndex(Function(s) ProgPath.Equals(s.ProgPath))
            If Idx <> -1 Then
                With _Icons.Item(Idx)
                    .Icon.Dispose()
                    .Icon = Nothing
                    .ProgPath = Nothing
                End With
                _Icons.RemoveAt(Idx)
            Else
                Return False
            End If
            _Dirty = True
            Return True
        End Function
#Region "IDisposable Support"
        Private _IsDisposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Only the explicit Dispose path clears and disposes the icons; the flag makes repeated
        ''' calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If _IsDisposed = False Then
                If disposing = True Then
                    Me.Clear()
                End If
                _IsDisposed = True
            End If
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' One cache entry; FileChangeDate is the executable's LastWriteTime at the moment the icon was
    ''' taken.
    ''' </summary>
    <Serializable>
    Public Class ProgramIcon
        Public Icon As Drawing.Image
        Public ProgPath As String
        Public FileChangeDate As Date

    End Class
    ''' <summary>
    ''' Invoked on the worker thread when ProgramStart reaches its end.
    ''' </summary>
    Public Delegate Sub DelegateReady(ByVal Sender As NamedThread)
    ''' <summary>
    ''' Runs one launch on its own thread and keeps the launch's name and completion state for
    ''' ProgramsAlive and ProgramNames.
    ''' </summary>
    Public Class NamedThread

        Private _Thread As System.Threading.Thread
        Private _ProgramName As String
        Private _FileView As Thumbnail.View
        Private _Ready As Boolean = False
        Private _EventReady As DelegateReady

        Public Declare Sub SetLastError Lib "kernel32.dll" (ByVal dwErrCode As Integer)

        ''' <summary>
        ''' The thread starts at once with a boxed copy of the parameters. STA is required because
        ''' ProgramStart calls Clipboard.SetText, which throws on non-STA threads; the application
        ''' culture is copied so formatting matches the UI.
        ''' </summary>
        Public Sub New(ByVal ProgramParameters As ProgramParameters, ByVal FileView As Thumbnail.View, ByVal EventReady As DelegateReady)
            _ProgramName = ProgramParameters.Name
            _Thread = New System.Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf ProgramStart))
            _Thread.CurrentCulture = My.Application.Culture
            _Thread.SetApartmentState(Threading.ApartmentState.STA)
            _FileView = FileView
            _Thread.Start(ProgramParameters)
            _EventReady = EventReady
        End Sub

        ''' <summary>
        ''' Stays True until ProgramStart has finished all its work, including the metadata restore;
        ''' it reads only the flag, not the thread state.
        ''' </summary>
        Public ReadOnly Property IsAlive() As Boolean
            Get
                Return _Ready = False
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return _ProgramName
            End Get
        End Property
        ''' <summary>
        ''' Does nothing for a finished thread; any exception raised by Abort is swallowed.
        ''' </summary>
        Public Sub Abort()
            If _Thread.IsAlive = False Then Exit Sub
            Try
                _Thread.Abort()
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Worker body. It sets the clipboard, checks the executable, and with Wait saves the view
        ''' selection and backs up metadata. It then expands the parameters and runs the program,
        ''' restores metadata and selection, marks itself ready and fires the callback. When the
        ''' executable is missing, it shows a message and returns before _Ready is set or the
        ''' callback runs.
        ''' </summary>
        Private Sub ProgramStart(ByVal obj As Object)

            Dim Idx As Integer
            Dim ProgramParameters As ProgramParameters = DirectCast(obj, ProgramParameters)

            ' Expanded before the path check, so the clipboard is set even when the program turns
            ' out to be missing.
            Dim sClipboard As String = ReplaceVariables(ProgramParameters.Clipboard, ProgramParameters.FileDelimiter)
            If sClipboard.Length > 0 Then
                Clipboard.SetText(sClipboard)
            End If

            Dim aFordFileInfo() As RenraRia.File.FileInfo = New RenraRia.File.FileInfo() {}
            Dim FocusFordFileInfo As RenraRia.File.FileInfo = Nothing
            Dim Exif As RenraRia.Picture.Tiff = Nothing
            Dim IPTC As Binary = Nothing

            Dim TempPath As String = ""
            Dim Mirrored As Boolean = False

            If System.IO.File.Exists(ProgramParameters.Path) = False Then
                RenraRia.MessageBox.Message.Show(String.Format(clsProgramStart._Resources(ResourceIndex.ProgramNotFound), ProgramParameters.Name) & vbNewLine & vbNewLine & clsProgramStart._Resources(ResourceIndex.Path) & ProgramParameters.Path, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Exit Sub
            End If

            If ProgramParameters.Wait = True Then

                ' Filled ByRef with the current selection, the focused file and an index, which
                ' RestoreSelect uses after the program has ended.
                _FileView.SaveSelect(aFordFileInfo, FocusFordFileInfo, Idx)

                ' A snapshot of the focused image's Exif and IPTC is taken only when the parameter
                ' is not empty, %ExifIptc appears in the parameter or clipboard text, and the file
                ' type allows writing metadata; this test also matches %ExifIptcDir.
                If String.IsNullOrEmpty(ProgramParameters.Parameter) = False AndAlso (ProgramParameters.Parameter.IndexOf("%ExifIptc", StringComparison.OrdinalIgnoreCase) > -1 _
                    OrElse ProgramParameters.Clipboard.IndexOf("%ExifIptc", StringComparison.OrdinalIgnoreCase) > -1) AndAlso FocusFordFileInfo Is Nothing = False _
                    AndAlso RenraRia.Picture.Picture.IsFileTypeMetaWriteable(FocusFordFileInfo.DisplayName) Then
                    Using DataPicture As New RenraRia.Picture.Picture(FocusFordFileInfo, False, False)
                        Exif = DataPicture.ExifObject
                        IPTC = DataPicture.IPTCObject

                        ' Mirrored makes Shell wait for the program and triggers the restore step
                        ' afterwards.
                        Mirrored = True
                    End Using
                End If

                ' Per-file backup for the whole selection: Exif goes to '<name>.Exif' and IPTC to
                ' a file named like the image itself, both inside a new folder under the temp
                ' directory.
                If String.IsNullOrEmpty(ProgramParameters.Parameter) = False AndAlso ProgramParameters.Parameter.IndexOf("%ExifIptcDir", StringComparison.OrdinalIgnoreCase) > -1 Then

                    TempPath = Environ("TEMP")
                    If String.IsNullOrEmpty(TempPath) Then TempPath = Environ("TMP")
                    If String.IsNullOrEmpty(TempPath) Then AppFunctions.PropertyPath()

                    ' The folder name is the current time text with ':' and '.' replaced by '-',
                    ' so it forms a valid path segment.
                    TempPath = System.IO.Path.Combine(TempPath, "" & Now.ToString.Replace(":"c, "-"c).Replace("."c, "-"c))

                    System.IO.Directory.CreateDirectory(TempPath)

                    For n = 0 To aFordFileInfo.GetUpperBound(0)

                        If RenraRia.Picture.Picture.IsFileTypeMetaWriteable(aFordFileInfo(n).DisplayName) Then
                            Using DataPicture As New RenraRia.Picture.Picture(aFordFileInfo(n), False, False)
                                If DataPicture.HasExif(False) Then
                                    Dim pExif As New RenraRia.Picture.Tiff
                                    pExif.ExifImport(DataPicture.ExifObject)
                                    pExif.Data.WriteFile(System.IO.Path.Combine(TempPath, aFordFileInfo(n).DisplayName & ".Exif"))
                                End If
                                If DataPicture.HasIPTC Then
                                    DataPicture.IPTCObject.WriteFile(System.IO.Path.Combine(TempPath, aFordFileInfo(n).DisplayName))
                                End If

                            End Using
                            ' Set for every writable file, even one with neither Exif nor IPTC, so
                            ' the restore pass also visits it.
                            Mirrored = True
                        End If
                    Next

                End If

            End If
            Dim Par As String = ReplaceVariables(ProgramParameters.Parameter, ProgramParameters.FileDelimiter)

            Try
                ' With Mirrored True and a timeout of -1, Shell blocks until the program exits;
                ' otherwise it returns right after starting the program.
                Shell(ProgramParameters.Path & " " & Par, AppWinStyle.NormalFocus, Mirrored, -1)
            Catch ex As Exception
                RenraRia.MessageBox.Message.Show(String.Format(clsProgramStart._Resources(ResourceIndex.ErrorByCalling), ProgramParameters.Name) & vbNewLine & vbNewLine & ex.Message & vbNewLine & vbNewLine & clsProgramStart._Resources(ResourceIndex.Path) & ProgramParameters.Path & clsProgramStart._Resources(ResourceIndex.Parameter) & Par, "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            End Try
            AppFunctions.ProtokollAppendText("ProgramCommand ...")

            ' Restore runs only after a waited call; whatever the program changed in the files is
            ' kept, and the backed-up metadata is written over it.
            If Mirrored Then

                ' Exif und IPTC wiederherstellen

                If String.IsNullOrEmpty(ProgramParameters.Parameter) = False AndAlso (ProgramParameters.Parameter.IndexOf("%ExifIptc", StringComparison.OrdinalIgnoreCase) > -1 _
                    OrElse ProgramParameters.Clipboard.IndexOf("%ExifIptc", StringComparison.OrdinalIgnoreCase) > -1) AndAlso FocusFordFileInfo Is Nothing = False _
                    AndAlso RenraRia.Picture.Picture.IsFileTypeMetaWriteable(FocusFordFileInfo.DisplayName) Then
                    ' Reopens the focused file after the program ended and writes the saved Exif
                    ' and IPTC into it.
                    Using DataPicture As New RenraRia.Picture.Picture(FocusFordFileInfo, False, False)
                        DataPicture.ExifImport(Exif)
                        DataPicture.IPTCObject = IPTC
                        DataPicture.Save(Nothing)
                    End Using
                End If

                ' Backup files that are missing are skipped, so an image that had no Exif keeps
                ' whatever the program left; the folder is deleted after every file was processed.
                If String.IsNullOrEmpty(TempPath) = False AndAlso My.Computer.FileSystem.DirectoryExists(TempPath) = True Then

                    For n = 0 To aFordFileInfo.GetUpperBound(0)

                        If RenraRia.Picture.Picture.IsFileTypeMetaWriteable(aFordFileInfo(n).DisplayName) Then
                            Using DataPicture As New RenraRia.Picture.Picture(aFordFileInfo(n), False, False)

                                Dim ExifPath As String = System.IO.Path.Combine(TempPath, aFordFileInfo(n).DisplayName & ".Exif")
                                If System.IO.File.Exists(ExifPath) Then
                                    Dim pExif As New Binary
                                    pExif.ReadFile(ExifPath, -1)
                                    DataPicture.ExifImport(New RenraRia.Picture.Tiff(pExif))
                                    pExif = Nothing
                                End If
                                Dim IPTCPath As String = System.IO.Path.Combine(TempPath, aFordFileInfo(n).DisplayName)
                                If System.IO.File.Exists(IPTCPath) Then
                                    Dim pIptc As New Binary
                                    pIptc.ReadFile(IPTCPath, -1)
                                    DataPicture.IPTCObject = pIptc
                                    pIptc = Nothing
                                End If
                                DataPicture.Save(Nothing)
                            End Using
                        End If
                    Next
                    System.IO.Directory.Delete(TempPath, True)
                End If

                ' The selection is restored only on this path, after all metadata was saved.
                _FileView.RestoreSelect(aFordFileInfo, FocusFordFileInfo, Idx, True)

            ElseIf ProgramParameters.Wait Then

                ' Waited call without any backup: the only cleanup is removing the temp folder, if
                ' one was created.
                If String.IsNullOrEmpty(TempPath) = False AndAlso IO.Directory.Exists(TempPath) Then
                    IO.Directory.Delete(TempPath, True)
                End If

            End If

            ' Set before the callback, so IsAlive already reports False while NamedThreadReady
            ' runs.
            _Ready = True

            If _EventReady IsNot Nothing Then
                _EventReady.Invoke(Me)
            End If
        End Sub
        ''' <summary>
        ''' Splitting on '%' puts the text outside variables at even indexes and variable names at
        ''' odd ones; for example 'x %Directory% y' gives 'x ', 'Directory', ' y' and returns 'x '
        ''' &amp; path &amp; ' y'. Names match case-insensitively, and unknown names such as
        ''' ExifIptc come back as $Name$. Null or empty text returns an empty string.
        ''' </summary>
        Public Function ReplaceVariables(ByVal Text As String, ByVal Delimiter As FileDelimiter) As String

            If String.IsNullOrEmpty(Text) Then Return ""

            Dim Words() As String = Text.Split("%"c)
            For n = 1 To Words.GetUpperBound(0) Step 2
                Select Case Words(n).ToLower
                    Case "focusimagepath"
                        Dim FocusFileInfo As RenraRia.File.FileInfo = _FileView.GetFileFocus()
                        If FocusFileInfo Is Nothing Then
                            Words(n) = ""
                        Else
                            ' The focused path is wrapped in '#' characters.
                            Words(n) = "#" & FocusFileInfo.FullName & "#"
                        End If
                        If Words(n) = " " Then
                            Words(n) = ""
                        End If
                    Case "selectimagespaths"
                        Dim PicInfo() As RenraRia.File.FileInfo
                        PicInfo = _FileView.SelectedFiles
                        ' With nothing selected, the variable expands to an empty string whatever
                        ' the delimiter.
                        Dim FilesMumber As Integer = PicInfo.Length
                        If FilesMumber > 0 Then
                            Select Case Delimiter
                                Case FileDelimiter.CR
                                    Words(n) = RenraRia.File.FileSystemInfo.Join(vbCr, PicInfo)
                                Case FileDelimiter.CRLF
                                    Words(n) = RenraRia.File.FileSystemInfo.Join(vbCrLf, PicInfo)
                                Case FileDelimiter.LF
                                    Words(n) = Join(PicInfo, vbLf)
                                Case FileDelimiter.FileParameter
                                    Words(n) = "#" & RenraRia.File.FileSystemInfo.Join("%SEP%", PicInfo) & "#"
                            End Select
                        Else
                            Words(n) = ""
                        End If
                    ' Empty when the view has no directory view.
                    Case "directory"
                        Dim DirView As DirView = _FileView.DirView()
                        Words(n) = If(DirView Is Nothing, "", _FileView.DirView.Path)
                    Case "directorydelimiter"
                        Words(n) = "\"
                    Case "filedelimiter"
                        Words(n) = vbCr
                    Case "linedelimiter"
                        Words(n) = vbLf
                    Case Else
                        Words(n) = "$" & Words(n) & "$"
                End Select
            Next
            Return String.Join("", Words)
        End Function

    End Class
    ''' <summary>
    ''' Callback given to each NamedThread; it runs on that worker thread after the launch finished.
    ''' </summary>
    Private Sub NamedThreadReady(ByVal Sender As NamedThread)
        _Threads.Remove(Sender)
    End Sub
    ''' <summary>
    ''' True while any tracked launch has not finished.
    ''' </summary>
    Public ReadOnly Property ProgramsAlive() As Boolean
        Get
            For n = 0 To _Threads.Count - 1
                If _Threads.Item(n).IsAlive Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property ProgramNames() As String()
        Get
            Dim sList As New List(Of String)
            For n = 0 To _Threads.Count - 1
                If _Threads.Item(n).IsAlive Then
                    sList.Add(_Threads.Item(n).Name)
                End If
            Next
            Return sList.ToArray
        End Get
    End Property
    Private _Threads As New List(Of NamedThread)
    ''' <summary>
    ''' With a null INI, only _INI is set and no toolbar is built. Otherwise the ReadProgInfo
    ''' section is created if it is missing, and the buttons are built right away.
    ''' </summary>
    Public Sub New(ByVal INI As INI.FileBase, ByVal ToolStrip As ToolStrip, ByVal FileView As Thumbnail.View)
        _INI = INI

        If INI Is Nothing Then Exit Sub

        If _INI.SectionExists("ReadProgInfo") = False Then
            _INI.SectionAdd("ReadProgInfo", True)
        End If
        _Section = _INI.Item("ReadProgInfo", True)
        _ToolStrip = ToolStrip
        _FileView = FileView
        ReadProgramInfos()
    End Sub

    ''' <summary>
    ''' Rebuilds every button. For each key that KeyFind returns, the key name minus 'ProgramName'
    ''' gives the prefix of the related keys, and the key's value is the executable path; for
    ''' example, key '2ProgramName' leads to '2Name', '2Description', '2Parameter' and so on.
    ''' Entries with an empty value, an empty normalized path or a missing file are skipped.
    ''' </summary>
    Public Sub ReadProgramInfos()

        _ToolStrip.Items.Clear()

        Dim SectionKeys() As INI.Key = _Section.KeyFind("ProgramName", True)

        ' The icon cache is loaded from the property path and saved in Finally, so icons fetched
        ' during this pass are kept even after an error; Save writes only when something changed.
        Dim IconLib As New IconSpace()
        Try
            IconLib.Load(AppFunctions.PropertyPath() & "\ProgramIcons.LibWP")
            For n = 0 To SectionKeys.GetUpperBound(0)
                Dim ProgParameters As New ProgramParameters
                Dim Prefix As String = Replace(SectionKeys(n).Name, "ProgramName", "")
                If String.IsNullOrEmpty(SectionKeys(n).Value) Then Continue For

                With ProgParameters
                    ' Defaults: the name falls back to the path value, the description to the
                    ' name, SaveMetaData and Wait to on, and FileDelimiter to CR.
                    .Name = _Section.KeyExt(Prefix & "Name", SectionKeys(n).Value)
                    .Description = _Section.KeyExt(Prefix & "Description", .Name)
                    .Path = _INI.NormPath(SectionKeys(n).Value)
                    If String.IsNullOrEmpty(.Path) Then Continue For

                    If System.IO.File.Exists(.Path) = False Then Continue For

                    .Parameter = _Section.KeyExt(Prefix & "Parameter", "")
                    .Clipboard = _Section.KeyExt(Prefix & "Clipboard", "")
                    ' Any non-zero number counts as on; non-numeric text makes CInt throw, which
                    ' ends the whole loop in the Catch below.
                    .SaveMetaData = CInt(_Section.KeyExt(Prefix & "SaveMetaData", "1")) <> 0
                    .Wait = CInt(_Section.KeyExt(Prefix & "Wait", "1")) <> 0
                    Dim FileDelimiterStr As String = _Section.KeyExt(Prefix & "FileDelimiter", "")
                    If String.IsNullOrEmpty(FileDelimiterStr) Then FileDelimiterStr = "CR"
                    ' Enum.Parse is case-sensitive here and throws on unknown names, which also
                    ' ends the loop with a message.
                    .FileDelimiter = DirectCast([Enum].Parse(GetType(FileDelimiter), FileDelimiterStr), FileDelimiter)
                    Dim Icon As Image = IconLib.IconEx(.Path)
                    Dim NewToolStripButton As ToolStripButton
                    If Icon IsNot Nothing Then
                        ' The button name holds the key index n, so skipped keys leave gaps in the
                        ' numbering.
                        NewToolStripButton = New ToolStripButton(.Name, Icon, AddressOf _ToolStrip_Click, "Prog(" & n & ")")
                        NewToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Else
                        NewToolStripButton = New ToolStripButton(.Name)
                        NewToolStripButton.Name = "Prog(" & n & ")"
                        AddHandler NewToolStripButton.Click, AddressOf _ToolStrip_Click
                        NewToolStripButton.DisplayStyle = ToolStripItemDisplayStyle.Text
                    End If
                    With NewToolStripButton
                        .Margin = New Padding(0, 2, 1, 3)
                        .ToolTipText = ProgParameters.Name & vbNewLine & ProgParameters.Description
                        ' The Tag carries a boxed copy of the parameters for the click handler.
                        .Tag = ProgParameters
                    End With

                    _ToolStrip.Items.Add(NewToolStripButton)

                End With

            Next
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me._FileView.Form, ex.Message, _Resources(ResourceIndex.ReadProgInfo), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        Finally
            IconLib.Save()
        End Try

        If _ToolStrip.Items.Count > 0 Then
            _ToolStrip.AutoSize = True
            _ToolStrip.Visible = True
        Else
            _ToolStrip.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Declared before _Resources, so it is already set when the shared initializer calls
    ''' GetResources.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "clsProgramStart"

    ''' <summary>
    ''' Returns the built-in texts in ResourceIndex order. Any culture starting with 'en' gives
    ''' English and sets LoadedCulture to 'en'; every other culture gives German with an empty
    ''' LoadedCulture, for example 'en-GB' gives 'en' and 'fr-FR' gives ''.
    ''' </summary>
    Public Shared Function GetLocalResources(Culture As String, ByRef LoadedCulture As String) As String()
        Select Case Strings.Left(Culture, 2)
            Case "en"
                LoadedCulture = "en"
                Return New String() {
                "read program info", "Icon", "Program {0} was not found.", "Given path:",
                "Error by calling program {0}:", "Path:", "Parameter:"}

            Case Else '"de"
                LoadedCulture = ""
                Return New String() {
                "Programminfos auslesen", "Icon", "Das Programm {0} wurde nicht gefunden!", "Der angegebene Pfad:",
                "Fehler beim Aufruf des Programms {0}:", "Pfad:", "Parameter:"}
        End Select
    End Function
    ''' <summary>
    ''' Shared fields initialize in declaration order, so _LocalizationBase must stay above
    ''' _Resources, whose initializer reads it.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase = RenraRia.Localization.LocalizationBase.LanguageResource
    Private Shared _CurrentCultureName As String
    Private Shared _Resources As String() = GetResources()
    ''' <summary>
    ''' Prefers a language section for the current culture, with the built-in texts as defaults for
    ''' missing names, and records the culture name. Without a section, the built-in array is used
    ''' and _CurrentCultureName becomes 'en' or empty through the ByRef argument.
    ''' </summary>
    Private Shared Function GetResources() As String()

        Dim CurrentCultureName As String = My.Application.Culture.Name
        Dim o As RenraRia.Localization.LanguageResourceBase = _LocalizationBase
        Dim S As INI.Section = If(o Is Nothing, Nothing, _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName))
        If S IsNot Nothing Then
            ' Sprache anhand der Sektion im INI-File wurde gefunden
            _CurrentCultureName = CurrentCultureName
            Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(S, [Enum].GetNames(GetType(clsProgramStart.ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
        End If

        ' Sprache wurde direkt im Code (englisch) gefunden. Die Namen der Ressourcen stehen direkt in den Aufrufen drin.
        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)

    End Function
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(clsProgramStart.ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"en", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        ' Before any culture has been recorded, it reports 'en' for English UI cultures and the
        ' empty default name otherwise.
        Return If(_CurrentCultureName Is Nothing, If(My.Application.Culture.Name.StartsWith("en"), "en", ""), _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Hands out a copy so callers cannot change the live texts; always returns True.
    ''' </summary>
    Private Function GetCultureData(CultureName As String, ByRef ValueNames() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        ValueNames = [Enum].GetNames(GetType(clsProgramStart.ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in texts for CultureName and overwrites each entry whose name parses
    ''' as a ResourceIndex; names that do not parse are ignored. The result replaces _Resources, and
    ''' CultureName becomes the current culture.
    ''' </summary>
    Private Function SetCultureData(CultureName As String, ByVal ValueNames() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim x As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim Idx As ResourceIndex
        Dim ResourcesDefault As String() = GetLocalResources(CultureName, Nothing)
        For n = 0 To ValueNames.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(value:=ValueNames(n), result:=Idx) Then
                ResourcesDefault(Idx) = Values(n)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = ResourcesDefault
        Return True
    End Function

    ''' <summary>
    ''' Loads the language section for CultureName if one yields texts. Otherwise it falls back to
    ''' the built-in array, and GetLocalResources writes 'en' or an empty name into
    ''' _CurrentCultureName through its ByRef argument.
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim S As INI.Section = If(_LocalizationBase Is Nothing, Nothing, _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName))
        If S IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(S, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        ' Ohne Abschnitt in der Sprachdatei bleibt der Kulturname, wie er ist.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
End Class
