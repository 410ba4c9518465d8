' Talks to one FTP server through FtpWebRequest: it lists, creates, renames and deletes server
' entries, and it runs queued uploads and downloads whose progress is shown on WinForms controls.
' For uploads, FilesUpLoadInit walks local files and folders, asks before overwriting files that
' already exist on the server, and appends one FtpState per file to _UploadList. StartUpload then
' sends those entries one at a time through asynchronous callbacks, and each finished file raises
' UpLoadFileFinished, whose handler calls StartUpload again. Downloads follow the same chain with
' FilesDownLoadInit, _DownloadList and a BackgroundWorker that writes into a temporary file and
' then moves it onto the target. Shared localization state supplies the texts for the overwrite
' prompts, and the flags _StopAllAction and _WaitAllAction are read inside every copy loop to stop
' or pause all running transfers.
Imports System.Net
Imports System.Threading

Namespace RenraRia
    Partial Public Class FTP
        Implements Localization.ILocalizationResource

#Region "Ressources"
        Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

        ''' <summary>
        ''' Returns the built-in prompt texts in ResourceIndex order, chosen by the first two
        ''' letters of the culture name. Through the ByRef argument it reports which culture the
        ''' texts belong to: "de" for a German culture, otherwise an empty name. Callers that do not
        ''' need that name pass Nothing. For example, "de-AT" gives ln = "de" and selects the first
        ''' branch, while "en-US" falls to Case Else.
        ''' </summary>
        Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalName As String) As String()
            ' Strings.Left returns the whole string when it is shorter than two characters, so a
            ' one-letter or empty culture name reaches Case Else rather than failing.
            Dim ln As String = Strings.Left(CultureName, 2)
            Select Case ln
                Case "de"
                    LocalName = "de"
                    Return {"Die Datei exisitiert bereits.",
                            "Möchten Sie die Datei überschreiben?",
                            "Server",
                            "Lokal",
                            "Größe",
                            "Änderungsdatum",
                            "Die Datei wird vom Server kopiert.",
                            "Die Datei exisitiert bereits.",
                            "Die Datei wird auf dem Server gesichert."}

                Case Else
                    LocalName = ""
                    Return {"Die Datei exisitiert bereits.",
                            "Möchten Sie die Datei überschreiben?",
                            "Server",
                            "Lokal",
                            "Größe",
                            "Änderungsdatum",
                            "Die Datei wird vom Server kopiert.",
                            "Die Datei exisitiert bereits.",
                            "Die Datei wird auf dem Server gesichert."}
            End Select
        End Function

        ''' <summary>
        ''' Runs once, through the shared initializer of _Resources. It first looks for a resource
        ''' section for the application culture and this class name in the loaded language base. If
        ''' such a section exists, it records the culture and lets LoadLocalizationFromSection
        ''' overlay the section's entries, keyed by the ResourceIndex names, onto the built-in
        ''' texts. Without a language base or a matching section, the built-in texts are returned,
        ''' and GetLocalResources writes the matching culture name into _CurrentCultureName through
        ''' its ByRef argument.
        ''' </summary>
        Private Shared Function InitResources() As String()
            _LocalizationBase = Localization.LocalizationBase.LanguageResource
            Dim Culture As String = My.Application.Culture.Name
            If _LocalizationBase IsNot Nothing Then
                Dim sec As INI.Section = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
                If sec IsNot Nothing Then
                    _CurrentCultureName = Culture
                    Return Localization.LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
                End If
            End If
            Return GetLocalResources(Culture, _CurrentCultureName)
        End Function

        ''' <summary>
        ''' The ResourceIndex names serve as the keys of the entries in a resource section. Their
        ''' position in the returned array equals the index into _Resources, so this list and the
        ''' text arrays stay aligned.
        ''' </summary>
        Public Shared Function ResourceNames() As String()
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function


        ''' <summary>
        ''' The section name under which this class's texts are stored: the class name in lower
        ''' case.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = NameOf(FTP).ToLower
        Private Shared _CurrentCultureName As String


        ''' <summary>
        ''' Gives the localization framework the section name, so that it looks up the same section
        ''' that InitResources and SetCurrentCultureName read.
        ''' </summary>
        Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
            Return {"de",
                    ""}
        End Function

        ''' <summary>
        ''' Prefers the culture recorded by the last successful load or switch. Before any such
        ''' load, it derives the name from the application culture in the same way as
        ''' GetLocalResources: "de" for German, otherwise empty.
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName

            If My.Application.Culture.Name.StartsWith("de") Then
                Return "de"
            End If

            Return ""

        End Function

        ''' <summary>
        ''' The prompt texts indexed by ResourceIndex. InitResources reads _LocalizationBase and
        ''' _ResourceClassName, which are declared above this line. Shared initializers run in
        ''' declaration order, so this field must stay below them.
        ''' </summary>
        Private Shared _Resources As String() = InitResources()

        ''' <summary>
        ''' Ignores CultureName and always reports the texts currently in use. When _Resources has
        ''' been loaded, it hands out a clone, so a caller that edits Values does not change the
        ''' live texts. When _Resources is Nothing, it falls back to the built-in texts for the
        ''' current culture.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef Resources As String(), ByRef Values As String()) As Boolean Implements Localization.ILocalizationResource.GetCultureData
            Resources = [Enum].GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName, Nothing)
                Return True
            End If
            Values = CType(_Resources.Clone, String())
            Return True
        End Function

        ''' <summary>
        ''' Builds a fresh text set from the built-in texts for CultureName and then overwrites each
        ''' entry whose name in Resources parses as a ResourceIndex. Names that do not parse are
        ''' skipped. Values must hold at least as many entries as Resources, because they are read
        ''' by the same index. For example, Resources = {"Server"} with Values = {"Host"} changes
        ''' only index 2. The new set and culture take effect immediately for later prompts.
        ''' </summary>
        Private Function SetCultureData(ByVal CultureName As String, ByVal Resources As String(), ByVal Values As String()) As Boolean Implements Localization.ILocalizationResource.SetCultureData
            Dim res As String() = [Enum].GetNames(GetType(ResourceIndex))
            Dim NewResources As String() = GetLocalResources(CultureName, Nothing)
            For i As Integer = 0 To Resources.GetUpperBound(0)
                Dim EnumValue As ResourceIndex
                If [Enum].TryParse(Resources(i), EnumValue) Then NewResources(EnumValue) = Values(i)
            Next
            _CurrentCultureName = CultureName
            _Resources = NewResources
            Return True
        End Function

        ''' <summary>
        ''' Switches the live texts to another culture. If the language base has a section for that
        ''' culture, its entries are laid over the built-in texts and the culture is recorded.
        ''' Otherwise the built-in texts for CultureName are used, and GetLocalResources sets
        ''' _CurrentCultureName to "de" or to an empty name.
        ''' </summary>
        Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
            If _LocalizationBase IsNot Nothing Then
                Dim sec As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
                If sec IsNot Nothing Then
                    _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName.ToLower, Nothing))
                    If _Resources IsNot Nothing Then
                        _CurrentCultureName = CultureName
                        Exit Sub
                    End If
                End If
            End If
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End Sub

#End Region


#Region "Medien"

#Region "Events"

        ''' <summary>
        ''' Eventargs für das Hochladen von Dateien die beim Server ankommen
        ''' </summary>
        Public Event UpLoadFileFinished As UpLoadFileFinishedEventHandler
        ''' <summary>
        ''' PArameter für das Hochladen von Dateien die beim Server ankommen
        ''' </summary>
        Public Delegate Sub UpLoadFileFinishedEventHandler(ByVal Sender As FtpState)

        ''' <summary>
        ''' Raised by StartUpload once the queue holds no entry beyond the counter; the list and the
        ''' counter have already been reset at that point.
        ''' </summary>
        Public Event UpLoadFinished As UpLoadFinishedEventHandler
        Public Delegate Sub UpLoadFinishedEventHandler()

        ''' <summary>
        ''' Eventargs Parameter für den Download von Dateien die beim Server ankommen
        ''' </summary>
        Public Event DownLoadFileFinished As DownLoadFileFinishedEventHandler
        ''' <summary>
        ''' PArameter für das Download von Dateien die beim Server ankommen
        ''' </summary>
        Public Delegate Sub DownLoadFileFinishedEventHandler(ByVal Sender As FtpState)

        ''' <summary>
        ''' Raised by StartDownload once every queued download has been started and completed; the
        ''' list and the counter have already been reset at that point.
        ''' </summary>
        Public Event DownLoadFinished As DownLoadFinishedEventHandler
        Public Delegate Sub DownLoadFinishedEventHandler()


#End Region

        Private _Server As String
        ''' <summary>
        ''' The NetworkCredential holding the plain user name and password; it is attached to every
        ''' request that Connect builds.
        ''' </summary>
        Private _Credentials As ICredentials

        ''' <summary>
        ''' Holds the FastCrypting form of the user name; it is copied into each FtpState that the
        ''' init methods create.
        ''' </summary>
        Private _User As String = ""

        ''' <summary>
        ''' Holds the FastCrypting form of the password; it is copied into each FtpState alongside
        ''' _User.
        ''' </summary>
        Private _Password As String = ""

        ''' <summary>
        ''' Copied into EnableSsl of every request created by Connect.
        ''' </summary>
        Private _UseSSL As Boolean

        Private _Connect As Boolean

        ''' <summary>
        ''' Collects the errors of this instance. AddError stores server failures here, and the
        ''' constructor and the transfer code report through Raise.
        ''' </summary>
        Public [Error] As New ErrorContainer(NameOf([Error]))
        Private _Init As Boolean = False


        ''' <summary>
        ''' The upload queue. FilesUpLoadInit and FilesUpLoad append to it; StartUpload reads it by
        ''' index and clears it when it is done.
        ''' </summary>
        Private _UploadList As New List(Of FtpState)
        ''' <summary>
        ''' Index of the upload entry started last, or -1 before the first one. Entries above this
        ''' index are still waiting.
        ''' </summary>
        Private _UploadCounter As Integer = -1

        ''' <summary>
        ''' Runs DownLoadWorkerDo for one download at a time; its RunWorkerCompleted handler moves
        ''' the download queue on.
        ''' </summary>
        Private WithEvents _DownloadThread As New System.ComponentModel.BackgroundWorker
        Private _DownloadList As New List(Of FtpState)
        ''' <summary>
        ''' Index of the download entry handed to the worker last, or -1 before the first one.
        ''' </summary>
        Private _DownloadCounter As Integer = -1
        ''' <summary>
        ''' The entry the worker is currently processing. DownLoadWorker reads it when e.Result
        ''' cannot be used.
        ''' </summary>
        Private _DownloadState As FtpState

        ''' <summary>
        ''' When set, the copy loops throw at their next chunk, and StartUpload and StartDownload
        ''' start nothing new. The flag stays set until ResetAbort or AllActionsContinue clears it.
        ''' </summary>
        Private _StopAllAction As Boolean = False
        ''' <summary>
        ''' While set, the copy loops sleep in 50 ms steps between chunks; they leave that wait only
        ''' when the flag is cleared or a stop is requested.
        ''' </summary>
        Private _WaitAllAction As Boolean = False

#Region "Verschlüsselung"

        ' Placeholder key bytes
        Private _KeyFirst As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        ''' <summary>
        ''' FastCrypting reads this array together with _KeyFirst, one byte from each per character,
        ''' both walked cyclically from index 0.
        ''' </summary>
        Private _KeySecond As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
#End Region

        ''' <summary>
        ''' Used as a lock around changes to the upload counter and list in StartUpload.
        ''' </summary>
        Private _StartUploadSync As New Object
        ''' <summary>
        ''' Used as a lock around the download counter and list, and by TransferKill for both
        ''' queues.
        ''' </summary>
        Private _StartDownloadSync As New Object
#End Region

