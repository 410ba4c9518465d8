' Finds the Windows Explorer library definition files under the roaming application data folder
' and turns each one into a LibraryEntry holding its file, name, shell display name, small icon
' and sorted folder list. DefinitionPath finds the folder once and caches it. EnumLibraries lists
' the matching files and passes each to LoadDefinitionFile, which reads every groupDescription
' element and resolves its text through ParsePath. ParsePath resolves "::" GUID text through
' SHGetKnownFolderPath and text that starts with the machine name through that host's shares.
' NetShareSearch collects the items and errors that a NetWorkResource raises as events during a
' share search.
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.Shell

Namespace RenraRia.File
    Public Class ExplorerLibrary
        Public Class LibraryEntry
            Private _Name As String, _Icon As System.Drawing.Icon, _PathEntries As List(Of String), _DisplayName As String,
                _File As String

            Public Sub New(File As String, Name As String, DisplayName As String, Icon As System.Drawing.Icon, PathEntries As List(Of String))
                _File = File
                _Name = Name
                _DisplayName = DisplayName
                _Icon = Icon
                _PathEntries = PathEntries
                ' Sorts the caller's list in place with the default string comparison, so the list
                ' passed in is reordered too.
                _PathEntries.Sort()
            End Sub

            ''' <summary>
            ''' Returns 0 instead of failing when no list is held.
            ''' </summary>
            Public Function Count() As Integer
                If _PathEntries IsNot Nothing Then
                    Return _PathEntries.Count
                End If
                Return 0
            End Function

            ''' <summary>
            ''' The library definition file path.
            ''' </summary>
            Public ReadOnly Property File() As String
                Get
                    Return _File
                End Get
            End Property

            ''' <summary>
            ''' The library name, IE: Documents.
            ''' </summary>
            Public ReadOnly Property Name() As String
                Get
                    Return _Name
                End Get
            End Property

            ''' <summary>
            ''' The library description.
            ''' </summary>
            Public ReadOnly Property DisplayName() As String
                Get
                    Return _DisplayName
                End Get
            End Property

            ''' <summary>
            ''' A valid ImageList icon.
            ''' </summary>
            Public ReadOnly Property Icon() As System.Drawing.Icon
                Get
                    Return _Icon
                End Get
            End Property

            ''' <summary>
            ''' Ths included folders.
            ''' </summary>
            Public ReadOnly Property Entries() As String()
                Get
                    ' Returns a new array, so callers cannot reorder or change the stored list
                    ' through it.
                    Return _PathEntries.ToArray
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The full path to the libraries.
        ''' </summary>
        Public Shared Function DefinitionPath() As String
            ' Static locals keep their values across calls; _PathStatic records that the lookup
            ' has run, so a missing folder is also cached as Nothing and never looked up again.
            Static _LibPath As String = Nothing
            Static _PathStatic As Boolean = False
            If _PathStatic = True Then Return _LibPath
            _LibPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            If String.IsNullOrEmpty(_LibPath) = True Then
                _PathStatic = True
                Return Nothing
            End If
            _LibPath = _LibPath & "\Microsoft\Windows\Libraries"
            If System.IO.Directory.Exists(_LibPath) = False Then
                _LibPath = Nothing
            End If
            _PathStatic = True
            Return _LibPath
        End Function

        ''' <summary>
        ''' Returns a collection of Explorer Library types.
        ''' </summary>
        Public Shared Function EnumLibraries() As List(Of LibraryEntry)
            Dim _LibEntry As New List(Of LibraryEntry), _LibPath As String, _LibFiles() As String
            _LibPath = DefinitionPath()
            ' With no library folder the caller gets an empty list, not Nothing.
            If String.IsNullOrEmpty(_LibPath) = True Then Return _LibEntry
            ' The pattern matches names such as Documents.library-ms.
            _LibFiles = System.IO.Directory.GetFiles(_LibPath, "*.library*")
            If _LibFiles IsNot Nothing Then
                For i As Integer = 0 To _LibFiles.GetUpperBound(0)
                    ' Errors for a single file are swallowed so the remaining files are still
                    ' read; a file whose XML fails to load comes back as Nothing and is still
                    ' added, so the list can hold Nothing items.
                    Try
                        Dim n As String = _LibFiles(i)
                        If String.IsNullOrEmpty(n.ToString) = True Then
                            Continue For
                        Else
                            _LibEntry.Add(LoadDefinitionFile(n.ToString))
                        End If
                        n = Nothing
                    Catch : End Try
                Next
            End If
            Return _LibEntry
        End Function

        ''' <summary>
        ''' Loads and parse a library definition.
        ''' </summary>
        Private Shared Function LoadDefinitionFile(File As String) As LibraryEntry
            ' _Name is the file name without its extension, so Documents.library-ms gives
            ' Documents.
            Dim _XDoc As New System.Xml.XmlDocument, _XNodes As XmlNodeList, _Entries As New List(Of String),
                _Name As String = System.IO.Path.GetFileNameWithoutExtension(File), _DispName As String = Nothing,
                _Icon As System.Drawing.Icon = Nothing
            Try
                _XDoc.Load(File)
            Catch
                Return Nothing
            End Try
            _XNodes = _XDoc.GetElementsByTagName("groupDescription")
            For i As Integer = 0 To _XNodes.Count - 1
                Dim xn As XmlNode = _XNodes(i)
                ' Empty elements are skipped, and text that ParsePath resolves to an empty string
                ' is dropped below.
                If String.IsNullOrEmpty(xn.InnerText) = True Then Continue For
                Dim s As String = ParsePath(xn.InnerText)
                If String.IsNullOrEmpty(s) = False Then _Entries.Add(s)
                xn = Nothing
            Next
            ' The flags ask for the icon, the display name and the small icon size; whatever
            ' _DispName holds after this call becomes DisplayName.
            _Icon = RenraRia.File.FileIcon.GetDefaultIcon(File, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_DISPLAYNAME Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_SMALLICON, _DispName, Nothing, Nothing, vbNullString, -1)
            Return New LibraryEntry(File, _Name, _DispName, _Icon, _Entries)
        End Function

        ''' <summary>
        ''' The shell allocates the returned string with COM task memory, and the caller must free
        ''' it.
        ''' </summary>
        <DllImport("shell32.dll")>
        Private Shared Function SHGetKnownFolderPath(
                  <MarshalAs(UnmanagedType.LPStruct)> ByVal rfid As Guid, ByVal dwFlags As UInt32,
                  ByVal hToken As IntPtr,
                  ByRef pszPath As IntPtr) As Integer
        End Function

        <DllImport("shell32.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True)>
        Private Shared Function SHGetLocalizedName(ByVal pszPath As String,
        ByVal pszResModule As System.Text.StringBuilder,
        ByRef cch As Integer, <Out()> ByRef piRes As Integer) As Integer
        End Function

        Private Shared Function GetKnownFolderPath(ByVal knownFolderId As Guid) As String
            Dim pszPath As IntPtr
            ' Flags 0 and a zero token ask for the folder of the current user.
            Dim hr As Integer = SHGetKnownFolderPath(knownFolderId, 0, IntPtr.Zero, pszPath)
            If hr = 0 Then
                Dim path As String = Marshal.PtrToStringUni(pszPath)
                ' The string is copied into managed memory first, then the native buffer is freed
                ' exactly once.
                Marshal.FreeCoTaskMem(pszPath)
                Return path
            Else
                ' An empty result makes LoadDefinitionFile drop the entry.
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Maps Nothing to an empty string so that StartsWith in ParsePath is never given Nothing.
        ''' </summary>
        Private Shared Function Exploded(ByVal path As String) As String
            Select Case path
                Case Nothing : Return ""
                Case Else : Return path
            End Select
        End Function

        ''' <summary>
        ''' Resolves known folder identifiers and local share paths.
        ''' </summary>
        Private Shared Function ParsePath(Source As String) As String
            ' Set once, on the first call, from the MACHINENAME environment variable; an unset
            ' variable gives an empty string.
            Static _MachineName As String = Exploded(Environ("MACHINENAME"))
            Try
                Dim _IsResourceLocation As Boolean = True
                ' Select Case True runs only the first Case whose condition is True, so the "::"
                ' test is checked before the machine-name test.
                Select Case _IsResourceLocation
                    Case Source.StartsWith("::")
                        ' Text such as "::{GUID}" keeps its braces, which the Guid constructor
                        ' accepts; an invalid GUID throws, and the outer Catch returns
                        ' String.Empty, which drops the entry.
                        Dim _Guid As New Guid(Source.Substring(2))
                        Return GetKnownFolderPath(_Guid)
                    Case Source.StartsWith(_MachineName)
                        ' For example "HOST]Docs]Sub" splits into HOST, Docs and Sub: part 1 is
                        ' the share name and any later parts form a path under it. Empty pieces
                        ' are removed, so "]]" counts as one separator.
                        Dim Parsererino() As String = Source.Split(New [String]() {"]"}, StringSplitOptions.RemoveEmptyEntries)
                        ' Text with no share part is returned unchanged.
                        If Parsererino.Length < 2 Then Return Source
                        Try
                            Dim x As RenraRia.Network.ShareModule.ShareCollection = RenraRia.Network.ShareModule.GetSharesFromHost(_MachineName)
                            For Each Share As RenraRia.Network.ShareModule.ShareType In x.Shares
                                ' Share names are compared without regard to case.
                                If Share.Name.Equals(Parsererino(1), StringComparison.OrdinalIgnoreCase) = True Then
                                    Select Case Parsererino.Length
                                        Case 2
                                            Return Share.Path
                                        Case Else
                                            ' The later parts are joined back with "]" and placed
                                            ' under the share path, so share Docs at D:\Data with
                                            ' part Sub gives D:\Data\Sub.
                                            Return IO.Path.Combine(Share.Path, String.Join("]", Parsererino, 2, Parsererino.Length - 2))
                                    End Select
                                End If
                            Next
                        Catch : End Try
                        ' Reached when no share matches or the share lookup fails; the original
                        ' text is kept.
                        Return Source
                    Case Else
                        Return Source
                End Select
            Catch
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' The two handlers below add to _NetItems and _Errors whenever _Resource raises
        ''' ResourceFound or ResourceError. FindShare returns a copy of the collected items when the
        ''' result is Success and an empty list otherwise. The lists are not reset between searches,
        ''' so call Clear before a new search to avoid mixing results.
        ''' </summary>
        Private Class NetShareSearch
            Implements IDisposable

            Private WithEvents _Resource As New RenraRia.Network.NetWorkResource
            Private _NetItems As New List(Of RenraRia.Network.NetWorkResource.NetItem)
            Private _Errors As New List(Of NetError)
            Private _Result As RenraRia.Network.NetWorkResource.ErrorCodes
            Private _Input As String
            Private disposedValue As Boolean

            Public Sub New(Input As String)
                _Input = Input
            End Sub

            Public ReadOnly Property NetItems() As List(Of RenraRia.Network.NetWorkResource.NetItem)
                Get
                    Return _NetItems
                End Get
            End Property

            Public Sub Clear()
                _NetItems.Clear()
                _Errors.Clear()
                ' Sets the result code back to Success as well as emptying both lists.
                _Result = RenraRia.Network.NetWorkResource.ErrorCodes.Success
            End Sub

            Public Function ErrorCount() As Integer
                Return _Errors.Count
            End Function

            Public ReadOnly Property Errors() As List(Of NetError)
                Get
                    Return _Errors
                End Get
            End Property

            Public Function ResultCode() As RenraRia.Network.NetWorkResource.ErrorCodes
                Return _Result
            End Function

            Public Function FindShare() As List(Of RenraRia.Network.NetWorkResource.NetItem)
                ' The empty second argument is passed unchanged to NetWorkResource.FindShare, and
                ' the returned code is kept for ResultCode.
                _Result = _Resource.FindShare(_Input, "")
                Select Case _Result
                    Case RenraRia.Network.NetWorkResource.ErrorCodes.Success
                        Dim Items As New List(Of RenraRia.Network.NetWorkResource.NetItem)
                        ' A copy is returned, so a later Clear does not empty the list the caller
                        ' already holds.
                        Items.AddRange(Me._NetItems)
                        Return Items
                    Case Else
                        Return New List(Of RenraRia.Network.NetWorkResource.NetItem)
                End Select
            End Function

            Private Sub _Resource_ResourceError(sender As Object, Item As RenraRia.Network.NetWorkResource.NetItem, ErrorCode As RenraRia.Network.NetWorkResource.ErrorCodes) Handles _Resource.ResourceError
                _Errors.Add(New NetError With {.Item = Item, .ErrorCode = ErrorCode})
            End Sub

            Private Sub _Resource_ResourceFound(sender As Object, Item As RenraRia.Network.NetWorkResource.NetItem) Handles _Resource.ResourceFound
                _NetItems.Add(Item)
            End Sub

            ''' <summary>
            ''' Managed state is released only when disposing is True, but disposedValue is set in
            ''' both cases, so later calls do nothing.
            ''' </summary>
            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        Me._Resource = Nothing
                        _Input = Nothing
                        _NetItems.Clear()
                        _Errors.Clear()
                    End If
                End If
                Me.disposedValue = True
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub

            ''' <summary>
            ''' Pairs a network item with the error code reported for it.
            ''' </summary>
            Public Class NetError
                Public Item As RenraRia.Network.NetWorkResource.NetItem
                Public ErrorCode As RenraRia.Network.NetWorkResource.ErrorCodes
            End Class
        End Class
    End Class
End Namespace
