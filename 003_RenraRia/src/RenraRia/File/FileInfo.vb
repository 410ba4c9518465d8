' Represents a file that may sit on the local disk or behind another connection. It keeps cached
' metadata (length, times, attributes, display name) and hands stream work to a StreamHelper and
' directory-level work to its DirectoryInfo. Identity is the full name: a hash of it is cached in
' _HashCode, and Equals and GetHashCode rely on that cache, so the rename and move paths recompute
' it whenever they change _FullName. MoveTo and CopyTo try up to three routes in order: the
' directory's own operation when both files share one StreamHelper, System.IO when both are local,
' then a stream copy. The shared Create factories return an IOFileInfo for rooted paths and
' otherwise ask each registered connection type handler in turn.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.File

    <Diagnostics.DebuggerDisplay("FileInfo({_AccessType}): {FullName}")>
    Public Class FileInfo
        Inherits FileSystemInfo

        ''' <summary>
        ''' -1 means the size is not known. The constructor fills it from disk only for local files,
        ''' and it is passed on to the StreamHelper as the expected length when a stream is opened.
        ''' </summary>
        Public Overridable Property Length() As Long = -1
        Public ContentType As String
        Public StreamHelper As StreamHelper
        Protected _Directory As DirectoryInfo = Nothing
        ''' <summary>
        ''' Cached hash of _FullName, or of the empty string when the name is Nothing. Equals checks
        ''' it before comparing names, so it must be recomputed whenever _FullName changes.
        ''' </summary>
        Protected _HashCode As Integer

        ''' <summary>
        ''' A generic string used to identify something being dropped for drag and drop operations
        ''' </summary>
        Public Shared ReadOnly DropType As String = "FileInfo_Collection_Type_red12e177-d81c-4B13-B380-39B46CF1e0dd"

        ''' <summary>
        ''' Leaves FullName unset but gives the same hash the public constructor gives for a Nothing
        ''' name, so Equals and GetHashCode stay consistent.
        ''' </summary>
        Protected Sub New()
            _HashCode = String.Empty.GetHashCode
        End Sub

        Public Sub New(ByVal FullName As String, Optional ByVal DisplayName As String = Nothing,
                       Optional ByVal fileAccess As AccessType = AccessType.Local,
                       Optional ByVal dir As DirectoryInfo = Nothing, Optional StreamHelper As StreamHelper = Nothing)
            _FullName = FullName
            If _FullName IsNot Nothing Then
                _HashCode = _FullName.GetHashCode
            Else
                _HashCode = String.Empty.GetHashCode
            End If
            ' In VB, comparing with = Nothing is also true for an empty string, so "" falls back
            ' to the file-name part as well; for example "C:\data\a.txt" gives "a.txt".
            _DisplayName = If(DisplayName = Nothing, System.IO.Path.GetFileName(FullName), DisplayName)
            _AccessType = fileAccess
            Me.StreamHelper = StreamHelper
            Directory = dir

            ' Only local files read metadata at construction. Any exception stops the copying
            ' where it happens, leaving the remaining fields (Length included, so possibly -1) at
            ' their earlier values.
            If _AccessType = AccessType.Local Then
                Dim t As IO.FileInfo
                Try
                    t = New IO.FileInfo(FullName)
                    CreationTime = t.CreationTime
                    LastWriteTime = t.LastWriteTime
                    Attributes = t.Attributes
                    Length = t.Length
                Catch ex As Exception
                End Try
            End If
        End Sub

        Public Overridable Property IsReadOnly() As Boolean
            Get
                ' Bit test on the cached attribute flags.
                Return (Attributes And FileAttributes.ReadOnly) <> 0
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Attributes = Attributes Or FileAttributes.ReadOnly
                Else
                    ' Clears only the read-only bit and keeps every other flag.
                    Attributes = Attributes And Not FileAttributes.ReadOnly
                End If
            End Set
        End Property

        Public ReadOnly Property IsOffline() As Boolean
            Get
                Return (Attributes And FileAttributes.Offline) <> 0
            End Get
        End Property

        ''' <summary>
        ''' Gets the full path of the parent directory of the file.
        ''' </summary>
        Public Overridable ReadOnly Property DirectoryName() As String
            Get
                ' An attached directory object takes precedence over parsing the path.
                If Directory IsNot Nothing Then
                    Return Directory.FullName
                End If
                If FullName Is Nothing Then
                    Return Nothing
                End If
                ' Trailing separators are trimmed first and both '/' and '\' count.
                ' "/srv/x/file.txt" gives "/srv/x", "a/b/" gives "a", and a name with no separator
                ' gives Nothing.
                Dim separatorIndex As Integer = FullName.TrimEnd({"/"c, "\"c}).LastIndexOfAny({"/"c, "\"c})
                If separatorIndex = -1 Then
                    Return Nothing
                End If
                Return FullName.Substring(0, separatorIndex)
            End Get
        End Property

        Public Overridable Property Directory() As DirectoryInfo
            Get
                Return _Directory
            End Get
            Set(ByVal value As DirectoryInfo)
                _Directory = value
            End Set
        End Property

        Public Overridable ReadOnly Property Extension() As String
            Get
                If FullName IsNot Nothing Then
                    Return System.IO.Path.GetExtension(FullName)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Without a StreamHelper this returns Nothing and leaves FileLength untouched. Otherwise
        ''' FileLength receives the cached Length, which may be -1.
        ''' </summary>
        Public Overridable Function OpenRead(Optional ByRef FileLength As Long = -1) As Stream
            If StreamHelper Is Nothing Then
                Return Nothing
            End If
            FileLength = Length
            Return StreamHelper.ReadStream(FullName, Length)
        End Function

        Public Overridable Function OpenWrite() As Stream
            If StreamHelper IsNot Nothing Then
                Return StreamHelper.WriteStream(FullName)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Each Open overload checks the helper's capabilities in order and returns Nothing at the
        ''' first unsupported one. FileLength is set before those checks, so the caller gets the
        ''' length even when no stream comes back.
        ''' </summary>
        Public Overridable Overloads Function Open(ByVal mode As FileMode,
                                                   Optional ByRef FileLength As Long = -1) As Stream
            If StreamHelper Is Nothing Then
                Return Nothing
            End If
            FileLength = Length
            If Not StreamHelper.SupportsOpen() Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileMode(mode) Then
                Return Nothing
            End If
            Return StreamHelper.Open(FullName, mode, Length)
        End Function

        ''' <summary>
        ''' Same as the mode-only overload, with an extra check that the helper supports the
        ''' requested access.
        ''' </summary>
        Public Overridable Overloads Function Open(ByVal mode As System.IO.FileMode, ByVal access As System.IO.FileAccess,
                                                   Optional ByRef FileLength As Long = -1) As Stream
            If StreamHelper Is Nothing Then
                Return Nothing
            End If
            FileLength = Length
            If Not StreamHelper.SupportsOpen() Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileMode(mode) Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileAccess(access) Then
                Return Nothing
            End If
            Return StreamHelper.Open(FullName, mode, access, Length)
        End Function

        ''' <summary>
        ''' Adds a third capability check for the share mode before opening.
        ''' </summary>
        Public Overridable Overloads Function Open(ByVal mode As FileMode, ByVal access As FileAccess,
                                                   ByVal share As FileShare,
                                                   Optional ByRef FileLength As Long = -1) As Stream
            If StreamHelper Is Nothing Then
                Return Nothing
            End If
            FileLength = Length
            If Not StreamHelper.SupportsOpen() Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileMode(mode) Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileAccess(access) Then
                Return Nothing
            End If
            If Not StreamHelper.SupportsFileShare(share) Then
                Return Nothing
            End If
            Return StreamHelper.Open(FullName, mode, access, share, Length)
        End Function

        Public Shared Narrowing Operator CType(ByVal f As FileInfo) As String
            Return f.FullName
        End Operator

        ''' <summary>
        ''' Returns matches in the order of filterPaths, taking the first matching file for each
        ''' path. A path given twice yields the file twice, and paths with no match are skipped.
        ''' </summary>
        Public Shared Function FilterInfoFromFullPath(ByVal filterPaths() As String,
                                                      ByVal files() As FileInfo) As FileInfo()
            Dim resultsList As New List(Of FileInfo)
            If filterPaths Is Nothing Then
                Return resultsList.ToArray
            End If
            If files Is Nothing Then
                Return resultsList.ToArray
            End If
            For l As Integer = 0 To filterPaths.GetUpperBound(0)
                Dim filterPath As String = filterPaths(l)
                ' Comparing hashes first is a cheap reject before the string compare, mirroring
                ' Equals.
                Dim fiIndex As Integer = Array.FindIndex(Of FileInfo)(files, Function(f) f.GetHashCode = filterPath.GetHashCode AndAlso f.FullName = filterPath.ToString)
                If fiIndex > -1 Then
                    resultsList.Add(files(fiIndex))
                End If
            Next
            Return resultsList.ToArray
        End Function

        ''' <summary>
        ''' Keeps the directory part and the single separator that follows it, then swaps in only
        ''' the file-name part of newName. With no Directory set, "/a/b.txt" and newName "x/c.txt"
        ''' give DirectoryName "/a", separator "/", and the result "/a/c.txt". This assumes
        ''' DirectoryName is a prefix of _FullName.
        ''' </summary>
        Public Overridable Sub UpdateFileName(ByVal newName As String)
            _DisplayName = System.IO.Path.GetFileName(newName)
            _FullName = DirectoryName & _FullName.Substring(DirectoryName.Length, 1) & _DisplayName
            _HashCode = _FullName.GetHashCode
        End Sub

        ''' <summary>
        ''' Requires an attached directory and lets it perform the rename using bare file names. On
        ''' success, the trailing old name in _FullName is replaced: "/a/b.txt" renamed to "c.txt"
        ''' becomes "/a/c.txt".
        ''' </summary>
        Public Overridable Function Rename(ByVal newName As String) As Boolean
            If _Directory Is Nothing Then
                Throw New DirectoryNotFoundException(qi.gdo("") & _FullName & qi.gdo(""))
            End If
            Dim oldName As String = System.IO.Path.GetFileName(_FullName)
            If _Directory.RenameFile(oldName, newName) Then
                DisplayName = newName
            Else
                Return False
            End If
            _FullName = _FullName.Substring(0, _FullName.Length - oldName.Length) & newName
            _HashCode = _FullName.GetHashCode
            Return True
        End Function

        Public Overridable Function MoveTo([to] As FileInfo) As Boolean
            Dim retryCount As Integer = 0
            Dim result As Boolean = False
            ' The two helpers must be the same instance, compared by reference. If there is no
            ' directory or MoveFile fails, control falls through to the stream copy at the end.
            If StreamHelper Is [to].StreamHelper AndAlso StreamHelper IsNot Nothing Then
                If _Directory IsNot Nothing Then
                    result = _Directory.MoveFile(FullName, [to].FullName)
                    If result Then
                        _FullName = [to].FullName
                        If _FullName IsNot Nothing Then
                            _HashCode = _FullName.GetHashCode
                        Else
                            _HashCode = String.Empty.GetHashCode
                        End If
                        _DisplayName = [to].DisplayName
                        [to].Refresh()
                        Return True
                    End If
                End If
            ElseIf _AccessType = AccessType.Local AndAlso [to].AccessType = AccessType.Local Then
                Do
                    Try
                        System.IO.File.Move(FullName, [to].FullName)
                        ' An IOFileInfo refreshes its own wrapped System.IO info rather than
                        ' having the fields set directly.
                        If TryCast(Me, IOFileInfo) Is Nothing Then
                            _FullName = [to].FullName
                            If _FullName IsNot Nothing Then
                                _HashCode = _FullName.GetHashCode
                            Else
                                _HashCode = String.Empty.GetHashCode
                            End If
                        Else
                            With CType(Me, IOFileInfo)
                                .UpdateFileInfo(New IO.FileInfo([to].FullName))
                            End With
                        End If
                        _DisplayName = [to].DisplayName
                        Refresh()
                        [to].Refresh()
                        Return True
                    Catch ex As FileNotFoundException
                        Throw ex
                    Catch ex As System.IO.IOException
                        ' Only this one HResult is retried, up to 50 times at 100 ms intervals
                        ' (about 5 seconds), before returning False. Any other IOException is
                        ' rethrown, as is FileNotFoundException, and any other exception returns
                        ' False. This loop therefore always returns or throws and never reaches
                        ' the stream copy.
                        Select Case ex.HResult
                            Case -2147024864
                                retryCount += 1
                                If retryCount <= 50 Then
                                    System.Threading.Thread.Sleep(100)
                                    Continue Do
                                End If
                                Return False
                            Case Else
                                Throw ex
                        End Select
                    Catch ex As Exception
                        Return False
                    End Try
                Loop
            End If
            ' Fallback copy through OpenRead and the target's OpenWrite, followed by deleting the
            ' source. The return value is the outcome of that delete, while this object is
            ' repointed to the target either way.
            If CopyStream(OpenRead(), Length, [to].OpenWrite(), -1) Then
                result = Delete()
                _FullName = [to].FullName
                If _FullName IsNot Nothing Then
                    _HashCode = _FullName.GetHashCode
                Else
                    _HashCode = String.Empty.GetHashCode
                End If
                _DisplayName = [to].Name
                [to].Refresh()
                Return result
            End If
            Return False
        End Function

        ''' <summary>
        ''' Tries the same three routes as MoveTo, but on the System.IO and stream routes the source
        ''' object keeps its own name.
        ''' </summary>
        Public Overridable Function CopyTo([to] As FileInfo) As Boolean
            Dim result As Boolean = False
            If StreamHelper Is [to].StreamHelper AndAlso StreamHelper IsNot Nothing Then
                If _Directory IsNot Nothing Then
                    result = _Directory.CopyFile(FullName, [to].FullName)
                    If result Then
                        _FullName = [to].FullName
                        _DisplayName = [to].DisplayName
                        [to].Refresh()
                        Return True
                    End If
                End If
            ElseIf _AccessType = AccessType.Local AndAlso [to].AccessType = AccessType.Local Then
                ' IO.FileInfo.CopyTo without the overwrite flag throws when the target exists, so
                ' an existing target ends in False here.
                Dim t As New IO.FileInfo(FullName)
                Try
                    t.CopyTo([to].FullName)
                    [to].Refresh()
                    Return True
                Catch
                    Return False
                End Try
            End If
            If CopyStream(OpenRead(), Length, [to].OpenWrite(), -1) Then
                [to].Refresh()
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Local files go through File.Delete, which does not throw for a missing file, so that
        ''' case returns True. Any other access type needs an attached directory, and returns False
        ''' without one.
        ''' </summary>
        Public Overridable Function Delete() As Boolean
            If AccessType = AccessType.Local Then
                Try
                    System.IO.File.Delete(FullName)
                    Return True
                Catch
                    Return False
                End Try
            End If
            If _Directory Is Nothing Then
                Return False
            End If
            Return _Directory.DeleteFile(FullName)
        End Function

        Public Overridable Sub Refresh()
            ' Local files re-read metadata from disk, and failures are swallowed. Other files ask
            ' the directory for a fresh FileInfo and copy its fields, including the access type
            ' and StreamHelper.
            If AccessType = AccessType.Local Then
                Dim origInfo As IO.FileInfo
                Try
                    origInfo = New IO.FileInfo(_FullName)
                    Attributes = origInfo.Attributes
                    CreationTime = origInfo.CreationTime
                    LastWriteTime = origInfo.LastWriteTime
                    Length = origInfo.Length
                    _DisplayName = origInfo.Name
                Catch
                End Try
            Else 're-get size etc
                If _Directory Is Nothing Then
                    Return
                End If
                Dim origInfo As FileInfo = _Directory.GetFileProperties(_FullName)
                If origInfo IsNot Nothing Then
                    Attributes = origInfo.Attributes
                    CreationTime = origInfo.CreationTime
                    LastWriteTime = origInfo.LastWriteTime
                    Length = origInfo.Length
                    _DisplayName = origInfo.Name
                    _AccessType = origInfo.AccessType
                    ContentType = origInfo.ContentType
                    StreamHelper = origInfo.StreamHelper
                End If
            End If
            ' Runs on every path except the early return, keeping the cached hash in line with
            ' _FullName.
            _HashCode = _FullName.GetHashCode
        End Sub

        ''' <summary>
        ''' With no directory attached this throws rather than returning False.
        ''' </summary>
        Public Overridable Function Exists() As Boolean
            If _Directory Is Nothing Then
                Throw New DirectoryNotFoundException(qi.gdo("") & _FullName & qi.gdo(""))
            End If
            Return _Directory.Exists(_FullName)
        End Function

        ''' <summary>
        ''' A dot before the last separator belongs to a folder, so the name is returned unchanged.
        ''' "/a.b/c" stays as it is, while "/a/c.txt" gives "/a/c".
        ''' </summary>
        Public Overridable Function FullNameWithOutExtension() As String
            Dim fn As String = FullName
            Dim eIndex As Integer = fn.LastIndexOf("."c)
            If eIndex <> -1 Then
                Dim t As Integer = fn.LastIndexOfAny({"/"c, "\"c})
                If eIndex < t Then
                    Return fn
                End If
                Return fn.Substring(0, eIndex)
            End If
            Return fn
        End Function

        Public Overridable Function Clone(Optional ByVal NewFullName As String = Nothing) As FileInfo
            ' For an IOFileInfo, NewFullName is used as given, without the blank-name fallback
            ' below.
            If TryCast(Me, IOFileInfo) IsNot Nothing Then
                Return New IOFileInfo(NewFullName)
            End If
            If String.IsNullOrWhiteSpace(NewFullName) Then
                NewFullName = _FullName
            End If
            ' Metadata is assigned after construction because the constructor reads it from disk
            ' for local files. The clone therefore carries this object's cached values, not the
            ' current disk state.
            Dim clonedItem As New FileInfo(NewFullName, _DisplayName, _AccessType, _Directory, StreamHelper) With {
                .Length = Me.Length}
            clonedItem.CreationTime = CreationTime
            clonedItem.LastWriteTime = LastWriteTime
            clonedItem.Attributes = Attributes
            Return clonedItem
        End Function

        ''' <summary>
        ''' Local files, and files without a directory or item container, use Path.Combine.
        ''' Otherwise the parts are joined with the container's separator after the listed
        ''' characters are trimmed at each join. With separator '/', the parts "a/", "/b/" and "/c"
        ''' give "a/b/c". Since this is a ParamArray, a caller passing its own array sees the
        ''' trimmed parts.
        ''' </summary>
        Public Overridable Function CombinePath(ParamArray Parts() As String) As String
            If _AccessType = AccessType.Local OrElse _Directory Is Nothing OrElse _Directory.ItemContainer Is Nothing Then
                Return System.IO.Path.Combine(Parts)
            End If
            If Parts Is Nothing OrElse Parts.Length = 0 Then
                Throw New ArgumentNullException(qi.gdo("UťɷͪѲ"))
            End If
            Dim lastIndex As Integer = Parts.GetUpperBound(0)
            For p As Integer = 0 To lastIndex
                Dim part As String = Parts(p)
                If part Is Nothing Then
                    Throw New ArgumentNullException(qi.gdo("UťɷͪѲ"))
                End If
            Next
            ' A single part is returned untrimmed.
            If lastIndex = 0 Then
                Return Parts(0)
            End If
            Dim container As ItemContainer = _Directory.ItemContainer
            Parts(0) = Parts(0).TrimEnd(container.PathSeparator(), IO.Path.PathSeparator, IO.Path.AltDirectorySeparatorChar)
            For p As Integer = 1 To lastIndex - 1
                Parts(p) = Parts(p).Trim(container.PathSeparator(), IO.Path.PathSeparator, IO.Path.AltDirectorySeparatorChar)
            Next
            Parts(lastIndex) = Parts(lastIndex).TrimStart(container.PathSeparator(), IO.Path.PathSeparator, IO.Path.AltDirectorySeparatorChar)
            Return String.Join(container.PathSeparator().ToString, Parts)
        End Function

        Public Shared Function Create(ByVal Path As String) As FileInfo
            Try
                ' A null or one-character path throws at Path(1), and that exception is swallowed,
                ' so such paths go to the handlers instead.
                If Path(1) = ":"c OrElse Path.StartsWith(qi.gdo("^ŝ")) OrElse Path.StartsWith(IO.Path.DirectorySeparatorChar) Then ' auch ein Pfad ab der Wurzel dieses Systems ('/')
                    Return New IOFileInfo(Path)
                End If
            Catch
            End Try
            ' Handlers are tried in registration order, and the first one whose test accepts the
            ' path creates the object. If none accepts it, the result is Nothing.
            For FICHIndex As Integer = 0 To FileSystemInfo._ConnectionTypeHandlers.Count - 1 Step 1
                With FileSystemInfo._ConnectionTypeHandlers(FICHIndex)
                    If .TestForFileInfo(Path) Then
                        Return .CreateFileInfo(Path)
                    End If
                End With
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A Nothing sequence gives an empty array, and paths that no factory accepts are left out.
        ''' </summary>
        Public Shared Function Create(ByVal Path As IEnumerable(Of String)) As FileInfo()
            If Path Is Nothing Then
                Return New FileInfo() {}
            End If
            Dim results As New List(Of FileInfo)
            For Each p As String In Path
                Dim fi As FileInfo = Create(p)
                If fi IsNot Nothing Then
                    results.Add(fi)
                End If
            Next
            Return results.ToArray
        End Function

        ''' <summary>
        ''' Same reference, including both Nothing, is equal. A Nothing left side delegates to
        ''' right.Equals(Nothing), which is true only when right's FullName is Nothing.
        ''' </summary>
        Public Shared Operator =(ByVal left As FileInfo, ByVal right As FileInfo) As Boolean
            If left Is right Then
                Return True
            End If
            If left Is Nothing Then
                Return right.Equals(left)
            End If
            Return left.Equals(right)
        End Operator

        ''' <summary>
        ''' Exact mirror of the = operator.
        ''' </summary>
        Public Shared Operator <>(ByVal left As FileInfo, ByVal right As FileInfo) As Boolean
            If left Is right Then
                Return False
            End If
            If left Is Nothing Then
                Return Not right.Equals(left)
            End If
            Return Not left.Equals(right)
        End Operator

        ''' <summary>
        ''' A FileInfo with a Nothing FullName equals only Nothing. Otherwise both the cached hash
        ''' and the full name, compared with VB string equality, must match.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If FullName Is Nothing Then
                If obj IsNot Nothing Then
                    Return False
                End If
                Return True
            End If
            If TryCast(obj, FileInfo) Is Nothing Then
                Return False
            End If
            Dim other As FileInfo = CType(obj, FileInfo)
            If _HashCode = other.GetHashCode AndAlso FullName = other.FullName Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the cached value, so renaming or moving an object changes its hash while it sits
        ''' in a hashed collection.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _HashCode
        End Function

    End Class

End Namespace
