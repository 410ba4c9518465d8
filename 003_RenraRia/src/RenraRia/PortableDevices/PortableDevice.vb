' Wraps a single Windows Portable Devices connection so that device storage can be browsed by
' name-based paths or by object IDs, and files can be read as .NET streams. Connect opens the
' shared COM device object and DisConnect closes it. Many helpers call Connect and DisConnect
' around their own work, but the listing and stream methods use _device as it stands and never
' open it themselves. Folder paths are resolved one segment at a time through Folders, which lists
' one level of children and filters them by their class GUID. Streams come from the device's
' transfer resources and are wrapped in WPDStream, while WPDProperties holds one object's property
' values for reading its size, names, times and attributes.
Imports System.Runtime.InteropServices
Imports RenraRia.File
Imports Comvert = System.Runtime.InteropServices.ComTypes

Namespace RenraRia.PortableDevices

    ''' <summary>
    ''' Serves both as an ItemContainer for path-based browsing and as its own StreamHelper
    ''' (StreamHelper returns Me), so one instance and one connection back both roles.
    ''' </summary>
    Public Class PortableDevice
        Implements ItemContainer, StreamHelper, IDisposable

        ''' <summary>
        ''' The Shell GUID to start every Device ID with. 
        ''' </summary>
        Protected Shared ReadOnly ShellGUID As String = "::{20d04fe0-3aea-1069-a2d8-08002b30309d}|"

        ''' <summary>
        ''' One COM device object per instance, created in the constructor and shared by every
        ''' method. Connect opens it, DisConnect closes it, and the nested WPDProperties reaches it
        ''' directly.
        ''' </summary>
        Protected ReadOnly _device As PortableDeviceApiLib.PortableDeviceClass
        Private _DeviceID As String
        Public Property DeviceID As String
            Get
                Return _DeviceID
            End Get
            Set(ByVal value As String)
                _DeviceID = value
            End Set
        End Property
        Protected _Name As String
        ''' <summary>
        ''' Tracks whether _device is open. This makes repeated Connect and DisConnect calls do
        ''' nothing, and lets GetSID tell whether it must close a connection it opened itself.
        ''' </summary>
        Protected _IsConnected As Boolean = False
        ''' <summary>
        ''' Separator between the device name and the folder names in name-based paths, as in the
        ''' segments of 'Dev\A\B'.
        ''' </summary>
        Protected ReadOnly _PathSeparator As Char = "\"c


        ''' <summary>
        ''' Normalises the ID, then briefly connects to read the friendly name. The Finally always
        ''' disconnects again, so a new instance is left closed.
        ''' </summary>
        Public Sub New(ID As String)
            _device = New PortableDeviceApiLib.PortableDeviceClass
            If ID.ToUpper.StartsWith(ShellGUID) Then ID = ID.Substring(ShellGUID.Length)
            ' Cuts the ID just after its first '|': 'dev|sub' becomes 'dev|', while an ID with no
            ' '|' at all is kept whole.
            If Not ID.EndsWith("|") Then
                Dim pos As Integer = ID.IndexOf("|")
                If pos >= 0 Then ID = ID.Substring(0, pos + 1)
            End If
            _DeviceID = ID
            If Connect() Then
                Try
                    _Name = GetFriendlyName()
                Finally
                    DisConnect()
                End Try
            Else
                ' When the device cannot be opened, the ID stands in as the name. FriendlyName
                ' retries the lookup later if this value is empty or starts with '::{'.
                _Name = ID
            End If
        End Sub

        ''' <summary>
        ''' Re-reads the name on demand when none is cached or the cached one starts with '::{'.
        ''' Each lookup opens and closes the device, and a failed Connect returns the cached value
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property FriendlyName As String
            Get
                If String.IsNullOrEmpty(_Name) Then
                    If Connect() Then
                        Try
                            _Name = GetFriendlyName()
                        Finally
                            DisConnect()
                        End Try
                    End If
                ElseIf _Name.StartsWith("::{") Then
                    If Connect() Then
                        Try
                            _Name = GetFriendlyName()
                        Finally
                            DisConnect()
                        End Try
                    End If
                End If
                Return _Name
            End Get
        End Property
        ''' <summary>
        ''' Requires an open connection, which every caller in this class supplies by wrapping the
        ''' call in Connect and DisConnect.
        ''' </summary>
        Protected Function GetFriendlyName() As String
            If Not _IsConnected Then Throw New InvalidOperationException("There is no open connection to the device.")

            Dim PContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(PContent)
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            PContent.Properties(objectProperties)
            Dim pProperties As PortableDeviceApiLib.IPortableDeviceValues = Nothing
            ' Reads the values of the object whose ID is '.', passing Nothing in place of a key
            ' list.
            objectProperties.GetValues(".", Nothing, pProperties)
            Dim NameKey As New PortableDeviceApiLib._tagpropertykey
            NameKey.fmtid = DeviceGUID.PDNameID
            ' The string under DeviceGUID.PDNameID with pid 12 is what this method returns as the
            ' device's name.
            NameKey.pid = 12
            Dim pName As String = Nothing
            Try
                pProperties.GetStringValue(NameKey, pName)
            Catch ex As System.Runtime.InteropServices.COMException
                ' Only this COM error code falls back to DeviceID. Any other COMException is
                ' swallowed and pName stays Nothing, which is then returned; non-COM exceptions
                ' propagate.
                If ex.ErrorCode = -2147023728 Then Return DeviceID
            End Try
            Return pName
        End Function

        ''' <summary>
        ''' Reads the string under DeviceGUID.ObjectName pid 5 for the given object ID. It connects
        ''' only when no connection exists and closes only that connection in the Finally, so a
        ''' caller's open session survives. A failed Connect returns String.Empty.
        ''' </summary>
        Public Function GetSID(ID As String) As String
            Dim UseConnect As Boolean = False
            If Not _IsConnected Then UseConnect = True
            If UseConnect Then If Not Connect() Then Return String.Empty
            Try
                Dim PContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
                _device.Content(PContent)
                PContent.Properties(objectProperties)
                Dim NameKey As New PortableDeviceApiLib._tagpropertykey
                NameKey.fmtid = DeviceGUID.ObjectName
                NameKey.pid = 5
                Dim pProperties As PortableDeviceApiLib.IPortableDeviceValues = Nothing
                objectProperties.GetValues(ID, Nothing, pProperties)
                Dim pName As String = Nothing
                Try
                    pProperties.GetStringValue(NameKey, pName)
                Catch ex As System.Runtime.InteropServices.COMException
                    ' As in GetFriendlyName, this one error code returns DeviceID, and other COM
                    ' errors leave the result Nothing.
                    If ex.ErrorCode = -2147023728 Then Return DeviceID
                End Try
                Return pName
            Finally
                If UseConnect Then DisConnect()
            End Try
        End Function

        Protected ReadOnly Property PortableDeviceClass As PortableDeviceApiLib.PortableDeviceClass
            Get
                Return _device
            End Get
        End Property

        ''' <summary>
        ''' Opens the device with an empty client-info value set. It tries up to ten times, pausing
        ''' 200 ms after each attempt that neither succeeds nor ends the loop early.
        ''' </summary>
        Public Function Connect() As Boolean
            ' An already open device is reported as connected without being reopened.
            If _IsConnected Then Return True
            Dim pClientInfo As PortableDeviceApiLib.IPortableDeviceValues
            Dim nRes As Integer = 0
            pClientInfo = New PortableDeviceTypesLib.PortableDeviceValuesClass
            For Attempts As Integer = 0 To 9
                Try
                    ' A successful Open leaves the loop at once and falls through to mark the
                    ' connection open.
                    _device.Open(_DeviceID, pClientInfo)
                    Exit For
                Catch ex As ArgumentException
                    Return False
                Catch ex As System.Runtime.InteropServices.COMException
                    ' Only this error code aborts. Other COM error codes fall through to the pause
                    ' and the next attempt.
                    Select Case ex.ErrorCode
                        Case -2144731135
                            Return False
                    End Select
                Catch ex As IO.FileNotFoundException
                    ' A missing device is retried: attempts 0 to 8 each pause 200 ms, so the tenth
                    ' attempt gives up after about 1.8 s of waiting.
                    If Attempts = 9 Then Return False
                End Try
                System.Threading.Thread.Sleep(200)
            Next
            _IsConnected = True
            Return True
        End Function

        ''' <summary>
        ''' Closes only if open and then clears the flag, so repeated calls, or a call on a
        ''' never-opened instance, do nothing.
        ''' </summary>
        Public Sub DisConnect()
            If Not _IsConnected Then Return
            _device.Close()
            _IsConnected = False
        End Sub

        ''' <summary>
        ''' Builds a fresh tree under a synthetic folder with ID 'DEVICE'. By default the whole
        ''' hierarchy is walked depth-first, which means one enumeration per folder on the device.
        ''' </summary>
        Public Function GetContent(Optional Recursive As Boolean = True) As PortableDeviceFolder
            Dim Root As PortableDeviceFolder = New PortableDeviceFolder("DEVICE", "")
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(Content)
            GetPortableDeviceContent(Content, Root, Recursive)
            Return Root
        End Function

        ''' <summary>
        ''' Refills the given folder in place and returns the same instance. Its Files list is
        ''' cleared first so that a repeated call does not duplicate entries.
        ''' </summary>
        Public Function GetContent(ByVal List As PortableDeviceFolder, Optional Recursive As Boolean = True) As PortableDeviceFolder
            List.Files.Clear()
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(Content)
            GetPortableDeviceContent(Content, List, Recursive)
            Return List
        End Function

        ''' <summary>
        ''' Lists pParent's children one ID at a time, wraps each as a file or a folder, and
        ''' recurses into folders when asked. The Properties interface is fetched once and reused
        ''' for every object at every depth.
        ''' </summary>
        Private Shared Sub GetPortableDeviceContent(pContent As PortableDeviceApiLib.IPortableDeviceContent, pParent As PortableDeviceFolder, Optional Recursive As Boolean = True)
            Dim Properties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            pContent.Properties(Properties)
            Dim objectIDs As PortableDeviceApiLib.IEnumPortableDeviceObjectIDs = Nothing
            ' Children are listed by the parent's Id, so the device is first asked to enumerate
            ' the synthetic root ID 'DEVICE'.
            pContent.EnumObjects(0, pParent.Id, Nothing, objectIDs)
            Dim fetched As UInteger = 0
            While True
                Dim objectID As String = Nothing
                objectIDs.Next(1, objectID, fetched)
                ' Next reports how many IDs it returned; zero means the enumeration is exhausted
                ' and this level is done.
                If fetched <= 0 Then Exit Sub
                Dim Object1 As PortableDeviceObject = GetPortableDeviceObject(Properties, objectID)
                pParent.Files.Add(Object1)
                If Recursive = True Then
                    Dim pFolder As PortableDeviceFolder = TryCast(Object1, PortableDeviceFolder)
                    ' Recursion always passes True, because the flag only matters at the top
                    ' level.
                    If pFolder IsNot Nothing Then GetPortableDeviceContent(pContent, pFolder, True)
                End If
            End While
        End Sub

        ''' <summary>
        ''' Lists the first level of folders under a synthetic root whose ID is 'DEVICE'.
        ''' </summary>
        Public Function Folders() As PortableDeviceFolder
            Dim pim As PortableDeviceFolder = New PortableDeviceFolder("DEVICE", "")
            Return Folders(pim)
        End Function

        ''' <summary>
        ''' Treats an ID as existing when the device reports at least one supported property for it.
        ''' It calls Connect but never DisConnect, so the connection stays open for the caller to
        ''' close, as Exists does.
        ''' </summary>
        Public Function ExistsID(ID As String) As Boolean
            If Not Connect() Then Return False
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent
            Dim keys As PortableDeviceApiLib.IPortableDeviceKeyCollection
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            Content = Nothing
            _device.Content(Content)
            keys = Nothing
            Content.Properties(objectProperties)
            objectProperties.GetSupportedProperties(ID, keys)
            Dim numFetched As UInteger
            keys.GetCount(numFetched)
            If numFetched > 0 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Replaces Root.Files with Root's direct child folders only. Any COMException code is
        ''' recorded in Root.ErrorCode, one code ends the listing early with what was gathered so
        ''' far, and every other exception is ignored so the loop moves on.
        ''' </summary>
        Public Function Folders(ByVal Root As PortableDeviceFolder) As PortableDeviceFolder
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(Content)
            Root.Files.Clear()
            Dim objectID As String
            Dim pFolder As PortableDeviceFolder
            Dim enumObjectIDs As PortableDeviceApiLib.IEnumPortableDeviceObjectIDs
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            Content.Properties(objectProperties)
            enumObjectIDs = Nothing
            Content.EnumObjects(0, Root.Id, Nothing, enumObjectIDs)
            Dim numFetched As UInteger = 0
            Do
                objectID = Nothing
                Try
                    enumObjectIDs.Next(1, objectID, numFetched)
                    ' GoTo SkipIt jumps straight to the loop test: a zero fetch ends the loop, and
                    ' a skipped ID moves on to the next one.
                    If numFetched <= 0 Then GoTo SkipIt
                    ' IDs that begin with '{', or with 'c' in either case, are left out of the
                    ' listing without their properties being read.
                    If objectID.StartsWith("{", StringComparison.OrdinalIgnoreCase) Then GoTo SkipIt
                    If objectID.StartsWith("c", StringComparison.OrdinalIgnoreCase) Then GoTo SkipIt
                    pFolder = GetPortableDeviceFolder(objectProperties, objectID)
                    ' GetPortableDeviceFolder returns Nothing for anything that is not a folder or
                    ' functional object, and such objects are dropped here.
                    If pFolder Is Nothing Then GoTo SkipIt
                    Root.Files.Add(pFolder)
                Catch ex As COMException
                    Root.ErrorCode = ex.ErrorCode
                    Select Case ex.ErrorCode
                        Case -2147213304
                            Return Root
                    End Select
                Catch ex As Exception
                End Try
SkipIt:
            Loop While numFetched > 0
            Return Root
        End Function

        ''' <summary>
        ''' Uses the same enumeration and filters as Folders but returns Root's direct child files
        ''' as an array. Root.Files is cleared but not refilled, and the early-exit COM error
        ''' returns an empty array rather than the partial list.
        ''' </summary>
        Public Function Files(ByVal Root As PortableDeviceFolder) As PortableDeviceFile()
            Dim mList As New List(Of PortableDeviceFile)
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(Content)
            Root.Files.Clear()
            Dim objectID As String
            Dim PFile As PortableDeviceFile
            Dim enumObjectIDs As PortableDeviceApiLib.IEnumPortableDeviceObjectIDs
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            Content.Properties(objectProperties)
            enumObjectIDs = Nothing
            Content.EnumObjects(0, Root.Id, Nothing, enumObjectIDs)
            Dim numFetched As UInteger = 0
            Do
                objectID = Nothing
                Try
                    enumObjectIDs.Next(1, objectID, numFetched)
                    If numFetched <= 0 Then GoTo SkipIt
                    If objectID.StartsWith("{", StringComparison.OrdinalIgnoreCase) Then GoTo SkipIt
                    If objectID.StartsWith("c", StringComparison.OrdinalIgnoreCase) Then GoTo SkipIt
                    PFile = GetPortableDeviceFile(objectProperties, objectID)
                    If PFile Is Nothing Then GoTo SkipIt
                    mList.Add(PFile)
                Catch ex As COMException
                    Root.ErrorCode = ex.ErrorCode
                    Select Case ex.ErrorCode
                        Case -2147213304
                            Return New PortableDeviceFile() {}
                    End Select
                Catch ex As Exception
                End Try
SkipIt:
            Loop While numFetched > 0
            Return mList.ToArray()
        End Function

        ''' <summary>
        ''' Reads every supported property of ID, then uses the pid 7 GUID to pick the wrapper.
        ''' PDFolder or PDFunctionalType gives a PortableDeviceFolder and anything else a
        ''' PortableDeviceFile; both are named from the pid 4 string.
        ''' </summary>
        Private Shared Function GetPortableDeviceObject(Properties As PortableDeviceApiLib.IPortableDeviceProperties, ID As String) As PortableDeviceObject
            Dim supportedProperties As PortableDeviceApiLib.IPortableDeviceKeyCollection
            Properties.GetSupportedProperties(ID, supportedProperties)
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceValues = Nothing
            Properties.GetValues(ID, supportedProperties, objectProperties)
            Dim Name As String = Nothing
            Dim Key As New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 4
            objectProperties.GetStringValue(Key, Name)
            Dim ClassID As Guid
            Key = New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 7
            objectProperties.GetGuidValue(Key, ClassID)
            If (ClassID = DeviceGUID.PDFolder) OrElse (ClassID = DeviceGUID.PDFunctionalType) Then Return New PortableDeviceFolder(ID, Name)
            Return New PortableDeviceFile(ID, Name)
        End Function

        ''' <summary>
        ''' Returns a PortableDeviceFolder for folder and functional objects and Nothing for all
        ''' others. The name is read only after the class has matched.
        ''' </summary>
        Private Shared Function GetPortableDeviceFolder(Properties As PortableDeviceApiLib.IPortableDeviceProperties, ID As String) As PortableDeviceFolder
            Dim supportedProperties As PortableDeviceApiLib.IPortableDeviceKeyCollection
            Properties.GetSupportedProperties(ID, supportedProperties)
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceValues = Nothing
            Properties.GetValues(ID, supportedProperties, objectProperties)
            Dim ClassID As Guid
            Dim Key As New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 7
            objectProperties.GetGuidValue(Key, ClassID)
            If (ClassID = DeviceGUID.PDFolder) OrElse (ClassID = DeviceGUID.PDFunctionalType) Then
                Dim Name As String = Nothing
                Key = New PortableDeviceApiLib._tagpropertykey
                Key.fmtid = DeviceGUID.ObjectName
                Key.pid = 4
                objectProperties.GetStringValue(Key, Name)
                Return New PortableDeviceFolder(ID, Name)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Mirror image of GetPortableDeviceFolder: folder and functional objects give Nothing, and
        ''' every other object becomes a PortableDeviceFile named from pid 4.
        ''' </summary>
        Private Shared Function GetPortableDeviceFile(Properties As PortableDeviceApiLib.IPortableDeviceProperties, ID As String) As PortableDeviceFile
            Dim supportedProperties As PortableDeviceApiLib.IPortableDeviceKeyCollection
            Properties.GetSupportedProperties(ID, supportedProperties)
            Dim objectProperties As PortableDeviceApiLib.IPortableDeviceValues = Nothing
            Properties.GetValues(ID, supportedProperties, objectProperties)
            Dim ClassID As Guid
            Dim Key As New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 7
            objectProperties.GetGuidValue(Key, ClassID)
            If (ClassID = DeviceGUID.PDFolder) Then Return Nothing
            If (ClassID = DeviceGUID.PDFunctionalType) Then Return Nothing
            Dim Name As String = Nothing
            Key = New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 4
            objectProperties.GetStringValue(Key, Name)
            Return New PortableDeviceFile(ID, Name)
        End Function

        ''' <summary>
        ''' Builds the property set that describes a local file to be created under ParentID: the
        ''' parent ID, the size in bytes, the original file name and the object name. The last two
        ''' are both set to the file's name without its directory.
        ''' </summary>
        Private Function CreateValuesForIFileObject(ByVal FilePath As String, ParentID As String) As PortableDeviceApiLib.IPortableDeviceValues
            Dim TempValues As PortableDeviceApiLib.IPortableDeviceValues
            TempValues = TryCast(New PortableDeviceTypesLib.PortableDeviceValuesClass, PortableDeviceApiLib.IPortableDeviceValues)
            ' Here we are storing the parent identifier on
            ' the IFileObject object.
            Dim Key As PortableDeviceApiLib._tagpropertykey = New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectParentID
            Key.pid = 3
            TempValues.SetStringValue(Key, ParentID)
            ' Here we are specifying the total size of the file.
            ' This will allow the device to prepare an
            ' appropriately sized buffer for the transfer.
            Dim FileInfo As System.IO.FileInfo = New System.IO.FileInfo(FilePath)
            Key = New PortableDeviceApiLib._tagpropertykey()
            Key.fmtid = DeviceGUID.ObjectSize
            Key.pid = 11
            ' FileInfo.Length throws FileNotFoundException when FilePath does not exist, so the
            ' local file must be present before this runs.
            TempValues.SetUnsignedLargeIntegerValue(Key, FileInfo.Length)
            Key = New PortableDeviceApiLib._tagpropertykey()
            Key.fmtid = DeviceGUID.OriginalFileName
            Key.pid = 12
            TempValues.SetStringValue(Key, System.IO.Path.GetFileName(FilePath))
            ' We will use the filename as the intended name of the
            ' IFileObject on the portable device.
            Key = New PortableDeviceApiLib._tagpropertykey()
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 4
            ' For 'C:\x\photo.jpg', both name properties become 'photo.jpg'.
            TempValues.SetStringValue(Key, System.IO.Path.GetFileName(FilePath))
            Return TempValues
        End Function

        ''' <summary>
        ''' Converts a string to a PROPVARIANT by storing it in a temporary value set under
        ''' DeviceGUID.ObjectName pid 2 and reading it back, so the value set does the marshalling.
        ''' </summary>
        Private Shared Sub StringToPropVariant(Value As String, ByRef propVariant As PortableDeviceApiLib.tag_inner_PROPVARIANT)
            Dim Values As PortableDeviceApiLib.IPortableDeviceValues = New PortableDeviceTypesLib.PortableDeviceValuesClass
            Dim Key As New PortableDeviceApiLib._tagpropertykey
            Key.fmtid = DeviceGUID.ObjectName
            Key.pid = 2
            Values.SetStringValue(Key, Value)
            Values.GetValue(Key, propVariant)
        End Sub

        ''' <summary>
        ''' Returns a DirectoryInfo bound to this instance only when ID names a folder or functional
        ''' object. Blank IDs, other object classes and any exception along the way all give
        ''' Nothing.
        ''' </summary>
        Public Function DirectoryInfoByID(ID As String) As DirectoryInfo
            If String.IsNullOrWhiteSpace(ID) Then Return Nothing
            Dim ClassID As Guid
            Try
                Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                _device.Content(Content)
                Dim objectProperties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
                Content.Properties(objectProperties)
                Dim supportedProperties As PortableDeviceApiLib.IPortableDeviceKeyCollection = Nothing
                objectProperties.GetSupportedProperties(ID, supportedProperties)
                Dim propertyValues As PortableDeviceApiLib.IPortableDeviceValues = Nothing
                objectProperties.GetValues(ID, supportedProperties, propertyValues)
                Dim Key As New PortableDeviceApiLib._tagpropertykey
                Key.fmtid = DeviceGUID.ObjectName
                Key.pid = 7
                propertyValues.GetGuidValue(Key, ClassID)
                If (ClassID = DeviceGUID.PDFolder) OrElse (ClassID = DeviceGUID.PDFunctionalType) Then
                    Dim Name As String = Nothing
                    Key = New PortableDeviceApiLib._tagpropertykey
                    Key.fmtid = DeviceGUID.ObjectName
                    Key.pid = 4
                    propertyValues.GetStringValue(Key, Name)
                    ' Setting ItemContainer = Me lets the returned DirectoryInfo route later calls
                    ' back to this device.
                    Dim nD As New DirectoryInfo(ID, Name, AccessType.PortableDevice) With {.ItemContainer = Me}
                    Return nD
                End If
            Catch
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' Lists the direct children of ID that DirectoryInfoByID accepts as folders; a blank ID
        ''' gives an empty array.
        ''' </summary>
        Public Function SubDirectoriesByID(ID As String) As DirectoryInfo()
            If String.IsNullOrWhiteSpace(ID) Then Return New DirectoryInfo() {}
            Dim Content As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(Content)
            Dim enumObjectIDs As PortableDeviceApiLib.IEnumPortableDeviceObjectIDs
            Dim mList As New List(Of DirectoryInfo)
            enumObjectIDs = Nothing
            Content.EnumObjects(0, ID, Nothing, enumObjectIDs)
            Dim numFetched As UInteger = 0
            Dim objectID As String
            Do
                objectID = Nothing
                enumObjectIDs.Next(1, objectID, numFetched)
                ' The final Next call fetches nothing and leaves objectID as Nothing.
                ' DirectoryInfoByID's blank-ID check returns Nothing for it, so no extra entry is
                ' added before the loop ends.
                Dim nD As DirectoryInfo = DirectoryInfoByID(objectID)
                If nD IsNot Nothing Then mList.Add(nD)
            Loop While numFetched > 0
            Return mList.ToArray()
        End Function

        ''' <summary>
        ''' Resolves a name path to a folder by walking it from the root one segment at a time. The
        ''' first segment is the device name and is not matched; each later segment is compared,
        ''' ignoring case, with the names Folders lists. For 'Dev\A\B', A is looked up among the
        ''' root's children and B among A's; 'Dev' alone returns the root folder with ID ''.
        ''' </summary>
        Private Function FolderByPath(FolderPath As String) As PortableDeviceFolder
            If String.IsNullOrEmpty(FolderPath) Then Return Nothing
            If FolderPath.ToUpper.StartsWith(ShellGUID) Then FolderPath = FolderPath.Substring(ShellGUID.Length)
            ' When a '}' is present, the part after the first '|' is kept as the path.
            If FolderPath.Contains("}") Then FolderPath = FolderPath.Split(New Char() {"|"c})(1)
            ' Paths containing '^' are rejected outright.
            If FolderPath.Contains("^") Then Return Nothing
            Dim bits() As String = FolderPath.Split(New Char() {_PathSeparator})
            Dim RVal As New PortableDeviceFolder("", "")
            If bits.Length = 1 Then Return RVal
            Dim Match As Boolean = False
            For i As Integer = 1 To bits.Length - 1
                Folders(RVal)
                Match = False
                Dim Find As String = bits(i)
                Dim cf As PortableDeviceObject
                For ii As Integer = 0 To RVal.Files.Count - 1
                    cf = RVal.Files(ii)
                    If String.Compare(cf.Name, Find, True) = 0 Then
                        ' A new folder holding just the matched ID and name replaces RVal, so the
                        ' next Folders call lists that folder's children.
                        RVal = New PortableDeviceFolder(cf.Id, cf.Name)
                        Match = True
                        Exit For
                    End If
                    cf = Nothing
                Next
                ' A segment with no matching folder ends the walk at once with Nothing.
                If Match = False Then Return Nothing
            Next
            If Match Then Return RVal
            Return Nothing
        End Function
#Region "Container Calls"
        ''' <summary>
        ''' Chooses between name and ID addressing. A path that starts with the friendly name plus
        ''' the separator, or equals the friendly name, is resolved through FolderByPath; for any
        ''' other path, the last segment is taken as an object ID. Each branch returns
        ''' subdirectories, or an empty array when nothing resolves.
        ''' </summary>
        Public Function Container(Path As String) As DirectoryInfo() Implements ItemContainer.Container
            If String.IsNullOrEmpty(Path) Then Return New DirectoryInfo() {}
            If Path.ToUpper.StartsWith(ShellGUID) Then Path = Path.Substring(ShellGUID.Length)
            ' Here a '}' keeps the part before the first '|', whereas FolderByPath keeps the part
            ' after it.
            If Path.Contains("}") Then Path = Path.Split(New Char() {"|"c})(0)
            Dim Root As PortableDeviceFolder
            ' Each read of FriendlyName may open and close the device if the name is not yet
            ' cached.
            If Path.StartsWith(FriendlyName & _PathSeparator) Then
                Root = FolderByPath(Path)
                If Root Is Nothing Then Return New DirectoryInfo() {}
                Return SubDirectoriesByID(Root.Id)
            End If
            If Path.StartsWith(FriendlyName) Then
                If Path.Length = FriendlyName.Length Then
                    Root = FolderByPath(Path)
                    If Root Is Nothing Then Return New DirectoryInfo() {}
                    Return SubDirectoriesByID(Root.Id)
                End If
            End If
            ' Both branches take the last path segment as the object ID.
            If Path.StartsWith("_ŞȾ") Then
                Return SubDirectoriesByID(System.IO.Path.GetFileName(Path))
            Else
                Return SubDirectoriesByID(System.IO.Path.GetFileName(Path))
            End If
        End Function
        ''' <summary>
        ''' Copies a file or folder
        ''' </summary>
        ''' <param name="Source"></param>
        ''' <param name="Dest"></param>
        ''' <returns></returns>
        Public Function CopyItem(Source As String, Dest As String) As Boolean Implements ItemContainer.CopyItem

        End Function
        Public Function CreateContainer(path As String) As Boolean Implements ItemContainer.CreateContainer
            If path.StartsWith(FriendlyName & _PathSeparator) Then
                Exit Function
            Else
                Return False
            End If
        End Function
        Public Function DeleteItem(Path As String) As Boolean Implements ItemContainer.DeleteItem

        End Function
        ''' <summary>
        ''' Checks whether a file exists, addressed either by a name path or by an object ID.
        ''' </summary>
        Public Function Exists(Path As String) As Boolean Implements ItemContainer.Exists
            If String.IsNullOrEmpty(Path) Then Return False
            If Path.ToUpper.StartsWith(ShellGUID) Then Path = Path.Substring(ShellGUID.Length)
            If Path.Contains("}") Then Path = Path.Split(New Char() {"|"c})(0)
            ' A name path is one that starts with the friendly name plus the separator, or is
            ' exactly the friendly name.
            If Path.StartsWith(FriendlyName & _PathSeparator) OrElse (Path.StartsWith(FriendlyName) AndAlso Path.Length = FriendlyName.Length) Then
                ' The parent directory is resolved and its files are compared with the last
                ' segment, ignoring case. Because Files returns only non-folder objects, a folder
                ' with that name is not found here.
                Dim Fold As PortableDeviceFolder = FolderByPath(System.IO.Path.GetDirectoryName(Path))
                If Fold Is Nothing Then Return False
                Dim FoundFiles() As PortableDeviceFile = Files(Fold)
                Dim Find As String = System.IO.Path.GetFileName(Path)
                For I As Integer = 0 To FoundFiles.Length - 1
                    If String.Compare(FoundFiles(I).Name, Find, True) = 0 Then
                        Return True
                    End If
                Next
                Return False
            End If
            ' Paths starting with this prefix must also start with DeviceID, so an ID from another
            ' device is rejected before any connection is made.
            If Path.StartsWith("_ŞȾ") Then
                If Path.StartsWith(DeviceID) Then
                    Try
                        ' The last segment is checked with ExistsID, and any exception counts as
                        ' not found. The Finally disconnects even if the device was already open
                        ' before this call.
                        If Connect() Then Return ExistsID(System.IO.Path.GetFileName(Path))
                    Catch ex As Exception
                        Return False
                    Finally
                        DisConnect()
                    End Try
                    Return False
                Else
                    Return False
                End If
            Else
                Try
                    If Connect() Then Return ExistsID(System.IO.Path.GetFileName(Path))
                Catch ex As Exception
                    Return False
                Finally
                    DisConnect()
                End Try
                Return False
            End If
        End Function

        Public Function ItemProperties(Path As String) As FileInfo Implements ItemContainer.ItemProperties

        End Function
        Public Function Items(path As String) As FileInfo() Implements ItemContainer.Items

        End Function
        Public Function Items(path As String, pattern As String) As FileInfo() Implements ItemContainer.Items

        End Function
        Public Function Items(path As String, ParamArray patterns() As String) As FileInfo() Implements ItemContainer.Items

        End Function
        Public Function MoveItem(Source As String, Dest As String) As Boolean Implements ItemContainer.MoveItem

        End Function
        ''' <summary>
        ''' Always the backslash held in _PathSeparator.
        ''' </summary>
        Public Function PathSeparator() As Char Implements ItemContainer.PathSeparator
            Return _PathSeparator
        End Function
        Public Function RenameItem(Path As String, NewName As String) As Boolean Implements ItemContainer.RenameItem

        End Function
