' Storage access behind one interface. AccessType names the kinds of storage: local, FTP, SFTP,
' FTPS, WebDAV, ZIP and portable devices. An ItemContainer lists, inspects, renames, copies,
' moves, deletes and tests items, returns FileInfo and DirectoryInfo results, and hands out a
' StreamHelper for byte access. StreamHelper opens read, write or general streams and passes the
' length back through a ByRef argument. Its Supports methods let a caller check a mode, access or
' share option before calling Open.
Imports System.IO
Imports System.Security.Permissions

Namespace RenraRia.File
Public Enum AccessType
  Local
  FTP
  SFTP
  FTPS
  WebDAVCollection
  ZIPCollection
  PortableDevice
End Enum

''' <summary>
''' Access to Items stored in File-Container.
''' </summary>
''' <remarks>
''' Container could be: e.g. Folders, Zip-Files, Online Systems
''' </remarks>
Public Interface ItemContainer
  Function Items(FileName As String) As FileInfo()
  Function Items(FileName As String, FileExtension As String) As FileInfo()
  ''' <summary>
  ''' The ParamArray overload accepts any number of extensions, including none.
  ''' </summary>
  Function Items(FileName As String, ParamArray FileExtensions() As String) As FileInfo()
  Function ItemProperties(FileName As String) As FileInfo
  Function Container(FolderName As String) As DirectoryInfo()
  Function RenameItem(FileName As String, NewFileName As String) As Boolean
  Function CopyItem(FileName As String, NewFileName As String) As Boolean
  Function MoveItem(FileName As String, NewFileName As String) As Boolean
  Function DeleteItem(FileName As String) As Boolean
  Function CreateContainer(FolderName As String) As Boolean
  Function Exists(FileNameOrFolder As String) As Boolean
  ''' <summary>
  ''' Gives the separator character for this container's paths.
  ''' </summary>
  Function PathSeparator() As Char
  Function StreamHelper() As StreamHelper
End Interface

Public Interface StreamHelper
  Function ReadStream(ByVal FileName As String, ByRef Length As Long) As Stream
  Function WriteStream(ByVal FileName As String) As Stream
  Function Open(ByVal FileName As String, ByVal mode As FileMode, ByRef Length As Long) As Stream
  Function Open(ByVal FileName As String, ByVal mode As FileMode, ByVal access As FileAccess, ByRef Length As Long) As Stream
  Function Open(ByVal FileName As String, ByVal mode As FileMode, ByVal access As FileAccess, ByVal share As FileShare, ByRef Length As Long) As Stream
  Function SupportsOpen() As Boolean
  Function SupportsFileMode(ByVal FileMode As FileMode) As Boolean
  Function SupportsFileAccess(ByVal FileAccess As FileAccess) As Boolean
  Function SupportsFileShare(ByVal FileShare As FileShare) As Boolean
End Interface
End Namespace
