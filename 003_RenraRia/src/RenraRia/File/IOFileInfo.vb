Imports System.IO

Namespace RenraRia.File
    ''' <summary>
    ''' Each member builds a new System.IO.FileInfo from the stored path, so values come from the
    ''' disk at the moment of the call and nothing is cached. The hash code is always recomputed
    ''' from the path when the path changes.
    ''' </summary>
    <DebuggerDisplay("IOFileInfo: {FullName}")>
    Public Class IOFileInfo
        Inherits FileInfo

#Region "Constructors"

        ''' <summary>
        ''' Creation from the file path
        ''' </summary>
        ''' <param name="path">The path to the file.</param>
        Public Sub New(path As String)
            _FullName = path
            ' A null path leaves the path Nothing and uses the empty string's hash, so
            ' construction does not throw.
            If path Is Nothing Then
                _HashCode = String.Empty.GetHashCode
            Else
                _HashCode = path.GetHashCode
            End If
        End Sub

        ''' <summary>
        ''' Creation from an existing FileInfo object
        ''' </summary>
        ''' <param name="file">A FileInfo object.</param>
        Public Sub New(file As System.IO.FileInfo)
            ' With a null argument the path stays Nothing and the hash is the empty string's,
            ' matching the path constructor.
            If file Is Nothing Then
                _HashCode = String.Empty.GetHashCode
            Else
                _FullName = file.FullName
                _HashCode = _FullName.GetHashCode
            End If
        End Sub

#End Region

#Region "Properties"

        Public Overrides Property Length As Long
            Get
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                ' A missing file reports 0 instead of letting System.IO.FileInfo.Length throw
                ' FileNotFoundException.
                If fileInfo.Exists Then
                    Return fileInfo.Length
                Else
                    fileInfo = Nothing
                    Return 0
                End If
            End Get
            Set(value As Long)
                ' The value goes to the base class, but the getter always reads the size from
                ' disk.
                MyBase.Length = value
            End Set
        End Property

        ''' <summary>
        ''' The date and time the current file or directory was last written to.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Property LastWriteTime As Date
            Get
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                LastWriteTime = fileInfo.LastWriteTime
                ' Creation time is used only when the write time equals the default Date value.
                If LastWriteTime = Nothing Then LastWriteTime = fileInfo.CreationTime
            End Get
            Set(value As Date)
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                fileInfo.LastWriteTime = value
                fileInfo = Nothing
            End Set
        End Property

        ''' <summary>
        ''' The creation date and time of the current file or directory.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Property CreationTime As Date
            Get
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                Return fileInfo.CreationTime
            End Get
            Set(value As Date)
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                fileInfo.CreationTime = value
                fileInfo = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Gets the file access type
        ''' </summary>
        ''' <returns></returns>
        Public Overrides ReadOnly Property AccessType As AccessType
            Get
                Return AccessType.Local
            End Get
        End Property

        Public Overrides Property Directory As DirectoryInfo
            Get
                ' A new DirectoryInfo is built on each call, and its setter ignores any value.
                Return New DirectoryInfo(System.IO.Path.GetDirectoryName(_FullName), Nothing, AccessType.Local)
            End Get
            Set(value As DirectoryInfo)
                ' Nothing 
            End Set
        End Property

        Public Overrides ReadOnly Property DirectoryName As String
            Get
                Return System.IO.Path.GetDirectoryName(_FullName)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the name of the file, including the file extension.
        ''' </summary>
        ''' <value>The name of the file.</value>
        Public Overrides Property DisplayName As String
            Get
                Return System.IO.Path.GetFileName(_FullName)
            End Get
            Set(value As String)
                ' Only the stored path changes and the file on disk is not renamed. Rename moves
                ' the file.
                _FullName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_FullName), value)
                _HashCode = _FullName.GetHashCode
            End Set
        End Property

        ''' <summary>
        ''' Gets the extension of the file.
        ''' </summary>
        ''' <value>A string containing the extension.</value>
        Public Overrides ReadOnly Property Extension As String
            Get
                Return System.IO.Path.GetExtension(_FullName)
            End Get
        End Property

        ''' <summary>
        ''' Gets the name with full path of the file 
        ''' </summary>
        ''' <value> A string value including the full path of the file, including the file extension.</value>
        Public Overrides ReadOnly Property FullName As String
            Get
                Return _FullName
            End Get
        End Property

        ''' <summary>
        ''' True is this file is read-only; otherwise false.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Property IsReadOnly As Boolean
            Get
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                Return fileInfo.IsReadOnly
            End Get
            Set(value As Boolean)
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                fileInfo.IsReadOnly = value
                fileInfo = Nothing
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the attributes for the current file or directory.
        ''' </summary>
        ''' <value> The attributes of the file.</value>
        Public Overrides Property Attributes As System.IO.FileAttributes
            Get
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                Return fileInfo.Attributes
            End Get
            Set(value As System.IO.FileAttributes)
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                fileInfo.Attributes = value
                fileInfo = Nothing
            End Set
        End Property

        ''' <summary>
        ''' The file name that this instance represents.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(_FullName)
            End Get
        End Property

#End Region

#Region "Methods"

        Public Overrides Function OpenRead(Optional ByRef length As Long = -1) As Stream
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            If fileInfo.Exists Then
                length = fileInfo.Length
                ' This is a bit test, so the file counts as offline even when other attribute
                ' flags are also set.
                Dim isOffline As Boolean = (fileInfo.Attributes And FileAttributes.Offline) <> 0
                If isOffline Then
                    ' Offline files are read through SmartFileLightUp instead of a plain
                    ' FileStream.
                    OpenRead = Microsoft.WindowsRuntimeLightUp.SmartFileLightUp.OpenRead(fileInfo.FullName)
                Else
                    OpenRead = fileInfo.OpenRead
                End If
            Else
                ' A missing file gives Nothing and length 0 instead of an exception, so callers
                ' must check for Nothing.
                length = 0
                Return Nothing
            End If
        End Function

        Public Overrides Function OpenWrite() As Stream
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            ' OpenWrite opens or creates the file, and it does not cut existing content.
            Return fileInfo.OpenWrite
        End Function

        Public Overrides Function Open(mode As FileMode, Optional ByRef length As Long = -1) As Stream
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            Dim exists = fileInfo.Exists
            Select Case mode
                ' Only FileMode.Open on a missing file returns Nothing. Other modes pass on to
                ' FileInfo.Open and may create the file.
                Case FileMode.Open
                    If Not exists Then
                        length = 0
                        Return Nothing
                    Else
                        ' Length is the size before opening, so with Create or Truncate it reports
                        ' the size the file had before it was emptied.
                        length = fileInfo.Length
                    End If
                Case Else
                    If exists Then
                        length = fileInfo.Length
                    Else
                        length = 0
                    End If
            End Select
            Return fileInfo.Open(mode)
        End Function

        Public Overrides Function Open(mode As FileMode, access As FileAccess, Optional ByRef length As Long = -1) As Stream
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            Dim exists = fileInfo.Exists
            Select Case mode
                Case FileMode.Open
                    If Not exists Then
                        length = 0
                        Return Nothing
                    Else
                        length = fileInfo.Length
                    End If
                Case Else
                    If exists Then
                        length = fileInfo.Length
                    Else
                        length = 0
                    End If
            End Select
            Return fileInfo.Open(mode, access)
        End Function

        Public Overrides Function Open(mode As FileMode, access As FileAccess, share As FileShare, Optional ByRef length As Long = -1) As Stream
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            Dim exists = fileInfo.Exists
            ' Unlike the other overloads, this one checks the access type, not the mode. Cases are
            ' tested in order, so a missing file opened for Read returns Nothing in any mode.
            Select Case True
                Case Not exists AndAlso access = FileAccess.Read
                    length = 0
                    Return Nothing
                Case exists
                    length = fileInfo.Length
                ' A missing file opened with write access goes on to FileInfo.Open with length 0.
                Case Else
                    length = 0
            End Select
            Return fileInfo.Open(mode, access, share)
        End Function

        ''' <summary>
        ''' Updates the path of the file.
        ''' </summary>
        ''' <param name="name">The path to the file.</param>
        Public Overrides Sub UpdateFileName(name As String)
            ' Only the stored path and hash change; the disk is not touched.
            _FullName = name
            _HashCode = _FullName.GetHashCode
        End Sub

        ''' <summary>
        ''' Renames the current file or directory.
        ''' </summary>
        ''' <param name="name">The name to rename the file to.</param>
        Public Overrides Function Rename(name As String) As Boolean
            Try
                Dim fileInfo As New System.IO.FileInfo(_FullName)
                ' Only the file-name part of the name is used, so the file always stays in its
                ' current folder.
                fileInfo.MoveTo(System.IO.Path.Combine(fileInfo.DirectoryName, System.IO.Path.GetFileName(name)))
                ' After MoveTo, the FileInfo holds the new path.
                _FullName = fileInfo.FullName
                _HashCode = _FullName.GetHashCode
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Determines if the File Exists
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function Exists() As Boolean
            Dim fileInfo As New System.IO.FileInfo(_FullName)
            Return fileInfo.Exists
        End Function

        ''' <summary>
        ''' Clone the file
        ''' </summary>
        ''' <param name="targetPath">The path to th new file.</param>
        Public Overrides Function Clone(Optional targetPath As String = Nothing) As FileInfo
            ' Only a new entry for the path is made, and no file is copied. Without a target, the
            ' clone has the same path and hash.
            If targetPath Is Nothing Then targetPath = _FullName
            Return New IOFileInfo(targetPath)
        End Function

        ''' <summary>
        ''' Converts to a <seealso cref="System.IO.FileInfo"/>
        ''' </summary>
        ''' <returns>A <seealso cref="System.IO.FileInfo"/> version of this instance</returns>
        Public Function SystemIOFileInfo() As System.IO.FileInfo
            Return New System.IO.FileInfo(_FullName)
        End Function

#End Region

#Region "Overloads"

        Public Overrides Sub Refresh()
            ' No disk state is cached, so the hash is the only thing to refresh.
            _HashCode = If(_FullName, String.Empty).GetHashCode
        End Sub

        ''' <summary>
        ''' Updates the path of the file.
        ''' </summary>
        ''' <param name="info">A FileInfo class.</param>
        Public Overridable Overloads Sub UpdateFileInfo(info As System.IO.FileInfo)
            If info Is Nothing Then
                ' A null argument keeps the current path but sets the hash to the empty string's,
                ' as the constructors do.
                _HashCode = String.Empty.GetHashCode
            Else
                _FullName = info.FullName
                _HashCode = _FullName.GetHashCode
            End If
        End Sub

#End Region

    End Class
End Namespace
