' Presents one directory API for a local disk folder or a location reached through an
' ItemContainer, covering listing, lookups, existence checks and file operations. Most instance
' methods first check ItemContainer: when it is set they pass the call to it, and when it is not
' they use System.IO for Local access, catching errors and returning an empty array, False or
' Nothing instead. Any other access type without a container gets the same empty result.
' CreateDirectory, GenerateFileInfoForThisDirectory and CombinePath decide by AccessType first
' instead. The shared Create factory returns a local instance when the path exists on disk, and
' otherwise asks the registered connection handlers in order.
Imports System.IO

Namespace RenraRia.File

    <DebuggerDisplay("DirectoryInfo({_AccessType}): {FullName}")>
    Public Class DirectoryInfo : Inherits FileSystemInfo

        ''' <summary>
        ''' When set, this routes listing, lookup, existence and file operations to the container,
        ''' whatever AccessType says; when Nothing, those calls use the local file system or return
        ''' empty.
        ''' </summary>
        Public ItemContainer As ItemContainer

        ''' <summary>
        ''' Holds the simple type name, "DirectoryInfo".
        ''' </summary>
        Public Shared ReadOnly DropType As String = GetType(DirectoryInfo).Name()

        Protected Sub New()


        End Sub

        ''' <summary>
        ''' Copies the name, full path and timestamps from an existing System.IO entry and always
        ''' marks the instance as Local.
        ''' </summary>
        Public Sub New(ByVal dirInfo As System.IO.DirectoryInfo)

            With dirInfo

                Me._DisplayName = .Name
                Me._FullName = .FullName
                Me._AccessType = AccessType.Local

                Me.CreationTime = .CreationTime
                Me.LastWriteTime = .LastWriteTime

            End With

        End Sub

        Public Sub New(ByVal FullPath As String, Optional ByVal DisplayName As String = Nothing, Optional ByVal AccessType As AccessType = AccessType.Local)

            Me._FullName = FullPath
            ' When no display name is given it is the last path segment, so "C:\photos\trip" shows
            ' as "trip"; a path ending in a separator gives an empty name.
            Me._DisplayName = If(DisplayName, System.IO.Path.GetFileName(FullPath))
            Me._AccessType = AccessType

            ' Only Local instances read metadata from disk; other access types keep default
            ' timestamps and attributes.
            Select Case Me._AccessType

                Case AccessType.Local

                    ' A missing or unreadable folder is ignored here, so construction succeeds and
                    ' the metadata keeps its defaults.
                    Try
                        With New System.IO.DirectoryInfo(FullPath)
                            Me.CreationTime = .CreationTime
                            Me.LastWriteTime = .LastWriteTime
                            Me.Attributes = .Attributes
                        End With
                    Catch ex As Exception

                    End Try

            End Select

        End Sub

        Public Overridable Function CreateDirectory(ByVal Path As String) As Boolean

            Select Case Me.AccessType

                ' Directory.CreateDirectory throws on failure rather than returning Nothing, and
                ' no Try wraps it, so errors reach the caller.
                Case AccessType.Local
                    Dim dInfo As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(Path)
                    Return (Not dInfo Is Nothing)

                Case Else

                    ' A non-local instance with no container falls back to creating the directory
                    ' on the local disk.
                    If Me.ItemContainer Is Nothing Then : Return (Not System.IO.Directory.CreateDirectory(Path) Is Nothing)
                    Else : Return Me.ItemContainer.CreateContainer(Path)
                    End If

            End Select

        End Function

        ''' <summary>
        ''' Get files in current directory.
        ''' </summary>
        Public Overridable Function GetFiles() As FileInfo()

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local

                        Try

                            With New System.IO.DirectoryInfo(Me.FullName)

                                Dim files As System.IO.FileInfo() = .GetFiles()
                                ' For an empty folder the upper bound is -1, which declares a
                                ' zero-length array, so the loop does not run and an empty array
                                ' is returned.
                                Dim f_(files.GetUpperBound(0)) As FileInfo

                                For x As Integer = 0 To files.GetUpperBound(0)
                                    ' Each System.IO entry is wrapped so callers get this
                                    ' library's FileInfo type.
                                    f_(x) = New RenraRia.File.IOFileInfo(files(x))
                                Next

                                Return f_

                            End With

                        Catch ex As Exception
                            ' Any failure, such as a missing folder or denied access, gives an
                            ' empty array rather than an exception.
                            Return New FileInfo() {}
                        End Try

                    Case Else : Return New FileInfo() {}
                End Select

            Else : Return Me.ItemContainer.Items(Me.FullName)

            End If

        End Function

        ''' <summary>
        ''' Get files in current directory based on a filter.
        ''' </summary>
        ''' <param name="searchPattern">The search pattern</param>
        Public Overridable Function GetFiles(ByVal searchPattern As String) As FileInfo()

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local

                        Try

                            With New System.IO.DirectoryInfo(Me.FullName)

                                ' The pattern goes straight to System.IO, so its wildcard rules
                                ' apply, for example "*.txt".
                                Dim files As System.IO.FileInfo() = .GetFiles(searchPattern)
                                Dim f_(files.GetUpperBound(0)) As FileInfo

                                For x As Integer = 0 To files.GetUpperBound(0)
                                    f_(x) = New RenraRia.File.IOFileInfo(files(x))
                                Next

                                Return f_

                            End With

                        Catch ex As Exception
                            Return New FileInfo() {}
                        End Try

                    Case Else : Return New FileInfo() {}
                End Select

            Else : Return Me.ItemContainer.Items(Me.FullName, searchPattern)

            End If

        End Function

        ''' <summary>
        ''' Get files in current directory based on selected extensions.
        ''' </summary>
        ''' <param name="extensions">The extensions of files to get.</param>
        ''' <example>
        ''' Example of use is qFiles = GetFiles(".jpg", ".png", ".gif").
        ''' </example>
        Public Overridable Function GetFiles(ParamArray extensions() As String) As FileInfo()

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local

                        Try

                            With New System.IO.DirectoryInfo(Me.FullName)

                                ' Lists through the parameterless overload, which swallows its own
                                ' errors, and then filters the result in memory.
                                Dim allFiles As FileInfo() = GetFiles()
                                Dim newFiles As New List(Of FileInfo)

                                ' The exact, case-sensitive token "ALL_EXTENSIONS" anywhere in the
                                ' list turns off filtering and keeps every file.
                                If Array.FindIndex(Of String)(extensions, Function(x) x.Equals("ALL_EXTENSIONS", StringComparison.Ordinal)) >= 0 Then

                                    newFiles.AddRange(allFiles)

                                Else

                                    For i = 0 To allFiles.GetUpperBound(0)

                                        Dim ext_i_ As String = allFiles(i).Extension

                                        ' Extensions match without regard to case, so ".JPG" keeps
                                        ' "a.jpg". A Nothing entry in the list makes this lambda
                                        ' throw, and the Catch then returns an empty array.
                                        If Not Array.FindIndex(Of String)(extensions, Function(x) x.Equals(ext_i_, StringComparison.OrdinalIgnoreCase)) < 0 Then
                                            newFiles.Add(allFiles(i))
                                        End If

                                    Next

                                End If

                                ' Kept files stay in the order the unfiltered listing returned
                                ' them.
                                Return newFiles.ToArray()

                            End With

                        Catch ex As Exception
                            Return New FileInfo() {}
                        End Try

                    Case Else : Return New FileInfo() {}
                End Select

            Else : Return Me.ItemContainer.Items(Me.FullName, extensions)

            End If

        End Function

        Public Overridable Function GetFileProperties(ByVal fileToGet As String) As FileInfo

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local

                        Try
                            ' fileToGet is used as given, not joined to this directory, so a
                            ' relative name resolves against the process working directory.
                            Return New RenraRia.File.IOFileInfo(fileToGet)

                        Catch ex As Exception
                            Return Nothing
                        End Try

                    Case Else : Return Nothing
                End Select

            Else : Return Me.ItemContainer.ItemProperties(fileToGet)

            End If

        End Function

        ''' <summary>
        ''' Get sub-directories in the current directory.
        ''' </summary>
        Public Overridable Function GetDirectories() As DirectoryInfo()

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local

                        Try

                            With New System.IO.DirectoryInfo(Me.FullName)

                                Dim dirs As System.IO.DirectoryInfo() = .GetDirectories()
                                Dim dirsInfo_(dirs.GetUpperBound(0)) As DirectoryInfo

                                For x As Integer = 0 To dirs.GetUpperBound(0)
                                    ' Subfolders are wrapped through the System.IO constructor, so
                                    ' each one is Local and has no ItemContainer of its own.
                                    dirsInfo_(x) = New RenraRia.File.DirectoryInfo(dirs(x))
                                Next

                                Return dirsInfo_

                            End With

                        Catch ex As Exception
                            ' Any listing failure gives an empty array.
                            Return New DirectoryInfo() {}
                        End Try

                    Case Else : Return New DirectoryInfo() {}
                End Select

            Else : Return Me.ItemContainer.Container(Me.FullName)

            End If

        End Function

        Public Overridable Function Exists(ByVal fileToFind As String) As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        ' Only the file-name part of the argument is used, so "D:\other\a.txt" is
                        ' looked for as "a.txt" inside this directory.
                        Return System.IO.File.Exists(System.IO.Path.Combine(Me._FullName, System.IO.Path.GetFileName(fileToFind)))

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.Exists(Me._FullName.TrimEnd(Me.ItemContainer.PathSeparator()) & Me.ItemContainer.PathSeparator() & System.IO.Path.GetFileName(fileToFind))

            End If

        End Function

        Public Overridable Function Exists() As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        Return System.IO.Directory.Exists(Me._FullName)

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.Exists(Me._FullName)

            End If

        End Function

        Public Overridable Function RenameFile(ByVal fileToRename As String, ByVal newFileName As String) As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        Try
                            ' The source path is used as given, while the destination keeps only
                            ' the new name's file-name part and is placed in this directory.
                            System.IO.File.Move(fileToRename, System.IO.Path.Combine(Me._FullName, System.IO.Path.GetFileName(newFileName)))
                            Return True

                        Catch ex As Exception
                            Return False
                        End Try

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.RenameItem(fileToRename, newFileName)

            End If

        End Function

        Public Overridable Function CopyFile(ByVal fileToCopy As String, ByVal newFileName As String) As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        Try
                            ' Both paths are used as given. File.Copy does not overwrite, so an
                            ' existing target makes this return False.
                            System.IO.File.Copy(fileToCopy, newFileName)
                            Return True

                        Catch ex As Exception
                            Return False
                        End Try

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.CopyItem(fileToCopy, newFileName)

            End If

        End Function

        Public Overridable Function MoveFile(ByVal fileToMove As String, ByVal newFileName As String) As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        Try
                            ' Unlike RenameFile, the destination here is a full path, so the file
                            ' can go to another directory.
                            System.IO.File.Move(fileToMove, newFileName)
                            Return True

                        Catch ex As Exception
                            Return False
                        End Try

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.MoveItem(fileToMove, newFileName)

            End If

        End Function

        Public Overridable Function DeleteFile(ByVal fileToDelete As String) As Boolean

            If Me.ItemContainer Is Nothing Then

                Select Case Me._AccessType

                    Case AccessType.Local
                        Try
                            System.IO.File.Delete(fileToDelete)
                            Return True

                        Catch ex As Exception
                            Return False
                        End Try

                    Case Else
                        Return False
                End Select

            Else : Return Me.ItemContainer.DeleteItem(fileToDelete)

            End If

        End Function

        ''' <summary>
        ''' Create a FileInfo object for a new file that will be dumped in current directory.
        ''' </summary>
        Public Overridable Function GenerateFileInfoForThisDirectory(ByVal newFileName As String) As FileInfo

            ' Only the file-name part of the new name is kept, so the file always lands in this
            ' directory.
            Dim file_ As String = Me.CombinePath(Me._FullName, System.IO.Path.GetFileName(newFileName))

            Select Case Me._AccessType

                Case AccessType.Local : Return New RenraRia.File.IOFileInfo(file_)

                Case Else
                    If Not Me.ItemContainer Is Nothing Then
                        ' Non-local files get the container's stream helper and this directory as
                        ' their parent, so reads and writes go through the container.
                        Return New RenraRia.File.FileInfo(file_, System.IO.Path.GetFileName(newFileName), Me._AccessType, Me, Me.ItemContainer.StreamHelper())
                    End If
            End Select

            ' Reached only for a non-local instance with no container.
            Return Nothing

        End Function

        ''' <summary>
        ''' Combine path paths into one.
        ''' </summary>
        Public Overridable Function CombinePath(ByVal ParamArray paths As String()) As String

            Select Case Me._AccessType

                ' Local paths use System.IO rules, where a later rooted segment replaces the
                ' earlier ones.
                Case AccessType.Local : Return System.IO.Path.Combine(paths)

                Case Else

                    Dim result As String

                    If paths Is Nothing OrElse paths.Length = 0 Then
                        ' An empty or Nothing list, or any Nothing element, is rejected before any
                        ' joining happens.
                        Throw New ArgumentNullException("paths")
                    End If

                    Dim pathLastIndex As Integer = paths.GetUpperBound(0)

                    For i = 0 To pathLastIndex
                        If paths(i) Is Nothing Then
                            Throw New ArgumentNullException("paths")
                        End If
                    Next

                    ' A single segment comes back unchanged, with no separators trimmed.
                    If pathLastIndex = 0 Then : Return paths(0)
                    End If

                    ' The first segment loses only trailing separators, middle segments lose both
                    ' ends, and the last loses only leading ones. With a container separator of
                    ' "/", ("a/", "/b/", "/c") joins to "a/b/c". The trimming writes back into the
                    ' paths array.
                    paths(0) = paths(0).TrimEnd(Me.ItemContainer.PathSeparator(), System.IO.Path.PathSeparator, System.IO.Path.AltDirectorySeparatorChar)

                    For i = 1 To pathLastIndex - 1
                        paths(i) = paths(i).Trim(Me.ItemContainer.PathSeparator(), System.IO.Path.PathSeparator, System.IO.Path.AltDirectorySeparatorChar)
                    Next

                    paths(pathLastIndex) = paths(pathLastIndex).TrimStart(Me.ItemContainer.PathSeparator(), System.IO.Path.PathSeparator, System.IO.Path.AltDirectorySeparatorChar)

                    ' Joins with the container's separator, not the local one, whatever separator
                    ' the segments used.
                    result = String.Join(Me.ItemContainer.PathSeparator().ToString(), paths)
                    Return result

            End Select

        End Function

        Public Overrides Function ToString() As String
            ' Shows the short display name, not the full path.
            Return Me.DisplayName
        End Function

        Public Overloads Shared Narrowing Operator CType(ByVal value As DirectoryInfo) As String
            ' Converts to the full path, so a DirectoryInfo can be passed where a path string is
            ' expected after an explicit conversion.
            Return value.FullName
        End Operator

        ''' <summary>
        ''' Returns the entries of dirs whose FullName matches each path, in the order of fullpaths.
        ''' Either argument being Nothing gives an empty array.
        ''' </summary>
        Public Overloads Shared Function FilterInfoFromFullPath(ByVal fullpaths() As String, ByVal dirs() As DirectoryInfo) As DirectoryInfo()

            Dim newDirInfo As New List(Of DirectoryInfo)

            If fullpaths Is Nothing Then : Return newDirInfo.ToArray()
            ElseIf dirs Is Nothing Then : Return newDirInfo.ToArray()
            Else

                For i = 0 To fullpaths.GetUpperBound(0)

                    Dim fullPath_i_ As String = fullpaths(i)
                    ' Matching is exact and case-sensitive, and only the first matching entry is
                    ' taken. A path listed twice adds that entry twice, and a path with no match
                    ' is skipped.
                    Dim indexInfo As Integer = Array.FindIndex(Of DirectoryInfo)(dirs, Function(x) fullPath_i_.Equals(x.FullName))

                    If indexInfo > -1 Then
                        newDirInfo.Add(dirs(indexInfo))
                    End If

                Next

            End If

            Return newDirInfo.ToArray()

        End Function

        Public Overloads Shared Function Create(ByVal Path As String) As DirectoryInfo

            Try
                ' An existing local folder wins before any handler is asked. Errors from the check
                ' are swallowed so the handlers still get a chance.
                If System.IO.Directory.Exists(Path) Then : Return New DirectoryInfo(Path)
                End If

            Catch ex As Exception

            End Try

            ' Handlers are tried in registration order, and the first whose test accepts the path
            ' creates the instance.
            For i = 0 To _ConnectionTypeHandlers.Count - 1

                With _ConnectionTypeHandlers.Item(i)

                    If .TestForDirectoryInfo.Invoke(Path) Then
                        Return .CreateDirectoryInfo.Invoke(Path)
                    End If

                End With

            Next

            ' Nothing means neither the local disk nor any handler recognised the path.
            Return Nothing

        End Function

    End Class

End Namespace