#End Region
        ''' <summary>
        ''' The device acts as its own stream helper, so streams share its connection.
        ''' </summary>
        Public Function StreamHelper() As StreamHelper Implements ItemContainer.StreamHelper
            Return Me
        End Function
        ''' <summary>
        ''' Set after the first Dispose so that the cleanup in Dispose(disposing) runs only once.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                ' Only a call with disposing True closes the device; a call with disposing False
                ' skips the close.
                If disposing Then
                    DisConnect()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Runs the disposing path, which closes any open connection, and suppresses finalization.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Reads ID's properties through a fresh WPDProperties and returns its size; the
        ''' WPDProperties object is dropped afterwards.
        ''' </summary>
        Private Function FileLength(ByVal ID As String) As Long
            Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(pContent)
            Dim Prop As New WPDProperties
            Prop = WPDProperties.Create(ID, pContent)
            Dim Length As Long
            Try
                Length = FileLength(Prop)
            Finally
                Prop = Nothing
            End Try
            Return Length
        End Function

        ''' <summary>
        ''' Delegates to WPDProperties.FileLength, so the same 32-bit size range applies.
        ''' </summary>
        Public Function FileLength(itemKey As WPDProperties) As Long
            Return itemKey.FileLength
        End Function

        ''' <summary>
        ''' Opens ID's default resource (DeviceGUID.PDDefault, pid 0) through the content's Transfer
        ''' interface in the given mode and wraps it in a WPDStream. The device's preferred buffer
        ''' size is passed on, and WPDStream raises it to at least 1024 bytes.
        ''' </summary>
        Public Function FileStream(ByVal ID As String, ByVal dwMode As dwMode, ByVal pContent As PortableDeviceApiLib.IPortableDeviceContent, ByVal Length As Long) As IO.Stream
            Dim pResources As PortableDeviceApiLib.IPortableDeviceResources = Nothing
            pContent.Transfer(pResources)
            Dim objectDataStream As PortableDeviceApiLib.IStream = Nothing
            Dim optimalBufferSize As UInteger = 0
            Dim propertyKey As New PortableDeviceApiLib._tagpropertykey
            propertyKey.fmtid = DeviceGUID.PDDefault
            propertyKey.pid = 0
            ' The mode is passed on as given, so the access and share bits chosen by the Open
            ' overloads reach the device unchanged.
            pResources.GetStream(ID, propertyKey, dwMode, optimalBufferSize, objectDataStream)
            ' TryCast gives Nothing if the object lacks the ComTypes IStream interface, and a
            ' WPDStream with no COM stream returns 0 or does nothing from its I/O methods.
            Dim RVal As New WPDStream(TryCast(objectDataStream, System.Runtime.InteropServices.ComTypes.IStream), dwMode, Length, optimalBufferSize)
            Return RVal
        End Function

        ''' <summary>
        ''' Handles only FileMode.Open; every other mode returns Nothing. The size is read first and
        ''' returned through Length, and the stream is opened read-write.
        ''' </summary>
        Public Function Open(ID As String, Mode As System.IO.FileMode, ByRef Length As Long) As System.IO.Stream Implements StreamHelper.Open
            Select Case Mode
                Case IO.FileMode.Open
                    Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                    _device.Content(pContent)
                    Dim Prop As New WPDProperties
                    Prop = WPDProperties.Create(ID, pContent)
                    Length = FileLength(Prop)
                    Prop = Nothing
                    Return FileStream(ID, dwMode.STGM_READWRITE, pContent, Length)
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Same as the previous overload, but the open mode follows Access: Read, Write and
        ''' ReadWrite map to the matching STGM flags.
        ''' </summary>
        Public Function Open(ID As String, Mode As System.IO.FileMode, Access As System.IO.FileAccess, ByRef Length As Long) As System.IO.Stream Implements StreamHelper.Open
            Dim OpenMode As dwMode
            Select Case Access
                Case IO.FileAccess.Read
                    OpenMode = dwMode.STGM_READ
                Case IO.FileAccess.Write
                    OpenMode = dwMode.STGM_WRITE
                Case IO.FileAccess.ReadWrite
                    OpenMode = dwMode.STGM_READWRITE
            End Select
            Select Case Mode
                Case IO.FileMode.Open
                    Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                    _device.Content(pContent)
                    Dim Prop As New WPDProperties
                    Prop = WPDProperties.Create(ID, pContent)
                    Length = FileLength(Prop)
                    Prop = Nothing
                    Return FileStream(ID, OpenMode, pContent, Length)
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Adds share flags to the access flags before opening; FileShare.None and other values add
        ''' nothing. Only FileMode.Open is handled.
        ''' </summary>
        Public Function Open(ID As String, Mode As System.IO.FileMode, Access As System.IO.FileAccess, Share As System.IO.FileShare, ByRef Length As Long) As System.IO.Stream Implements StreamHelper.Open
            Dim OpenMode As dwMode
            Select Case Access
                Case IO.FileAccess.Read
                    OpenMode = dwMode.STGM_READ
                Case IO.FileAccess.Write
                    OpenMode = dwMode.STGM_WRITE
                Case IO.FileAccess.ReadWrite
                    OpenMode = dwMode.STGM_READWRITE
            End Select
            Select Case Share
                Case IO.FileShare.Read
                    OpenMode = OpenMode Or dwMode.STGM_SHARE_DENY_READ
                Case IO.FileShare.Write
                    OpenMode = OpenMode Or dwMode.STGM_SHARE_DENY_WRITE
                Case IO.FileShare.ReadWrite
                    OpenMode = OpenMode Or dwMode.STGM_SHARE_DENY_WRITE Or dwMode.STGM_SHARE_DENY_READ
            End Select
            Select Case Mode
                Case IO.FileMode.Open
                    Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                    _device.Content(pContent)
                    Dim Prop As New WPDProperties
                    Prop = WPDProperties.Create(ID, pContent)
                    Length = FileLength(Prop)
                    Prop = Nothing
                    Return FileStream(ID, OpenMode, pContent, Length)
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Read-only counterpart of Open: reads the size into Length, then returns a stream opened
        ''' with STGM_READ.
        ''' </summary>
        Public Function ReadStream(ByVal ID As String, ByRef Length As Long) As System.IO.Stream Implements StreamHelper.ReadStream
            Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = Nothing
            _device.Content(pContent)
            Dim Prop As New WPDProperties
            Prop = WPDProperties.Create(ID, pContent)
            Length = FileLength(Prop)
            Prop = Nothing
            Return FileStream(ID, dwMode.STGM_READ, pContent, Length)
        End Function

        ''' <summary>
        ''' Only read access is reported as supported.
        ''' </summary>
        Public Function SupportsFileAccess(access As System.IO.FileAccess) As Boolean Implements StreamHelper.SupportsFileAccess
            Select Case access
                Case IO.FileAccess.Read
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Only FileMode.Open is reported as supported, matching the Open overloads, which return
        ''' Nothing for other modes.
        ''' </summary>
        Public Function SupportsFileMode(mode As System.IO.FileMode) As Boolean Implements StreamHelper.SupportsFileMode
            Select Case mode
                Case IO.FileMode.Open
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>
        ''' No share mode is reported as supported.
        ''' </summary>
        Public Function SupportsFileShare(Share As System.IO.FileShare) As Boolean Implements StreamHelper.SupportsFileShare
            Return False
        End Function
        Public Function SupportsOpen() As Boolean Implements StreamHelper.SupportsOpen
            Return True
        End Function
        ''' <summary>
        ''' Writing is not offered through this helper; the result is always Nothing.
        ''' </summary>
        Public Function WriteStream(Path As String) As System.IO.Stream Implements StreamHelper.WriteStream
            Return Nothing
        End Function

        ''' <summary>
        ''' The values mirror the COM STGM storage-mode flags. Access values sit in the low bits and
        ''' share values in the 16 to 64 range, so the two kinds can be combined with Or.
        ''' </summary>
        Public Enum dwMode As UInteger
            STGM_READ = CUInt(0)
            STGM_WRITE = CUInt(1)
            STGM_READWRITE = CUInt(2)
            STGM_SHARE_DENY_NONE = CUInt(64)
            STGM_SHARE_DENY_READ = CUInt(48)
            STGM_SHARE_DENY_WRITE = CUInt(32)
            STGM_SHARE_EXCLUSIVE = CUInt(16)
            STGM_PRIORITY = CUInt(262144)
            STGM_CREATE = CUInt(4096)
            STGM_CONVERT = CUInt(131072)
        End Enum

#Region "Supporting Classes"
        ''' <summary>
        ''' Adapts a COM IStream to System.IO.Stream, with Length and Position tracked locally.
        ''' Length is fixed at construction unless SetLength succeeds. Position moves by the bytes
        ''' that Read and Write report and is replaced by the result of Seek.
        ''' </summary>
        Public Class WPDStream
            Inherits System.IO.Stream
            Protected _ComStream As Comvert.IStream
            Protected _dwMode As dwMode
            Protected _Len As Long = 0
            ''' <summary>
            ''' Preferred transfer size from the device; Read and Write use at least 1024 bytes per
            ''' chunk.
            ''' </summary>
            Protected _OptBufferSize As Integer
            Private _Position As Long
            Public Sub New(ComStream As Comvert.IStream, StreamMode As dwMode, Length As Long, Optional OptBuffer As Integer = 1024)
                _ComStream = ComStream
                _dwMode = StreamMode
                _Len = Length
                _OptBufferSize = OptBuffer
            End Sub
            Public Overrides ReadOnly Property CanRead As Boolean
                Get
                    ' Read access is derived from the mode passed at construction, compared as a
                    ' whole value.
                    Return (_dwMode = dwMode.STGM_READ) Or (_dwMode = dwMode.STGM_READWRITE)
                End Get
            End Property
            Public Overrides ReadOnly Property CanSeek As Boolean
                Get
                    Return True
                End Get
            End Property
            Public Overrides ReadOnly Property CanWrite As Boolean
                Get
                    Return (_dwMode = dwMode.STGM_WRITE) Or (_dwMode = dwMode.STGM_READWRITE)
                End Get
            End Property
            ''' <summary>
            ''' Commits the COM stream with flags 0; Close and Dispose call this only for writable
            ''' streams.
            ''' </summary>
            Public Overrides Sub Flush()
                If _ComStream Is Nothing Then Return

                '' Force any cached data held by the stream object to be
                '' written to its final destination.

                _ComStream.Commit(0)
            End Sub
            Public Overrides ReadOnly Property Length As Long
                Get
                    Return _Len
                End Get
            End Property
            Public Overrides Property Position As Long
                Get
                    Return _Position
                End Get
                Set(value As Long)
                    ' Setting Position only changes the local counter and does not move the COM
                    ' stream; Seek does that.
                    _Position = value
                End Set
            End Property
            ''' <summary>
            ''' Fills buffer from offset with up to count bytes, copying chunk by chunk through a
            ''' scratch buffer. With count 3000 and a 1024-byte chunk, it asks for 1024, 1024 and
            ''' 952 bytes and stops once count reaches 0. A read that returns 0 bytes stops it early
            ''' at the end of the stream.
            ''' </summary>
            Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
                If _ComStream Is Nothing Then Return 0

                Dim pcbRead As IntPtr
                Dim lengthRead As Long = 0

                Dim numBytesRead As Long = 0

                Dim optimalBuffer(Math.Max(_OptBufferSize, 1024) - 1) As Byte

                Try

                    ' An unmanaged 8-byte cell receives the byte count that the COM Read reports;
                    ' the Finally frees it on every path.
                    pcbRead = Marshal.AllocCoTaskMem(8)

                    '' Read data into optimal buffer until the numBytesRead from
                    '' the stream is equal to zero (i.e. EOF).

                    While True

                        ' Each request is capped at the smaller of what is still wanted and the
                        ' scratch buffer size, so the scratch buffer always has room for the bytes
                        ' asked for.
                        _ComStream.Read(optimalBuffer, Math.Min(count, optimalBuffer.Length), pcbRead)

                        lengthRead = Marshal.ReadInt64(pcbRead)

                        ' Only the bytes actually read are copied, at the current offset in the
                        ' caller's buffer.
                        Array.Copy(optimalBuffer, 0, buffer, offset, lengthRead)

                        offset += lengthRead
                        count -= lengthRead

                        numBytesRead += lengthRead

                        If count <= 0 Then Exit While
                        If lengthRead = 0 Then Exit While

                    End While

                Finally
                    Marshal.FreeCoTaskMem(pcbRead)
                End Try

                ' Position advances by the total actually read, not by count.
                _Position += numBytesRead

                Return numBytesRead
            End Function
            ''' <summary>
            ''' SeekOrigin's Begin, Current and End (0, 1 and 2) line up with IStream's seek
            ''' origins, so origin is passed through unchanged. The new absolute position that the
            ''' stream reports becomes Position.
            ''' </summary>
            Public Overrides Function Seek(offset As Long, origin As IO.SeekOrigin) As Long
                If _ComStream Is Nothing Then Return 0

                Dim pcbRead As IntPtr = Marshal.AllocCoTaskMem(8)

                Try

                    ''
                    '' Move the current position in the stream by the specified
                    '' amount.
                    ''
                    _ComStream.Seek(offset, origin, pcbRead)

                    _Position = (Marshal.ReadInt64(pcbRead))

                Finally

                    Marshal.FreeCoTaskMem(pcbRead)

                End Try

                Return _Position
            End Function
            Public Overrides Sub SetLength(value As Long)
                If _ComStream Is Nothing Then Return

                Try

                    ''
                    '' Set the streams size to the specified value.
                    ''
                    _ComStream.SetSize(value)
                    ' Length changes only if SetSize succeeded; failures are swallowed and leave
                    ' the old length in place.
                    _Len = value

                Catch ex As Exception

                End Try
            End Sub
            ''' <summary>
            ''' Writes count bytes from buffer, starting at offset, in chunks no larger than the
            ''' scratch buffer. Position grows by the total the COM stream reports as written.
            ''' </summary>
            Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
                If _ComStream Is Nothing Then Return

                Dim pcbWritten As IntPtr
                Dim lengthWrite As Long = 0

                Dim totalBytesWrite As Long = 0

                Dim optimalBuffer(Math.Max(_OptBufferSize, 1024) - 1) As Byte

                Try

                    pcbWritten = Marshal.AllocCoTaskMem(8)

                    '' Write data from the optimal buffer until 
                    '' the specified count has been reached.
                    While True

                        Dim chunkSize As Integer = Math.Min(count, optimalBuffer.Length)
                        Array.Copy(buffer, offset, optimalBuffer, 0, chunkSize)
                        _ComStream.Write(optimalBuffer, chunkSize, pcbWritten)
                        ' The reported count, not chunkSize, moves offset and count, so a short
                        ' write is resumed from where it stopped; a zero-byte write ends the loop.
                        lengthWrite = Marshal.ReadInt64(pcbWritten)
                        offset += lengthWrite
                        count -= lengthWrite
                        totalBytesWrite += lengthWrite
                        If count <= 0 Then Exit While
                        If lengthWrite = 0 Then Exit While

                    End While
                Finally
                    Marshal.FreeCoTaskMem(pcbWritten)
                End Try

                _Position += totalBytesWrite

            End Sub
            ''' <summary>
            ''' Flushes writable streams, releases the COM stream and clears the field, so a second
            ''' Close or a later Dispose skips this block.
            ''' </summary>
            Public Overrides Sub Close()
                If _ComStream IsNot Nothing Then
                    If CanWrite Then Flush()
                    Marshal.ReleaseComObject(_ComStream)
                    _ComStream = Nothing
                End If
                MyBase.Close()
            End Sub
            ''' <summary>
            ''' Performs the same release as Close, but only on the disposing path; the cleared
            ''' field stops Close and Dispose from both releasing the stream.
            ''' </summary>
            Protected Overrides Sub Dispose(disposing As Boolean)
                If disposing Then
                    If _ComStream IsNot Nothing Then
                        If CanWrite Then Flush()
                        Marshal.ReleaseComObject(_ComStream)
                        _ComStream = Nothing
                    End If
                End If
                MyBase.Dispose(disposing)
            End Sub

        End Class

        ''' <summary>
        ''' Represents the source file on the portable device identified by ID.
        ''' </summary>
        ''' <remarks></remarks>
        Public Class WPDProperties

            ''' <summary>
            ''' Filled by Create: the properties interface, the object ID, all keys the object
            ''' supports, and the values returned for those keys.
            ''' </summary>
            Protected _Properties As PortableDeviceApiLib.IPortableDeviceProperties = Nothing
            Protected _ID As String
            Protected _values As PortableDeviceApiLib.IPortableDeviceValues
            Protected _keys As PortableDeviceApiLib.IPortableDeviceKeyCollection = Nothing

            Public Sub New()
            End Sub

            ''' <summary>
            ''' Gets the content interface from the device itself, then fills the object the same
            ''' way as the overload below.
            ''' </summary>
            Public Shared Function Create(ID As String, ByVal device As PortableDevice) As WPDProperties
                Dim RVal As New WPDProperties
                Dim pContent As PortableDeviceApiLib.IPortableDeviceContent = CreatePortableDeviceNativeContent(device)
                RVal._ID = ID
                pContent.Properties(RVal._Properties)
                RVal._Properties.GetSupportedProperties(ID, RVal._keys)
                RVal._Properties.GetValues(ID, RVal._keys, RVal._values)
                Return RVal
            End Function

            ''' <summary>
            ''' Builds from a content interface the caller already holds; the stream Open methods
            ''' then reuse that interface for the transfer.
            ''' </summary>
            Public Shared Function Create(ID As String, ByVal pContent As PortableDeviceApiLib.IPortableDeviceContent) As WPDProperties
                Dim RVal As New WPDProperties
                RVal._ID = ID
                pContent.Properties(RVal._Properties)
                RVal._Properties.GetSupportedProperties(ID, RVal._keys)
                RVal._Properties.GetValues(ID, RVal._keys, RVal._values)
                Return RVal
            End Function

            ''' <summary>
            ''' Reads the outer class's protected _device field, which a nested class may access.
            ''' </summary>
            Public Shared Function CreatePortableDeviceNativeContent(device As PortableDevice) As PortableDeviceApiLib.IPortableDeviceContent
                Dim RVal As PortableDeviceApiLib.IPortableDeviceContent = Nothing
                device._device.Content(RVal)
                Return RVal
            End Function
            Public ReadOnly Property Properties As PortableDeviceApiLib.IPortableDeviceProperties
                Get
                    Return _Properties
                End Get
            End Property
            Public ReadOnly Property Values As PortableDeviceApiLib.IPortableDeviceValues
                Get
                    Return _values
                End Get
            End Property
            ''' <summary>
            ''' Reads the size as a 32-bit unsigned value under DeviceGUID.ObjectName pid 11, so the
            ''' result lies between 0 and 4294967295.
            ''' </summary>
            Public Function FileLength() As Long
                Dim ulongSize As UInteger
                Dim fileLengthKey As New PortableDeviceApiLib._tagpropertykey
                fileLengthKey.fmtid = DeviceGUID.ObjectName
                fileLengthKey.pid = 11
                Values.GetUnsignedIntegerValue(fileLengthKey, ulongSize)
                Return ulongSize
            End Function
            ''' <summary>
            ''' Returns the string under DeviceGUID.ObjectName pid 25.
            ''' </summary>
            Public Function DisplayName() As String
                Dim TextKey As New PortableDeviceApiLib._tagpropertykey
                Dim Text As String = Nothing
                TextKey.fmtid = DeviceGUID.ObjectName
                TextKey.pid = 25
                Values.GetStringValue(TextKey, Text)
                Return Text
            End Function
            ''' <summary>
            ''' Returns the string under DeviceGUID.ObjectName pid 12.
            ''' </summary>
            Public Function OriginalName() As String
                Dim TextKey As New PortableDeviceApiLib._tagpropertykey
                Dim Text As String = Nothing
                TextKey.fmtid = DeviceGUID.ObjectName
                TextKey.pid = 12
                Values.GetStringValue(TextKey, Text)
                Return Text
            End Function
            ''' <summary>
            ''' Parses the string under pid 18 by fixed positions: characters 0–3 are the year, 5–6
            ''' the month, 8–9 the day, 11–12 the hour, 14–15 the minute, 17–18 the second and 20–22
            ''' the milliseconds. The separators between them are skipped without being checked, and
            ''' a shorter string makes Substring throw.
            ''' </summary>
            Public Function DateTimeCreated() As Date
                Dim TextKey As New PortableDeviceApiLib._tagpropertykey
                Dim Text As String = Nothing
                TextKey.fmtid = DeviceGUID.ObjectName
                TextKey.pid = 18
                Values.GetStringValue(TextKey, Text)
                Dim RVal As New Date(CInt(Text.Substring(0, 4)), CInt(Text.Substring(5, 2)), CInt(Text.Substring(8, 2)), _
                                     CInt(Text.Substring(11, 2)), CInt(Text.Substring(14, 2)), CInt(Text.Substring(17, 2)), _
                                     CInt(Text.Substring(20, 3)))
                Return RVal
            End Function
            ''' <summary>
            ''' Uses the same fixed-position parse as DateTimeCreated, applied to the string under
            ''' pid 19.
            ''' </summary>
            Public Function DateTimeModified() As Date
                Dim TextKey As New PortableDeviceApiLib._tagpropertykey
                Dim Text As String = Nothing
                TextKey.fmtid = DeviceGUID.ObjectName
                TextKey.pid = 19
                Values.GetStringValue(TextKey, Text)
                Dim RVal As New Date(CInt(Text.Substring(0, 4)), CInt(Text.Substring(5, 2)), CInt(Text.Substring(8, 2)), _
                                     CInt(Text.Substring(11, 2)), CInt(Text.Substring(14, 2)), CInt(Text.Substring(17, 2)), _
                                     CInt(Text.Substring(20, 3)))
                Return RVal
            End Function

            ''' <summary>
            ''' Builds file attributes from the stored values: pid 9 sets Hidden, pid 10 sets
            ''' System, and the pid 7 class GUID sets Directory for folders and functional objects.
            ''' </summary>
            Public Function Attributes() As IO.FileAttributes
                Dim RVal As IO.FileAttributes
                Dim pClassID As New Guid
                Dim pValue As Integer = 0
                Dim TextKey As New PortableDeviceApiLib._tagpropertykey
                TextKey.fmtid = DeviceGUID.ObjectName
                TextKey.pid = 9
                ' The Boolean comes back as an Integer, so any non-zero value counts as set. The
                ' key keeps its fmtid below; only pid changes.
                Values.GetBoolValue(TextKey, pValue)
                If pValue Then RVal = RVal Or IO.FileAttributes.Hidden
                TextKey.pid = 10
                Values.GetBoolValue(TextKey, pValue)
                If pValue Then RVal = RVal Or IO.FileAttributes.System
                ' &H40 is FileAttributes.Device, and it is added only for the synthetic root ID
                ' 'DEVICE'.
                If _ID = "DEVICE" Then RVal = RVal Or &H40
                TextKey.pid = 7
                Values.GetGuidValue(TextKey, pClassID)
                If (pClassID = DeviceGUID.PDFolder) Then RVal = RVal Or IO.FileAttributes.Directory
                ' Functional objects return at once with Directory added; a PDFolder has already
                ' received Directory on the line above.
                If (pClassID = DeviceGUID.PDFunctionalType) Then
                    Return RVal Or IO.FileAttributes.Directory
                End If
                Return RVal
            End Function

        End Class

#End Region

    End Class

End Namespace
