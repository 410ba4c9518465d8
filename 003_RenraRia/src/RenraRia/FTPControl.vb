' Collects preview information for files on an FTP server and defines helper types for the FTP
' user control: a Uri matcher for loaders, the preview loader, an exception with error codes, an
' index of resource entries and delegate signatures. The loader opens a buffered FTP read stream,
' picks a picture reader by file extension, and fills Image and Infos with a thumbnail and
' label/value pairs such as the display name, dimensions and Exif exposure data. It then releases
' the stream and raises InfoReady; only a failure to open the stream raises InfoError instead.
' Disposing the loader aborts its thread if still alive and frees the image and the info list.
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Threading
Imports My.Resources
Imports RenraRia
Imports RenraRia.ExifTool
Imports RenraRia.FTP
Imports RenraRia.FTPRoutinen
Imports RenraRia.Picture
Imports RenraRia.Types
Imports RenraRia.Visual
Imports RenraRia.Windows.CtxMenu
Imports RenraRia.Windows.FS
Imports Controls = RenraRia.Localization.Localization.Controls

Partial Public Class FTPControl
    Inherits UserControl

    ''' <summary>
    ''' Holds one Uri so that PicInfoFindByUri has the shape of a Predicate(Of PreviewInfoLoader),
    ''' matching a loader whose Uri compares equal through Uri.Equals.
    ''' </summary>
    Private Class ClassFTPFindUri
        Private _Uri As Uri

        Public Sub New(findUri As Uri)
            _Uri = findUri
        End Sub

        Public Function PicInfoFindByUri(info As PreviewInfoLoader) As Boolean
            Return info.Uri.Equals(_Uri)
        End Function
    End Class

    Partial Private Class PreviewInfoLoader
        Implements IDisposable

        ''' <summary>
        ''' Results go into Infos and Image; the Finally block below raises InfoReady after success,
        ''' after an unsupported extension and after a caught exception alike, so listeners get
        ''' exactly one InfoReady unless the stream cannot be opened at all.
        ''' </summary>
        Private Sub LoadInfos()
            Try
                _Stream = New FTPBufferedReadFileStream(_Uri, _Credentials, _UseSSL)
            Catch
                ' At this point _FileName has not yet been set from _Uri by this method, so the
                ' event carries whatever value the field already held.
                RaiseEvent InfoError(Me, _FileName)
                Exit Sub
            End Try

            Dim pic As RenraRia.Picture.Picture = Nothing
            Try
                Dim extension As String
                With _Uri
                    ' _FileName keeps the raw last segment of the absolute Uri and is what the
                    ' readers and events receive; the local fileName below is the decoded form
                    ' used only for display. The extension is lowercased before matching.
                    _FileName = IO.Path.GetFileName(.AbsoluteUri)
                    extension = IO.Path.GetExtension(.AbsoluteUri).ToLower
                End With
                Dim fileName As String = _FileName
                ' The name is split at '%'; in every part after the first, the first two
                ' characters are appended to a decoded prefix, turned into a number by CInt and
                ' into one character by Chr, and the rest of the part is kept. A part shorter than
                ' two characters makes Substring throw, which the outer Catch turns into an info
                ' entry.
                If fileName.Contains(Decoder.d("$")) Then
                    Dim parts As String() = fileName.Split("%"c)
                    For i As Integer = 1 To parts.GetUpperBound(0)
                        parts(i) = String.Concat(Chr(CInt(String.Concat(Decoder.d("$ŉ"), parts(i).Substring(0, 2)))), parts(i).Substring(2))
                    Next
                    fileName = String.Join(Decoder.d(""), parts)
                End If
                ' Reinterpreting the default code page bytes as UTF-8 merges characters that the
                ' previous step produced one byte at a time back into multi-byte characters.
                If fileName.Contains(Decoder.d("Â")) Then _
                    fileName = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(fileName))
                Infos.Add(New Tuple(Of String, String)(Decoder.d("Kťɮͧл"), fileName))

                ' Five extensions select a FastJPEG or FastTIFF reader wrapped in Picture, two
                ' more are decoded directly as images, and any other extension leaves only the
                ' name entry before exiting.
                Select Case extension
                    Case Decoder.d("*ũɲͦ")
                        Dim jpeg As New FastJPEG(_Stream, _FileName)
                        pic = New RenraRia.Picture.Picture(jpeg, RenraRia.Picture.Type.FASTJPEG)
                    Case Decoder.d("*ũɲͲ")
                        Dim jpeg As New FastJPEG(_Stream, _FileName)
                        pic = New RenraRia.Picture.Picture(jpeg, RenraRia.Picture.Type.FASTJPS)
                    Case Decoder.d("*Ůɲͮ")
                        Dim jpeg As New FastJPEG(_Stream, _FileName)
                        pic = New RenraRia.Picture.Picture(jpeg, RenraRia.Picture.Type.FASTMPO)
                    Case Decoder.d("*Űɱͨ")
                        Dim jpeg As New FastJPEG(_Stream, _FileName)
                        pic = New RenraRia.Picture.Picture(jpeg, RenraRia.Picture.Type.FASTSSI)
                    Case Decoder.d("+Űɪͤѧ")
                        Dim tiff As New FastTIFF(_Stream, _FileName, Decoder.d("PŪɤͧ"))
                        pic = New RenraRia.Picture.Picture(tiff, RenraRia.Picture.Type.FASTTIFF)

                    ' Non-metadata, but supported file extentions:
                    Case Decoder.d("*Ťɫͧ"), Decoder.d("*ųɬͦ")
                        ' This branch adds width and height joined by a decoded separator, then
                        ' closes the stream itself and sets it to Nothing so the Finally block
                        ' finds nothing left to dispose.
                        Image = Drawing.Image.FromStream(_Stream)
                        Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(Image.Width, Decoder.d("y"), Image.Height)))
                        Try
                            _Stream.Close()
                            _Stream.Dispose()
                        Catch
                            ' do ignore
                        Finally
                            _Stream = Nothing
                        End Try
                        Exit Sub
                    Case Else
                        Exit Sub
                End Select
                ' Prefers the reader's thumbnail; only when there is none and the file is under
                ' 150000 bytes is the stream rewound, since the reader has moved its position, and
                ' the whole file decoded into a Bitmap.
                If pic IsNot Nothing AndAlso pic.ImageType > 0 Then
                    Image = pic.Thumbnail
                    If Image Is Nothing AndAlso _Stream.Length < 150000 Then
                        _Stream.Position = 0
                        Image = New Bitmap(_Stream)
                    End If
                End If
                ' Every path reaching here has built pic, because the branches that do not build
                ' one exit earlier.
                Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(pic.Width, Decoder.d("y"), pic.Height)))
                If pic.HasExif(False) Then
                    With pic.FastExifObject.Page(0)
                        If .TagExists(ExifTag.ExifIFDPointer) Then
                            With .Value(ExifTag.ExifIFDPointer, True, -1)(0)
                                Dim tagValue As Object = .Value(ExifTag.ISOSpeedRatings)
                                If tagValue IsNot Nothing Then _
                                    Infos.Add(New Tuple(Of String, String)(Decoder.d("MŐɍ̻"), FormatTagValue(tagValue)))
                                tagValue = .Value(ExifTag.FNumber)
                                If tagValue IsNot Nothing Then _
                                    Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(Decoder.d("dĮ"), FormatTagValue(Math.Round(DirectCast(tagValue, Bruch).ToDouble, 1)))))
                                tagValue = .Value(ExifTag.FocalLength)
                                If tagValue IsNot Nothing Then _
                                    Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(FormatTagValue(Math.Round(DirectCast(tagValue, Bruch).ToDouble, 2)), Decoder.d("#ůɬ"))))
                                tagValue = .Value(ExifTag.FocalLengthIn35mmFilm)
                                If tagValue IsNot Nothing Then _
                                    Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(FormatTagValue(tagValue), Decoder.d("#ůɬ"))))
                                tagValue = .Value(ExifTag.ExposureTime)
                                If tagValue IsNot Nothing Then _
                                    Infos.Add(New Tuple(Of String, String)(Decoder.d(""), String.Concat(FormatTagValue(tagValue), Decoder.d("""Ų"))))
                            End With
                        End If
                    End With
                End If
            Catch ex As Exception
                ' The exception message becomes an info entry, so such errors reach listeners
                ' through InfoReady rather than InfoError.
                Infos.Add(New Tuple(Of String, String)(Decoder.d(""), ex.Message))
            Finally
                ' Cleanup and InfoReady run inside a critical region, which tells the host that an
                ' abort or failure here may affect more than this thread. When a picture was
                ' built, it is disposed instead of the stream; both fields are cleared even if
                ' disposing throws.
                Thread.BeginCriticalRegion()
                Try
                    If pic IsNot Nothing Then
                        pic.Dispose()
                    ElseIf _Stream IsNot Nothing Then
                        _Stream.Dispose()
                    End If
                Catch
                    ' do ignore
                Finally
                    pic = Nothing
                    _Stream = Nothing
                End Try
                RaiseEvent InfoReady(Me, _FileName)
                Thread.EndCriticalRegion()
            End Try
        End Sub

        ''' <summary>
        ''' Nothing maps to a decoded constant; each Bruch uses ToString(True); arrays format every
        ''' element the same way and join them with a decoded separator; any other value is
        ''' converted to String implicitly.
        ''' </summary>
        Private Function FormatTagValue(value As Object) As String
            If value Is Nothing Then
                Return Decoder.d("")
            ElseIf TypeOf value Is Array Then
                Dim items As Array = value
                ' For an empty array GetUpperBound returns -1, so texts has no elements, the loop
                ' is skipped and the join yields an empty string.
                Dim texts(items.GetUpperBound(0)) As String
                For i As Integer = 0 To items.GetUpperBound(0)
                    Dim item As Object = items.GetValue(i)
                    If item Is Nothing Then
                        texts(i) = Decoder.d("")
                    ElseIf TypeOf item Is Bruch Then
                        texts(i) = DirectCast(item, Bruch).ToString(True)
                    Else
                        texts(i) = item
                    End If
                Next
                Return String.Join(Decoder.d("-"), texts)
            ElseIf TypeOf value Is Bruch Then
                Return DirectCast(value, Bruch).ToString(True)
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' A second call returns at once. Only a call with disposing True does any work and sets
        ''' _IsDisposed, so a call with False leaves the loader marked as not disposed. After
        ''' disposal Infos is Nothing, so any later use of it throws.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If _IsDisposed Then Exit Sub

            ' If disposing = True, dispose all managed resources.
            If disposing Then
                Try
                    ' Any exception from checking or aborting the thread is swallowed, including
                    ' the case where _Thread is Nothing, and the field is cleared either way.
                    If _Thread.IsAlive Then
                        _Thread.Abort()
                    End If
                Catch
                    ' do ignore
                Finally
                    _Thread = Nothing
                End Try
                Try
                    If Image IsNot Nothing Then _
                        Image.Dispose()
                Catch
                    ' do ignore
                Finally
                    Image = Nothing
                End Try
                Infos.Clear()
                Infos = Nothing
                _IsDisposed = True
            End If
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Call the protected Dispose(disposing As Boolean) routine.
            Dispose(True)

            ' Finalization is suppressed because Dispose(True) has already released the managed
            ' state.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Both events pass _FileName as Message rather than an error text.
        ''' </summary>
        Public Delegate Sub InfoErrorEventHandler(sender As PreviewInfoLoader, Message As String)
        Public Delegate Sub InfoReadyEventHandler(sender As PreviewInfoLoader, Message As String)

    End Class


    ''' <summary>
    ''' ErrCode records which constructor built the exception: constructors without a code give
    ''' UnKnown, the inner-exception constructor gives InnerException, deserialization gives
    ''' SerializationInfo, and the others keep the code passed in. Deserialization does not restore
    ''' a previously stored code.
    ''' </summary>
    Public Class FTPControlException
        Inherits Exception

        Public Enum FTPErrorCode
            SerializationInfo = -3
            InnerException = -2
            UnKnown = -1
            [Nothing] = 0
            ''' <summary>
            ''' Members after this one continue the numbering, so eMailAddressNotValid is 2 and
            ''' INIPropertyClassNotValid is 3.
            ''' </summary>
            SourceControlException = 1
            eMailAddressNotValid
            INIPropertyClassNotValid
        End Enum

        Private _Code As FTPErrorCode

        Public Sub New()
            MyBase.New()
            _Code = FTPErrorCode.UnKnown
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
            _Code = FTPErrorCode.UnKnown
        End Sub

        Public Sub New(ByVal message As String, exCode As FTPErrorCode)
            MyBase.New(message)
            _Code = exCode
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
            _Code = FTPErrorCode.InnerException
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception, exCode As FTPErrorCode)
            MyBase.New(message, inner)
            _Code = exCode
        End Sub

        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            _Code = FTPErrorCode.SerializationInfo
        End Sub

        Public ReadOnly Property ErrCode As FTPErrorCode
            Get
                Return _Code
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so inserting or reordering a member shifts
    ''' the value of every member after it.
    ''' </summary>
    Public Enum ResourceIndex
        StateNotConnected
        StateUpdateDirList
        StateDrawState
        StateReadDirectory
        StateErrorReadDirectory
        StateDirectory
        StateFile
        StateReady
        MsgBoxReadFTPDirsTitle
        MsgBoxReadFTPDirTitle
        MessageEMailInvalid
        MessageConnectionFailed
        MessageServerExpectedSSL
        MessageServerExpectedNoSSL
        MsgBoxFTPCheckDirectoryTitle
        MsgBoxAskFilesDeleteFromServer
        MsgBoxStateFilesDeleted
        MsgBoxDeleteDirTitle
        MsgBoxAskDirectoryDeleteFromServer
        MsgBoxDirectoryDeleted
        MsgBoxErrorDeleteDirectoryFailed
        MsgBoxMustBeUniqueProfileName
        MsgBoxProfileNameInvalidChars
        MsgBoxServerUserAndPasswordCouldNotEmpty
        MsgBoxProfilNameAlreadyExists
        MsgBoxAskDeleteProfile
        BtnConnectText
        BtnConnectToolTipText
        BtnDisConnectText
        BtnDisConnectToolTipText
        MsgBoxAskToSaveDownloadJobs
        MsgBoxFTPCloseTitle
        StateMoveTo
        MsgBoxErrorMoveFileNotFound
        MsgBoxErrorMoveDirectoryNotFound
        MsgBoxAskMoveCountinue
        MsgBoxSource
        MsgBoxDestination
        MsgBoxJobIsCanceled
        FolderBrowserDescriptionSave
        MsgBoxRenameTitle
        txtNewFolder
        txtNewFTPFolder
        MsgBoxAskSaveJobState
        MsgBoxAskSaveJobStateHelp
        txtUploadDestination
        txtUpload
        txtFTPOffline
        ToolTipBrokenJobs
        ToolTipBrokenJob
        MsgBoxCopyOfPathFailedTitle
        MsgBoxCopyOfPathFailed
        [Continue]
    End Enum

    ''' <summary>
    ''' Delegate types used by the control; each fixes only the parameter list and return type of a
    ''' callback, such as LoadPreviewInfoToGuiCallback taking a single Integer index.
    ''' </summary>
    Public Delegate Sub DelegateSubBoolean(Value As Boolean)

    Public Delegate Sub RefreshFileSystemEventHandler()

    Private Delegate Sub DelegateSubString(Text As String)
    Private Delegate Sub iw()
    Private Delegate Sub DirectoryListShowCallback(Files As List(Of FTPListItem), ParentNode As TreeNode, Path As String)
    Private Delegate Function iy(Files() As String) As Boolean
    Private Delegate Function DelegateFunctionTreeNode() As TreeNode
    Private Delegate Function DelegateFunctionIntegerTreeNode(Index As Integer) As TreeNode
    Private Delegate Sub DelegateSubListViewItem(Item As ListViewItem, pbr As ProgressBar, lbl As Label)
    Private Delegate Sub FileDirectoryCreationCallback(State As FtpState)
    Private Delegate Sub jd()
    Private Delegate Sub je(p0 As Boolean)
    Private Delegate Function GetListViewItemCallback() As ListViewItem
    Private Delegate Function GetTreeViewItemCallback() As TreeNode
    Private Delegate Sub LoadPreviewInfoToGuiCallback(Index As Integer)
End Class