#Region "Sub New"
        ''' <summary>
        ''' Initialisiert ein neues Objekt für FTP-Operation
        ''' </summary>
        ''' <param name="Server">Server</param>
        ''' <param name="User">User-Name</param>
        ''' <param name="Password">Passwort</param>
        ''' <param name="UseSSL">Soll SLL benutzt werden?</param>
        Public Sub New(ByVal Server As String, ByVal User As String, ByVal Password As String, Optional ByVal UseSSL As Boolean = False)
            ' new Uri throws for a relative or malformed server string, so Server must be an
            ' absolute URI. A scheme other than ftp is reported through [Error].Raise before the
            ' remaining fields are set.
            _Server = Server
            Dim uriServer As New Uri(_Server)
            Select Case uriServer.Scheme
                Case Uri.UriSchemeFtp
                Case Else
                    [Error].Raise(ErrCode.NotValidUriSheme, "", Me.GetType.Name & "- Ungültiges Uri-Schema", CObj(Server.ToString))
            End Select
            ' The credential keeps the plain values for the server, while the fields below store
            ' the FastCrypting form for the FtpState objects.
            _Credentials = New NetworkCredential(User, Password)
            _User = FastCrypting(User)
            _Password = FastCrypting(Password)
            _UseSSL = UseSSL

            _Init = True
        End Sub
#End Region

        ''' <summary>
        ''' Chains the upload queue: each file that ends, whether it succeeded or failed in the
        ''' stream callback, starts the next entry. The handler runs on the thread of the callback
        ''' that raised the event.
        ''' </summary>
        Private Sub FTP_UpLoadFileFinished(ByVal Sender As FTP.FtpState) Handles Me.UpLoadFileFinished
            StartUpload()
        End Sub
        ''' <summary>
        ''' Chains the download queue in the same way. DownLoadWorker raises the event after each
        ''' worker run, so StartDownload hands the next entry to the now idle worker.
        ''' </summary>
        Private Sub FTP_DownLoadFileFinished(ByVal Sender As FTP.FtpState) Handles Me.DownLoadFileFinished
            StartDownload()
        End Sub


#Region "Prozess"

        ''' <summary>
        ''' XORs every character code with one byte of _KeyFirst, one byte of _KeySecond and a
        ''' length-dependent byte Temp; both key indexes start at 0 and wrap at the end of their
        ''' arrays. Temp depends only on the length, which the transform keeps, so applying it to
        ''' its own output applies the same bytes again and restores the input. An empty value gives
        ''' an empty result.
        ''' </summary>
        Public Function FastCrypting(ByVal Value As String) As String
            Dim KeyFirstCount As Integer = 0
            Dim KeySecondCount As Integer = 0

            Dim sb As New Text.StringBuilder
            ' Mod binds tighter than the subtraction. With 14-byte keys and a 5-character value,
            ' Temp combines _KeyFirst(5 Mod 14 = 5) with _KeySecond(13 - 5 = 8).
            Dim Temp As Byte = _KeyFirst(Value.Length Mod _KeyFirst.Length) Xor _KeySecond(_KeySecond.GetUpperBound(0) - Value.Length Mod _KeySecond.Length)
            For i As Integer = 0 To Value.Length - 1
                sb.Append(Chr(CByte(Asc(Value.Substring(i, 1))) Xor _KeyFirst(KeyFirstCount) Xor _KeySecond(KeySecondCount) Xor Temp))
                KeyFirstCount += 1
                If KeyFirstCount > _KeyFirst.GetUpperBound(0) Then
                    KeyFirstCount = 0
                End If

                KeySecondCount += 1
                If KeySecondCount > _KeySecond.GetUpperBound(0) Then
                    KeySecondCount = 0
                End If
            Next
            Return sb.ToString
        End Function


#Region "Server"

        ''' <summary>
        ''' Holt den Server
        ''' </summary>
        Public ReadOnly Property Server As String
            Get
                Return _Server
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored credential with the plain user name and password, the same object
        ''' that every request uses.
        ''' </summary>
        Public Function Credentials() As NetworkCredential
            Return CType(_Credentials, NetworkCredential)
        End Function

        ''' <summary>
        ''' Holt ein Wert der bestimmt ob SSL benutzt wird
        ''' </summary>
        ''' <returns>Wert</returns>
        Public Function UseSSL() As Boolean
            Return _UseSSL
        End Function
#End Region


#Region "Dateioperation"

#Region "Upload"

        ''' <summary>
        ''' Queues uploads for local paths into RemotePath and returns the queued states, or Nothing
        ''' if the target folder cannot be listed or the user cancels. Folders are mirrored
        ''' recursively. The Static locals belong to this overload and persist between calls, and
        ''' ByDirectoryCounter counts the recursion depth, so All and LastCancel are reset only when
        ''' an outermost call begins. A choice of All or Cancel made inside a subfolder therefore
        ''' also applies to the levels above it.
        ''' </summary>
        Public Function FilesUpLoadInit(ByVal Files As String(), ByVal RemotePath As String) As List(Of FtpState)
            Static ByDirectoryCounter As Integer = 0
            Static All As Boolean = False
            Static LastCancel As Boolean = False
            Static Skipped As Integer = 0
            If ByDirectoryCounter = 0 Then
                All = False
                LastCancel = False
            End If
            ByDirectoryCounter += 1
            Dim Response As New List(Of FtpState)


            ' Reads the target listing once, with bare names, so the comparer can match local file
            ' names against it without a path.
            Dim ServerItems As List(Of FTPListItem) = DirectoryRead(RemotePath, False)
            If ServerItems Is Nothing Then
                ' The depth is lowered here because this early return happens before the Try, so
                ' the Finally does not run for it.
                ByDirectoryCounter -= 1
                Return Nothing
            End If
            Try
                Dim comp As New FTPListItemComparer
                Dim Index As Integer
                For Each LocalFile As String In Files
                    If IO.File.Exists(LocalFile) Then
                        Dim fi As New IO.FileInfo(LocalFile)
                        ' FindItem compares with CompareMethod.Text, so "A.TXT" on the server
                        ' counts as the same file as a local "a.txt".
                        comp.Item = IO.Path.GetFileName(LocalFile)
                        ' Once the user has chosen All, files are queued without a check at this
                        ' level and at every deeper level of the same run.
                        If Not All Then
                            Index = ServerItems.FindIndex(AddressOf comp.FindItem)
                            If Index >= 0 Then
                                Dim item As FTPListItem = ServerItems.Item(Index)
                                ' The question text is resource 7 formatted with the folder and
                                ' file name, followed by one row with the server's size and date,
                                ' one row with the local size and date, and resource 1. The title
                                ' is resource 8 followed by the server URI.
                                Select Case MessageBox.Message.Show(String.Format(_Resources(7), RemotePath, fi.Name) & vbCrLf &
                                                                    _Resources(2) & vbTab & _Resources(4) & vbTab & item.Size.ToString("N0") & vbTab & _Resources(5) & vbTab & item.DateTimeLastModified.ToString & vbCrLf &
                                                                    _Resources(3) & vbTab & _Resources(4) & vbTab & fi.Length.ToString("N0") & vbTab & _Resources(5) & vbTab & fi.LastWriteTime.ToString & vbCrLf &
                                                                    _Resources(1),
                                                                    _Resources(8) & _Server,
                                                                    MessageBox.eIcon.Question,
                                                                    MessageBox.eButton.YesNoAllCancel,
                                                                    MessageBox.eButton.Yes,
                                                                    "")
                                    ' Yes has no statements and falls through to queueing the file
                                    ' below.
                                    Case MessageBox.eButton.Yes

                                    ' No skips this file only and goes on with the next path.
                                    Case MessageBox.eButton.No
                                        Continue For

                                    ' All sets the static flag so that the remaining files are
                                    ' queued without asking.
                                    Case MessageBox.eButton.All
                                        All = True
                                    ' Cancel sets LastCancel and returns. The Finally then aborts
                                    ' and unqueues every state added at this level, and the outer
                                    ' levels see LastCancel and do the same for theirs.
                                    Case MessageBox.eButton.Cancel
                                        LastCancel = True
                                        Return Nothing

                                End Select
                                item = Nothing
                            End If
                        End If
                        Dim State As New FtpState
                        State.FileName = LocalFile
                        State.FileSize = fi.Length
                        State.User = _User
                        State.Password = _Password
                        ' The remote file path is RemotePath with its trailing slashes removed,
                        ' plus "/" and the file name; for example, "/pub/" and "C:\a\b.txt" give
                        ' "/pub/b.txt".
                        State.Request = Connect(RemotePath.TrimEnd("/"c) & "/" & IO.Path.GetFileName(LocalFile))
                        State.Request.Method = WebRequestMethods.Ftp.UploadFile

                        ' Files with these extensions are sent with UseBinary False, which means
                        ' the ASCII transfer type; all other files use binary.
                        Select Case fi.Extension.ToLower
                            Case ".3gp",
                                 ".aac",
                                 ".flac",
                                 ".m4a",
                                 ".mov",
                                 ".mp4",
                                 ".ogg",
                                 ".opus",
                                 ".3g2",
                                 ".3gp2",
                                 ".wav",
                                 ".webm",
                                 ".xspf",
                                 ".wma"
                                State.Request.UseBinary = False

                            Case Else
                                State.Request.UseBinary = True
                        End Select
                        Response.Add(State)
                        ' The state goes both into the returned list and into the shared queue
                        ' from which StartUpload sends. Nothing is transferred until StartUpload
                        ' is called.
                        _UploadList.Add(State)

                        fi = Nothing
                    ElseIf IO.Directory.Exists(LocalFile) Then
                        Dim RemoteFolder As String = RemotePath.TrimEnd("/"c) & "/" & IO.Path.GetFileName(LocalFile)
                        Dim New_Folder As String = GetReallyPath(RemoteFolder)
                        If New_Folder Is Nothing Then
                            New_Folder = RemoteFolder
                            If Not DirectoryCreate(New_Folder) Then
                                LastCancel = True
                                [Error].Raise(ErrCode.DirectoryCreateFailed, String.Format("", New_Folder), Me.GetType.Name & "", New_Folder)
                                Return Nothing
                            End If
                        End If
                        ' Files are queued before subfolders, so each folder's own files upload
                        ' ahead of its children.
                        Dim lfi As New List(Of String)
                        Dim s As String
                        For Each s In IO.Directory.GetFiles(LocalFile)
                            lfi.Add(s)
                        Next
                        For Each s In IO.Directory.GetDirectories(LocalFile)
                            lfi.Add(s)
                        Next
                        Try
                            ' A subfolder that returns Nothing, because it was cancelled or could
                            ' not be listed, makes AddRange throw ArgumentNullException. The
                            ' exception is swallowed, so the loop continues, and LastCancel
                            ' decides what this level returns.
                            Response.AddRange(FilesUpLoadInit(lfi.ToArray, New_Folder))
                        Catch ex As ArgumentNullException

                        End Try
                    End If
                Next
                If LastCancel Then
                    Return Nothing
                End If
                Return Response
            Finally
                ' The Finally lowers the depth on every path through the Try, and the value is
                ' clamped at 0 so that a later outermost call resets the flags again.
                ByDirectoryCounter -= 1
                If ByDirectoryCounter < 0 Then
                    ByDirectoryCounter = 0
                End If
                ' After a cancel, each state gathered at this level has its request aborted and
                ' leaves the upload queue, so no half-built run stays queued.
                If LastCancel Then
                    For Each State As FTP.FtpState In Response
                        State.Request.Abort()
                        _UploadList.Remove(State)
                    Next
                    Response.Clear()
                End If
                ServerItems.Clear()
            End Try
        End Function

        ''' <summary>
        ''' Performs the same queueing as the string overload, but over the File.FileSystemInfo
        ''' objects of the program's file layer. Names come from DisplayName, and each state keeps
        ''' the FileInfo so that EndGetStreamCallback opens the file through it. This overload has
        ''' its own Static locals, which are separate from those of the string overload.
        ''' </summary>
        Public Function FilesUpLoadInit(ByVal Files As File.FileSystemInfo(), ByVal RemotePath As String) As List(Of FtpState)
            Static ByDirectoryCounter As Integer = 0
            Static All As Boolean = False
            Static LastCancel As Boolean = False
            Static Skipped As Integer = 0
            If ByDirectoryCounter = 0 Then
                All = False
                LastCancel = False
            End If
            ByDirectoryCounter += 1
            Dim Response As New List(Of FtpState)


            Dim ServerItems As List(Of FTPListItem) = DirectoryRead(RemotePath, False)
            If ServerItems Is Nothing Then
                ByDirectoryCounter -= 1
                Return Nothing
            End If
            Try
                Dim comp As New FTPListItemComparer
                Dim Index As Integer
                For Each LocalFile As File.FileSystemInfo In Files
                    ' The type is tested before the cast, so an entry that is neither an existing
                    ' file nor an existing directory is ignored.
                    If TypeOf LocalFile Is File.FileInfo AndAlso CType(LocalFile, File.FileInfo).Exists Then
                        Dim fi As File.FileInfo = CType(LocalFile, File.FileInfo)
                        comp.Item = LocalFile.DisplayName
                        If Not All Then
                            Index = ServerItems.FindIndex(AddressOf comp.FindItem)
                            If Index >= 0 Then
                                Dim item As FTPListItem = ServerItems.Item(Index)
                                Select Case MessageBox.Message.Show(String.Format(_Resources(7), RemotePath, fi.Name) & vbCrLf &
                                                                    _Resources(2) & vbTab & _Resources(4) & vbTab & item.Size.ToString("N0") & vbTab & _Resources(5) & vbTab & item.DateTimeLastModified.ToString & vbCrLf &
                                                                    _Resources(3) & vbTab & _Resources(4) & vbTab & fi.Length.ToString("N0") & vbTab & _Resources(5) & vbTab & fi.LastWriteTime.ToString & vbCrLf &
                                                                    _Resources(1),
                                                                    _Resources(8) & _Server,
                                                                    MessageBox.eIcon.Question,
                                                                    MessageBox.eButton.YesNoAllCancel,
                                                                    MessageBox.eButton.Yes,
                                                                    "")
                                    Case MessageBox.eButton.Yes

                                    Case MessageBox.eButton.No
                                        Continue For

                                    Case MessageBox.eButton.All
                                        All = True
                                    Case MessageBox.eButton.Cancel
                                        LastCancel = True
                                        Return Nothing

                                End Select
                                item = Nothing
                            End If
                        End If
                        Dim State As New FtpState
                        ' Setting FileInfo also sets FileName from its FullName.
                        State.FileInfo = fi
                        State.FileSize = fi.Length
                        State.User = _User
                        State.Password = _Password
                        State.Request = Connect(RemotePath.TrimEnd("/"c) & "/" & LocalFile.DisplayName)
                        State.Request.Method = WebRequestMethods.Ftp.UploadFile

                        Select Case fi.Extension.ToLower
                            Case ".3gp",
                                 ".aac",
                                 ".flac",
                                 ".m4a",
                                 ".mov",
                                 ".mp4",
                                 ".ogg",
                                 ".opus",
                                 ".3g2",
                                 ".3gp2",
                                 ".wav",
                                 ".webm",
                                 ".xspf",
                                 ".wma"
                                State.Request.UseBinary = False

                            Case Else
                                State.Request.UseBinary = True
                        End Select
                        Response.Add(State)
                        _UploadList.Add(State)

                        fi = Nothing
                    ElseIf TypeOf LocalFile Is File.DirectoryInfo AndAlso CType(LocalFile, File.DirectoryInfo).Exists Then
                        Dim di As File.DirectoryInfo = CType(LocalFile, File.DirectoryInfo)
                        ' The server folder is named after the DisplayName of the local folder and
                        ' is created when GetReallyPath cannot list it.
                        Dim RemoteFolder As String = RemotePath.TrimEnd("/"c) & "/" & di.DisplayName
                        Dim New_Folder As String = GetReallyPath(RemoteFolder)
                        If New_Folder Is Nothing Then
                            New_Folder = RemoteFolder
                            If Not DirectoryCreate(New_Folder) Then
                                LastCancel = True
                                [Error].Raise(ErrCode.DirectoryCreateFailed, String.Format("", New_Folder), Me.GetType.Name & "", New_Folder)
                                Return Nothing
                            End If
                        End If
                        ' Collects the children of the folder, files first and then subfolders,
                        ' for the recursive call.
                        Dim lfi As New List(Of File.FileSystemInfo)

                        For Each s As File.FileInfo In di.GetFiles
                            lfi.Add(s)
                        Next
                        For Each s As File.DirectoryInfo In di.GetDirectories
                            lfi.Add(s)
                        Next
                        Try
                            ' A Nothing result from the subfolder is absorbed by the catch below,
                            ' as in the string overload.
                            Response.AddRange(FilesUpLoadInit(lfi.ToArray, New_Folder))
                        Catch ex As ArgumentNullException

                        End Try
                    End If
                Next
                If LastCancel Then
                    Return Nothing
                End If
                Return Response
            Finally
                ByDirectoryCounter -= 1
                If ByDirectoryCounter < 0 Then
                    ByDirectoryCounter = 0
                End If
                If LastCancel Then
                    For Each State As FTP.FtpState In Response
                        State.Request.Abort()
                        _UploadList.Remove(State)
                    Next
                    Response.Clear()
                End If
                ServerItems.Clear()
            End Try
        End Function

        ''' <summary>
        ''' Appends an already prepared state to the upload queue; Nothing is ignored. It does not
        ''' start any transfer; StartUpload does that.
        ''' </summary>
        Public Sub FilesUpLoad(ByVal State As FtpState)
            If State Is Nothing Then Exit Sub
            _UploadList.Add(State)
        End Sub


        ''' <summary>
        ''' Starts the next queued upload, or ends the run when none remains. For a list of 3
        ''' entries, the counter goes from -1 to 0, 1 and 2; once it equals Count - 1, the next call
        ''' resets it to -1, clears the list and raises UpLoadFinished. With an empty list, the
        ''' first call already raises UpLoadFinished.
        ''' </summary>
        Public Sub StartUpload()
            If _StopAllAction Then Exit Sub
            If _UploadCounter < _UploadList.Count - 1 Then

                SyncLock _StartUploadSync
                    _UploadCounter += 1
                End SyncLock
                Dim us As FTP.FtpState = _UploadList.Item(_UploadCounter)
                ' Begins the asynchronous chain for this entry: EndGetStreamCallback sends the
                ' data, EndGetResponseCallback reads the reply, and UpLoadFileFinished calls back
                ' into this method.
                us.Request.BeginGetRequestStream(New AsyncCallback(AddressOf EndGetStreamCallback), us)
            Else
                SyncLock _StartUploadSync
                    _UploadCounter = -1
                    _UploadList.Clear()
                End SyncLock
                RaiseEvent UpLoadFinished()
            End If
        End Sub

        ''' <summary>
        ''' Runs on a thread-pool callback and streams the local file to the server in 2048-byte
        ''' chunks. A stop request or the entry's AbortAction is turned into an
        ''' ApplicationException, so both the abort case and ordinary failures end in the catch
        ''' blocks. There the exception is stored, UpLoadFileFinished is raised so that the queue
        ''' moves on, OperationComplete is signalled, and the request is aborted.
        ''' </summary>
        Private Sub EndGetStreamCallback(ByVal ar As IAsyncResult)
            Dim State As FtpState = CType(ar.AsyncState, FtpState)
            Dim requestStream As IO.Stream = Nothing
            Try
                requestStream = State.Request.EndGetRequestStream(ar)
                Dim fi As File.FileInfo
                ' States from the FileSystemInfo overload carry a FileInfo; states from the string
                ' overload carry only a path, which is wrapped here.
                If State.FileInfo IsNot Nothing Then
                    fi = State.FileInfo
                Else
                    fi = New File.IOFileInfo(State.FileName)
                End If
                Dim fileStream As IO.Stream = fi.OpenRead(-1)
                Using fileStream
                    Dim Buffer(2047) As Byte
                    Dim Count As Integer = 0
                    Dim ReadBytes As Integer = 0
                    ' Announces the total length and the chunk size to the progress display before
                    ' the first chunk is sent.
                    State.Size(State.FileSize, 2048)
                    Try
                        Do While True
                            ' While all actions are paused, the loop sleeps in 50 ms steps. A stop
                            ' or an abort also ends the wait, and the check below then throws.
                            Do While _WaitAllAction
                                If _StopAllAction OrElse State.AbortAction Then Exit Do
                                Thread.Sleep(50)
                            Loop
                            If _StopAllAction OrElse State.AbortAction Then
                                [Error].Raise(ErrCode.FileUpLoadAbort, String.Format("", State.FileName), Me.GetType.Name & "", State.FileName)
                                Throw New ApplicationException("" & State.FileName)
                            End If
                            ReadBytes = fileStream.Read(Buffer, 0, 2048)
                            ' The final read returns 0; writing and reporting 0 bytes changes
                            ' nothing, and the loop then exits.
                            requestStream.Write(Buffer, 0, ReadBytes)
                            Count += ReadBytes
                            State.ProgressStep(ReadBytes)
                            If ReadBytes = 0 Then Exit Do
                        Loop
                    Finally
                        ' The request stream is closed in the Finally, even on an abort. For an
                        ' FtpWebRequest upload, closing that stream ends the data transfer, and
                        ' only after that is the server's reply requested.
                        fileStream.Close()
                        requestStream.Close()
                    End Try
                End Using
                State.Request.BeginGetResponse(New AsyncCallback(AddressOf EndGetResponseCallback), State)
            Catch ex As ApplicationException
                State.OperationException = ex
                RaiseEvent UpLoadFileFinished(State)
                State.OperationComplete.Set()
                State.Request.Abort()
            Catch ex As Exception
                State.OperationException = ex
                RaiseEvent UpLoadFileFinished(State)
                State.OperationComplete.Set()
                State.Request.Abort()
            End Try
        End Sub

        ''' <summary>
        ''' Reads the server's final reply for an upload and copies its status onto the state.
        ''' OperationComplete is set before UpLoadFileFinished is raised, so a thread waiting on the
        ''' state already sees the result when the next upload starts. On failure, the exception is
        ''' stored and the event is signalled, but only the success path raises UpLoadFileFinished.
        ''' </summary>
        Private Sub EndGetResponseCallback(ByVal ar As IAsyncResult)
            Dim State As FtpState = CType(ar.AsyncState, FtpState)
            Dim Response As FtpWebResponse = Nothing
            Try
                Response = CType(State.Request.EndGetResponse(ar), FtpWebResponse)
                Response.Close()
                State.StatusDescription = Response.StatusDescription
                State.StatusCode = CInt(Response.StatusCode)
                State.OperationComplete.Set()
                RaiseEvent UpLoadFileFinished(State)
            Catch ex As Exception
                State.OperationException = ex
                State.OperationComplete.Set()
                State.Request.Abort()
            End Try
        End Sub
#End Region

#Region "Download"

        ''' <summary>
        ''' Queues downloads of server files and folders into LocalPath and returns the queued
        ''' states, or Nothing on cancel or failure. The Static locals and the depth counter work as
        ''' in FilesUpLoadInit: the flags are reset only when an outermost call begins, and a cancel
        ''' at any depth unqueues everything this run has added. Folders are mirrored locally, and
        ''' their server listing becomes the item list of the recursive call.
        ''' </summary>
        Public Function FilesDownLoadInit(ByVal LocalPath As String, ByVal ServerItems() As FTPItem) As List(Of FTP.FtpState)
            Static ByDirectoryCounter As Integer = 0
            Static All As Boolean = False
            Static LastCancel As Boolean = False
            Static Skipped As Integer = 0
            If ByDirectoryCounter = 0 Then
                All = False
                LastCancel = False
            End If
            ByDirectoryCounter += 1
            Dim Response As New List(Of FTP.FtpState)
            Try

                For Each Server As FTPItem In ServerItems
                    ' Path.GetFileName also splits at "/", so "/pub/a/b.txt" with LocalPath
                    ' "C:\dl" gives "C:\dl\b.txt".
                    Dim LocalFile As String = IO.Path.Combine(LocalPath, IO.Path.GetFileName(Server.FullPath))
                    Select Case Server.Type
                        Case FTPFileSystemType.File
                            ' The size is fetched with SIZE for every file, even without a prompt,
                            ' because it becomes the state's FileSize for the progress display. A
                            ' failed query gives -1 and records the error.
                            Dim Size As Long = FilesGetSize(Server.FullPath)

                            If Not All AndAlso IO.File.Exists(LocalFile) Then
                                Dim lfi As New IO.FileInfo(LocalFile)
                                Dim fdm As Date = FilesDateTimeModified(Server.FullPath)
                                ' The first argument combines resource 0, formatted with the local
                                ' folder and file name, with resource 1. The second argument holds
                                ' the server and local size and date rows followed by resource 6
                                ' and the server URI.
                                Select Case MessageBox.Message.Show(String.Format(_Resources(0), LocalPath, IO.Path.GetFileName(Server.FullPath)) & vbCrLf &
                                                                    _Resources(1),
                                                                    _Resources(2) & vbTab & _Resources(4) & vbTab & Size.ToString("N0") & vbTab & _Resources(5) & vbTab & fdm.ToString & vbCrLf &
                                                                    _Resources(3) & vbTab & _Resources(4) & vbTab & lfi.Length.ToString("N0") & vbTab & _Resources(5) & vbTab & lfi.LastWriteTime.ToString & vbCrLf &
                                                                    _Resources(6) & _Server,
                                                                    MessageBox.eIcon.Question,
                                                                    MessageBox.eButton.YesNoAllCancel,
                                                                    MessageBox.eButton.Yes,
                                                                    "")
                                    Case MessageBox.eButton.Yes

                                    Case MessageBox.eButton.No
                                        Continue For

                                    Case MessageBox.eButton.All
                                        All = True
                                    Case MessageBox.eButton.Cancel
                                        ' Cancel sets LastCancel and returns. The Finally aborts
                                        ' and unqueues the states of this level, and the outer
                                        ' levels do the same when they see the flag.
                                        LastCancel = True
                                        Return Nothing
                                End Select
                                lfi = Nothing
                            End If
                            Dim State As New FtpState
                            State.FileName = LocalFile
                            State.FileSize = Size
                            State.Request = Connect(Server.FullPath)
                            State.Request.Method = WebRequestMethods.Ftp.DownloadFile
                            State.User = _User
                            State.Password = _Password

                            ' Files with these extensions are fetched with UseBinary False, the
                            ' ASCII transfer type, as for uploads; everything else is fetched in
                            ' binary.
                            Select Case IO.Path.GetExtension(LocalFile).ToLower
                                Case ".3gp",
                                     ".aac",
                                     ".flac",
                                     ".m4a",
                                     ".mov",
                                     ".mp4",
                                     ".ogg",
                                     ".opus",
                                     ".3g2",
                                     ".3gp2",
                                     ".wav",
                                     ".webm",
                                     ".xspf",
                                     ".wma"
                                    State.Request.UseBinary = False

                                Case Else
                                    State.Request.UseBinary = True
                            End Select
                            Response.Add(State)
                            _DownloadList.Add(State)

                        Case FTPFileSystemType.Folder
                            ' A folder that cannot be created locally cancels the whole run and is
                            ' reported with DirectoryCreateFailed.
                            If Not IO.Directory.Exists(LocalFile) Then
                                Try
                                    IO.Directory.CreateDirectory(LocalFile)
                                Catch ex As Exception
                                    LastCancel = True
                                    [Error].Raise(ErrCode.DirectoryCreateFailed, String.Format("", LocalFile), Me.GetType.Name & "",
                                                  LocalFile)
                                    Return Nothing
                                End Try
                            End If
                            ' The listing is read with FullPath True, so each child name is its
                            ' full server path. The recursive call needs that, because it passes
                            ' FullPath to Connect and to GetFileName.
                            Dim ServerItems2 As List(Of FTPListItem) = DirectoryRead(Server.FullPath, True)
                            If ServerItems2 Is Nothing Then
                                LastCancel = True
                                [Error].Raise(ErrCode.DirectoryCreateFailed, String.Format("", Server.FullPath), Me.GetType.Name & "", Server.FullPath)
                                Return Nothing
                            End If
                            Dim Server2 As New List(Of FTP.FTPItem)
                            For Each FPT As FTPListItem In ServerItems2
                                ' IsFolder looks only at a leading "d", so any other entry type,
                                ' such as a link, is treated as a file.
                                Select Case FPT.IsFolder
                                    Case False
                                        Server2.Add(New FTPItem(FPT.Name, FTPFileSystemType.File))
                                    Case True
                                        Server2.Add(New FTPItem(FPT.Name, FTPFileSystemType.Folder))
                                End Select
                            Next
                            Try
                                ' A subfolder that returns Nothing makes AddRange throw
                                ' ArgumentNullException, which is swallowed; LastCancel then
                                ' decides what this level returns.
                                Response.AddRange(FilesDownLoadInit(LocalFile, Server2.ToArray))
                            Catch ex As ArgumentNullException

                            End Try
                            Server2.Clear()
                            Server2 = Nothing

                    End Select

                Next
                If LastCancel Then
                    Return Nothing
                End If
                Return Response
            Finally
                ' The Finally lowers and clamps the depth on every path through the Try and, after
                ' a cancel, aborts and unqueues the states of this level.
                ByDirectoryCounter -= 1
                If ByDirectoryCounter < 0 Then
                    ByDirectoryCounter = 0
                End If
                If LastCancel Then
                    For Each State As FTP.FtpState In Response
                        State.Request.Abort()
                        _DownloadList.Remove(State)
                    Next
                    Response.Clear()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Appends a prepared state to the download queue; Nothing is ignored. Nothing starts until
        ''' StartDownload is called.
        ''' </summary>
        Public Sub FilesDownLoad(ByVal State As FtpState)
            If State Is Nothing Then Exit Sub
            _DownloadList.Add(State)
        End Sub


        ''' <summary>
        ''' Implemantation des DOWNLOAD - Events.
        ''' </summary>
        Public Sub StartDownload()

            ' Nothing starts while a stop is pending. AllActionsContinue clears the flag and calls
            ' back into this method.
            If _StopAllAction Then Exit Sub
            Try
                ' Only one download runs at a time. A call made while the worker is busy is
                ' dropped, because DownLoadWorker calls this method again when the current file
                ' ends.
                If _DownloadThread.IsBusy Then Exit Sub
                If _DownloadCounter < _DownloadList.Count - 1 Then
                    SyncLock _StartDownloadSync
                        _DownloadCounter += 1
                    End SyncLock
                    ' The worker receives the state as its argument. If the counter is still -1 or
                    ' below, nothing is started.
                    If _DownloadCounter <= -1 Then Exit Sub
                    _DownloadThread.RunWorkerAsync(_DownloadList.Item(_DownloadCounter))
                Else
                    SyncLock _StartDownloadSync
                        _DownloadCounter = -1
                        _DownloadList.Clear()
                    End SyncLock
                    RaiseEvent DownLoadFinished()
                End If
            Catch ex As NullReferenceException
                ' A NullReferenceException from this method is shown to the user in a message box
                ' and is not rethrown.
                MessageBox.Message.Show(ex.Message, "", MessageBox.eIcon.None, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            End Try
        End Sub

        ''' <summary>
        ''' Runs when the worker finishes a file, normally on the thread that started it. When
        ''' DoWork set e.Cancel or threw, reading e.Result would throw InvalidOperationException, so
        ''' _DownloadState is passed instead. Raising DownLoadFileFinished starts the next queued
        ''' download through its handler.
        ''' </summary>
        Private Sub DownLoadWorker(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _DownloadThread.RunWorkerCompleted
            Try

                If e.Error IsNot Nothing Then _DownloadState.OperationException = e.Error
                RaiseEvent DownLoadFileFinished(If(e.Cancelled OrElse e.Error IsNot Nothing, _DownloadState, CType(e.Result, FtpState)))

            Catch ex As Reflection.TargetInvocationException

            Catch ex As InvalidOperationException
                MessageBox.Message.Show(ex.Message, "", MessageBox.eIcon.None, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            End Try
        End Sub

        ''' <summary>
        ''' Downloads one file into a temporary file next to the target and, on success, moves it
        ''' onto the target with overwrite. A partial temporary file from an earlier try is resumed
        ''' by setting ContentOffset. A 426 reply is answered with one new request. Every failure
        ''' sets e.Cancel, and e.Result is set on every path.
        ''' </summary>
        Private Sub DownLoadWorkerDo(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _DownloadThread.DoWork
            Dim State As FtpState = CType(e.Argument, FtpState)
            ' Stored so that DownLoadWorker still has the state when e.Result cannot be read.
            _DownloadState = State

            Dim tmpFileName As String
            ' The temporary name is created once per state and kept in TemporaryFile, so a retry
            ' of the same state writes into the same partial file.
            If String.IsNullOrEmpty(State.TemporaryFile) Then
                tmpFileName = Path.GetTemporaryFileName(IO.Path.GetDirectoryName(State.FileName), True, "")
                tmpFileName = IO.Path.ChangeExtension(tmpFileName, ".tmp")
                State.TemporaryFile = tmpFileName
            Else
                tmpFileName = State.TemporaryFile
            End If

            Dim Response As FtpWebResponse
            Try

                ' Resume: if the temporary file exists and no byte count is known yet, its length
                ' is used. For example, a 10240-byte file makes the server start at offset 10240.
                If IO.File.Exists(tmpFileName) Then
                    If State.TransferedBytes = 0 Then State.TransferedBytes = New IO.FileInfo(tmpFileName).Length
                    Try
                        ' FtpWebRequest throws InvalidOperationException when properties are set
                        ' after the request has been sent. In that case an equivalent request is
                        ' rebuilt with the same mode, timeout and passive setting, and the offset
                        ' is set on the new request.
                        State.Request.ContentOffset = State.TransferedBytes
                    Catch ex As InvalidOperationException
                        Dim lastReq As FtpWebRequest = State.Request
                        State.Request = Connect(lastReq.RequestUri.OriginalString)
                        State.Request.UseBinary = lastReq.UseBinary
                        State.Request.Timeout = lastReq.Timeout
                        State.Request.UsePassive = lastReq.UsePassive
                        State.Request.Method = WebRequestMethods.Ftp.DownloadFile

                        State.Request.ContentOffset = State.TransferedBytes
                    End Try
                End If

                Response = CType(State.Request.GetResponse(), FtpWebResponse)
            Catch ex As WebException
                ' The number that FindNumber takes from the error message selects the reaction;
                ' 426 is the FTP reply for a closed connection and an aborted transfer.
                Select Case FindNumber(ex.Message, 0)
                    Case 426
                        ' The new request copies the method and the connection settings. Its
                        ' offset is taken from the current temporary file length, or 0 when no
                        ' such file exists, so data already on disk is not fetched again.
                        Dim newRequest As FtpWebRequest = Connect(State.Request.RequestUri.OriginalString)
                        newRequest.Method = State.Request.Method
                        newRequest.UseBinary = State.Request.UseBinary
                        newRequest.Timeout = State.Request.Timeout
                        newRequest.UsePassive = State.Request.UsePassive
                        If Not String.IsNullOrEmpty(State.TemporaryFile) Then
                            If IO.File.Exists(State.TemporaryFile) Then
                                State.TransferedBytes = New IO.FileInfo(State.TemporaryFile).Length
                                newRequest.ContentOffset = State.TransferedBytes
                            Else
                                State.TransferedBytes = 0
                                newRequest.ContentOffset = 0
                            End If
                        Else
                            State.TemporaryFile = IO.Path.Combine(IO.Path.GetDirectoryName(State.FileName), IO.Path.GetFileNameWithoutExtension(tmpFileName) & ".tmp")
                            State.TransferedBytes = 0
                            newRequest.ContentOffset = 0
                        End If

                        ' The failed request is aborted before it is replaced, so its connection
                        ' does not stay open next to the new one.
                        State.Request.Abort()
                        State.Request = Nothing
                        State.Request = newRequest

                        State.AbortAction = False
                        ' The state is cleared for the retry, and hidden zero-size controls are
                        ' created when none exist, so that the progress calls in the copy loop
                        ' have targets.
                        If State.ProgressBar Is Nothing Then
                            State.ProgressBar = New ProgressBar With {.Size = Size.Empty}
                            If State.ListItem IsNot Nothing Then State.ListItem.ListView.Container.Add(State.ProgressBar)
                        End If
                        If State.SpeedLabel Is Nothing Then
                            State.SpeedLabel = New Label With {.Size = Size.Empty}
                            If State.ListItem IsNot Nothing Then State.ListItem.ListView.Container.Add(State.SpeedLabel)
                        End If

                        Response = CType(State.Request.GetResponse(), FtpWebResponse)

                    ' Any other failure ends this file: the exception is stored, the request is
                    ' aborted, and e.Cancel is set. The temporary file is deleted only when
                    ' DeleteFileByFailure is True.
                    Case Else
                        State.OperationException = ex
                        Try
                            State.Request.Abort()
                        Catch
                        End Try
                        e.Cancel = True
                        Try
                            If State.DeleteFileByFailure AndAlso IO.File.Exists(tmpFileName) Then
                                IO.File.Delete(tmpFileName)
                            End If
                            State.TemporaryFile = ""
                        Catch
                        End Try
                        e.Result = State
                        Exit Sub
                End Select

            End Try
            Try
                ' OpenOrCreate keeps bytes that are already in the file. The write position is the
                ' known byte count, or the file's end if the file is shorter. For example, a
                ' 8192-byte file with 10240 known bytes continues at 8192, and a 10240-byte file
                ' with 4096 known bytes continues at 4096.
                Dim destStream As IO.FileStream = New IO.FileStream(tmpFileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)
                Using destStream
                    Dim sourceStream As IO.Stream = Response.GetResponseStream()
                    Using sourceStream
                        Try
                            If destStream.Length > 0 Then
                                If destStream.Length < State.TransferedBytes Then
                                    destStream.Position = destStream.Length
                                Else
                                    destStream.Position = State.TransferedBytes
                                End If
                            End If
                            Dim Buffer(2047) As Byte
                            Dim lTransfer As Long = State.TransferedBytes
                            Dim RSize As Integer = 0
                            ' Announces the total length and the 2048-byte chunk size to the
                            ' progress display before copying.
                            State.Size(State.FileSize, Buffer.Length)
                            Do While True
                                ' While paused, the loop polls every 50 ms; a stop or the entry's
                                ' AbortAction ends the wait and throws below.
                                Do While _WaitAllAction
                                    If _StopAllAction OrElse State.AbortAction Then Exit Do
                                    Thread.Sleep(50)
                                Loop
                                If _StopAllAction OrElse State.AbortAction Then
                                    [Error].Raise(ErrCode.FileUpLoadAbort, String.Format("", State.FileName), Me.GetType.Name & "", State.FileName)
                                    Throw New ApplicationException("" & State.FileName)
                                End If
                                RSize = sourceStream.Read(Buffer, 0, Buffer.Length)
                                destStream.Write(Buffer, 0, RSize)
                                lTransfer += RSize
                                State.ProgressStep(RSize)
                                If RSize = 0 Then Exit Do
                            Loop
                        Finally
                            ' The Finally flushes and closes both streams and the response on
                            ' every path, and then copies the final status onto the state.
                            destStream.Flush()
                            destStream.Close()
                            sourceStream.Close()
                            Response.Close()
                            State.StatusDescription = Response.StatusDescription
                            State.StatusCode = CInt(Response.StatusCode)
                        End Try
                    End Using
                End Using

                ' The temporary file replaces the target only after the whole body has been
                ' written, so an interrupted download never leaves a truncated file under the
                ' final name.
                My.Computer.FileSystem.MoveFile(tmpFileName, State.FileName, True)
            Catch ex As ApplicationException
                State.OperationException = ex
                State.Request.Abort()
                e.Cancel = True
                Try
                    ' When DeleteFileByFailure is False, the partial file and TemporaryFile stay,
                    ' so the next run of this state continues from State.TransferedBytes or, if
                    ' that is 0, from the file's length.
                    If Not State.DeleteFileByFailure Then Exit Try
                    If IO.File.Exists(tmpFileName) Then
                        IO.File.Delete(tmpFileName)
                    End If
                Catch
                End Try
                Exit Sub
            Catch ex As Exception
                State.OperationException = ex
                State.Request.Abort()
                e.Cancel = True
                Try
                    If Not State.DeleteFileByFailure Then Exit Try
                    If IO.File.Exists(tmpFileName) Then
                        IO.File.Delete(tmpFileName)
                    End If
                Catch
                End Try
                Exit Sub
            Finally
                ' The state is assigned on every exit from the Try, including the Exit Sub paths,
                ' although DownLoadWorker reads it only after a run without cancel or error.
                e.Result = State
            End Try
        End Sub

        ''' <summary>
        ''' A simpler worker body without a Handles clause. It writes into a file from
        ''' GetTempFileName in the system temporary folder and does not resume. It always deletes
        ''' that file on failure and moves it onto the target on success.
        ''' </summary>
        Private Sub DownLoadWorkerDoTempFile(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            Dim State As FtpState = CType(e.Argument, FtpState)
            Dim tmpFileName As String = My.Computer.FileSystem.GetTempFileName()

            Dim Response As FtpWebResponse
            Try
                Response = CType(State.Request.GetResponse(), FtpWebResponse)
            Catch ex As WebException
                Select Case FindNumber(ex.Message, 0)
                    Case 426
                        ' Only the path part of the URI is passed, and Connect prefixes _Server
                        ' again. Unlike the main worker, the retry does not carry over the timeout
                        ' or passive settings and sets no offset.
                        Dim newRequest As FtpWebRequest = Connect(State.Request.RequestUri.LocalPath)
                        newRequest.Method = State.Request.Method
                        newRequest.UseBinary = State.Request.UseBinary

                        State.Request.Abort()
                        State.Request = Nothing
                        State.Request = newRequest

                        State.AbortAction = False
                        If State.ProgressBar Is Nothing Then
                            State.ProgressBar = New ProgressBar With {.Size = Size.Empty}
                            If State.ListItem IsNot Nothing Then State.ListItem.ListView.Container.Add(State.ProgressBar)
                        End If
                        If State.SpeedLabel Is Nothing Then
                            State.SpeedLabel = New Label With {.Size = Size.Empty}
                            If State.ListItem IsNot Nothing Then State.ListItem.ListView.Container.Add(State.SpeedLabel)
                        End If

                        Response = CType(State.Request.GetResponse(), FtpWebResponse)

                    Case Else
                        State.OperationException = ex
                        Try
                            State.Request.Abort()
                        Catch
                        End Try
                        e.Cancel = True
                        Try
                            If IO.File.Exists(tmpFileName) Then
                                IO.File.Delete(tmpFileName)
                            End If
                        Catch
                        End Try
                        e.Result = State
                        Exit Sub
                End Select
            End Try
            Try
                ' FileMode.Create truncates the temporary file, so each run starts from byte 0.
                Dim destStream As IO.FileStream = New IO.FileStream(tmpFileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                Using destStream
                    Dim sourceStream As IO.Stream = Response.GetResponseStream()
                    Using sourceStream
                        Try
                            Dim Buffer(2047) As Byte
                            Dim lTransfer As Long = 0
                            Dim RSize As Integer = 0
                            State.Size(State.FileSize, 2048)
                            Do While True
                                Do While _WaitAllAction
                                    If _StopAllAction OrElse State.AbortAction Then Exit Do
                                    Thread.Sleep(50)
                                Loop
                                If _StopAllAction OrElse State.AbortAction Then
                                    [Error].Raise(ErrCode.FileUpLoadAbort, String.Format("", State.FileName), Me.GetType.Name & "", State.FileName)
                                    Throw New ApplicationException("" & State.FileName)
                                End If
                                RSize = sourceStream.Read(Buffer, 0, 2048)
                                destStream.Write(Buffer, 0, RSize)
                                lTransfer += RSize
                                State.ProgressStep(RSize)
                                If RSize = 0 Then Exit Do
                            Loop
                        Finally
                            destStream.Flush()
                            destStream.Close()
                            sourceStream.Close()
                            Response.Close()
                            State.StatusDescription = Response.StatusDescription
                            State.StatusCode = CInt(Response.StatusCode)
                        End Try
                    End Using
                End Using

                My.Computer.FileSystem.MoveFile(tmpFileName, State.FileName, True)
            Catch ex As ApplicationException
                State.OperationException = ex
                State.Request.Abort()
                e.Cancel = True
                Try
                    If IO.File.Exists(tmpFileName) Then
                        IO.File.Delete(tmpFileName)
                    End If
                Catch
                End Try
                Exit Sub
            Catch ex As Exception
                State.OperationException = ex
                State.Request.Abort()
                e.Cancel = True
                Try
                    If IO.File.Exists(tmpFileName) Then
                        IO.File.Delete(tmpFileName)
                    End If
                Catch
                End Try
                Exit Sub
            Finally
                e.Result = State
            End Try
        End Sub

        ''' <summary>
        ''' An asynchronous download variant: it copies from the stream returned by
        ''' EndGetRequestStream into a file created directly at FileName, and then begins the reply
        ''' chain to EndGetDownloadResponseCallback. Only _StopAllAction is checked, so pausing and
        ''' AbortAction have no effect here. Failures raise DownLoadFileFinished, signal
        ''' OperationComplete and abort the request.
        ''' </summary>
        Private Sub EndGetDownloadStreamCallback(ByVal ar As IAsyncResult)
            Dim State As FtpState = CType(ar.AsyncState, FtpState)
            Dim responseStream As IO.Stream = Nothing
            Try
                responseStream = State.Request.EndGetRequestStream(ar)
                ' File.Create overwrites the target at once, with a 2048-byte buffer and
                ' asynchronous file I/O.
                Dim destStream As IO.FileStream = IO.File.Create(State.FileName, 2048, IO.FileOptions.Asynchronous)
                Using destStream
                    Dim Buffer(2047) As Byte
                    Dim Count As Integer = 0
                    Dim ReadBytes As Integer = 0
                    State.Size(State.FileSize, 2048)
                    Try
                        Do While True
                            If _StopAllAction Then
                                [Error].Raise(ErrCode.FileUpLoadAbort, String.Format("", State.FileName), Me.GetType.Name & "", State.FileName)
                                Throw New ApplicationException("" & State.FileName)
                            End If
                            ReadBytes = responseStream.Read(Buffer, 0, 2048)
                            destStream.Write(Buffer, 0, ReadBytes)
                            Count += ReadBytes
                            State.ProgressStep(ReadBytes)
                            If ReadBytes = 0 Then Exit Do
                        Loop
                    Finally
                        ' Both streams are closed in the Finally before the reply is requested,
                        ' even when the loop threw.
                        destStream.Close()
                        responseStream.Close()
                    End Try
                End Using
                State.Request.BeginGetResponse(New AsyncCallback(AddressOf EndGetDownloadResponseCallback), State)
            Catch ex As ApplicationException
                State.OperationException = ex
                RaiseEvent DownLoadFileFinished(State)
                State.OperationComplete.Set()
                State.Request.Abort()
            Catch ex As Exception
                State.OperationException = ex
                RaiseEvent DownLoadFileFinished(State)
                State.OperationComplete.Set()
                State.Request.Abort()
            End Try
        End Sub

        ''' <summary>
        ''' Copies the final reply status onto the state. It signals OperationComplete first and
        ''' then raises DownLoadFileFinished; on failure only the exception is stored and the event
        ''' is signalled.
        ''' </summary>
        Private Sub EndGetDownloadResponseCallback(ByVal ar As IAsyncResult)
            Dim State As FtpState = CType(ar.AsyncState, FtpState)
            Dim Response As FtpWebResponse = Nothing
            Try
                Response = CType(State.Request.EndGetResponse(ar), FtpWebResponse)
                Response.Close()
                State.StatusDescription = Response.StatusDescription
                State.StatusCode = CInt(Response.StatusCode)
                State.OperationComplete.Set()
                RaiseEvent DownLoadFileFinished(State)
            Catch ex As Exception
                State.OperationException = ex
                State.OperationComplete.Set()
                State.Request.Abort()
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' The stop flag makes every running copy loop throw at its next chunk. Both queues are
        ''' emptied and their counters reset, so nothing further starts. The flag stays set until
        ''' ResetAbort or AllActionsContinue.
        ''' </summary>
        Public Sub AllActionsAbort()
            _StopAllAction = True
            _UploadList.Clear()
            _DownloadList.Clear()
            _UploadCounter = -1
            _DownloadCounter = -1
        End Sub

        Public Sub ResetAbort()
            _StopAllAction = False
        End Sub

        ''' <summary>
        ''' Running copy loops pause at their next chunk and poll every 50 ms until
        ''' AllActionsContinue or a stop.
        ''' </summary>
        Public Sub AllActionsWait()
            _WaitAllAction = True
        End Sub
        ''' <summary>
        ''' Clears both flags. A paused upload or download resumes by itself because its loop sees
        ''' the flag change. The download queue is restarted here only when entries are waiting and
        ''' the worker is idle.
        ''' </summary>
        Public Sub AllActionsContinue()
            _WaitAllAction = False
            _StopAllAction = False
            If TransferDownloadToDo() <= 0 OrElse _DownloadThread.IsBusy Then Exit Sub
            StartDownload()
        End Sub
        ''' <summary>
        ''' Counts the queued downloads not yet handed to the worker; the one running counts as
        ''' started. For example, 5 entries with the counter at 1 leave 5 - 2 = 3.
        ''' </summary>
        Public Function TransferDownloadToDo() As Integer
            Return _DownloadList.Count - (_DownloadCounter + 1)
        End Function
        ''' <summary>
        ''' Counts the queued uploads not yet started; with the counter at -1, every entry counts.
        ''' </summary>
        Public Function TransferUploadToDo() As Integer
            Return _UploadList.Count - (_UploadCounter + 1)
        End Function

        ''' <summary>
        ''' Removes a state from whichever queue holds it, checking the upload queue first. When the
        ''' removed entry lies before the counter, the counter is lowered so that it still points at
        ''' the entry that was started. For example, with [A, B, C, D] and the counter at 2 (C),
        ''' removing A gives [B, C, D] with the counter at 1, which is still C.
        ''' </summary>
        Public Sub TransferKill(ByVal State As FtpState)
            SyncLock _StartDownloadSync
                If _UploadList.Contains(State) Then
                    Dim x As Integer = _UploadList.IndexOf(State)
                    If x < _UploadCounter Then _UploadCounter -= 1
                    _UploadList.Remove(State)
                    If _UploadCounter < -1 Then
                        _UploadCounter = -1
                    End If
                    Exit Sub
                End If
            End SyncLock
            SyncLock _StartDownloadSync
                If _DownloadList.Contains(State) Then
                    Dim x As Integer = _DownloadList.IndexOf(State)
                    If x < _DownloadCounter Then _DownloadCounter -= 1
                    _DownloadList.Remove(State)
                    If _DownloadCounter < -1 Then
                        _DownloadCounter = -1
                    End If
                    Exit Sub
                End If
            End SyncLock
        End Sub

#Region "Learning"


        ''' <summary>
        ''' Erstellt eine neue Verbindung zum Server
        ''' </summary>
        ''' <param name="Path">Startpfad</param>
        ''' <returns>Ergebniss</returns>
        Public Function Connect(ByVal Path As String) As FtpWebRequest
            Dim uriPath As Uri
            If Path.StartsWith("ftps://") Then
                uriPath = New Uri(Path)
            Else
                uriPath = New Uri((_Server & "/" & Path.Trim("/"c, "\"c).Replace("\"c, "/"c)).TrimEnd("/"c))

            End If
            Dim ftpRequest As FtpWebRequest = CType(WebRequest.Create(uriPath), FtpWebRequest)

            ' KeepAlive keeps the control connection open after the request so that following
            ' requests can reuse it.
            ftpRequest.KeepAlive = True

            ftpRequest.EnableSsl = _UseSSL

            ftpRequest.Credentials = _Credentials

            Return ftpRequest
        End Function

        ''' <summary>
        ''' Abort cancels the request and closes its connection.
        ''' </summary>
        Public Sub Disconnect(ByVal connect As FtpWebRequest)
            connect.Abort()
        End Sub

        ''' <summary>
        ''' Scans Message with the pattern and parses the first non-empty match as an Integer.
        ''' DefaultValue is returned when nothing matches. Integer.Parse throws if a match is not a
        ''' number that fits into an Integer.
        ''' </summary>
        Public Shared Function FindNumber(ByVal Message As String, Optional ByVal DefaultValue As Integer = 0) As Integer
            Dim rx As New Text.RegularExpressions.Regex("")
            Dim mc As Text.RegularExpressions.MatchCollection = rx.Matches(Message)
            If mc.Count = 0 Then Return DefaultValue
            For Each m As Text.RegularExpressions.Match In mc
                If String.IsNullOrEmpty(m.Value) Then Continue For
                Return Integer.Parse(m.ToString)
            Next
            Return DefaultValue
        End Function


#End Region

#End Region

#End Region

#Region "Verzeichnisse"
        ''' <summary>
        ''' Liest den Inhalt eines Verzeichnisses auf dem Server (LIST). Mit FullPath enthält Name den Pfad des Verzeichnisses,
        ''' sonst nur den Namen des Eintrags. Gibt Nothing zurück, wenn das Verzeichnis nicht gelesen werden kann; der Fehler
        ''' steht dann in [Error].
        ''' </summary>
        Public Function DirectoryRead(ByVal Path As String, ByVal FullPath As Boolean) As List(Of FTPListItem)
            ' The listing is read line by line; lines that FTPListItem.Parse cannot read return
            ' Nothing and are dropped. A listing in another layout, such as four-column DOS lines,
            ' therefore yields an empty list instead of Nothing.
            Dim Items As New List(Of FTPListItem)
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Using Reader As New IO.StreamReader(Response.GetResponseStream())
                        Do
                            Dim Line As String = Reader.ReadLine()
                            If Line Is Nothing Then Exit Do
                            Dim Item As FTPListItem = FTPListItem.Parse(Line)
                            If Item Is Nothing Then Continue Do
                            ' With FullPath, the folder path is joined with one "/", so "/pub/"
                            ' and "a.txt" give "/pub/a.txt".
                            If FullPath Then Item.Name = Path.TrimEnd("/"c) & "/" & Item.Name
                            Items.Add(Item)
                        Loop
                    End Using
                End Using
                Return Items
            Catch ex As WebException
                ' Only a WebException is caught; it is recorded with the server's reply code and
                ' turns into Nothing.
                AddError(ex, Path)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Gibt den Pfad zurück, wenn das Verzeichnis auf dem Server besteht, sonst Nothing.
        ''' </summary>
        Public Function GetReallyPath(ByVal Path As String) As String
            ' Uses a successful NLST of the path as the test that the folder exists. A failure is
            ' not recorded in [Error], because FilesUpLoadInit treats it as a folder that is
            ' missing and must be created.
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.ListDirectory
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return Path
                End Using
            Catch ex As WebException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Legt ein Verzeichnis auf dem Server an (MKD).
        ''' </summary>
        Public Function DirectoryCreate(ByVal Path As String) As Boolean
            ' A failure such as an existing folder or a missing parent folder is recorded with its
            ' reply code and returns False; FilesUpLoadInit then cancels its run.
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.MakeDirectory
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return True
                End Using
            Catch ex As WebException
                AddError(ex, Path)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Größe einer Datei auf dem Server (SIZE), -1 wenn sie nicht ermittelt werden kann.
        ''' </summary>
        Public Function FilesGetSize(ByVal Path As String) As Long
            ' The SIZE reply carries the byte count in ContentLength.
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.GetFileSize
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return Response.ContentLength
                End Using
            Catch ex As WebException
                AddError(ex, Path)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Änderungsdatum einer Datei auf dem Server (MDTM), Date.MinValue wenn es nicht ermittelt werden kann.
        ''' </summary>
        Public Function FilesDateTimeModified(ByVal Path As String) As Date
            ' The MDTM reply carries the timestamp in LastModified.
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.GetDateTimestamp
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return Response.LastModified
                End Using
            Catch ex As WebException
                AddError(ex, Path)
                Return Date.MinValue
            End Try
        End Function

        ''' <summary>
        ''' Benennt eine Datei oder ein Verzeichnis auf dem Server um (RNFR/RNTO). NewName ist ein Name im selben
        ''' Verzeichnis oder ein Pfad auf dem Server.
        ''' </summary>
        Public Function Rename(ByVal Path As String, ByVal NewName As String) As Boolean
            Dim Request As FtpWebRequest = Connect(Path)
            Request.Method = WebRequestMethods.Ftp.Rename
            ' Folder is the path's parent without outer slashes: "/pub/a/old.txt" gives "pub/a",
            ' and a name at the root gives an empty parent.
            Dim Folder As String = Path.Trim("/"c).Replace("\"c, "/"c)
            Folder = If(Folder.Contains("/"), Folder.Substring(0, Folder.LastIndexOf("/"c)), "")
            NewName = NewName.Replace("\"c, "/"c)
            ' A new name given as a full path inside the same folder is cut down to a bare name
            ' for RNTO. For example, "/pub/a/new.txt" with Folder "pub/a" becomes "new.txt"; a
            ' path into another folder is sent unchanged.
            If NewName.Contains("/") AndAlso NewName.Trim("/"c).StartsWith(Folder & "/") Then NewName = NewName.Trim("/"c).Substring(Folder.Length + 1)
            Request.RenameTo = NewName
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return True
                End Using
            Catch ex As WebException
                AddError(ex, Path)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Löscht Dateien auf dem Server (DELE); gibt die Zahl der gelöschten zurück, die Fehler stehen in [Error].
        ''' </summary>
        Public Function FilesDelete(ByVal Files As String()) As Integer
            ' Each file gets its own DELE request. Failures are recorded and skipped, so the count
            ' shows how many succeeded, and Nothing gives 0.
            Dim Deleted As Integer = 0
            If Files Is Nothing Then Return 0
            For Each File As String In Files
                Dim Request As FtpWebRequest = Connect(File)
                Request.Method = WebRequestMethods.Ftp.DeleteFile
                Try
                    Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                        Deleted += 1
                    End Using
                Catch ex As WebException
                    AddError(ex, File)
                End Try
            Next
            Return Deleted
        End Function

        ''' <summary>
        ''' Löscht ein (leeres) Verzeichnis auf dem Server (RMD).
        ''' </summary>
        Public Function DirectoryDelete(ByVal Path As String) As Boolean
            Dim Request As FtpWebRequest = Connect(Path)
            ' RMD is sent as it is; a folder that still has content is left to the server to
            ' refuse, and the refusal is recorded and returns False.
            Request.Method = WebRequestMethods.Ftp.RemoveDirectory
            Try
                Using Response As FtpWebResponse = CType(Request.GetResponse(), FtpWebResponse)
                    Return True
                End Using
            Catch ex As WebException
                AddError(ex, Path)
                Return False
            End Try
        End Function

        ' Hält einen Fehler des Servers mit seinem Antwortcode in [Error] fest.
        Private Sub AddError(ByVal ex As WebException, ByVal Path As String)
            ' The code stays 0 when the failure carries no FTP reply, for example when the
            ' connection could not be made; otherwise it is the numeric FtpStatusCode.
            Dim Code As Integer = 0
            Dim Response As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
            If Response IsNot Nothing Then Code = CInt(Response.StatusCode)
            [Error].Add(Code, ex.Message, Me.GetType.Name, Path)
        End Sub
#End Region

#Region "Class"

        ''' <summary>
        ''' Matches and orders listing entries by name without regard to case. FindItem is passed to
        ''' List.FindIndex as a predicate against the name held in Item. Compare casts both
        ''' arguments, so it only accepts FTPListItem objects.
        ''' </summary>
        Public Class FTPListItemComparer
            Implements IComparer
            Private _Item As String = ""
            Public Property Item As String
                Get
                    Return _Item
                End Get
                Set(value As String)
                    _Item = value
                    ' A VB string compared with Nothing is also equal when it is empty, so Nothing
                    ' and an empty name both become an empty name.
                    If _Item = Nothing Then _Item = ""
                End Set
            End Property

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
             Implements IComparer.Compare
                Return StrComp(CType(x, FTPListItem).Name, CType(y, FTPListItem).Name, CompareMethod.Text)
            End Function
            Public Function FindItem(ByVal obj As Object) As Boolean
                Return StrComp(CType(obj, FTPListItem).Name, _Item, CompareMethod.Text) = 0
            End Function

        End Class


        Public Class FTPListItem

            ''' <summary>
            ''' Liest eine Zeile eines Unix-Verzeichnislistings ("drwxr-xr-x 2 user group 4096 Jan 01 12:00 Name").
            ''' Gibt Nothing zurück für Zeilen, die kein Eintrag sind (z. B. "total 8").
            ''' </summary>
            Public Shared Function Parse(ByVal Line As String) As FTPListItem
                ' The split is limited to 9 parts, so the ninth part keeps the rest of the line
                ' and a name with spaces, such as "my file.txt", stays whole.
                Dim Parts As String() = Line.Split(New Char() {" "c}, 9, StringSplitOptions.RemoveEmptyEntries)
                ' Lines with fewer than 9 fields, or whose first field is shorter than the
                ' 10-character permission string, are not entries.
                If Parts.Length < 9 OrElse Parts(0).Length < 10 Then Return Nothing
                Dim Item As New FTPListItem
                Item.Attribute = Parts(0)
                ' The second field is parsed into Unknown; TryParse leaves 0 when the field is not
                ' a number.
                Integer.TryParse(Parts(1), Item.Unknown)
                Item.User = Parts(2)
                Item.Group = Parts(3)
                Long.TryParse(Parts(4), Item.Size)
                ' The date is made of fields 6 to 8. The four formats cover the two listing forms:
                ' month, day and time, or month, day and year. A date that fits neither form
                ' becomes Date.MinValue.
                Dim Stamp As String = Parts(5) & " " & Parts(6) & " " & Parts(7)
                Dim Formats As String() = {"MMM d HH:mm", "MMM dd HH:mm", "MMM d yyyy", "MMM dd yyyy"}
                If Not Date.TryParseExact(Stamp, Formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AllowWhiteSpaces, Item.DateTimeLastModified) Then
                    Item.DateTimeLastModified = Date.MinValue
                End If
                Item.Name = Parts(8)
                ' Type holds the first permission character, for example "d" for a folder or "-"
                ' for a plain file.
                Item.Type = Item.Attribute.Substring(0, 1)
                Return Item
            End Function

            ''' <summary>
            ''' The ten-character permission string from the listing, for example "drwxr-xr-x";
            ''' IsFolder and the Can functions read single positions of it.
            ''' </summary>
            Public Attribute As String

            Private Unknown As Integer

            Public User As String

            Public Group As String

            Public Size As Long

            Public DateTimeLastModified As Date

            Public Name As String

            Public Type As String


            ''' <summary>
            ''' True only for a leading "d"; an empty Attribute gives False.
            ''' </summary>
            Public Function IsFolder() As Boolean
                If String.IsNullOrEmpty(Attribute) Then Return False
                If Attribute.Substring(0, 1) <> "d" Then Return False
                Return True
            End Function
            ''' <summary>
            ''' Reads the owner's read position, the second character.
            ''' </summary>
            Public Function CanRead() As Boolean
                If String.IsNullOrEmpty(Attribute) Then Return False
                If Attribute.Substring(1, 1) <> "r" Then Return False
                Return True
            End Function
            ''' <summary>
            ''' Reads the owner's write position, the third character.
            ''' </summary>
            Public Function CanWrite() As Boolean
                If String.IsNullOrEmpty(Attribute) Then Return False
                If Attribute.Substring(2, 1) <> "w" Then Return False
                Return True
            End Function
            ''' <summary>
            ''' Reads the owner's execute position, the fourth character.
            ''' </summary>
            Public Function CanExecute() As Boolean
                If String.IsNullOrEmpty(Attribute) Then Return False
                If Attribute.Substring(3, 1) <> "x" Then Return False
                Return True
            End Function
        End Class

        Partial Public Class FtpState
            ''' <summary>
            ''' Created unsignalled. The upload and download callbacks set it when the file is
            ''' finished, and OperationComplete exposes it so that a caller can wait for one
            ''' transfer.
            ''' </summary>
            Private _Wait As ManualResetEvent
            Private _Anfrage As FtpWebRequest
            Private _FileName As String
            Private _FileInfo As File.FileInfo = Nothing
            Private _OperationException As Exception = Nothing
            Private _Status As String = ""
            Private _StatusCode As Integer = 0
            ''' <summary>
            ''' When set, progress updates are invoked through the bar's form, and Size and
            ''' ProgressStep do nothing without one.
            ''' </summary>
            Private _ProgressBar As ProgressBar
            Private _SpeedLabel As Control
            Private _ToolStripSpeedLabel As ToolStripItem
            Private _ListItem As ListViewItem

            Public Property User As String = ""
            Public Property Password As String = ""
            Public Property WasInterrupted As Boolean = False
            Private _Form As Form
            ''' <summary>
            ''' Created when a progress bar is assigned; ProgressStep invokes it on the form's
            ''' thread.
            ''' </summary>
            Private _DelegateProgressValue As ProgressDelegate

            Friend Delegate Sub SizeDelegate(ByVal Length As Long, ByVal BufferSize As Integer)
            Friend Delegate Sub ProgressDelegate()

            Private _FileSize As Long

            Private _bProgress As Boolean = False
            Private _bSpeedLabel As Boolean = False
            Private _bToolStripSpeedLabel As Boolean = False
            ''' <summary>
            ''' Stops only this transfer: the copy loops check it at every chunk and throw, like a
            ''' global stop.
            ''' </summary>
            Public AbortAction As Boolean = False
            ''' <summary>
            ''' The running byte total. DelegateProgressValue adds to it only when a progress bar is
            ''' set, and the download worker also sets it for resuming.
            ''' </summary>
            Private _TransferedBytes As Long = 0
            ''' <summary>
            ''' The chunk size from the last Size call; it is also the step that the speed estimate
            ''' counts per progress call.
            ''' </summary>
            Private _BufferSize As Integer = 1

            Private _MilliCalcSize As Long = 1000
            Private _StartTime As DateTime
            Private bBigFile As Boolean = False

            Private _PercentValue As Integer = 0
            ''' <summary>
            ''' For large files, the number of bytes per thousandth of the file.
            ''' </summary>
            Private _PercentAdd As Long = 0
            ''' <summary>
            ''' The byte total the transfer must pass before the bar is moved again.
            ''' </summary>
            Private _PercentBound As Long = 0

            ''' <summary>
            ''' Path of the partial download file. DownLoadWorkerDo sets it, and it is cleared after
            ''' a failed response.
            ''' </summary>
            Public Property TemporaryFile As String = ""
            ''' <summary>
            ''' When True, a failed download deletes its partial file; when False, the file is kept
            ''' for a later resume.
            ''' </summary>
            Public Property DeleteFileByFailure As Boolean = True

            ''' <summary>
            ''' The size of the latest chunk, handed from the transfer thread to
            ''' DelegateProgressValue on the form's thread.
            ''' </summary>
            Private _TransferBytes As Long = 0

            Public Sub New()
                _Wait = New ManualResetEvent(False)
            End Sub

            Public Property TransferedBytes As Long
                Get
                    Return _TransferedBytes
                End Get
                Set(value As Long)
                    ' Setting the total also resets _StartTime.
                    _TransferedBytes = value
                    _StartTime = Now
                End Set
            End Property

            ''' <summary>
            ''' Runs on the form's thread through Size. A ProgressBar value is an Integer, so a
            ''' length above 32767 is scaled to 1000 steps. For example, 5,000,000 bytes give
            ''' _PercentAdd = 5000, and the bar first moves after 5000 bytes. Smaller lengths are
            ''' used directly as the maximum. A BufferSize of -1 keeps the previous step and chunk
            ''' size.
            ''' </summary>
            Private Sub InitProgressBar(ByVal Length As Long, ByVal BufferSize As Integer)
                _ProgressBar.Minimum = 0
                If Length > 32767 Then
                    bBigFile = True
                    _ProgressBar.Maximum = 1000
                    _PercentAdd = Length \ 1000
                    _PercentBound = _PercentAdd
                    _PercentValue = 0
                Else
                    _ProgressBar.Maximum = CInt(Length)
                End If
                If _ProgressBar IsNot Nothing Then _ProgressBar.Visible = True
                If _bSpeedLabel Then _SpeedLabel.Visible = True
                If _bToolStripSpeedLabel Then _ToolStripSpeedLabel.Visible = True

                If BufferSize > -1 Then
                    _ProgressBar.Step = BufferSize
                    _BufferSize = BufferSize
                    _MilliCalcSize = _BufferSize * 1000
                End If
            End Sub
            ' Meldet die Länge der Übertragung an die Fortschrittsanzeige (im Thread ihrer Form).
            Public Sub Size(ByVal Length As Long, ByVal BufferSize As Integer)
                _FileSize = Length
                ' Form.Invoke waits until the form's thread has run the update, so the transfer
                ' thread pauses for each such call.
                If _bProgress Then _Form.Invoke(New SizeDelegate(AddressOf InitProgressBar), Length, BufferSize)
            End Sub

            ''' <summary>
            ''' Hands the chunk size to the form's thread. Because Invoke waits, _TransferBytes
            ''' cannot be overwritten by the next chunk before it has been added.
            ''' </summary>
            Public Sub ProgressStep(ByVal TransferedBytes As Integer)
                _TransferBytes = TransferedBytes
                If _bProgress Then _Form.Invoke(_DelegateProgressValue)
            End Sub

            ''' <summary>
            ''' Adds the latest chunk to the total and refreshes the bar and the speed text. For a
            ''' large file, the bar moves only after the total passes _PercentBound. With 5,000,000
            ''' bytes and a total of 12,288, the value becomes CInt(2.4576) = 2 and the next bound
            ''' 10,000. The Static timers belong to each state and persist between calls.
            ''' </summary>
            Private Sub DelegateProgressValue()
                Static SpeedStartTimer As Double = DateAndTime.Timer
                Static CounterSize As Long = 0L
                _TransferedBytes += _TransferBytes
                If bBigFile Then
                    If _TransferedBytes > _PercentBound Then
                        _PercentValue = CInt((_TransferedBytes / _FileSize) * 1000)
                        Try
                            _ProgressBar.Value = _PercentValue
                        Catch : End Try
                        _PercentBound = _PercentAdd * _PercentValue
                    End If
                Else
                    Try
                        ' A small file maps its byte total directly onto the bar and skips the
                        ' assignment when the value is unchanged.
                        If _ProgressBar.Value = CInt(_TransferedBytes) Then Exit Try
                        _ProgressBar.Value = CInt(_TransferedBytes)
                    Catch : End Try
                End If
                ' The speed counts one chunk size per call, not the actual bytes read, and is
                ' refreshed after more than a second. For example, 500 calls of 2048 bytes in 1.25
                ' s give 819,200 bytes per second, and 3,000,000 bytes still to go give an ETA of
                ' CLng(3.66) = 4 seconds.
                CounterSize += _BufferSize
                Dim TempTimer As Double = DateAndTime.Timer
                If TempTimer - SpeedStartTimer > 1 Then

                    ' Only one text is refreshed: the control label when set, otherwise the tool
                    ' strip label.
                    If _bSpeedLabel Then
                        Try
                            Dim NettoTimer As Double = TempTimer - SpeedStartTimer
                            If NettoTimer > 0 Then
                                Dim LocalPerSecond As Double = CounterSize / NettoTimer
                                Dim ETA As Long = -1
                                If LocalPerSecond > 0 Then
                                    ETA = CLng((_FileSize - _TransferedBytes) / LocalPerSecond)
                                End If
                                _SpeedLabel.Text = FormatBytes(_TransferedBytes) & ")" & FormatBytes(CLng(LocalPerSecond)) & " [" & SecondsToFormatString(ETA) & "]"
                            End If
                        Catch : End Try
                        SpeedStartTimer = TempTimer
                        CounterSize = 0
                    ElseIf _bToolStripSpeedLabel Then
                        Try
                            Dim NettoTimer As Double = TempTimer - SpeedStartTimer
                            If NettoTimer > 0 Then
                                Dim LocalPerSecond As Double = CounterSize / NettoTimer
                                Dim ETA As Long = -1
                                If LocalPerSecond > 0 Then
                                    ETA = CLng((_FileSize - _TransferedBytes) / LocalPerSecond)
                                End If
                                ' Layout of the strip is suspended during the text change, and
                                ' Update forces an immediate repaint so that the text shows while
                                ' the transfer is running.
                                With _ToolStripSpeedLabel.GetCurrentParent
                                    Try
                                        .SuspendLayout()
                                        _ToolStripSpeedLabel.Text = FormatBytes(_TransferedBytes) & ")" & FormatBytes(CLng(LocalPerSecond)) & " [" & SecondsToFormatString(ETA) & "]"
                                    Finally
                                        .Update()
                                        .ResumeLayout()
                                    End Try
                                End With
                            End If
                        Catch : End Try
                        SpeedStartTimer = TempTimer
                        CounterSize = 0
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Turns seconds into a short duration text with German unit letters. For example,
            ''' 90000 gives "1T 1Std. ", 3700 gives "1Std. 1Min ", 125 gives "2Min. 5Sek ", and a
            ''' negative ETA gives no text. Exactly 3600 fails the "&gt; 3600" test and is shown in
            ''' minutes.
            ''' </summary>
            Private Function SecondsToFormatString(ByVal Seconds As Long) As String
                Select Case Seconds
                    Case Is < 0
                        Return ""
                    Case Is > 86400
                        Return CInt(Seconds \ 86400).ToString & "T " & CInt((Seconds Mod 86400) \ 3600).ToString & "Std. "
                    Case Is > 3600
                        Return CInt(Seconds \ 3600).ToString & "Std. " & CInt((Seconds Mod 3600) \ 60).ToString & "Min "
                    Case Is > 60
                        Return CInt(Seconds \ 60).ToString & "Min. " & CInt(Seconds Mod 60).ToString & "Sek "
                    Case Else
                        Return Seconds.ToString & "Sek "
                End Select
            End Function
            ''' <summary>
            ''' Divides by 1024 for each unit step, up to GB. For example, 1536 bytes become 1.5
            ''' with the unit " KB". The format string is built from Decimals.
            ''' </summary>
            Private Function FormatBytes(ByRef Size As Long, Optional ByVal Decimals As Integer = 2) As String
                Dim letter As String = "Byte"
                Dim DSize As Double = Size
                Select Case DSize
                    Case Is >= 1024
                        DSize = DSize / 1024
                        letter = " KB"
                        Select Case DSize
                            Case Is >= 1024
                                DSize = DSize / 1024
                                letter = " MB"
                                Select Case DSize
                                    Case Is >= 1024
                                        DSize = DSize / 1024
                                        letter = " GB"
                                End Select
                        End Select
                End Select
                Return DSize.ToString("0." + Decimals.ToString) & letter
            End Function

            Public Property StatusDescription As String
                Get
                    Return _Status
                End Get
                Set(value As String)
                    _Status = value
                End Set
            End Property

            Public Property StatusCode As Integer
                Get
                    Return _StatusCode
                End Get
                Set(value As Integer)
                    _StatusCode = value
                End Set
            End Property

            ''' <summary>
            ''' FindForm must find a form when the bar is assigned, because Size and ProgressStep
            ''' invoke through that form. Assigning Nothing turns all progress updates off.
            ''' </summary>
            Public Property ProgressBar As ProgressBar
                Get
                    Return _ProgressBar
                End Get
                Set(value As ProgressBar)
                    If value IsNot Nothing Then
                        _ProgressBar = value
                        _Form = _ProgressBar.FindForm
                        _DelegateProgressValue = New ProgressDelegate(AddressOf DelegateProgressValue)
                        _bProgress = True
                    Else
                        _bProgress = False
                        _ProgressBar = Nothing
                        _Form = Nothing
                        _DelegateProgressValue = Nothing
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Assigning Nothing only turns off updates of this label; the earlier control stays
            ''' referenced.
            ''' </summary>
            Public Property SpeedLabel As Control
                Get
                    Return _SpeedLabel
                End Get
                Set(value As Control)
                    If value Is Nothing Then
                        _bSpeedLabel = False
                    Else
                        _bSpeedLabel = True
                        _SpeedLabel = value
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Assigning Nothing only turns off updates of this item; the earlier item stays
            ''' referenced.
            ''' </summary>
            Public Property ToolStripSpeedLabel As ToolStripItem
                Get
                    Return _ToolStripSpeedLabel
                End Get
                Set(value As ToolStripItem)
                    If value Is Nothing Then
                        _bToolStripSpeedLabel = False
                    Else
                        _bToolStripSpeedLabel = True
                        _ToolStripSpeedLabel = value
                    End If
                End Set
            End Property
            Public Property ListItem As ListViewItem
                Get
                    Return _ListItem
                End Get
                Set(value As ListViewItem)
                    _ListItem = value
                End Set
            End Property

            Public Property FileName As String
                Get
                    Return _FileName
                End Get
                Set(value As String)
                    _FileName = value
                End Set
            End Property

            ''' <summary>
            ''' Setting FileInfo also sets FileName from its FullName, so both describe the same
            ''' file.
            ''' </summary>
            Public Property FileInfo As File.FileInfo
                Get
                    Return _FileInfo
                End Get
                Set(value As File.FileInfo)
                    _FileInfo = value
                    _FileName = value.FullName
                End Set
            End Property

            Public Property OperationException As Exception
                Get
                    Return _OperationException
                End Get
                Set(value As Exception)
                    _OperationException = value
                End Set
            End Property

            Public Property FileSize As Long
                Get
                    Return _FileSize
                End Get
                Set(value As Long)
                    _FileSize = value
                End Set
            End Property

            ''' <summary>
            ''' Set by the transfer callbacks when the file is finished or has failed, and never
            ''' reset by this class.
            ''' </summary>
            Public ReadOnly Property OperationComplete As ManualResetEvent
                Get
                    Return _Wait
                End Get
            End Property

            ''' <summary>
            ''' Replaced by the download worker when it rebuilds a request for a resume or a 426
            ''' retry.
            ''' </summary>
            Public Property Request As FtpWebRequest
                Get
                    Return _Anfrage
                End Get
                Set(value As FtpWebRequest)
                    _Anfrage = value
                End Set
            End Property
        End Class
#End Region

#Region "Parser"
        ''' <summary>
        ''' Holds a list of server paths with their types, together with profile data, and converts
        ''' it to and from INI text. Serialize writes a HEADER section with Version, Creator,
        ''' Profilename and Server, and an FTP section with one key per item. The string constructor
        ''' reads the same layout back, using header values only for version "0". Ready reports that
        ''' a constructor has run.
        ''' </summary>
        Public Class FTPData
            Private _Items As New List(Of FTPItem)
            Private _Server As String
            Private _ProfileName As String
            Private _Creator As String
            Private _Destination As String = ""
            Public Sub New()
                ' An empty profile is ready at once.
                _INIT = True
            End Sub
            ''' <summary>
            ''' Parses INI text; items are read only when a HEADER section exists, and header fields
            ''' only for version "0". Ready becomes True even when nothing was found.
            ''' </summary>
            Public Sub New(ByVal str As String)
                Dim ini As New INI.File(AppFunctions.INIKey)
                ini.LoadFromMemory(str)
                If ini.SectionExists("HEADER") Then
                    With ini.Item("HEADER", True)
                        Select Case CType(.Key("Version"), INI.Key).Value
                            Case "0"
                                _Creator = .KeyExt("Creator", "")
                                _ProfileName = .KeyExt("Profilename", "")
                                _Server = .KeyExt("Server", "")
                        End Select
                    End With
                    If ini.SectionExists("FTP") Then
                        Dim sec As INI.Section = ini.Item("FTP", True)
                        Dim data() As INI.Key = sec.Keys
                        ' The key name selects the type: "DIR" adds a folder, "FILE" adds a file,
                        ' and any other key is skipped.
                        For Each monitor As INI.Key In data
                            Select Case monitor.Name
                                Case "DIR"
                                    Add(monitor.Value, FTPFileSystemType.Folder)
                                Case "FILE"
                                    Add(monitor.Value, FTPFileSystemType.File)
                            End Select
                        Next
                        sec = Nothing
                    End If
                End If
                _INIT = True
            End Sub

            Private _INIT As Boolean = False
            Public ReadOnly Property Ready As Boolean
                Get
                    Return _INIT
                End Get
            End Property

            Public Property Profil As String
                Get
                    Return _ProfileName
                End Get
                Set(value As String)
                    _ProfileName = value
                End Set
            End Property
            Public Property Server As String
                Get
                    Return _Server
                End Get
                Set(value As String)
                    _Server = value
                End Set
            End Property
            Public Property Creator As String
                Get
                    Return _Creator
                End Get
                Set(value As String)
                    _Creator = value
                End Set
            End Property

            Public Sub AddRange(ByVal Items() As FTPItem)
                _Items.AddRange(Items)
            End Sub

            Public Sub AddRange(ByVal Items As List(Of FTPItem))
                _Items.AddRange(Items)
            End Sub

            Public Sub Add(ByVal Item As FTPItem)
                _Items.Add(Item)
            End Sub
            Public Sub Add(ByVal Path As String, ByVal Type As FTPFileSystemType)
                _Items.Add(New FTPItem(Path, Type))
            End Sub

            Default Public ReadOnly Property Item(ByVal Index As Integer) As FTPItem
                Get
                    Return _Items.Item(Index)
                End Get
            End Property

            Public ReadOnly Property Count As Integer
                Get
                    Return _Items.Count
                End Get
            End Property

            ''' <summary>
            ''' Equals Count - 1, so it is -1 for an empty list.
            ''' </summary>
            Public ReadOnly Property GetUpperBound As Integer
                Get
                    Return _Items.Count - 1
                End Get
            End Property

            Public Sub Clear()
                _Items.Clear()
            End Sub

            ''' <summary>
            ''' Writes the header and one key per item, named after the item's type and holding its
            ''' path. An empty Creator is replaced by the assembly name of the application.
            ''' </summary>
            Public Function Serialize() As String
                Dim ini As New INI.File(AppFunctions.INIKey)
                Try
                    ini.INIType = Global.INI.Typ.FixFoto
                    ini.SectionAdd("HEADER", True)
                    ini.SectionAdd("FTP", True)

                    With ini.Item("HEADER", True)
                        .Key("Version") = "0"
                        If String.IsNullOrEmpty(_Creator) Then
                            .Key("Creator") = My.Application.Info.AssemblyName
                        Else
                            .Key("Creator") = _Creator
                        End If
                        .Key("Profilename") = _ProfileName
                        .Key("Server") = _Server
                    End With

                    With ini.Item("FTP", True)
                        For Each item As FTPItem In _Items
                            .KeyAdd(item.Type.ToString, item.FullPath, "")
                        Next
                    End With

                    Return ini.SaveToMemory
                Finally
                    ini = Nothing
                End Try
            End Function

            ''' <summary>
            ''' The requested type selects the result: String gives the paths joined with an empty
            ''' prefix, String() gives the paths, FTPFileSystemType() gives the types, and any other
            ''' type, including Nothing, gives the FTPItem array.
            ''' </summary>
            Public Function ToArray(Optional ByVal AType As Type = Nothing) As Object
                If AType Is GetType(String) Then
                    Return Me.ToString("")
                ElseIf AType Is GetType(String()) Then
                    Dim sl As New List(Of String)
                    For Each item As FTPItem In _Items
                        sl.Add(item.FullPath)
                    Next
                    Try
                        Return sl.ToArray
                    Finally
                        sl.Clear()
                        sl = Nothing
                    End Try
                ElseIf AType Is GetType(FTPFileSystemType()) Then
                    Dim sl As New List(Of FTPFileSystemType)
                    For Each item As FTPItem In _Items
                        sl.Add(item.Type)
                    Next
                    Try
                        Return sl.ToArray
                    Finally
                        sl.Clear()
                        sl = Nothing
                    End Try
                Else
                    Return _Items.ToArray
                End If
            End Function

            ''' <summary>
            ''' Puts Prefix before every path and then removes the leading copy. For example, Prefix
            ''' ";" with items "a" and "b" gives ";a;b" and then "a;b". An empty list returns an
            ''' empty text.
            ''' </summary>
            Public Overloads Function ToString(ByVal Prefix As String) As String
                Dim sb As New Text.StringBuilder
                For Each fti As FTPItem In _Items
                    sb.Append(Prefix & fti.FullPath)
                Next
                If sb.Length < Prefix.Length Then Return sb.ToString
                Return sb.ToString.Substring(Prefix.Length)
            End Function

            Public ReadOnly Property Version As Integer
                Get
                    Return _Version
                End Get
            End Property

            Private _Version As Integer = 1
        End Class

        ''' <summary>
        ''' One path on the server together with its type; FilesDownLoadInit reads both to decide
        ''' between downloading a file and mirroring a folder.
        ''' </summary>
        Public Class FTPItem
            Public Type As FTPFileSystemType
            Public FullPath As String

            Public Sub New()
                ' A default item has the type Nothing, which FilesDownLoadInit neither downloads
                ' nor mirrors.
                Type = FTPFileSystemType.Nothing
                FullPath = ""
            End Sub
            Public Sub New(ByVal Path As String, ByVal AdType As FTPFileSystemType)
                FullPath = Path
                Type = AdType
            End Sub
        End Class

        ''' <summary>
        ''' The member Nothing marks items that are neither a file nor a folder.
        ''' </summary>
        Public Enum FTPFileSystemType
            [Nothing]
            File
            [Folder]
        End Enum

        ''' <summary>
        ''' Codes passed to [Error].Raise by the constructor and the transfer code.
        ''' </summary>
        Public Enum ErrCode
            NotValidUriSheme = 1
            DirectoryCreateFailed = 2
            FileUpLoadAbort = 3
            FileDownLoadAbort = 4
        End Enum

#End Region

        ''' <summary>
        ''' The order of these members must match the order of the texts in GetLocalResources. Their
        ''' values index _Resources, and their names are the keys in a resource section.
        ''' </summary>
        Public Enum ResourceIndex
            LocalDirExistFile
            AskOverwriteFile
            Server
            Local
            Size
            ModificationDate
            FileDownloadFromServer
            ServerDirExistFile
            FileUploadToServer
        End Enum

    End Class
End Namespace
